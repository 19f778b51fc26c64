Imports System.IO

''' <summary>
''' 電子納品の情報（インデックスXML）
''' </summary>
Public Class CDeliveryInfo

    ''' <summary>
    ''' 電子納品のインデックスXMLのフルパス（無い場合 ""）
    ''' </summary>
    Public Shared Property IndexXmlPath As String = ""

    ''' <summary>
    ''' 実際のインデックスXMLが無い場合に使うインデックスXML名（ファイル名のみ）
    ''' </summary>
    Public Shared Property VirtualIndexXmlPath As String = ""

    ''' <summary>
    ''' インデックスXMLからラベル情報を取得する（取得できない項目は ""）
    ''' </summary>
    ''' <param name="work_name">工事件名または業務件名</param>
    ''' <param name="harbor_name">港湾名</param>
    ''' <param name="item_no">案件番号（案件番号、無い場合は設計書コード）</param>
    ''' <param name="index_xml_path">インデックスXML（"" の場合は IndexXmlPath）</param>
    Public Shared Sub GetLabelInfo(ByRef work_name As String, ByRef harbor_name As String, ByRef item_no As String, index_xml_path As String)

        ' All outputs are cleared first, so any early return or read failure leaves them as "".
        work_name = ""
        harbor_name = ""
        item_no = ""

        ' Passing "" falls back to the shared path. That may also be "", and the next check then
        ' returns with empty results.
        If index_xml_path = "" Then
            index_xml_path = IndexXmlPath
        End If
        If String.IsNullOrEmpty(index_xml_path) OrElse Not File.Exists(index_xml_path) Then
            Return
        End If

        Try
            Dim doc As XDocument
            ' The DTD is ignored and no resolver is used, so a DOCTYPE reference is neither
            ' fetched nor required to exist.
            Using reader As Xml.XmlReader = Xml.XmlReader.Create(index_xml_path, New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Ignore, .XmlResolver = Nothing})
                doc = XDocument.Load(reader)
            End Using
            ' Names are tried in order, so 工事件名 is used when present and 業務件名 only when it is
            ' missing.
            work_name = GetFirstValue(doc, "工事件名", "業務件名")
            harbor_name = GetFirstValue(doc, "港湾名")
            item_no = GetFirstValue(doc, "案件番号", "設計書コード")
        Catch ex As Exception
            ' A read or parse failure is only logged. The caller receives whatever outputs were
            ' set before it, at least "".
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " index_xml_path=" & index_xml_path)
        End Try

    End Sub

    ''' <summary>
    ''' 指定の名前のうち最初に見つかった要素の値（無い場合 ""）
    ''' </summary>
    Private Shared Function GetFirstValue(doc As XDocument, ParamArray names() As String) As String
        For Each name As String In names
            ' Descendants searches the whole tree at any depth. The first match in document order
            ' wins.
            Dim element As XElement = doc.Descendants(name).FirstOrDefault()
            If element IsNot Nothing Then
                Return element.Value.Trim
            End If
        Next
        Return ""
    End Function

End Class
