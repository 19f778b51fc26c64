Imports System.IO
Imports DorviRel
Imports DorviRel.ServiceReference1

''' <summary>
''' 転送登録画面。開いている電子納品の格納・登録者情報（CMediaManageInfo）を入力し、
''' エントリXMLの作成、対象フォルダのZIP化、転送スケジュール（schedule.xml）への追加を行う。
''' </summary>
''' <remarks>転送は常駐プログラム（BraleVio）が schedule.xml に従って行う。</remarks>
Public Class FrmRegister

    ''' <summary>入力項目の最大バイト数（Shift_JIS）</summary>
    Private Const MAX_MANAGE_NUMBER As Integer = 20
    Private Const MAX_STORAGE_PLACE As Integer = 100
    Private Const MAX_STORAGE_MANAGEPOST As Integer = 50
    Private Const MAX_STORAGE_MANAGER As Integer = 50
    Private Const MAX_REGISTRANT_NAME As Integer = 50
    Private Const MAX_REGISTRANT_MAILADDRESS As Integer = 100
    Private Const MAX_REMARK As Integer = 200

    ''' <summary>エントリーメディア管理情報</summary>
    Private m_Info As CMediaManageInfo

    ''' <summary>ZIP化対象フォルダ（進捗をプログレスバーに表示する）</summary>
    Private WithEvents m_ZipFolders As CZipFolders

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="info">登録するエントリーメディア管理情報</param>
    Public Sub New(ByVal info As CMediaManageInfo)
        InitializeComponent()
        ' The info object is only stored here; the Load handler fetches its server data through
        ' Initialize before any field is shown.
        m_Info = info
    End Sub

    ''' <summary>
    ''' 画面表示：サーバのマスタと登録済み情報から初期値を表示する
    ''' </summary>
    Private Sub FrmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mono: the WCF client can post a call's completion to this thread's synchronization context,
        ' which the waiting call blocks, so the call hung until its 1-minute timeout. The look-ups
        ' run without the context (as in BraleVio, which installs none).
        Dim ui_context As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current
        System.Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            ' Initialize fills the master lists and saved values that the rest of this handler
            ' copies into the controls. If it throws, none of the controls are filled.
            m_Info.Initialize()
        Catch ex As Exception
            CLog.WriteMessage(CLog.Level.Error, "サーバから登録情報を取得できませんでした。" & vbCrLf & ex.Message, Me.Text, _
                              MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ' Close is posted through BeginInvoke rather than called directly, so it runs after
            ' the Load handler has returned.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Return
        Finally
            ' The saved context is put back whether the look-up succeeded or threw, so the rest of
            ' the form's code runs with the UI context again.
            System.Threading.SynchronizationContext.SetSynchronizationContext(ui_context)
        End Try

        ' Each control shows the value held by the info object. btnRegister_Click copies them back
        ' the other way before validating.
        lblItemNo.Text = m_Info.ItemNo
        lblWorkName.Text = m_Info.EWorkName
        txtManageNumber.Text = m_Info.ManageNumber
        txtStoragePlace.Text = m_Info.StoragePlace
        txtStorageMPost.Text = m_Info.StorageMPost
        txtStorageManager.Text = m_Info.StorageManager
        txtStorageTerm.Text = m_Info.StorageTerm
        txtRegistrantName.Text = m_Info.RegistrantName
        txtRegistrantEMail.Text = m_Info.RegistrantEMail
        txtRemark.Text = m_Info.Remark

        ' 部所一覧（案件番号の部所コードのものを選択）
        cmbDivision.DisplayMember = "DivisionName"
        ' Every division whose code matches becomes the selection, so if several match, the last
        ' one listed stays selected.
        For Each div As CMediaManageInfo.CDivisionInfo In m_Info.DivisionNameList
            cmbDivision.Items.Add(div)
            If div.DivisionCode = m_Info.DivisionCode Then
                cmbDivision.SelectedItem = div
            End If
        Next
        ' If no code matched, the first division is used. An empty list leaves nothing selected,
        ' and btnRegister_Click then leaves DivisionInfo unchanged.
        If cmbDivision.SelectedIndex < 0 AndAlso cmbDivision.Items.Count > 0 Then
            cmbDivision.SelectedIndex = 0
        End If
        ' The start time defaults to the moment the form opens. It is only read when the
        ' time-specified option is chosen.
        dtpStart.Value = Now
    End Sub

    ''' <summary>
    ''' 即時／時刻指定の切替
    ''' </summary>
    Private Sub rdoTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoTime.CheckedChanged
        ' The picker can be edited only in time-specified mode, because immediate mode ignores it
        ' and passes Now.
        dtpStart.Enabled = rdoTime.Checked
    End Sub

    ''' <summary>
    ''' 登録
    ''' </summary>
    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Input goes back into m_Info first, because CheckInput, MakeXMLFile and the EntryData
        ' built in Register all read m_Info, not the controls.
        m_Info.ManageNumber = txtManageNumber.Text
        m_Info.StoragePlace = txtStoragePlace.Text
        m_Info.StorageMPost = txtStorageMPost.Text
        m_Info.StorageManager = txtStorageManager.Text
        m_Info.StorageTerm = txtStorageTerm.Text
        m_Info.RegistrantName = txtRegistrantName.Text
        m_Info.RegistrantEMail = txtRegistrantEMail.Text
        m_Info.Remark = txtRemark.Text
        If cmbDivision.SelectedItem IsNot Nothing Then
            m_Info.DivisionInfo = CType(cmbDivision.SelectedItem, CMediaManageInfo.CDivisionInfo)
        End If

        ' Both buttons stay disabled while Register runs. The ZIP progress handlers call DoEvents,
        ' so clicks would otherwise be processed mid-registration. Finally re-enables them even if
        ' Register throws.
        btnRegister.Enabled = False
        btnCancel.Enabled = False
        Dim registered As Boolean
        Try
            ' Immediate mode passes the current time. Time-specified mode passes the picker's
            ' value.
            registered = If(rdoNow.Checked, Register(ScheduleItem.EN_TRANS_TYPE.即時, Now), Register(ScheduleItem.EN_TRANS_TYPE.時刻指定, dtpStart.Value))
        Finally
            btnRegister.Enabled = True
            btnCancel.Enabled = True
        End Try
        ' On False, a warning has already been shown and the form stays open with the input kept,
        ' so the user can correct it and retry.
        If Not registered Then
            Return
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' 入力チェック
    ''' </summary>
    ''' <returns>エラーの項目名とメッセージ（エラーなしは ""）</returns>
    Private Function CheckInput() As String
        Dim msg As String = ""
        ' Fields are checked in screen order, and only the first error is reported, because
        ' CheckField does nothing once msg is set.
        CheckField(lblManageNumberTitle.Text, m_Info.ManageNumber, True, MAX_MANAGE_NUMBER, msg)
        CheckField(lblStoragePlaceTitle.Text, m_Info.StoragePlace, True, MAX_STORAGE_PLACE, msg)
        CheckField(lblStorageMPostTitle.Text, m_Info.StorageMPost, True, MAX_STORAGE_MANAGEPOST, msg)
        CheckField(lblStorageManagerTitle.Text, m_Info.StorageManager, True, MAX_STORAGE_MANAGER, msg)
        ' The term check has its own msg = "" guard, so it also stays silent once an earlier field
        ' has failed and keeps the first-error-only order.
        If msg = "" AndAlso Not m_Info.CheckStorageTerm(m_Info.StorageTerm) Then
            msg = "「" & lblStorageTermTitle.Text & "」は1～99の半角数字で入力してください。"
        End If
        CheckField(lblRegistrantNameTitle.Text, m_Info.RegistrantName, True, MAX_REGISTRANT_NAME, msg)
        CheckField(lblRegistrantEMailTitle.Text, m_Info.RegistrantEMail, True, MAX_REGISTRANT_MAILADDRESS, msg)
        ' Remark is optional: an empty value passes, but its length is still limited to
        ' MAX_REMARK.
        CheckField(lblRemarkTitle.Text, m_Info.Remark, False, MAX_REMARK, msg)
        Return msg
    End Function

    ''' <summary>
    ''' 1項目の必須・最大長チェック（先のエラーがあれば何もしない）
    ''' </summary>
    Private Sub CheckField(ByVal title As String, ByVal value As String, ByVal required As Boolean, ByVal maxbyte As Integer, ByRef msg As String)
        ' Once an error is recorded, later fields are skipped, so the caller gets exactly one
        ' message.
        If msg <> "" Then
            Return
        End If
        ' The required check comes first, so an empty required field reports "please enter" rather
        ' than a length error.
        If required AndAlso Not m_Info.CheckRequiredInput(value) Then
            msg = "「" & title & "」を入力してください。"
        ElseIf Not m_Info.CheckMaxLength(value, maxbyte) Then
            ' The full-width count is half the byte limit, using integer division. For example,
            ' maxbyte 50 gives 半角50文字（全角25文字）, and MAX_REMARK 200 gives 全角100文字.
            msg = "「" & title & "」は半角" & maxbyte & "文字（全角" & maxbyte \ 2 & "文字）以内で入力してください。"
        End If
    End Sub

    ''' <summary>
    ''' 転送登録：入力チェック、案件番号チェック、エントリXML作成、ZIP化、スケジュール追加
    ''' </summary>
    ''' <param name="enType">即時／時刻指定</param>
    ''' <param name="dtStart">転送開始時刻</param>
    ''' <returns>True：登録した　False：登録しなかった（理由は表示済み）</returns>
    Public Function Register(ByVal enType As ScheduleItem.EN_TRANS_TYPE, ByVal dtStart As Date) As Boolean
        '入力チェック
        Dim msg As String = CheckInput()
        ' Nothing is written when the input is invalid. The first error found is shown and the
        ' caller keeps the form open.
        If msg <> "" Then
            ShowWarning(msg)
            Return False
        End If

        '案件番号チェック
        m_ZipFolders = New CZipFolders()
        If Not m_ZipFolders.checkItemNo(m_Info.ItemNo) Then
            ShowWarning("案件番号「" & m_Info.ItemNo & "」が正しくありません。（半角数字9桁）")
            Return False
        End If

        '転送中・転送待ちの案件は登録できない
        Dim entry As New EntryData
        entry.AGR_NO = m_Info.ItemNo
        entry.MANAGE_NUMBER = m_Info.ManageNumber
        entry.STORAGE_PLACE = m_Info.StoragePlace
        entry.STORAGE_MANAGEPOST = m_Info.StorageMPost
        entry.STORAGE_MANAGER = m_Info.StorageManager
        entry.STORAGE_TERM = m_Info.StorageTerm
        entry.REGISTRANT_NAME = m_Info.RegistrantName
        entry.REGISTRANT_MAILADDRESS = m_Info.RegistrantEMail
        entry.REMARK = m_Info.Remark
        Dim item As New ScheduleItem(entry, enType, m_Info.EWorkName, dtStart)
        Dim schedule As New ScheduleList
        ' This first Load and Append is a check only. The list is never saved, so a transferring
        ' or waiting item is refused before the XML and ZIP work starts. If Load fails, False is
        ' returned without a warning from this method.
        If Not schedule.Load() OrElse Not CheckAppend(schedule.Append(item)) Then
            Return False
        End If

        'エントリXML作成（納品フォルダ\案件番号\案件番号.xml）
        Directory.CreateDirectory(Path.GetDirectoryName(m_Info.xmlFileName))
        If Not m_Info.MakeXMLFile(m_Info.xmlFileName) Then
            Return False
        End If

        'ZIP化（エントリXMLのフォルダを含めて対象フォルダを取り直す）
        m_ZipFolders = New CZipFolders()
        m_ZipFolders.MakeZipFolder()
        For i As Integer = 0 To m_ZipFolders.Count - 1
            ' ROOT は納品フォルダ直下の xml と dtd のみ（サブフォルダを含めない）
            If Not m_ZipFolders.Zip(m_ZipFolders.zipFileName(i), m_ZipFolders.sourceDirectory(i), m_ZipFolders(i) <> "ROOT") Then
                ShowWarning("「" & m_ZipFolders(i) & "」のZIP化に失敗しました。")
                Return False
            End If
        Next

        'スケジュールに追加（作成中に常駐プログラムが更新した内容を読み直す）
        schedule = New ScheduleList
        ' Append runs again on a freshly loaded list, so a status that changed to transferring or
        ' waiting during the ZIP step is still refused.
        If Not schedule.Load() OrElse Not CheckAppend(schedule.Append(item)) Then
            Return False
        End If
        ' Only this Save writes the schedule file. Every earlier return leaves the schedule as it
        ' was on disk.
        If Not schedule.Save() Then
            ShowWarning("転送スケジュール（schedule.xml）を保存できませんでした。")
            Return False
        End If

        CLog.WriteMessage(CLog.Level.Info, "案件番号「" & m_Info.ItemNo & "」を転送登録しました。", Me.Text, _
                          MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Return True
    End Function

    ''' <summary>
    ''' スケジュール追加の結果を表示する
    ''' </summary>
    ''' <returns>True：追加できた</returns>
    Private Function CheckAppend(ByVal status As ScheduleList.EN_STATUS) As Boolean
        ' Only the transferring and waiting statuses refuse the item. Any other status counts as
        ' added.
        If status = ScheduleList.EN_STATUS.TRANSFERRING Then
            ShowWarning("案件番号「" & m_Info.ItemNo & "」は転送中のため登録できません。")
            Return False
        ElseIf status = ScheduleList.EN_STATUS.WAIT Then
            ShowWarning("案件番号「" & m_Info.ItemNo & "」は転送待ちのため登録できません。")
            Return False
        End If
        Return True
    End Function

    Private Sub ShowWarning(ByVal msg As String)
        CLog.WriteMessage(CLog.Level.Warning, msg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' ZIP化開始：対象フォルダとファイル数
    ''' </summary>
    Private Sub m_ZipFolders_StartZip(ByVal sender As CZipFolders, ByVal iFileCount As Integer, ByVal sTargetFolder As String) Handles m_ZipFolders.StartZip
        ' A zero file count still gives a maximum of 1, so EndZip can fill the bar and
        ' ProcessedZip has a non-zero range.
        pbZip.Maximum = Math.Max(iFileCount, 1)
        pbZip.Value = 0
        lblProgress.Text = sTargetFolder
        ' The ZIP work runs on the UI thread, so DoEvents is what lets the label and bar repaint
        ' between files.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' ZIP化途中経過
    ''' </summary>
    Private Sub m_ZipFolders_ProcessedZip(ByVal sender As CZipFolders, ByVal iCount As Integer, ByVal FileName As String) Handles m_ZipFolders.ProcessedZip
        ' WinForms throws if Value exceeds Maximum, so the count is clamped. For example, with
        ' Maximum 1 from a zero file count, iCount 3 sets Value to 1.
        pbZip.Value = Math.Min(iCount, pbZip.Maximum)
        lblProgress.Text = FileName
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' ZIP化終了
    ''' </summary>
    Private Sub m_ZipFolders_EndZip(ByVal sender As CZipFolders) Handles m_ZipFolders.EndZip
        ' The bar is filled at the end whatever the last processed count was.
        pbZip.Value = pbZip.Maximum
        Application.DoEvents()
    End Sub

End Class
