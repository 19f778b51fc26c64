Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The check functions that the shipped rule files name in SpecialCheck, per folder family: the clean
''' sample gives no message (RuleCheckTests.CleanDeliveryHasNoErrors), one planted fault gives that
''' function's message.
''' </summary>
Public Class FamilyCheckTests

    ''' <summary>
    ''' Each row gives: the XML to edit, the key passed to Check, the text replaced and its
    ''' replacement, the tag the finding must carry, and the message key. For example, メディア番号 1→2
    ''' must give No370. An empty replacement removes the element; the same edit can be listed twice
    ''' to expect findings on two tags.
    ''' </summary>
    <Theory>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<メディア番号>1</メディア番号>", "<メディア番号>2</メディア番号>", "メディア番号", "No370")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<発注者機関コード>12030000</発注者機関コード>", "<発注者機関コード>12039999</発注者機関コード>", "発注者機関コード", "E0285")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<港湾名>東港</港湾名>", "<港湾名>西港</港湾名>", "港湾名", "281")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<施設コード>5103</施設コード>", "<施設コード>0</施設コード>", "施設名称", "E0386")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<施設コード>5103</施設コード>", "<施設コード>5199</施設コード>", "施設コード", "ERR_施設コードが設定されていない")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<測地系>01</測地系>", "<測地系>05</測地系>", "測地系", "ERR_地理系識別子が不正")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<北側境界座標緯度>0354100</北側境界座標緯度>", "<北側境界座標緯度>35410</北側境界座標緯度>", "北側境界座標緯度", "ERR_不正な文字が含まれている")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<測点番号></測点番号>", "<測点番号>20</測点番号>", "場所情報", "ERR_工種分類が空である")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<測点番号></測点番号>", "<測点番号>20</測点番号>", "測点番号", "ERR_測点番号の形式が不正")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<追加距離標></追加距離標>", "<追加距離標>1.2a</追加距離標>", "追加距離標", "ERR_追加距離標の形式が不正")>
    <InlineData("INDEX_D.XML", "INDEX_D.XML", "<写真フォルダ名>PHOTO</写真フォルダ名>", "<写真フォルダ名>PHOTOS</写真フォルダ名>", "写真フォルダ名", "No274")>
    <InlineData("REPORT/REPORT.XML", "REPORT", "REP01_01.DOC", "REP02_01.DOC", "報告書オリジナルファイル名", "EM0363")>
    <InlineData("REPORT/REPORT.XML", "REPORT", "<報告書オリジナルファイルフォルダ名>REPORT/ORG</報告書オリジナルファイルフォルダ名>", "<報告書オリジナルファイルフォルダ名>REPORT/ORIG</報告書オリジナルファイルフォルダ名>", "報告書オリジナルファイルフォルダ名", "F465")>
    <InlineData("PHOTO/PHOTO.XML", "PHOTO", "P0000001.JPG", "P0000002.JPG", "写真ファイル名", "PHOTO_NOT_IN_FOLDER")>
    <InlineData("PHOTO/PHOTO.XML", "PHOTO", "<写真区分>施工状況写真</写真区分>", "<写真区分>出来形管理写真</写真区分>", "種別", "EM0357")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<ラスタファイル数>1</ラスタファイル数>", "<ラスタファイル数>2</ラスタファイル数>", "ラスタファイル数", "EM0343")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<ラスタファイル名>001D0PL1.TIF</ラスタファイル名>", "<ラスタファイル名>001D0PL0.TIF</ラスタファイル名>", "ラスタファイル名", "325")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<SXFバージョン>3.1</SXFバージョン>", "", "ラスタファイル名", "322")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<SAFファイル名>001D0PLZ.SAF</SAFファイル名>", "<SAFファイル名>001D0PLY.SAF</SAFファイル名>", "SAFファイル名", "318")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<新規レイヤ名>D-STR-AB1</新規レイヤ名>", "<新規レイヤ名>X-STR</新規レイヤ名>", "新規レイヤ名", "346")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<対象工種ID>1</対象工種ID>", "<対象工種ID>99</対象工種ID>", "対象工種ID", "No301")>
    <InlineData("DRAWING/DRAWING.XML", "DRAWING", "<図面ファイル名>001D0PLZ.P21</図面ファイル名>", "<図面ファイル名>001D0QQZ.P21</図面ファイル名>", "図面ファイル名", "MCode313")>
    Public Sub PlantedFaultGivesTheFunctionsMessage(rel As String, key As String, old_text As String, new_text As String, tag As String, msg_key As String)
        ' The edit is made before Open, so the opened delivery already holds the fault.
        Using d As New SampleDelivery
            d.Edit(rel, old_text, new_text)
            d.Open()
            Dim errs = d.Check(rel, key)
            ' Lines(errs) is the failure text, so a failing row shows every finding that was made.
            Assert.True(SampleDelivery.Has(errs, tag, msg_key), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub IconValueOutsideTheCodesIsReported()
        Using d As New SampleDelivery
            ' The sample gets an ICON folder before ICON区分 is changed from 2 to 3.
            Directory.CreateDirectory(d.PathOf("ICON"))
            d.Edit("INDEX_D.XML", "<ICON区分>2</ICON区分>", "<ICON区分>3</ICON区分>")
            d.Open()
            Dim errs = d.Check("INDEX_D.XML", "INDEX_D.XML")
            Assert.True(SampleDelivery.Has(errs, "ICON区分", CExternalMessage.MCode.E0190), SampleDelivery.Lines(errs))
        End Using
    End Sub

    <Fact>
    Public Sub ExistenceRuleReportsAWronglyNamedFile()
        Using d As New SampleDelivery
            ' This copies a valid photo under a lower-case name that does not follow the naming
            ' rule, beside the original.
            File.Copy(d.PathOf("PHOTO/PIC/P0000001.JPG"), d.PathOf("PHOTO/PIC/photo1.jpg"))
            d.Open()
            Dim errs As New List(Of CErrFileInfo)
            Dim rule_manager As New CRuleManager
            ' ExecuteExistCheck reads EXIST_CHECK.XML from the rule folder and adds its findings
            ' to errs; it is expected to return True even when it reports a file.
            Assert.True(rule_manager.ExecuteExistCheck(Path.Combine(CFiles.GetRuleDir(), "EXIST_CHECK.XML"), errs))
            ' The finding 446 is looked up with an empty tag.
            Assert.True(SampleDelivery.Has(errs, "", "446"), SampleDelivery.Lines(errs))
        End Using
    End Sub

    ''' <summary>
    ''' The first row is the clean case: no edit, and no finding is expected.
    ''' </summary>
    <Theory>
    <InlineData("", "", "")>
    <InlineData("<工事分野>港湾</工事分野>", "<工事分野>河川</工事分野>", "E0275")>
    <InlineData("<施工区分コード>12</施工区分コード>", "<施工区分コード>13</施工区分コード>", "E0279")>
    Public Sub ConstructionIndexCheck(old_text As String, new_text As String, msg_key As String)
        ' This test uses the "delivery_c" sample instead of the default one, because it checks
        ' INDEX_C.XML.
        Using d As New SampleDelivery("delivery_c")
            If old_text <> "" Then d.Edit("INDEX_C.XML", old_text, new_text)
            d.Open()
            Dim errs = d.Check("INDEX_C.XML", "INDEX_C.XML")
            If msg_key = "" Then
                Assert.True(errs.Count = 0, SampleDelivery.Lines(errs))
            Else
                ' The tag is taken from the old text: for "<工事分野>港湾</工事分野>", IndexOf(">") is 5, so
                ' Substring(1, 4) gives 工事分野.
                Dim tag As String = old_text.Substring(1, old_text.IndexOf(">") - 1)
                Assert.True(SampleDelivery.Has(errs, tag, msg_key), SampleDelivery.Lines(errs))
            End If
        End Using
    End Sub

End Class
