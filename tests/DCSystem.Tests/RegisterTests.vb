Imports System.IO
Imports DorviRel
Imports DC_System
Imports ICSharpCode.SharpZipLib.Zip
Imports Xunit

''' <summary>
''' Registering the sample delivery for upload through FrmRegister.Register (entry XML, zips,
''' schedule.xml), with the fields set as the dialog sets them (the server look-ups of
''' CMediaManageInfo.Initialize are left out).
''' </summary>
Public Class RegisterTests

    ''' <summary>
    ''' Both tests call this after d.Open, because the label fields come from
    ''' CDeliveryInfo.GetLabelInfo of the delivery that is open.
    ''' </summary>
    Private Shared Function NewInfo() As CMediaManageInfo
        Dim info As New CMediaManageInfo
        ' These start empty and are read back after GetLabelInfo has filled them.
        Dim work_name As String = "", harbor_name As String = "", item_no As String = ""
        CDeliveryInfo.GetLabelInfo(work_name, harbor_name, item_no, "")
        info.EWorkName = work_name
        info.HarborName = harbor_name
        info.ItemNo = item_no
        info.ManageNumber = "M-0001"
        info.StoragePlace = "書庫A"
        info.StorageMPost = "課長"
        info.StorageManager = "港湾太郎"
        info.StorageTerm = "10"
        info.RegistrantName = "登録花子"
        info.RegistrantEMail = "user@example.com"
        Return info
    End Function

    ''' <summary>Relative names of the files under a folder, as the zip holds them.</summary>
    Private Shared Function FilesOf(dir As String, recurse As Boolean) As String()
        ' The path up to the folder and its separator is dropped, and backslashes become slashes
        ' to match zip entry names; for example, PHOTO\PIC\P0000001.JPG under PHOTO becomes
        ' "PIC/P0000001.JPG". The names are sorted so they compare in order.
        Return Directory.GetFiles(dir, "*", If(recurse, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)) _
            .Select(Function(f) f.Substring(dir.Length + 1).Replace("\"c, "/"c)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub RegisterWritesOneZipPerFolderAndTheScheduleItem()
        Using d As New SampleDelivery
            d.Open()
            Using dlg As New FrmRegister(NewInfo())
                ' A timed registration with a fixed future start, so the stored time can be
                ' checked exactly.
                Assert.True(dlg.Register(ScheduleItem.EN_TRANS_TYPE.時刻指定, #2030-01-02 03:04:00#))
            End Using

            ' The zips are expected in a work folder named by the AGR_NO under ProgramDataPath.
            Dim work As String = Path.Combine(CEnv.ProgramDataPath, "120324005")
            ' ROOT holds the two top-level files and 120324005 holds the entry XML; every other
            ' top-level folder of the delivery is expected as its own zip, with all its files.
            Dim expected As New Dictionary(Of String, String()) From {
                {"ROOT", {"INDEX_D.XML", "INDE_D05.DTD"}},
                {"120324005", {"120324005.xml"}}}
            For Each folder As String In Directory.GetDirectories(d.Root)
                ' Folders already listed keep their fixed file lists.
                If Not expected.ContainsKey(Path.GetFileName(folder)) Then expected.Add(Path.GetFileName(folder), FilesOf(folder, True))
            Next
            ' The work folder must hold exactly one zip per expected folder and nothing else.
            Assert.Equal(expected.Keys.Select(Function(k) k & ".zip").OrderBy(Function(f) f), FilesOf(work, False))
            For Each folder In expected.Keys
                Using zip As New ZipFile(Path.Combine(work, folder & ".zip"))
                    Dim names = zip.Cast(Of ZipEntry).Where(Function(z) z.IsFile).Select(Function(z) z.Name).OrderBy(Function(f) f)
                    Assert.Equal(expected(folder).OrderBy(Function(f) f), names)
                End Using
            Next

            ' The entry XML is written into the delivery under the AGR_NO folder, with its three
            ' tables in this order.
            Dim entry_xml As XDocument = XDocument.Load(d.PathOf("120324005/120324005.xml"))
            Assert.Equal({"TBL_ENTRYDATA", "TBL_STORAGETERM", "TBL_ENTRYSTATE"}, entry_xml.Root.Elements().Select(Function(x) x.Name.LocalName))

            Dim list As New ScheduleList
            Assert.True(list.Load())
            ' Assert.Single fails on zero items or on more than one.
            Dim item As ScheduleItem = Assert.Single(list.Items)
            Assert.Equal("120324005", item.EntryData.AGR_NO)
            Assert.Equal("書庫A", item.EntryData.STORAGE_PLACE)
            Assert.Equal("10", item.EntryData.STORAGE_TERM)
            Assert.Equal("user@example.com", item.EntryData.REGISTRANT_MAILADDRESS)
            ' WorkName comes from the label info that GetLabelInfo read.
            Assert.Equal("東港岸壁改良設計業務", item.WorkName)
            Assert.Equal(ScheduleItem.EN_TRANS_TYPE.時刻指定, item.Type)
            Assert.Equal(#2030-01-02 03:04:00#, item.ScheduleStartTime)
        End Using
    End Sub

    ''' <summary>
    ''' The three faults are: an item number one digit short in INDEX_D.XML, an empty required
    ''' field, and a storage term of "100".
    ''' </summary>
    <Theory>
    <InlineData("item_no")>
    <InlineData("required")>
    <InlineData("term")>
    Public Sub WrongInputIsRefusedBeforeAnythingIsWritten(fault As String)
        Using d As New SampleDelivery
            If fault = "item_no" Then
                d.Edit("INDEX_D.XML", "<案件番号>120324005<", "<案件番号>12032400<")
            End If
            d.Open()
            Dim info As CMediaManageInfo = NewInfo()
            If fault = "required" Then info.StoragePlace = ""
            If fault = "term" Then info.StorageTerm = "100"
            Using dlg As New FrmRegister(info)
                Assert.False(dlg.Register(ScheduleItem.EN_TRANS_TYPE.即時, Now))
            End Using
            ' Refusal must leave no trace: ProgramDataPath stays empty, and no entry folder is
            ' made in the delivery.
            Assert.Empty(Directory.GetFileSystemEntries(CEnv.ProgramDataPath))
            Assert.False(Directory.Exists(d.PathOf(info.ItemNo)))
        End Using
    End Sub

End Class
