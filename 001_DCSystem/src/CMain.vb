Imports DorviRel

Public Module CMain

    Public Property MForm As FrmMain = Nothing
    <STAThread>
    Public Sub Main()
        ' The count includes this process, so more than one means another copy with the same
        ' process name is running.
        ' Under Mono another copy is listed under the runtime's name (mono-sgen), with the program in its command line.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length + Process.GetProcessesByName("mono-sgen").Count(Function(p) IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(Process.GetCurrentProcess.ProcessName & ".exe")) > 1 Then
            MessageBox.Show("同じシステムが既に起動中です", "多重起動禁止")
            Return
        End If
        CLog.Init("Ver " & My.Application.Info.Version.ToString, CEnv.LogFileFullname)
        CLog.WriteLine(CLog.Level.Debug, "start")
        CExternalMessage.Load()
        CExternalMessage.Dump("dump_Msg.txt")
        CVersionManager.IsLatestVersion(CUtility.GetInnerVersion, False)
        MForm = New FrmMain()
        CCheckItemManager.Init()
        ' Blocks until the main form closes.
        Application.Run(MForm)
        MForm = Nothing
        CLog.WriteLine(CLog.Level.Debug, "finish")
        CLog.Close()
    End Sub

End Module
