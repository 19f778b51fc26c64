''' <summary>
''' Collects the errors found for one file: its name, its full path, an error kind that starts as
''' XML, and a list of CErrNodeMsg entries added through AddMessage. The list is created with the
''' object and handed out directly by ErrNodeMsgList, so callers can also change it in place, and
''' ErrNodeMsgCount reads its live size. Filename starts as Nothing, while Fullpath starts as an
''' empty string.
''' </summary>
Public Class CErrFileInfo
    ''' <summary>
    ''' ファイル名
    ''' </summary>
    Private m_Filename As String
    ''' <summary>
    ''' ファイルのエントリー毎のエラー情報リスト
    ''' </summary>
    Private m_ErrNodeMsgList As New List(Of CErrNodeMsg)
    ''' <summary>
    ''' エラーの種類（不正な XML か、フォルダ・ファイルの欠落か）
    ''' </summary>
    Private m_ErrorType As CErrorListViewItem.lvErrorType = CErrorListViewItem.lvErrorType.XML
    ''' <summary>
    ''' ファイルのフルパス
    ''' </summary>
    Private m_Fullpath As String = ""

    Public Property Filename() As String
        Get
            Return Me.m_Filename
        End Get
        Set(ByVal value As String)
            Me.m_Filename = value
        End Set
    End Property
    Public ReadOnly Property ErrNodeMsgList() As List(Of CErrNodeMsg)
        Get
            Return Me.m_ErrNodeMsgList
        End Get
    End Property
    Public Function AddMessage(ByVal err_node_msg As CErrNodeMsg) As Boolean
        Me.m_ErrNodeMsgList.Add(err_node_msg)
        Return True
    End Function
    ''' <summary>
    ''' エラーメッセージ数
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ErrNodeMsgCount() As Integer
        Get
            Return Me.m_ErrNodeMsgList.Count
        End Get
    End Property
    ''' <summary>
    ''' エラーの種類（不正な XML か、フォルダ・ファイルの欠落か）
    ''' </summary>
    ''' <returns></returns>
    Public Property ErrorType() As CErrorListViewItem.lvErrorType
        Get
            Return Me.m_ErrorType
        End Get
        Set(ByVal value As CErrorListViewItem.lvErrorType)
            Me.m_ErrorType = value
        End Set
    End Property
    ''' <summary>
    ''' ファイルのフルパス
    ''' </summary>
    ''' <returns></returns>
    Public Property Fullpath() As String
        Get
            Return Me.m_Fullpath
        End Get
        Set(ByVal value As String)
            Me.m_Fullpath = value
        End Set
    End Property

End Class
