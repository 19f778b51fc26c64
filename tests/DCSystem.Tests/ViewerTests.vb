Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The viewer of the sample delivery: the entry tree from View\INDEX_D.XML and the XSLs, the XML
''' contents list and the ledger (matrix) with its field choice.
''' </summary>
Public Class ViewerTests

    ''' <summary>Builds the entry tree of the opened delivery as FrmMain does and returns its nodes.</summary>
    Private Shared Function BuildTree(d As SampleDelivery) As TreeNodeCollection
        ' The tree is built in three steps, each asserted True: LoadViewXml on INDEX_D.XML (its
        ' error list is not inspected), then ReBuildTreeInfo, then SetTreeView.
        Dim manager As New CEntryManager(d.Root)
        Assert.True(manager.LoadViewXml(d.PathOf("INDEX_D.XML"), New List(Of CErrFileInfo)))
        Assert.True(manager.ReBuildTreeInfo())
        ' The TreeView exists only to own the node collection that is returned.
        Dim tree As New TreeView
        Assert.True(manager.SetTreeView(tree.Nodes))
        Return tree.Nodes
    End Function

    Private Shared Function Texts(nodes As TreeNodeCollection) As String()
        ' The texts keep display order, so Assert.Equal compares them as ordered sequences.
        Return nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    Private Shared Function Find(nodes As TreeNodeCollection, text As String) As CEntryTreeNode
        ' Single fails when no node or more than one node has the text. Each node of the
        ' collection must also be a CEntryTreeNode for the cast to work.
        Return nodes.Cast(Of CEntryTreeNode).Single(Function(n) n.Text = text)
    End Function

    <Fact>
    Public Sub EntryTreeShowsFoldersAndExpandedEntries()
        Using d As New SampleDelivery
            d.Open()
            Dim nodes = BuildTree(d)
            ' Take(4) pins only the first four top-level nodes; further nodes may follow them.
            Assert.Equal({"業務管理ファイル (INDEX_D.XML)", "報告書 (REPORT)", "図面 (DRAWING)", "写真 (PHOTO)"}, Texts(nodes).Take(4))
            Dim photo = Find(nodes, "写真 (PHOTO)")
            Assert.Equal({"写真管理ファイル (PHOTO.XML)", "写真一覧"}, Texts(photo.Nodes))
            Dim ledger = Find(photo.Nodes, "写真一覧")
            ' ImageIndex is read back as the IconNumber enum to show that the ledger node uses the
            ' LEDGER icon.
            Assert.Equal(CEntryInfo.IconNumber.LEDGER, CType(ledger.ImageIndex, CEntryInfo.IconNumber))
            Assert.Equal("LEDGER.XSL", ledger.EntryInfo.DoubleClick)
            Dim pic = Find(ledger.Nodes, "岸壁現況 (P0000001.JPG)")
            ' Backslashes in FullName are turned into the platform separator, so the comparison
            ' with PathOf holds on any platform.
            Assert.Equal(d.PathOf("PHOTO/PIC/P0000001.JPG"), pic.EntryInfo.FullName.Replace("\"c, Path.DirectorySeparatorChar))
            Assert.Equal("PHOTO.XML", pic.EntryInfo.GetAncestorXmlFileInfo().Name)
            ' The lookup goes three levels down: folder node, list node, then report node.
            Dim report = Find(Find(Find(nodes, "報告書 (REPORT)").Nodes, "報告書一覧").Nodes, "設計報告書 (REPORT01.PDF)")
            Assert.Equal({"REP01_01.DOC"}, Texts(report.Nodes))
            ' The single child of the report is its original file, which resolves into REPORT/ORG.
            Assert.Equal(d.PathOf("REPORT/ORG/REP01_01.DOC"), CType(report.Nodes(0), CEntryTreeNode).EntryInfo.FullName.Replace("\"c, Path.DirectorySeparatorChar))
            Assert.Equal({"岸壁一般図 (001D0PLZ.P21)"}, Texts(Find(Find(nodes, "図面 (DRAWING)").Nodes, "図面一覧").Nodes))
        End Using
    End Sub

    <Fact>
    Public Sub UntickedFolderIsHidden()
        Using d As New SampleDelivery
            d.Open()
            ' The REPORT folder is unticked after Open has run CCheckFolderManager.Init and before
            ' the tree is built, so the tree building sees the unticked state.
            CCheckFolderManager.GetCheckFolderInfo("REPORT").Checked = False
            Dim shown = Texts(BuildTree(d))
            Assert.DoesNotContain("報告書 (REPORT)", shown)
            Assert.Contains("写真 (PHOTO)", shown)
        End Using
    End Sub

    <Fact>
    Public Sub XmlContentsListTagsValuesAndImageLinks()
        Using d As New SampleDelivery
            d.Open()
            Dim pic = Find(Find(Find(BuildTree(d), "写真 (PHOTO)").Nodes, "写真一覧").Nodes, "岸壁現況 (P0000001.JPG)")
            Dim dom As New XmlDocument
            ' The list view is filled from the whole PHOTO.XML tree and then narrowed to the entry
            ' of the picture node found above.
            CUtility.XmlLoadSafe(dom, d.PathOf("PHOTO/PHOTO.XML"))
            Dim builder As New CXmlTreeBuilder
            Assert.True(builder.Build(dom.DocumentElement))
            Dim list As New ListView
            Assert.True(builder.ShowNarrowDownListView(list, pic.EntryInfo, d.PathOf("PHOTO/PHOTO.XML")))
            Dim rows = list.Items.Cast(Of CErrorListViewItem).ToList()
            Assert.Equal("<photodata>", rows(0).Text)
            Dim title = rows.Single(Function(r) r.Text = "写真タイトル")
            Assert.Equal("岸壁現況", title.SubItems(1).Text)
            ' A plain value row has an empty Fullpath. A file name row (checked below) holds the
            ' resolved path and blue text.
            Assert.Equal("", title.Fullpath)
            Dim link = rows.Single(Function(r) r.Text = "写真ファイル名")
            Assert.Equal("P0000001.JPG", link.SubItems(1).Text)
            Assert.Equal(d.PathOf("PHOTO/PIC/P0000001.JPG"), link.Fullpath)
            Assert.Equal(Color.Blue, link.SubItems(1).ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub MatrixHidesColumnUntickedInSelectField()
        Dim select_field As String = Path.Combine(CFiles.GetFilesDir(), "SELECT_FIELD.XML")
        ' SELECT_FIELD.XML lives in the program's files directory, not in the copy. Its bytes are
        ' saved here, and in Finally they are written back, or the file is deleted if it did not
        ' exist.
        Dim saved As Byte() = If(File.Exists(select_field), File.ReadAllBytes(select_field), Nothing)
        Using d As New SampleDelivery
            Try
                d.Open()
                Dim photo_xml As String = d.PathOf("PHOTO/PHOTO.XML")
                ' The ledger of PHOTO.XML through the XSL that its ledger entry names.
                Dim xsl As New XslCompiledTransform
                ' LEDGER.XSL is the XSL that the ledger entry names for a double click, as the
                ' first test asserts.
                xsl.Load(Path.Combine(CFiles.GetViewDir(), "LEDGER.XSL"))
                Dim ms As New MemoryStream
                ' The reader and writer are disposed before the stream is read, so the transformed
                ' output is complete. The stream is then rewound to the start.
                Using reader = CUtility.XmlDtdReaderCreateSafe(photo_xml), writer = XmlWriter.Create(ms)
                    xsl.Transform(reader, writer)
                End Using
                ms.Position = 0
                Dim builder As New CXmlTreeBuilder
                Assert.True(builder.Build(XmlReader.Create(ms)))
                Assert.Contains("撮影年月日", builder.TitleList)

                Dim first As New CSelectFieldManager
                ' The first manager is expected to find no stored choice for this XML.
                Assert.False(first.Load(photo_xml))
                ' Every column title is ticked except 撮影年月日.
                Dim map = builder.TitleList.ToDictionary(Function(t) t, Function(t) t <> "撮影年月日")
                Assert.True(first.Reflect(photo_xml, map))

                ' A second manager loads what the first one wrote, so the choice passes through
                ' the stored file.
                Dim second As New CSelectFieldManager
                Assert.True(second.Load(photo_xml))
                Dim list As New ListView
                Assert.True(builder.ShowMatrixListView(list, second.Map))
                Dim columns = list.Columns.Cast(Of ColumnHeader).ToList()
                ' The unticked column stays in the list but gets width 0. The ticked title column
                ' keeps a width and still shows its value.
                Assert.Equal(0, columns.Single(Function(c) c.Text = "撮影年月日").Width)
                Dim title_column = columns.Single(Function(c) c.Text = "写真タイトル")
                Assert.NotEqual(0, title_column.Width)
                Assert.Equal("岸壁現況", list.Items(0).SubItems(title_column.Index).Text)
            Finally
                ' The files directory is restored even when an assertion fails.
                If saved Is Nothing Then File.Delete(select_field) Else File.WriteAllBytes(select_field, saved)
            End Try
        End Using
    End Sub
End Class
