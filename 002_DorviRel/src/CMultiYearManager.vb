Imports System.IO
Imports System.Xml

''' <summary>
''' 複数年（年度・DTD）の管理
''' </summary>
''' <remarks>
''' 年度表 Files\MULTI_YEAR.XML の root_info/dtd_info 要素１つが１つの DTD ファイル名に対応する。
''' 属性：DtdFilename、ApplyBasis、JpYear、TitleName、TitleYearMonth、DtdSuffix。
''' 対象XMLの DOCTYPE の SYSTEM 識別子（DTD ファイル名）で引く（大文字小文字を区別しない）。
''' </remarks>
Public Class CMultiYearManager

    ''' <summary>
    ''' DTD ファイル名（大文字）→ 複数年複数DTD情報
    ''' </summary>
    Private Shared m_DtdMap As Dictionary(Of String, CMultiDtdRecord) = Nothing

    ''' <summary>
    ''' 年度表を読み込む（初回のみ。失敗時は空）
    ''' </summary>
    Private Shared Function GetDtdMap() As Dictionary(Of String, CMultiDtdRecord)

        ' The table is read only once per process. After that, the cached map is returned even if
        ' it ended up empty because loading failed.
        If m_DtdMap IsNot Nothing Then
            Return m_DtdMap
        End If

        ' Records are collected in a local map, which is stored in the cache even after an
        ' exception. Entries read before the error are kept, and the file is not retried.
        Dim map As New Dictionary(Of String, CMultiDtdRecord)
        Try
            Dim dom As New XmlDocument
            ' XmlLoadSafe throws on a missing or malformed file, which lands in the Catch below.
            CUtility.XmlLoadSafe(dom, CFiles.GetFilesDir & "\MULTI_YEAR.XML")
            For Each node As XmlElement In dom.SelectNodes("root_info/dtd_info")
                Dim record As New CMultiDtdRecord
                ' GetAttribute returns "" for a missing attribute, so no field of a record is ever
                ' Nothing.
                record.DtdFilename = node.GetAttribute("DtdFilename")
                record.ApplyBasis = node.GetAttribute("ApplyBasis")
                record.JpYear = node.GetAttribute("JpYear")
                record.TitleName = node.GetAttribute("TitleName")
                record.TitleYearMonth = node.GetAttribute("TitleYearMonth")
                record.DtdSuffix = node.GetAttribute("DtdSuffix")
                ' The key is uppercased so that lookups ignore case. If two dtd_info elements name
                ' the same DTD, the later one replaces the earlier one.
                map(record.DtdFilename.ToUpper) = record
            Next
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        m_DtdMap = map
        Return m_DtdMap

    End Function

    ''' <summary>
    ''' XML の DTD ファイル名（DOCTYPE の SYSTEM 識別子）を取得する
    ''' </summary>
    ''' <returns>DTD ファイル名（取得できない場合 ""）</returns>
    Private Shared Function GetDtdFilename(xml_fullpath As String) As String

        Try
            ' Parse lets the reader report the DOCTYPE node. With no resolver, the external DTD
            ' file is not fetched, so a missing DTD does not stop the file name from being read.
            Using reader As XmlReader = XmlReader.Create(xml_fullpath, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse, .XmlResolver = Nothing})
                ' DOCTYPE は最初の要素より前にある
                While reader.Read()
                    If reader.NodeType = XmlNodeType.DocumentType Then
                        ' Only the file name is kept, for example "sub/X.DTD" becomes "X.DTD".
                        ' This matches the way DtdFilename is stored in the table.
                        Return Path.GetFileName(reader.GetAttribute("SYSTEM"))
                    ElseIf reader.NodeType = XmlNodeType.Element Then
                        ' Reading stops at the root element, so the document body is never parsed.
                        ' A file without a DOCTYPE falls through to return "".
                        Exit While
                    End If
                End While
            End Using
        Catch ex As Exception
            ' Unreadable or malformed files are logged with their path and treated as having no
            ' DTD name.
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " xml_fullpath=" & xml_fullpath)
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' XML の複数年複数DTD情報を取得する
    ''' </summary>
    ''' <returns>情報（不明な DTD の場合 Nothing）</returns>
    Public Shared Function GetMultiDtdRecordByXml(xml_fullpath As String) As CMultiDtdRecord

        Dim record As CMultiDtdRecord = Nothing
        ' The name is uppercased to match the keys built in GetDtdMap. TryGetValue leaves record
        ' as Nothing when the DTD is not in the table.
        GetDtdMap().TryGetValue(GetDtdFilename(xml_fullpath).ToUpper, record)
        Return record

    End Function

    ''' <summary>
    ''' XML の複数年情報を取得する
    ''' </summary>
    ''' <returns>情報（不明な DTD の場合 Nothing）</returns>
    Public Shared Function GetMultiYearRecord(xml_fullpath As String) As CMultiYearRecord

        Return GetMultiDtdRecordByXml(xml_fullpath)

    End Function

    ''' <summary>
    ''' XML の年度を取得する
    ''' </summary>
    ''' <returns>年度（"R04_03" など。不明な場合 ""）</returns>
    Public Shared Function GetJpYear(xml_fullpath As String) As String

        Dim record As CMultiYearRecord = GetMultiYearRecord(xml_fullpath)
        If record Is Nothing Then
            Return ""
        End If
        Return record.JpYear

    End Function

    ''' <summary>
    ''' XML の複数年情報と文字コード（Shift_JIS）を確認する
    ''' </summary>
    ''' <param name="err_mes">失敗時のメッセージ</param>
    ''' <param name="filesize">ファイルサイズ</param>
    ''' <returns>問題がない場合 True</returns>
    Public Shared Function CheckMultiYearRecordAndEncoding(xml_fullpath As String, ByRef err_mes As String, ByRef filesize As Long) As Boolean

        Dim xml_filename As String = Path.GetFileName(xml_fullpath)
        ' filesize is set before any check, so the caller gets the size even when the method
        ' returns False. FileInfo.Length throws if the file does not exist.
        filesize = New FileInfo(xml_fullpath).Length

        Dim version As String = ""
        Dim encoding As String = ""
        Using reader As New StreamReader(xml_fullpath, Text.Encoding.GetEncoding("Shift_JIS"))
            ' Only the first line is examined, so the XML declaration must be on line one.
            ' Decoding it as Shift_JIS is harmless because the declaration itself is ASCII.
            CUtility.ParsePI(reader.ReadLine(), version, encoding)
        End Using
        ' The comparison ignores case, so "shift_jis" passes. A missing declaration leaves
        ' encoding as "" and fails, and so does any other name for the same code page.
        If Not String.Equals(encoding, "Shift_JIS", StringComparison.OrdinalIgnoreCase) Then
            err_mes = xml_filename & " の文字コードが Shift_JIS ではありません。（encoding=" & encoding & "）"
            Return False
        End If

        ' The encoding check runs first. A file that fails both checks is reported only for its
        ' encoding.
        If GetMultiYearRecord(xml_fullpath) Is Nothing Then
            ' GetDtdFilename reads the file a second time here, only to put the DTD name into the
            ' message.
            err_mes = xml_filename & " の DTD（" & GetDtdFilename(xml_fullpath) & "）はチェックの対象外です。"
            Return False
        End If

        Return True

    End Function

End Class
