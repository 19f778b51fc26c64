Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The rule files of the plan, meeting and other folders, and the checks of the index, drawing,
''' photo and report rules that FamilyCheckTests leaves out: the clean sample gives no message, one planted fault per
''' function family gives that function's message. And the PDF check through the report rule.
''' </summary>
Public Class RulesFamiliesTests

    <Fact>
    Public Sub CleanPlanMeetOthrsHaveNoErrors()
        Using d As New SampleDelivery
            d.Open()
            Dim errs As New List(Of CErrFileInfo)
            ' The path is built from the key, e.g. PLAN gives PLAN/PLAN.XML. This is the same path
            ' and key pairing as the folder rows of m_Targets.
            For Each key In {"PLAN", "MEET", "OTHRS"}
                errs.AddRange(d.Check(key & "/" & key & ".XML", key))
            Next
            Assert.True(errs.Count = 0, SampleDelivery.Lines(errs))
        End Using
    End Sub

    ''' <summary>
    ''' Here the last argument is a message key string: an MCode name, a number or a string key of
    ''' the message table, which Has resolves through CExternalMessage.Msg. Several rows append a
    ''' second record right after the closing tag of the first one, with シリアル番号 set to 1. The other
    ''' rows change a file or folder name.
    ''' </summary>
    <Theory>
    <InlineData("PLAN/PLAN.XML", "PLAN", "</計画書情報>", "</計画書情報><計画書情報><シリアル番号>1</シリアル番号><計画書名>x</計画書名></計画書情報>", "シリアル番号", "F291")>
    <InlineData("PLAN/PLAN.XML", "PLAN", "<計画書オリジナルファイル名>PLAN0001.DOC", "<計画書オリジナルファイル名>PLAN0002.DOC", "計画書オリジナルファイル名", "EM0292")>
    <InlineData("PLAN/PLAN.XML", "PLAN", "<計画書オリジナルファイルフォルダ名>PLAN/ORG", "<計画書オリジナルファイルフォルダ名>PLAN/ORX", "計画書オリジナルファイルフォルダ名", "F465")>
    <InlineData("MEET/MEET.XML", "MEET", "</打合せ簿情報>", "</打合せ簿情報><打合せ簿情報><シリアル番号>1</シリアル番号><打合せ簿名>x</打合せ簿名></打合せ簿情報>", "シリアル番号", "F288")>
    <InlineData("MEET/MEET.XML", "MEET", "<打合せ簿オリジナルファイル名>MEET0001.DOC", "<打合せ簿オリジナルファイル名>MEET0002.DOC", "打合せ簿オリジナルファイル名", "No289")>
    <InlineData("OTHRS/OTHRS.XML", "OTHRS", "</その他情報>", "</その他情報><その他情報><シリアル番号>1</シリアル番号><サブフォルダ名>ORG001</サブフォルダ名><その他ファイル名>OTH22_03.PDF</その他ファイル名></その他情報>", "シリアル番号", "No294")>
    <InlineData("OTHRS/OTHRS.XML", "OTHRS", "<その他ファイル名>OTH22_03.PDF", "<その他ファイル名>OTX22_03.PDF", "その他ファイル名", "No296")>
    <InlineData("OTHRS/OTHRS.XML", "OTHRS", "<施設台帳電子データ>FAC00001.PDF", "<施設台帳電子データ>FAC00002.PDF", "施設台帳電子データ", "No423")>
    <InlineData("PHOTO/PHOTO.XML", "PHOTO", "</写真情報>", "</写真情報><写真情報><写真ファイル情報><シリアル番号>1</シリアル番号><写真ファイル名>P0000001.JPG</写真ファイル名><メディア番号>1</メディア番号></写真ファイル情報><写真タイトル>x</写真タイトル><撮影年月日>2022-05-10</撮影年月日></写真情報>", "シリアル番号", "F354")>
    <InlineData("PHOTO/PHOTO.XML", "PHOTO", "<写真フォルダ名>PHOTO/PIC", "<写真フォルダ名>PHOTO/PIX", "写真フォルダ名", "F465")>
    <InlineData("REPORT/REPORT.XML", "REPORT", "</報告書オリジナルファイル情報>", "</報告書オリジナルファイル情報><報告書オリジナルファイル情報><報告書オリジナルファイル名>REP01_01.DOC</報告書オリジナルファイル名></報告書オリジナルファイル情報>", "報告書オリジナルファイル名", "DUPLICATE_FILE_NAME")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "</図面情報>", "</図面情報><図面情報><図面名>x</図面名><図面ファイル名>001D0PLZ.P21</図面ファイル名><図面番号>2</図面番号></図面情報>", "図面ファイル名", "F286")>
    Public Sub PlantedFaultIsReported(rel As String, key As String, old_text As String, new_text As String, tag As String, msg_key As String)
        Using d As New SampleDelivery
            d.Edit(rel, old_text, new_text)
            d.Open()
            Dim errs = d.Check(rel, key)
            ' This calls the string-key overload of Has; the matching is the same as for MCode
            ' values.
            Assert.True(SampleDelivery.Has(errs, tag, msg_key), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub BasicPointWithoutLatitudeAndLongitudeIsReported()
        Using d As New SampleDelivery
            ' The map kind is read from characters 3 and 4 of the name (PL, a plan).
            d.Edit("DRAWING/DRAWING.XML", "<図面ファイル名>001D0PLZ.P21", "<図面ファイル名>D0PL001Z.P21")
            ' The basic point loses both its latitude and its longitude element. The expected
            ' message is given on the comma-joined tag checked below.
            d.Edit("DRAWING/DRAWING.XML", "<基準点緯度>0354010</基準点緯度>", "")
            d.Edit("DRAWING/DRAWING.XML", "<基準点経度>1394010</基準点経度>", "")
            d.Open()
            Dim errs = d.Check("DRAWING/DRAWING.XML", "DRAWING")
            ' The tag is compared as this whole comma-separated string, exactly as the check
            ' writes it into TagName.
            Assert.True(SampleDelivery.Has(errs, "基準点情報,平面直角座標系番号,平面直角座標X,平面直角座標Y", "ERR_SEKKEITEN_FORMAT_INVALID_3"), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub FilledRegistrationNumberIsAccepted()
        Using d As New SampleDelivery
            ' The clean sample leaves this element empty. Zero messages here show that a filled
            ' value is accepted as well.
            d.Edit("INDEX_D.XML", "<業務実績システム登録番号></業務実績システム登録番号>", "<業務実績システム登録番号>1234567890</業務実績システム登録番号>")
            d.Open()
            Dim errs = d.Check("INDEX_D.XML", "INDEX_D.XML")
            Assert.True(errs.Count = 0, SampleDelivery.Lines(errs))
        End Using
    End Sub

    ''' <summary>
    ''' Only the PDF differs between the rows: with_outline expects no message, no_outline expects
    ''' No367.
    ''' </summary>
    <Theory>
    <InlineData("with_outline.pdf", False)>
    <InlineData("no_outline.pdf", True)>
    Public Sub PdfCheckReportsMissingBookmarks(pdf As String, reported As Boolean)
        Using d As New SampleDelivery
            ' Overwrite is True because REPORT01.PDF already exists in the copy. The replacement
            ' comes from tests/data/pdf.
            File.Copy(Path.Combine(SampleDelivery.DataDir, "pdf", pdf), d.PathOf("REPORT/REPORT01.PDF"), True)
            d.Open()
            Dim errs = d.Check("REPORT/REPORT.XML", "REPORT")
            Assert.Equal(reported, SampleDelivery.Has(errs, "報告書ファイル名", CExternalMessage.MCode.No367))
            ' The count pins exactly one message when reported, so swapping the PDF must produce
            ' no other message.
            Assert.True(errs.Count = If(reported, 1, 0), SampleDelivery.Lines(errs))
        End Using
    End Sub

End Class
