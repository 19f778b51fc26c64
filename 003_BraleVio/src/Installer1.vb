Imports System.Configuration.Install
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Threading

<RunInstaller(True)> Public Class Installer1
    Inherits System.Configuration.Install.Installer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Must match the executable's process name, since GetProcess looks up running processes by
    ''' this name.
    ''' </summary>
    Private Const S_PROCESS_NAME As String = "BraleVio"
    ''' <summary>
    ''' Name of the value written under the machine-wide Run key; AfterUninstall deletes the value
    ''' by this same name, so both uses must stay equal.
    ''' </summary>
    Private Const S_SOURCE As String = "BraleVio"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは、コンポーネント デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub Installer1_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
        Dim sExePath As String = ""
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            ' The "dir" parameter comes from the installer context; doubled backslashes are
            ' collapsed and a trailing one is added, so "C:\\App" becomes "C:\App\" and the path
            ' becomes "C:\App\BraleVio.exe".
            Dim sDir As String = Context.Parameters("dir").Replace("\\", "\")
            If Microsoft.VisualBasic.Right(sDir, 1) <> "\" Then
                sDir = sDir & "\"
            End If
            sExePath = sDir & "BraleVio.exe"
            ' The startup command passes the argument delay=120 after the executable path.
            key.SetValue(S_SOURCE, sExePath & " delay=120")
        End Using

        Dim sAppData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SCOPE", "Dc_System4")
        Directory.CreateDirectory(sAppData)
        ' SetACL changes the rights on the parent folder, ProgramData\SCOPE, and its inheritable
        ' rule carries down into Dc_System4.
        SetACL(sAppData)

        ' The program is started only when no process named BraleVio is already running; sExePath
        ' was set inside the Using block above.
        If Not Me.GetProcess Is Nothing Then
            Exit Sub
        Else
            System.Diagnostics.Process.Start(sExePath)
        End If
    End Sub

    Private Sub Installer1_BeforeUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeUninstall
        ' Only the first matching process returned by GetProcess is killed.
        Dim p As Process = Me.GetProcess()
        If Not p Is Nothing Then
            p.Kill()
        End If
    End Sub
    ''' <summary>
    ''' Returns the first process whose name equals S_PROCESS_NAME, or Nothing when none is running.
    ''' </summary>
    Private Function GetProcess() As Process
        Dim ps As Process() = Process.GetProcessesByName(S_PROCESS_NAME)
        For Each p As Process In ps
            Try
                Return p
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function


    Private Sub Installer1_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterUninstall
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
        key.DeleteValue(S_SOURCE)
        key.Close()

        ' Deletes the data folder recursively, with everything in it; the SCOPE parent folder
        ' stays in place.
        IO.Directory.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SCOPE", "Dc_System4"), True)
    End Sub

    Public Sub SetACL(sDataFolder As String)
        Dim sTarget As String
        Dim security As DirectorySecurity
        Dim everyone As SecurityIdentifier

        ' This policy makes Thread.CurrentPrincipal a WindowsPrincipal, which the CType on the
        ' next line relies on.
        AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)
        ' Without the administrator role the method returns silently and leaves the folder rights
        ' unchanged.
        If CType(Thread.CurrentPrincipal, WindowsPrincipal).IsInRole(WindowsBuiltInRole.Administrator) = False Then
            Exit Sub
        End If

        sTarget = Path.GetDirectoryName(sDataFolder)
        ' WorldSid is the Everyone group.
        everyone = New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)
        security = Directory.GetAccessControl(sTarget)
        ' Grants Everyone Modify plus Synchronize, inherited by subfolders and files, so users who
        ' are not administrators can write the shared data.
        security.AddAccessRule(New FileSystemAccessRule(everyone, FileSystemRights.Modify Or FileSystemRights.Synchronize, _
                                                        InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                                                        PropagationFlags.None, AccessControlType.Allow))
        Directory.SetAccessControl(sTarget, security)
    End Sub

End Class
