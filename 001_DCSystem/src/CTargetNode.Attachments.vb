' Runs one family of node checks on the nodes of an XML document, mostly the existence and naming
' of attached files, plus a few value checks. Each check reads its arguments from
' m_CurrentCheckFunc.ArgTagNameList, resolves referenced nodes with GetRefNodeList, and compares
' them with this node's value m_Value. Results are reported by adding CErrNodeMsg entries to the
' CErrFileInfo passed in, so callers read that object rather than the return value. Public
' wrappers log start and finish and catch and log exceptions, so a failing check adds no message
' and the caller continues. Attachment paths are built relative to the folder of
' TargetNodeManager.TargetXmlFilename, and most file checks run only when the matching
' CCheckItemManager.SelectedMap flag is set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Runtime.InteropServices
Imports DorviRel


Partial Public Class CTargetNode
	Implements ICloneable

#Region "フィールド"
#End Region

	''' <summary>
	''' XMLファイル存在確認処理。
	''' XMLファイルとそのDTDファイルが存在するか、XML宣言とDOCTYPE宣言が記述されているか。
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <param name="target_dir"></param>
	''' <param name="arg_filename"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckExistXmlMain(ByVal err_file_info As CErrFileInfo, ByVal target_dir As String, ByVal arg_filename As String) As Boolean

		' The path is joined with a literal backslash, so target_dir is expected without a
		' trailing separator. A missing XML file gets message No428 with the full path and ends
		' the check at once, before any of the header checks below.
		Dim xml_fullname As String = target_dir & "\" & arg_filename
		If System.IO.File.Exists(xml_fullname) = False Then
			err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No428), xml_fullname), New CTargetNode() {Me}))
			Return True
		End If

		' Filled by the line scan below. They stay empty when the matching declaration is absent
		' or the read fails, and the checks below treat empty as missing.
		Dim xml_version As String = ""
		Dim xml_encoding As String = ""
		Dim dtd_filename As String = ""
		Dim xml_text As New System.Text.StringBuilder()
		Dim xml_doc As XmlDocument
		Try
			' The file is always decoded as Shift_JIS, whatever its declaration says.
			Using reader As New System.IO.StreamReader(xml_fullname, System.Text.Encoding.GetEncoding("shift_jis"))
				While reader.Peek() >= 0
					Dim read_line As String = reader.ReadLine()
					read_line = read_line.Trim()
					' Each trimmed line starting with "<?" is parsed as the XML declaration, and
					' each starting with "<!" is parsed as a DOCTYPE. That second case includes
					' comment lines. Both are replaced by a placeholder comment, so the rebuilt
					' text keeps the same line count but carries no declaration or DOCTYPE into
					' the later load.
					If read_line.StartsWith("<?") Then
						CUtility.ParsePI(read_line, xml_version, xml_encoding)
						xml_text.AppendLine("<!-- DUMMY -->")
					ElseIf read_line.StartsWith("<!") Then
						CUtility.ParseDoctype(read_line, dtd_filename)
						xml_text.AppendLine("<!-- DUMMY -->")
					Else
						xml_text.AppendLine(read_line)
					End If
				End While
			End Using
		Catch ex As Exception
			' A read failure is only logged. The values stay empty, so the checks below then
			' report version, encoding and DTD as missing.
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		' These checks are independent, so one file can collect up to four messages here. Each one
		' also records the XML path as the error file name.
		If xml_version = "" Then
			err_file_info.Filename = xml_fullname
			err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No425), New CTargetNode() {Me}))
		End If
		If xml_encoding = "" Then
			err_file_info.Filename = xml_fullname
			err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No426), New CTargetNode() {Me}))
		End If
		If dtd_filename = "" Then
			err_file_info.Filename = xml_fullname
			err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No427), New CTargetNode() {Me}))
		End If
		' The DTD is looked up in the same folder as the XML. When dtd_filename is empty, the path
		' is just target_dir plus "\". File.Exists returns False for a folder, so No424 is added
		' as well as No427.
		If System.IO.File.Exists(target_dir & "\" & dtd_filename) = False Then
			err_file_info.Filename = xml_fullname
			err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No424), dtd_filename), New CTargetNode() {Me}))
		End If

		' The rebuilt text is parsed only when no message has been recorded.
		If err_file_info.ErrNodeMsgCount > 0 Then
			Return True
		End If

		xml_doc = New XmlDocument()
		Try
			Dim xml_string As String = xml_text.ToString()
			' Only the rebuilt text is parsed, so this catches well-formedness errors in the body.
			' The exception text itself becomes the message, tagged with the XML path.
			CUtility.XmlLoadRawSafe(xml_doc, xml_string)
		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
			err_file_info.Filename = xml_fullname
			err_file_info.AddMessage(New CErrNodeMsg(ex.Message, New CTargetNode() {Me}))
			Return True
		End Try

		Return True

	End Function

