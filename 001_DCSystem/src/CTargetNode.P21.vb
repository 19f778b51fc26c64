Imports P21Tester
Imports DorviRel

Partial Public Class CTargetNode

    ''' <summary>
    ''' P21図面のレイヤー・線色・種線のルールファイル（CFiles.GetDrawingDir のフォルダ）
    ''' </summary>
    Private Const P21_RULE_FILENAME As String = "P21_RULE.csv"

    '' ***************************************************************** 
    '' @brief       P21ファイル（SXF）の内容のチェック：製図基準にないレイヤー名と、レイヤーに使えない線色・線種
    ''
    '' @param[in]    err_file_info   エラー情報
    '' @param[in]    file_name       ファイル名（拡張子なし）
    '' @param[in]    p21_fullpath    P21ファイルのパス
    '' @param[in]    set_standard    図面種類がGP/GF/GC/GH/GT/GDの場合True（ログに残すのみ）
    '' @param[in]    drawing_kind    図面種類（2文字）
    '' @retval      True            チェックした
    '' @except      False           工種・図面種類のルールがない、または失敗
    '' ***************************************************************** 
    Private Function CheckP21File(err_file_info As CErrFileInfo, file_name As String, p21_fullpath As String, set_standard As Boolean, drawing_kind As String) As Boolean
        ' The work kind is the first two characters of the kind-and-date tag that
        ' CheckCadFilenameMain reads (its sixth argument), e.g. "土木" of "土木201704".
        Dim kind_date_xml_nodes As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(m_CurrentCheckFunc.ArgTagNameList(5))
        Dim kind_str As String = ""
        If kind_date_xml_nodes.Count > 0 AndAlso kind_date_xml_nodes(0).Value.Length >= 2 Then
            kind_str = kind_date_xml_nodes(0).Value.Substring(0, 2)
        End If
        CLog.WriteLine(CLog.Level.Debug, "p21_fullpath=" & p21_fullpath & " kind=" & kind_str & " drawing_kind=" & drawing_kind & " set_standard=" & set_standard)

        Dim tester As New CTestP21Tester()
        Try
            If tester.Execute(p21_fullpath, CFiles.GetDrawingDir(TargetNodeManager.XmlDoctypeSystemId) & "\" & P21_RULE_FILENAME, kind_str, drawing_kind) = False Then
                Return False
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.ToString)
            Return False
        End Try

        '「{0}：レイヤー「{1}」は製図基準にないレイヤー名です。」
        Const LAYER_ERR_CODE As Integer = 326
        '「{0}：レイヤー「{1}」に製図基準で使えない線色・線種の図形があります。（{2} 線色:{3} 線種:{4}）」
        Const FIGURE_ERR_CODE As Integer = 327
        ' One finding per line: "LAYER<TAB>layer" or "FIGURE<TAB>layer<TAB>feature<TAB>colour<TAB>line type".
        For Each result_line As String In tester.GetCheckResult().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Dim cols() As String = result_line.Split(ControlChars.Tab)
            If cols(0) = CTestSxfInfo.RESULT_LAYER Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(LAYER_ERR_CODE), file_name, cols(1)), Me))
            ElseIf CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ＣＡＤ線種線色チェック) Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(FIGURE_ERR_CODE), file_name, cols(1), cols(2), cols(3), cols(4)), Me))
            End If
        Next

        Return True
    End Function

End Class
