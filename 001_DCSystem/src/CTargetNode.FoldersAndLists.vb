' Holds the check functions for CTargetNode that verify a node's value or the folder tree against
' rules. Each check reads its argument tag names from m_CurrentCheckFunc.ArgTagNameList and
' resolves them to node lists with GetRefNodeList. Findings are added to err_file_info as
' CErrNodeMsg entries, and most checks return True whatever they find. The checks cover
' reference-point fields for drawing files, folder existence and case under the source folder,
' duplicate values in list files, and survey data folder names matched against rules read from a
' CSV. Option Compare Text makes the =, <> and Select Case string comparisons here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DorviRel

Partial Public Class CTargetNode
  Implements System.ICloneable

#Region "基本点"


  ''' <param name="err_file_info">エラーファイル情報</param>
  Private Function CheckBasicPointMain(ByVal err_file_info As CErrFileInfo) As Boolean

    ' The argument list needs at least seven entries, because any missing index throws. This
    ' method has no Try block, so that exception and any empty list indexed at (0) below reach the
    ' caller.
    Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
    Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
    Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)
    Dim tag_name4 As String = m_CurrentCheckFunc.ArgTagNameList(3)
    Dim tag_name5 As String = m_CurrentCheckFunc.ArgTagNameList(4)
    Dim tag_name6 As String = m_CurrentCheckFunc.ArgTagNameList(5)
    Dim tag_name7 As String = m_CurrentCheckFunc.ArgTagNameList(6)

    '属性で地図図面の格子点が指定されているかどうかのチェック
    Dim zumen_file_ref_node_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
    Dim LC_z_X_KOUSITENObj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name2)
    Dim LC_ido1Obj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name3)
    Dim LC_keido1Obj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name4)
    Dim LC_zahyou_keiObj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name5)
    Dim LC_zahyou_xObj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name6)
    Dim LC_zahyou_yObj As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name7)
    ' Each is_*_entry flag is True only when its list has a node and the first node's value is
    ' non-empty; any later nodes are ignored.
    Dim is_latitude_entry As Boolean = False
    If LC_ido1Obj.Count > 0 Then
      If Not String.IsNullOrEmpty(LC_ido1Obj(0).Value) Then
        is_latitude_entry = True
      End If
    End If
    Dim is_longitude_entry As Boolean = False
    If LC_keido1Obj.Count > 0 Then
      If Not String.IsNullOrEmpty(LC_keido1Obj(0).Value) Then
        is_longitude_entry = True
      End If
    End If
    Dim is_plane_system_entry As Boolean = False
    If LC_zahyou_keiObj.Count > 0 Then
      If Not String.IsNullOrEmpty(LC_zahyou_keiObj(0).Value) Then
        is_plane_system_entry = True
      End If
    End If
    Dim is_plane_x_entry As Boolean = False
    If LC_zahyou_xObj.Count > 0 Then
      If Not String.IsNullOrEmpty(LC_zahyou_xObj(0).Value) Then
        is_plane_x_entry = True
      End If
    End If
    Dim is_plane_y_entry As Boolean = False
    If LC_zahyou_yObj.Count > 0 Then
      If Not String.IsNullOrEmpty(LC_zahyou_yObj(0).Value) Then
        is_plane_y_entry = True
      End If
    End If


    '緯度経度直交座標
    '(１)緯度・経度作成又は直交座標作成そのどちらかは必ず行うもの
    '(２)緯度第１・第２or直交座標第１は同時に入力されていないとOK
    Dim zumen_filename As String = zumen_file_ref_node_list(0).Value
    ' This assumes the drawing file list has at least one node.
    Call CLog.WriteLine(CLog.Level.Debug, "zumen_filename=" & zumen_filename)
    ' Takes the two characters at zero-based index 2 and 3, so "XXLC0001" gives "LC". A name
    ' shorter than four characters throws here. Because of Option Compare Text, "lc" also matches
    ' the "LC" case below.
    Dim kb As String = zumen_filename.Substring(2, 2)
    Dim msg_zumen_name As String = ""
    ' msg_zumen_name stays empty for any other code, but the next Select Case then skips every
    ' check, so the empty name never reaches a message.
    Select Case kb
      Case "LC"
        msg_zumen_name = "LC（位置図）"
      Case "PL"
        msg_zumen_name = "PL（平面図）"
      Case "GV"
        msg_zumen_name = "GV（一般図）"
    End Select
    Select Case kb
      Case "LC", "PL", "GV"
        ' A missing or empty grid-point flag is reported with INVALID_1 and no further fields are
        ' examined.
        If LC_z_X_KOUSITENObj.Count = 0 OrElse String.IsNullOrEmpty(LC_z_X_KOUSITENObj(0).Value) Then
          err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_1), msg_zumen_name), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_z_X_KOUSITENObj)}))
        Else
          ' Only the flag values "00" and "01" lead to the reference-point checks; any other value
          ' passes silently.
          Select Case LC_z_X_KOUSITENObj(0).Value
            Case "00", "01"
              '基本点情報が指定されたとき
              If is_latitude_entry Or is_longitude_entry Or is_plane_system_entry Or is_plane_x_entry Or is_plane_y_entry Then
                If is_latitude_entry Or is_longitude_entry Then
                  '緯度経度が指定されたとき
                  If Not is_latitude_entry Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_2), "基準点情報緯度"), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_ido1Obj)}))
                  End If
                  If Not is_longitude_entry Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_2), "基準点情報経度"), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_keido1Obj)}))
                  End If
                Else
                  '緯度経度が指定されていない場合
                  If Not (is_plane_system_entry And is_plane_x_entry And is_plane_y_entry) Then
                    If Not is_plane_system_entry Then
                      err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_2), "基準点情報平面直角座標系番号"), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_zahyou_keiObj)}))
                    End If
                    If Not is_plane_x_entry Then
                      err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_2), "基準点情報平面直角座標X座標"), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_zahyou_xObj)}))
                    End If
                    If Not is_plane_y_entry Then
                      err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_2), "基準点情報平面直角座標Y座標"), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_zahyou_yObj)}))
                    End If
                  End If
                End If
              Else
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SEKKEITEN_FORMAT_INVALID_3), msg_zumen_name), _
                                                    New CTargetNode() {FirstNodeOrMe(LC_ido1Obj), FirstNodeOrMe(LC_keido1Obj), FirstNodeOrMe(LC_zahyou_keiObj), FirstNodeOrMe(LC_zahyou_xObj), FirstNodeOrMe(LC_zahyou_yObj)}))
              End If
          End Select
        End If
    End Select


    ' Findings are reported only as messages; the result is True on every path that does not
    ' throw.
    Return True

  End Function

#End Region


#Region "存在確認"

  ''' <summary>
  ''' 測量結果ブラウザ用電子成果品(納品以外)を除き
  ''' フォルダ名の存在をチェック
  ''' </summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>成否</returns>
  Public Function CheckExistFolderWithoutORG999(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' Argument 0 names the folder node and argument 3 holds the value to skip. Arguments 1 and 2
    ' are not used here but are read again by CheckExistFolder from the same m_CurrentCheckFunc.
    Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
    Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
    Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
    Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)
    Dim tag_name4 As String = m_CurrentCheckFunc.ArgTagNameList(3)

    'ＣＯＮフォルダは検査しない
    If ref_node_list1(0).Value = tag_name4 Then
      Return True
    End If

    ' CheckExistFolder reads the same argument list, so arguments 0 to 2 must follow its layout:
    ' folder node, relative path, and uppercase flag.
    Dim ret As Boolean = CheckExistFolder(err_file_info)

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return ret

  End Function


  ''' <summary>
  ''' フォルダ名の存在をチェックするチェック関数
  ''' </summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>成否</returns>
  Public Function CheckExistFolder(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' ret stays False when the display name is Nothing or when the call inside the Try throws.
    ' CheckExistFolderMain itself always returns True.
    Dim ret As Boolean = False

    Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
    Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
    Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
    Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)

    '１次元目のノードが無い場合、エラー
    Dim displayFolderName As String = ref_node_list1(0).Value
    ' Only Nothing is rejected. An empty string goes on, and GetFolderName returns "" for it.
    If displayFolderName Is Nothing Then
      Call CLog.WriteLine(CLog.Level.Err, "displayFolderName Is Nothing")
      Return ret
    End If

    Dim folderName As String = Nothing
    Try
      folderName = GetFolderName(displayFolderName)
      ' Argument 1 is the relative path, or "ROOT" for the source folder itself. The literal "1"
      ' in argument 2 turns on the half-width uppercase check. The name searched for is the last
      ' path segment of the display name.
      ret = CheckExistFolderMain(err_file_info, displayFolderName, folderName, tag_name2, tag_name3 = "1")
    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return ret

  End Function

  ''' <summary>
  ''' フォルダ名の存在をチェックするチェック関数
  ''' </summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>成否</returns>
  Public Function CheckExistFolder2(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' ret keeps its default of False when the Try block throws, for example when ref_node_list2 is
    ' empty.
    Dim ret As Boolean

    Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
    Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
    Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
    Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)
    ' The first value of the node named by argument 2 is appended to argument 1 as a subfolder, so
    ' argument 3 holds the uppercase flag here.
    Dim ref_node_list2 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name3)
    Dim tag_name4 As String = m_CurrentCheckFunc.ArgTagNameList(3)

    '値が取得できない場合、処理を中断
    Dim displayFolderName As String = ref_node_list1(0).Value
    ' Unlike CheckExistFolder, a null or empty display name passes with True.
    If String.IsNullOrEmpty(displayFolderName) Then
      Return True
    End If

    Dim folderName As String = Nothing

    Try
      folderName = GetFolderName(displayFolderName)
      ' For example, argument 1 "NS" with a referenced value "KEIKAKU" checks under "NS\KEIKAKU".
      ret = CheckExistFolderMain(err_file_info, displayFolderName, folderName, tag_name2 & "\" & ref_node_list2(0).Value, tag_name4 = "1")
    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return ret

  End Function

  ''' <summary>
  ''' フォルダの存在をチェックする
  ''' </summary>
  ''' <param name="err_file_info">エラー情報ファイル</param>
  ''' <param name="displayFolderName">フォルダ名(エラーメッセージに表示する文字列)</param>
  ''' <param name="folderName">フォルダ名</param>
  ''' <param name="relativePath">フォルダ相対パス</param>
  ''' <param name="isNecessaryHalfWidthAlphanumericCapitalLetter">半角英数大文字であることの必要性</param>
  Public Function CheckExistFolderMain(ByVal err_file_info As CErrFileInfo, ByVal displayFolderName As String, ByVal folderName As String, ByVal relativePath As String, ByVal isNecessaryHalfWidthAlphanumericCapitalLetter As Boolean) As Boolean
    Call CLog.WriteLine(CLog.Level.Debug, "start")

    Try

      ' In ZipCompress mode the checks run only when the checked name contains the source folder's
      ' name. Otherwise Exit Try skips both checks and the method still returns True.
      If CEnv.ZipCompress Then
        '縮小用

        'フォルダ名にターゲットフォルダの名称が含まれていない場合に
        'エラーをはく
        '例：フォルダ名が00_リンゴでターゲットフォルダも00_リンゴの場合はOK
        '　　XXXにターゲットフォルダが含まれていない場合、エラー
        Dim sourceFolderName As String = IO.Path.GetFileNameWithoutExtension(CEnv.SourceFolderPath)
        ' GetFileNameWithoutExtension drops the text after the last dot. So "C:\work\00_X.zip"
        ' gives "00_X", and a folder name that contains a dot loses its tail.
        Dim checkedName As String
        If relativePath <> "ROOT" Then
          checkedName = relativePath
        Else
          checkedName = folderName
        End If

        ' String.Contains is an ordinal, case-sensitive match, unlike the <> comparisons here that
        ' follow Option Compare Text.
        If Not checkedName.Contains(sourceFolderName) Then
          Exit Try
        End If
      End If

      '「対象フォルダ」または「対象フォルダ\XXX」に該当フォルダが存在するかどうか
      '例：対象フォルダ = C:\\00_リンゴ、XXX = NS\\KEIKAKU の場合、C:\\00_リンゴ\\NS\\KEIKAKU
      Dim absolutePath As String = CEnv.FinalSourceFolderPath()
      ' "ROOT" is matched case-insensitively under Option Compare Text and means the base folder
      ' itself is searched.
      If relativePath <> "ROOT" Then
        absolutePath += "\" & relativePath
      End If

      '[フォルダ名]存在チェック
      If Not ExistsFolder(folderName, absolutePath) Then
        '下位フォルダに該当するフォルダが存在しない場合
        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F465), displayFolderName), {Me}))
      Else
        ' F466 is added only when the folder exists and no case-insensitive match on disk is all
        ' half-width uppercase alphanumerics. For example, "keikaku" on disk satisfies "KEIKAKU"
        ' for existence but fails this test.
        If isNecessaryHalfWidthAlphanumericCapitalLetter And Not IsHalfWidthAlphanumericCapitalLetterFolderName(folderName, absolutePath) Then
          'フォルダ名が半角英数大文字以外の場合
          err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F466), displayFolderName), {Me}))
        End If
      End If

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")
    ' The result is always True; the outcome is carried only by the messages added.
    Return True

  End Function

  ''' <summary>
  ''' Compares the last path segment of each subfolder with folderName after ToUpper on both sides,
  ''' so the match ignores letter case.
  ''' </summary>
  Private Function ExistsFolder(ByVal folderName As String, ByVal absolutePath As String) As Boolean
    Dim filepath As String
    For Each filepath In IO.Directory.GetDirectories(absolutePath, "*", IO.SearchOption.TopDirectoryOnly)
      'フォルダ存在チェック
      If GetFolderName(filepath).ToUpper() = folderName.ToUpper() Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Uses the same case-insensitive match as ExistsFolder, but also requires the name as stored on
  ''' disk to pass CUtility.IsHankakuEisuOomoji.
  ''' </summary>
  Private Function IsHalfWidthAlphanumericCapitalLetterFolderName(ByVal folderName As String, ByVal absolutePath As String) As Boolean
    Dim filepath As String
    For Each filepath In IO.Directory.GetDirectories(absolutePath, "*", IO.SearchOption.TopDirectoryOnly)
      Dim aFolderName As String = GetFolderName(filepath)
      'フォルダ存在チェック
      If aFolderName.ToUpper() = folderName.ToUpper() AndAlso IsHalfWidthAlphanumericCapitalLetter(aFolderName) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Returns the text after the last "/"; only when there is no "/" does it use the last "\". For
  ''' example, "C:\a\NS" gives an InStrRev of 5, and Substring(5) is "NS".
  ''' </summary>
  Private Function GetFolderName(ByVal folderPath As String) As String
    Dim idx As Integer = 0
    Dim fileName As String = ""
    Try
      idx = InStrRev(folderPath, "/")
      ' A path with no separator leaves idx at 0, so the whole string is returned. A path
      ' containing any "/" ignores later backslashes, so "a/b\c" gives "b\c".
      If idx = 0 Then
        idx = InStrRev(folderPath, "\")
      End If
      fileName = folderPath.Substring(idx)
    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.ToString())
    End Try
    Return fileName
  End Function

  Private Function IsHalfWidthAlphanumericCapitalLetter(ByVal value As String) As Boolean
    Return CUtility.IsHankakuEisuOomoji(value)
  End Function

#End Region

#Region "測点一覧"

  ''' <summary>
  ''' 測点図・区画調査用測点図ファイル名があった場合、
  ''' 図郭のチェック
  ''' </summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Function CheckSeqBFile(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' The check runs only when the Format item kind is selected.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)

      If (ref_node_list1.Count = 0) Then
        Return True
      End If

      ' Nodes are grouped by a key cut from their value, and each key shared by two or more nodes
      ' is reported once.
      Dim group_list As CGroupList(Of String, CTargetNode) = New CGroupList(Of String, CTargetNode)


      'キーを作る
      For Each target_node In ref_node_list1
        ' Values shorter than 11 characters, or empty values, are ignored. The key is the five
        ' characters at zero-based index 2 to 6, so "AB12345XXXX" gives "12345".
        If Not String.IsNullOrEmpty(target_node.Value) AndAlso target_node.Value.Length >= 11 Then
          Dim key As String = target_node.Value.Substring(2, 5)
          group_list.Item(key).Add(target_node)
        End If
      Next

      '重複しているかのチェック
      'グループごとのエラー判定
      For Each key As String In group_list.GetKeyList()
        Dim list As List(Of CTargetNode) = group_list.Item(key)
        If 2 <= list.Count Then
          ' One F286 message per duplicated key lists every node in that group.
          err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F286), key), list.ToArray()))
        End If
      Next

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

#End Region

#Region "ボーリング箇所一覧表"

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqBoring(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' Both the Format and CrossCheck item kinds must be selected, or nothing is checked.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
      Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)
      Dim tag_name4 As String = m_CurrentCheckFunc.ArgTagNameList(3)

      ' Each of the four lists is checked for duplicates on its own. An exception in one call
      ' skips the calls after it.
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
      Dim ref_node_list2 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name2)
      Dim ref_node_list3 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name3)
      Dim ref_node_list4 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name4)

      'SURVEY/SEQ_A_FILE/SEQUENCE_NO
      CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F403)
      'SURVEY/SEQ_A_FILE/BORING_NO
      CheckDuplicateCommon(err_file_info, ref_node_list2, CExternalMessage.MCode.F404)
      'SURVEY/SEQ_A_FILE/BORING_NAME
      CheckDuplicateCommon(err_file_info, ref_node_list3, CExternalMessage.MCode.F405)
      ' The fourth list reports duplicates with F406.
      CheckDuplicateCommon(err_file_info, ref_node_list4, CExternalMessage.MCode.F406)

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

  ''' <summary>
  ''' 指定された一覧表に対して値の重複チェックを行います。
  ''' </summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <param name="target_ref_node_list">ターゲットとなる範囲指定ノードリスト</param>
  ''' <param name="msg_code">重複時に使うメッセージコード</param>
  ''' <returns>常に True</returns>
  Private Function CheckDuplicateCommon(ByVal err_file_info As CErrFileInfo, _
                                        ByVal target_ref_node_list As List(Of CTargetNode), _
                                        ByVal msg_code As CExternalMessage.MCode) As Boolean
    'キーを作る
    Dim group_list As CGroupList(Of String, CTargetNode) = New CGroupList(Of String, CTargetNode)
    ' Null or empty values are skipped, so blank entries are never counted as duplicates.
    For Each target_node In target_ref_node_list
      If Not String.IsNullOrEmpty(target_node.Value) Then
        ' Values are grouped by their exact text. For example, "1","2","1" puts two nodes under
        ' "1" and gives one message with key "1".
        group_list.Item(target_node.Value).Add(target_node)
      End If
    Next
    '重複しているかのチェック
    'グループごとのエラー判定
    For Each key As String In group_list.GetKeyList()
      Dim list As List(Of CTargetNode) = group_list.Item(key)
      If 2 <= list.Count Then
        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(msg_code), key), list.ToArray()))
      End If
    Next

    ' The result is always True; callers rely only on the messages.
    Return True
  End Function