#Region "公開メソッド"

	''' <summary>
	''' チェック処理。
	''' 引数で参照するノードの値が「1」であるかをチェックする。
	''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckFromOne(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Try
            ' Only the first argument is used. It names the tag whose referenced nodes are
            ' checked.
            Dim arg_tag As String = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim ref_node_list = m_CurrentCheckFunc.GetRefNodeList(arg_tag)

            ' No referenced node gives No370 on this node. Otherwise only the first referenced
            ' node is examined.
            If ref_node_list.Count = 0 Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No370), New CTargetNode() {Me}))
            Else
                Dim work_kousyu As Integer = 0
                ' Integer.TryParse accepts surrounding spaces and leading zeros, so " 1" and "01"
                ' pass. A numeric value other than 1, such as "2", attaches No370 to the
                ' referenced node. A non-numeric value attaches it to this node instead.
                If Integer.TryParse(ref_node_list(0).Value, work_kousyu) = True Then
                    If work_kousyu <> 1 Then
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No370), New CTargetNode() {ref_node_list(0)}))
                    End If
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No370), New CTargetNode() {Me}))
                End If
            End If

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

	End Function

	''' <summary>
	''' 施設台帳添付ファイル確認処理。
	''' 対象ノード:施設台帳電子データ。
	''' フォルダ"\04_施設"配下に、本ノードの値のファイルが存在するか。
	''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckFacilityOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean
		CLog.WriteLine(CLog.Level.DEBUG, "start")

        ' Attachment existence checks are skipped entirely unless the FILE_EXIST item is selected.
        If CCheckItemManager.SelectedMap.Item(CCheckItemManager.ItemKind.FILE_EXIST) = False Then
			Return True
		End If

		Try
            Dim value As String = m_Value  '本ノードの値(ファイル名)
            ' An empty file name is not an error here. Whether the node must have a value is left
            ' to other checks.
            If String.IsNullOrEmpty(value) Then
				Return True
			End If

            Dim arg1 As String = m_CurrentCheckFunc.ArgTagNameList.Item(0)
            Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
            ' The path goes one level above the XML's folder. For example, with the XML at
            ' C:\D\X\a.xml, argument "A/B" and value "f.pdf", the path is C:\D\A\B\f.pdf.
            Dim target_file_fullname As String = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & arg1.Replace("/", "\") & "\" & value
            CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

            If System.IO.File.Exists(target_file_fullname) = False Then
                ' The message shows the folder argument in its original slash form, not the
                ' converted path.
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No423), arg1), New CTargetNode() {Me}))
            End If

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function

	''' <summary>
	''' 試験成績書添付ファイル確認処理。
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckGrndtstOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		If CCheckItemManager.SelectedMap.Item(CCheckItemManager.ItemKind.FILE_EXIST) = False Then
			Return True
		End If

		Try
			Dim org_filename As String = Me.m_Value				'試験成績書原本添付ファイル名
			If String.IsNullOrEmpty(org_filename) Then
				Return True
			End If

			' The number of check arguments selects the path layout. Any count other than 2, 3 or
			' 4 performs no check.
			Dim arg_cnt = Me.m_CurrentCheckFunc.GetArgTagNameCount()
			Select Case arg_cnt
				Case 2
					CheckGrndtstOrgFilenameMain_ArgCount2(err_file_info)
				Case 3
					CheckGrndtstOrgFilenameMain_ArgCount3(err_file_info)
				Case 4
					CheckGrndtstOrgFilenameMain_ArgCount4(err_file_info)
			End Select

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function

	''' <summary>
	''' 試験成績書添付ファイル確認処理 ArgCount=2のとき。<br/>
	''' 例：「請書_工事キー」なし "."あり
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckGrndtstOrgFilenameMain_ArgCount2(ByVal err_file_info As CErrFileInfo) As Boolean
		Dim folder As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)
		' The second argument is a message key. Its text is used as a format string that receives
		' the sub-folder.
		Dim err_arg_key2 As String = CExternalMessage.Msg(Me.m_CurrentCheckFunc.ArgTagNameList.Item(1))
		Dim org_filename As String = Me.m_Value
		Dim sub_folder As String = folder.Replace("/", "\")

		Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
		Dim full_path As String = System.IO.Directory.GetParent(target_xml_filename).Parent.Parent.FullName & "\" & sub_folder &
									"\" & org_filename
		If System.IO.File.Exists(full_path) = False Then
			err_file_info.AddMessage(New CErrNodeMsg(
										String.Format(err_arg_key2, sub_folder),
										New CTargetNode() {Me}))
		End If
		Return True
	End Function

	''' <summary>
	''' 試験成績書添付ファイル確認処理 ArgCount=3のとき。<br/>
	''' 例：「施工/工種別出来高管理資料/施工管理/請書_工事キー」なし "."あり
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckGrndtstOrgFilenameMain_ArgCount3(ByVal err_file_info As CErrFileInfo) As Boolean

		Dim folder1 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)	'「施工/工種別出来高管理資料」
		Dim arg2 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(1)	  '「施工管理」
		Dim err_arg_key3 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(2)	'「請書_工事キー」
		' The second argument names a node whose first value becomes the last folder segment. For
		' example, folder "F1/F2" and value "P" give F1\F2\P. The third argument is the message
		' key.
		Dim ref_node_list = Me.m_CurrentCheckFunc.GetRefNodeList(arg2)
		Dim ref_err_arg_key3 As String = CExternalMessage.Msg(err_arg_key3)  '「請書_工事キー」

		Dim org_filename As String = Me.m_Value
		' Indexing the first element assumes the referenced list has at least one node. Any
		' exception is caught by the calling wrapper.
		Dim sub_folder As String = folder1.Replace("/", "\") & "\" & ref_node_list(0).Value  '「施工/工種別出来高管理資料\施工管理」

		Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
		Dim full_path As String = System.IO.Directory.GetParent(target_xml_filename).Parent.Parent.FullName & "\" & sub_folder &
									"\" & org_filename
		If System.IO.File.Exists(full_path) = False Then
			err_file_info.AddMessage(New CErrNodeMsg(
										String.Format(ref_err_arg_key3, sub_folder),
										New CTargetNode() {Me}))
		End If
		Return True
	End Function

	''' <summary>
	''' 試験成績書添付ファイル確認処理 ArgCount=4のとき。<br/>
	''' 例：「施工/工種別出来高管理資料_前工種_設計照査」なし "_施工" あり
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckGrndtstOrgFilenameMain_ArgCount4(ByVal err_file_info As CErrFileInfo) As Boolean
		Dim folder As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)			'「施工/工種別出来高管理資料」
		Dim arg2 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(1)	       '「前工種」
		Dim arg3 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(2)	 '「(施工)」
		Dim err_arg_key4 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(3)	 '「設計照査」

		Dim org_filename As String = Me.m_Value
		' The fourth argument is the message key. The second names the node whose first value,
		' with the third argument appended, forms the last folder segment.
		Dim ref_node_list = Me.m_CurrentCheckFunc.GetRefNodeList(arg2)
		Dim ref_err_arg_key4 As String = CExternalMessage.Msg(err_arg_key4)		'「設計照査」
		' The third argument is appended to the referenced folder name. Folder "F1/F2", referenced
		' value "P" and argument "S" give F1\F2\PS.
		Dim sub_folder As String = folder.Replace("/", "\") & "\" & ref_node_list(0).Value & arg3  '「施工/工種別出来高管理資料\前工種(施工)」

		Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
		Dim full_path As String = System.IO.Directory.GetParent(target_xml_filename).Parent.Parent.FullName & "\" & sub_folder &
									"\" & org_filename
		If System.IO.File.Exists(full_path) = False Then
			err_file_info.AddMessage(New CErrNodeMsg(
										String.Format(ref_err_arg_key4, sub_folder),
										New CTargetNode() {Me}))
		End If
		Return True
	End Function

	''' <summary>
	''' 要素包含確認処理。
	''' 第1引数で参照するノードの値の中に、第2引数以降の要素名がすべて含まれているか。
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckInclude(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Try
            Dim arg_tag As String = m_CurrentCheckFunc.ArgTagNameList.Item(0)
            Dim ref_node_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(arg_tag)
            Dim root_list As New List(Of String)
            ' The values of all referenced nodes form the set that every required name is looked
            ' up in.
            For Each ref_node As CTargetNode In ref_node_list
                root_list.Add(ref_node.Value)
            Next
            Dim arg_count As Integer = m_CurrentCheckFunc.ArgTagNameList.Count
            ' The arguments from the second onward are the required names, and idx - 1 converts to
            ' the zero-based list index. For example, values {A, B} and arguments [path, A, C]
            ' give one No274 message for C.
            For idx As Integer = 2 To arg_count
                Dim child_name As String = m_CurrentCheckFunc.ArgTagNameList.Item(idx - 1)
                ' List.Contains compares ordinally, so matching is case-sensitive. Each missing
                ' name is attached to all referenced nodes. With no referenced nodes, every name
                ' is reported with an empty node array.
                If (root_list.Contains(child_name) = False) Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No274), child_name), ref_node_list.ToArray()))
                End If
            Next
		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True
	End Function

	''' <summary>
	''' 工種区分の値と単品区分の値が適切に選択されているか。<br/>
	''' 対象ノード:工種区分、単品区分。
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
    Public Function CheckKousyu(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.DEBUG, "start")

        Try
            ' The check logic lives in the private method. Here exceptions are only logged.
            CheckKousyuMain(err_file_info)

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.DEBUG, "finish")

        Return True

    End Function
