''' <summary>
''' エラー一覧（ListView）の１行。ファイルを指す行はそのフルパスを持つ。
''' </summary>
Public Class CErrorListViewItem
    Inherits ListViewItem

    ''' <summary>
    ''' エラーの種類（不正な XML か、フォルダ・ファイルの欠落か）
    ''' </summary>
    Public Enum lvErrorType
        XML
        FOLDER
    End Enum

    ''' <summary>
    ''' 行が指すファイルのフルパス
    ''' </summary>
    Private m_Fullpath As String = ""
    Public Property Fullpath() As String
        Get
            Return Me.m_Fullpath
        End Get
        Set(ByVal value As String)
            Me.m_Fullpath = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

End Class
