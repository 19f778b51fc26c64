''' <summary>
''' Shows one CtlSchedule row for each item of the ScheduleManage passed to the constructor, and
''' rebuilds the rows on load, on the redraw menu command and whenever the manager raises
''' AddNewSchedule. ReDraw first asks the manager to Update and closes the form if that fails, then
''' pairs each schedule item with the FileTrans entry keyed by its AGR_NO. A row raising Delete is
''' removed from the panel and the count label is refreshed.
''' </summary>
Public Class frmSchedule
    Private WithEvents m_ScheduleManager As ScheduleManage
    Public Sub New(ByVal scm As ScheduleManage)

        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        m_ScheduleManager = scm
    End Sub

    Private Sub frmSchedule_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ReDraw()
    End Sub

    Private Sub ReDraw()
        ' On failure the form shows a message and closes before any existing rows are touched.
        If Not m_ScheduleManager.Update() Then
            MsgBox("スケジュール情報の取得に失敗しました。", MsgBoxStyle.Information, "読み込みエラー")
            Me.Close()
            Exit Sub
        End If
        ' Handlers are detached before each row is disposed, so discarded rows keep no link back
        ' to this form.
        For Each ctl As CtlSchedule In pnlFrame.Controls.Cast(Of CtlSchedule).ToArray()
            RemoveHandler ctl.Delete, AddressOf Delete
            ctl.Dispose()
        Next
        pnlFrame.Controls.Clear()
        For Each sc As DorviRel.ScheduleItem In m_ScheduleManager.ScheduleList.Items
            Dim ft As FileTrans = m_ScheduleManager.TransFuncList(sc.EntryData.AGR_NO)
            Dim ctl As New CtlSchedule
            Call ctl.Init(m_ScheduleManager, sc, ft)
            ctl.Dock = DockStyle.Top
            pnlFrame.Controls.Add(ctl)
            AddHandler ctl.Delete, AddressOf Delete
        Next
        UpdateHeader()
    End Sub

    Private Sub UpdateHeader()
        ' The count comes from the manager's schedule list, not from the rows in the panel.
        If (m_ScheduleManager.ScheduleList.Items.Count = 0) Then
            lblInfo.Text = "電子成果品の転送はスケジュールされていません。"
        Else
            lblInfo.Text = (m_ScheduleManager.ScheduleList.Items.Count) & "件のスケジュールが見つかりました。"
        End If
    End Sub
    Private Sub btnEnter_Click(sender As System.Object, e As System.EventArgs) Handles btnEnter.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Only the row control is removed here; the header count still reads the manager's list, so it
    ''' changes only when that list has changed.
    ''' </summary>
    Private Sub Delete(sender As CtlSchedule)
        RemoveHandler sender.Delete, AddressOf Delete
        pnlFrame.Controls.Remove(sender)
        UpdateHeader()
    End Sub
    ''' <summary>
    ''' スケジュール追加イベント
    ''' </summary>
    ''' <param name="sc"></param>
    ''' <remarks></remarks>
    Private Sub m_ScheduleManager_AddNewSchedule(sc As DorviRel.ScheduleItem) Handles m_ScheduleManager.AddNewSchedule
        ReDraw()
    End Sub

    Private Sub menuReDraw_Click(sender As System.Object, e As System.EventArgs) Handles menuReDraw.Click
        ReDraw()
    End Sub
End Class
