' Represents a directory node in the entry tree and carries the per-directory steps of the tree
' rebuild. SetPath assigns Path and FullName top-down and replaces wildcard children with one
' clone per matching directory. SetXmlFileInfo picks each directory's index XML file. ExpandByXsl
' runs an XSL transform over the nearest manager index file and splices the resulting subtree in
' place of an XSL child, and SetTreeView then turns the tree into TreeView nodes. Each step
' recurses through Children, and the Children list is rewritten only after its enumeration ends,
' through parallel index and entry stacks. With Option Compare Text, string = and <> comparisons
' in this file ignore case.
Option Compare Text

Imports DorviRel

''' <summary>
''' エントリ情報(ディレクトリ情報)
''' </summary>
Public Class CDirInfo
    Inherits CEntryInfo

    ''' <summary>
    ''' 初期化処理を行います(フォルダ名指定時)
    ''' </summary>
    Public Sub New(ByVal target As String)
        ' エントリ名を設定
        Name = target
    End Sub

    ''' <summary>
    ''' 指定されたキーを持っているか検索します
    ''' </summary>
    ''' <param name="xml_node"></param>
    ''' <param name="search_key"></param>
    ''' <returns></returns>
    Public Function HaveKey(ByVal xml_node As System.Xml.XmlNode, ByVal search_key As String) As Boolean
        ' InnerText includes the text of all descendants, so a node matches only when its whole
        ' concatenated text equals the key, ignoring case; otherwise each child is searched
        ' depth-first and the first hit ends the search.
        If UCase(xml_node.InnerText) = UCase(search_key) Then
            Return True
        End If
        '子ノードをチェック
        For Each child As System.Xml.XmlNode In xml_node.ChildNodes
            If HaveKey(child, search_key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 複製操作を行います
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Clone() As Object
        ' Clone always produces a deep copy, so a cloned directory gets its own Children list
        ' holding cloned entries.
        Return DeepCopy()
    End Function

    ''' <summary>
    ''' 浅い複製操作を行います
    ''' </summary>
    ''' <returns></returns>
    Public Function ShallowCopy() As CDirInfo
        ' MemberwiseClone copies field references, so the copy shares the same Children list and
        ' Parent as the original until DeepCopy replaces the list.
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' 深い複製操作を行います
    ''' </summary>
    ''' <returns></returns>
    Public Function DeepCopy() As CDirInfo
        Dim cloneObj As CDirInfo
        ' まずは失敗したときを考えて、単純にMemberwiseCloneメソッドを呼び出す
        cloneObj = Me.ShallowCopy
        ' 深いクローン操作
        cloneObj.Children = New List(Of CEntryInfo)
        ' The copy's list was just replaced, so adding here leaves the original's Children
        ' untouched; each child goes through its own Clone, so subdirectories are copied deeply in
        ' turn.
        For Each child As CEntryInfo In Me.Children
            cloneObj.Children.Add(child.Clone)
        Next
        Return cloneObj
    End Function

    ''' <summary>
    ''' 子となるエントリをリストに登録する
    ''' </summary>
    ''' <param name="entry"></param>
    ''' <returns></returns>
    Public Overrides Function Add(ByVal entry As CEntryInfo) As Boolean
        ' Unlike the base class, which throws, a directory accepts any entry, duplicates included,
        ' and always reports True; Parent is not set here.
        Children.Add(entry)
        Return True
    End Function

    ''' <summary>
    ''' 指定されたパスをフルパスにする
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <returns></returns>
    Public Overrides Function SetPath(ByVal path_name As String) As Boolean
        ' 新しいパスを設定
        If IsVirtual Then
            ' 起点のパスとする
            Path = path_name
        Else
            ' FileInfo.FullNameはフルパスで設定済みであること
            If IsRoot OrElse Name = "." Then
                ' A virtual directory, a root and the "." entry all start from the caller's path
                ' without adding their own name.
                Path = path_name
            Else
                ' Otherwise the name is appended, e.g. path_name "base" and Name "A" give
                ' "base\A".
                Path = path_name & "\" & Name
            End If
        End If
        ' SubDir adds one more level below the directory, so the same example with SubDir "B" ends
        ' at "base\A\B", and that is the path the children receive.
        If SubDir <> "" Then
            ' 下にサブディレクトリが有り
            Path = Path & "\" & SubDir
        End If
        ' For a directory FullName equals Path; SetTreeView reads it for the on-disk existence
        ' check before a node is shown.
        FullName = Path
        ' ワイルドカードの場所を記録するスタック
        Dim expanded_stack As New Stack(Of List(Of CEntryInfo))
        Dim index_stack As New Stack(Of Integer)
        Dim i As Integer = 0
        ' 子ノードのパスを設定する
        For Each child As CEntryInfo In Children
            ' A wildcard child is not itself given a path; it is expanded against this directory's
            ' Path, with its name used as the search pattern.
            If child.IsWildCard Then
                ' 子ノード
                Dim entries As New List(Of CEntryInfo)
                ' ワイルドカードを展開する
                Dim full_paths As String() = child.GetExpandEntries(Path, child.Name)
                ' Nothing means the directory does not exist, and the wildcard child then stays in
                ' the list unexpanded; an empty array still pushes an empty list, which removes
                ' the wildcard child without replacement.
                If full_paths IsNot Nothing Then
                    For Each full_path As String In full_paths
                        ' Each match gets its own deep clone of the wildcard entry, renamed to the
                        ' matched directory name, marked non-wildcard, reparented here and given
                        ' paths recursively, so wildcards nested below it expand too.
                        Dim expand_entry As CEntryInfo = child.Clone
                        expand_entry.Name = System.IO.Path.GetFileName(full_path)
                        expand_entry.IsWildCard = False
                        expand_entry.Parent = Me
                        expand_entry.SetPath(Path)
                        entries.Add(expand_entry)
                    Next
                    expanded_stack.Push(entries)
                    index_stack.Push(i)
                End If
            Else
                ' Non-wildcard children, file entries included, get their paths recursively from
                ' this directory's Path.
                child.SetPath(Path)
            End If
            i = i + 1
        Next
        ' Enumerating a Stack yields the most recently pushed index first, which matches Pop
        ' order, so splicing runs from the highest index down and lower indexes stay valid; e.g.
        ' wildcards at 1 and 3 expanding to 2 and 4 entries are replaced at 3 first, then at 1.
        For Each index As Integer In index_stack
            ' ワイルドカードを含んでいた場所に展開したファイルを登録する
            Children.RemoveAt(index)
            Children.InsertRange(index, expanded_stack.Pop)
        Next
        Return True
    End Function

    ''' <summary>
    ''' XML_FILE_INFOを設定する
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function SetXmlFileInfo() As Boolean
        'インデックスファイルを探して設定する
        For Each child As CEntryInfo In Children
            ' Subdirectories get their own XmlFileInfo recursively; only the first file child with
            ' an .XML extension, in list order, becomes this directory's index file, and an
            ' already set XmlFileInfo is kept.
            If TypeOf child Is CDirInfo Then
                ' ディレクトリの場合、再帰的にSetXmlFileInfo()を呼び出す
                CType(child, CDirInfo).SetXmlFileInfo()
            ElseIf UCase(System.IO.Path.GetExtension(child.Name)) = ".XML" AndAlso XmlFileInfo Is Nothing Then
                ' 拡張子がXMLの場合(ファイル名に関わらず...)
                XmlFileInfo = child
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' 指定されたエントリをディレクトリ内から列挙する
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <param name="entry_name"></param>
    ''' <returns></returns>
    Public Overrides Function GetExpandEntries(ByVal path_name As String, ByVal entry_name As String) As String()
        ' Nothing tells SetPath to leave the wildcard unexpanded; otherwise the result holds full
        ' paths of matching subdirectories only, not files, and SetPath keeps just the last
        ' segment of each.
        If System.IO.Directory.Exists(path_name) = False Then
            Return Nothing
        End If
        Return System.IO.Directory.GetDirectories(path_name, entry_name)
    End Function

    ''' <summary>
    ''' ツリービューのノードにエントリを追加する
    ''' </summary>
    ''' <param name="tree_node_col"></param>
    ''' <returns></returns>
    Public Overrides Function SetTreeView(ByRef tree_node_col As System.Windows.Forms.TreeNodeCollection) As Boolean
        ' A root directory produces no node of its own; its children are added straight to the
        ' given collection, and the first child that reports False stops the walk.
        If IsRoot Then
            ' ルートディレクトリ
            For Each child As CEntryInfo In Children
                If child.SetTreeView(tree_node_col) = False Then
                    Return False
                End If
            Next
        Else
            ' IfParentDtd filters by the DTD revision of the nearest ancestor index file: a value
            ' beginning with "!" hides the entry when the revision equals the rest of the value,
            ' and any other value hides it when the revision differs; e.g. "!3" with revision "3"
            ' hides, "3" with revision "4" hides. Hiding returns True so siblings are still
            ' processed.
            If IfParentDtd IsNot Nothing AndAlso IfParentDtd <> "" Then
                ' The lookup starts at Parent, so this directory's own index file does not decide
                ' its visibility; with no ancestor index file the filter is skipped.
                Dim xml_file_info As CFileInfo = Parent.GetAncestorXmlFileInfo()
                If xml_file_info IsNot Nothing Then
                    Dim cur_dtd_rev As String = ""
                    Dim cur_dtd_suffix As String = ""
                    CUtility.GetDtdApplyBasis(xml_file_info.FullName, cur_dtd_rev, cur_dtd_suffix)
                    If IfParentDtd.StartsWith("!") Then
                        If IfParentDtd.Substring(1) = cur_dtd_rev Then
                            Return True
                        End If
                    ElseIf IfParentDtd <> cur_dtd_rev Then
                        Return True
                    End If
                End If
            End If
            ' Real or non-virtual directories must exist on disk at FullName, so SetPath has to
            ' have run first; virtual ones are shown without this check.
            If IsReal OrElse IsVirtual = False Then
                ' 実体のあるディレクトリの場合、ディレクトリの存在を確認する
                If System.IO.Directory.Exists(FullName) = False Then
                    ' 存在しない場合は登録スキップ
                    Return True
                End If
            End If
            'ノードを作成
            Dim node As New CEntryTreeNode()
            With node
                ' The "." entry shows only its title with the root icon; other directories show
                ' Title, Name or "Title (Name)" depending on which is empty, e.g. Title "Docs" and
                ' Name "A" give "Docs (A)".
                If Name = "." Then
                    .Text = Title
                    .ImageIndex = CEntryInfo.IconNumber.ROOT
                    .SelectedImageIndex = CEntryInfo.IconNumber.ROOT
                Else
                    If Name = "" Then
                        .Text = Title
                    ElseIf Title = "" Then
                        .Text = Name
                    Else
                        .Text = Title & " (" & Name & ")"
                    End If
                    .ImageIndex = CEntryInfo.IconNumber.FOLDER
                    .SelectedImageIndex = CEntryInfo.IconNumber.FOLDER
                    ' A DoubleClick target switches the folder icon to the ledger icon.
                    If DoubleClick <> "" Then
                        .ImageIndex = CEntryInfo.IconNumber.LEDGER
                        .SelectedImageIndex = CEntryInfo.IconNumber.LEDGER
                    End If
                End If
                ' The node keeps a reference to this entry so code handling the tree node can
                ' reach it.
                .EntryInfo = Me
            End With
            ' ディレクトリノードにチェックをつける
            node.Checked = True
            ' An invisible directory's node is not added, yet its children are still attached
            ' under that node below, so the whole subtree stays off the tree.
            If Visible Then
                '可視フラグが立っていればノードコレクションに登録
                tree_node_col.Add(node)
            End If
            '子ノードの処理
            For Each child As CEntryInfo In Children
                ' Children go under this directory's node; a False from any child stops the
                ' remaining siblings.
                If child.SetTreeView(node.Nodes) = False Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' XSLによる可変エントリを展開する
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ExpandByXsl() As Boolean
        '可変タグの置き換えXSLテンプレートを実行
        Dim child_stack As New Stack(Of CEntryInfo)
        ' As in SetPath, Children changes only after the loop, so each replacement subtree and its
        ' position are kept on parallel stacks.
        Dim index_stack As New Stack(Of Integer)
        Dim c_index As Integer = 0
        For Each child As CEntryInfo In Children
            ' Subdirectories expand recursively and their results are not checked; any other child
            ' is treated as a file entry, and only those flagged as XSL are transformed.
            If TypeOf child Is CDirInfo Then
                '子ノードがディレクトリならば、再帰処理
                child.ExpandByXsl()
            ElseIf CType(child, CFileInfo).IsXsl Then
                Dim tmpfile As String = ""
                Dim xml_reader As System.Xml.XmlReader = Nothing
                Try
                    Dim writer_settings As New System.Xml.XmlWriterSettings
                    ' The transform output is written into memory as Shift_JIS, tab-indented, with
                    ' an explicit XML declaration, and the tree builder reads it back from there.
                    writer_settings.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
                    writer_settings.Indent = True
                    writer_settings.IndentChars = ControlChars.Tab
                    Dim memory_stream As New System.IO.MemoryStream()
                    Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(memory_stream, writer_settings)
                    writer.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS""")

                    'インデックスファイルを入力する
                    Dim xml_file_info As CFileInfo = GetAncestorXmlFileInfo(True)
                    xml_reader = CUtility.XmlDtdReaderCreateSafe(xml_file_info.FullName)
                    Dim multi_year_record As CMultiDtdRecord = CMultiYearManager.GetMultiDtdRecordByXml(xml_file_info.FullName)
                    ' Without a year record this XSL entry stays as it is; the later children are
                    ' still expanded.
                    If multi_year_record Is Nothing Then
                        CLog.WriteLine(CLog.Level.ERROR, "multi_year_recordがNothing。xml_file_info.FullName=" & xml_file_info.FullName)
                        Exit Try
                    End If
                    Dim xsl_transform As New System.Xml.Xsl.XslCompiledTransform()
                    Dim xsltSettings As New System.Xml.Xsl.XsltSettings()
                    ' The document() function is enabled and the resolver uses the process's
                    ' default credentials, so the stylesheet can load further documents.
                    xsltSettings.EnableDocumentFunction = True
                    Dim resolver As New System.Xml.XmlUrlResolver()
                    resolver.Credentials = System.Net.CredentialCache.DefaultCredentials
                    'XSLファイルをロード
                    Dim view_dir As String = CFiles.GetViewDir
                    ' The XSL child is repointed to the view directory, and below its FullName is
                    ' set to the stylesheet actually used, so later steps and dumps show the
                    ' chosen file.
                    child.Path = view_dir
                    '既存のSURV_Data.xml ⇒ SURV_Data_2008.XSL を使用している関係で少し複雑になる
                    Dim xsl_name As String = view_dir & "\" & CUtility.GetXslBasename(xml_file_info.Name) & multi_year_record.DtdSuffix & ".XSL"
                    If CUtility.IsMatch(UCase(xml_file_info.Name), "^(SURV_)") AndAlso Not CUtility.IsMatch(UCase(xml_file_info.Name), "^(SURV_DOC)") Then
                        xsl_name = view_dir & "\" & CUtility.GetXslBasename("SURV_DATA.XML") & multi_year_record.DtdSuffix & ".XSL"
                    End If
                    CLog.WriteLine(CLog.Level.DEBUG, "ExpandByXsl() xml_file_info.FullName=" & xml_file_info.FullName & " xsl_name=" & xsl_name)
                    child.FullName = xsl_name
                    xsl_transform.Load(xsl_name, xsltSettings, resolver)
                    xsl_transform.Transform(xml_reader, writer)
                    ' Rewinding lets the builder read the output from the start.
                    memory_stream.Position = 0
                    Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(memory_stream)
                    Dim builder As New CEntryTreeBuilder()
                    ' The builder's top entry replaces this XSL child: it is parented here and
                    ' marked virtual unless it is real. A failed build leaves the XSL child in
                    ' place.
                    If builder.Build(reader) Then
                        Dim added_info As CEntryInfo = builder.Peek
                        added_info.Parent = Me
                        added_info.SetVirtualMark()
                        child_stack.Push(added_info)
                        index_stack.Push(c_index)
                    End If
                    xsl_transform = Nothing
                    writer.Close()
                    memory_stream.Close()
                Catch ex As Exception
                    ' Any failure is logged and leaves the XSL child unreplaced; the loop goes on
                    ' with the next child.
                    CLog.WriteLine(CLog.Level.ERROR, ex.Message)
                Finally
                    ' The index file is closed whether or not the transform succeeded.
                    If xml_reader IsNot Nothing Then xml_reader.Close()
                    If tmpfile <> "" AndAlso System.IO.File.Exists(tmpfile) Then
                        System.IO.File.Delete(tmpfile)
                    End If
                End Try
            End If
            c_index = c_index + 1
        Next
        ' 元のディレクトリを消して、ディレクトリを置き換える
        For Each index As Integer In index_stack
            ' Stack enumeration gives the last pushed index first, matching child_stack's Pop
            ' order, so replacements run from the highest index down. Each new subtree's BaseTag
            ' is first passed to its Parent, this directory, and climbs from there until a
            ' directory with an index file.
            Children.RemoveAt(index)
            Dim added_info As CEntryInfo = child_stack.Peek
            If added_info.Parent IsNot Nothing Then
                added_info.Parent.SetParentBaseTag(added_info.BaseTag)
            End If
            Children.Insert(index, child_stack.Pop)
        Next
        Return True
    End Function

    ''' <summary>
    ''' 仮想であるか否かをセットする
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function SetVirtualMark() As Boolean
        ' IsVirtual becomes the inverse of IsReal here and in every descendant, so only entries
        ' flagged real stay non-virtual.
        If Me.IsReal Then
            Me.IsVirtual = False
        Else
            Me.IsVirtual = True
        End If
        For Each child As CEntryInfo In Children
            child.SetVirtualMark()
        Next
        Return True
    End Function

    ''' <summary>
    ''' 指定されたtarget_tagを親へ設定する
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function SetParentBaseTag(ByVal base_tag As String) As Boolean
        ' A real root stops the upward walk; otherwise the tag is stored and passed on while this
        ' directory has no named index file, so it climbs to the first directory that has one.
        If IsVirtual = False And IsRoot = True Then
            '実体のルートディレクトリの場合、スキップ
            Return True
        End If
        BaseTag = base_tag
        If XmlFileInfo Is Nothing OrElse XmlFileInfo.Name = "" Then
            Parent.SetParentBaseTag(base_tag)
        End If
        Return True
    End Function

    ''' <summary><![CDATA[
    ''' フルパスとXmlFileInfoのマッピングテーブルを作る
    ''' ]]></summary>
    ''' <param name="fullpath_map">フルパスとXmlFileInfoのマッピングテーブル</param>
    ''' <returns>成否</returns>
    Public Overrides Function GetFullpathMap(ByVal fullpath_map As Dictionary(Of String, String)) As Boolean
        ' A directory adds nothing itself; only its descendants contribute entries to the map.
        For Each child As CEntryInfo In Children
            child.GetFullpathMap(fullpath_map)
        Next
        Return True
    End Function

    ''' <summary>
    ''' 指定されたディレクトリ名と名前が一致する最初のCdirInfoを返す
    ''' </summary>
    ''' <param name="target_name"></param>
    ''' <param name="target_title"></param>
    ''' <returns></returns>
    Public Function GetDirInfoByName(ByVal target_name As String, ByVal target_title As String) As CDirInfo
        ' The name match ignores case and is tried on this directory first, then depth-first
        ' through subdirectories. The title is checked only when it is "その他"; a name match with
        ' another title is then passed over and the search continues with the next sibling.
        If String.Compare(Name, target_name, True) = 0 Then
            Return Me
        End If
        Dim search_info As CDirInfo = Nothing
        For Each child As CEntryInfo In Children
            If TypeOf child Is CDirInfo Then
                search_info = CType(child, CDirInfo).GetDirInfoByName(target_name, target_title)
                If search_info IsNot Nothing Then
                    If target_title = "その他" Then
                        If String.Compare(search_info.Title, target_title, True) = 0 Then
                            Return search_info
                        End If
                    Else
                        Return search_info
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 自身の内容を出力する
    ''' </summary>
    ''' <param name="sw">ストリームライター</param>
    ''' <param name="level_number">階層番号</param>
    ''' <returns>成否</returns>
    Public Overrides Function Dump(ByVal sw As System.IO.StreamWriter, ByVal level_number As Integer) As Boolean
        ' Writes one self-closed line with the main fields, values unquoted, and adds each flag
        ' only when it is set; children follow one level deeper, then a closing line at this
        ' level.
        CUtility.Indent(sw, level_number)
        sw.Write("<DirInfo Name=" & Name & " Title=" & Title & " Path=" & Path & " FullName=" & FullName)
        If IsRoot Then
            sw.Write(" IsRoot=" & IsRoot)
        End If
        If IsDummy Then
            sw.Write(" IsDummy=" & IsDummy)
        End If
        If IsVirtual Then
            sw.Write(" IsVirtual=" & IsVirtual)
        End If
        If IsReal Then
            sw.Write(" IsReal=" & IsReal)
        End If
        If IsWildCard Then
            sw.Write(" IsWildCard=" & IsWildCard)
        End If
        If Parent IsNot Nothing Then
            sw.Write(" ParentName=" & Parent.Name)
        End If
        If XmlFileInfo IsNot Nothing Then
            sw.Write(" XmlFileInfo=" & XmlFileInfo.Name)
        End If
        If TargetTag IsNot Nothing Then
            sw.Write(" TargetTag=" & TargetTag)
        End If
        If Id IsNot Nothing Then
            sw.Write(" Id=" & Id)
        End If
        If BaseTag IsNot Nothing Then
            sw.Write(" BaseTag=" & BaseTag)
        End If
        If SubDir IsNot Nothing Then
            sw.Write(" SubDir=" & SubDir)
        End If
        If IsManager Then
            sw.Write(" IsManager=" & IsManager)
        End If
        If Visible = False Then
            sw.Write(" Visible=" & Visible)
        End If
        If DoubleClick IsNot Nothing Then
            sw.Write(" DoubleClick=" & DoubleClick)
        End If
        If String.IsNullOrEmpty(IfParentDtd) = False Then
            sw.Write(" IfParentDtd=" & IfParentDtd)
        End If
        sw.WriteLine(" />")
        For Each child As CEntryInfo In Children
            child.Dump(sw, level_number + 1)
        Next
        CUtility.Indent(sw, level_number)
        sw.WriteLine("</DirInfo>")
        Return True
    End Function

End Class
