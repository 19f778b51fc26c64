Imports DorviRel

''' <summary>
''' メイン画面。電子納品フォルダを開き、チェックフォルダとチェック項目を選んでチェックを実行し、エラーを一覧表示する。
''' </summary>
''' <remarks>閲覧と登録の画面は tabMain にタブとして加わる。</remarks>
Public Class FrmMain

    ''' <summary>
    ''' 電子納品フォルダを開く
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        If fbdSource.ShowDialog(Me) <> DialogResult.OK Then
            Return
        End If
        CEnv.SourceFolderPath = fbdSource.SelectedPath
        ' SourceFolderPath keeps the selection as chosen. FinalSourceFolderPath is the form that
        ' the checks and the entry tree join with "\" to build paths.
        CEnv.FinalSourceFolderPath = CEnv.PathEndsWithoutBackslash(fbdSource.SelectedPath)
        txtFolder.Text = CEnv.FinalSourceFolderPath

        ' 納品フォルダ直下の索引XML
        Dim index_file As String = ""
        ' Cleared before the lookup so that a failing GetIndexXml cannot leave the index path of a
        ' previously opened folder.
        CDeliveryInfo.IndexXmlPath = ""
        CUtility.GetIndexXml(index_file)
        CDeliveryInfo.IndexXmlPath = index_file
        ' Registration needs the index XML, so it is enabled only when one was found.
        btnRegister.Enabled = (index_file <> "")

        lvError.Items.Clear()
        flpFolders.Controls.Clear()
        ' Init decides whether a check can run. On False the folder checkboxes stay empty and the
        ' method stops before rebuilding the tree.
        btnCheck.Enabled = CCheckFolderManager.Init()
        If Not btnCheck.Enabled Then
            Return
        End If

        ' 見つかったチェックフォルダ（見つからないものは選択不可、Visible が False のものは表示しない）
        For Each key As String In CCheckFolderManager.TargetTitleMap.Keys
            Dim info As CCheckFolderInfo = CCheckFolderManager.TargetTitleMap(key)
            If info.Visible Then
                Dim chk As New CheckBox()
                chk.AutoSize = True
                chk.Text = info.Title
                chk.Checked = info.Checked
                chk.Enabled = info.Enable
                ' Tag holds the same CCheckFolderInfo that is stored in TargetTitleMap.
                ' chkFolder_CheckedChanged therefore writes the choice straight into the map that
                ' btnCheck_Click reads.
                chk.Tag = info
                AddHandler chk.CheckedChanged, AddressOf chkFolder_CheckedChanged
                flpFolders.Controls.Add(chk)
            End If
        Next

        ShowEntryTree()

    End Sub

    ''' <summary>
    ''' チェックフォルダの選択
    ''' </summary>
    Private Sub chkFolder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chk As CheckBox = CType(sender, CheckBox)
        CType(chk.Tag, CCheckFolderInfo).Checked = chk.Checked
        ' The tree is rebuilt on each change because ShowEntryTree leaves out unselected folders.
        ShowEntryTree()
    End Sub

    ''' <summary>
    ''' チェック項目の選択
    ''' </summary>
    Private Sub chkItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkItem0.CheckedChanged, chkItem1.CheckedChanged, chkItem2.CheckedChanged, chkItem3.CheckedChanged, chkItem4.CheckedChanged, chkItem5.CheckedChanged, chkItem6.CheckedChanged
        Dim chk As CheckBox = CType(sender, CheckBox)
        ' Each chkItem's Tag must hold a CCheckItemManager.ItemKind, or the cast fails.
        CCheckItemManager.SelectedMap(CType(chk.Tag, CCheckItemManager.ItemKind)) = chk.Checked
    End Sub

    ''' <summary>
    ''' 開いている電子納品の転送登録（常駐プログラムがサーバへ転送する）
    ''' </summary>
    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Using dlg As New FrmRegister(New CMediaManageInfo)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' チェック実行
    ''' </summary>
    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click

        CLog.WriteLine(CLog.Level.Debug, "start")
        Me.Cursor = Cursors.WaitCursor
        lvError.Items.Clear()
        ' Emptied before each run so that values from an earlier check do not carry over.
        CEnv.ICON_BIMCIM.Clear()

        ' フォルダ・ファイルの存在チェックの指定。BIM/CIM は R04_03 以降が納品フォルダ直下、それより前は ICON の下。
        Dim is_root_bimcim As Boolean = CUtility.JpYearToValue(CMultiYearManager.GetJpYear(CDeliveryInfo.IndexXmlPath)) >= CUtility.JpYearToValue("R04_03")
        CCheckFolderManager.ICONCheckBoxFlag = chkICON.Checked
        CCheckFolderManager.CIMCheckBoxFlag = chkCIM.Checked
        ' At most one of the two BIM/CIM flags is True. The checkbox decides whether BIM/CIM is
        ' checked at all, and the index year picks the location.
        CCheckFolderManager.BIMCIMCheckBoxFlag = chkBIMCIM.Checked And Not is_root_bimcim
        CCheckFolderManager.rootBIMCIMCheckBoxFlag = chkBIMCIM.Checked And is_root_bimcim

        ' チェックするフォルダのXMLファイル（納品フォルダからの相対パス）
        Dim target_keys As New List(Of String)
        Dim target_xml_files As New List(Of String)
        Dim target_xml_checks As New List(Of Boolean)
        For Each key As String In CCheckFolderManager.TargetTitleMap.Keys
            Dim info As CCheckFolderInfo = CCheckFolderManager.TargetTitleMap(key)
            ' Only the immediate parent's Checked is tested, and folders with no XmlFile are
            ' skipped. The three lists grow together, so index i names the same folder in each.
            If info.Checked And info.Enable And info.XmlFile <> "" And (info.Parent Is Nothing OrElse info.Parent.Checked) Then
                target_keys.Add(key)
                target_xml_files.Add(GetXmlRelativePath(info))
                target_xml_checks.Add(True)
            End If
        Next

        Dim err_mes_list As New List(Of String)
        ' A failed XML check is reported but does not stop the run; the rule checks below still
        ' execute.
        If Not CCheckFolderManager.XmlErrorCheck(target_xml_files, target_xml_checks, err_mes_list) Then
            CLog.WriteMessage(CLog.Level.Warning, String.Join(vbCrLf, err_mes_list), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

        Dim err_list As New List(Of CErrFileInfo)
        Dim rule_manager As New CRuleManager
        rule_manager.BaseFolderName = CEnv.FinalSourceFolderPath
        For i As Integer = 0 To target_keys.Count - 1
            ' Each pass gives the rule checks one folder XML's full path and its key. Findings are
            ' appended to the shared err_list, while the status label shows the file being
            ' checked.
            Dim target_xml_filepath As String = CEnv.FinalSourceFolderPath & "\" & target_xml_files(i)
            sl_xml_filename.Text = target_xml_files(i)
            rule_manager.ExecuteCheck(target_xml_filepath, err_list, sl_xml_filename, target_keys(i))
            rule_manager.IndexPhotoCheck(target_xml_filepath, err_list, sl_xml_filename, target_keys(i))
        Next
        ' Runs once after the per-folder loop, against EXIST_CHECK.XML in the rules folder.
        rule_manager.ExecuteExistCheck(CFiles.GetRuleDir() & "\EXIST_CHECK.XML", err_list)

        Dim exist_check As New CheckExistFolderAndFiles
        ' All six checks append to the same err_list, so their errors follow the rule-check
        ' errors.
        exist_check.CheckICONAndBIMCIMFolder(err_list)
        exist_check.CheckEssentialBIMCIMFiles(err_list)
        exist_check.CheckRootBIMCIMFolder(err_list)
        exist_check.CheckEssentialRootBIMCIMFiles(err_list)
        exist_check.CheckICONAndCIMFolder(err_list)
        exist_check.CheckEssentialCIMFiles(err_list)

        ' エラー一覧（メッセージ１件につき１行）
        lvError.BeginUpdate()
        ' One row is added per message: a file with three messages gives three rows. The columns
        ' are file name, tag, contents, line number and message.
        For Each err_file_info As CErrFileInfo In err_list
            For Each err_node_msg As CErrNodeMsg In err_file_info.ErrNodeMsgList
                Dim error_item As New CErrorListViewItem()
                error_item.Text = err_file_info.Filename
                error_item.Fullpath = err_file_info.Fullpath
                error_item.SubItems.Add(err_node_msg.TagName)
                error_item.SubItems.Add(err_node_msg.Contents)
                error_item.SubItems.Add(err_node_msg.LineNumber)
                error_item.SubItems.Add(err_node_msg.Message)
                lvError.Items.Add(error_item)
            Next
        Next
        lvError.EndUpdate()

        ' The count is of rows, that is, messages rather than files.
        sl_xml_filename.Text = String.Format("チェック終了　エラー {0} 件", lvError.Items.Count)
        Me.Cursor = Cursors.Default
        CLog.WriteLine(CLog.Level.Debug, "finish")

    End Sub

    ''' <summary>
    ''' チェックフォルダのXMLファイルの、納品フォルダからの相対パス
    ''' </summary>
    ''' <remarks>索引XMLの項目は、その対象（Target）がXMLファイル名で、納品フォルダ直下にある。</remarks>
    Private Function GetXmlRelativePath(ByVal info As CCheckFolderInfo) As String
        Dim relative_path As String = info.XmlFile
        ' For example, Target "SUB" with XmlFile "X.XML", whose parent has Target "TOP" and no
        ' parent of its own, gives "TOP\SUB\X.XML".
        If info.XmlFile <> info.Target Then
            Dim folder As CCheckFolderInfo = info
            Do While folder IsNot Nothing
                relative_path = folder.Target & "\" & relative_path
                folder = folder.Parent
            Loop
        End If
        Return relative_path
    End Function

    ''' <summary>
    ''' 台帳（一覧表）の元のXMLファイル
    ''' </summary>
    Private m_LedgerXmlPath As String = ""

    ''' <summary>
    ''' 台帳（一覧表）の内容
    ''' </summary>
    Private m_LedgerBuilder As CXmlTreeBuilder = Nothing

    ''' <summary>
    ''' 納品フォルダのエントリツリーを表示する（選択されていないチェックフォルダは表示しない）
    ''' </summary>
    Private Sub ShowEntryTree()
        ' Clearing lvXml and disabling btnField drops any ledger shown for the previous tree.
        tvEntry.Nodes.Clear()
        lvXml.Clear()
        btnField.Enabled = False
        Dim entry_manager As New CEntryManager(CEnv.FinalSourceFolderPath)
        Dim err_list As New List(Of CErrFileInfo)
        ' The tree is filled only when both loading the index XML and rebuilding succeed;
        ' otherwise it stays empty. Errors gathered in err_list are not displayed.
        If entry_manager.LoadViewXml(CDeliveryInfo.IndexXmlPath, err_list) AndAlso entry_manager.ReBuildTreeInfo() Then
            entry_manager.SetTreeView(tvEntry.Nodes)
            tvEntry.ExpandAll()
        End If
    End Sub

    ''' <summary>
    ''' 選んだエントリのXMLファイルの内容を表示し、エントリの行へ移る
    ''' </summary>
    Private Sub tvEntry_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvEntry.AfterSelect
        btnField.Enabled = False
        ' Each node in tvEntry is expected to be a CEntryTreeNode, or the cast fails.
        Dim entry_info As CEntryInfo = CType(e.Node, CEntryTreeNode).EntryInfo
        If entry_info Is Nothing OrElse entry_info.GetAncestorXmlFileInfo() Is Nothing Then
            Return
        End If
        ' The XML is read from disk again on each selection, so the view shows the file's current
        ' content.
        Dim xml_path As String = entry_info.GetAncestorXmlFileInfo().FullName
        Try
            Dim dom As New Xml.XmlDocument
            CUtility.XmlLoadSafe(dom, xml_path)
            Dim xml_tree_builder As New CXmlTreeBuilder
            xml_tree_builder.Build(dom.DocumentElement)
            xml_tree_builder.ShowNarrowDownListView(lvXml, entry_info, xml_path)
        Catch ex As Exception
            ' On any load or build failure the list is cleared rather than left showing the
            ' previous entry.
            CLog.WriteLine(CLog.Level.ERROR, ex.Message & " xml_path=" & xml_path)
            lvXml.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' エントリのダブルクリック：台帳のエントリ（DoubleClick に台帳のXSL名）なら台帳（一覧表）を表示する
    ''' </summary>
    Private Sub tvEntry_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvEntry.NodeMouseDoubleClick
        Dim entry_info As CEntryInfo = CType(e.Node, CEntryTreeNode).EntryInfo
        If entry_info Is Nothing OrElse entry_info.DoubleClick = "" OrElse entry_info.GetAncestorXmlFileInfo() Is Nothing Then
            Return
        End If
        ' エントリのXMLファイルを台帳のXSLで BLOCK_INFO / ELEM_INFO のXMLにする
        m_LedgerXmlPath = entry_info.GetAncestorXmlFileInfo().FullName
        Try
            Dim xsl_transform As New Xml.Xsl.XslCompiledTransform()
            ' DoubleClick holds an XSL file name relative to the view folder.
            xsl_transform.Load(CFiles.GetViewDir & "\" & entry_info.DoubleClick)
            Dim memory_stream As New IO.MemoryStream()
            ' XmlWriter.Create with default settings does not close the MemoryStream. Disposing
            ' the writer at the end of Using flushes the output and leaves the stream open to be
            ' rewound and read.
            Using xml_reader As Xml.XmlReader = CUtility.XmlDtdReaderCreateSafe(m_LedgerXmlPath), writer As Xml.XmlWriter = Xml.XmlWriter.Create(memory_stream)
                xsl_transform.Transform(xml_reader, writer)
            End Using
            ' Rewinds so the reader starts at the first transformed byte.
            memory_stream.Position = 0
            m_LedgerBuilder = New CXmlTreeBuilder
            m_LedgerBuilder.Build(Xml.XmlReader.Create(memory_stream))
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERROR, ex.Message & " xml_path=" & m_LedgerXmlPath)
            Return
        End Try
        ' Reached only when the transform and the build both succeed.
        ShowLedger()
    End Sub

    ''' <summary>
    ''' 台帳（一覧表）を表示する（SELECT_FIELD.XML で表示しないとした列は隠す）
    ''' </summary>
    Private Sub ShowLedger()
        Dim select_field_manager As New CSelectFieldManager
        select_field_manager.Load(m_LedgerXmlPath)
        ' The field map is reloaded on each display, so a selection saved in btnField_Click takes
        ' effect on the next ShowLedger.
        m_LedgerBuilder.ShowMatrixListView(lvXml, select_field_manager.Map)
        ' btnField is enabled only here, so m_LedgerBuilder and m_LedgerXmlPath are already set
        ' whenever btnField_Click runs.
        btnField.Enabled = True
    End Sub

    ''' <summary>
    ''' 台帳の表示項目の選択（SELECT_FIELD.XML に保存する）
    ''' </summary>
    Private Sub btnField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnField.Click
        Dim select_field_manager As New CSelectFieldManager
        select_field_manager.Load(m_LedgerXmlPath)
        Using frm As New FrmSelectField(m_LedgerBuilder.TitleList, select_field_manager.Map)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                ' Cancelling leaves both the saved selection and the current display unchanged.
                select_field_manager.Reflect(m_LedgerXmlPath, frm.FieldMap)
                ShowLedger()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' 画像ファイルへのリンクの行のダブルクリック：そのファイルを開く
    ''' </summary>
    Private Sub lvXml_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvXml.DoubleClick
        ' Only rows of type CErrorListViewItem carry a path; other rows are ignored.
        If lvXml.SelectedItems.Count = 0 OrElse Not TypeOf lvXml.SelectedItems(0) Is CErrorListViewItem Then
            Return
        End If
        Dim fullpath As String = CType(lvXml.SelectedItems(0), CErrorListViewItem).Fullpath
        If fullpath = "" Then
            Return
        End If
        Try
            ' Process.Start with a file path opens the file with the program associated with its
            ' type. Failures are only logged.
            Process.Start(fullpath)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERROR, ex.Message & " fullpath=" & fullpath)
        End Try
    End Sub

End Class
