Imports DorviRel

''' <summary>
''' バージョン管理。公開されている最新バージョンを DcConfig.ini の VersionCheckUrl から読み、
''' 実行中のバージョンより新しければ知らせる（起動は妨げない）。
''' 公開バージョン情報は、「;」で始まるコメント行と空行を除いた最初の行がバージョン。
''' </summary>
Public Class CVersionManager

    ''' <summary>
    ''' 実行中のバージョンが最新かを調べる
    ''' </summary>
    ''' <param name="inner_version">実行中のバージョン（CUtility.GetInnerVersion）</param>
    ''' <param name="show_latest_message">最新の場合もメッセージを表示するか</param>
    ''' <returns>最新の場合（公開バージョンが読めない場合も）True</returns>
    Public Shared Function IsLatestVersion(ByVal inner_version As String, ByVal show_latest_message As Boolean) As Boolean

        CLog.WriteLine(CLog.Level.Debug, "start")

        ' アドレスが設定されていない場合は確認しない
        If CEnv.VersionCheckUrl = "" Then
            ' An empty URL turns the check off. True is returned so startup goes on with no
            ' message.
            Return True
        End If

        ' Stays empty if the download has no usable line; the comparison below then yields True.
        Dim published_version As String = ""
        Try
            Using client As New Net.WebClient()
                client.Encoding = System.Text.Encoding.UTF8
                ' BaseAddress lets a relative VersionCheckUrl resolve against the install path; an
                ' absolute URL ignores it. The trailing slash keeps the last folder of the path in
                ' the resolved address.
                client.BaseAddress = New Uri(CEnv.InstallPath & "/").AbsoluteUri
                ' プロキシ設定がある場合はそれを使う
                Dim proxy_url As String = ""
                Dim proxy_port As String = ""
                If CProxyManager.GetProxy(proxy_url, proxy_port) Then
                    ' The address may come with or without a scheme ("proxy" or "http://proxy").
                    Dim proxy_uri As New UriBuilder(proxy_url)
                    ' Integer.Parse throws on a non-numeric port, and the Catch below then skips
                    ' the check.
                    proxy_uri.Port = Integer.Parse(proxy_port)
                    client.Proxy = New Net.WebProxy(proxy_uri.Uri)
                End If
                ' 公開バージョンは「;」で始まるコメント行と空行を除いた最初の行
                For Each line As String In client.DownloadString(CEnv.VersionCheckUrl).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
                    If line.Trim() <> "" AndAlso Not line.StartsWith(";") Then
                        published_version = line.Trim()
                        Exit For
                    End If
                Next
            End Using
        Catch ex As Exception
            ' 公開バージョンが読めない場合はチェックしない
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " VersionCheckUrl=" & CEnv.VersionCheckUrl)
            ' Any network, proxy or parse failure counts as latest, so startup is never blocked by
            ' the check.
            Return True
        End Try

        CLog.WriteLine(CLog.Level.Info, "inner_version=" & inner_version & " published_version=" & published_version)

        ' Versions compare as System.Version when both parse ("4.1.0" < "4.10.0"), else as plain text.
        Dim is_latest As Boolean
        Dim inner As Version = Nothing
        Dim published As Version = Nothing
        ' For example, with inner "4.9" and published "4.10", Version compares minor 9 < 10, so
        ' the published version is newer. Ordinal text would compare '9' > '1' and wrongly make
        ' 4.9 look newer.
        If Version.TryParse(inner_version, inner) AndAlso Version.TryParse(published_version, published) Then
            is_latest = published <= inner
        Else
            ' If published_version is empty, "" sorts before any text, so the result is True.
            is_latest = String.CompareOrdinal(published_version, inner_version) <= 0
        End If

        If Not is_latest Then
            CLog.WriteMessage(CLog.Level.Warning,
                String.Format("新しいバージョン（{0}）が公開されています。" & vbCrLf & "現在のバージョン：{1}", published_version, inner_version),
                "バージョン確認", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        ElseIf show_latest_message Then
            CLog.WriteMessage(CLog.Level.Info,
                String.Format("最新のバージョン（{0}）です。", inner_version),
                "バージョン確認", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        CLog.WriteLine(CLog.Level.Debug, "finish")
        ' False is returned only when a newer published version was actually read.
        Return is_latest
    End Function

End Class
