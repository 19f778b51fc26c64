' Runs as a hidden form that drives a schedule manager with two five-second timers: one refreshes
' the schedule and the other runs transfers while the list has items. The manager's add, start,
' end and error events are shown as balloon tips on NotifyIcon1. Only one schedule window exists
' at a time, and its last size and position are kept for the next time it opens. Both the Exit
' menu and Windows logoff or shutdown check the items' states before letting the program end.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports DorviRel
Imports Microsoft.Win32

Public Class frmMain
	Private WithEvents m_ScheduleManager As New ScheduleManage()
	Private WithEvents m_Timer As System.Windows.Forms.Timer
    Private WithEvents m_TimerTrans As System.Windows.Forms.Timer
	''' <summary>
	''' Holds Nothing while the schedule window is closed; the menu handler uses that to choose
	''' between creating the window and activating it.
	''' </summary>
	Private WithEvents m_fmSchedule As frmSchedule = Nothing			  '転送スケジュール画面
	''' <summary>
	''' m_winsize and m_winpos stay at (0,0) until the schedule window closes for the first time,
	''' and that zero size means there is nothing to restore yet.
	''' </summary>
	Private m_winsize As New Point(0, 0)
	Private m_winpos As New Point(0, 0)
	Private m_TimerLock As Boolean = False

	Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

		' Moves the form far above the visible desktop so it does not appear on screen.
		Me.Top = -1000

		Dim args() As String = Environment.GetCommandLineArgs()
		If args.Length >= 2 Then
			For i As Integer = 1 To args.Length - 1
				' Only the first argument that matches counts. For example, delay=30 sleeps for
				' 30000 ms on the UI thread before the timers start. Four digits at most gives
				' 9999 s, which still fits in an Integer of milliseconds.
				Dim rgx As New Regex("delay=(?<delay_time>\d{1,4})", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
				Dim m As Match = rgx.Match(args(i))
				If m.Success Then
					Call Thread.Sleep(CInt(1000 * CDbl(m.Groups("delay_time").Value)))
					Exit For
				End If
			Next
		End If

		m_Timer = New System.Windows.Forms.Timer()
		m_Timer.Interval = 5000
		m_Timer.Start()

		m_TimerTrans = New System.Windows.Forms.Timer()
		m_TimerTrans.Interval = 5000
		m_TimerTrans.Start()

		AddHandler SystemEvents.SessionEnding, AddressOf SystemEvents_SessionEnding

	End Sub

	Private Sub menuSchedule_Click(sender As Object, e As System.EventArgs) Handles menuSchedule.Click
		If (m_fmSchedule Is Nothing) Then
			m_fmSchedule = New frmSchedule(Me.m_ScheduleManager)
			m_fmSchedule.Show()
			' Restores the saved geometry only when both dimensions are nonzero. It is applied
			' after Show, so the window opens at its default size first.
			If (Not m_winsize.X = 0 And Not m_winsize.Y = 0) Then
				m_fmSchedule.Width = m_winsize.X
				m_fmSchedule.Height = m_winsize.Y
				m_fmSchedule.Location = m_winpos
			End If
		Else
			m_fmSchedule.Activate()
		End If
	End Sub

	Private Sub m_Timer_Tick(sender As Object, e As System.EventArgs) Handles m_Timer.Tick
		m_ScheduleManager.Update()
	End Sub

	Private Sub m_TimerTrans_Tick(sender As Object, e As System.EventArgs) Handles m_TimerTrans.Tick
        ' With an empty list the tick returns early and the timer keeps running.
        If m_ScheduleManager.ScheduleList.Items.Count = 0 Then
            Return
        End If
        ' Stopping the timer and restarting it after Transfer returns means no tick fires during
        ' the transfer, and the next one comes a full 5 s after it ends.
        m_TimerTrans.Stop()
        m_ScheduleManager.Transfer()
        m_TimerTrans.Start()
	End Sub

	Private Sub m_ScheduleManager_AddNewSchedule(sc As ScheduleItem) Handles m_ScheduleManager.AddNewSchedule
		Dim msg As String = "案件番号:" & sc.EntryData.AGR_NO & vbCr & "件名：" & sc.WorkName & vbCr

		' Immediate items show a fixed label instead of a start time.
		If (sc.Type = ScheduleItem.EN_TRANS_TYPE.即時) Then
			msg = msg & "開始時刻：即時転送"
		Else
			msg = msg & "開始時刻：" & sc.ScheduleStartTime.ToString("yyyy/MM/dd HH:mm:ss")
		End If

		NotifyIcon1.ShowBalloonTip(5000, "新しい転送スケジュールが追加されました", msg, ToolTipIcon.Info)
	End Sub

	Private Sub m_ScheduleManager_StartTransfer(sc As ScheduleItem, trans As FileTrans, e As EventTransArgs) Handles m_ScheduleManager.StartTransfer
		NotifyIcon1.ShowBalloonTip(10000, "サーバへ転送開始", "案件番号:" & sc.EntryData.AGR_NO & vbCr & "件名：" & sc.WorkName & vbCr & "の転送を開始しました。", ToolTipIcon.Info)
	End Sub

	Private Sub m_ScheduleManager_EndTransfer(sc As ScheduleItem, trans As FileTrans, e As EventTransArgs) Handles m_ScheduleManager.EndTransfer
		NotifyIcon1.ShowBalloonTip(10000, "サーバへ転送完了", "案件番号:" & sc.EntryData.AGR_NO & vbCr & "件名：" & sc.WorkName & vbCr & "の転送を完了しました。", ToolTipIcon.Info)
	End Sub

	Private Sub m_ScheduleManager_ErrorTransfer(sc As ScheduleItem, trans As FileTrans, e As EventTransArgs) Handles m_ScheduleManager.ErrorTransfer
		NotifyIcon1.ShowBalloonTip(10000, "転送エラー", "案件番号:" & sc.EntryData.AGR_NO & vbCr & "件名：" & sc.WorkName & vbCr & "の転送に失敗しました。", ToolTipIcon.Error)
	End Sub

	Private Sub SystemEvents_SessionEnding(ByVal sender As System.Object, ByVal e As Microsoft.Win32.SessionEndingEventArgs)
		Dim msg As String = ""
		' For any other reason msg stays empty, so the balloon title is only "を中止しました".
		Select Case (e.Reason)
			Case SessionEndReasons.Logoff
				msg = "ログオフ"
			Case SessionEndReasons.SystemShutdown
				msg = "シャットダウン"
		End Select

		For Each schedule As ScheduleItem In m_ScheduleManager.ScheduleList.Items
			If schedule.Status = ScheduleItem.EN_TRANS_STATUS.実行中 Or _
			schedule.Status = ScheduleItem.EN_TRANS_STATUS.転送待ち Or _
			schedule.Status = ScheduleItem.EN_TRANS_STATUS.未転送 Then
				' Logoff or shutdown is refused while any item is 実行中, 転送待ち or
				' 未転送. Failed items do not block it.
				e.Cancel = True
				' Returns at the first blocking item, so only one balloon is shown however many
				' items match.
				NotifyIcon1.ShowBalloonTip(90000, msg & "を中止しました", "電子成果品の転送がスケジュールされています。" & vbCr & msg & "を行う場合、本システムを終了してください。", ToolTipIcon.Info)
				Return
			End If
		Next
	End Sub

	Private Sub m_fmSchedule_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles m_fmSchedule.FormClosing
		m_winsize.X = m_fmSchedule.Width
		m_winsize.Y = m_fmSchedule.Height
		m_winpos.X = m_fmSchedule.Location.X
		m_winpos.Y = m_fmSchedule.Location.Y
		' Clearing the field lets the next menu click create a new window.
		Me.m_fmSchedule = Nothing
	End Sub

	Private Sub menuExit_Click(sender As Object, e As System.EventArgs) Handles menuExit.Click
		' An item that is still transferring blocks exit outright. The schedule window is brought
		' up so the user can see it.
		If (Not Me.m_ScheduleManager.GetTransferringItem() Is Nothing) Then
			Me.menuSchedule_Click(sender, e)
			MsgBox("現在電子成果品の転送中です。" & vbCr & "転送完了後に再度操作してください。", MsgBoxStyle.Information, "終了できません")
			Exit Sub
		End If

		' Items that are 転送待ち or 未転送 only ask for confirmation, and any answer other than Yes
		' cancels the exit.
		Dim hasSchedule As Boolean = False
		For Each sc As ScheduleItem In m_ScheduleManager.ScheduleList.Items
			'転送スケジュールの有無を確認(転送失敗は無視)
			If (sc.Status = ScheduleItem.EN_TRANS_STATUS.転送待ち Or sc.Status = ScheduleItem.EN_TRANS_STATUS.未転送) Then
				hasSchedule = True
			End If
		Next
		If (hasSchedule) Then
			Me.menuSchedule_Click(sender, e)
			If MsgBox("電子成果品の転送がスケジュールされています。" & vbCr & "終了してもよろしいですか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "終了確認") <> MsgBoxResult.Yes Then
				Exit Sub
			End If
		End If
		Me.Close()
	End Sub
End Class
