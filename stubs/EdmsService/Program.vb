' Stand-in for the EdmsService server: starts StubService on the address in EdmsService.exe.config
' and serves until the process is ended.
Imports System.Configuration
Imports System.IO

Module Program
    Sub Main()
        Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim address As String = ConfigurationManager.AppSettings("Address")
        Dim store As String = Path.Combine(baseDir, ConfigurationManager.AppSettings("StoreFolder"))
        Dim master As String = Path.Combine(baseDir, ConfigurationManager.AppSettings("MasterFile"))
        Dim host As System.ServiceModel.ServiceHost = StubService.Open(address, store, master)
        Console.WriteLine("EdmsService stand-in listening on " & address & ", store " & store)
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
