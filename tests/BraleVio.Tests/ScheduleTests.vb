Imports System.IO
Imports BraleVio
Imports DorviRel
Imports DorviRel.ServiceReference1
Imports EdmsServiceStub
Imports Xunit
Imports St = DorviRel.ScheduleItem.EN_TRANS_STATUS
Imports Ty = DorviRel.ScheduleItem.EN_TRANS_TYPE

''' <summary>
''' ScheduleManage and FileTrans against schedule.xml in a temporary ProgramDataPath. One class, so
''' the tests that share CEnv.ProgramDataPath do not run at the same time.
''' </summary>
Public Class ScheduleTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder under the temp
    ''' path.
    ''' </summary>
    Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "BraleVioTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_Dir)
        ' CEnv.ProgramDataPath is shared state, so it must be set here, before any ScheduleList or
        ' ScheduleManage in the test reads or writes schedule.xml.
        CEnv.ProgramDataPath = m_Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Only an IOException, such as a file still open, is swallowed; any other exception
            ' still fails the test.
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Only AGR_NO is set on the EntryData; the status is set after construction, so it replaces
    ''' whatever the constructor chose.
    ''' </summary>
    Private Shared Function Item(agr As String, type As Ty, status As St, start As Date) As ScheduleItem
        Dim sc As New ScheduleItem(New EntryData With {.AGR_NO = agr}, type, "件名" & agr, start)
        sc.Status = status
        Return sc
    End Function

    Private Shared Sub SaveSchedule(ParamArray items() As ScheduleItem)
        Dim list As New ScheduleList
        list.Items.AddRange(items)
        ' The save must succeed before the manager reads the file, or the later asserts would test
        ' an empty schedule.
        Assert.True(list.Save())
    End Sub

    <Fact>
    Public Sub Update_StartsImmediateQueuesSecondAndFailsLateAndInterrupted()
        ' D was running when the list was saved, A and B are immediate, and C was due five minutes
        ' ago; only the first immediate item is expected to start.
        SaveSchedule(Item("D", Ty.時刻指定, St.実行中, Now),
                     Item("A", Ty.即時, St.未転送, Now.AddHours(1)),
                     Item("B", Ty.即時, St.未転送, Now.AddHours(1)),
                     Item("C", Ty.時刻指定, St.未転送, Now.AddMinutes(-5)))
        ' The manager gets no list passed in; the saved schedule.xml is its only input.
        Dim scm As New ScheduleManage
        Assert.True(scm.Update())

        Dim list As ScheduleList = scm.ScheduleList
        Assert.Equal(St.転送失敗, list.FindItem("D").Status)
        Assert.Equal("前回の転送中にシステムが終了しました", list.FindItem("D").ErrorTitle)
        Assert.Equal(St.実行中, list.FindItem("A").Status)
        Assert.Equal(St.転送待ち, list.FindItem("B").Status)
        Assert.Equal(St.転送失敗, list.FindItem("C").Status)
        Assert.Equal("予定時刻に転送を開始できませんでした", list.FindItem("C").ErrorTitle)
        ' The statuses were saved to schedule.xml.
        Dim reloaded As New ScheduleList
        ' Reloading from disk shows that Update saved the new statuses, not just changed them in
        ' memory.
        Assert.True(reloaded.Load())
        Assert.Equal(St.転送待ち, reloaded.FindItem("B").Status)
    End Sub

    <Fact>
    Public Sub Update_StartsItemLessThanAMinuteLateAcrossAMinuteBoundary()
        ' In the last ten seconds of a minute the test waits 11 s, so the minute cannot roll over
        ' between building start and calling Update; for example, at 12:00:55 it resumes at about
        ' 12:01:06.
        If Now.Second >= 50 Then Threading.Thread.Sleep(11000)
        ' One second before the current minute began: under a minute late, one minute boundary crossed.
        Dim start As Date = Now.Date.AddHours(Now.Hour).AddMinutes(Now.Minute).AddSeconds(-1)
        SaveSchedule(Item("E", Ty.時刻指定, St.未転送, start))
        Dim scm As New ScheduleManage
        Assert.True(scm.Update())
        Assert.Equal(St.実行中, scm.ScheduleList.FindItem("E").Status)
    End Sub

    <Fact>
    Public Sub Transfer_UploadsWorkFolderToServerAndRemovesItem()
        ' VB array bounds are inclusive, so this is 300001 bytes; seed 3 makes the content the
        ' same on every run.
        Dim data(300000) As Byte
        Call New Random(3).NextBytes(data)
        ' The work folder, named by the AGR_NO under ProgramDataPath, holds the zip that the
        ' transfer sends.
        Directory.CreateDirectory(Path.Combine(m_Dir, "123456789"))
        File.WriteAllBytes(Path.Combine(m_Dir, "123456789", "123456789.zip"), data)
        SaveSchedule(Item("123456789", Ty.即時, St.未転送, Now))

        Dim store As String = Path.Combine(m_Dir, "store")
        ' The stub runs in this process, so it must be open before Transfer and closed in Finally,
        ' which frees the port for later runs.
        Dim host As System.ServiceModel.ServiceHost = StubService.Open("http://127.0.0.1:18733/EdmsService", store, "")
        Try
            Dim scm As New ScheduleManage
            Assert.True(scm.Update())
            Assert.True(scm.Transfer())

            ' A finished transfer removes the item, the stored bytes match the source, and the
            ' stub's EndUpload has written 123456789.xml.
            Assert.Empty(scm.ScheduleList.Items)
            Assert.Equal(data, File.ReadAllBytes(Path.Combine(store, "123456789", "123456789.zip")))
            Assert.True(File.Exists(Path.Combine(store, "123456789.xml")))
        Finally
            host.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Upload_MissingWorkFolder_RaisesErrorTransfer()
        ' No work folder exists for 987654321, so Upload is expected to fail; the handler keeps
        ' the message so the test can check it names the AGR_NO.
        Dim ft As New FileTrans("987654321")
        Dim msg As String = Nothing
        AddHandler ft.ErrorTransfer, Sub(s, e) msg = e.Message

        Assert.False(ft.Upload(New ScheduleManage))
        Assert.Contains("987654321", msg)
    End Sub
End Class
