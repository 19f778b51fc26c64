Imports System.IO
Imports System.Text
Imports DorviRel
Imports DorviRel.ServiceReference1
Imports Xunit

' The tests share DorviRel's Shared state (CEnv paths, the log), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The sample delivery and the data files shipped with the check program.
''' </summary>
Module TestData
    ''' <summary>
    ''' Climbs four directories up from the test output folder, so the sample delivery is found
    ''' wherever the tests are launched from.
    ''' </summary>
    Public ReadOnly Property DeliveryDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "data", "delivery"))
End Module

Public Class ScheduleListTests

    <Fact>
    Public Sub AppendSaveLoad_KeepsItemsInStartTimeOrder()
        ' Each run gets its own folder named with a fresh GUID, so leftovers from an earlier run
        ' can't be loaded by mistake.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "DorviRelTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' ProgramDataPath is Shared, so it is saved here and restored in Finally; otherwise later
        ' tests would keep pointing at a deleted folder.
        Dim saved As String = CEnv.ProgramDataPath
        CEnv.ProgramDataPath = dir
        Try
            Dim list As New ScheduleList
            ' The later start time (10:00) is appended first, so the expected order 004 then 005
            ' can only come from sorting by start time, not from insertion order.
            For Each pair In {("120324005", #2026-12-16 10:00#), ("120324004", #2026-12-16 09:00#)}
                Dim item As New ScheduleItem
                ' A non-ASCII remark checks that Japanese text survives the Save and Load round
                ' trip.
                item.EntryData = New EntryData With {.AGR_NO = pair.Item1, .REMARK = "備考"}
                item.ScheduleStartTime = pair.Item2
                Assert.Equal(ScheduleList.EN_STATUS.NORMAL, list.Append(item))
            Next
            Assert.True(list.Save())

            Dim loaded As New ScheduleList
            Assert.True(loaded.Load())
            Assert.Equal({"120324004", "120324005"}, loaded.Items.Select(Function(i) i.EntryData.AGR_NO).ToArray())
            Assert.Equal("備考", loaded.Items(0).EntryData.REMARK)
        Finally
            CEnv.ProgramDataPath = saved
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class

Public Class HashTests

    <Fact>
    Public Sub CRC32_OfCheckString_IsIeeeValue()
        ' Hex-encoding each byte with "x2" turns the hash into the lowercase form "cbf43926", the
        ' standard CRC-32 (IEEE) check value for the ASCII string "123456789".
        Using crc As New CRC32()
            Dim hash As Byte() = crc.ComputeHash(Encoding.ASCII.GetBytes("123456789"))
            Assert.Equal("cbf43926", String.Concat(hash.Select(Function(b) b.ToString("x2"))))
        End Using
    End Sub

End Class

Public Class YearTableTests

    <Fact>
    Public Sub JpYear_OfSampleIndexXml_ComesFromItsDtd()
        ' GetJpYear reads the year from the DTD named by the file's DOCTYPE, so the sample index
        ' gives R04_03 and its REPORT.XML record gives the integer year 2022.
        Assert.Equal("R04_03", CMultiYearManager.GetJpYear(Path.Combine(DeliveryDir, "INDEX_D.XML")))
        Dim record As CMultiYearRecord = CMultiYearManager.GetMultiYearRecord(Path.Combine(DeliveryDir, "REPORT", "REPORT.XML"))
        Assert.Equal(2022, record.GetYearInteger())
    End Sub

    <Fact>
    Public Sub JpYear_OfXmlWithUnknownDtd_IsEmpty()
        Dim tmp As String = Path.GetTempFileName()
        ' The declaration is Shift_JIS, so the only problem in this file is the unrecognised DTD
        ' name.
        File.WriteAllText(tmp, "<?xml version=""1.0"" encoding=""Shift_JIS""?><!DOCTYPE a SYSTEM ""UNKNOWN01.DTD""><a/>")
        Try
            Assert.Equal("", CMultiYearManager.GetJpYear(tmp))
            Dim err_mes As String = ""
            ' Failure is reported by returning False, and err_mes names the DTD that could not be
            ' matched.
            Assert.False(CMultiYearManager.CheckMultiYearRecordAndEncoding(tmp, err_mes, 0))
            Assert.Contains("UNKNOWN01.DTD", err_mes)
        Finally
            File.Delete(tmp)
        End Try
    End Sub

    <Fact>
    Public Sub CheckEncoding_RejectsUtf8AndAcceptsSample()
        Dim err_mes As String = ""
        Dim size As Long = 0
        ' The sample passes, and size comes back positive for it.
        Assert.True(CMultiYearManager.CheckMultiYearRecordAndEncoding(Path.Combine(DeliveryDir, "INDEX_D.XML"), err_mes, size))
        Assert.True(size > 0)

        Dim tmp As String = IO.Path.GetTempFileName()
        ' The DTD name here also appears in the sample's DOCTYPE and the encoding is UTF-8, so a
        ' rejection can only be about the encoding; err_mes then names Shift_JIS as the required
        ' one.
        File.WriteAllText(tmp, "<?xml version=""1.0"" encoding=""UTF-8""?><!DOCTYPE a SYSTEM ""INDE_D05.DTD""><a/>")
        Try
            Assert.False(CMultiYearManager.CheckMultiYearRecordAndEncoding(tmp, err_mes, size))
            Assert.Contains("Shift_JIS", err_mes)
        Finally
            File.Delete(tmp)
        End Try
    End Sub

    <Theory>
    <InlineData("R04_03", 202203)>
    <InlineData("H31_03", 201903)>
    <InlineData("", 0)>
    Public Sub JpYearToValue_OrdersEras(jp_year As String, expected As Integer)
        ' The value is the western year times 100 plus the suffix, so H31_03 gives 201903, below
        ' R04_03's 202203, and a later era compares larger even though its year number is smaller;
        ' an empty string gives 0.
        Assert.Equal(expected, CUtility.JpYearToValue(jp_year))
    End Sub

End Class

Public Class CheckFolderTests

    <Fact>
    Public Sub Init_MarksFoundFoldersChecked()
        ' Init reads these two Shared paths, so both must be set before it is called.
        CEnv.FinalSourceFolderPath = DeliveryDir
        CDeliveryInfo.IndexXmlPath = Path.Combine(DeliveryDir, "INDEX_D.XML")
        Assert.True(CCheckFolderManager.Init())

        Assert.True(CCheckFolderManager.Checked("INDEX_D.XML"))
        For Each found As String In {"REPORT", "DRAWING", "PHOTO", "PHOTOPIC", "BORING", "SURVEY"}
            Assert.True(CCheckFolderManager.Checked(found), found)
        Next
        ' These folders are absent from the sample delivery, so Init leaves them unchecked.
        For Each missing As String In {"BORINGSTLIST", "ICON", "PHOTODRA"}
            Assert.False(CCheckFolderManager.Checked(missing), missing)
        Next
        ' PHOTO carries the same year as the index, R04_03.
        Assert.Equal("R04_03", CCheckFolderManager.GetCheckFolderInfo("PHOTO").JpYear)
        ' The ST*.XML files of a boring delivery use the STLIST entry, pointed at the TEST folder.
        Assert.Equal("TEST", CCheckFolderManager.GetCheckFolderInfo("ST001").Target)
    End Sub

    <Fact>
    Public Sub Init_SkipsCommentsInTheFolderList()
        ' The shipped folder list is edited in place, which is safe only because parallel runs are
        ' disabled; Finally writes the original text back.
        Dim list_file As String = Path.Combine(CFiles.GetFilesDir(), "SELECT_CHECK_FOLDER.XML")
        Dim saved As String = File.ReadAllText(list_file)
        Dim photo As String = "<dir_info target=""PHOTO"" title=""写真"" visible=""TRUE"">"
        ' An XML comment is inserted right after PHOTO's start tag, so Init must skip comment
        ' nodes for PHOTOPIC to still get PHOTO as its parent.
        File.WriteAllText(list_file, saved.Replace(photo, photo & "<!-- 写真の下位フォルダ -->"))
        Try
            CEnv.FinalSourceFolderPath = DeliveryDir
            CDeliveryInfo.IndexXmlPath = Path.Combine(DeliveryDir, "INDEX_D.XML")
            Assert.True(CCheckFolderManager.Init())
            Dim photo_info As CCheckFolderInfo = CCheckFolderManager.GetCheckFolderInfo("PHOTO")
            Assert.Equal("PHOTO", photo_info.Target)
            ' Assert.Same checks reference identity, so Parent must be the very object returned
            ' for PHOTO, not an equal copy.
            Assert.Same(photo_info, CCheckFolderManager.GetCheckFolderInfo("PHOTOPIC").Parent)
        Finally
            File.WriteAllText(list_file, saved)
        End Try
    End Sub

End Class

Public Class UtilityTests

    <Fact>
    Public Sub DtdReader_ReportsInvalidXmlAndLineNumbers()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "DorviRelDtd_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ' A DTD with neither a text declaration nor a BOM is read as Shift_JIS.
            Dim sjis As Encoding = Encoding.GetEncoding("Shift_JIS")
            File.WriteAllText(Path.Combine(dir, "T.DTD"), "<!ELEMENT a (基礎)><!ELEMENT 基礎 (#PCDATA)>", sjis)
            File.WriteAllText(Path.Combine(dir, "OK.XML"), "<?xml version=""1.0"" encoding=""Shift_JIS""?>" & vbLf & "<!DOCTYPE a SYSTEM ""T.DTD"">" & vbLf & "<a><基礎>x</基礎></a>", sjis)
            ' Element c is not declared in T.DTD, so validating this file must fail.
            File.WriteAllText(Path.Combine(dir, "NG.XML"), "<?xml version=""1.0"" encoding=""Shift_JIS""?>" & vbLf & "<!DOCTYPE a SYSTEM ""T.DTD"">" & vbLf & "<a><c/></a>", sjis)

            Using reader As Xml.XmlReader = CUtility.XmlDtdReaderCreateSafe(Path.Combine(dir, "OK.XML"))
                While reader.Read()
                    If reader.NodeType = Xml.XmlNodeType.DocumentType Then
                        ' On the DocumentType node, the SYSTEM attribute holds the DTD name
                        ' exactly as written in the DOCTYPE.
                        Assert.Equal("T.DTD", reader.GetAttribute("SYSTEM"))
                    End If
                End While
                Assert.Equal(3, CType(reader, Xml.IXmlLineInfo).LineNumber)
            End Using
            Using reader As Xml.XmlReader = CUtility.XmlDtdReaderCreateSafe(Path.Combine(dir, "NG.XML"))
                ' The exception is expected while reading, not when the reader is created, so
                ' validation happens as nodes are read.
                Assert.Throws(Of Xml.Schema.XmlSchemaValidationException)(Sub()
                                                                             While reader.Read()
                                                                             End While
                                                                         End Sub)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub XmlLoadSafe_ThrowsOnBrokenXml()
        ' ThrowsAny also accepts exceptions derived from XmlException; the mismatched end tag
        ' makes the text malformed.
        Assert.ThrowsAny(Of Xml.XmlException)(Sub() CUtility.XmlLoadRawSafe(New Xml.XmlDocument, "<a><b></a>"))
    End Sub

    <Fact>
    Public Sub ParseHeaderLines()
        Dim version As String = "", encoding As String = "", dtd As String = ""
        CUtility.ParsePI("<?xml version=""1.0"" encoding=""Shift_JIS""?>", version, encoding)
        ' A stylesheet instruction must leave the version and encoding taken from the XML
        ' declaration unchanged.
        CUtility.ParsePI("<?xml-stylesheet type=""text/xsl"" href=""a.xsl""?>", version, encoding)
        ' A comment line must leave dtd untouched; only the DOCTYPE line sets it.
        CUtility.ParseDoctype("<!-- comment -->", dtd)
        CUtility.ParseDoctype("<!DOCTYPE gyomudata SYSTEM ""INDE_D05.DTD"">", dtd)
        Assert.Equal({"1.0", "Shift_JIS", "INDE_D05.DTD"}, {version, encoding, dtd})
    End Sub

    <Fact>
    Public Sub GroupList_CreatesListsForNewKeysInOrder()
        Dim list As New CGroupList(Of String, String)
        ' Item creates a list for a key the first time it is used, and GetKeyList keeps first-use
        ' order, so b comes before a.
        list.Item("b").Add("1")
        list.Item("a").Add("2")
        list.Item("b").Add("3")
        Assert.Equal({"b", "a"}, list.GetKeyList().ToArray())
        Assert.Equal({"1", "3"}, list.Item("b").ToArray())
        ' Reading a key that has no list yields an empty list rather than throwing.
        Assert.Empty(list.Item("c"))
    End Sub

    <Fact>
    Public Sub ProhibitedChars_FollowShippedTable()
        Dim validator As CProhibitValidate = CProhibitValidate.GetInstance()
        ' Kanji and full-width katakana are allowed, while circled digits and half-width katakana
        ' are prohibited.
        Assert.False(validator.IsProhibitedChar("漢"c))
        Assert.False(validator.IsProhibitedChar("ア"c))
        Assert.True(validator.IsProhibitedChar("①"c))
        Assert.True(validator.IsProhibitedChar("ｱ"c))
    End Sub

    <Fact>
    Public Sub ProhibitedChars_WithoutTheTableDoNotThrow()
        Dim table As String = Path.Combine(CFiles.GetFilesDir(), "valid-2byte-chars.txt")
        ' Moving the table aside simulates a missing file; Finally moves it back even if the
        ' assertion fails.
        File.Move(table, table & ".bak")
        Try
            ' A new instance is built while the table is missing, rather than taken from
            ' GetInstance; passing True allows a non-public constructor.
            Dim validator As CProhibitValidate = CType(Activator.CreateInstance(GetType(CProhibitValidate), True), CProhibitValidate)
            Assert.False(validator.IsProhibitedChar("漢"c))
        Finally
            File.Move(table & ".bak", table)
        End Try
    End Sub

End Class

Public Class MessageTableTests

    <Fact>
    Public Sub ShippedTable_GivesMessagesByCodeNumberAndKey()
        Assert.True(CExternalMessage.Load())
        ' Messages can be looked up by MCode member, by plain number (281) or by string key, and
        ' their placeholders are filled with String.Format.
        Assert.Equal("PHOTOフォルダにファイル「A.JPG」が存在しません。", String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0073), "PHOTO", "A.JPG"))
        Assert.Equal("港湾・空港名「東京港」はコード表に登録されていません。", String.Format(CExternalMessage.Msg(281), "東京港"))
        Assert.StartsWith("日付の形式が正しくありません。", CExternalMessage.Msg("FIXSTR_DATE"))
    End Sub

End Class

Public Class LogTests

    <Fact>
    Public Sub Log_WritesLinesAndDumpsBesideItOnlyWhileOpen()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "DorviRelLog_" & Guid.NewGuid().ToString("N"))
        Try
            ' The test never creates dir, so the folder comes into being through CLog; the version
            ' text goes on the first log line.
            Assert.True(CLog.Init("Ver 1.2", Path.Combine(dir, "test.log")))
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, "重大")
            ' The dump file is created in the log's folder.
            Using writer As StreamWriter = CLog.DumpOpen("dump_test.txt", False)
                writer.WriteLine("dump")
            End Using
            CLog.Close()
            ' After Close, DumpOpen returns Nothing instead of opening a file.
            Assert.Null(CLog.DumpOpen("dump_after.txt", False))

            Dim lines As String() = File.ReadAllLines(Path.Combine(dir, "test.log"))
            Assert.Contains("Ver 1.2", lines(0))
            ' Fields are tab-separated: the level name sits between tabs, and the message ends the
            ' line.
            Assert.Contains(vbTab & "CRITICAL" & vbTab, lines(1))
            Assert.EndsWith("重大", lines(1))
            Assert.True(File.Exists(Path.Combine(dir, "dump_test.txt")))
        Finally
            ' Close runs again here so that a failed assertion still releases the log before its
            ' folder is deleted.
            CLog.Close()
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
