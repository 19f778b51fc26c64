''' <summary>
''' XML 整合用のデータを格納するクラス
''' </summary>
''' <remarks>
''' SELECT_SEIKA.XML の整合分類（SAIKUBUN）、整合コード（SEIKA）の情報を格納する
''' </remarks>
Public Class CSeikaInfo
    ''' <summary>
    ''' 整合分類用のキー情報（XMLファイル名1)とリスト
    ''' </summary>
    Private m_SaikubunMap As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Each collection starts empty, so a getter gives Nothing only after a caller assigns Nothing.
    ''' The setters replace the whole collection, and code that kept the old reference still sees
    ''' the old one.
    ''' </summary>
    Public Property SaikubunMap() As Dictionary(Of String, List(Of String))
        Get
            Return m_SaikubunMap
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of String)))
            m_SaikubunMap = value
        End Set
    End Property

    ''' <summary>
    ''' 整合コード用のキー情報とリスト
    ''' </summary>
    Private m_SeikaMap As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' SeikaMap has the same shape as SaikubunMap, one list of strings per key, but it is a
    ''' separate dictionary, so filling one leaves the other unchanged.
    ''' </summary>
    Public Property SeikaMap() As Dictionary(Of String, List(Of String))
        Get
            Return m_SeikaMap
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of String)))
            m_SeikaMap = value
        End Set
    End Property
    ''' <summary>
    ''' 整合をとらないリスト
    ''' </summary>
    Private m_SeikaSpecialList As New List(Of String)
    Public Property SeikaSpecialList() As List(Of String)
        Get
            Return m_SeikaSpecialList
        End Get
        Set(ByVal value As List(Of String))
            m_SeikaSpecialList = value
        End Set
    End Property

End Class
