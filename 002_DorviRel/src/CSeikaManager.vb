Imports System.Xml

''' <summary>
''' 測量成果の整合情報（SELECT_SEIKA.XML）を管理する
''' </summary>
''' <remarks>
''' SELECT_SEIKA.XML の形式：
''' root_info/seika_info[@key = 測量プロパティフォルダ名 + DOCTYPE の SYSTEM 識別子] の下に
''' saikubun[@key]/rule（整合分類）、seika[@key]/rule（整合コード）、special/rule（整合をとらないもの）。
''' rule のテキストは正規表現。
''' </remarks>
Public Class CSeikaManager

    ''' <summary>
    ''' キー → 整合情報（初回参照時に読み込む）
    ''' </summary>
    Private Shared m_Map As Dictionary(Of String, CSeikaInfo) = Nothing

    ''' <summary>
    ''' キーの整合情報を返す（無いキーは Nothing）
    ''' </summary>
    Public Shared ReadOnly Property SeikaMap(key As String) As CSeikaInfo
        Get
            ' The file is loaded lazily on the first lookup. Because Load assigns m_Map right
            ' away, a failed load is not retried.
            If m_Map Is Nothing Then
                Load()
            End If
            Dim info As CSeikaInfo = Nothing
            ' TryGetValue leaves info as Nothing for a key that is not present. The key must match
            ' exactly, because the dictionary uses the default case-sensitive comparison.
            m_Map.TryGetValue(key, info)
            Return info
        End Get
    End Property

    ''' <summary>
    ''' SELECT_SEIKA.XML を読み込む（失敗時は空）
    ''' </summary>
    Private Shared Sub Load()

        ' The map is created before the Try, so after an error it keeps the seika_info entries
        ' that were completed before the failure.
        m_Map = New Dictionary(Of String, CSeikaInfo)
        Try
            Dim dom As New XmlDocument
            CUtility.XmlLoadSafe(dom, CFiles.GetFilesDir & "\SELECT_SEIKA.XML")
            For Each seika_node As XmlNode In dom.SelectNodes("root_info/seika_info")
                Dim info As New CSeikaInfo
                For Each node As XmlNode In seika_node.SelectNodes("saikubun")
                    ' An element without a key attribute makes Attributes("key") return Nothing.
                    ' The resulting exception ends the whole load through the Catch below. A
                    ' repeated key replaces the earlier rule list.
                    info.SaikubunMap(node.Attributes("key").Value) = GetRuleList(node)
                Next
                For Each node As XmlNode In seika_node.SelectNodes("seika")
                    info.SeikaMap(node.Attributes("key").Value) = GetRuleList(node)
                Next
                For Each node As XmlNode In seika_node.SelectNodes("special")
                    ' Every special element adds to one shared list, so its rules from all special
                    ' elements are combined rather than replaced.
                    info.SeikaSpecialList.AddRange(GetRuleList(node))
                Next
                ' A repeated seika_info key replaces the earlier entry.
                m_Map(seika_node.Attributes("key").Value) = info
            Next
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' rule 要素のテキストのリスト
    ''' </summary>
    Private Shared Function GetRuleList(node As XmlNode) As List(Of String)
        Dim list As New List(Of String)
        For Each rule As XmlNode In node.SelectNodes("rule")
            ' InnerText is kept exactly as written. Callers use it as a regular expression, so
            ' surrounding whitespace becomes part of the pattern.
            list.Add(rule.InnerText)
        Next
        Return list
    End Function

End Class
