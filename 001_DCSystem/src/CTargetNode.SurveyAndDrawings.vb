' Checks survey and drawing delivery data against the value of the current node and of nodes it
' references. The data checked are survey file lists, coordinate tag groups, the target area
' value, boring-related files and CAD drawing file names, including .P21 files inside .P2Z
' archives. Each public check logs start and finish and runs its Main routine inside a Try, so an
' exception is only logged. Each always returns True, and findings are added to err_file_info as
' CErrNodeMsg entries. Arguments come by position from m_CurrentCheckFunc.ArgTagNameList, and
' CCheckItemManager.SelectedMap decides whether file-existence, file-name and schema checks run.
' Option Compare Text makes the =, <> and Select Case string comparisons here case-insensitive, so
' "survey" equals "SURVEY".
Option Compare Text

Imports System.IO

Imports ICSharpCode.SharpZipLib.Zip
Imports P21Tester
Imports DorviRel

Partial Public Class CTargetNode
    Implements ICloneable

    '' ***************************************************************** 
    '' @brief       電子成果物一覧表（CHK_SET_SURV_CERT.xlsに定義されているファイル）の欠品確認
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Public Function CheckSurveyCertification(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        Try
            ' The Boolean result of the Main routine is ignored. Any exception, such as the one
            ' thrown when the survey folder is missing, stops the check part-way, and messages
            ' already added to err_file_info stay there.
            CheckSurveyCertificationMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Debug, "finish")
        ' Returns True on every path, so callers must read err_file_info to learn whether the
        ' delivery passed.
        Return True
    End Function

    '' ***************************************************************** 
    '' @brief       電子成果物一覧表（CHK_SET_SURV_CERT.xlsに定義されているファイル）の欠品確認
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Private Function CheckSurveyCertificationMain(err_file_info As CErrFileInfo) As Boolean
        '○引数
        '①測量成果電子納品要領のXMLファイルタグ(CRRSYS.XML|CRRNMB|TASYSNAME / ...)
        Dim sokuryo_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(0)
        ' Each referenced node is expected to hold a slash-separated path with four parts: a
        ' "SURVEY" root, a code used as the map key, "OTHRS", and a file name.
        Dim sokuryo_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(sokuryo_xml_tag_name)

        '○対象XMLファイルから定義XMLファイルで定義される納品区分を抽出し、定義XMLファイル名から定義ファイル名を決定
        '測量成果電子納品要領のプロパティファイル
        Dim surv_dir As String = CFiles.GetSurveyDir()
        ' Throwing here lets CheckSurveyCertification log the message, and no referenced node is
        ' examined.
        If (surv_dir Is Nothing) Then Throw New NullReferenceException("測量成果電子納品要領のプロパティファイルが取得できませんでした。")

        'マップ情報 key=大分類コード val=ファイル名リスト
        Dim map_dict As New Dictionary(Of String, List(Of String))

        ' Each CHK_FILENAME.csv record is read as comma-separated columns: column 0 is the code,
        ' column 1 is the kind, column 2 is a name prefix and column 3 holds pipe-separated name
        ' endings.
        Dim target_filename As String = surv_dir + "\" + "CHK_FILENAME.csv"
        ' A read or parse failure is only logged. The node loop below still runs with whatever
        ' rows were loaded, and codes missing from map_dict simply skip the prefix check.
        Try
            Using sr As New IO.StreamReader(target_filename, System.Text.Encoding.GetEncoding("shift_jis"))
                ' Peek returns -1 at end of stream, so reading stops after the last line.
                While sr.Peek() > -1
                    Dim rec As String = sr.ReadLine()

                    '空行、コメント行の場合スキップ
                    If rec = "" OrElse rec.StartsWith("//") Then Continue While

                    ' A non-comment row with fewer than four columns throws here. The exception is
                    ' caught below, and the rows after it are not loaded.
                    Dim rec_arr() As String = rec.Split(","c)

                    ' Only OTHRS rows feed the map; under Option Compare Text, "othrs" also
                    ' matches.
                    If rec_arr(1) = "OTHRS" Then
                        ' Regex anchors are stripped so entries become plain text. Example: column
                        ' 2 "^AB" and column 3 "^CDE|XYZ$" give the names "ABCDE" and "ABXYZ",
                        ' which are later compared with the first five characters of a file name.
                        Dim prefix_str As String = rec_arr(2).Replace("^", "")
                        prefix_str = prefix_str.Replace("$", "")

                        Dim map_str_arr() As String = rec_arr(3).Replace("^", "").Replace("$", "").Split("|"c)

                        Dim filename_list As New List(Of String)
                        For Each map_str As String In map_str_arr
                            filename_list.Add(prefix_str + map_str)
                        Next

                        ' Dictionary.Add throws on a repeated column-0 code. The catch below then
                        ' ends loading, so later rows are lost.
                        map_dict.Add(rec_arr(0), filename_list)
                    End If

                End While
            End Using

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        '○対象XMLファイルのタグifir=納品区分(Map)と一致するタグの存在確認
        'key=大分類コード val=タグ(XML)
        Dim ifir_tag_dict As New CGroupList(Of String, CTargetNode)
        ' Every referenced node is checked on its own, and nodes whose names are at least five
        ' characters long are also grouped by base name for the duplicate check after the loop.
        For Each target_node As CTargetNode In sokuryo_xml_nodes
            ' An empty value gets MCode392 and is skipped entirely, so it is neither checked for
            ' existence nor counted as a duplicate.
            If String.IsNullOrEmpty(target_node.Value) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode392), target_node))
                Continue For
            End If

            Dim elem_ary() As String = target_node.Value.Split("/"c)
            ' Exactly four parts are required. "SURVEY/X/OTHRS" has three parts, so it gets
            ' MCode393 and is skipped.
            If elem_ary.Length <> 4 Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode393), target_node))
                Continue For
            End If

            ' Wrong first or third parts only add messages and do not skip the node, so the
            ' existence, prefix and duplicate checks still run on it.
            If elem_ary(0) <> "SURVEY" Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode394), target_node))
            End If
            If elem_ary(2) <> "OTHRS" Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode395), target_node))
            End If

            If String.IsNullOrEmpty(elem_ary(3)) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode396), target_node))
            Else
                'ファイル存在確認
                Dim filepath As String = target_node.Value.Replace("/", "\")
                ' The slash path becomes a Windows path under the base folder. For example,
                ' "SURVEY/X/OTHRS/ABCDE001.XML" becomes
                ' BaseFolderName\SURVEY\X\OTHRS\ABCDE001.XML.
                Dim fullpath As String = TargetNodeManager.BaseFolderName + "\" + filepath
                ' The existence test runs only when the FILE_EXIST check item is selected; the
                ' format checks above run regardless.
                If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_EXIST) Then
                    If IO.File.Exists(fullpath) = False Then
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode397), target_node))
                    End If
                End If
            End If

            Dim base_name As String

            'ベースネーム先頭5桁がマップ に含まれるか確認
            If elem_ary(3).Length >= 5 Then
                ' File names shorter than five characters skip both the prefix check and the
                ' duplicate grouping.
                Dim file_list As List(Of String) = Nothing
                ' A code with no OTHRS row in the CSV, such as one whose row failed to load, is
                ' not prefix-checked.
                If (map_dict.TryGetValue(elem_ary(1), file_list) AndAlso (file_list IsNot Nothing)) Then
                    ' List.Contains compares with default string equality, so this match is
                    ' case-sensitive even under Option Compare Text. "abcde001" does not match
                    ' "ABCDE".
                    Dim tmp_str As String = elem_ary(3).Substring(0, 5)
                    ' The message lists every allowed name for the code, so the user sees the
                    ' valid prefixes.
                    If (Not file_list.Contains(tmp_str)) Then

                        '電子成果物一覧表に定義されないファイル名例：[SSD1BC001.P21]。このファイルは電子成果物一覧表に定義されていません。
                        err_file_info.AddMessage(New CErrNodeMsg(
                                                    String.Format(CExternalMessage.Msg(CExternalMessage.MCode.MCode398), CUtility.ListToCsv(file_list)),
                                                    target_node
                                                ))
                    End If
                End If

                ' The first eight characters (the whole name if shorter) are the duplicate key, so
                ' names that differ only after the eighth character count as the same file.
                base_name = elem_ary(3).Substring(0, Math.Min(8, elem_ary(3).Length))

                'ベースネームをキー
                ifir_tag_dict.Item(base_name).Add(target_node)
            End If
        Next

        ' Each group holding two or more nodes gets one message that references all of its nodes.
        ' For example, "ABCDE001.XML" and "ABCDE001.P21" share the base "ABCDE001" and are
        ' reported together.
        For Each base_name As String In ifir_tag_dict.GetKeyList
            Dim target_nodes As List(Of CTargetNode) = ifir_tag_dict.Item(base_name)
            If target_nodes.Count >= 2 Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.MCode399), base_name), target_nodes.ToArray))
            End If
        Next

        Return True
    End Function

    '' ***************************************************************** 
    '' @brief       測量座標は、いずれかの座標系を入力する（日本測地系２０００（国家座標、西暦年月日版）を含む）
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Public Function CheckSurveyCoord(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        Try
            ' A missing argument, such as fewer than nine tag names, throws inside the Main
            ' routine and is only logged.
            CheckSurveyCoordMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Debug, "finish")
        Return True
    End Function

    '' ***************************************************************** 
    '' @brief       測量座標は、いずれかの座標系を入力する（日本測地系２０００（国家座標、西暦年月日版）を含む）
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Private Function CheckSurveyCoordMain(err_file_info As CErrFileInfo) As Boolean
        ' The arrays are sized 0 to 9 and index 0 is never used, so index n matches argument
        ' position n-1.
        Dim tag_name(9) As String
        Dim no As Integer

        'チェック対象の成果物が格納されているタグの値を取得する
        For no = 1 To 9
            ' Reads the first nine arguments; each names one coordinate-related tag.
            tag_name(no) = m_CurrentCheckFunc.ArgTagNameList(no - 1)
        Next no

        '対象XMLファイル(成果物一覧表)から取得するタグに対応する、納品ファイルXMLのノードを取得する
        Dim sokuryo_xml_tags(9) As List(Of CTargetNode)
        For no = 1 To 9
            sokuryo_xml_tags(no) = m_CurrentCheckFunc.GetRefNodeList(tag_name(no))
        Next no

        Dim exist_list(9) As Boolean
        For no = 1 To 9
            ' A group counts as filled only if its first node has a non-empty value; any later
            ' nodes in the group are ignored.
            If (sokuryo_xml_tags(no).Count > 0) AndAlso (Not String.IsNullOrEmpty(sokuryo_xml_tags(no)(0).Value)) Then
                exist_list(no) = True
            Else
                exist_list(no) = False
            End If
        Next no

        ' Groups 1 to 4 form one coordinate set and groups 5 to 9 form another, and the delivery
        ' must fill one set completely.
        Dim header_exist As Boolean = exist_list(1) Or exist_list(2) Or exist_list(3) Or exist_list(4)
        Dim none_header_exist As Boolean = exist_list(5) Or exist_list(6) Or exist_list(7) Or exist_list(8) Or exist_list(9)

        'XMLノードと一致するタグに値が一つもなかった場合、エラーメッセージを作成する
        If Not header_exist And Not none_header_exist Then
            ' When no group is filled, one MCode390 message is attached to this node and no
            ' per-group messages follow.
            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode390), Me))
            Return True
        End If

        '日本測地系2011に"日本測地系2000"及び"日本測地系2000（国家座標、西暦年月日）”を含む場合
        If header_exist Then
            ' When any of groups 1 to 4 is filled, each empty one among them gets MCode391. For
            ' example, if 1 and 3 are filled, groups 2 and 4 are reported.
            If Not exist_list(1) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(1))))
            End If
            If Not exist_list(2) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(2))))
            End If
            If Not exist_list(3) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(3))))
            End If
            If Not exist_list(4) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(4))))
            End If

            ' Returning here means groups 5 to 9 are never examined once any of groups 1 to 4 has
            ' a value.
            Return True

        End If

        '日本測地系2011に"日本測地系2000"及び"日本測地系2000（国家座標、西暦年月日）”を含まない場合
        If none_header_exist Then
            ' Reached only when all of groups 1 to 4 are empty; each empty group from 5 to 9 gets
            ' MCode391.
            If Not exist_list(5) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(5))))
            End If
            If Not exist_list(6) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(6))))
            End If
            If Not exist_list(7) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(7))))
            End If
            If Not exist_list(8) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(8))))
            End If
            If Not exist_list(9) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode391), FirstNodeOrMe(sokuryo_xml_tags(9))))
            End If
        End If

        Return True

    End Function

    '' ***************************************************************** 
    '' @brief       対象区域の確認を行う
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Public Function CheckSurveyKuiki(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        Try
            '○引数
            '①測量成果電子納品要領のXMLファイルタグ(CRRSYS.XML|CRRNMB|TASYSNAME / ...)
            Dim sokuryo_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim sokuryo_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(sokuryo_xml_tag_name)

            ' With no referenced nodes there is nothing to compare against, so MCode375 is
            ' reported instead of the wrong-value message.
            If sokuryo_xml_nodes.Count = 0 Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode375), Me))
                Return True
            End If

            For Each node As CTargetNode In sokuryo_xml_nodes
                ' Passes as soon as this node's value equals any referenced value, ignoring case
                ' under Option Compare Text. Returning here skips the "finish" log line.
                If m_Value = node.Value Then
                    Return True
                End If
            Next
            ''「間違った値が入っています。」
            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode374), Me))

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Debug, "finish")
        Return True
    End Function

    '' ***************************************************************** 
    '' @brief       ボーリング調査及び岩石物理試験実施位置に関するファイル名
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Public Function CheckBoringOrgFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        ' Returning here, before the Try, also skips the "finish" log line; nothing is checked
        ' when FILE_EXIST is not selected.
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_EXIST) = False Then
            '帳票チェックのみの場合、ファイル存在チェックをスキップする
            Return True
        End If

        Try
            'タグ値
            Dim value As String = m_Value


            ' An empty tag value is accepted without a message.
            If String.IsNullOrEmpty(value) Then
                Return True
            End If

            '******************************************
            '引数の取得
            '******************************************
            'ベースフォルダ
            Dim tag_bf As String = m_CurrentCheckFunc.ArgTagNameList(0)
            'エラーコード
            Dim tag_ecode As String = m_CurrentCheckFunc.ArgTagNameList(1)

            ' The base folder is one level above the folder that holds the target XML. For
            ' example, C:\d\ROOT\SUB\a.xml gives C:\d\ROOT.
            Dim target_basefolder As String = IO.Directory.GetParent(TargetNodeManager.TargetXmlFilename).Parent.FullName
            target_basefolder = target_basefolder & "\" & tag_bf.Replace("/", "\")
            ' With the argument "BORING/DATA" and the value "b.csv", this gives
            ' C:\d\ROOT\BORING\DATA\b.csv for the example above.
            Dim target_file_fullname As String = target_basefolder & "\" & value

            CLog.WriteLine(CLog.Level.Debug, "target_file_fullname=" & target_file_fullname)

            'ファイル存在チェック
            If IO.File.Exists(target_file_fullname) = False Then
                ' The second argument is a message code passed to CExternalMessage.Msg, and the
                ' folder argument is placed into that message.
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(tag_ecode), tag_bf),
                                                         Me))
            End If

            '拡張子がxmlの場合、内部バージョンをチェックする
            If UCase(IO.Path.GetExtension(m_Value)) = ".XML" Then
                ' The XML follow-up runs even when the existence test above has just failed, and
                ' it receives the same base folder and raw value.
                CheckExistXmlMain(err_file_info, target_basefolder, m_Value)
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Debug, "finish")
        Return True
    End Function

    ''
    ''図面ファイル名のチェック
    ''
    Public Function CheckCadFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        Try
            ' Exceptions from name parsing are normally caught inside the Main routine; this
            ' handler logs any that escape.
            CheckCadFilenameMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Debug, "finish")
        Return True
    End Function

    ''' <summary>
    ''' A new instance replaces this field for each .P2Z file that is checked; the helper derives
    ''' both the temporary archive name and the extraction folder.
    ''' </summary>
    Private WithEvents m_Unzip As CUnZipfile

    '' ***************************************************************** 
    '' @brief       式別に応じた図面ファイル名のチェック
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @retval      True            成功
    '' @except      False           失敗  
    '' ***************************************************************** 
    Private Function CheckCadFilenameMain(err_file_info As CErrFileInfo) As Boolean
        '○引数
        '同一ファイル存在チェック用当該ファイルXMLタグ
        Dim samefile_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(0)    '①（Dr.PROJECT|FILES|FILE|NAME）
        ' Argument positions are fixed: 0 is the same-file tag, 1 the manual folder tag, 2 the
        ' origin division, 3 the progress division, 4 the submission date and 5 the kind-and-date
        ' tag.
        Dim samefile_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(samefile_xml_tag_name)

        '手引書で定義されたファイルXMLタグ
        Dim manual_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(1)    '②（Dr.PROJECT|FILES|FILE|MANUAL_NAME）
        Dim manual_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(manual_xml_tag_name)

        '原図区分ファイルXMLタグ
        Dim origin_div_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(2)    '※（Dr.PROJECT|FILES|FILE|ORIGIN_DIV）
        Dim origin_div_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(origin_div_xml_tag_name)

        '原図区分の値を取得
        Dim tag_value_origin_div As String = ""
        ' Only the first origin-division node is used, and without one the value stays "", which
        ' then takes part in the progress-division comparison below.
        If origin_div_xml_nodes.Count > 0 Then
            tag_value_origin_div = origin_div_xml_nodes(0).Value
        End If


        '進捗区分ファイルXMLタグ
        Dim progress_div_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(3)    '④（Dr.PROJECT|FILES|FILE|PROGRESS_DIV）
        Dim progress_div_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(progress_div_xml_tag_name)

        '成果納品年月ファイルXMLタグ
        Dim submission_date_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(4)  '③（Dr.PROJECT|SUBMISSION_DATE）
        Dim submission_date_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(submission_date_xml_tag_name)

        'ファイル拡張子の取得
        Dim file_extension As String = Path.GetExtension(m_Value)
        'ファイル名の取得
        Dim file_name As String = Path.GetFileNameWithoutExtension(m_Value)

        '工種区分と年月を含むXMLタグ
        Dim kind_date_xml_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(5)
        ' The first node's value is split by position: characters 1 and 2 give the kind and
        ' characters 3 to 8 give a year and month. For example, "電通201703" gives "電通" and
        ' "201703".
        Dim kind_date_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(kind_date_xml_tag_name)
        Dim kind_str As String = ""
        Dim date_str As String = ""
        If kind_date_xml_nodes.Count > 0 Then
            If kind_date_xml_nodes(0).Value.Length >= 2 Then
                kind_str = kind_date_xml_nodes(0).Value.Substring(0, 2)
            End If
            ' A value shorter than eight characters leaves date_str empty, which selects the newer
            ' naming rule below.
            If kind_date_xml_nodes(0).Value.Length >= 8 Then
                date_str = kind_date_xml_nodes(0).Value.Substring(2, 6)
            End If
        End If

        'ファイル名の長さのチェック
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_NAME) Then
            ' The length checks run only when the FILE_NAME check item is selected.
            Const CADFILE_ERR_CODE1 As CExternalMessage.MCode = CExternalMessage.MCode.MCode306
            Const CADFILE_ERR_CODE2 As CExternalMessage.MCode = CExternalMessage.MCode.MCode307

            ' Files dated before 201703 follow the older rule: the name is exactly 8 characters.
            ' From 201703 on, and when no date is given, the name may be 8 to 60 characters.
            If date_str <> "" AndAlso CInt(date_str) < 201703 Then
                If file_name.Length <> 8 Then
                    'ファイル名の長さが制限範囲内にありません。
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CADFILE_ERR_CODE1), Me))
                End If
                ' The extension includes its dot, so ".P21" has length 4 and passes, while ".P2"
                ' has length 3 and is reported.
                If file_extension.Length <= 3 Then
                    'ファイル名及び拡張子の長さが制限範囲内にありません。
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CADFILE_ERR_CODE2), Me))
                End If
            Else
                ' Under the newer rule, "001S0GP1" with eight characters is the shortest accepted
                ' name; names of 61 characters or more are reported.
                If file_name.Length < 8 Or file_name.Length > 60 Then
                    'ファイル名の長さが制限範囲内にありません。
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CADFILE_ERR_CODE1), Me))
                End If
                ' The newer rule needs a dot plus exactly three characters, so ".P21" passes and
                ' ".P2" or ".ABCD" is reported.
                If file_extension.Length <> 4 Then
                    'ファイル名及び拡張子の長さが制限範囲内にありません。
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CADFILE_ERR_CODE2), Me))
                End If
            End If
        End If

        ' These two values carry drawing-kind information from the name check to CheckP21File.
        ' They stay False and "" when FILE_NAME is not selected or no kind map is loaded.
        Dim set_standard As Boolean = False
        Dim base_name_3_4th As String = ""

        ' A name too short for Substring, or a non-numeric date in CInt, throws here. The handler
        ' at the end then logs it and returns False, so no existence or P21 check happens.
        Try
            'ファイル名のチェック
            If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_NAME) Then
                Const FILE_NAME_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode309

                ' Uses the same date switch as the length check, so both checks always apply the
                ' same rule to a file.
                If date_str <> "" AndAlso CInt(date_str) < 201703 Then
                    'ファイル名の検証(1桁目専用）
                    If CUtility.IsMatch(file_name.Substring(0, 1), "^[SCDM]$") = False Then
                        ' Under the older rule, the first character must be S, C, D or M.
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode308), Me))
                    End If

                    ' Requires exactly eight characters: S, C, D or M, then one letter or digit,
                    ' two letters, three digits and one letter or digit. "S0GP001Z" fits.
                    Dim detail_asm_form_pattern = "^[SCDM][0-9A-Z][A-Z]{2}[0-9]{3}[0-9A-Z]$"
                    If CUtility.IsMatch(file_name, detail_asm_form_pattern) = False Then
                        '「（出力ファイル名)」がファイル名の仕様を満たしていません。
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(FILE_NAME_ERR_CODE), file_name), Me))
                    End If

                    '「4文字目が示す工種の図面として間違った値が入っています。」
                    Const DRAWING_KIND_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode310
                    ' The drawing settings folder depends on the DOCTYPE system id of the target
                    ' XML.
                    Dim drawing_dir As String = CFiles.GetDrawingDir(TargetNodeManager.XmlDoctypeSystemId)
                    Dim zumen_setting_filepath As String = ""
                    ' The kind selects the table: "電通" uses CHK_ZUMENKIND_DENKI.csv, "機械" uses
                    ' CHK_ZUMENKIND_KIKAI.csv, and any other non-empty kind uses
                    ' CHK_ZUMENKIND.csv.
                    If kind_date_xml_nodes.Count > 0 AndAlso String.IsNullOrEmpty(kind_str) = False Then
                        Select Case kind_str
                            Case "電通"
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND_DENKI.csv"
                            Case "機械"
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND_KIKAI.csv"
                            Case Else
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND.csv"
                        End Select
                    End If
                    CLog.WriteLine(CLog.Level.Debug, "zumen_setting_filepath=" & zumen_setting_filepath)
                    Dim column4th As String = ""
                    ' The map keys are the drawing-kind codes taken from column 0 of the chosen
                    ' CSV.
                    Dim zumen_map As SortedDictionary(Of String, String) = GetZumenMap(zumen_setting_filepath)
                    If Not zumen_map Is Nothing Then
                        ' Under the older rule, the kind code is characters 3 and 4. In "S0GP001Z"
                        ' this is "GP".
                        column4th = file_name.Substring(2, 2)
                        If zumen_map.ContainsKey(column4th) = False Then
                            CLog.WriteLine(CLog.Level.Error, [Enum].GetName(GetType(CEnv.DcKind), CEnv.DcKind.CHK_ZUMENKIND) & " base_name_3_4th:" & column4th)
                            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(DRAWING_KIND_ERR_CODE), column4th, CUtility.MapKeyToCsv(zumen_map)), Me))
                        End If
                        ' The codes GP, GF, GC, GH, GT and GD set set_standard for the P21 check.
                        ' Array.IndexOf compares case-sensitively, so "gp" does not set it.
                        If Array.IndexOf(New String() {"GP", "GF", "GC", "GH", "GT", "GD"}, column4th) >= 0 Then
                            set_standard = True
                        End If
                        ' The code is kept even when it is missing from the map, so CheckP21File
                        ' still receives it.
                        base_name_3_4th = column4th
                    End If

                    '「ファイルの拡張子として間違った値が入っています。」
                    Const FILE_EXT_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode311
                    ' The older rule accepts a dot followed by any number of letters or digits,
                    ' one or more.
                    Dim detail_file_ext_pattern = "^\.[0-9a-zA-Z]+$"
                    If CUtility.IsMatch(file_extension, detail_file_ext_pattern) = False Then
                        CLog.WriteLine(CLog.Level.Error, "ext_name:" & file_extension)
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(FILE_EXT_ERR_CODE), Me))
                    End If
                Else
                    'ファイル名の検証(4桁目専用）
                    If CUtility.IsMatch(file_name.Substring(3, 1), "^[SCDM]$") = False Then
                        ' Under the newer rule, the fourth character must be S, C, D or M.
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode312), Me))
                    End If

                    ' Requires three digits, then S, D, C or M, one letter or digit, two letters
                    ' and one letter or digit. These may be followed by an ASCII or full-width
                    ' hyphen and 1 to 51 more characters. For example, "001S0GP1-X" fits, and 8 +
                    ' 1 + 51 gives the 60-character limit.
                    Dim detail_asm_form_pattern = "(^[0-9]{3}[SDCM][0-9A-Z][A-Z]{2}[0-9A-Z]$|^[0-9]{3}[SDCM][0-9A-Z][A-Z]{2}[0-9A-Z][-－].{1,51}$)"
                    If CUtility.IsMatch(file_name, detail_asm_form_pattern) = False Then
                        '「（出力ファイル名)」がファイル名の仕様を満たしていません。
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(FILE_NAME_ERR_CODE), file_name), Me))
                    End If

                    Dim drawing_dir As String = CFiles.GetDrawingDir(TargetNodeManager.XmlDoctypeSystemId)
                    Dim zumen_setting_filepath As String = ""
                    If kind_date_xml_nodes.Count > 0 AndAlso String.IsNullOrEmpty(kind_str) = False Then
                        Select Case kind_str
                            Case "電通"
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND_DENKI.csv"
                            Case "機械"
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND_KIKAI.csv"
                            Case Else
                                zumen_setting_filepath = drawing_dir & "\" & "CHK_ZUMENKIND.csv"
                        End Select
                    End If
                    CLog.WriteLine(CLog.Level.Debug, "zumen_setting_filepath=" & zumen_setting_filepath)
                    Dim column6_7th As String = ""
                    Dim zumen_map As SortedDictionary(Of String, String) = GetZumenMap(zumen_setting_filepath)
                    If Not zumen_map Is Nothing Then
                        ' Under the newer rule, the kind code is characters 6 and 7. In "001S0GP1"
                        ' this is "GP".
                        column6_7th = file_name.Substring(5, 2)
                        If zumen_map.ContainsKey(column6_7th) = False Then
                            CLog.WriteLine(CLog.Level.Error, [Enum].GetName(GetType(CEnv.DcKind), CEnv.DcKind.CHK_ZUMENKIND) & " base_name_6_7th:" & column6_7th)
                            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.MCode313), column6_7th, CUtility.MapKeyToCsv(zumen_map)), Me))
                        End If
                        If Array.IndexOf(New String() {"GP", "GF", "GC", "GH", "GT", "GD"}, column6_7th) >= 0 Then
                            set_standard = True
                        End If
                        ' Despite its name, under the newer rule this variable holds characters 6
                        ' and 7.
                        base_name_3_4th = column6_7th
                    End If

                    '「ファイルの拡張子として間違った値が入っています。」
                    Dim detail_file_ext_pattern = "^\.[0-9A-Z]{3}$"
                    ' Requires a dot followed by exactly three characters from 0-9 and A-Z.
                    If CUtility.IsMatch(file_extension, detail_file_ext_pattern) = False Then
                        CLog.WriteLine(CLog.Level.Error, "ext_name:" & file_extension)
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.MCode311), Me))
                    End If
                End If

            End If

            ' The drawing file is looked up next to the target XML, or in the subfolder named by
            ' the manual tag.
            Dim filepath As String = TargetNodeManager.TargetXmlFilename
            Dim parent_dirname As String = IO.Path.GetDirectoryName(filepath)
            Dim setposition_filepath As String = ""

            ' For example, with an XML at C:\d\DRAWING\INDEX.XML, the manual value "SUB" and the
            ' file "001S0GP1.P21", the path is C:\d\DRAWING\SUB\001S0GP1.P21. Without a manual
            ' value, the SUB part is left out.
            If manual_xml_nodes.Count = 0 OrElse String.IsNullOrEmpty(manual_xml_nodes(0).Value) Then
                setposition_filepath = parent_dirname & "\" & m_Value
            Else
                setposition_filepath = parent_dirname & "\" & manual_xml_nodes(0).Value & "\" & m_Value
            End If

            ' This is the name of the folder holding the target XML, such as "DRAWING", and it is
            ' used in not-found messages.
            Dim base_name As String = System.IO.Path.GetFileName(parent_dirname)

            ' Option Compare Text makes these cases case-insensitive, so ".p21" takes the ".P21"
            ' branch.
            Select Case file_extension
                Case ".P21"
                    If IO.File.Exists(setposition_filepath) Then
                        '対象ファイルが存在する
                        Dim progress_div_values As List(Of String) = New List(Of String)
                        ' All progress-division values are collected. The P21 check then runs only
                        ' when the origin-division value is not among them and SCHEMA is selected;
                        ' List.Contains compares case-sensitively.
                        If progress_div_xml_nodes.Count > 0 Then
                            For i As Integer = 0 To progress_div_xml_nodes.Count - 1
                                progress_div_values.Add(progress_div_xml_nodes(i).Value)
                            Next
                        End If
                        ' With no origin node and no progress nodes, "" is not in the empty list,
                        ' so the P21 check runs.
                        If progress_div_values.Contains(tag_value_origin_div) = False AndAlso CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SCHEMA) Then
                            'P21ファイルのチェック
                            CheckP21File(err_file_info, file_name, setposition_filepath, set_standard, base_name_3_4th)
                        End If
                    Else
                        ' A missing drawing is reported only when FILE_EXIST is selected; a
                        ' name-only check stays silent.
                        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_EXIST) Then
                            'ファイルが存在しない場合
                            '===================================================================================
                            '<comment-begin>
                            '・ファイルの存在を確認できませんでした。
                            '[＿DR.PROJECT_FILES_FILE_MANUAL_NAME]に定義されているファイル（パス指定）を確認してください。
                            '<comment-end>
                            '===================================================================================
                            Const FILE_NOT_EXIST_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode314

                            'エラーを出力
                            err_file_info.AddMessage(New CErrNodeMsg(
                                                                            String.Format(CExternalMessage.Msg(FILE_NOT_EXIST_ERR_CODE), base_name, setposition_filepath),
                                                                            Me))

                        End If
                    End If
                ' A .P2Z file is treated as a zip archive whose .P21 entries are each checked in
                ' turn.
                Case ".P2Z"
                    If IO.File.Exists(setposition_filepath) Then
                        '対象ファイルが存在する

                        '対象ファイルの有無を確認する
                        '「(対象ファイル名)ファイルが存在しません。」
                        Const FILE_NOT_EXIST_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode315
                        '解凍するファイル名を保持する
                        Dim unzip_file As String = ""
                        Dim unzip_dir As String = ""
                        ' Only the file name, with its extension changed to zip, is passed to the
                        ' helper. For example, "001S0GP1.P2Z" becomes "001S0GP1.zip".
                        Dim p2z_file_name As String = Path.GetFileName(Path.ChangeExtension(setposition_filepath, "zip"))
                        Try
                            m_Unzip = New CUnZipfile()
                            unzip_file = m_Unzip(p2z_file_name)
                            unzip_dir = m_Unzip.GetFolderName(p2z_file_name)

                            ' Leftovers from an earlier run are removed first, so stale extracted
                            ' files are never checked.
                            If Directory.Exists(unzip_dir) Then
                                m_Unzip.DeleteFolder(unzip_dir)
                            End If
                            If File.Exists(unzip_file) Then
                                m_Unzip.Deletefile(unzip_file)
                            End If
                            ' The archive is copied under its .zip name and validated before
                            ' anything is extracted.
                            m_Unzip.Copyfile(setposition_filepath, unzip_file)
                            ' When validation fails, the message is added, the temporary copy and
                            ' folder are removed, and False is returned straight away.
                            If m_Unzip.CheckUnZip(unzip_file, unzip_dir) = False Then
                                '「ファイルの解凍に失敗しました。(ファイル名):{0}」
                                Const FILE_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode316
                                '******************************************
                                '<comment-begin>
                                '形式：ファイルの解凍に失敗しました。（ファイル名）:＿DR.PROJECT|FILES|FILE|NAME(/MANUAL_NAME)に定義されたファイル（フォルダ構成を含む）
                                '<comment-end>
                                '******************************************
                                'エラーを出力
                                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(FILE_ERR_CODE), setposition_filepath),
                                                                         Me))
                                If Directory.Exists(unzip_dir) Then
                                    m_Unzip.DeleteFolder(unzip_dir)
                                End If
                                If File.Exists(unzip_file) Then
                                    m_Unzip.Deletefile(unzip_file)
                                End If
                                ' This return skips the outer Select and the final Return True,
                                ' but it is still inside the outer Try.
                                Return False
                            End If
                            '指定フォルダに解凍
                            m_Unzip.UnZip(unzip_file, unzip_dir, False)
                            ' An archive with no extracted files is reported with MCode315 and the
                            ' archive path.
                            If m_Unzip.FileCount = 0 Then
                                'ファイルが存在しない場合
                                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(FILE_NOT_EXIST_ERR_CODE), setposition_filepath), Me))
                            Else
                                ' Only entries whose extension, in any case, is .P21 are checked,
                                ' each under its own base name. They share set_standard and the
                                ' kind code taken from the archive's name.
                                Dim unzip_files As String() = m_Unzip.Getfiles(unzip_dir)
                                For i As Integer = 0 To unzip_files.Length - 1
                                    Dim unzip_file_name = System.IO.Path.GetFileNameWithoutExtension(unzip_files(i))
                                    If Path.GetExtension(unzip_files(i)).ToUpper = ".P21" AndAlso IO.File.Exists(unzip_files(i)) Then
                                        Dim progress_div_values2 As List(Of String) = New List(Of String)
                                        If progress_div_xml_nodes.Count > 0 Then
                                            For j As Integer = 0 To progress_div_xml_nodes.Count - 1
                                                progress_div_values2.Add(progress_div_xml_nodes(j).Value)
                                            Next
                                        End If

                                        ' Uses the same origin and progress-division condition and
                                        ' the same SCHEMA selection as the plain .P21 branch.
                                        If progress_div_values2.Contains(tag_value_origin_div) = False AndAlso CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SCHEMA) Then
                                            'P21ファイルのチェック
                                            CheckP21File(err_file_info, unzip_file_name, unzip_files(i), set_standard, base_name_3_4th)
                                        End If
                                    End If
                                Next
                            End If
                            ' Temporary files are removed after a successful run so the next
                            ' archive starts clean.
                            If Directory.Exists(unzip_dir) Then
                                m_Unzip.DeleteFolder(unzip_dir)
                            End If
                            If File.Exists(unzip_file) Then
                                m_Unzip.Deletefile(unzip_file)
                            End If

                        Catch ex As Exception
                            ' The full exception text is logged, and the method still goes on to
                            ' return True.
                            CLog.WriteLine(CLog.Level.Error, ex.ToString)
                        End Try


                    Else
                        ' This branch reuses the not-found message of the .P21 branch, with the
                        ' folder name and full path.
                        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_EXIST) Then
                            'ファイルが存在しない場合
                            '===================================================================================
                            '<comment-begin>
                            '・ファイルの存在を確認できませんでした。
                            '[＿DR.PROJECT_FILES_FILE_MANUAL_NAME]に定義されているファイル（パス指定）を確認してください。
                            '<comment-end>
                            '現状P21かP2Z のどちらかしかないのでP21と同じとみなす
                            Const FILE_NOT_EXIST_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode314


                            'エラーを出力
                            err_file_info.AddMessage(New CErrNodeMsg(
                                                                            String.Format(CExternalMessage.Msg(FILE_NOT_EXIST_ERR_CODE), base_name, setposition_filepath),
                                                                            Me))
                        End If

                    End If
                ' Other extensions are only checked for existence, and the message shows the raw
                ' tag value instead of the full path.
                Case Else
                    If (CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.FILE_EXIST)) AndAlso Not IO.File.Exists(setposition_filepath) Then
                        '対象ファイルが存在しない場合
                        '===================================================================================
                        '<comment-begin>
                        '・(対象ファイル名)に定義されているファイル（パス指定）を確認してください。
                        '<comment-end>
                        Const FILE_NOT_EXIST_ERR_CODE As CExternalMessage.MCode = CExternalMessage.MCode.MCode314

                        'エラーを出力
                        err_file_info.AddMessage(New CErrNodeMsg(
                                                                 String.Format(CExternalMessage.Msg(FILE_NOT_EXIST_ERR_CODE), base_name, m_Value),
                                                                 Me))
                    End If
            End Select

        Catch ex As Exception
            ' False reaches CheckCadFilename, which ignores it and returns True.
            CLog.WriteLine(CLog.Level.Error, ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads a Shift_JIS drawing-kind CSV into a sorted map from column 0 to column 1, skipping
    ''' blank lines and lines starting with "//". Open or parse errors go to the caller.
    ''' </summary>
    Private Function GetZumenMap(target_filepath As String) As SortedDictionary(Of String, String)
        Dim map As SortedDictionary(Of String, String) = Nothing

        Using sr As New IO.StreamReader(target_filepath, System.Text.Encoding.GetEncoding("shift_jis"))
            map = New SortedDictionary(Of String, String)
            While sr.Peek() > -1
                Dim rec As String = sr.ReadLine()
                ' Or evaluates both tests; a line is never Nothing here because Peek has already
                ' shown that data remains.
                If rec.StartsWith("//") Or rec = "" Then
                    Continue While
                End If

                Dim rec_arr() As String = rec.Split(","c)
                ' The first row for a code wins, and later duplicates are ignored instead of
                ' throwing. A row without a comma throws here.
                If map.ContainsKey(rec_arr(0)) = False Then
                    map.Add(rec_arr(0), rec_arr(1))
                End If
            End While
        End Using

        Return map
    End Function

    ''' <summary>
    ''' Works like GetZumenMap but builds composite keys from a code and a work-type number, so one
    ''' code can map differently per work type.
    ''' </summary>
    Private Function GetZumenMap2(target_filepath As String, kousyu_number_str As String) As SortedDictionary(Of String, String)
        Dim map As SortedDictionary(Of String, String) = Nothing

        Using sr As New IO.StreamReader(target_filepath, System.Text.Encoding.GetEncoding("shift_jis"))
            map = New SortedDictionary(Of String, String)
            While sr.Peek() > -1
                Dim rec As String = sr.ReadLine()
                If rec.StartsWith("//") Or rec = "" Then
                    Continue While
                End If

                Dim rec_arr() As String = rec.Split(","c)

                ' A three-column row supplies its own number. For example, "GP,X,3" is stored as
                ' "GP-3" with the value "X".
                If rec_arr.Length.Equals(3) Then
                    Dim key As String = rec_arr(0) & "-" & rec_arr(2)   'csvの1,3列目をキーにする
                    If map.ContainsKey(key) = False Then
                        map.Add(key, rec_arr(1))
                    End If
                Else
                    ' Rows with two columns, or four or more, use the passed number. For example,
                    ' "GP,X" with "05" is stored as "GP-05".
                    Dim key As String = rec_arr(0) & "-" & kousyu_number_str   'csvの1列目と工種番号をキーにする
                    If map.ContainsKey(key) = False Then
                        map.Add(key, rec_arr(1))
                    End If
                End If
            End While
        End Using

        Return map
    End Function


End Class
