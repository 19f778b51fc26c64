<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRegister
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblItemNoTitle = New System.Windows.Forms.Label
        Me.lblItemNo = New System.Windows.Forms.Label
        Me.lblWorkNameTitle = New System.Windows.Forms.Label
        Me.lblWorkName = New System.Windows.Forms.Label
        Me.lblManageNumberTitle = New System.Windows.Forms.Label
        Me.txtManageNumber = New System.Windows.Forms.TextBox
        Me.lblStoragePlaceTitle = New System.Windows.Forms.Label
        Me.txtStoragePlace = New System.Windows.Forms.TextBox
        Me.lblStorageMPostTitle = New System.Windows.Forms.Label
        Me.txtStorageMPost = New System.Windows.Forms.TextBox
        Me.lblStorageManagerTitle = New System.Windows.Forms.Label
        Me.txtStorageManager = New System.Windows.Forms.TextBox
        Me.lblStorageTermTitle = New System.Windows.Forms.Label
        Me.txtStorageTerm = New System.Windows.Forms.TextBox
        Me.lblDivisionTitle = New System.Windows.Forms.Label
        Me.cmbDivision = New System.Windows.Forms.ComboBox
        Me.lblRegistrantNameTitle = New System.Windows.Forms.Label
        Me.txtRegistrantName = New System.Windows.Forms.TextBox
        Me.lblRegistrantEMailTitle = New System.Windows.Forms.Label
        Me.txtRegistrantEMail = New System.Windows.Forms.TextBox
        Me.lblRemarkTitle = New System.Windows.Forms.Label
        Me.txtRemark = New System.Windows.Forms.TextBox
        Me.grpStart = New System.Windows.Forms.GroupBox
        Me.rdoNow = New System.Windows.Forms.RadioButton
        Me.rdoTime = New System.Windows.Forms.RadioButton
        Me.dtpStart = New System.Windows.Forms.DateTimePicker
        Me.lblProgress = New System.Windows.Forms.Label
        Me.pbZip = New System.Windows.Forms.ProgressBar
        Me.btnRegister = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.grpStart.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblItemNoTitle
        '
        Me.lblItemNoTitle.AutoSize = True
        Me.lblItemNoTitle.Location = New System.Drawing.Point(12, 15)
        Me.lblItemNoTitle.Name = "lblItemNoTitle"
        Me.lblItemNoTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblItemNoTitle.TabIndex = 0
        Me.lblItemNoTitle.Text = "案件番号"
        '
        'lblItemNo
        '
        Me.lblItemNo.AutoSize = True
        Me.lblItemNo.Location = New System.Drawing.Point(130, 15)
        Me.lblItemNo.Name = "lblItemNo"
        Me.lblItemNo.Size = New System.Drawing.Size(330, 12)
        Me.lblItemNo.TabIndex = 1
        '
        'lblWorkNameTitle
        '
        Me.lblWorkNameTitle.AutoSize = True
        Me.lblWorkNameTitle.Location = New System.Drawing.Point(12, 41)
        Me.lblWorkNameTitle.Name = "lblWorkNameTitle"
        Me.lblWorkNameTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblWorkNameTitle.TabIndex = 2
        Me.lblWorkNameTitle.Text = "件名"
        '
        'lblWorkName
        '
        Me.lblWorkName.AutoSize = True
        Me.lblWorkName.Location = New System.Drawing.Point(130, 41)
        Me.lblWorkName.Name = "lblWorkName"
        Me.lblWorkName.Size = New System.Drawing.Size(330, 12)
        Me.lblWorkName.TabIndex = 3
        '
        'lblManageNumberTitle
        '
        Me.lblManageNumberTitle.AutoSize = True
        Me.lblManageNumberTitle.Location = New System.Drawing.Point(12, 67)
        Me.lblManageNumberTitle.Name = "lblManageNumberTitle"
        Me.lblManageNumberTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblManageNumberTitle.TabIndex = 4
        Me.lblManageNumberTitle.Text = "管理番号"
        '
        'txtManageNumber
        '
        Me.txtManageNumber.Location = New System.Drawing.Point(130, 64)
        Me.txtManageNumber.Name = "txtManageNumber"
        Me.txtManageNumber.Size = New System.Drawing.Size(330, 19)
        Me.txtManageNumber.TabIndex = 5
        '
        'lblStoragePlaceTitle
        '
        Me.lblStoragePlaceTitle.AutoSize = True
        Me.lblStoragePlaceTitle.Location = New System.Drawing.Point(12, 93)
        Me.lblStoragePlaceTitle.Name = "lblStoragePlaceTitle"
        Me.lblStoragePlaceTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblStoragePlaceTitle.TabIndex = 6
        Me.lblStoragePlaceTitle.Text = "保管場所"
        '
        'txtStoragePlace
        '
        Me.txtStoragePlace.Location = New System.Drawing.Point(130, 90)
        Me.txtStoragePlace.Name = "txtStoragePlace"
        Me.txtStoragePlace.Size = New System.Drawing.Size(330, 19)
        Me.txtStoragePlace.TabIndex = 7
        '
        'lblStorageMPostTitle
        '
        Me.lblStorageMPostTitle.AutoSize = True
        Me.lblStorageMPostTitle.Location = New System.Drawing.Point(12, 119)
        Me.lblStorageMPostTitle.Name = "lblStorageMPostTitle"
        Me.lblStorageMPostTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblStorageMPostTitle.TabIndex = 8
        Me.lblStorageMPostTitle.Text = "保管責任者役職"
        '
        'txtStorageMPost
        '
        Me.txtStorageMPost.Location = New System.Drawing.Point(130, 116)
        Me.txtStorageMPost.Name = "txtStorageMPost"
        Me.txtStorageMPost.Size = New System.Drawing.Size(330, 19)
        Me.txtStorageMPost.TabIndex = 9
        '
        'lblStorageManagerTitle
        '
        Me.lblStorageManagerTitle.AutoSize = True
        Me.lblStorageManagerTitle.Location = New System.Drawing.Point(12, 145)
        Me.lblStorageManagerTitle.Name = "lblStorageManagerTitle"
        Me.lblStorageManagerTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblStorageManagerTitle.TabIndex = 10
        Me.lblStorageManagerTitle.Text = "保管責任者"
        '
        'txtStorageManager
        '
        Me.txtStorageManager.Location = New System.Drawing.Point(130, 142)
        Me.txtStorageManager.Name = "txtStorageManager"
        Me.txtStorageManager.Size = New System.Drawing.Size(330, 19)
        Me.txtStorageManager.TabIndex = 11
        '
        'lblStorageTermTitle
        '
        Me.lblStorageTermTitle.AutoSize = True
        Me.lblStorageTermTitle.Location = New System.Drawing.Point(12, 171)
        Me.lblStorageTermTitle.Name = "lblStorageTermTitle"
        Me.lblStorageTermTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblStorageTermTitle.TabIndex = 12
        Me.lblStorageTermTitle.Text = "格納期間（年）"
        '
        'txtStorageTerm
        '
        Me.txtStorageTerm.Location = New System.Drawing.Point(130, 168)
        Me.txtStorageTerm.Name = "txtStorageTerm"
        Me.txtStorageTerm.Size = New System.Drawing.Size(60, 19)
        Me.txtStorageTerm.TabIndex = 13
        '
        'lblDivisionTitle
        '
        Me.lblDivisionTitle.AutoSize = True
        Me.lblDivisionTitle.Location = New System.Drawing.Point(12, 197)
        Me.lblDivisionTitle.Name = "lblDivisionTitle"
        Me.lblDivisionTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblDivisionTitle.TabIndex = 14
        Me.lblDivisionTitle.Text = "部所"
        '
        'cmbDivision
        '
        Me.cmbDivision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDivision.FormattingEnabled = True
        Me.cmbDivision.Location = New System.Drawing.Point(130, 194)
        Me.cmbDivision.Name = "cmbDivision"
        Me.cmbDivision.Size = New System.Drawing.Size(330, 20)
        Me.cmbDivision.TabIndex = 15
        '
        'lblRegistrantNameTitle
        '
        Me.lblRegistrantNameTitle.AutoSize = True
        Me.lblRegistrantNameTitle.Location = New System.Drawing.Point(12, 223)
        Me.lblRegistrantNameTitle.Name = "lblRegistrantNameTitle"
        Me.lblRegistrantNameTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblRegistrantNameTitle.TabIndex = 16
        Me.lblRegistrantNameTitle.Text = "登録者名"
        '
        'txtRegistrantName
        '
        Me.txtRegistrantName.Location = New System.Drawing.Point(130, 220)
        Me.txtRegistrantName.Name = "txtRegistrantName"
        Me.txtRegistrantName.Size = New System.Drawing.Size(330, 19)
        Me.txtRegistrantName.TabIndex = 17
        '
        'lblRegistrantEMailTitle
        '
        Me.lblRegistrantEMailTitle.AutoSize = True
        Me.lblRegistrantEMailTitle.Location = New System.Drawing.Point(12, 249)
        Me.lblRegistrantEMailTitle.Name = "lblRegistrantEMailTitle"
        Me.lblRegistrantEMailTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblRegistrantEMailTitle.TabIndex = 18
        Me.lblRegistrantEMailTitle.Text = "メールアドレス"
        '
        'txtRegistrantEMail
        '
        Me.txtRegistrantEMail.Location = New System.Drawing.Point(130, 246)
        Me.txtRegistrantEMail.Name = "txtRegistrantEMail"
        Me.txtRegistrantEMail.Size = New System.Drawing.Size(330, 19)
        Me.txtRegistrantEMail.TabIndex = 19
        '
        'lblRemarkTitle
        '
        Me.lblRemarkTitle.AutoSize = True
        Me.lblRemarkTitle.Location = New System.Drawing.Point(12, 275)
        Me.lblRemarkTitle.Name = "lblRemarkTitle"
        Me.lblRemarkTitle.Size = New System.Drawing.Size(100, 12)
        Me.lblRemarkTitle.TabIndex = 20
        Me.lblRemarkTitle.Text = "備考"
        '
        'txtRemark
        '
        Me.txtRemark.Location = New System.Drawing.Point(130, 272)
        Me.txtRemark.Name = "txtRemark"
        Me.txtRemark.Size = New System.Drawing.Size(330, 19)
        Me.txtRemark.TabIndex = 21
        '
        'grpStart
        '
        Me.grpStart.Controls.Add(Me.rdoNow)
        Me.grpStart.Controls.Add(Me.rdoTime)
        Me.grpStart.Controls.Add(Me.dtpStart)
        Me.grpStart.Location = New System.Drawing.Point(12, 298)
        Me.grpStart.Name = "grpStart"
        Me.grpStart.Size = New System.Drawing.Size(448, 48)
        Me.grpStart.TabIndex = 22
        Me.grpStart.TabStop = False
        Me.grpStart.Text = "転送開始"
        '
        'rdoNow
        '
        Me.rdoNow.AutoSize = True
        Me.rdoNow.Checked = True
        Me.rdoNow.Location = New System.Drawing.Point(12, 20)
        Me.rdoNow.Name = "rdoNow"
        Me.rdoNow.Size = New System.Drawing.Size(60, 16)
        Me.rdoNow.TabIndex = 0
        Me.rdoNow.TabStop = True
        Me.rdoNow.Text = "即時"
        Me.rdoNow.UseVisualStyleBackColor = True
        '
        'rdoTime
        '
        Me.rdoTime.AutoSize = True
        Me.rdoTime.Location = New System.Drawing.Point(100, 20)
        Me.rdoTime.Name = "rdoTime"
        Me.rdoTime.Size = New System.Drawing.Size(80, 16)
        Me.rdoTime.TabIndex = 1
        Me.rdoTime.Text = "時刻指定"
        Me.rdoTime.UseVisualStyleBackColor = True
        '
        'dtpStart
        '
        Me.dtpStart.CustomFormat = "yyyy/MM/dd HH:mm"
        Me.dtpStart.Enabled = False
        Me.dtpStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStart.Location = New System.Drawing.Point(200, 17)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.ShowUpDown = True
        Me.dtpStart.Size = New System.Drawing.Size(160, 19)
        Me.dtpStart.TabIndex = 2
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(12, 356)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(448, 12)
        Me.lblProgress.TabIndex = 23
        '
        'pbZip
        '
        Me.pbZip.Location = New System.Drawing.Point(12, 372)
        Me.pbZip.Name = "pbZip"
        Me.pbZip.Size = New System.Drawing.Size(448, 18)
        Me.pbZip.TabIndex = 24
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(284, 400)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(85, 25)
        Me.btnRegister.TabIndex = 25
        Me.btnRegister.Text = "登録"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(375, 400)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 25)
        Me.btnCancel.TabIndex = 26
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FrmRegister
        '
        Me.AcceptButton = Me.btnRegister
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(472, 437)
        Me.Controls.Add(Me.lblItemNoTitle)
        Me.Controls.Add(Me.lblItemNo)
        Me.Controls.Add(Me.lblWorkNameTitle)
        Me.Controls.Add(Me.lblWorkName)
        Me.Controls.Add(Me.lblManageNumberTitle)
        Me.Controls.Add(Me.txtManageNumber)
        Me.Controls.Add(Me.lblStoragePlaceTitle)
        Me.Controls.Add(Me.txtStoragePlace)
        Me.Controls.Add(Me.lblStorageMPostTitle)
        Me.Controls.Add(Me.txtStorageMPost)
        Me.Controls.Add(Me.lblStorageManagerTitle)
        Me.Controls.Add(Me.txtStorageManager)
        Me.Controls.Add(Me.lblStorageTermTitle)
        Me.Controls.Add(Me.txtStorageTerm)
        Me.Controls.Add(Me.lblDivisionTitle)
        Me.Controls.Add(Me.cmbDivision)
        Me.Controls.Add(Me.lblRegistrantNameTitle)
        Me.Controls.Add(Me.txtRegistrantName)
        Me.Controls.Add(Me.lblRegistrantEMailTitle)
        Me.Controls.Add(Me.txtRegistrantEMail)
        Me.Controls.Add(Me.lblRemarkTitle)
        Me.Controls.Add(Me.txtRemark)
        Me.Controls.Add(Me.grpStart)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.pbZip)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmRegister"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "転送登録"
        Me.grpStart.ResumeLayout(False)
        Me.grpStart.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblItemNoTitle As System.Windows.Forms.Label
    Friend WithEvents lblItemNo As System.Windows.Forms.Label
    Friend WithEvents lblWorkNameTitle As System.Windows.Forms.Label
    Friend WithEvents lblWorkName As System.Windows.Forms.Label
    Friend WithEvents lblManageNumberTitle As System.Windows.Forms.Label
    Friend WithEvents txtManageNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblStoragePlaceTitle As System.Windows.Forms.Label
    Friend WithEvents txtStoragePlace As System.Windows.Forms.TextBox
    Friend WithEvents lblStorageMPostTitle As System.Windows.Forms.Label
    Friend WithEvents txtStorageMPost As System.Windows.Forms.TextBox
    Friend WithEvents lblStorageManagerTitle As System.Windows.Forms.Label
    Friend WithEvents txtStorageManager As System.Windows.Forms.TextBox
    Friend WithEvents lblStorageTermTitle As System.Windows.Forms.Label
    Friend WithEvents txtStorageTerm As System.Windows.Forms.TextBox
    Friend WithEvents lblDivisionTitle As System.Windows.Forms.Label
    Friend WithEvents cmbDivision As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegistrantNameTitle As System.Windows.Forms.Label
    Friend WithEvents txtRegistrantName As System.Windows.Forms.TextBox
    Friend WithEvents lblRegistrantEMailTitle As System.Windows.Forms.Label
    Friend WithEvents txtRegistrantEMail As System.Windows.Forms.TextBox
    Friend WithEvents lblRemarkTitle As System.Windows.Forms.Label
    Friend WithEvents txtRemark As System.Windows.Forms.TextBox
    Friend WithEvents grpStart As System.Windows.Forms.GroupBox
    Friend WithEvents rdoNow As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTime As System.Windows.Forms.RadioButton
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents pbZip As System.Windows.Forms.ProgressBar
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
