' Validates element values in the parsed electronic-delivery XML tree, one check function per
' rule, each run on the node under check. Each check reads its settings from m_CurrentCheckFunc:
' ArgTagNameList supplies tag names, prefixes or message ids, and GetRefNodeList returns the
' related nodes. Findings are appended to err_file_info as CErrNodeMsg entries, and most checks
' first ask CCheckItemManager.SelectedMap whether the user enabled that check item. File-existence
' checks build paths from the folder above the one holding TargetNodeManager.TargetXmlFilename.
' Sequence checks group nodes by file-name keys in CGroupList and report groups of two or more.
' Option Compare Text makes the = and <> string comparisons below case-insensitive, but not
' StartsWith, EndsWith, Equals or Regex.
Option Compare Text

Imports System.IO
Imports System.Text.RegularExpressions
Imports DorviRel

Partial Public Class CTargetNode

#Region "プロパティ"

#End Region

#Region "[詳細設定]タブのチェック"
    ''' <summary>
    ''' Checks that the photo-classification children required by the chosen photo category are
    ''' present and filled. It runs only when the node referenced by the first argument tag holds
    ''' "1" and the 写真-大分類 child is "工事". Every path returns True, so results reach the caller only
    ''' through err_file_info.
    ''' </summary>
    Private Function CheckPhotoKousyuMain(ByVal err_file_info As CErrFileInfo) As Boolean
        ' The first argument names the tag whose referenced node switches this check on; if no
        ' node is referenced, or its value is anything but "1", nothing is checked.
        Dim arg_tag_name = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(arg_tag_name)
        If ref_list.Count = 0 Then
            Return True
        End If
        If ref_list(0).Value <> "1" Then
            Return True
        End If

        Dim node_dai As CTargetNode = Nothing
        Dim node_kb As CTargetNode = Nothing
        Dim node_koushu As CTargetNode = Nothing
        Dim node_syubetsu As CTargetNode = Nothing
        Dim node_saibetsu As CTargetNode = Nothing
        ' Only direct children are scanned, and if two children share a name the later one wins.
        For Each child In Me.Children
            Select Case child.Name
                Case "写真-大分類"
                    node_dai = child
                Case "写真区分"
                    node_kb = child
                Case "工種"
                    node_koushu = child
                Case "種別"
                    node_syubetsu = child
                Case "細別"
                    node_saibetsu = child
            End Select
        Next
        ' 写真区分ノードか工事の場合にのみチェックを実行
        If node_dai Is Nothing Then
            Return True
        End If
        If node_dai.Value <> "工事" Then
            Return True
        End If
        ' A missing 写真区分 child is reported against this parent node and ends the check. An empty
        ' one is reported against the child and processing continues, but "" matches none of the
        ' categories below, so no further message follows.
        If node_kb Is Nothing OrElse node_kb.Value = "" Then
            ' 写真区分は必須
            If node_kb Is Nothing Then
                err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0355), Me))
                Return True
            Else
                err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0355), node_kb))
            End If
        End If

        ' Both 品質管理写真 and 出来形管理写真 require 工種; only 出来形管理写真 goes on to also require 種別 and 細別.
        If node_kb.Value = "品質管理写真" Or node_kb.Value = "出来形管理写真" Then
            ' 品質管理写真、出来形管理写真の場合、工種は必須
            If node_koushu Is Nothing OrElse node_koushu.Value = "" Then
                ' As above, a missing child is reported against this node, while a present but
                ' empty child is reported against the child itself, so the message points at the
                ' element the user must fill.
                If node_koushu Is Nothing Then
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0356), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0356), node_koushu))
                End If
            End If
        End If

        If node_kb.Value = "出来形管理写真" Then
            ' 出来形管理写真の場合、種別、細別は必須
            If node_syubetsu Is Nothing OrElse node_syubetsu.Value = "" Then
                If node_syubetsu Is Nothing Then
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0357), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0357), node_syubetsu))
                End If
            End If
            If node_saibetsu Is Nothing OrElse node_saibetsu.Value = "" Then
                If node_saibetsu Is Nothing Then
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0358), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0358), node_saibetsu))
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' 写真原本ファイル名のチェック
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckPhotoOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
        ' Checks that the photo or reference-drawing file named by this node's value exists in the
        ' folder given by the referenced folder-name element. An empty value is not checked, and
        ' any exception is logged and swallowed, so True is returned either way.
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        ' The whole check is skipped unless the ParentFilename check item is selected.
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ParentFilename) = False Then
            Return True
        End If
        Try
            ' チェック対象のノードのvalueを取得
            Dim value = Me.m_Value
            If String.IsNullOrEmpty(value) Then
                Return True
            End If

            ' 関数に対応するXML上のタグ名を取得
            Dim tagname = m_CurrentCheckFunc.ArgTagNameList(0)
            ' The second argument is a message id, not a tag name; its text is formatted with the
            ' folder name when the file is missing.
            Dim message_id = m_CurrentCheckFunc.ArgTagNameList(1)

            ' チェック対象のノード(ファイル名要素)から写真フォルダへ居場所を参照するためのノードを取得
            Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(tagname)

            ' 対象となる写真登録票から写真フォルダの場所の取得
            ' ※XML例） <写真フォルダ名>PHOTO/PIC</写真フォルダ名>
            '       上記のPHOTO/PICを取り出すための処理
            Dim photo_foldername As String = ""
            ' With no folder-name node in the XML, the folder defaults by the tag name's ending:
            ' 写真フォルダ名 gives PHOTO/PIC and 参考図フォルダ名 gives PHOTO/DRA. Any other tag name leaves the
            ' folder empty.
            If ref_list.Count = 0 Then
                ' XMLにノードが存在しない場合、デフォルト値を設定
                If tagname.EndsWith("写真フォルダ名") Then
                    photo_foldername = "PHOTO/PIC"
                ElseIf tagname.EndsWith("参考図フォルダ名") Then
                    photo_foldername = "PHOTO/DRA"
                End If
            Else
                ' XML上の値を取得
                photo_foldername = ref_list(0).Value
            End If

            ' 写真登録票が置かれているZIP格納ディレクトリを取得
            Dim target_xml_filename As String = TargetNodeManager.TargetXmlFilename
            ' The path is rooted two levels above the XML file. For X\PHOTO\PHOTO.XML, GetParent
            ' gives X\PHOTO and .Parent gives X, so folder PHOTO/PIC and value P0000001.JPG give
            ' X\PHOTO\PIC\P0000001.JPG.
            Dim photo_dir = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & photo_foldername.Replace("/", "\")
            Dim target_file_fullname As String = photo_dir & "\" & value

            CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

            ' 写真ファイルの存在チェック
            If System.IO.File.Exists(target_file_fullname) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(message_id), photo_foldername), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True
    End Function


    ''' <summary>
    ''' Same existence check as CheckPhotoOrgFilename, except that the first argument is itself the
    ''' folder name, with no referenced node and no default. EM0292 is formatted with that folder
    ''' name.
    ''' </summary>
    Public Function CheckPlanOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ParentFilename) = False Then
            Return True
        End If
        Try
            ' チェック対象のノードのvalueを取得
            Dim value = Me.m_Value
            If String.IsNullOrEmpty(value) Then
                Return True
            End If

            ' 関数に対応するXML上のタグ名(フォルダ名)を取得
            Dim tagname = m_CurrentCheckFunc.ArgTagNameList(0)
            ' A slash-separated argument such as A/B becomes the nested folder A\B under the root
            ' two levels above the XML file.
            Dim photo_foldername = tagname

            ' 写真登録票が置かれているZIP格納ディレクトリを取得
            Dim target_xml_filename As String = TargetNodeManager.TargetXmlFilename
            Dim photo_dir = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & photo_foldername.Replace("/", "\")
            Dim target_file_fullname As String = photo_dir & "\" & value

            CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

            ' 写真ファイルの存在チェック
            If System.IO.File.Exists(target_file_fullname) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0292), tagname), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True
    End Function

    ''' <summary>
    ''' ラスタファイル数のチェック
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckRastaFileCount(ByVal err_file_info As CErrFileInfo) As Boolean
        ' Compares the declared raster-file count in this node with the number of referenced
        ' raster-file nodes that hold a value. A .P2Z target file instead requires a count of 0.
        ' This check has no selection gate.
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        Try
            ' チェック対象のノードのvalueを取得
            Dim value = Me.m_Value

            Dim arg_tag_name_list_count As Integer = m_CurrentCheckFunc.ArgTagNameList.Count
            ' Both the raster tag (index 0) and the target-file tag (index 1) are needed. With
            ' fewer arguments the problem is only logged and no message is added.
            If arg_tag_name_list_count < 2 Then
                CLog.WriteLine(CLog.Level.ERR_EXCEPTION, "arg_tag_name_list_count:" & arg_tag_name_list_count.ToString())
                Return True
            End If

            ' ラスタファイルのノード一覧を取得
            Dim rasta_tag_name = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim rasta_ref_list = m_CurrentCheckFunc.GetRefNodeList(rasta_tag_name)

            ' 対象ファイルのノード一覧を取得
            Dim file_tag_name = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim file_ref_list = m_CurrentCheckFunc.GetRefNodeList(file_tag_name)
            Dim file_ext As String = ""
            If file_ref_list.Count > 0 Then
                ' Only the first referenced target-file node decides the extension; with none,
                ' file_ext stays empty and the counting branch runs.
                file_ext = System.IO.Path.GetExtension(file_ref_list(0).Value)
            End If

            ' Under Option Compare Text this matches .p2z as well as .P2Z.
            If file_ext = ".P2Z" Then
                ' P2Zファイルの場合、ラスタファイル数は0
                If Not value.Equals("0") Then
                    ' The comparison with "0" is an ordinal Equals, so "00" or " 0" are reported
                    ' too. A Nothing value throws here and ends in the Catch below, with only a
                    ' log entry.
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0344)), Me))
                End If
            Else
                ' 値が設定されているラスタファイルの数を数える
                Dim rasta_file_count As Integer = 0
                Dim test_value As Integer
                ' Empty raster entries are not counted: three referenced nodes with one blank give
                ' rasta_file_count = 2.
                If rasta_ref_list.Count > 0 Then
                    For i As Integer = 0 To rasta_ref_list.Count - 1
                        If Not String.IsNullOrEmpty(rasta_ref_list(i).Value) Then
                            rasta_file_count += 1
                        End If
                    Next
                End If
                test_value = 0
                ' A value that is not an integer produces no message at all; only a parsable count
                ' that differs from rasta_file_count is reported with EM0343.
                If Integer.TryParse(value, test_value) Then
                    CLog.WriteLine(CLog.Level.DEBUG, "rasta_file_count:" & rasta_file_count & " test_value:" & test_value)
                    If rasta_file_count <> test_value Then
                        err_file_info.AddMessage(New CErrNodeMsg(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0343), Me))
                    End If
                End If
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True
    End Function

    ''' <summary>
    ''' Checks a report file: it must exist in the folder named by the first argument, and its
    ''' two-character index must agree with the PDF name referenced through the second argument. It
    ''' is skipped unless ParentFilename is selected.
    ''' </summary>
    Public Function CheckReportOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ParentFilename) = False Then
            Return True
        End If
        Try
            ' チェック対象のノードのvalueを取得
            Dim value = Me.m_Value
            If String.IsNullOrEmpty(value) Then
                Return True
            End If
            ' 報告書ファイル名が0の場合は存在しないので検索しない
            If value = "0" Then
                ' A value of "0" means no report file, so neither the existence check nor the
                ' naming check runs.
                Return True
            End If
            ' 関数に対応するXML上のタグ名(フォルダ名)を取得
            Dim tagname = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim photo_foldername = tagname

            ' 写真登録票が置かれているZIP格納ディレクトリを取得
            Dim target_xml_filename As String = TargetNodeManager.TargetXmlFilename
            Dim photo_dir = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & photo_foldername.Replace("/", "\")
            Dim target_file_fullname As String = photo_dir & "\" & value

            CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

            ' 写真ファイルの存在チェック
            If System.IO.File.Exists(target_file_fullname) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0369), tagname), Me))
            End If


            ' 命名規約と一致するか

            Dim def_tagname = m_CurrentCheckFunc.ArgTagNameList(1)

            Dim def_ref_list = m_CurrentCheckFunc.GetRefNodeList(def_tagname)
            ' Only the first referenced definition node is used. If none is referenced, indexing
            ' throws and the Catch logs it, after any missing-file message has already been added.
            Dim rep01_ref_value = def_ref_list(0).m_Value

            ' The regular expressions are case-sensitive regardless of Option Compare Text.
            ' REPORT01.PDF yields index "01".
            Dim rep01_ptn As String = "^REPORT([A-Z0-9]{2})\.PDF$"
            Dim rep01_m = Regex.Match(rep01_ref_value, rep01_ptn)
            Dim rep01_idx As String = ""
            If rep01_m.Success() Then
                rep01_idx = rep01_m.Groups(1).Value
            End If

            ' REP01_02.PDF yields index "01"; the two characters after the underscore are required
            ' but not compared.
            Dim report_file_ptn As String = "^REP([A-Z0-9]{2})_[A-Z0-9]{2}.*$"
            Dim report_file_m = Regex.Match(value, report_file_ptn)
            Dim sakubun_idx As String = ""
            If report_file_m.Success() Then
                sakubun_idx = report_file_m.Groups(1).Value
            End If
            ' 報告書ファイル名インデックスとPDFファイルインデックスが正しいか確認
            If rep01_idx <> sakubun_idx Then
                ' Indexes that match neither pattern stay empty. If both names fail their
                ' patterns, "" equals "" and no message is added; a single failure is reported
                ' because "" differs from the other index.
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0363), tagname), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True

    End Function


    ''' <summary>
    ''' Wraps CheckSurveyOrgFilenameMain so that any exception it throws, including a short value
    ''' failing Substring or a missing survey property file, is only logged. No explicit Return is
    ''' given here.
    ''' </summary>
    Public Function CheckSurveyOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        Try
            ' The main routine checks file existence under ParentFilename first, then naming
            ' segments under Name, each controlled by its own selection flag.
            CheckSurveyOrgFilenameMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")
    End Function

    ''' <summary>
    ''' 測量成果ファイル名のチェック
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckSurveyOrgFilenameMain(ByVal err_file_info As CErrFileInfo) As Boolean
        ' チェック対象のノードのvalueを取得
        Dim value = Me.m_Value

        ' チェック対象のノードに対応するXML上のタグ名、親タグに対応するXML上のタグ名を取得
        Dim tagname = m_CurrentCheckFunc.ArgTagNameList(0)
        ' Index 0 is the tag whose referenced value forms the first folder level and the start of
        ' the rule key, index 1 the second folder level, and index 2 an optional third level.
        Dim tagname_dir1 = m_CurrentCheckFunc.ArgTagNameList(1)
        Dim tagname_dir2 = m_CurrentCheckFunc.ArgTagNameList(2)
        ' チェック対象のノードから参照できるノードの一覧を取得
        Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(tagname)
        Dim ref_list_dir1 = m_CurrentCheckFunc.GetRefNodeList(tagname_dir1)
        Dim ref_list_dir2 = m_CurrentCheckFunc.GetRefNodeList(tagname_dir2)

        ' 測量成果ファイルの存在チェック
        '    ZIP解凍パス\測量フォルダ名\測量地区|空|最id|世紀区分1xx_xx_xxx_xxxx.xxx
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ParentFilename) Then
            Try
                If String.IsNullOrEmpty(value) = False Then
                    ' The folder is first\second, with \third appended only if the third
                    ' referenced node exists and is non-empty. For example, folder names S and D
                    ' with no third level give S\D.
                    Dim dir_name = ref_list(0).Value & "\" & ref_list_dir1(0).Value
                    If ref_list_dir2.Count > 0 Then
                        If String.IsNullOrEmpty(ref_list_dir2(0).Value) = False Then
                            dir_name = dir_name & "\" & ref_list_dir2(0).Value
                        End If
                    End If
                    ' 測量フォルダパスを取得
                    Dim target_xml_filename As String = TargetNodeManager.TargetXmlFilename
                    ' Existence failures are reported with EM0385, formatted with the relative
                    ' folder and the bare file name. This block has its own Try, so its errors do
                    ' not stop the naming checks.
                    Dim survey_dir = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & dir_name
                    Dim target_file_fullname As String = survey_dir & "\" & value

                    CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)
                    If System.IO.File.Exists(target_file_fullname) = False Then
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0385), dir_name, System.IO.Path.GetFileName(target_file_fullname)), Me))
                    End If
                End If
            Catch ex As Exception
                CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
            End Try
        End If

        ' 測量成果ファイル名命名規約のチェック
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Name) = False Then
            Return True
        End If

        ' 測量のプロパティファイルを取得
        Dim survey_spec_file As String = CFiles.GetSurveyDir
        If survey_spec_file Is Nothing Then
            ' The exception is caught and logged by CheckSurveyOrgFilename, so the naming checks
            ' simply stop.
            Throw New System.NullReferenceException("測量成果電子納品要領のプロパティファイルが取得できませんでした。")
        End If
        Dim survey_spec_filename As String = System.IO.Path.GetFileName(survey_spec_file)

        ' 電子納品バージョンのチェック
        Dim xml_doctype_system_id As String = TargetNodeManager.XmlDoctypeSystemId
        ' Rules are looked up by the property file name joined to the DOCTYPE system id of the XML
        ' being checked, so each delivery-spec version has its own rule set; with no entry, only a
        ' log line is written.
        Dim seika_info As CSeikaInfo = CSeikaManager.SeikaMap(survey_spec_filename & xml_doctype_system_id)
        If seika_info Is Nothing Then
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, "seika_info Is Nothing")
            Return True
        End If

        ' 世紀区分1の命名規約チェック
        Dim search_key As String = ref_list(0).Value & ref_list_dir1(0).Value

        ' 世紀区分1xx_xx_xxx_xxxx.xxx
        ' 世紀区分1から順番に値を取得してみる
        Dim org_code As String = Me.m_Value
        ' Values starting with SCHM or CODE skip the segment checks. They pass if any rule in
        ' SeikaSpecialList matches, and otherwise EM0379 is added.
        If org_code.StartsWith("SCHM") Or org_code.StartsWith("CODE") Then
            ' コードから取得できるプロパティは特殊プロパティであり個々の
            ' ルールを満足するか判定する
            Dim rule_result As Boolean = False
            For Each special_rule In seika_info.SeikaSpecialList
                If CUtility.IsMatch(org_code, special_rule) = True Then
                    rule_result = True
                    Exit For
                End If
            Next
            If rule_result = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0379)), Me))
            End If
            Return True
        End If

        ' 世紀区分1
        Dim s_key1 As String = org_code.Substring(0, 3)
        Try
            ' The allowed patterns for segment 1 come from SaikubunMap, keyed by search_key (the
            ' first two folder values joined without a separator). Any exception from the lookup
            ' or the matching is logged, and segment 2 is still checked.
            Dim seika_rule_list_seg1 As List(Of String) = seika_info.SaikubunMap(search_key)
            Dim rule_result As Boolean = False
            For Each seika_rule1 In seika_rule_list_seg1
                If CUtility.IsMatch(s_key1, seika_rule1) = True Then
                    rule_result = True
                    Exit For
                End If
            Next
            If rule_result = False Then
                Dim choices As String = CUtility.RegexpListToCsv(seika_rule_list_seg1, True)
                ' A comma in the joined choices means several alternatives exist, which selects
                ' the plural wording EM0380 over the single-choice EM0381. EM0382 and EM0383
                ' follow the same rule for segment 2.
                If choices.Contains(",") Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0380), s_key1, choices), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0381), s_key1, choices), Me))
                End If
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try

        ' 世紀区分2
        Dim s_key2 As String = org_code.Substring(3, 2)
        Try
            ' Segment 2 rules depend on segment 1: the key is search_key plus the first two
            ' characters of s_key1, for example search_key & "PA" for PAB.
            Dim seika_rule_list_seg2 As List(Of String) = seika_info.SeikaMap(search_key & s_key1.Substring(0, 2))
            Dim rule_result As Boolean = False
            For Each seika_rule2 In seika_rule_list_seg2
                ' An empty rule in the list accepts any segment 2 value, and the case is written
                ' to the log.
                If String.IsNullOrEmpty(seika_rule2) Then
                    rule_result = True
                    CLog.WriteLine(CLog.Level.ERR_EXCEPTION, "seika_rule is empty. search_key=" & search_key & " m_Value=" & Me.m_Value)
                    Exit For
                End If

                If CUtility.IsMatch(s_key2, seika_rule2) = True Then
                    rule_result = True
                    Exit For
                End If
            Next
            If rule_result = False Then
                Dim choices As String = CUtility.RegexpListToCsv(seika_rule_list_seg2, False)
                If choices.Contains(",") Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0382), s_key2, choices), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0383), s_key2, choices), Me))
                End If
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try

        ' 世紀区分3、世紀区分4のチェック
        Dim s_key3 As String = org_code.Substring(5, 3)
        ' Segment 4 is everything from character 9 to the end, so it equals JPG or TIF only when
        ' exactly one extension follows. Under Option Compare Text, lower-case extensions also
        ' match.
        Dim s_key4 As String = org_code.Substring(9, org_code.Length - 9)
        If s_key4 = ("JPG") Or s_key4 = ("TIF") Then
            ' 写真ファイルの場合、区分5が"_"か判定
            If CUtility.IsMatch(s_key3, "^[_0-9A-Z][0-9]{2}$") = False Then
                ' Photo files may start segment 3 with "_", so "_01" passes for .JPG but is
                ' reported for other files, where the first character must be a digit or
                ' upper-case letter.
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0384), s_key3), Me))
            End If
        Else
            ' 写真ファイル以外
            If CUtility.IsMatch(s_key3, "^[0-9A-Z][0-9]{2}$") = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0384), s_key3), Me))
            End If
        End If


        Return True
    End Function

#End Region

#Region "[階層毎分類]タブのチェック"


    #Region "[階層毎分類]-連番チェック"
    ''' <summary>
    ''' 連番チェック（写真原本）
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function CheckSeqOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
        ' Reports photo originals whose names, without extension, occur two or more times among
        ' the referenced nodes, separately for each prefix. It is skipped unless SequenceCheck is
        ' selected, and any exception is logged.
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SequenceCheck) = False Then
            Return True
        End If
        Try
            ' The first argument holds "|"-separated prefixes such as P|D, and each prefix is
            ' grouped and reported on its own; the second argument names the nodes to scan, and
            ' the third is the message id.
            Dim arg_tag_name_list = m_CurrentCheckFunc.ArgTagNameList(0).Split(New Char() {"|"c})
            Dim tag_name = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(tag_name)
            Dim message_id = m_CurrentCheckFunc.ArgTagNameList(2)

            ' 全一致を許容する場合に一致した写真ファイルを記録するディクショナリを初期化
            Dim except_match_full_dic As Dictionary(Of String, String) = Nothing
            ' An optional fourth argument "except_match_full" excuses exact repeats of the same
            ' file name. The dictionary is created once, so it is shared across all prefixes.
            If m_CurrentCheckFunc.ArgTagNameList.Count >= 4 AndAlso m_CurrentCheckFunc.ArgTagNameList(3) = "except_match_full" Then
                except_match_full_dic = New Dictionary(Of String, String)
            End If

            For Each arg_tag_name In arg_tag_name_list
                Dim target_file_list As New CGroupList(Of String, CTargetNode)
                For Each target_node In ref_list
                    '引数で指定された接頭字が一致する場合はグルーピング
                    If Not String.IsNullOrEmpty(target_node.Value) AndAlso target_node.Value.StartsWith(arg_tag_name) Then
                        If except_match_full_dic IsNot Nothing Then
                            Dim target_filename = System.IO.Path.GetFileName(target_node.Value)
                            ' The first occurrence of a name is recorded and grouped, and later
                            ' identical names are skipped. P0000001.JPG twice therefore counts
                            ' once, while P0000001.JPG with P0000001.TIF still groups two nodes.
                            ' Dictionary keys here are compared case-sensitively.
                            If except_match_full_dic.ContainsKey(target_filename) = True Then
                                ' 全一致なので除外する
                                Continue For
                            Else
                                except_match_full_dic.Add(target_filename, target_filename)
                            End If
                        End If

                        ' 拡張子を除いたファイル名をキーとしてグルーピングする
                        Dim key As String = System.IO.Path.GetFileNameWithoutExtension(target_node.Value)
                        ' Grouping drops the extension, so names differing only in extension fall
                        ' under the same key.
                        target_file_list.Item(key).Add(target_node)
                    End If
                Next target_node

                For Each file_name In target_file_list.GetKeyList()
                    Dim dup_list = target_file_list.Item(file_name)
                    ' One message per duplicated key carries every node in the group, so all
                    ' clashing elements are marked together.
                    If dup_list.Count >= 2 Then
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(message_id), file_name), dup_list.ToArray))
                    End If
                Next file_name
            Next arg_tag_name

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

    End Function

    ''' <summary>
    ''' 連番チェック（報告書）
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSeqReport(ByVal err_file_info As CErrFileInfo) As Boolean
        ' After the SequenceCheck gate, this function only writes the start and finish log lines
        ' and inspects no nodes.
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SequenceCheck) = False Then
            Return True
        End If

        CLog.WriteLine(CLog.Level.DEBUG, "finish")

    End Function

    ''' <summary>
    ''' 連番チェック（測量成果）
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSeqSurvey(ByVal err_file_info As CErrFileInfo) As Boolean
        ' Runs both survey duplicate checks under the SequenceCheck gate, logging any exception
        ' instead of passing it on.
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SequenceCheck) = False Then
            Return True
        End If
        Try
            CheckSeqSurveyMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_EXCEPTION, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True
    End Function

    ''' <summary>
    ''' 連番チェック（測量成果）
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckSeqSurveyMain(ByVal err_file_info As CErrFileInfo) As Boolean

        ' The header check runs first; DuplicateCheckInGroup then handles only names that match
        ' none of the header prefixes, so each name is checked by one of the two passes.
        DuplicateCheckEachHeader(err_file_info)

        DuplicateCheckInGroup(err_file_info)

        Return True
    End Function

    ''' <summary>
    ''' Reports survey file names, without extension, that occur two or more times among values
    ''' starting with any header prefix, using EM0378.
    ''' </summary>
    Private Function DuplicateCheckEachHeader(ByVal err_file_info As CErrFileInfo) As Boolean

        Dim arg_tag_name = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(arg_tag_name)
        Dim header_file_list As New CGroupList(Of String, CTargetNode)
        For Each target_node In ref_list
            If String.IsNullOrEmpty(target_node.Value) = False Then

                ' The loop runs i from 2 to Count but reads index i - 1, visiting arguments 1
                ' through Count - 1. Argument 0 is the node tag, and the rest are header prefixes.
                For i As Integer = 2 To m_CurrentCheckFunc.ArgTagNameList.Count
                    Dim arg_tag_header_name = m_CurrentCheckFunc.ArgTagNameList(i - 1)
                    '引数で指定された接頭字が一致する場合はグルーピング
                    If target_node.Value.StartsWith(arg_tag_header_name) Then
                        Dim header_file_name As String = System.IO.Path.GetFileNameWithoutExtension(target_node.Value)
                        ' A node is added once for every prefix it starts with.
                        header_file_list.Item(header_file_name).Add(target_node)
                    End If
                Next
            End If
        Next target_node

        ' 重複チェック
        For Each header_file_name In header_file_list.GetKeyList()

            Dim header_dup_list = header_file_list.Item(header_file_name)
            If header_dup_list.Count >= 2 Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0378), header_file_name), header_dup_list.ToArray))
            End If

        Next header_file_name

        Return True
    End Function

    ''' <summary>
    ''' Handles the non-header survey names. It groups them by their first five characters, then
    ''' within each group by the three characters after those, and reports any subgroup with two or
    ''' more nodes.
    ''' </summary>
    Private Function DuplicateCheckInGroup(ByVal err_file_info As CErrFileInfo) As Boolean

        Dim arg_tag_name = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim ref_list = m_CurrentCheckFunc.GetRefNodeList(arg_tag_name)
        Dim group_map_A As New CGroupList(Of String, CTargetNode)
        Dim match_tag As Boolean

        ' 命名規約に存在するタグ名でグルーピングしグループマップAとする
        For Each target_node In ref_list
            If String.IsNullOrEmpty(target_node.Value) = False Then
                match_tag = False

                ' Same index scheme as DuplicateCheckEachHeader: arguments 1 onward are the header
                ' prefixes, and matching values are left to that check.
                For i As Integer = 2 To m_CurrentCheckFunc.ArgTagNameList.Count
                    Dim arg_tag_header_name = m_CurrentCheckFunc.ArgTagNameList(i - 1)
                    '引数で指定された接頭字が一致する場合は当ループでの処理を行わない
                    If target_node.Value.StartsWith(arg_tag_header_name) Then
                        match_tag = True
                        Exit For
                    End If
                Next
                If match_tag Then
                    Continue For
                End If

                ' 先頭5文字をキーとしてグルーピングする（5文字未満は全体）
                Dim key As String = target_node.Value.Substring(0, Math.Min(5, target_node.Value.Length))
                ' For example, ABCDE001_A.DAT and ABCDE001_B.DAT both fall into group ABCDE.
                group_map_A.Item(key).Add(target_node)
            End If

        Next target_node

        For Each file_name In group_map_A.GetKeyList()
            Dim dup_list = group_map_A.Item(file_name)

            ' 階層毎に存在するタグ名でグルーピングしたグループ階層チェックマップC
            Dim herarchy_group_map_C As New CGroupList(Of String, CTargetNode)

            For Each dup_node In dup_list
                ' Names shorter than 8 characters without extension have no characters at
                ' positions 5 through 7, so they are skipped rather than failing Substring.
                If System.IO.Path.GetFileNameWithoutExtension(dup_node.Value).Length >= 8 Then
                    ' 接頭字を取得 AAAAABBB_CCCC･･･
                    Dim key As String = dup_node.Value.Substring(5, 3)
                    ' For the example above, both files get key "001" in group ABCDE, so they are
                    ' reported as a clash even though their full names differ.
                    herarchy_group_map_C.Item(key).Add(dup_node)
                End If
            Next dup_node

            ' グルーピングされた要素をチェック
            For Each herarchy_file_name In herarchy_group_map_C.GetKeyList()

                ' 階層毎の重複チェック
                Dim hierarchy_dup_list = herarchy_group_map_C.Item(herarchy_file_name)
                ' The message is formatted with the three-character key only, not the full name,
                ' and the same key in different five-character groups is never compared across
                ' groups.
                If hierarchy_dup_list.Count >= 2 Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(DorviRel.CExternalMessage.Msg(DorviRel.CExternalMessage.MCode.EM0378), herarchy_file_name), hierarchy_dup_list.ToArray))
                End If
            Next herarchy_file_name
        Next file_name

        Return True
    End Function



#End Region

#End Region

#Region "写真原本ファイル名（製作年月日）[SP]のチェック"

#End Region


#Region "写真原本ファイル名-(撮影年月日)[SP]"

#End Region

End Class

#Region "その他"
#End Region
