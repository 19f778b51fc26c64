' Runs name and file validation checks against one node of a parsed deliverable, and each check
' reports problems by adding CErrNodeMsg entries to the CErrFileInfo passed in. A check reads its
' configured arguments from m_CurrentCheckFunc.ArgTagNameList and resolves some of them to
' referenced nodes through GetRefNodeList. It then compares their values, m_Value, or the files
' found under a folder against fixed rules or configured patterns. Most checks return early unless
' the relevant item kind is selected in CCheckItemManager.SelectedMap. Every public check returns
' True whatever it finds, so results travel only through err_file_info, and an exception ends a
' check with only a log entry. Option Compare Text makes the =, <> and Select Case string
' comparisons below case-insensitive, while Regex, StartsWith and EndsWith are not affected by it.
Option Compare Text
Option Explicit On
Imports System.Xml
Imports DorviRel
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports DorviRel.CCheckItemManager
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Partial Public Class CTargetNode
    Implements ICloneable

#Region "プロパティ"

#End Region

#Region "チェック：港湾空港記号が加えられているか"
    ''' <summary>
    ''' チェック:港湾空港記号が加えられているか
    ''' </summary>
    Private Function CheckKouwanName(name_code_map As System.Collections.Generic.Dictionary(Of String, String),
                                     check_target_key As String, err_file_info As CErrFileInfo) As Boolean

        ' 港湾空港記号を除いてチェック
        If name_code_map.ContainsKey(check_target_key) = False Then
            ' Only reached when the key is missing. The retry depends on m_Value, not on the key:
            ' when m_Value ends with 港 the key's last character is dropped, and otherwise 港 is
            ' appended, so with m_Value "X港" the key "X港" is retried as "X". Message 281,
            ' formatted with m_Value, is added only if the retried key is also missing.
            If m_Value.EndsWith("港") Then
                check_target_key = check_target_key.Substring(0, check_target_key.Length - 1)
                If name_code_map.ContainsKey(check_target_key) = False Then
                    Dim msg As String = String.Format(CExternalMessage.Msg(281), m_Value)
                    Dim error_msg = New CErrNodeMsg(msg, {Me})
                    err_file_info.AddMessage(error_msg)
                End If
            Else
                check_target_key = check_target_key + "港"
                If name_code_map.ContainsKey(check_target_key) = False Then
                    Dim msg As String = String.Format(CExternalMessage.Msg(281), m_Value)
                    Dim error_msg = New CErrNodeMsg(msg, {Me})
                    err_file_info.AddMessage(error_msg)
                End If
            End If
        End If
        ' Returns True in every case; a missing name shows up only in err_file_info.
        Return True

    End Function
#End Region

#Region "チェック：公開フラグ_備考"
    ''' <summary>
    ''' チェック：公開フラグ_備考
    ''' </summary>
    Public Function CheckBoringPublicflagRemark(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If

        Try
            ' Argument 0 names the public-flag node and argument 1 the remark node. Only the first
            ' node of each list is read, so an empty list throws and is logged with no message.
            Dim publicflag_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim publicflag_list = m_CurrentCheckFunc.GetRefNodeList(publicflag_arg)
            Dim remark_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim remark_list = m_CurrentCheckFunc.GetRefNodeList(remark_arg)
            ' Message 422 needs a flag of "0" and a remark with no value at all; Is Nothing does
            ' not treat an empty string as missing. And evaluates both sides, so the remark list
            ' is indexed even when the flag is not "0".
            If publicflag_list(0).Value = "0" And remark_list(0).Value Is Nothing Then
                Dim msg As String = String.Format(CExternalMessage.Msg(422))
                Dim error_msg = New CErrNodeMsg(msg, {Me})
                err_file_info.AddMessage(error_msg)
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function
#End Region

#Region "チェック：施設名_新規名称前半の形式に誤りが無いか"
    ''' <summary>
    ''' Validates the first layer-name node against a pattern chosen by the first two characters of
    ''' the kind node, then checks the part from the third hyphen on for its code page 932 byte
    ''' length and its allowed characters.
    ''' </summary>
    Public Function CheckNewlayerSimpleName(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If

        Try
            Dim selflayer_name_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim selflayer_name_list = m_CurrentCheckFunc.GetRefNodeList(selflayer_name_arg)
            Dim kind_date_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim kind_date_node_list = m_CurrentCheckFunc.GetRefNodeList(kind_date_arg)
            ' A layer name with no value is not checked, while an empty node list throws and is
            ' only logged.
            If selflayer_name_list(0).Value Is Nothing Then
                Return True
            End If

            ' kind_str stays empty when the kind node is missing or shorter than two characters,
            ' which falls to Case Else and reports 346.
            Dim kind_str = ""
            If kind_date_node_list.Count > 0 Then
                If kind_date_node_list(0).Value.Length >= 2 Then
                    kind_str = kind_date_node_list(0).Value.Substring(0, 2)
                End If
            End If

            Dim newlayer_name = selflayer_name_list(0).Value
            Dim user_definition = ""
            Select Case kind_str
                Case "土木", "機械"
                    ' The name must be S, D, C or M, a hyphen and three capitals, optionally
                    ' followed by a hyphen and 1–4 capitals or digits that end the name or are
                    ' followed by another hyphen. Any name starting with C-ORD- also passes. For
                    ' example C-STR, C-STR-BR and C-STR-BR-橋 pass, while C-ST and C-STR-BRIDGE
                    ' report 346.
                    If Not CUtility.IsMatch(newlayer_name, "^[SDCM]-[A-Z]{3}($|-[0-9A-Z]{1,4}($|-))|^C-ORD-") Then
                        Dim msg = String.Format(CExternalMessage.Msg(346), newlayer_name)
                        Dim error_msg = New CErrNodeMsg(msg, {Me})
                        err_file_info.AddMessage(error_msg)
                    Else
                        ' Only a name that passed the pattern is split. GetUserDefinition gives
                        ' "-橋" for C-STR-BR-橋, and an empty string for C-STR-BR, which skips both
                        ' checks below.
                        user_definition = GetUserDefinition(newlayer_name)
                        If user_definition.Length > 0 Then
                            ' The tail, leading hyphen included, may be at most 246 bytes in code
                            ' page 932. A kanji counts as two bytes, so "-橋" is 3 bytes.
                            If Encoding.GetEncoding(932).GetByteCount(user_definition) > 246 Then
                                Dim msg = String.Format(CExternalMessage.Msg(347), newlayer_name)
                                Dim error_msg = New CErrNodeMsg(msg, {Me})
                                err_file_info.AddMessage(error_msg)
                            End If
                            ' After the leading hyphen each character must be an ASCII letter or
                            ' digit, or lie outside both printable ASCII (space to ~) and
                            ' half-width katakana (｡ to ﾟ). So "-BR1" and "-橋" pass, while
                            ' "-BR_1", "-A-B" and half-width kana report 348.
                            If Not CUtility.IsMatch(user_definition, "^-([0-9a-zA-Z]|[^ -~｡-ﾟ])*$") Then
                                Dim msg = String.Format(CExternalMessage.Msg(348), newlayer_name)
                                Dim error_msg = New CErrNodeMsg(msg, {Me})
                                err_file_info.AddMessage(error_msg)
                            End If
                        End If
                    End If
                Case "電通"
                    ' Same rule as for 土木 and 機械, except that the code after the first hyphen may
                    ' be 1–4 capitals, so C-ST passes here; the byte limit below is 245 instead of
                    ' 246.
                    If Not CUtility.IsMatch(newlayer_name, "^[SDCM]-[A-Z]{1,4}($|-[0-9A-Z]{1,4}($|-))|^C-ORD-") Then
                        Dim msg = String.Format(CExternalMessage.Msg(346), newlayer_name)
                        Dim error_msg = New CErrNodeMsg(msg, {Me})
                        err_file_info.AddMessage(error_msg)
                    Else
                        user_definition = GetUserDefinition(newlayer_name)
                        If user_definition.Length > 0 Then
                            If Encoding.GetEncoding(932).GetByteCount(user_definition) > 245 Then
                                Dim msg = String.Format(CExternalMessage.Msg(347), newlayer_name)
                                Dim error_msg = New CErrNodeMsg(msg, {Me})
                                err_file_info.AddMessage(error_msg)
                            End If
                            If Not CUtility.IsMatch(user_definition, "^-([0-9a-zA-Z]|[^ -~｡-ﾟ])*$") Then
                                Dim msg = String.Format(CExternalMessage.Msg(348), newlayer_name)
                                Dim error_msg = New CErrNodeMsg(msg, {Me})
                                err_file_info.AddMessage(error_msg)
                            End If
                        End If
                    End If
                ' Any other kind, including an empty kind_str, reports 346 without looking at the
                ' name.
                Case Else
                    Dim msg = String.Format(CExternalMessage.Msg(346), newlayer_name)
                    Dim error_msg = New CErrNodeMsg(msg, {Me})
                    err_file_info.AddMessage(error_msg)
            End Select
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Counts both the ASCII hyphen and the full-width hyphen and returns the substring starting at
    ''' the third one, that hyphen included. "C-STR-BR-X" gives "-X", and a name with fewer than
    ''' three hyphens gives an empty string.
    ''' </summary>
    Private Function GetUserDefinition(target_NewlayerName As String) As String
        Dim user_definition = ""
        Dim hyphen_count = 0
        For i = 0 To target_NewlayerName.Length - 1
            If target_NewlayerName.Substring(i, 1) = "-" Or target_NewlayerName.Substring(i, 1) = "－" Then
                hyphen_count += 1
                If hyphen_count = 3 Then
                    user_definition = target_NewlayerName.Substring(i)
                    Exit For
                End If
            End If
        Next
        Return user_definition
    End Function
#End Region

#Region "チェック:登録：シリアル番号"
    ''' <summary>
    ''' チェック:登録：シリアル番号
    ''' </summary>
    Public Function CheckRegisterSerialNumber(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            ' Runs whatever item kinds are selected. Argument 0 names the serial-number node and
            ' argument 1 the organisation node; the serial value is read before the ORG999 test,
            ' so an empty serial list throws even for ORG999.
            Dim serial_number_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim serial_number_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(serial_number_arg)
            Dim org_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim org_name_list = m_CurrentCheckFunc.GetRefNodeList(org_arg)
            Dim filename = serial_number_list(0).Value
            ' ORG999, matched case-insensitively under Option Compare Text, turns the check off.
            If org_name_list(0).Value = "ORG999" Then
                CLog.WriteLine(CLog.Level.Trace, "ORG999ならチェックしない")
                Return True
            End If
            ' Fails with message 268 when the value is empty or begins with the digit 0, as "0123"
            ' does. A value of Nothing makes IsMatch throw, and that exception is only logged.
            Dim check_regex As Regex = New Regex("^[^0]")
            Dim check_result As Boolean = check_regex.IsMatch(filename)
            If Not check_result Then
                Dim msg As String = String.Format(CExternalMessage.Msg(268))
                Dim error_msg = New CErrNodeMsg(msg, {Me})
                err_file_info.AddMessage(error_msg)
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function
#End Region

#Region "チェック:登録:原本区分_登録ファイル名称"
    ''' <summary>
    ''' チェック:登録:原本区分_登録ファイル名称
    ''' </summary>
    Public Function CheckRegisterOriginalFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            Dim filename_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim filename_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(filename_arg)
            Dim org_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim org_name_list = m_CurrentCheckFunc.GetRefNodeList(org_arg)
            Dim filename = filename_list(0).Value
            If org_name_list(0).Value = "ORG999" Then
                CLog.WriteLine(CLog.Level.Trace, "ORG999ならチェックしない")
                Return True
            End If
            ' Accepts REG, two capitals or digits, an underscore, two more, a dot and a 1–4
            ' character extension, such as REG01_0A.PDF or REG01_0A.JPEG. The Regex is
            ' case-sensitive, so reg01_0a.pdf and REG1_0A.PDF both report 269.
            Dim check_regex As Regex = New Regex("^REG[0-9A-Z]{2}_[0-9A-Z]{2}\..{1,4}$")
            Dim check_result As Boolean = check_regex.IsMatch(filename)
            If Not check_result Then
                Dim msg As String = String.Format(CExternalMessage.Msg(269))
                Dim error_msg = New CErrNodeMsg(msg, {Me})
                err_file_info.AddMessage(error_msg)
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function
#End Region

#Region "チェック:登録:原本区分_登録写真ファイル名称"
    ''' <summary>
    ''' チェック:登録:原本区分_登録写真ファイル名称
    ''' </summary>
    Public Function CheckRegisterPhotoFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            Dim filename_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim filename_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(filename_arg)
            ' Runs whatever item kinds are selected. Argument 1 is used directly as a folder name
            ' under CEnv.FinalSourceFolderPath rather than being resolved to a node.
            Dim photo_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim org_arg = m_CurrentCheckFunc.ArgTagNameList(2)
            Dim filename = filename_list(0).Value

            Dim photo_folder As String = CEnv.FinalSourceFolderPath + "\" + photo_arg
            ' The file is looked up as FinalSourceFolderPath\argument1\value. Message 10 shows
            ' that folder with forward slashes, followed by the file name.
            If Not File.Exists(photo_folder + "\" + filename) Then
                Dim msg As String = String.Format(CExternalMessage.Msg(10), photo_folder.Replace("\", "/"), filename)
                Dim error_msg = New CErrNodeMsg(msg, {Me})
                err_file_info.AddMessage(error_msg)
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function
#End Region

#Region "検定"

#Region "チェック：存在［必須］"
    Public Function CheckRequired(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Return True
    End Function
#End Region

#End Region


#Region "チェック：存在［ボーリング調査情報－保存形式］"

    ''' <summary>
    ''' Gated only by the file-format selection. Lists the files under each target directory with
    ''' the argument-0 folder pattern and reports each file whose bare name fails the argument-1
    ''' pattern. Argument 2 is the message number, formatted with the file name.
    ''' </summary>
    Public Function CheckExistBoringTest(err_file_info As CErrFileInfo) As Boolean
        If CCheckItemManager.SelectedMap(ItemKind.FileFormat) = False Then
            Return True
        End If
        Try
            Dim folder = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim file_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim msg_arg = m_CurrentCheckFunc.ArgTagNameList(2)
            Dim msg = CExternalMessage.Msg(msg_arg)

            Dim expanded_dirs As New List(Of String)

            ' A value holding ? or * is expanded by CExpandDir into matching directories; if
            ' Execute returns False the list stays empty and nothing is scanned.
            If m_Value.Contains("?") Or m_Value.Contains("*") Then
                Dim expand_dir As New CExpandDir()
                If expand_dir.Execute(m_Value) Then
                    expanded_dirs = expand_dir.Dirs
                End If
            Else
                expanded_dirs.Add(m_Value)
            End If

            For Each target_dir In expanded_dirs
                Dim files = CUtility.GetFiles(target_dir, folder)
                For Each file_name In files
                    file_name = Path.GetFileName(file_name)
                    If Not CUtility.IsMatch(file_name, file_arg) Then
                        Dim target_node As CTargetNode = DeepCopy()
                        ' The copy's Value is replaced by the full file path, whereas the checks
                        ' below append the file name to the node's existing value.
                        target_node.Value = target_dir + "\" + file_name
                        Dim msgex = String.Format(CExternalMessage.Msg(msg_arg), file_name)
                        Dim err_msg = New CErrNodeMsg(msgex, {target_node})
                        err_file_info.AddMessage(err_msg)
                    End If
                Next
            Next
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try

        Return True

    End Function

#End Region

#Region "チェック：存在［電子成果物ファイル・フォルダ］"
    ''' <summary>
    ''' Runs only when both file-format and data-correctness checks are selected. Files found under
    ''' Value with the argument-0 pattern whose names fail the argument-1 pattern get the argument-2
    ''' message, formatted with the file name.
    ''' </summary>
    Public Function CheckExistDL(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.FileFormat) = False Then
            Return True
        End If
        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If
        Try
            Dim folder_name_regex_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim filename_regex_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim msg_arg = m_CurrentCheckFunc.ArgTagNameList(2)
            Dim msg = CExternalMessage.Msg(msg_arg)

            Dim files = CUtility.GetFiles(Value, folder_name_regex_arg)
            For Each file_name In files
                file_name = Path.GetFileName(file_name)
                If Not CUtility.IsMatch(file_name, filename_regex_arg) Then
                    Dim target_node As CTargetNode = DeepCopy()
                    target_node.Value += "\" + file_name
                    Dim msgex = String.Format(msg, file_name)
                    Dim err_msg = New CErrNodeMsg(msgex, {target_node})
                    err_file_info.AddMessage(err_msg)
                End If
            Next
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function
#End Region

#Region "チェック：存在[仕様ファイル]"
    ''' <summary>
    ''' チェック：存在[仕様ファイル]
    ''' </summary>
    Public Function CheckExistSpecFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.FileFormat) = False Then
            Return True
        End If

        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If

        Try
            ' Argument 0 is the pattern every file name under m_Value must match. A mismatch
            ' reports 446, but the file is still grouped below.
            Dim specPattern = m_CurrentCheckFunc.ArgTagNameList(0)

            'ファイル一覧を取得
            Dim filelist = CUtility.GetFiles(Me.m_Value, "*.*")

            Dim group_list_by_key = New CGroupList(Of String, String)()

            For Each file_path In filelist
                'ファイル名部分を取得
                Dim file_name = Path.GetFileName(file_path)
                'ファイル名部分を比較
                If Not CUtility.IsMatch(file_name, specPattern) Then
                    Dim target_node As CTargetNode = DeepCopy()
                    target_node.Value += "\" + file_name
                    Dim errItem = New CErrNodeMsg(CExternalMessage.Msg(446), {target_node})
                    err_file_info.AddMessage(errItem)
                End If

                ' Grouping by the name without its last extension finds files that differ only in
                ' extension, so SPEC01.PDF and SPEC01.XML both land under SPEC01. The code relies
                ' on Item returning a list even for a key not yet seen.
                Dim file_name_non_extension As String = Path.GetFileNameWithoutExtension(file_path)
                group_list_by_key.Item(file_name_non_extension).Add(file_name)
            Next

            ' 拡張子を除いた同じファイルがあるかチェック
            For Each key As String In group_list_by_key.GetKeyList
                Dim item = group_list_by_key.Item(key)
                ' One message 447 per base name shared by two or more files, with all those names
                ' joined onto the copied node's value.
                If item.Count >= 2 Then
                    Dim target_node As CTargetNode = DeepCopy()
                    target_node.Value += "\" + CUtility.ListToCsv(item)
                    Dim errItem = New CErrNodeMsg(String.Format(CExternalMessage.Msg(447), key), {target_node})
                    err_file_info.AddMessage(errItem)
                End If
            Next
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function
#End Region

