Imports System.IO
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' The proxy choice of the version check at start (CProxyManager) and the key saving of
''' CAesManaged.
''' </summary>
Public Class SupportTests

    <Fact>
    Public Sub BrowserProxyModeWithoutAProxyGivesNone()
        ' Both flags are Shared settings. They are saved here and restored in Finally, so later
        ' tests see them unchanged.
        Dim use_proxy As Boolean = CEnv.UseProxy, use_browser As Boolean = CEnv.UseBrowser
        CEnv.UseProxy = True
        CEnv.UseBrowser = True
        Try
            Dim proxy_url As String = "", proxy_port As String = ""
            ' In browser proxy mode with no proxy in the test environment, GetProxy is expected to
            ' return False. The URL and port it filled in are shown if it does not.
            Assert.False(CProxyManager.GetProxy(proxy_url, proxy_port), proxy_url & ":" & proxy_port)
        Finally
            CEnv.UseProxy = use_proxy
            CEnv.UseBrowser = use_browser
        End Try
    End Sub

    <Fact>
    Public Sub KeySavingReportsAFailedWrite()
        Dim aes As New CAesManaged
        aes.GenerateIV()
        Dim encrypted As Byte() = aes.EncryptStringToBytes("key")
        ' A random name under the temp path that is never created, so writing a key there is
        ' expected to fail.
        Dim missing As String = Path.Combine(Path.GetTempPath(), "dcaes_" & Guid.NewGuid().ToString("N"))
        ' A failed write is reported as False rather than as an exception, which would fail the
        ' test.
        Assert.False(aes.setPrivateKey(encrypted, missing))
        ' The zip path lies inside the same missing folder.
        Assert.False(aes.setPrivateKeyZip(encrypted, Path.Combine(missing, "a.zip")))
    End Sub

End Class