#End Region

#Region "非公開メソッド"

    ''' <summary>
    ''' 工種区分の値と単品区分の値が適切に選択されているか。<br/>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckKousyuMain(ByVal err_file_info As CErrFileInfo) As Boolean

        ' The first argument references the 工種区分 nodes. The second references nodes whose numeric
        ' values are accepted in addition to the built-in ranges. This node's own value is the
        ' 単品区分 being checked.
        Dim kousyu_kbn_path As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)
        Dim arg2 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(1)
        Dim kousyu_kbn_list = Me.m_CurrentCheckFunc.GetRefNodeList(kousyu_kbn_path)
        Dim tanpin_kbn_list = Me.m_CurrentCheckFunc.GetRefNodeList(arg2)
        Dim tanpin_kbn As String = Me.m_Value

        ' An empty value gives No302, and a non-numeric value gives No303. No further checks
        ' follow either case.
        If False = String.IsNullOrEmpty(tanpin_kbn) Then
            Dim tanpin_kbn_int As Integer = 0
            If Integer.TryParse(tanpin_kbn, tanpin_kbn_int) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No303), New CTargetNode() {Me}))
                Return True
            Else
                ' Referenced values that are not integers are dropped silently from the extra
                ' allowed list.
                Dim tanpin_kbn_list_int As New List(Of Integer)
                For Each tanpin_kbn_idx As CTargetNode In tanpin_kbn_list
                    Dim tanpin_kbn_idx_int As Integer = 0
                    If Integer.TryParse(tanpin_kbn_idx.Value, tanpin_kbn_idx_int) = True Then
                        tanpin_kbn_list_int.Add(tanpin_kbn_idx_int)
                    End If
                Next
                Dim kousyu_kbn As String = ""
                ' Only the first 工種区分 node counts. When it is absent or empty, No304 is reported
                ' on that node, or on this node if there is none.
                If 0 < kousyu_kbn_list.Count() Then
                    kousyu_kbn = kousyu_kbn_list(0).Value
                End If
                If kousyu_kbn = "" Then
                    If 0 = kousyu_kbn_list.Count() Then
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No304), New CTargetNode() {Me}))
                    Else
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No304), New CTargetNode() {kousyu_kbn_list(0)}))
                    End If
                    Return True
                End If
                ' At least two characters are needed for the prefix taken by Substring below. A
                ' one-character value gets No305 instead of throwing.
                If (1 >= kousyu_kbn.Length) Then
                    If 0 = kousyu_kbn_list.Count() Then
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No305), New CTargetNode() {Me}))
                    Else
                        err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No305), New CTargetNode() {kousyu_kbn_list(0)}))
                    End If
                    Return True
                End If
                ' The two-character prefix selects the built-in range. For example, prefix 土木 with
                ' value 30 passes through 1 To 35, while 40 falls through to the referenced-list
                ' check.
                Dim top2_kousyu_kbn As String = kousyu_kbn.Substring(0, 2)
                If top2_kousyu_kbn = "土木" OrElse top2_kousyu_kbn = "港湾" Then
                    Select Case tanpin_kbn_int
                        Case 1 To 35, 501 To 520
                            Return True
                    End Select
                ElseIf top2_kousyu_kbn = "電通" Then
                    ' Only this exact 電通 code allows up to 27. Every other 電通 code stops at 25.
                    If kousyu_kbn = "電通201703-01" Then
                        Select Case tanpin_kbn_int
                            Case 1 To 27
                                Return True
                        End Select
                    Else
                        Select Case tanpin_kbn_int
                            Case 1 To 25
                                Return True
                        End Select
                    End If
                ElseIf top2_kousyu_kbn = "機械" Then
                    Select Case tanpin_kbn_int
                        Case 1 To 11
                            Return True
                    End Select
                End If
                ' This is reached when the prefix has no range or the value is outside it. The
                ' value is then accepted only if it appears among the referenced values, otherwise
                ' No301 names the value.
                If tanpin_kbn_list_int.Contains(tanpin_kbn_int) = False Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No301), tanpin_kbn_int), New CTargetNode() {Me}))
                End If
            End If
        Else
            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.No302), New CTargetNode() {Me}))
        End If

        Return True

    End Function

