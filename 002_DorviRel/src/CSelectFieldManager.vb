''' <summary>
''' Stores which fields are checked for each target XML file in SELECT_FIELD.XML in the files
''' directory, keyed by the file name plus the DTD basis derived from the target path. Load reads
''' one entry's field states into Map, first creating a file with an empty root_info if none exists.
''' Reflect replaces or adds that entry from a supplied dictionary and rewrites the whole document.
''' Both reload the shared m_TargetDom from disk before using it, so edits from one call never carry
''' over to the next except through the saved file.
''' </summary>
Public Class CSelectFieldManager

	Private m_TargetDom As New System.Xml.XmlDocument
	Private m_Map As New Dictionary(Of String, Boolean)

	Public ReadOnly Property Map As Dictionary(Of String, Boolean)
		Get
			Return (m_Map)
		End Get
	End Property

	'-------------------------------------------------------------
	'	ファイル名とDtdに対応する xml_info 要素（なければ Nothing）
	'	属性値を比べるので、どのファイル名でも探せる
	'-------------------------------------------------------------
	Private Function FindXmlInfo(ByVal file_name As String, ByVal dtd_apply_basis As String) As System.Xml.XmlNode
		' Both attributes must match, so one file name used under two DTD bases keeps two separate
		' entries; Nothing is returned when neither matches.
		Return m_TargetDom.SelectNodes("root_info/xml_info").Cast(Of System.Xml.XmlElement)().FirstOrDefault(Function(n) n.GetAttribute("Name") = file_name AndAlso n.GetAttribute("Dtd") = dtd_apply_basis)
	End Function

	'-------------------------------------------------------------
	'	最小限の設定内容を作る
	'-------------------------------------------------------------
	Private Function MakeMinConfigure(ByVal target_path As String) As Boolean
		Try
			' The root element is needed because Load and Reflect both look up root_info; any
			' write error is logged and reported as False.
			Using sw As New System.IO.StreamWriter(target_path)
				sw.WriteLine("<?xml version=""1.0"" encoding=""Shift_JIS""?>")
				sw.WriteLine("<root_info>")
				sw.WriteLine("</root_info>")
			End Using
		Catch ex As Exception
			CLog.WriteLine(CLog.Level.Warning, ex.Message)
			Return (False)
		End Try

		Return (True)
	End Function

	'-------------------------------------------------------------
	'	保存されている内容を読み込む
	'-------------------------------------------------------------
	Public Function Load(ByVal target_xml_path As String) As Boolean
		Try
			Dim dtd_apply_basis As String = ""
			Dim extension As String = ""
			' The DTD basis comes back through the ByRef argument; the extension is not used here.
			If CUtility.GetDtdApplyBasis(target_xml_path, dtd_apply_basis, extension) = False Then
				CLog.WriteLine(CLog.Level.Warning, "target_xml_path=" & target_xml_path)
				Return (False)
			End If

			Dim load_path As String = CFiles.GetFilesDir & "\SELECT_FIELD.XML"

			If System.IO.File.Exists(load_path) = False Then
				' The result is ignored because the Exists check below catches a file that could
				' not be created.
				MakeMinConfigure(load_path)
			End If

			If System.IO.File.Exists(load_path) Then
				CUtility.XmlLoadSafe(m_TargetDom, load_path)

			Else
				CLog.WriteLine(CLog.Level.Warning, "SELECT_FIELD.XMLが存在しませんでした。")
				Return (False)
			End If

			Dim file_name As String = System.IO.Path.GetFileName(target_xml_path)

			Dim file_node As System.Xml.XmlNode = FindXmlInfo(file_name, dtd_apply_basis)
			' With no stored entry for this file and DTD pair, Load fails and leaves Map
			' unchanged.
			If file_node Is Nothing Then
				Return (False)
			End If

			For Each field_node As System.Xml.XmlNode In file_node.ChildNodes
				' Each child needs Name and Checked attributes. A missing attribute, a duplicate
				' Name or a Checked text that CBool rejects throws, and the catch returns False,
				' keeping the entries already added.
				Dim xml_name As String = field_node.Attributes("Name").Value
				Dim xml_checked As String = field_node.Attributes("Checked").Value
				m_Map.Add(xml_name, CBool(xml_checked))

			Next

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.Warning, ex.Message)
			Return (False)
		End Try
		' An entry with no field children also counts as failure, so an empty selection looks the
		' same to callers as no saved state.
		If m_Map.Count = 0 Then
			Return (False)
		End If

		Return (True)
	End Function

	'-------------------------------------------------------------
	'	選択状態を保存する
	'-------------------------------------------------------------
	Public Function Reflect(ByVal target_xml_path As String, ByVal selected_map As Dictionary(Of String, Boolean)) As Boolean
		Try

			Dim dtd_apply_basis As String = ""
			Dim extension As String = ""
			If CUtility.GetDtdApplyBasis(target_xml_path, dtd_apply_basis, extension) = False Then
				CLog.WriteLine(CLog.Level.Warning, "target_xml_path=" & target_xml_path)
				Return (False)
			End If

			'まずセーブファイルがある場合は読込む

			Dim save_path As String = CFiles.GetFilesDir & "\SELECT_FIELD.XML"
			' Unlike Load, Reflect never creates the file, so without it nothing is saved.
			If System.IO.File.Exists(save_path) Then
				CUtility.XmlLoadSafe(m_TargetDom, save_path)

			Else
				Return (False)
			End If

			Dim file_name As String = System.IO.Path.GetFileName(target_xml_path)

			Dim file_node As System.Xml.XmlNode = FindXmlInfo(file_name, dtd_apply_basis)
			Dim root_node As System.Xml.XmlNode = m_TargetDom.SelectSingleNode("root_info")
			If root_node Is Nothing Then
				Return (False)
			End If

			' The new element carries only the key attributes, so replacing the old node drops
			' every stored field and the entry ends up holding exactly selected_map.
			Dim file_name_node As System.Xml.XmlNode = m_TargetDom.CreateElement("xml_info")
			Dim attr1 As System.Xml.XmlAttribute = m_TargetDom.CreateAttribute("Name")
			attr1.Value = file_name
			file_name_node.Attributes.Append(attr1)
			attr1 = m_TargetDom.CreateAttribute("Dtd")
			attr1.Value = dtd_apply_basis
			file_name_node.Attributes.Append(attr1)

			If file_node Is Nothing Then
				'追加
				root_node.AppendChild(file_name_node)
			Else
				'差し替え
				root_node.ReplaceChild(file_name_node, file_node)
			End If

			For Each xml_name As String In selected_map.Keys
				Dim xml_checked As Boolean = selected_map(xml_name)

				Dim field_node As System.Xml.XmlNode = m_TargetDom.CreateElement("field_info")
				attr1 = m_TargetDom.CreateAttribute("Name")
				attr1.Value = xml_name
				field_node.Attributes.Append(attr1)
				attr1 = m_TargetDom.CreateAttribute("Checked")
				' Boolean.ToString gives "True" or "False", which CBool in Load reads back to the
				' same value.
				attr1.Value = xml_checked.ToString()
				field_node.Attributes.Append(attr1)

				file_name_node.AppendChild(field_node)
			Next

			Dim writer_setting As New System.Xml.XmlWriterSettings
			writer_setting.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
			writer_setting.Indent = True
			writer_setting.IndentChars = vbTab

			' Only the root_info subtree is written after the declaration, encoded as Shift_JIS
			' and indented with tabs.
			Using xml_writer As System.Xml.XmlWriter = Xml.XmlWriter.Create(save_path, writer_setting)
				xml_writer.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""Shift_JIS""")

				root_node.WriteTo(xml_writer)

				xml_writer.Close()
			End Using

		Catch ex As Exception
			CLog.WriteLine(CLog.Level.Warning, ex.Message)
			Return (False)
		End Try

		Return (True)
	End Function

End Class