#Region "チェック：存在［調査内容確認書］"
    Public Function CheckExistSurveyDoc(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.FileFormat) = False Then
            Return True
        End If

        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If

        Try
            ' Argument 0 is the file-name pattern, and argument 1 is the message number for a
            ' mismatching name that has none of the known prefixes.
            Dim specPattern = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim msg_arg = m_CurrentCheckFunc.ArgTagNameList(1)

            'ファイル一覧を取得
            Dim filelist = CUtility.GetFiles(m_Value, "*.*")

            ' 登録データの処理年度が平成16年より小さい場合はSURV_DOC.XML、SDOC_D01.DTDの存在チェックを外す
            For Each file_path In filelist

                'ファイル名部分を取得
                Dim file_name = Path.GetFileName(file_path)
                ' The two files are skipped for years before H16 (and for a year that cannot be
                ' read). When JpYear is empty they are always checked.
                If Not String.IsNullOrEmpty(JpYear) Then
                    If CUtility.JpYearToValue(JpYear) < CUtility.JpYearToValue("H16_01") Then
                        Select Case UCase(file_name)
                            Case "SURV_DOC.XML"
                                Continue For
                            Case "SDOC_D01.DTD"
                                Continue For
                        End Select
                    End If
                End If

                'ファイル名部分を比較
                If Not CUtility.IsMatch(file_name, specPattern) Then
                    Dim target_node As CTargetNode = DeepCopy()
                    target_node.Value += "\" + file_name
                    If file_name.StartsWith("SPECS") Then
                        Dim msg_ex = CExternalMessage.Msg(440)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    ElseIf file_name.StartsWith("MEETS") Then
                        Dim msg_ex = CExternalMessage.Msg(441)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    ElseIf file_name.StartsWith("SUVRP") Then
                        Dim msg_ex = CExternalMessage.Msg(442)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    ElseIf file_name.StartsWith("SPECP") Then
                        Dim msg_ex = CExternalMessage.Msg(443)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    ElseIf file_name.StartsWith("OTHRS") Then
                        Dim msg_ex = CExternalMessage.Msg(444)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    ElseIf file_name.StartsWith("SPCRQ") Then
                        Dim msg_ex = CExternalMessage.Msg(445)
                        Dim errItem = New CErrNodeMsg(msg_ex, {target_node})
                        err_file_info.AddMessage(errItem)
                    Else
                        Dim msg_req = CExternalMessage.Msg(msg_arg)
                        Dim errItem = New CErrNodeMsg(msg_req, {target_node})
                        err_file_info.AddMessage(errItem)
                    End If

                End If
            Next

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function
#End Region

