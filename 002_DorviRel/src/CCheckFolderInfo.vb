''' <summary>
''' 電子データをチェックフォルダー別情報
''' </summary>
''' <remarks>Enableは電建経由データかCIMかで判定する、このクラスには含まれていない</remarks>
Public Class CCheckFolderInfo

    ''' <summary>
    ''' Holds the folder name as given; CCheckFolderManager builds the path from it and checks
    ''' whether that path exists.
    ''' </summary>
    Private m_Target As String
    Private m_Title As String
    Private m_Checked As Boolean
    Private m_XmlFile As String
    Private m_JpYear As String
    ''' <summary>
    ''' The constructor does not set Enable, so it stays False until a caller assigns it;
    ''' CCheckFolderManager.SetEnable copies Checked into it.
    ''' </summary>
    Private m_Enable As Boolean
    Private m_Visible As Boolean
    Private m_Parent As CCheckFolderInfo = Nothing
    ''' <summary>
    ''' Children starts as an empty list and is never replaced, so callers can read it without a
    ''' null check. AddChild does not set the child's Parent, so the caller must link both sides.
    ''' </summary>
    Private m_Children As New List(Of CCheckFolderInfo)

    '対象フォルダ
    Public Property Target() As String
        Get
            Return m_Target
        End Get
        Set(ByVal value As String)
            m_Target = value
        End Set
    End Property

    'フォルダ真名
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property

    'チェックされているかどうか
    Public Property Checked() As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal value As Boolean)
            m_Checked = value
        End Set
    End Property

    '電子データＸＭＬファイル名（電建経由データと異なる場合のみ
    Public Property XmlFile() As String
        Get
            Return m_XmlFile
        End Get
        Set(ByVal value As String)
            m_XmlFile = value
        End Set
    End Property

    'JPYEAR
    Public Property JpYear() As String
        Get
            Return m_JpYear
        End Get
        Set(ByVal value As String)
            m_JpYear = value
        End Set
    End Property

    'チェック判定部分（電子データ・電建経由CIM・CIM）で決まる Disable はグレーになるなど
    Public Property Enable() As Boolean
        Get
            Return m_Enable
        End Get
        Set(ByVal value As Boolean)
            m_Enable = value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property

    '親
    Public Property Parent() As CCheckFolderInfo
        Get
            Return m_Parent
        End Get
        Set(ByVal value As CCheckFolderInfo)
            m_Parent = value
        End Set
    End Property

    '子供
    Public ReadOnly Property Children() As List(Of CCheckFolderInfo)
        Get
            Return m_Children
        End Get
    End Property

    ''' <summary>
    ''' Appends without checking for duplicates or setting child.Parent, and always returns True;
    ''' CCheckFolderManager.TraverseDirInfo sets Parent right after calling it.
    ''' </summary>
    Public Function AddChild(child As CCheckFolderInfo) As Boolean

        m_Children.Add(child)

        Return True
    End Function

    ''' <summary>
    ''' visible is a text flag: only FALSE, in any letter case, gives False, so "false" gives False
    ''' while "", "0" or "no" give True. Enable and Parent keep their defaults.
    ''' </summary>
    Public Sub New(target As String, title As String, is_checked As Boolean, xml_file As String, jp_year As String, visible As String)

        m_Target = target
        m_Title = title
        m_Checked = is_checked
        m_XmlFile = xml_file
        m_JpYear = jp_year

        Dim is_visible As Boolean = True

        If visible = "" Then
            is_visible = True

        ElseIf UCase(visible) = "FALSE" Then
            is_visible = False
        End If

        m_Visible = is_visible
    End Sub

    ''' <summary>
    ''' 子フォルダにチェックフォルダが一つでも含まれているか
    ''' </summary>
    ''' <returns>含まれているなら True</returns>
    ''' <remarks>画面表示対象チェックが入っているフォルダー</remarks>
    Public Function HasCheckedChild() As Boolean
        ' Looks only at direct children, not deeper levels, and a child counts only when it is
        ' both Checked and Visible; a checked child whose visible was "FALSE" does not count. An
        ' empty list gives False.
        For Each child As CCheckFolderInfo In m_Children
            If child.Checked And child.Visible Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