#End Region

	''' <summary>
	''' 他事業者添付ファイル存在チェック。
	''' </summary>
	''' <param name="err_file_info">エラー情報インスタンス</param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	Public Function CheckMeetOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

        If CCheckItemManager.SelectedMap.Item(CCheckItemManager.ItemKind.FILE_EXIST) = False Then
			Return True
		End If

		Try
            Dim value As String = m_Value  '本ノードの値(ファイル名)
            If String.IsNullOrEmpty(value) Then
				Return True
			End If

            'チェック関数の第1引数(対象ディレクトリ)を取得する
            Dim arg1 As String = m_CurrentCheckFunc.ArgTagNameList.Item(0)
            Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
            ' As with the facility check, the folder argument is resolved one level above the
            ' XML's folder. A missing file gets No289 with the argument in slash form.
            Dim target_file_fullname As String = System.IO.Directory.GetParent(target_xml_filename).Parent.FullName & "\" & arg1.Replace("/", "\") & "\" & value
            CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

            If System.IO.File.Exists(target_file_fullname) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No289), arg1), New CTargetNode() {Me}))
            End If
		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function

	''' <summary>
	''' 他事業者添付ファイル用XMLの事業者フォルダ(下位１階層)をチェックする。<br/>
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckOthrsOrgFilename(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Try
			' The check logic lives in the private method. Exceptions, including those from short
			' file names, are only logged here.
			Call CheckOthrsOrgFilenameMain(err_file_info)

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True
	End Function

	''' <summary>
	''' 他事業者添付ファイル用XMLの事業者フォルダ(下位１階層)をチェックする。<br/>
	''' </summary>
	''' <param name="err_file_info"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckOthrsOrgFilenameMain(ByVal err_file_info As CErrFileInfo) As Boolean

		Dim value As String = Me.m_Value					 '本ノードの値(ファイル名)

		'========================================================================
		'チェック関数の第1引数(対象ディレクトリ)を取得する
		Dim arg1 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)

		' The first value of the referenced node names the operator's sub-folder. It stays empty
		' when GetRefNodeList returns Nothing.
		Dim ref_node_list = Me.m_CurrentCheckFunc.GetRefNodeList(arg1)
		Dim other_sub_folder_name As String = ""
		If Not (ref_node_list Is Nothing) Then
			other_sub_folder_name = ref_node_list(0).Value
		End If
		CLog.WriteLine(CLog.Level.DEBUG, "arg1:" & arg1 & " other_sub_folder_name:" & other_sub_folder_name)

		'========================================================================
		'第2引数～参照している第1引数の値番目の 次の要素名(第1引数の値には影響されない要素)を取得する
		Dim argcount As Integer = Me.m_CurrentCheckFunc.ArgTagNameList.Count
		'========================================================================
		If CCheckItemManager.SelectedMap.Item(CCheckItemManager.ItemKind.OTHERJIGYOUSHA_NAME) Then
			Dim hit As Boolean = False
			' Arguments between the first and the last are "folder=prefix" pairs. For the pair
			' whose folder matches, the file name must start with that prefix. When several pairs
			' share a folder, each non-matching one adds No296 until a matching prefix exits the
			' loop.
			For idx As Integer = 1 To argcount - 2
                Dim check_list As String() = Me.m_CurrentCheckFunc.ArgTagNameList.Item(idx).Split(New Char() {"="c})
                If (check_list(0) = other_sub_folder_name) Then
                    hit = True
                    If (Me.m_Value.StartsWith(check_list(1))) Then
                        Exit For
                    End If
                    err_file_info.AddMessage(New CErrNodeMsg(
                                                String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No296), check_list(1)),
                                                New CTargetNode() {Me}))
                End If
            Next
            ' When no pair names this folder, the check ends here, before the date, pattern and
            ' file existence checks.
            If hit = False Then
                Return True
            End If

			' The date is read at fixed positions. For "XY_24_05_r.pdf" the year is "24" and the
			' month is "05". The name less its first three characters, "24_05_r.pdf", must match
			' the last argument wrapped in "^" and "\.". A name shorter than eight characters
			' makes Substring throw.
			Dim year As String = Me.m_Value.Substring(3, 2)
            Dim month As String = Me.m_Value.Substring(6, 2)
			value = value.Substring(3)
			Dim after_date As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(argcount - 1)
			after_date = "^" & after_date & "\."
			If CUtility.IsMatch(value, after_date) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(
                                            CExternalMessage.Msg(CExternalMessage.MCode.No297),
                                            New CTargetNode() {Me}))
			End If

			' Year and month are checked only for the literal "00", and each adds its own message.
			If year = "00" Then
                err_file_info.AddMessage(New CErrNodeMsg(
                                            CExternalMessage.Msg(CExternalMessage.MCode.No298),
                                            New CTargetNode() {Me}))
			End If

			If month = "00" Then
                err_file_info.AddMessage(New CErrNodeMsg(
                                            CExternalMessage.Msg(CExternalMessage.MCode.No299),
                                            New CTargetNode() {Me}))
			End If

		End If

		' The file existence check is skipped when the name is empty, and also when FILE_EXIST is
		' not selected.
		If String.IsNullOrEmpty(Me.m_Value) Then
			Return True
		End If

        '========================================================================
        '添付ファイルを取得するための対象フォルダを作成
        If CCheckItemManager.SelectedMap.Item(CCheckItemManager.ItemKind.FILE_EXIST) = False Then
            Return True
        End If
        Dim target_xml_filename As String = Me.TargetNodeManager.TargetXmlFilename
        Dim target_file_fullname As String = System.IO.Directory.GetParent(target_xml_filename).FullName & "\" & other_sub_folder_name & "\" & Me.m_Value
        CLog.WriteLine(CLog.Level.DEBUG, "target_file_fullname=" & target_file_fullname)

        If System.IO.File.Exists(target_file_fullname) = False Then
            err_file_info.AddMessage(New CErrNodeMsg(
                                        String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No300), other_sub_folder_name),
                                        New CTargetNode() {Me}))
        End If

		Return True

	End Function

	''' <summary>
	''' 引数で指定されたノード名称の値すべてにおいて、重複がないか。<br/>
	''' 対象ノード:（引数）設計データのところ<br/>
	''' (1要素)
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckOthrsSerialNumber(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Try
			Dim arg1 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)

			Dim ref_node_list = Me.m_CurrentCheckFunc.GetRefNodeList(arg1)

			' Referenced nodes are bucketed by value, with node_group.Item(value) serving as the
			' bucket for that value.
			Dim node_group As New CGroupList(Of String, CTargetNode)
			For Each ref_node As CTargetNode In ref_node_list
				Dim node_list As List(Of CTargetNode) = node_group.Item(ref_node.Value)
				node_list.Add(ref_node)
			Next

			'重複する値を抽出する
			Dim key_list As List(Of String) = node_group.GetKeyList()
			For Each key As String In key_list
				Dim dupli_list As List(Of CTargetNode) = node_group.Item(key)
				' Each value held by two or more nodes gives one No294 message listing all of
				' them. For example, values 1, 2, 1 give a single message for "1" with two nodes.
				If dupli_list.Count >= 2 Then
					'重複あり
					err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No294), key), dupli_list.ToArray()))
				End If
			Next

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function


	''' <summary>
	''' 電子納品データベースにおいて、PDFファイル内のブックマーク及びサムネイルの設定状況についてチェックする
	''' </summary>
	''' <param name="err_file_info">エラー情報</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckPdf(ByVal err_file_info As CErrFileInfo) As Boolean
		CLog.WriteLine(CLog.Level.DEBUG, "start")
		Try
			' The PDF logic lives in the private method. Exceptions are logged without adding a
			' message.
			CheckPdfMain(err_file_info)
		Catch ex As Exception
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try
		CLog.WriteLine(CLog.Level.DEBUG, "finish")
		Return True
	End Function

	''' <summary>
	''' 電子納品データベースにおいて、PDFファイル内のブックマーク及びサムネイルの設定状況についてチェックする
	''' </summary>
	''' <param name="err_file_info">エラー情報</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckPdfMain(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Dim value As String = Me.m_Value						'本ノードの値(ファイル名)
		Dim arg1 As String = Me.m_CurrentCheckFunc.ArgTagNameList.Item(0)  '第1引数

		' The PDF is looked for in the same folder as the XML.
		Dim target_pdf As String = System.IO.Path.GetDirectoryName(Me.TargetNodeManager.TargetXmlFilename) & "\" & value
		' Option Compare Text already makes this comparison case-insensitive. A file name without
		' a .pdf extension is only logged, and no message is added.
		If System.IO.Path.GetExtension(target_pdf).ToUpper <> ".PDF" Then
			'ファイル拡張子チェック
			CLog.WriteLine(CLog.Level.EXCEPT, "チェック対象PDFファイルがpdfファイルでありません target_pdf=" & target_pdf)
			Return True
		End If

		If System.IO.File.Exists(target_pdf) = False Then
			'ファイルの存在有無をチェック
			CLog.WriteLine(CLog.Level.EXCEPT, "チェック対象PDFファイルが見つかりませんでした target_pdf=" & target_pdf)
			'MCode No364 「チェック対象PDFファイルが見つかりませんでした。チェック対象PDF={0}」
			err_file_info.AddMessage(
				New CErrNodeMsg(
					String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No364), target_pdf),
					New CTargetNode() {Me}))
			Return True
		End If

		' The handle starts at Zero, so the Finally block below is reached with Zero when loading
		' fails or returns early.
		Dim pdf As IntPtr = IntPtr.Zero
		Dim setting_xml As IntPtr = IntPtr.Zero
		Try
			Dim dll_path As String = CEnv.InstallPath & "\DcPDFCk.dll"
			pdf = LoadLibrary(dll_path)

			If pdf = IntPtr.Zero Then
				CLog.WriteLine(CLog.Level.EXCEPT, "DLLロードエラー dll_path=" & dll_path)
				'MCode No365 「チェック用DLLファイルのロードに失敗しました。DLLファイル名={0}」
				err_file_info.AddMessage(
					New CErrNodeMsg(
						String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No365), dll_path),
						New CTargetNode() {Me}))
				Return True
			End If

			CLog.WriteLine(CLog.Level.DEBUG, "StartPDFCheck: target_pdf=" & target_pdf)
			' PDFファイルオープン
			Dim start_pdf_check As StartPDFCheck = Marshal.GetDelegateForFunctionPointer(
																GetProcAddress(pdf, "StartPDFCheck"),
																GetType(StartPDFCheck))
			Dim ret_start_pdf_check As Integer = start_pdf_check(target_pdf)
			' Any non-zero result means the open failed, and the code is put into No366. The early
			' return skips EndPDFCheck, but Finally still frees the library.
			If ret_start_pdf_check <> 0 Then
				CLog.WriteLine(CLog.Level.EXCEPT, "PDFオープンエラー ret_start_pdf_check=" & CStr(ret_start_pdf_check))
				'MCode No366 「PDFファイルのオープンに失敗しました。エラーコード：{0}」
				err_file_info.AddMessage(
					New CErrNodeMsg(
						String.Format(CExternalMessage.Msg(CExternalMessage.MCode.No366), ret_start_pdf_check),
						New CTargetNode() {Me}))
				Return True
			End If

			CLog.WriteLine(CLog.Level.DEBUG, "CheckDocBookmark:")
			'PDFブックマークチェック
			Dim check_doc_bookmark As CheckDocBookmark = Marshal.GetDelegateForFunctionPointer(
																GetProcAddress(pdf, "CheckDocBookmark"),
																GetType(CheckDocBookmark))
			Dim ret_check_doc_bookmark = check_doc_bookmark()
			' A zero result is read as the bookmark check failing. Any other value passes.
			If ret_check_doc_bookmark = 0 Then
				'No367 「PDFファイル内にブックマークが設定されていない可能性があります。」
				err_file_info.AddMessage(
					New CErrNodeMsg(
						CExternalMessage.Msg(CExternalMessage.MCode.No367),
						New CTargetNode() {Me}))
			End If

			' Thumbnails are checked only when the first argument is exactly "1".
			If arg1 = "1" Then
				CLog.WriteLine(CLog.Level.DEBUG, "CheckPageThumbnail:")
				'PDFサムネイルチェック
				Dim check_page_thumbnail As CheckPageThumbnail = Marshal.GetDelegateForFunctionPointer(
																	GetProcAddress(pdf, "CheckPageThumbnail"),
																	GetType(CheckPageThumbnail))
				Dim ret_check_page_thumbnail = check_page_thumbnail()
				If ret_check_page_thumbnail = 0 Then
					'No368 「PDFファイル内にサムネイルが設定されていない可能性があります。」
					err_file_info.AddMessage(
						New CErrNodeMsg(
							CExternalMessage.Msg(CExternalMessage.MCode.No368),
							New CTargetNode() {Me}))
				End If
			End If

			CLog.WriteLine(CLog.Level.DEBUG, "EndPDFCheck:")
			'PDFファイルをクローズ
			Dim end_pdf_check As EndPDFCheck = Marshal.GetDelegateForFunctionPointer(
																GetProcAddress(pdf, "EndPDFCheck"),
																GetType(EndPDFCheck))
			end_pdf_check()

		Catch ex As Exception
			' An exception during the native calls is only logged, so messages added before it
			' stay and no further message is recorded.
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		Finally
			' This runs on every exit from the Try block, including the early returns above.
			FreeLibrary(pdf)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function

	''' <summary>
	''' 写真区分データベースにおいて、pdf_hyoushi要素が1の時　pdf_fileの末尾が_表紙　か
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CheckPhotoKousyu(ByVal err_file_info As CErrFileInfo) As Boolean

		CLog.WriteLine(CLog.Level.DEBUG, "start")

		Try
			'チェックメイン処理を実行
			CheckPhotoKousyuMain(err_file_info)

		Catch ex As Exception
			' Exceptions from the main routine are only logged, matching the other wrappers.
			CLog.WriteLine(CLog.Level.EXCEPT, ex.Message)
		End Try

		CLog.WriteLine(CLog.Level.DEBUG, "finish")

		Return True

	End Function


End Class