#Region "チェック：ＲＡＳＴＡファイル"
    ''' <summary>
    ''' チェック：ＲＡＳＴＡファイル
    ''' </summary>
    Public Function CheckRastaFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If
        Try
            Dim arg_tag_name_list_count = m_CurrentCheckFunc.ArgTagNameList.Count
            ' Fewer than two arguments is logged as an error and skips the check without a
            ' message.
            If arg_tag_name_list_count < 2 Then
                CLog.WriteLine(CLog.Level.Err, "arg_tag_name_list_count:" + arg_tag_name_list_count.ToString())
                Return True
            End If
            Dim space_url_arg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim space_url_node_list = m_CurrentCheckFunc.GetRefNodeList(space_url_arg)
            Dim data_type_arg = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim data_type_node_list = m_CurrentCheckFunc.GetRefNodeList(data_type_arg)

            ' m_Value is the raster file name. Argument 0 resolves to the space-URL node that
            ' holds the version, and argument 1 to the data-type node whose value's extension
            ' selects the branch.
            Dim file_name_non_extension As String = Path.GetFileNameWithoutExtension(m_Value)
            Dim extension = ""
            If data_type_node_list.Count > 0 Then
                extension = System.IO.Path.GetExtension(data_type_node_list(0).Value)
            End If
            ' A .P2Z data type, in any case, only forbids a space-URL node: its mere presence
            ' reports 345, and the file name is not checked.
            If extension = ".P2Z" Then
                If space_url_node_list.Count > 0 Then
                    Dim error_msg = New CErrNodeMsg(String.Format(CExternalMessage.Msg(345)), {Me})
                    err_file_info.AddMessage(error_msg)
                End If
            Else

                ' The name without extension needs at least eight characters because the eighth
                ' one is the code tested below; shorter names report 323 and end the check.
                If String.IsNullOrEmpty(file_name_non_extension) OrElse file_name_non_extension.Length < 8 Then
                    Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(323), {Me})  ' コードが取得できない場合エラー 
                    err_file_info.AddMessage(error_msg)
                    Return True
                End If
                ' For example, RASTA01Z.TIF gives code_0 "Z", which is valid for version 2.0 but
                ' reports 325 under 3.0 or 3.1, since those need a digit from 1 to 9.
                Dim code_0 = file_name_non_extension.Substring(7, 1)
                Dim file_ext = System.IO.Path.GetExtension(m_Value)
                Dim version = ""
                If space_url_node_list.Count > 0 Then
                    version = space_url_node_list(0).Value
                End If
                ' Only the first space-URL node supplies the version. Any other version, including
                ' an empty one, reports 322 against that node (this node when there is none).
                Select Case version
                    Case "2.0"
                        If UCase(file_ext) <> ".TIF" Then
                            Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(320), {Me})
                            err_file_info.AddMessage(error_msg)
                        End If
                        ' Under Option Compare Text a lower-case z also passes.
                        If code_0 <> "Z" And code_0 <> "0" Then
                            Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(324), {Me})
                            err_file_info.AddMessage(error_msg)
                        End If
                    Case "3.0", "3.1"
                        If UCase(file_ext) <> ".TIF" AndAlso UCase(file_ext) <> ".JPG" Then
                            Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(321), {Me})
                            err_file_info.AddMessage(error_msg)
                        End If
                        If CUtility.IsMatch(code_0, "^[1-9]$") = False Then
                            Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(325), {Me})
                            err_file_info.AddMessage(error_msg)
                        End If
                    Case Else
                        Dim error_msg = New CErrNodeMsg(String.Format(CExternalMessage.Msg(322), version), {FirstNodeOrMe(space_url_node_list)})
                        err_file_info.AddMessage(error_msg)
                End Select
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function
#End Region

#Region "チェック:セフファイル"
    Public Function CheckSafFilename(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        If CCheckItemManager.SelectedMap(ItemKind.DataCorrectness) = False Then
            Return True
        End If

        Try
            ' A node value of "0" skips the check entirely.
            If m_Value = "0" Then
                Return True
            End If

            Dim relationIDArg = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim relationIDList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(relationIDArg)
            Dim file_name_non_extension As String = Path.GetFileNameWithoutExtension(m_Value)

            ' The comparison is case-insensitive under Option Compare Text, so .saf also passes. A
            ' wrong extension reports 317, but the relation checks below still run.
            If System.IO.Path.GetExtension(m_Value) <> ".SAF" Then
                Dim error_msg = New CErrNodeMsg(CExternalMessage.Msg(317), {Me})
                err_file_info.AddMessage(error_msg)
            End If

            ' Only the first related node counts. A .P2Z related file reports 319; otherwise its
            ' name without extension must equal this node's. D0001.SAF with D0001.TIF passes,
            ' while D0001.SAF with D0002.TIF reports 318 naming D0002.TIF and D0002.
            If relationIDList.Count > 0 Then
                Dim extension = System.IO.Path.GetExtension(relationIDList.Item(0).Value).ToUpper
                If extension = ".P2Z" Then
                    Dim errorMsg = New CErrNodeMsg(String.Format(CExternalMessage.Msg(319)), {Me})
                    err_file_info.AddMessage(errorMsg)
                Else
                    Dim file_name_non_extension_safinfo As String = Path.GetFileNameWithoutExtension(relationIDList.Item(0).Value)
                    Dim file_name_safinfo As String = Path.GetFileName(relationIDList.Item(0).Value)

                    If file_name_non_extension_safinfo <> file_name_non_extension Then
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(318), file_name_safinfo, file_name_non_extension_safinfo), {Me}))
                    End If
                End If
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function
#End Region

#Region "チェック：基準点情報ファイル"
    Public Function CheckBasicPoint(err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            ' CheckBasicPointMain does the work. This wrapper adds trace logging, turns any
            ' exception into a log entry and returns True whatever the main routine reports, with
            ' no item-kind gate of its own.
            CheckBasicPointMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Err, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

#End Region

End Class
