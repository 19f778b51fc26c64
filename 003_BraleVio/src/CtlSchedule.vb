' A Windows Forms user control that shows one scheduled transfer item: its agreement number, work
' name, start time and status, coloured by status, with buttons to delete the item, change its
' start time or view its error. Init binds a ScheduleManage, the schedule item and a FileTrans.
' Change events from the item redraw the row. Transfer events from FileTrans drive the progress
' bar and the file-count label. Deleting removes the item from the manager's list, removes its
' data folder, saves the list and raises Delete so the owner can drop the control.
Imports System.IO

Public Class CtlSchedule

    '###################################################################################
    'イベント
    '###################################################################################
    Public Event Delete(ByVal sender As CtlSchedule)

    '###################################################################################
    'クラス変数
    '###################################################################################
    Private m_scm As ScheduleManage
    ''' <summary>
    ''' Assigning this WithEvents field in Init attaches the ChangeStatus and
    ''' ChangeScheduleStartTime handlers below, and reassigning it detaches them from the previous
    ''' item.
    ''' </summary>
    Private WithEvents m_Schedule As DorviRel.ScheduleItem
    ''' <summary>
    ''' As with m_Schedule, the start, progress and end events of this object drive the progress
    ''' widgets, and they arrive only after Init has set it.
    ''' </summary>
    Private WithEvents m_Trans As FileTrans

    Public Sub New()
        InitializeComponent()
    End Sub

    '###################################################################################
    'プロパティ
    '###################################################################################
    Public ReadOnly Property Schedule()
        Get
            Return m_Schedule
        End Get
    End Property

    Public ReadOnly Property Trans()
        Get
            Return m_Trans
        End Get
    End Property

    '###################################################################################
    'イベント
    '###################################################################################
    Public Sub Init(ByVal scm As ScheduleManage, ByVal sc As DorviRel.ScheduleItem, ByVal ft As FileTrans)
        ' Init must run before the control is used, because ReDraw and the button handlers
        ' dereference these fields without a null check.
        m_scm = scm
        m_Schedule = sc
        m_Trans = ft

        ReDraw()
    End Sub

    '再描画処理
    Private Sub ReDraw()
        lblAgrNo.Text = m_Schedule.EntryData.AGR_NO
        lblWorkName.Text = m_Schedule.WorkName

        dtScheduleStartTime.Value = m_Schedule.ScheduleStartTime
        lblStatus.Text = m_Schedule.Status.ToString

        ' Defaults are restored first, so a button disabled or shown for an earlier status does
        ' not stay that way after a status change. Each case below overrides only what differs.
        btnDelete.Enabled = True
        btnDtEdit.Enabled = True
        btnError.Visible = False
        Select Case m_Schedule.Status
            Case DorviRel.ScheduleItem.EN_TRANS_STATUS.未転送
                lblStatus.ColorType = ALabel.EN_COLORTYPE.灰色
                lblStatusDetail.Text = "転送開始時刻を待っています"

            ' While the transfer runs, deleting and editing the start time are blocked.
            Case DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中
                lblStatus.ColorType = ALabel.EN_COLORTYPE.青
                lblStatusDetail.Text = "電子成果品をサーバへ転送しています"
                btnDelete.Enabled = False
                btnDtEdit.Enabled = False

            Case DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち
                lblStatus.ColorType = ALabel.EN_COLORTYPE.黄色
                lblStatusDetail.Text = "他の転送が完了するのを待っています"

            Case DorviRel.ScheduleItem.EN_TRANS_STATUS.転送失敗
                lblStatus.ColorType = ALabel.EN_COLORTYPE.赤
                lblStatusDetail.Text = m_Schedule.ErrorTitle

                'メッセージがある場合、確認ボタンを表示
                If m_Schedule.ErrorMsg <> "" Then
                    btnError.Visible = True
                End If
            Case DorviRel.ScheduleItem.EN_TRANS_STATUS.転送済
                lblStatus.ColorType = ALabel.EN_COLORTYPE.灰色
                lblStatusDetail.Text = "転送は" + m_Schedule.EndTime.ToString("yyyy/MM/dd HH:mm:ss") + "に完了しました。"
                ' Finished items can still be deleted, but their start time is locked.
                btnDtEdit.Enabled = False

        End Select


    End Sub

    Private Sub CtlSchedule_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'ボーダーを描画する
        Dim p As New System.Drawing.Pen(Color.DarkGray, 1)
        ' The rectangle starts on the last pixel row, so only its top side falls inside the
        ' control and appears as a one-pixel line along the bottom edge.
        e.Graphics.DrawRectangle(p, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
        p.Dispose()
    End Sub

    '子スケジュールの状態が変わったタイミングで親ステータス再描画イベントを呼び出す
    Private Sub m_Schedule_ChangeStatus(ByVal Sender As DorviRel.ScheduleItem, ByVal e As System.EventArgs) Handles m_Schedule.ChangeScheduleStartTime, m_Schedule.ChangeStatus
        ' Both a start-time change and a status change rebuild the whole display, since either can
        ' alter labels and button states.
        ReDraw()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        '進行中のものは削除できない
        If m_Schedule.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送失敗 Or m_Schedule.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち Or m_Schedule.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.未転送 Then
            Dim strMsg As String = "案件番号：{0}" + vbNewLine + "案件名：{1}" + vbNewLine + "この電子成果品は転送されていません。削除してもよろしいですか？"
            If DorviRel.CLog.WriteMessage(DorviRel.CLog.Level.QUESTION, String.Format(strMsg, m_Schedule.EntryData.AGR_NO, m_Schedule.WorkName), "削除確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                Return
            End If
        End If

        ' The item leaves the list first, then its folder is removed recursively, then the list is
        ' saved. If the folder delete throws, the save and the Delete event are skipped.
        m_scm.ScheduleList.Items.Remove(m_Schedule)

        'フォルダが存在する場合、削除
        Dim strTarPath As String = Path.Combine(DorviRel.CEnv.ProgramDataPath, m_Schedule.EntryData.AGR_NO)
        If Directory.Exists(strTarPath) Then
            Directory.Delete(strTarPath, True)
        End If

        m_scm.ScheduleList.Save()

        ' This is raised last, so the owner can remove this control once the data side is
        ' finished.
        RaiseEvent Delete(Me)
    End Sub

    '###################################################################################
    'ファイル転送処理
    '###################################################################################
    Private Sub SetVisibleProgBar(ByVal bVisible As Boolean)
        lblProgBar.Visible = bVisible
        lblPrgTotalCount.Visible = bVisible
        prgBar.Visible = bVisible
    End Sub

    'ファイル転送前
    Private Sub m_Trans_StartTransfer(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.StartTransfer
        ' The bar is reset and the label shows Size/TotalSize, e.g. 総ファイル(0/12). Refresh repaints
        ' the label immediately instead of waiting for the message loop.
        prgBar.Value = 0
        SetVisibleProgBar(True)
        lblPrgTotalCount.Text = "総ファイル(" & e.Size & "/" & e.TotalSize & ")"
        lblPrgTotalCount.Refresh()
    End Sub

    '転送中
    Private Sub m_Trans_Transferring(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.Transferring
        SetVisibleProgBar(True)
        lblPrgTotalCount.Text = "総ファイル(" & e.Size & "/" & e.TotalSize & ")"
        lblPrgTotalCount.Refresh()
    End Sub

    '転送完了
    Private Sub m_Trans_EndTransfer(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.EndTransfer
        prgBar.Value = 0
        ' The bar and both labels are hidden when the whole transfer ends.
        SetVisibleProgBar(False)
    End Sub

    'アップロード前
    Private Sub m_Trans_StartUpload(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.StartUpload
        ' Upload progress is a percentage, so the bar's range is fixed at 0 to 100 here and again
        ' on every update.
        SetVisibleProgBar(True)
        prgBar.Value = 0
        prgBar.Maximum = 100
    End Sub

    'アップロード中
    Private Sub m_Trans_Uploading(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.Uploading
        SetVisibleProgBar(True)
        prgBar.Maximum = 100
        ' With a zero TotalSize, the bar and label keep their previous values. "/" is floating
        ' division and CInt rounds, so Size 2 of TotalSize 3 gives 66.67 and shows 67%.
        If e.TotalSize <> 0 Then
            prgBar.Value = CInt(e.Size / e.TotalSize * 100)
            lblProgBar.Text = "進捗(" + CInt(e.Size / e.TotalSize * 100).ToString + "%)"
        End If
        lblProgBar.Refresh()
    End Sub

    'アップロード完了
    Private Sub m_Trans_EndUpload(ByVal sender As Object, ByVal e As EventTransArgs) Handles m_Trans.EndUpload
        ' Only the value resets here; visibility is left to EndTransfer.
        prgBar.Value = 0
    End Sub


    Private Sub btnDtEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDtEdit.Click
        ' The button toggles: the first click unlocks the picker and relabels the button as 決定,
        ' and the second click commits the change.
        If dtScheduleStartTime.Enabled = False Then
            dtScheduleStartTime.Enabled = True
            btnDtEdit.Text = "決定"
            Return
        End If

        ' An unchanged time skips the question and the save, and just relocks the picker.
        If dtScheduleStartTime.Value <> m_Schedule.ScheduleStartTime Then
            '問い合わせ
            If DorviRel.CLog.WriteMessage(DorviRel.CLog.Level.INFO, "開始予定時刻の変更を行います。" + vbNewLine + "よろしいですか？", _
                                          "開始時刻設定", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                ' A declined confirmation returns here and leaves the picker unlocked, with the
                ' button still labelled 決定.
                Return
            End If

            m_Schedule.ScheduleStartTime = dtScheduleStartTime.Value
            ' A future time resets the item to a timed, not-yet-transferred schedule and clears
            ' any earlier error, so a failed item can be rescheduled. A past time only stores the
            ' new value, leaving type and status unchanged.
            If m_Schedule.ScheduleStartTime > Now Then
                m_Schedule.Type = DorviRel.ScheduleItem.EN_TRANS_TYPE.時刻指定
                m_Schedule.ErrorMsg = ""
                m_Schedule.ErrorTitle = ""
                m_Schedule.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.未転送
            End If
            ' The list is saved in both branches, so the new start time persists.
            m_scm.ScheduleList.Save()
        End If

        dtScheduleStartTime.Enabled = False
        btnDtEdit.Text = "変更"
    End Sub

    Private Sub btnError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnError.Click
        Dim dlg As New frmError(m_Schedule)
        dlg.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so the form is disposed here.
        dlg.Dispose()
    End Sub
End Class