#End Region

#Region "現地測量標準計画表"

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqGrndtstForAll(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' Like CheckSeqBoring, this needs both the Format and CrossCheck item kinds to be selected.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
      Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)
      Dim tag_name4 As String = m_CurrentCheckFunc.ArgTagNameList(3)

      ' The four lists are checked independently with message codes F415 to F418.
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
      Dim ref_node_list2 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name2)
      Dim ref_node_list3 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name3)
      Dim ref_node_list4 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name4)

      'SURVEY/GRNDTST_FILE/SEQUENCE_NO
      CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F415)
      'SURVEY/GRNDTST_FILE/PLANNING_POINT_NO
      CheckDuplicateCommon(err_file_info, ref_node_list2, CExternalMessage.MCode.F416)
      'SURVEY/GRNDTST_FILE/X_COORDINATE
      CheckDuplicateCommon(err_file_info, ref_node_list3, CExternalMessage.MCode.F417)
      'SURVEY/GRNDTST_FILE/Y_COORDINATE
      CheckDuplicateCommon(err_file_info, ref_node_list4, CExternalMessage.MCode.F418)

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqGrndtstForTest(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' This has the same gating as CheckSeqGrndtstForAll, but only three lists are checked, with
    ' codes F419 to F421.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim tag_name2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
      Dim tag_name3 As String = m_CurrentCheckFunc.ArgTagNameList(2)

      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)
      Dim ref_node_list2 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name2)
      Dim ref_node_list3 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name3)

      'SURVEY/GRNDTST_FILE/SEQUENCE_NO
      CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F419)
      'SURVEY/GRNDTST_FILE/X_COORDINATE
      CheckDuplicateCommon(err_file_info, ref_node_list2, CExternalMessage.MCode.F420)
      'SURVEY/GRNDTST_FILE/Y_COORDINATE
      CheckDuplicateCommon(err_file_info, ref_node_list3, CExternalMessage.MCode.F421)

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

