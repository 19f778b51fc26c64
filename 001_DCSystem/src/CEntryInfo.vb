' Defines the common state and default behaviour for nodes of the entry tree: names, paths, flags
' and the Parent/Children links shared by directory and file entries. Each overridable tree
' operation (Add, SetPath, SetXmlFileInfo, ExpandByXsl, SetTreeView, Dump and the rest) throws
' CEntryException here, so a subclass falls back to the base only for operations it does not
' support. The non-overridable helpers walk up through Parent to find the virtual root, the
' virtual Id or the ancestor index file, or down through Children to apply visibility and to dump
' the tree.
Imports DorviRel

''' <summary>
''' エントリ情報を格納する基本クラス
''' </summary>
Public MustInherit Class CEntryInfo
    Implements ICloneable

    ''' <summary>
    ''' アイコン番号
    ''' </summary>
    Public Enum IconNumber
        ''' <summary>
        ''' Values count up from 0 in declaration order and are used directly as TreeView image
        ''' indexes, so their order must match the image list.
        ''' </summary>
        ROOT = 0
        FOLDER
        FLOPPY
        PHOTO
        PDF
        LEDGER
    End Enum

    ''' <summary>
    ''' 複製操作を行います
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function Clone() As Object Implements System.ICloneable.Clone

    ''' <summary>
    ''' エントリ名称
    ''' </summary>
    Private m_Name As String = ""
    ''' <summary>
    ''' For a wildcard entry this holds the search pattern until SetPath replaces it on each clone
    ''' with a matched directory name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' エントリタイトル
    ''' </summary>
    Private m_Title As String = ""
    ''' <summary>
    ''' Shown as node text, alone or together with Name.
    ''' </summary>
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property

    ''' <summary>
    ''' ルートであるか否か
    ''' </summary>
    Private m_IsRoot As Boolean = False
    Public Property IsRoot() As Boolean
        Get
            Return m_IsRoot
        End Get
        Set(ByVal value As Boolean)
            m_IsRoot = value
        End Set
    End Property

    ''' <summary>
    ''' ワイルドカードであるか否か
    ''' </summary>
    Private m_IsWildCard As Boolean = False
    Public Property IsWildCard() As Boolean
        Get
            Return m_IsWildCard
        End Get
        Set(ByVal value As Boolean)
            m_IsWildCard = value
        End Set
    End Property

    ''' <summary>
    ''' フルパス名称
    ''' </summary>
    Private m_FullName As String = ""
    ''' <summary>
    ''' SetPath fills this; for a directory it mirrors Path.
    ''' </summary>
    Public Property FullName() As String
        Get
            Return m_FullName
        End Get
        Set(ByVal value As String)
            m_FullName = value
        End Set
    End Property

    ''' <summary>
    ''' パス名称
    ''' </summary>
    Private m_Path As String = ""
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property

    ''' <summary>
    ''' 親エントリ
    ''' </summary>
    Private m_Parent As CEntryInfo = Nothing
    ''' <summary>
    ''' Not kept in step automatically: CDirInfo.Add does not set it, so code inserting entries sets
    ''' it itself, as the wildcard and XSL expansions do.
    ''' </summary>
    Public Property Parent() As CEntryInfo
        Get
            Return m_Parent
        End Get
        Set(ByVal value As CEntryInfo)
            m_Parent = value
        End Set
    End Property

    ''' <summary>
    ''' 子エントリリスト
    ''' </summary>
    Private m_Children As New List(Of CEntryInfo)
    ''' <summary>
    ''' Starts as an empty list rather than Nothing; a shallow copy shares this same list object.
    ''' </summary>
    Public Property Children() As List(Of CEntryInfo)
        Get
            Return m_Children
        End Get
        Set(ByVal value As List(Of CEntryInfo))
            m_Children = value
        End Set
    End Property

    ''' <summary>
    ''' ダミーであるか否か
    ''' </summary>
    Private m_IsDummy As Boolean = False
    Public Property IsDummy() As Boolean
        Get
            Return m_IsDummy
        End Get
        Set(ByVal value As Boolean)
            m_IsDummy = value
        End Set
    End Property

    ''' <summary>
    ''' 仮想であるか否か
    ''' </summary>
    Private m_IsVirtual As Boolean = False
    ''' <summary>
    ''' Virtual entries skip the on-disk existence check in SetTreeView and are the only ones that
    ''' can yield a virtual Id.
    ''' </summary>
    Public Property IsVirtual() As Boolean
        Get
            Return m_IsVirtual
        End Get
        Set(ByVal value As Boolean)
            m_IsVirtual = value
        End Set
    End Property

    ''' <summary>
    ''' XMLファイル情報
    ''' </summary>
    Private m_XmlFileInfo As CFileInfo = Nothing
    ''' <summary>
    ''' Nothing means this entry has no index file of its own, and lookups continue at Parent.
    ''' </summary>
    Public Property XmlFileInfo() As CFileInfo
        Get
            Return m_XmlFileInfo
        End Get
        Set(ByVal value As CFileInfo)
            m_XmlFileInfo = value
        End Set
    End Property

    ''' <summary>
    ''' 実体があるか否か
    ''' </summary>
    Private m_IsReal As Boolean = False
    Public Property IsReal() As Boolean
        Get
            Return m_IsReal
        End Get
        Set(ByVal value As Boolean)
            m_IsReal = value
        End Set
    End Property

    ''' <summary>
    ''' Id
    ''' </summary>
    Private m_Id As String = ""
    ''' <summary>
    ''' Defaults to the empty string, which GetVirtualId returns as is; only an explicit Nothing
    ''' makes it defer to Parent.
    ''' </summary>
    Public Property Id() As String
        Get
            Return m_Id
        End Get
        Set(ByVal value As String)
            m_Id = value
        End Set
    End Property

    ''' <summary>
    ''' 可変項目を展開する時に使用するベースタグ（自身にもちません）
    ''' </summary>
    Private m_BaseTag As String = ""
    ''' <summary>
    ''' Filled on directories from expanded subtrees through SetParentBaseTag.
    ''' </summary>
    Public Property BaseTag() As String
        Get
            Return m_BaseTag
        End Get
        Set(ByVal value As String)
            m_BaseTag = value
        End Set
    End Property

    ''' <summary>
    ''' 可変項目を展開する時に使用するターゲットタグ
    ''' </summary>
    Private m_TargetTag As String = ""
    Public Property TargetTag() As String
        Get
            Return m_TargetTag
        End Get
        Set(ByVal value As String)
            m_TargetTag = value
        End Set
    End Property

    ''' <summary>
    ''' サブディレクトリ名称
    ''' </summary>
    Private m_SubDir As String = ""
    ''' <summary>
    ''' SetPath appends this below the directory's own path segment.
    ''' </summary>
    Public Property SubDir() As String
        Get
            Return m_SubDir
        End Get
        Set(ByVal value As String)
            m_SubDir = value
        End Set
    End Property

    ''' <summary>
    ''' 索引ファイルであるか否か
    ''' </summary>
    Private m_IsManager As Boolean = False
    ''' <summary>
    ''' GetAncestorXmlFileInfo(True) accepts only an index file with this flag.
    ''' </summary>
    Public Property IsManager() As Boolean
        Get
            Return m_IsManager
        End Get
        Set(ByVal value As Boolean)
            m_IsManager = value
        End Set
    End Property
    ''' <summary>
    ''' 索引ファイル直通であるか否か
    ''' </summary>
    Private m_IsManagerDirect As Boolean = False
    Public Property IsManagerDirect() As Boolean
        Get
            Return m_IsManagerDirect
        End Get
        Set(ByVal value As Boolean)
            m_IsManagerDirect = value
        End Set
    End Property

    ''' <summary>
    ''' ダブルクリック時実行されるパス名称
    ''' </summary>
    Private m_DoubleClick As String = ""
    Public Property DoubleClick() As String
        Get
            Return m_DoubleClick
        End Get
        Set(ByVal value As String)
            m_DoubleClick = value
        End Set
    End Property

    ''' <summary>
    ''' 親のDTDの版次による表示を区分する
    ''' </summary>
    Private m_IfParentDtd As String = ""
    ''' <summary>
    ''' Compared in SetTreeView with the revision of the ancestor index file; a leading "!" inverts
    ''' the test.
    ''' </summary>
    Public Property IfParentDtd() As String
        Get
            Return m_IfParentDtd
        End Get
        Set(ByVal value As String)
            m_IfParentDtd = value
        End Set
    End Property

    ''' <summary>
    ''' 画面上（ツリービュー）に表示するか否か
    ''' </summary>
    Private m_Visible As Boolean = True
    ''' <summary>
    ''' Defaults to True; SetVisible changes it for a whole subtree, while setting this property
    ''' changes one entry only.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property

    ''' <summary>
    ''' 子となるエントリをリストに登録する
    ''' </summary>
    ''' <param name="entry"></param>
    ''' <returns></returns>
    Public Overridable Function Add(ByVal entry As CEntryInfo) As Boolean
        ' The base Add always throws, so only subclasses that override it can take children this
        ' way.
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' テキストを設定する
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    Public Overridable Function SetText(ByVal text As String) As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' 指定されたパスをフルパスにする
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <returns></returns>
    Public Overridable Function SetPath(ByVal path_name As String) As Boolean
        CLog.WriteLine(CLog.Level.ERROR, "path_name:" & path_name)
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' XML_FILE_INFOを設定する
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function SetXmlFileInfo() As Boolean
        CLog.WriteLine(CLog.Level.ERROR, "")
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' 指定されたエントリを列挙する
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <param name="entry_name"></param>
    ''' <returns></returns>
    Public Overridable Function GetExpandEntries(ByVal path_name As String, ByVal entry_name As String) As String()
        CLog.WriteLine(CLog.Level.ERROR, "path_name:" & path_name & " entry_name:" & entry_name)
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' 仮想フォルダのルートエントリを見つける
    ''' </summary>
    ''' <returns></returns>
    Public Function GetVirtualRootNode() As CEntryInfo
        ' Walks up to the first entry that is both root and virtual, and returns Nothing when the
        ' top of the chain is reached first.
        If Me.IsRoot And Me.IsVirtual Then
            Return Me
        End If
        If Me.Parent Is Nothing Then
            Return Nothing
        End If
        Return Me.Parent.GetVirtualRootNode
    End Function

    ''' <summary>
    ''' 仮想フォルダのIdを取得（設定）する
    ''' </summary>
    ''' <returns></returns>
    Public Function GetVirtualId() As String
        ' Non-virtual entries get an empty Id; a virtual file takes its parent's; a virtual
        ' directory returns its own Id unless it is Nothing, in which case it climbs, giving an
        ' empty string at the top.
        If IsVirtual = False Then
            '仮想ディレクトリ以外はIdを持たせない
            Return ""
        End If
        If TypeOf Me Is CFileInfo Then
            '仮想ディレクトリ直下のファイルは親フォルダのIDを辿る
            Return Parent.GetVirtualId
        End If
        If Id Is Nothing Then
            'IDの設定がない仮想ディレクトリは親フォルダのIDを辿る
            If Parent Is Nothing Then
                Return ""
            End If
            Return Parent.GetVirtualId
        End If
        Return Id
    End Function

    ''' <summary>
    ''' 指定されたbase_tagを設定する
    ''' </summary>
    ''' <param name="base_tag"></param>
    ''' <returns></returns>
    Public Overridable Function SetParentBaseTag(ByVal base_tag As String) As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' XMLファイル情報を取得する（索引ファイル）
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAncestorXmlFileInfo(Optional ByVal is_constraint_by_manager As Boolean = False) As CFileInfo
        ' Without the constraint the nearest XmlFileInfo up the chain wins. With it, a non-manager
        ' file is skipped in favour of ancestors, but a topmost entry returns its own file even if
        ' it is not a manager; e.g. a node with a non-manager file under a parent that has none
        ' and no grandparent yields Nothing.
        If XmlFileInfo Is Nothing Then
            If Parent IsNot Nothing Then
                Return Parent.GetAncestorXmlFileInfo(is_constraint_by_manager)
            End If
        Else
            If is_constraint_by_manager Then
                If XmlFileInfo.IsManager Then
                    Return XmlFileInfo
                ElseIf Parent IsNot Nothing Then
                    Return Parent.GetAncestorXmlFileInfo(is_constraint_by_manager)
                End If
            End If
            Return XmlFileInfo
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 仮想であるか否かをセットする
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function SetVirtualMark() As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' XSLによる可変エントリを展開する
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function ExpandByXsl() As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' ツリービューのノードにエントリを追加する
    ''' </summary>
    ''' <param name="tree_node_col"></param>
    ''' <returns></returns>
    Public Overridable Function SetTreeView(ByRef tree_node_col As System.Windows.Forms.TreeNodeCollection) As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary><![CDATA[
    ''' フルパスとXmlFileInfoのマッピングテーブルを作る
    ''' ]]></summary>
    ''' <param name="fullpath_map">フルパスとXmlFileInfoのマッピングテーブル</param>
    ''' <returns>成否</returns>
    Public Overridable Function GetFullpathMap(ByVal fullpath_map As Dictionary(Of String, String)) As Boolean
        Throw New CEntryException()
    End Function

    ''' <summary>
    ''' 可視フラグを設定する
    ''' </summary>
    ''' <param name="is_visible"></param>
    ''' <returns></returns>
    Public Function SetVisible(ByVal is_visible As Boolean) As Boolean
        ' Writes the field and recurses depth-first, so the flag covers the whole subtree; callers
        ' can then override single entries through Visible.
        m_Visible = is_visible
        For Each child As CEntryInfo In m_Children
            child.SetVisible(is_visible)
        Next
        Return True
    End Function

    ''' <summary>
    ''' ツリーの内容を出力する
    ''' </summary>
    ''' <param name="dump_filename">ストリームライター</param>
    ''' <returns>成否</returns>
    Public Function Dump(ByVal dump_filename As String) As Boolean
        ' Returns False without writing when the dump file cannot be opened; the writer is closed
        ' even if a node's Dump throws.
        Dim sw As System.IO.StreamWriter = CLog.DumpOpen(dump_filename, False)
        If sw Is Nothing Then
            Return False
        End If
        Try
            Dump(sw, 0)
        Finally
            sw.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' 自身の内容を出力する
    ''' </summary>
    ''' <param name="sw">ストリームライター</param>
    ''' <param name="level_number">階層番号</param>
    ''' <returns>成否</returns>
    Public Overridable Function Dump(ByVal sw As System.IO.StreamWriter, ByVal level_number As Integer) As Boolean
        Throw New CEntryException()
    End Function

End Class
