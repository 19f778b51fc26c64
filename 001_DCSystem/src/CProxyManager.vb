Imports System
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports DorviRel

''' <summary>
''' プロキシ管理クラス
''' </summary>
Public Class CProxyManager
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' プロキシサーバ情報を取得する
    ''' </summary>
    ''' <param name="proxy_url">プロキシサーバURL</param>
    ''' <param name="proxy_port">プロキシサーバポート</param>
    ''' <returns>プロキシサーバ設定の有無</returns>
    ''' <remarks>
    ''' プロキシ設定があるばあい、以下の手順で設定を取得する。
    '''   （１）アプリケーション設定ファイル
    '''   （２）環境変数
    '''   （３）Windowsのシステム設定（VB感知）
    ''' </remarks>
    Public Shared Function GetProxy(ByRef proxy_url As String, ByRef proxy_port As String) As Boolean
        Dim ret As Boolean = False

        ' With proxies disabled, the ByRef outputs are left untouched and False is returned.
        If Not CEnv.UseProxy Then
            Return False
        End If

        ' プロキシ設定を取得する
        If CEnv.UseBrowser Then
            ' 常にブラウザのプロキシ設定を使う
            ret = GetProxyByDefaultBrowser(proxy_url, proxy_port)
        Else
            ' アプリケーション初期設定ファイルから取得
            ret = GetProxyByApp(proxy_url, proxy_port)
            ' The UseBrowser branch has no fallback. Otherwise the sources are tried in order
            ' (settings file, then HTTP_PROXY/HTTPS_PROXY, then system settings), and the first
            ' success ends the search.
            If ret Then
                Return True
            Else
                ' 環境変数から取得
                ret = GetProxyByEnv(proxy_url, proxy_port)
                If ret Then
                    Return True
                Else
                    ' システムのプロキシ設定をつかう
                    ret = GetProxyBySystem(proxy_url, proxy_port)
                    If ret Then
                        Return True
                    Else
                        ' 設定なしの場合
                        Return False
                    End If
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' プロキシサーバをアプリケーション設定ファイルから取得する
    ''' </summary>
    ''' <param name="proxy_url">プロキシサーバURL</param>
    ''' <param name="proxy_port">プロキシサーバポート</param>
    ''' <returns>プロキシはDcConfig.iniできちんと設定されているか</returns>
    Private Shared Function GetProxyByApp(ByRef proxy_url As String, ByRef proxy_port As String) As Boolean
        'ポートが空いていないならプロキシの設定はおこなわない
        Dim tmp_port As Integer = 0
        ' The port must parse as a non-zero integer: 8080 passes, while an empty value, 0 or plain
        ' text fails. The address is not checked and is passed through as configured.
        If Not Integer.TryParse(CEnv.ProxyServerPort, tmp_port) OrElse tmp_port = 0 Then
            'きちんと設定されてない
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, "CEnv.ProxyServerPort:" & CEnv.ProxyServerPort)
            Return False
        End If

        proxy_url = CEnv.ProxyServerAddress
        proxy_port = CEnv.ProxyServerPort

        'iniに記載があった場合は、それ使う
        Return True
    End Function

    ''' <summary>
    ''' プロキシサーバを環境変数から取得する
    ''' </summary>
    ''' <param name="proxy_url">プロキシサーバURL</param>
    ''' <param name="proxy_port">プロキシサーバポート</param>
    ''' <returns>環境変数に記載があったか</returns>
    Private Shared Function GetProxyByEnv(ByRef proxy_url As String, ByRef proxy_port As String) As Boolean
        Try
            '環境変数からとってくる
            If GetProxyByEnvMain("HTTP_PROXY", proxy_url, proxy_port) Then Return True
            If GetProxyByEnvMain("HTTPS_PROXY", proxy_url, proxy_port) Then Return True
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.ToString)
            Return False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' プロキシサーバを環境変数から取得する
    ''' </summary>
    ''' <param name="target_env">取得する環境変数</param>
    ''' <param name="proxy_url">プロキシサーバURL</param>
    ''' <param name="proxy_port">プロキシサーバポート</param>
    ''' <returns>環境変数に記載があったか</returns>
    Private Shared Function GetProxyByEnvMain(ByVal target_env As String, ByRef proxy_url As String, ByRef proxy_port As String) As Boolean
        Try
            Dim tmpstr As String = Environment.GetEnvironmentVariable(target_env)
            If String.IsNullOrEmpty(tmpstr) Then
                Return False
            End If

            ' ParseProxyUrl may already have written the outputs even when it returns False, so
            ' callers should read them only after a True result.
            If ParseProxyUrl(tmpstr, proxy_url, proxy_port) Then
                Return True
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.ToString)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' プロキシ情報をURL文字列(host:port)から分離する
    ''' </summary>
    ''' <param name="target_value">分離したい文字列</param>
    ''' <param name="proxy_url">プロキシサーバURL</param>
    ''' <param name="proxy_port">プロキシサーバポート</param>
    ''' <returns>分離成功有無</returns>
    Private Shared Function ParseProxyUrl(ByVal target_value As String, ByRef proxy_url As String, ByRef proxy_port As String) As Boolean
        Try
            '「http://host:port/」の形式では、スキームと末尾の「/」を除く
            If target_value.Contains("://") Then target_value = target_value.Substring(target_value.IndexOf("://") + 3)
            target_value = target_value.TrimEnd("/"c)

            'ポート指定の位置を見つける
            Dim pos As Integer = target_value.LastIndexOf(":"c)
            ' The last ':' splits host from port, so in user:pw@host:8080 the host part is
            ' user:pw@host. Text without any ':' fails.
            If pos < 0 Then
                Return False
            End If

            ' Host and port are assigned before the port is validated, so host:abc leaves host and
            ' abc in the outputs while returning False.
            proxy_url = target_value.Substring(0, pos)
            proxy_port = target_value.Substring(pos + 1)

            'ポートは数値になっているか？
            Dim tmp_port As Integer = 0
            ' Only a positive integer port succeeds; host: with an empty port fails.
            If Integer.TryParse(proxy_port, tmp_port) AndAlso tmp_port > 0 Then
                Return True
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.ToString)
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' プロキシサーバーをシステム設定から取得する
    ''' </summary>
    ''' <param name="proxy_url">プロキシサーバーのアドレス</param>
    ''' <param name="proxy_port">プロキシサーバーのポート</param>
    ''' <returns>プロキシサーバーの設定があるか</returns>
    Private Shared Function GetProxyBySystem(ByRef proxy_url As String, ByRef proxy_port As String) As Boolean

        Try
            'プロキシサーバーの設定を取得
            Dim webProxy As IWebProxy = WebRequest.GetSystemWebProxy()
            ' A single fixed probe address decides the result, so per-destination rules in the
            ' system settings count only as they apply to this address.
            Dim uri As Uri = New Uri("http://www.example.com")

            ' A bypassed probe means no proxy is used for it, so False is returned without
            ' touching the outputs.
            If webProxy.IsBypassed(uri) Then
                CLog.WriteLine(CLog.Level.ERR_CRITICAL, "プロキシをバイパスする（プロキシサーバを通さない）")
                Return False
            Else
                Dim proxyUri As Uri = webProxy.GetProxy(uri)
                ' Only host and port are returned; the scheme and any path of the proxy URI are
                ' dropped.
                proxy_url = proxyUri.Host
                proxy_port = proxyUri.Port.ToString()
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.ToString)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' デフォルトで設定されているブラウザのプロキシサーバの情報を取得する
    ''' </summary>
    ''' <param name="proxy_url">プロキシサーバーのアドレス</param>
    ''' <param name="proxy_port">プロキシサーバーのポート</param>
    ''' <returns>プロキシサーバーの設定があるか</returns>
    Private Shared Function GetProxyByDefaultBrowser(ByRef proxy_url As String, ByRef proxy_port As String) As Boolean

        Try
            Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
            ' Assigns the current user's default credentials to the proxy object returned by
            ' DefaultWebProxy.
            proxy.Credentials = CredentialCache.DefaultCredentials
            Dim uri As Uri = New Uri("http://www.example.com")

            ' A proxy that bypasses the target (none is set) returns the target itself from GetProxy.
            If proxy Is Nothing OrElse proxy.IsBypassed(uri) Then
                CLog.WriteLine(CLog.Level.ERR_CRITICAL, "デフォルトブラウザのプロキシ情報は設定されていません。")
                Return False
            Else
                'Proxyを通じて各ドメインのアクセスをチェックする
                Dim proxyUri As Uri = proxy.GetProxy(uri)
                ' As in GetProxyBySystem, only host and port are taken from the proxy URI for the
                ' same probe address.
                proxy_url = proxyUri.Host
                proxy_port = proxyUri.Port.ToString()
            End If
        Catch ex As Exception
            ' Any exception during the lookup, including one from the property accesses above, is
            ' logged and reported as False.
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.ToString)
            Return False
        End Try

        Return True
    End Function

End Class