#End Region


#Region "立会依頼書"

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqMeet(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' Only the Format kind gates entry. CrossCheck is tested inside the Try, so without it the
    ' argument is resolved but nothing is reported.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)

      ' Duplicate values in the single list are reported with F288.
      If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) Then
        CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F288)
      End If

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

#End Region


#Region "写真管理ファイル"

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqPhoto(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' Both item kinds must be selected before duplicates in the single list are reported with
    ' F354.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)

      CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F354)

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

#End Region


#Region "測線計画表"

  ''' <param name="err_file_info">エラーファイル情報</param>
  ''' <returns>常に True</returns>
  Public Function CheckSeqPlan(ByVal err_file_info As CErrFileInfo) As Boolean

    Call CLog.WriteLine(CLog.Level.Debug, "start")

    ' The CrossCheck test is inside the Try, as in CheckSeqMeet; duplicates are reported with
    ' F291.
    If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.Format) = False Then
      Return True
    End If

    Try

      Dim tag_name1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
      Dim ref_node_list1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name1)

      If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.CrossCheck) Then
        CheckDuplicateCommon(err_file_info, ref_node_list1, CExternalMessage.MCode.F291)
      End If

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True

  End Function

#End Region

#Region "測量データフォルダ"
  ''' <summary>測量データフォルダのフォルダ名が要領通りになっているかチェックする</summary>
  ''' <param name="err_file_info">エラーファイル情報</param>
  Public Function CheckSurvDataFoldername(ByVal err_file_info As CErrFileInfo) As Boolean
    Call CLog.WriteLine(CLog.Level.Debug, "start")

    Try
      'メイン処理
      CheckSurvDataFoldernameMain(err_file_info)

    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    Call CLog.WriteLine(CLog.Level.Debug, "finish")

    Return True
  End Function

  Private Function CheckSurvDataFoldernameMain(ByVal err_file_info As CErrFileInfo) As Boolean
    ' The first values of the two referenced nodes are joined to form the key for looking up rules
    ' in the CSV.
    Dim tagName1 As String = m_CurrentCheckFunc.ArgTagNameList(0)
    Dim tagName2 As String = m_CurrentCheckFunc.ArgTagNameList(1)
    Dim refNodeList1 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tagName1)
    Dim refNodeList2 As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tagName2)

    '参照フォルダ設定
    Dim propertyFileFolder As String = CFiles.GetSurveyDir
    ' A missing survey directory throws. CheckSurvDataFoldername catches this, so no message is
    ' added.
    If propertyFileFolder Is Nothing Then
      Throw New NullReferenceException("測量成果電子納品要領のプロパティファイルが取得できませんでした。")
    End If

    '検査で使う条件定義ファイルを読み込み
    Dim groupList As New CGroupList(Of String, String)
    Try
      ' The CSV is read as Shift_JIS. Lines that are empty or start with "//" are skipped. Columns
      ' 0 and 1 are joined into the key, and column 2 is a rule given to CUtility.IsMatch.
      Using sr = New IO.StreamReader(propertyFileFolder + "\" + "CHK_SUBFOLDER.csv", System.Text.Encoding.GetEncoding("shift_jis"))
        While sr.Peek() > -1
          Dim processData = sr.ReadLine()
          If processData <> "" AndAlso Not processData.StartsWith("//") Then
            ' A line with fewer than three columns throws. The catch below then stops reading, but
            ' rules already read are kept; an unreadable file leaves groupList empty.
            Dim split = processData.Split(",")
            'キーを作る
            groupList.Item(split(0) + split(1)).Add(split(2))
          End If
        End While
      End Using
    Catch ex As Exception
      Call CLog.WriteLine(CLog.Level.Err, ex.Message)
    End Try

    'キー指定
    Dim key As String = refNodeList1(0).Value + refNodeList2(0).Value

    'key指定された要素の値を取得
    Dim valueList As List(Of String) = groupList.Item(key)
    ' The node passes as soon as any rule matches its own m_Value. When the rule list is empty,
    ' nothing matches and the reporting loop below adds no message.
    For Each value As String In valueList

      '^$の場合は要素に値がないことを確認
      If value = "^$" Then
        ' The rule "^$" is met by an empty value. A non-empty value still falls through to IsMatch
        ' with that same rule.
        If String.IsNullOrEmpty(m_Value) Then
          Return True
        End If
      End If
      '以下のルールである
      If CUtility.IsMatch(m_Value, value) Then
        Return True
      End If
    Next

    '一致する条件がなければエラー
    Dim displayName As String = ""
    Dim valueCount As Integer = 0
    ' If any rule is "^$", only F387 is reported, even when earlier rules have already added
    ' display text.
    For Each value As String In valueList
      '^$の場合は要素に値がないことを確認
      If value = "^$" Then
        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.F387), {Me}))
        Return True
      End If
      ' Every "^" and "$" is removed, not only the anchors at the ends, and the text is cut at the
      ' first "_". For example, "^NS$" and "^DOC_\d+$" give "「NS」「DOC」".
      Dim requestValue As String = value.Replace("^", "")
      requestValue = requestValue.Replace("$", "")
      'ルールを表示用文字列にする
      valueCount += 1
      Dim idx As Integer = requestValue.IndexOf("_")
      If idx = -1 Then
        displayName += "「" + requestValue + "」"
      Else
        displayName += "「" + requestValue.Substring(0, idx) + "」"
      End If
    Next
    ' Each counted rule adds brackets, so displayName is non-empty whenever valueCount is above 0.
    ' One rule gives F389 and several give F388.
    If valueCount > 0 AndAlso Not String.IsNullOrEmpty(displayName) Then
      If valueCount = 1 Then
        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F389), displayName), {Me}))
      Else
        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F388), displayName), {Me}))
      End If
    End If

    ' The result is always True; a mismatch shows only as the message added above.
    Return True
  End Function
#End Region

End Class
