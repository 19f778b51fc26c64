Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The rule files of the survey (SURVEY), boring (BORING, BORING/TEST) and register (PHOTO/REGISTER)
''' folders and their existence rules: the clean sample gives no message, one planted fault per check
''' function gives that function's message.
''' </summary>
Public Class RulesSurveyBoringRegisterTests

    ''' <summary>Rule check of the XMLs plus the existence rules of EXIST_CHECK.XML.</summary>
    Private Shared Function CheckAll(d As SampleDelivery, ParamArray targets As String()) As List(Of CErrFileInfo)
        ' The targets arrive as path and key pairs. Step 2 together with i + 1 reads them
        ' pairwise, so the array must hold an even count.
        Dim errs As New List(Of CErrFileInfo)
        For i As Integer = 0 To targets.Length - 1 Step 2
            errs.AddRange(d.Check(targets(i), targets(i + 1)))
        Next
        ' The existence rules run after all XML checks, on the same list, and the run must return
        ' True.
        Assert.True(New CRuleManager().ExecuteExistCheck(Path.Combine(CFiles.GetRuleDir(), "EXIST_CHECK.XML"), errs))
        Return errs
    End Function

    Private Shared Sub AssertHas(errs As List(Of CErrFileInfo), ParamArray tag_keys As String())
        ' tag_keys alternates tag and message key. The failing pair is put in front of the message
        ' dump so it can be spotted.
        For i As Integer = 0 To tag_keys.Length - 1 Step 2
            Assert.True(SampleDelivery.Has(errs, tag_keys(i), tag_keys(i + 1)), tag_keys(i) & " " & tag_keys(i + 1) & vbLf & SampleDelivery.Lines(errs))
        Next
    End Sub

    <Fact>
    Public Sub CleanSurveyBoringRegisterHaveNoErrors()
        Using d As New SampleDelivery
            d.Open()
            ' The keys are not always folder names: GRNDTST.XML is checked under BORINGTEST and
            ' REGISTER.XML under PHOTOREGISTER.
            Dim errs = CheckAll(d, "SURVEY/SURVEY.XML", "SURVEY", "BORING/BORING.XML", "BORING", "BORING/TEST/GRNDTST.XML", "BORINGTEST",
                                "PHOTO/REGISTER/REGISTER.XML", "PHOTOREGISTER")
            ' The photo index check appends to the same list before the zero count, so it must add
            ' nothing either.
            Assert.True(New CRuleManager().IndexPhotoCheck(d.PathOf("PHOTO/PHOTO.XML"), errs, Nothing, "PHOTO"))
            Assert.True(errs.Count = 0, SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub SurveyFaultsAreReported()
        Using d As New SampleDelivery
            ' Each edit below plants the fault for one expected pair of the AssertHas call.
            d.Edit("SURVEY/SURVEY.XML", "<サーベイ発注者>01<", "<サーベイ発注者>09<")
            d.Edit("SURVEY/SURVEY.XML", "<対象区域>東港地区<", "<対象区域>西港地区<")
            d.Edit("SURVEY/SURVEY.XML", "<X座標2011>-1000.000<", "<X座標2011><")
            d.Edit("SURVEY/SURVEY.XML", "SURVEY/KITEN/DATA<", "SURVEY/SUIJUN/DATA<")
            d.Edit("SURVEY/SURVEY.XML", "<サブフォルダ名></サブフォルダ名>", "<サブフォルダ名>SUB</サブフォルダ名>")
            d.Edit("SURVEY/SURVEY.XML", "KITAB001.SIM", "KITAB0X1.SIM")
            ' KITCD002.SIM is renamed to the same name that the previous edit produced, so two
            ' entries share KITAB0X1.SIM.
            d.Edit("SURVEY/SURVEY.XML", "KITCD002.SIM", "KITAB0X1.SIM")
            d.Edit("SURVEY/SURVEY.XML", "KTN01001.PDF", "KTN09001.PDF")
            ' These three files are written straight into the copy. The expected FILE_NAME_INVALID
            ' and FILE_NAME_INVALID_NOARG messages carry an empty tag.
            File.WriteAllText(d.PathOf("SURVEY/README.TXT"), "x")
            File.WriteAllText(d.PathOf("SURVEY/SURV_DOC.XML"), "x")
            File.WriteAllText(d.PathOf("SURVEY/KITEN/DATA/KIT-1.SIM"), "x")
            d.Open()
            Dim errs = CheckAll(d, "SURVEY/SURVEY.XML", "SURVEY")
            ' The arguments are tag and key pairs; 測量成果ファイル名 appears with three different keys.
            AssertHas(errs, "サーベイ発注者", "WRN_要領に登録されていない可能性があります",
                            "対象区域", "MCode374",
                            "X座標2011", "MCode391",
                            "測量データフォルダ", "ERR_フォルダ構成が不正",
                            "サブフォルダ名", "F387",
                            "測量成果ファイル名", "EM0378",
                            "測量成果ファイル名", "EM0384",
                            "測量成果ファイル名", "EM0385",
                            "成果物ファイルパス", "MCode398",
                            "", "FILE_NAME_INVALID_NOARG",
                            "", "FILE_NAME_INVALID")
            ' SURV_DOC.XML is exempt only before H16.
            Assert.Contains(errs.SelectMany(Function(f) f.ErrNodeMsgList), Function(m) If(m.Contents, "").EndsWith("SURV_DOC.XML"))
        End Using
    End Sub

    <Fact>
    Public Sub SurveyCertificationWithShortNamesFindsDuplicates()
        Using d As New SampleDelivery
            Dim short_path As String = "<成果物ファイルパス>SURVEY/KITEN/OTHRS/KT1.PDF</成果物ファイルパス>"
            ' The single certification path is replaced by the same short path written twice, so
            ' the list names one file twice. Only the rule check runs here, without the existence
            ' rules.
            d.Edit("SURVEY/SURVEY.XML", "<成果物ファイルパス>SURVEY/KITEN/OTHRS/KTN01001.PDF</成果物ファイルパス>", short_path & short_path)
            d.Open()
            Dim errs = d.Check("SURVEY/SURVEY.XML", "SURVEY")
            Assert.True(SampleDelivery.Has(errs, "成果物ファイルパス", "MCode399"), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub BoringFaultsAreReported()
        Using d As New SampleDelivery
            ' With B-2 renamed to B-1, two borings share one number.
            d.Edit("BORING/BORING.XML", "<ボーリング番号>B-2<", "<ボーリング番号>B-1<")
            d.Edit("BORING/BORING.XML", "BED0002.XML", "BED0003.XML")
            ' The emptied 備考 is expected to surface as message 422 on a different tag, 公開フラグ.
            d.Edit("BORING/BORING.XML", "<備考>地権者の意向により非公開</備考>", "<備考></備考>")
            d.Edit("BORING/TEST/GRNDTST.XML", "<シーケンス番号>2<", "<シーケンス番号>1<")
            d.Edit("BORING/TEST/GRNDTST.XML", "GT000002.PDF", "GT000003.PDF")
            ' This stray file in BORING/DATA is not named in the XML; it is expected to give
            ' FILE_NAME_INVALID with an empty tag.
            File.WriteAllText(d.PathOf("BORING/DATA/BEDX003.XML"), "x")
            d.Open()
            Dim errs = CheckAll(d, "BORING/BORING.XML", "BORING", "BORING/TEST/GRNDTST.XML", "BORINGTEST")
            AssertHas(errs, "ボーリング番号", "F404",
                            "ボーリング交換用データファイル名", "FILE_NOT_IN_FOLDER",
                            "公開フラグ", "422",
                            "シーケンス番号", "F415",
                            "シーケンス番号", "F419",
                            "試験成績書ファイル名", "FILE_NOT_IN_FOLDER",
                            "", "FILE_NAME_INVALID")
        End Using
    End Sub

    <Fact>
    Public Sub GrndtstOrgFilenameWithFourArgumentsAppendsTheThirdToTheReferencedFolder()
        Using d As New SampleDelivery
            ' The folder name ends with (施工), the third argument of the special check below. With
            ' the file placed there, the check is expected to report nothing.
            Directory.CreateDirectory(d.PathOf("BORING/TEST/P-1(施工)"))
            File.WriteAllText(d.PathOf("BORING/TEST/P-1(施工)/GT000001.PDF"), "x")
            d.Open()
            ' The node manager is driven directly instead of through CRuleManager. The XML is
            ' traversed first, so that CheckNode has nodes to look up.
            Dim manager As New CTargetNodeManager With {.TargetXmlFilename = d.PathOf("BORING/TEST/GRNDTST.XML")}
            Dim err As New CErrFileInfo
            manager.TraverseXml(CUtility.XmlDtdReaderCreateSafe(manager.TargetXmlFilename), err)
            ' The rule is passed as text in the form a rule file uses: the function name followed
            ' by its four arguments.
            manager.CheckNode("試験成績書ファイル名").SpecialCheck(Nothing, "CheckGrndtstOrgFilename(BORING/TEST,計画地点番号,(施工),FILE_NOT_IN_FOLDER)", err)
            Assert.Equal(0, err.ErrNodeMsgCount)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterFaultsAreReported()
        Using d As New SampleDelivery
            d.Edit("PHOTO/REGISTER/REGISTER.XML", "<シリアル番号>1<", "<シリアル番号>01<")
            d.Edit("PHOTO/REGISTER/REGISTER.XML", "REG01_01.PDF", "REG1_01.PDF")
            ' Three edits each plant one fault: the serial number, the registered file name and
            ' the photo file name.
            d.Edit("PHOTO/REGISTER/REGISTER.XML", "P0000001.JPG", "P0000009.JPG")
            d.Open()
            Dim errs = CheckAll(d, "PHOTO/REGISTER/REGISTER.XML", "PHOTOREGISTER")
            AssertHas(errs, "シリアル番号", "268", "登録ファイル名称", "269", "登録写真ファイル名称", "10")
            ' The total of three means exactly one message per edit, with nothing added by the
            ' existence rules.
            Assert.Equal(3, errs.Sum(Function(f) f.ErrNodeMsgCount))
        End Using
    End Sub

End Class
