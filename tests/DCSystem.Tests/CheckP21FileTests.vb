Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The CAD drawing check: a DRAWING XML names a .P2Z whose .P21 is checked by CheckP21File
''' (reached through CheckCadFilename, as a rule's SpecialCheck runs it).
''' </summary>
Public Class CheckP21FileTests

    <Fact>
    Public Sub P2zDrawingFindingsAreListed()
        ' A unique folder per run keeps the P2Z and DRAWING.XML apart from other runs; Finally
        ' deletes it.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dcp21_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ' Layers D-STR (in the rule for 土木 PL) and D-XYZ (not); a red line on D-STR, where the rule allows white only.
            Dim features As String() = {"pre_defined_colour_feature('white')", "pre_defined_colour_feature('red')",
                "pre_defined_font_feature('continuous')", "layer_feature('D-STR','1')", "layer_feature('D-XYZ','1')",
                "line_feature('1','1','1','1','0','0','9','0')", "line_feature('1','2','1','1','0','0','0','9')"}
            Dim p21 As New StringBuilder("ISO-10303-21;" & vbLf & "HEADER;" & vbLf & "ENDSEC;" & vbLf & "DATA;" & vbLf)
            For i As Integer = 0 To features.Length - 1
                p21.Append("/*SXF" & vbLf & "#" & (i + 1) * 10 & " = " & features(i) & vbLf & "SXF*/" & vbLf)
            Next
            p21.Append("ENDSEC;" & vbLf & "END-ISO-10303-21;" & vbLf)
            ' The P2Z is a zip with one entry, the .P21 with the same base name, written in
            ' Shift_JIS.
            Using zip As New ZipOutputStream(File.Create(Path.Combine(dir, "001D0PLZ.P2Z")))
                zip.PutNextEntry(New ZipEntry("001D0PLZ.P21"))
                Dim bytes As Byte() = Encoding.GetEncoding("shift_jis").GetBytes(p21.ToString())
                zip.Write(bytes, 0, bytes.Length)
            End Using
            Dim xml_path As String = Path.Combine(dir, "DRAWING.XML")
            ' One FILE entry names the P2Z; KIND_DATE carries 土木 plus the year and month, and the
            ' second half of the test edits this.
            File.WriteAllText(xml_path, "<?xml version=""1.0"" encoding=""UTF-8""?><PROJECT><SUBMISSION_DATE>202204</SUBMISSION_DATE>" &
                "<KIND_DATE>土木202204</KIND_DATE><FILES><FILE><NAME>001D0PLZ.P2Z</NAME><MANUAL_NAME></MANUAL_NAME>" &
                "<ORIGIN_DIV>1</ORIGIN_DIV><PROGRESS_DIV>0</PROGRESS_DIV></FILE></FILES></PROJECT>")

            ' The messages and the check item selection must be loaded before any check runs; Init
            ' also resets the selection that the second half turns off.
            CExternalMessage.Load()
            CCheckItemManager.Init()
            Dim err_file_info As New CErrFileInfo
            Dim manager As New CTargetNodeManager With {.TargetXmlFilename = xml_path}
            ' TraverseXml builds the node list that CheckNode("NAME") looks up, so it must succeed
            ' first.
            Assert.True(manager.TraverseXml(CUtility.XmlDtdReaderCreateSafe(xml_path), err_file_info))
            Assert.True(manager.CheckNode("NAME").SpecialCheck(Nothing, "CheckCadFilename(NAME,MANUAL_NAME,ORIGIN_DIV,PROGRESS_DIV,PROJECT/SUBMISSION_DATE,PROJECT/KIND_DATE)", err_file_info))

            ' The order is fixed: the layer finding for D-XYZ (326) comes before the line finding
            ' on D-STR (327), which has the red colour and the continuous font.
            Assert.Equal({String.Format(CExternalMessage.Msg(326), "001D0PLZ", "D-XYZ"),
                          String.Format(CExternalMessage.Msg(327), "001D0PLZ", "D-STR", "LINE", "red", "continuous")},
                         err_file_info.ErrNodeMsgList.Select(Function(m) m.Message).ToArray())

            ' Without the line type / colour item only the layer is listed.
            CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.ＣＡＤ線種線色チェック) = False
            ' A fresh CErrFileInfo makes the count cover only this second run.
            err_file_info = New CErrFileInfo
            manager.CheckNode("NAME").SpecialCheck(Nothing, "CheckCadFilename(NAME,MANUAL_NAME,ORIGIN_DIV,PROGRESS_DIV,PROJECT/SUBMISSION_DATE,PROJECT/KIND_DATE)", err_file_info)
            Assert.Equal(1, err_file_info.ErrNodeMsgList.Count)

            ' A kind without its year and month still runs the name and drawing checks (the newer rule).
            File.WriteAllText(xml_path, File.ReadAllText(xml_path).Replace("土木202204", "土木"))
            ' The XML changed on disk, so a new manager traverses it again; the err_file_info used
            ' by the traversal is replaced on the next line, so only the check's messages are
            ' counted.
            manager = New CTargetNodeManager With {.TargetXmlFilename = xml_path}
            Assert.True(manager.TraverseXml(CUtility.XmlDtdReaderCreateSafe(xml_path), err_file_info))
            err_file_info = New CErrFileInfo
            manager.CheckNode("NAME").SpecialCheck(Nothing, "CheckCadFilename(NAME,MANUAL_NAME,ORIGIN_DIV,PROGRESS_DIV,PROJECT/SUBMISSION_DATE,PROJECT/KIND_DATE)", err_file_info)
            ' The line type and colour item is still turned off here, so only the layer message
            ' 326 is expected.
            Assert.Equal({String.Format(CExternalMessage.Msg(326), "001D0PLZ", "D-XYZ")}, err_file_info.ErrNodeMsgList.Select(Function(m) m.Message).ToArray())
        Finally
            ' SelectedMap is reached through the class, so it is shared; Init restores the
            ' selection even when an assert fails, so later tests see the full set of items.
            CCheckItemManager.Init()
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
