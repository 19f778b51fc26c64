' Represents a file entry in the entry tree. Its name is set from element text through SetText,
' and it can hold child entries of its own. SetTreeView reads FullName and IsVirtual, so SetPath
' and SetVirtualMark need to run first for its existence checks and branch choice to work.
' GetFullpathMap maps upper-cased file names to full paths across the subtree, and
' GetParentDirInfo climbs through nested file entries to the nearest directory entry.
Option Compare Text

Imports System.IO
Imports DorviRel

Public Class CFileInfo
    Inherits CEntryInfo

    Private m_IsXsl As Boolean = False
    Public Sub New()
    End Sub
    Public Sub New(ByVal value As String)
        Me.Name = value
    End Sub
    ''' <summary>
    ''' Add only appends to Children; the child's Parent is set by the caller, as BreakDown in the
    ''' tree builder does.
    ''' </summary>
    Public Overrides Function Add(ByVal entry As CEntryInfo) As Boolean
        Me.Children.Add(entry)
        Return True
    End Function
    Public Property IsXsl As Boolean
        Get
            Return Me.m_IsXsl
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsXsl = value
        End Set
    End Property
    ''' <summary>
    ''' テキストを設定する
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    Public Overrides Function SetText(text As String) As Boolean
        ' Each text node replaces the name, so the last text node of the element wins.
        Me.Name = text
        Return True
    End Function
    Public Overrides Function Clone() As Object
        Return DeepCopy()
    End Function
    ''' <summary>
    ''' シャロウコピー
    ''' </summary>
    ''' <returns></returns>
    Public Function ShallowCopy() As CFileInfo
        ' MemberwiseClone copies field values, so the result shares this entry's Children list
        ' until DeepCopy replaces it.
        Return CType(Me.MemberwiseClone(), CFileInfo)
    End Function
    ''' <summary>
    ''' ディープコピー
    ''' </summary>
    ''' <returns></returns>
    Public Function DeepCopy() As CFileInfo
        ' As in CDirInfo, the copy gets its own list of cloned children.
        Dim cloneObj As CFileInfo = Me.ShallowCopy()
        cloneObj.Children = New List(Of CEntryInfo)
        For Each child As CEntryInfo In Me.Children
            ' Each child's own Clone is used, so a CFileInfo child is copied recursively through
            ' this same method.
            cloneObj.Children.Add(child.Clone)
        Next
        Return cloneObj
    End Function
    ''' <summary>
    ''' パス名を設定する
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <returns></returns>
    Public Overrides Function SetPath(ByVal path_name As String) As Boolean
        ' VB "=" treats a Nothing SubDir as "". For example, with path "C:\d", SubDir "sub" and
        ' Name "a.xml", Path becomes "C:\d\sub" and FullName "C:\d\sub\a.xml".
        If Me.SubDir = "" Then
            Me.Path = path_name
        Else
            Me.Path = path_name & "\" & Me.SubDir
        End If
        Me.FullName = Me.Path & "\" & Me.Name
        ' Children are placed under path_name plus their own SubDir, not under this file's Path,
        ' and they are not recursed into. For example, a child with SubDir "x" gets "C:\d\x".
        For Each entry_info As CEntryInfo In Me.Children
            If entry_info.SubDir = "" Then
                entry_info.Path = path_name
            Else
                entry_info.Path = path_name & "\" & entry_info.SubDir
            End If
            entry_info.FullName = entry_info.Path & "\" & entry_info.Name
        Next
        Return True
    End Function
    ''' <summary>
    ''' エントリー名に対応する展開エントリーフルパス名の列を返す
    ''' </summary>
    ''' <param name="path_name">起点パス名称</param>
    ''' <param name="entry_name">エントリー名称</param>
    ''' <returns></returns>
    Public Overrides Function GetExpandEntries(ByVal path_name As String, ByVal entry_name As String) As String()
        ' Returns Nothing when the folder is missing. Otherwise it returns the paths of files
        ' matching entry_name used as a pattern, such as "*.xml", combined with the searched
        ' folder.
        Dim full_path_name As String = path_name
        If Me.SubDir <> "" Then
            full_path_name = full_path_name & "\" & Me.SubDir
        End If
        If Not Directory.Exists(full_path_name) Then
            Return Nothing
        Else
            Return Directory.GetFiles(full_path_name, entry_name)
        End If
    End Function
    ''' <summary>
    ''' ツリービューコントロールを初期化する
    ''' </summary>
    ''' <param name="tree_node_col"></param>
    ''' <returns></returns>
    Public Overrides Function SetTreeView(ByRef tree_node_col As TreeNodeCollection) As Boolean
        Dim tree_node As CEntryTreeNode = Nothing
        ' Virtual entries are shown unless IsReal is set and the file is missing. Dummy entries
        ' are always shown. Other entries need the file to exist. A skipped entry returns True, so
        ' its siblings are still processed.
        If Me.IsVirtual Then
            If Me.IsReal AndAlso Not File.Exists(Me.FullName) Then Return True
            tree_node = New CEntryTreeNode
            If Me.Title = "" Then
                tree_node.Text = Me.Name
            Else
                tree_node.Text = Me.Title & " (" & Me.Name & ")"
            End If
            tree_node.ImageIndex = CEntryInfo.IconNumber.FLOPPY
            tree_node.SelectedImageIndex = CEntryInfo.IconNumber.FLOPPY
            tree_node.Checked = True
            tree_node_col.Add(tree_node)
            tree_node.EntryInfo = Me
            For Each entry_info As CEntryInfo In Me.Children
                ' A False from any child stops the loop and is passed up.
                If Not entry_info.SetTreeView(tree_node.Nodes) Then Return False
            Next
            Return True
        ElseIf Me.IsDummy Then
            tree_node = New CEntryTreeNode
            tree_node.Text = Me.Name
            tree_node.ImageIndex = 3
            tree_node.SelectedImageIndex = 3
            tree_node.Checked = True
            tree_node_col.Add(tree_node)

            For Each entry_info As CEntryInfo In Me.Children
                If Not entry_info.SetTreeView(tree_node.Nodes) Then Return False
            Next
            Return True
        Else
            If Not File.Exists(Me.FullName) Then Return True
            tree_node = New CEntryTreeNode
            If Me.Title Is Nothing OrElse Me.Title = "" Then
                tree_node.Text = Me.Name
            Else
                tree_node.Text = Me.Title & " (" & Me.Name & ")"
            End If
            tree_node.ImageIndex = CEntryInfo.IconNumber.FLOPPY
            tree_node.SelectedImageIndex = CEntryInfo.IconNumber.FLOPPY
            tree_node.Checked = True
            ' A non-empty DoubleClick switches the icon from FLOPPY to LEDGER.
            If Me.DoubleClick <> "" Then
                tree_node.ImageIndex = CEntryInfo.IconNumber.LEDGER
                tree_node.SelectedImageIndex = CEntryInfo.IconNumber.LEDGER
            End If
            ' A node that is not visible is never added to the collection, yet its children are
            ' still built under it, so they do not appear either.
            If Me.Visible Then
                tree_node_col.Add(tree_node)
            End If
            tree_node.EntryInfo = Me
            For Each entry_info As CEntryInfo In Me.Children
                If Not entry_info.SetTreeView(tree_node.Nodes) Then Return False
            Next
            Return True
        End If
    End Function
    ''' <summary>
    ''' xsl による展開
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ExpandByXsl() As Boolean
        ' File entries do nothing here and report success.
        Return True
    End Function
    ''' <summary>
    ''' 仮想マークの設定
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function SetVirtualMark() As Boolean
        ' IsVirtual is always the opposite of IsReal, and the mark is applied through the whole
        ' subtree.
        If Me.IsReal Then
            Me.IsVirtual = False
        Else
            Me.IsVirtual = True
        End If
        For Each entry_info As CEntryInfo In Me.Children
            entry_info.SetVirtualMark()
        Next
        Return True
    End Function
    ''' <summary>
    ''' 親のディレクトリエントリー情報を返す
    ''' </summary>
    ''' <returns></returns>
    Public Function GetParentDirInfo() As CDirInfo
        ' Nested file entries are climbed recursively. For example, a file inside a file inside a
        ' directory returns that directory; a parent of any other type returns Nothing.
        Dim parent As CEntryInfo = Me.Parent
        If parent Is Nothing Then
            Return Nothing
        ElseIf TypeOf parent Is CDirInfo Then
            Return CType(parent, CDirInfo)
        ElseIf TypeOf parent Is CFileInfo Then
            Return CType(parent, CFileInfo).GetParentDirInfo()
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' フルパスのマップを作成する
    ''' </summary>
    ''' <param name="fullpath_map"></param>
    ''' <returns></returns>
    Public Overrides Function GetFullpathMap(fullpath_map As Dictionary(Of String, String)) As Boolean
        ' Keys are upper-cased file names only, so "C:\a\Data.xml" gives "DATA.XML". When two
        ' entries share a name, the first one added keeps the key.
        Dim base_filename As String = UCase(IO.Path.GetFileName(Me.FullName))
        If Not fullpath_map.ContainsKey(base_filename) Then
            fullpath_map.Add(base_filename, Me.FullName)
        End If
        For Each entry_info As CEntryInfo In Me.Children
            entry_info.GetFullpathMap(fullpath_map)
        Next
        Return True
    End Function
    ''' <summary>
    ''' エントリー情報クラスのデバッグ出力
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Dump(ByVal sw As StreamWriter, ByVal level_number As Integer) As Boolean
        ' Only flags that are True, Visible when it is False, and strings that are not Nothing are
        ' written as attributes; children are indented one level deeper.
        CUtility.Indent(sw, level_number)
        sw.Write("<FileInfo Name=" & Me.Name & " Path=" & Me.Path & " FullName=" & Me.FullName)
        If Me.Title IsNot Nothing Then sw.Write(" Title=" & Me.Title)
        If Me.IsDummy Then sw.Write(" IsDummy=" & Me.IsDummy)
        If Me.IsVirtual Then sw.Write(" IsVirtual=" & Me.IsVirtual)
        If Me.IsReal Then sw.Write(" IsReal=" & Me.IsReal)
        If Me.IsWildCard Then sw.Write(" IsWildCard=" & Me.IsWildCard)
        If Me.IsXsl Then sw.Write(" IsXsl=" & Me.IsXsl)
        If Me.TargetTag IsNot Nothing Then sw.Write(" TargetTag=" & Me.TargetTag)
        If Me.Id IsNot Nothing Then sw.Write(" Id=" & Me.Id)
        If Me.SubDir IsNot Nothing Then sw.Write(" SubDir=" & Me.SubDir)
        If Me.IsManager Then sw.Write(" IsManager=" & Me.IsManager)
        If Me.IsManagerDirect Then sw.Write(" IsManagerDirect=" & Me.IsManagerDirect)
        If Not Me.Visible Then sw.Write(" Visible=" & Me.Visible)
        If Me.Parent IsNot Nothing Then sw.Write(" ParentName=" & Me.Parent.Name)
        sw.WriteLine(" />")
        For Each entry_info As CEntryInfo In Me.Children
            entry_info.Dump(sw, level_number + 1)
        Next
        CUtility.Indent(sw, level_number)
        sw.WriteLine("</FileInfo>")
        Return True
    End Function
End Class
