Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The node list of a checked XML (CTargetNodeManager, CCheckFuncInfo, CTargetNode.DeepCopy) and
''' the viewer's file entries (CFileInfo), on small inputs.
''' </summary>
Public Class NodeAndEntryTests

    <Fact>
    Public Sub NodeLookupsCountAttributesAndCopiesKeepTheOriginal()
        Dim xml_path As String = Path.GetTempFileName()
        File.WriteAllText(xml_path, "<?xml version=""1.0""?><a x=""1"" y=""2""><b><c>1</c></b><d>2</d></a>")
        Try
            Dim manager As New CTargetNodeManager With {.TargetXmlFilename = xml_path}
            Assert.True(manager.TraverseXml(CUtility.XmlDtdReaderCreateSafe(xml_path), New CErrFileInfo))
            ' a is 0, its attributes 1 and 2, b 3, c 4, d 5: d's index passes the element count 4.
            Dim d As CTargetNode = manager.CheckNode("d")
            Assert.Equal({"d"}, manager.DownDepthNodes(d.NodeIndex, "d", "d").Select(Function(n) n.Name))
            ' A level reference from an index that is no element (an attribute's) finds no nodes.
            Assert.True(New CCheckFuncInfo("F(c:1)").ParseSignature(manager, 1, "x"))
            Dim b As CTargetNode = manager.CheckNode("b")
            Dim copy As CTargetNode = b.DeepCopy()
            copy.Children.Add(d)
            Assert.Equal({"c"}, b.Children.Select(Function(n) n.Name))
        Finally
            File.Delete(xml_path)
        End Try
    End Sub

    <Fact>
    Public Sub FileEntryCopiesOwnTheirChildrenAndRealEntriesStayReal()
        Dim dir As New CDirInfo("DOC")
        Dim real_file As New CFileInfo With {.IsReal = True}
        Dim plain_file As New CFileInfo
        real_file.Add(New CFileInfo("A.DOC"))
        dir.Add(real_file)
        dir.Add(plain_file)
        Assert.True(dir.SetVirtualMark())
        Assert.False(real_file.IsVirtual)
        Assert.True(plain_file.IsVirtual)

        Dim copy As CFileInfo = CType(real_file.Clone(), CFileInfo)
        copy.Add(New CFileInfo("B.DOC"))
        Assert.Equal(1, real_file.Children.Count)
    End Sub

End Class
