Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' 共通の補助関数
''' </summary>
Public Class CUtility

    ''' <summary>
    ''' 正規表現に一致するか（大文字小文字を区別する。入力が Nothing の場合 False）
    ''' </summary>
    Public Shared Function IsMatch(input As String, pattern As String) As Boolean
        If input Is Nothing Then
            Return False
        End If
        ' The match is partial unless the pattern has its own anchors. For example, "AB1" matches
        ' "B" but does not match "^B$".
        Return Regex.IsMatch(input, pattern)
    End Function

    ''' <summary>
    ''' DTD を読まずに XML ファイルを読み込む（失敗時は例外）
    ''' </summary>
    Public Shared Sub XmlLoadSafe(dom As XmlDocument, path As String)
        ' With no resolver, the DOM cannot fetch external resources. Ignore skips the DOCTYPE, so
        ' a missing DTD does not prevent loading. Errors propagate to the caller; GetDtdMap and
        ' CSeikaManager.Load catch them.
        dom.XmlResolver = Nothing
        Using reader As XmlReader = XmlReader.Create(path, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
            dom.Load(reader)
        End Using
    End Sub

    ''' <summary>
    ''' DTD を読まずに XML の文字列を読み込む（失敗時は例外）
    ''' </summary>
    Public Shared Sub XmlLoadRawSafe(dom As XmlDocument, xml_text As String)
        ' This follows the same rules as XmlLoadSafe, but the XML is read from a string in memory.
        dom.XmlResolver = Nothing
        Using reader As XmlReader = XmlReader.Create(New StringReader(xml_text), New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
            dom.Load(reader)
        End Using
    End Sub

    ''' <summary>
    ''' DTD で検証する XmlReader を作る。DTD は XML と同じフォルダのファイルのみ読む
    ''' </summary>
    ''' <remarks>DTD に合わない場合、読込み中に XmlSchemaValidationException となる。呼出し元が閉じる</remarks>
    Public Shared Function XmlDtdReaderCreateSafe(xml_path As String) As XmlReader
        Dim settings As New XmlReaderSettings
        settings.DtdProcessing = DtdProcessing.Parse
        settings.ValidationType = ValidationType.DTD
        ' The folder is taken from the full path, so a relative xml_path still resolves to the
        ' absolute folder that LocalDtdResolver compares against.
        settings.XmlResolver = New LocalDtdResolver(Path.GetDirectoryName(Path.GetFullPath(xml_path)))
        Return XmlReader.Create(xml_path, settings)
    End Function

    ''' <summary>
    ''' 指定フォルダにあるファイルだけを返すリゾルバ。
    ''' 文字コード宣言も BOM もない DTD は Shift_JIS として読む
    ''' </summary>
    Private Class LocalDtdResolver
        Inherits XmlUrlResolver

        Private m_Dir As String

        Public Sub New(dir As String)
            m_Dir = dir
        End Sub

        Public Overrides Function GetEntity(absoluteUri As Uri, role As String, ofObjectToReturn As Type) As Object
            ' A non-file URI, or a file in any other folder, is rejected, including subfolders of
            ' the XML's own folder. For C:\w\A.XML, SYSTEM "X.DTD" resolves to C:\w\X.DTD and is
            ' accepted, while "sub\X.DTD" is refused.
            If Not absoluteUri.IsFile OrElse Not String.Equals(Path.GetDirectoryName(absoluteUri.LocalPath), m_Dir, StringComparison.OrdinalIgnoreCase) Then
                Throw New XmlException("DTD は XML と同じフォルダのファイルのみ読み込めます: " & absoluteUri.ToString)
            End If
            Dim bytes() As Byte = File.ReadAllBytes(absoluteUri.LocalPath)
            ' A DTD that starts with an XML declaration or a UTF-8 byte order mark is passed
            ' through unchanged, so it can state its own encoding.
            If Text.Encoding.ASCII.GetString(bytes, 0, Math.Min(5, bytes.Length)) <> "<?xml" AndAlso Not (bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF) Then
                ' Any other DTD is decoded as Shift_JIS and re-encoded as UTF-8. A parser reads an
                ' entity with no declaration and no byte order mark as UTF-8, so its Japanese text
                ' then arrives intact.
                bytes = Text.Encoding.UTF8.GetBytes(Text.Encoding.GetEncoding("Shift_JIS").GetString(bytes))
            End If
            Return New MemoryStream(bytes)
        End Function
    End Class

    ''' <summary>
    ''' XML の DTD の適用元号（年度表の年度の元号、"R" など）とサフィックスを取得する
    ''' </summary>
    ''' <returns>年度表にない DTD の場合 False</returns>
    Public Shared Function GetDtdApplyBasis(xml_path As String, ByRef dtd_apply_basis As String, ByRef dtd_suffix As String) As Boolean
        Dim record As CMultiDtdRecord = CMultiYearManager.GetMultiDtdRecordByXml(xml_path)
        ' An empty JpYear is rejected here because Substring(0, 1) would throw on it.
        If record Is Nothing OrElse String.IsNullOrEmpty(record.JpYear) Then
            Return False
        End If
        ' Only the first character is taken, for example "R04_03" gives "R".
        dtd_apply_basis = record.JpYear.Substring(0, 1)
        dtd_suffix = record.DtdSuffix
        Return True
    End Function

    ''' <summary>
    ''' 指定数のタブを書く
    ''' </summary>
    Public Shared Sub Indent(sw As StreamWriter, level_number As Integer)
        ' Math.Max turns a negative level into zero tabs, because the String constructor throws on
        ' a negative count.
        sw.Write(New String(vbTab(0), Math.Max(0, level_number)))
    End Sub

    ''' <summary>
    ''' プログラムの内部バージョン
    ''' </summary>
    Public Shared Function GetInnerVersion() As String
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        ' GetEntryAssembly returns Nothing when no managed entry point started the process. The
        ' fallback reads the version of this assembly instead.
        If asm Is Nothing Then
            asm = Reflection.Assembly.GetExecutingAssembly()
        End If
        Return asm.GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' 日付の書式（YYYY-MM-DD、実在する日付）か
    ''' </summary>
    Public Shared Function IsValidDateFormat(value As String) As Boolean
        Dim d As DateTime
        ' The regular expression requires exactly four, two and two digits, so "2024-2-29" fails.
        ' TryParseExact with the invariant culture also rejects dates that do not exist, so
        ' "2023-02-29" fails while "2024-02-29" passes.
        Return value IsNot Nothing AndAlso Regex.IsMatch(value, "^[0-9]{4}-[0-9]{2}-[0-9]{2}$") AndAlso
            DateTime.TryParseExact(value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d)
    End Function

    ''' <summary>
    ''' フォルダ内のファイルのフルパスを返す（フォルダが無い場合は空）
    ''' </summary>
    ''' <param name="base_dir">フォルダ</param>
    ''' <param name="filter">ワイルドカード（"*.*" など、直下のみ）、または
    ''' サブフォルダを含めて対象とするフォルダ名の正規表現（"" は全て）</param>
    Public Shared Function GetFiles(base_dir As String, filter As String) As List(Of String)
        Dim files As New List(Of String)
        If Not Directory.Exists(base_dir) Then
            Return files
        End If
        ' A filter with * or ? is a plain wildcard for the top folder only. Adding ^ forces it to
        ' be read as a regular expression, even if it also contains * or ?.
        If filter IsNot Nothing AndAlso (filter.Contains("*") OrElse filter.Contains("?")) AndAlso Not filter.Contains("^") Then
            files.AddRange(Directory.GetFiles(base_dir, filter))
            Return files
        End If
        For Each file_path As String In Directory.GetFiles(base_dir, "*", SearchOption.AllDirectories)
            ' The regular expression is tested, case-sensitively, against the name of each file's
            ' immediate parent folder. With filter "^DRAWING$", both base\DRAWING\a and
            ' base\X\DRAWING\b match, but base\DRAWING\SUB\c does not. A filter of Nothing or ""
            ' keeps every file in every subfolder.
            If String.IsNullOrEmpty(filter) OrElse IsMatch(Path.GetFileName(Path.GetDirectoryName(file_path)), filter) Then
                files.Add(file_path)
            End If
        Next
        Return files
    End Function

    ''' <summary>
    ''' リストをカンマ区切りにする
    ''' </summary>
    Public Shared Function ListToCsv(list As List(Of String)) As String
        Return String.Join(",", list)
    End Function

    ''' <summary>
    ''' マップのキーをカンマ区切りにする
    ''' </summary>
    Public Shared Function MapKeyToCsv(map As SortedDictionary(Of String, String)) As String
        Return String.Join(",", map.Keys)
    End Function

    ''' <summary>
    ''' 正規表現のリストを選択肢のカンマ区切りにする（"^(A|B)$" → "A,B"）
    ''' </summary>
    ''' <param name="is_unique">True の場合、同じ選択肢を１つにまとめる</param>
    Public Shared Function RegexpListToCsv(patterns As List(Of String), is_unique As Boolean) As String
        Dim choices As New List(Of String)
        For Each pattern As String In patterns
            ' All leading ^ and trailing $ characters are stripped. After that, one surrounding
            ' pair of parentheses is removed if present.
            Dim text As String = pattern.TrimStart("^"c).TrimEnd("$"c)
            If text.StartsWith("(") AndAlso text.EndsWith(")") Then
                text = text.Substring(1, text.Length - 2)
            End If
            For Each choice As String In text.Split("|"c)
                ' With is_unique True, {"^(A|B)$", "^B$"} gives "A,B". With False, the same list
                ' gives "A,B,B".
                If Not is_unique OrElse Not choices.Contains(choice) Then
                    choices.Add(choice)
                End If
            Next
        Next
        Return String.Join(",", choices)
    End Function

    ''' <summary>
    ''' 年度（元号１文字＋年２桁＋"_"＋月２桁、"R04_03" など）を比較用の値（西暦年×100＋月）にする
    ''' </summary>
    ''' <returns>値（読めない場合 0）</returns>
    Public Shared Function JpYearToValue(jp_year As String) As Integer
        ' Only the start of the string is matched, so text after the month is ignored. Nothing and
        ' unreadable values give 0, which sorts before every real year.
        Dim m As Match = Regex.Match(If(jp_year, ""), "^([MTSHR])([0-9]{2})_([0-9]{2})")
        If Not m.Success Then
            Return 0
        End If
        Dim era_base As Integer = New Dictionary(Of String, Integer) From {{"M", 1867}, {"T", 1911}, {"S", 1925}, {"H", 1988}, {"R", 2018}}(m.Groups(1).Value)
        ' "R04_03" gives (2018 + 4) × 100 + 3 = 202203, so later fiscal periods give larger
        ' values.
        Return (era_base + CInt(m.Groups(2).Value)) * 100 + CInt(m.Groups(3).Value)
    End Function

    ''' <summary>
    ''' 対象フォルダ名のリスト。先頭は "ROOT"（インデックスXMLのフォルダ直下のファイル）
    ''' </summary>
    ''' <param name="item_no">案件番号（使用しない）</param>
    ''' <param name="index_xml_or_target">インデックスXMLのパスの場合はそのフォルダの直下のフォルダ、
    ''' それ以外はチェック対象のフォルダ名（FinalSourceFolderPath 直下）とその直下のフォルダ</param>
    Public Shared Function GetTargetFolder(item_no As String, index_xml_or_target As String) As ArrayList
        Dim folders As New ArrayList
        folders.Add("ROOT")
        Dim base_dir As String
        ' When given an existing file, only the subfolders of that file's folder are added after
        ' "ROOT".
        If File.Exists(index_xml_or_target) Then
            base_dir = Path.GetDirectoryName(index_xml_or_target)
        Else
            base_dir = CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath) & "\" & index_xml_or_target
            ' When the target folder does not exist, the list holds only "ROOT".
            If Not Directory.Exists(base_dir) Then
                Return folders
            End If
            ' The target itself is listed, uppercased, before its subfolders. All names are
            ' uppercased, so callers compare against uppercase names.
            folders.Add(UCase(index_xml_or_target))
        End If
        For Each dir As String In Directory.GetDirectories(base_dir)
            folders.Add(UCase(Path.GetFileName(dir)))
        Next
        Return folders
    End Function

    ''' <summary>
    ''' インデックスXMLに対応する XSL の基本名（拡張子なしのファイル名）
    ''' </summary>
    Public Shared Function GetXslBasename(index_xml_name As String) As String
        Return Path.GetFileNameWithoutExtension(index_xml_name)
    End Function

    ''' <summary>
    ''' 半角英大文字と数字のみか
    ''' </summary>
    Public Shared Function IsHankakuEisuOomoji(s As String) As Boolean
        ' The + needs at least one character, so "" fails. Nothing fails through IsMatch.
        ' Lowercase letters and full-width characters are rejected.
        Return IsMatch(s, "^[A-Z0-9]+$")
    End Function

    ''' <summary>
    ''' XML 宣言から version と encoding を取得する（無い部分は変更しない）
    ''' </summary>
    Public Shared Sub ParsePI(line As String, ByRef version As String, ByRef encoding As String)
        ' The line must begin exactly with "<?xml " followed by a space. version and encoding keep
        ' their prior values when absent, so callers must initialize them.
        If line Is Nothing OrElse Not line.StartsWith("<?xml ") Then
            Return
        End If
        ' Single or double quotes are both accepted. For <?xml version="1.0"
        ' encoding="Shift_JIS"?> this gives version "1.0" and encoding "Shift_JIS".
        Dim m As Match = Regex.Match(line, "version\s*=\s*[""']([^""']*)[""']")
        If m.Success Then
            version = m.Groups(1).Value
        End If
        m = Regex.Match(line, "encoding\s*=\s*[""']([^""']*)[""']")
        If m.Success Then
            encoding = m.Groups(1).Value
        End If
    End Sub

    ''' <summary>
    ''' DOCTYPE 宣言から DTD ファイル名（SYSTEM 識別子）を取得する（DOCTYPE 以外は変更しない）
    ''' </summary>
    Public Shared Sub ParseDoctype(line As String, ByRef dtd_filename As String)
        ' This matches only a DOCTYPE at the very start of the line, in its SYSTEM form, so a
        ' PUBLIC declaration leaves dtd_filename unchanged. The full literal is returned,
        ' including any folder part, unlike CMultiYearManager, which keeps only the file name.
        Dim m As Match = Regex.Match(If(line, ""), "^<!DOCTYPE\s+\S+\s+SYSTEM\s+[""']([^""']*)[""']")
        If m.Success Then
            dtd_filename = m.Groups(1).Value
        End If
    End Sub

    ''' <summary>
    ''' 電子納品のインデックスXMLのフルパスを取得する
    ''' （CDeliveryInfo.IndexXmlPath、無い場合は FinalSourceFolderPath 直下の INDEX_*.XML。見つからない場合 ""）
    ''' </summary>
    Public Shared Sub GetIndexXml(ByRef index_file As String)
        ' A path already set in CDeliveryInfo wins, and the folder is not searched.
        index_file = CDeliveryInfo.IndexXmlPath
        If Not String.IsNullOrEmpty(index_file) Then
            Return
        End If
        ' Nothing is normalized to "", so callers can always test the result for emptiness.
        index_file = ""
        Dim source_dir As String = CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath)
        If Directory.Exists(source_dir) Then
            For Each file_path As String In Directory.GetFiles(source_dir)
                ' The match ignores case and allows only letters after INDEX_, for example
                ' INDEX_C.XML or index_ed.xml. The first match in the order returned by
                ' Directory.GetFiles is used.
                If Regex.IsMatch(Path.GetFileName(file_path), "^INDEX_[A-Z]+\.XML$", RegexOptions.IgnoreCase) Then
                    index_file = file_path
                    Return
                End If
            Next
        End If
    End Sub

End Class
