Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

' The check classes keep their state in Shared members, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The check of the sample delivery through CRuleManager with the shipped rule files.
''' </summary>
Public Class RuleCheckTests

    ''' <summary>
    ''' Each pair is the relative path of an XML in the sample copy and the target key that Check
    ''' hands to ExecuteCheck. For the index file both are the file name itself; for a folder XML
    ''' the key is the folder name.
    ''' </summary>
    Private Shared ReadOnly m_Targets As String()() = {
        New String() {"INDEX_D.XML", "INDEX_D.XML"},
        New String() {"REPORT/REPORT.XML", "REPORT"},
        New String() {"DRAWING/DRAWING.XML", "DRAWING"},
        New String() {"PHOTO/PHOTO.XML", "PHOTO"}}

    <Fact>
    Public Sub CleanDeliveryHasNoErrors()
        ' The Using disposes the copy even when an assertion fails. Dispose stops the dialog timer
        ' and deletes both the copy and its "_data" folder.
        Using d As New SampleDelivery
            d.Open()
            ' Open runs CCheckFolderManager.Init, so this lookup depends on the call above. It
            ' pins R04_03 as the year that the REPORT folder of the clean sample resolves to.
            Assert.Equal("R04_03", CCheckFolderManager.GetCheckFolderInfo("REPORT").JpYear)
            Dim errs As New List(Of CErrFileInfo)
            For Each t In m_Targets
                ' The messages of all four XMLs go into one list. The existence check below
                ' receives that same list, so the final count covers both kinds of check.
                errs.AddRange(d.Check(t(0), t(1)))
            Next
            Dim rule_manager As New CRuleManager
            ' The existence rules are read from the shipped rule directory (CFiles.GetRuleDir),
            ' not from the copy.
            Assert.True(rule_manager.ExecuteExistCheck(Path.Combine(CFiles.GetRuleDir(), "EXIST_CHECK.XML"), errs))
            ' Lines(errs) is the failure text, so a failing run prints every message with its
            ' file, tag and line.
            Assert.True(errs.Count = 0, SampleDelivery.Lines(errs))
        End Using
    End Sub

    ''' <summary>
    ''' Each row gives the file, the target key, the exact text to find, its replacement, the tag
    ''' expected and the message code. Edit asserts that the old text is present, so a row whose old
    ''' text no longer matches the sample fails instead of checking an unchanged file. The first row
    ''' deletes the element outright.
    ''' </summary>
    <Theory>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<対象水系路線コード>8503000000</対象水系路線コード>", "", "", CExternalMessage.MCode.REQ_WSRSCD)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<業務件名>東港岸壁改良設計業務</業務件名>", "<業務件名></業務件名>", "業務件名", CExternalMessage.MCode.E0189)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<業務件名>東港岸壁改良設計業務</業務件名>", "<業務件名>東港岸壁ｱ改良設計業務</業務件名>", "業務件名", CExternalMessage.MCode.E0036)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "岸壁の改良設計を行う。", "岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。岸壁の改良設計を行う。", "業務概要", CExternalMessage.MCode.E0032)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "2022-04-01", "2022-13-45", "履行期間-着手", CExternalMessage.MCode.E0249)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<発注者機関事務所名>東港湾事務所</発注者機関事務所名>", "<発注者機関事務所名>東港湾事務所B</発注者機関事務所名>", "発注者機関事務所名", CExternalMessage.MCode.E0018)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<対象水系路線名>東川</対象水系路線名>", "<対象水系路線名>東川2</対象水系路線名>", "対象水系路線名", CExternalMessage.MCode.E0012)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<発注者機関コード>12030000</発注者機関コード>", "<発注者機関コード>1203000</発注者機関コード>", "発注者機関コード", CExternalMessage.MCode.E0228)>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<報告書フォルダ名>REPORT</報告書フォルダ名>", "<報告書フォルダ名>REPORTS</報告書フォルダ名>", "報告書フォルダ名", CExternalMessage.MCode.E0208)>
    <InlineData("REPORT/REPORT.XML", "REPORT", "REPORT01.PDF", "REPORT02.PDF", "報告書ファイル名", CExternalMessage.MCode.E0073)>
    <InlineData("PHOTO/PHOTO.XML", "PHOTO", "2022-05-10", "2022/05/10", "撮影年月日", CExternalMessage.MCode.E0249)>
    Public Sub PlantedFaultIsReported(rel As String, key As String, old_text As String, new_text As String, tag As String, code As CExternalMessage.MCode)
        Using d As New SampleDelivery
            ' The fault is planted before Open, so everything Open reads from the copy already
            ' sees it.
            d.Edit(rel, old_text, new_text)
            d.Open()
            Dim errs = d.Check(rel, key)
            ' Has turns the message text of the code into a pattern in which each {n} placeholder
            ' matches anything. The arguments that the check fills in therefore need not be known.
            Assert.True(SampleDelivery.Has(errs, tag, code), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownYearIsReported()
        Using d As New SampleDelivery
            ' The DTD is copied under the new name, so the edited XML still finds a DTD and only
            ' the name REP99 differs.
            File.Copy(d.PathOf("REPORT/REP05.DTD"), d.PathOf("REPORT/REP99.DTD"))
            d.Edit("REPORT/REPORT.XML", "REP05.DTD", "REP99.DTD")
            d.Open()
            ' With expect_run False, ExecuteCheck is asserted to return False on this file instead
            ' of running through.
            Dim errs = d.Check("REPORT/REPORT.XML", "REPORT", False)
            Assert.True(SampleDelivery.Has(errs, "適用要領基準", CExternalMessage.MCode.NO_METADATA), SampleDelivery.Lines(errs))
            ' The list is cleared so that the next assertion sees only the messages of
            ' IndexPhotoCheck.
            errs.Clear()
            Dim rule_manager As New CRuleManager
            ' IndexPhotoCheck also returns False on the same file, and its message carries an
            ' empty tag.
            Assert.False(rule_manager.IndexPhotoCheck(d.PathOf("REPORT/REPORT.XML"), errs, Nothing, "REPORT"))
            Assert.True(SampleDelivery.Has(errs, "", CExternalMessage.MCode.YEAR_NOT_FOUND), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub XmlBreakingItsDtdIsReported()
        Using d As New SampleDelivery
            ' Removing the 報告書名 element breaks the DTD. The check still runs through (expect_run
            ' defaults to True) and reports the validation message with an empty tag.
            d.Edit("REPORT/REPORT.XML", "<報告書名>設計報告書</報告書名>", "")
            d.Open()
            Dim errs = d.Check("REPORT/REPORT.XML", "REPORT")
            Assert.True(SampleDelivery.Has(errs, "", CExternalMessage.MCode.XML_SCHEMA_VALIDATION_ERR), SampleDelivery.Lines(errs))
        End Using
    End Sub

End Class
