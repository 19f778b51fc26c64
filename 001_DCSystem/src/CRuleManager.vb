' Checks XML files from a source folder against rule XML documents chosen by file name and year
' record. GetRuleDom maps a target file to a rule file and caches the loaded rule documents per
' instance. ExecuteCheck gates on the folder's check settings, resolves the year record, traverses
' the file with a DTD reader through CTargetNodeManager, then applies the rule and required
' checks. ExecuteExistCheck runs special checks on directories listed in an XML file, and
' IndexPhotoCheck reports a missing REGISTER folder. Every check adds a CErrFileInfo to the
' caller's list only when it holds messages; Option Compare Text makes VB's = and <> string
' comparisons case-insensitive.
Option Compare Text

Imports System.Xml
Imports DorviRel

Public Class CRuleManager

    ' m_RuleDomMap map  RULEファイル(XML)をロードしたマップ
    '               キー: ルールファイル名 値: XMLドキュメント
    Private m_RuleDomMap As New System.Collections.Generic.Dictionary(Of String, XmlDocument)

    ''' <summary>
    ''' Passed to each CTargetNodeManager built in ExecuteCheck, so set it before calling that
    ''' method.
    ''' </summary>
    Private m_BaseFolderName As String = ""
    Public Property BaseFolderName() As String
        Get
            Return m_BaseFolderName
        End Get
        Set(ByVal value As String)
            m_BaseFolderName = value
        End Set
    End Property

    ''' <summary>
    ''' ルール定義XMLドキュメントをロード
    ''' </summary>
    ''' <param name="target_xml_fullname">チェック対象ファイル名（フルパス）</param>
    ''' <param name="multi_year_record">年度管理レコード</param>
    ''' <remarks>ロードされルールdomは、m_RuleDomMapで管理します。</remarks>
    Public Function GetRuleDom(ByVal target_xml_fullname As String, ByVal multi_year_record As CMultiYearRecord) As XmlDocument

        ' Collapses file name families onto one rule file: "DRAWING01.XML" becomes "DRAWING.XML"
        ' and "ST0001.XML" becomes "STLIST.XML". The tests run in order, so a later match
        ' overrides an earlier one. StartsWith is a .NET method, so Option Compare Text does not
        ' make it case-insensitive.
        Dim rule_basename As String = IO.Path.GetFileName(target_xml_fullname)
        If rule_basename.StartsWith("DRAWING") = True Then
            rule_basename = "DRAWING.XML"
        End If
        If rule_basename.StartsWith("DLA") = True Then
            rule_basename = "DLA.XML"
        End If
        If rule_basename.StartsWith("DLI") = True Then
            rule_basename = "DLI.XML"
        End If
        If CUtility.IsMatch(rule_basename, "^ST.*\.XML$") = True Then
            rule_basename = "STLIST.XML"
        End If

        ' Keys the cache by both the rule name and the year, so the same rule file name loaded for
        ' two different years is kept as two separate documents.
        Dim rule_map_key As String = rule_basename + "@" + multi_year_record.JpYear

        Dim rule_dom As XmlDocument = Nothing
        If m_RuleDomMap.TryGetValue(rule_map_key, rule_dom) = True Then
            Return rule_dom
        End If

        '　ルールXMLファイルを読む
        Dim rule_file_name As String = CFiles.GetRuleDir() + "\" + IO.Path.GetFileNameWithoutExtension(rule_basename) + "_" + multi_year_record.JpYear + ".XML"
        ' The rule file path is the rule directory plus the base name without extension, "_", the
        ' year, and ".XML", for example DRAWING_ followed by the year and .XML. A load failure is
        ' logged and returns Nothing.
        Try
            Dim rule_dom_new As XmlDocument = New XmlDocument
            CUtility.XmlLoadSafe(rule_dom_new, rule_file_name)
            ' The document is added to the cache only after a successful load, so a failed file is
            ' retried on the next call rather than cached as missing.
            m_RuleDomMap.Add(rule_map_key, rule_dom_new)
            Return rule_dom_new
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR, ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 対象フォルダ内に必須ファイルがあるかチェックします。
    ''' </summary>
    ''' <param name="target_xml_filename">チェック対象ファイル名</param>
    ''' <param name="result_err_list">エラーリスト</param>
    Public Function ExecuteExistCheck(ByVal target_xml_filename As String, _
                                      ByVal result_err_list As System.Collections.Generic.List(Of CErrFileInfo)) As Boolean

        ' Returns False only when the listing XML cannot be loaded. Otherwise it returns True even
        ' if errors were found; those are reported only through result_err_list.
        CLog.WriteLine(CLog.Level.DEBUG_, "start")

        Dim target_xml_dom As New XmlDocument
        Try
            CUtility.XmlLoadSafe(target_xml_dom, target_xml_filename)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR, ex.Message)
            Return False
        End Try

        ' 対象機関ごとのフォルダ定義マップ(キー: タイトル 値: CheckFolderInfo)
        Dim target_folder_info_map As Dictionary(Of String, CCheckFolderInfo) = CCheckFolderManager.TargetTitleMap

        ' debug
        For Each title_key As String In target_folder_info_map.Keys
            CLog.WriteLine(CLog.Level.DEBUG_, "title_key=" + title_key)
        Next

        ' Only folder entries marked Checked are processed. Each one selects dir_info nodes whose
        ' Category equals the entry's Target and whose JpYear equals its year.
        For Each title_key As String In target_folder_info_map.Keys

            Dim target_folder_info As CCheckFolderInfo = target_folder_info_map.Item(title_key)

            If target_folder_info.Checked = False Then
                Continue For
            End If

            Dim key_xpath As String = String.Format("//dir_info[@Category='{0}'][@JpYear='{1}']", target_folder_info.Target, target_folder_info.JpYear)
            CLog.WriteLine(CLog.Level.DEBUG_, "key_xpath=" + key_xpath)

            Dim dir_node_list As XmlNodeList = target_xml_dom.SelectNodes(key_xpath)
            If dir_node_list.Count = 0 Then
                Continue For
            End If

            For Each dir_node As XmlNode In dir_node_list

                Dim target_attr As XmlAttribute = dir_node.Attributes.ItemOf("target")
                Dim target_dir As String = ""
                If target_attr Is Nothing = False Then
                    ' The target attribute is made relative to the final source folder, and
                    ' forward slashes become backslashes. Without that attribute target_dir stays
                    ' empty, fails the existence test below, and is logged and skipped.
                    target_dir = CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath) + "\" + target_attr.Value
                    target_dir = target_dir.Replace("/", "\")
                End If
                '　対象ディレクトリが存在しない場合は、チェックを行わない。
                If target_dir.Contains("?") = True Or target_dir.Contains("*") = True Then
                    ' 続ける
                ElseIf IO.Directory.Exists(target_dir) = False Then
                    ' Paths containing ? or * skip the existence test and go straight to the
                    ' special check; only a literal path that does not exist is skipped here.
                    CLog.WriteLine(CLog.Level.ERR, "対象ディレクトリが見つかりませんでした target_dir=" + target_dir)
                    Continue For
                End If

                ' A dir_info node without a SpecialCheck attribute has nothing to run, so it
                ' produces no error entry.
                Dim special_attr As XmlAttribute = dir_node.Attributes.ItemOf("SpecialCheck")
                If special_attr Is Nothing = True Then
                    Continue For
                End If

                ' Each directory node gets its own error record, so results are reported per
                ' directory and not merged per folder entry.
                Dim err_file_info As New CErrFileInfo
                Dim targetnode As New CTargetNode
                targetnode.Value = target_dir

                targetnode.JpYear = target_folder_info.JpYear

                targetnode.SpecialCheck(dir_node, special_attr.Value, err_file_info, True)

                If 0 < err_file_info.ErrNodeMsgCount Then
                    result_err_list.Add(err_file_info)
                End If

            Next
        Next

        CLog.WriteLine(CLog.Level.DEBUG_, "finish")

        Return True
    End Function

    ''' <summary>
    ''' 対象ファイルのチェック処理
    ''' </summary>
    ''' <param name="target_xml_filepath">チェック対象ファイル（フルパス）</param>
    ''' <param name="result_err_list">エラーリスト</param>
    Public Function ExecuteCheck(ByVal target_xml_filepath As String, ByVal result_err_list As System.Collections.Generic.List(Of CErrFileInfo), ByVal sl_xml_filename As ToolStripStatusLabel, ByVal target_key As String) As Boolean

        CLog.WriteLine(CLog.Level.DEBUG_, "start")

        ' Returns False without recording an error when the key is unknown, the entry is disabled
        ' or unchecked, or its parent entry is unchecked.
        Dim target_folder_info As CCheckFolderInfo = CCheckFolderManager.GetCheckFolderInfo(target_key)
        If target_folder_info Is Nothing = True Then
            Return False
        End If

        If target_folder_info.Enable = False Then
            Return False
        End If

        If target_folder_info.Checked = False Then
            Return False
        End If

        If target_folder_info.Parent Is Nothing = False Then
            If target_folder_info.Parent.Checked = False Then
                Return False
            End If
        End If

        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = IO.Path.GetFileName(target_xml_filepath)

        Dim target_dir As String = IO.Path.GetDirectoryName(target_xml_filepath)
        Dim target_xml_filename As String = err_file_info.Filename

        ''対象ファイルの年度を取得する
        Dim multi_year_record As CMultiYearRecord = CMultiYearManager.GetMultiYearRecord(target_xml_filepath)

        ' Without a year record no rule file can be chosen. The file is still traversed, only to
        ' see whether it has the "適用要領基準" item; if it does, a NO_METADATA error is recorded.
        ' Either way the method returns False.
        If multi_year_record Is Nothing = True Then
            CLog.WriteLine(CLog.Level.ERR, "multi_year_record Is Nothing. target_xml_filepath=" + target_xml_filepath)
            Dim no_year_manager As New CTargetNodeManager
            Dim no_year_reader As XmlReader = CUtility.XmlDtdReaderCreateSafe(target_xml_filepath)
            no_year_manager.TraverseXml(no_year_reader, err_file_info)
            no_year_reader.Close()
            Dim check_node As CTargetNode = no_year_manager.CheckNode("適用要領基準")
            If Not check_node Is Nothing Then
                ' DOLFILES.XMLに「適用要領基準」という項目あり。
                ' メタ情報がない場合はエラーとする
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.NO_METADATA)), New CTargetNode() {check_node}))
                result_err_list.Add(err_file_info)
            End If
            ' エラーとする
            Return False
        End If

        ' '' チェック対象ファイルのDOMを生成(非DTD)
        Dim target_xml_dom As XmlDocument

        ' A missing or unloadable rule file aborts the check with only a log line; nothing is
        ' added to result_err_list.
        Dim rule_dom As XmlDocument = GetRuleDom(target_xml_filepath, multi_year_record)
        If rule_dom Is Nothing = True Then
            Dim err_msg As String = "target_xml_filepath:" + target_xml_filepath + " multi_year_record:" + multi_year_record.ToString()
            CLog.WriteLine(CLog.Level.ERR, err_msg)
            Return False
        End If

        '対象XMLドキュメントを読込む。
        target_xml_dom = New XmlDocument
        ' A load exception is only logged, and traversal continues, so TargetDom may be left
        ' without the file's content while the DTD reader still parses the file.
        Try
            CUtility.XmlLoadSafe(target_xml_dom, target_xml_filepath)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR, "XMLロード時例外発生 " + ex.Message)
        End Try

        ' チェック対象ファイルのDTD付XmlReader
        Dim target_xml_dtd_reader As XmlReader = CUtility.XmlDtdReaderCreateSafe(target_xml_filepath)

        ' TargetXmlFilename, BaseFolderName and TargetDom are set before TraverseXml so the
        ' traversal and the later checks can use them. If traversal fails, the reader is closed
        ' and False is returned.
        Dim target_manager As New CTargetNodeManager
        Dim result As Boolean = False
        With target_manager
            .TargetXmlFilename = target_xml_filepath
            .BaseFolderName = Me.BaseFolderName
            .TargetDom = target_xml_dom
            ' トラバース
            result = .TraverseXml(target_xml_dtd_reader, err_file_info)
            If result <> True Then
                CLog.WriteLine(CLog.Level.ERR, "XMLファイル解析エラー発生 target_xml_filepath=" + target_xml_filepath)
                target_xml_dtd_reader.Close()
                Return False
            End If

            Dim debug_dump_file_name As String = "dump_target_" + IO.Path.GetFileName(target_xml_filepath) + ".txt"
            ' Writes a dump of the traversed nodes to a file named after the target, for example
            ' dump_target_DRAWING01.XML.txt.
            .Dump(debug_dump_file_name)

            err_file_info.Filename = IO.Path.GetFileName(target_xml_filepath)

            ' CheckRules runs before CheckRequired. A CApplyBasisException ends both checks
            ' silently, but any messages already added are still reported below.
            Try
                .CheckRules(rule_dom, sl_xml_filename, err_file_info)
                .CheckRequired(rule_dom, sl_xml_filename, err_file_info)

            Catch ex As CApplyBasisException
            End Try

            ' The error record is added to the list only when at least one message was recorded.
            If 0 < err_file_info.ErrNodeMsgCount Then
                result_err_list.Add(err_file_info)
            End If

        End With

        target_xml_dtd_reader.Close()

        CLog.WriteLine(CLog.Level.DEBUG_, "finish")

        If result <> True Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' XMLノードのチェック
    ''' </summary>
    ''' <param name="rule_node">ルール定義XML要素</param>
    ''' <param name="check_target_dom">チェック対象XML</param>
    ''' <param name="err_file_info">エラーレコード</param>
    Private Sub RequiredNodeCheck(ByVal rule_node As XmlNode, ByVal check_target_dom As XmlDocument, ByVal err_file_info As CErrFileInfo)

        '必須チェック
        Dim required_attr As XmlAttribute = Nothing
        ' Walks the rule tree recursively. Any element whose Required attribute is "TRUE", in any
        ' letter case, must appear in the target document.
        If rule_node.NodeType = XmlNodeType.Element Then
            required_attr = rule_node.Attributes.ItemOf("Required")
            If required_attr Is Nothing = False AndAlso UCase(required_attr.InnerText) = "TRUE" Then
                ' 必須項目が見つかった

                ' チェック対象XMLに必須項目があるかチェックする。XMLNodeにVALUE値は存在しないので除外
                Dim check_xpath As String = "//" + rule_node.Name
                ' "//name" searches the whole target document, so an element with the same name
                ' anywhere satisfies the rule, whatever its position or parent.
                Dim include_rule_node As XmlNode = check_target_dom.SelectSingleNode(check_xpath)
                ' チェック対象XMLに存在しないならば、エラー報告
                If include_rule_node Is Nothing = True Then
                    ' add error message
                    Dim targetnode As CTargetNode = New CTargetNode
                    targetnode.Name = rule_node.Name

                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.NODE_NOT_FOUND), New CTargetNode() {targetnode}))

                End If

            End If
        End If

        ' Recurses into every child, text nodes included; those fail the Element test and have no
        ' children, so they end the recursion.
        For Each child_node As XmlNode In rule_node.ChildNodes
            RequiredNodeCheck(child_node, check_target_dom, err_file_info)
        Next

    End Sub

    ''' <summary>
    ''' 索引図PHOTO存在チェック
    ''' </summary>
    ''' <param name="target_xml_filepath">チェック対象ファイル(フルパス)</param>
    ''' <param name="result_err_list">エラーファイル情報リスト</param>
    ''' <param name="sl_xml_filename">ファイル名表示用ラベル</param>
    Public Function IndexPhotoCheck(ByVal target_xml_filepath As String, _
                                         ByVal result_err_list As System.Collections.Generic.List(Of CErrFileInfo), _
                                         ByVal sl_xml_filename As ToolStripStatusLabel, _
                                         ByVal target_key As String) As Boolean

        CLog.WriteLine(CLog.Level.DEBUG_, "start")

        ' Unlike ExecuteCheck, only an unknown key is rejected here; the Enable and Checked flags
        ' are not tested.
        Dim target_folder_info As CCheckFolderInfo = CCheckFolderManager.GetCheckFolderInfo(target_key)
        If target_folder_info Is Nothing = True Then
            Return False
        End If

        ' チェック対象ファイル
        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = IO.Path.GetFileName(target_xml_filepath)

        Dim target_dir As String = IO.Path.GetDirectoryName(target_xml_filepath)
        Dim target_xml_filename As String = err_file_info.Filename

        ''対象ファイルの年度を取得する
        Dim multi_year_record As CMultiYearRecord = CMultiYearManager.GetMultiYearRecord(target_xml_filepath)

        If multi_year_record Is Nothing = True Then
            ' 年度が取得できなかったときは、エラーとする
            CLog.WriteLine(CLog.Level.ERR, "multi_year_record Is Nothing. target_xml_filepath=" + target_xml_filepath)
            ' The message is formatted with the file name and its directory, and carries an empty
            ' node array because no node is tied to the error.
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.YEAR_NOT_FOUND), target_xml_filename, target_dir), New CTargetNode() {}))
            result_err_list.Add(err_file_info)

            ' エラーとする
            Return False
        End If

        ' Both years are converted to integers for the comparison. A file older than R04_03
        ' returns False with only a log line and no error entry.
        Dim target_jpyear As Integer = CUtility.JpYearToValue(multi_year_record.JpYear)
        Dim com_jpyear As Integer = CUtility.JpYearToValue("R04_03")
        If target_jpyear < com_jpyear Then
            ' R04_03より古い場合、索引図PHOTOの存在有無チェックの対象外
            CLog.WriteLine(CLog.Level.ERR, "R04_03以降が検査対象. JpYear:" + multi_year_record.JpYear)
            Return False
        End If

        Dim target_folder_list As ArrayList = CUtility.GetTargetFolder("", target_key)

        ' When the target folder list has PHOTO but not REGISTER, a FOLDER_NOT_FOUND message
        ' naming REGISTER is added. No message is added when the list holds exactly two entries.
        If target_folder_list.Contains("REGISTER") = False AndAlso target_folder_list.Contains("PHOTO") Then
            If target_folder_list.Count = 2 Then
                ' 対象フォルダが空ならば、何もしない
            Else
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.FOLDER_NOT_FOUND), "REGISTER"), New CTargetNode() {}))
            End If
        End If

        ' As in the other checks, the record is added only when a message was recorded, and True
        ' is returned either way.
        If 0 < err_file_info.ErrNodeMsgCount Then
            result_err_list.Add(err_file_info)
        End If

        CLog.WriteLine(CLog.Level.DEBUG_, "finish")

        Return True

    End Function

End Class
