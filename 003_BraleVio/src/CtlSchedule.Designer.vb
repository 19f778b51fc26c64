<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlSchedule
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' A disposed row no longer follows its schedule item and transfer.
            m_Schedule = Nothing
            m_Trans = Nothing
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dtScheduleStartTime = New System.Windows.Forms.DateTimePicker()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.prgBar = New System.Windows.Forms.ProgressBar()
        Me.btnError = New System.Windows.Forms.Button()
        Me.lblPrgTotalCount = New BraleVio.ALabel()
        Me.lblProgBar = New BraleVio.ALabel()
        Me.lblStatus = New BraleVio.ALabel()
        Me.ALabel6 = New BraleVio.ALabel()
        Me.ALabel5 = New BraleVio.ALabel()
        Me.lblWorkName = New BraleVio.ALabel()
        Me.ALabel3 = New BraleVio.ALabel()
        Me.lblStatusDetail = New BraleVio.ALabel()
        Me.lblAgrNo = New BraleVio.ALabel()
        Me.ALabel2 = New BraleVio.ALabel()
        Me.ALabel1 = New BraleVio.ALabel()
        Me.btnDtEdit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'dtScheduleStartTime
        '
        Me.dtScheduleStartTime.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.dtScheduleStartTime.Enabled = False
        Me.dtScheduleStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtScheduleStartTime.Location = New System.Drawing.Point(131, 74)
        Me.dtScheduleStartTime.Name = "dtScheduleStartTime"
        Me.dtScheduleStartTime.ShowUpDown = True
        Me.dtScheduleStartTime.Size = New System.Drawing.Size(155, 20)
        Me.dtScheduleStartTime.TabIndex = 5
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(694, 71)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(56, 26)
        Me.btnDelete.TabIndex = 8
        Me.btnDelete.Text = "削除"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(459, 72)
        Me.prgBar.Name = "prgBar"
        Me.prgBar.Size = New System.Drawing.Size(99, 23)
        Me.prgBar.TabIndex = 10
        Me.prgBar.Visible = False
        '
        'btnError
        '
        Me.btnError.Location = New System.Drawing.Point(723, 11)
        Me.btnError.Name = "btnError"
        Me.btnError.Size = New System.Drawing.Size(24, 22)
        Me.btnError.TabIndex = 11
        Me.btnError.Text = "..."
        Me.btnError.UseVisualStyleBackColor = True
        Me.btnError.Visible = False
        '
        'lblPrgTotalCount
        '
        Me.lblPrgTotalCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.lblPrgTotalCount.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblPrgTotalCount.BorderSize = 1.0!
        Me.lblPrgTotalCount.ColorType = BraleVio.ALabel.EN_COLORTYPE.灰色
        Me.lblPrgTotalCount.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrgTotalCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lblPrgTotalCount.Location = New System.Drawing.Point(564, 72)
        Me.lblPrgTotalCount.Name = "lblPrgTotalCount"
        Me.lblPrgTotalCount.Padding = New System.Windows.Forms.Padding(1)
        Me.lblPrgTotalCount.Size = New System.Drawing.Size(124, 25)
        Me.lblPrgTotalCount.TabIndex = 12
        Me.lblPrgTotalCount.Text = "...集計中"
        Me.lblPrgTotalCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPrgTotalCount.Visible = False
        '
        'lblProgBar
        '
        Me.lblProgBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.lblProgBar.BorderColor = System.Drawing.Color.DarkGreen
        Me.lblProgBar.BorderSize = 1.0!
        Me.lblProgBar.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.lblProgBar.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblProgBar.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblProgBar.Location = New System.Drawing.Point(368, 71)
        Me.lblProgBar.Name = "lblProgBar"
        Me.lblProgBar.Padding = New System.Windows.Forms.Padding(1)
        Me.lblProgBar.Size = New System.Drawing.Size(85, 25)
        Me.lblProgBar.TabIndex = 9
        Me.lblProgBar.Text = "進捗"
        Me.lblProgBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblProgBar.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.lblStatus.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStatus.BorderSize = 1.0!
        Me.lblStatus.ColorType = BraleVio.ALabel.EN_COLORTYPE.灰色
        Me.lblStatus.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.lblStatus.Location = New System.Drawing.Point(292, 10)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New System.Windows.Forms.Padding(1)
        Me.lblStatus.Size = New System.Drawing.Size(71, 25)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "未転送"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ALabel6
        '
        Me.ALabel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.ALabel6.BorderColor = System.Drawing.Color.DarkGreen
        Me.ALabel6.BorderSize = 1.0!
        Me.ALabel6.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.ALabel6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ALabel6.ForeColor = System.Drawing.Color.DarkGreen
        Me.ALabel6.Location = New System.Drawing.Point(215, 10)
        Me.ALabel6.Name = "ALabel6"
        Me.ALabel6.Padding = New System.Windows.Forms.Padding(1)
        Me.ALabel6.Size = New System.Drawing.Size(71, 25)
        Me.ALabel6.TabIndex = 6
        Me.ALabel6.Text = "転送状態"
        Me.ALabel6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ALabel5
        '
        Me.ALabel5.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.ALabel5.BorderColor = System.Drawing.Color.DarkGreen
        Me.ALabel5.BorderSize = 1.0!
        Me.ALabel5.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.ALabel5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ALabel5.ForeColor = System.Drawing.Color.DarkGreen
        Me.ALabel5.Location = New System.Drawing.Point(12, 72)
        Me.ALabel5.Name = "ALabel5"
        Me.ALabel5.Padding = New System.Windows.Forms.Padding(1)
        Me.ALabel5.Size = New System.Drawing.Size(113, 25)
        Me.ALabel5.TabIndex = 4
        Me.ALabel5.Text = "転送開始予定日時"
        Me.ALabel5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWorkName
        '
        Me.lblWorkName.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.lblWorkName.BorderColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblWorkName.BorderSize = 1.0!
        Me.lblWorkName.ColorType = BraleVio.ALabel.EN_COLORTYPE.黄色
        Me.lblWorkName.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblWorkName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblWorkName.Location = New System.Drawing.Point(131, 41)
        Me.lblWorkName.Name = "lblWorkName"
        Me.lblWorkName.Padding = New System.Windows.Forms.Padding(1)
        Me.lblWorkName.Size = New System.Drawing.Size(619, 25)
        Me.lblWorkName.TabIndex = 3
        Me.lblWorkName.Text = "99999999"
        Me.lblWorkName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ALabel3
        '
        Me.ALabel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.ALabel3.BorderColor = System.Drawing.Color.DarkGreen
        Me.ALabel3.BorderSize = 1.0!
        Me.ALabel3.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.ALabel3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ALabel3.ForeColor = System.Drawing.Color.DarkGreen
        Me.ALabel3.Location = New System.Drawing.Point(12, 41)
        Me.ALabel3.Name = "ALabel3"
        Me.ALabel3.Padding = New System.Windows.Forms.Padding(1)
        Me.ALabel3.Size = New System.Drawing.Size(113, 25)
        Me.ALabel3.TabIndex = 2
        Me.ALabel3.Text = "件名"
        Me.ALabel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStatusDetail
        '
        Me.lblStatusDetail.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.lblStatusDetail.BorderColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStatusDetail.BorderSize = 1.0!
        Me.lblStatusDetail.ColorType = BraleVio.ALabel.EN_COLORTYPE.黄色
        Me.lblStatusDetail.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatusDetail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStatusDetail.Location = New System.Drawing.Point(459, 10)
        Me.lblStatusDetail.Name = "lblStatusDetail"
        Me.lblStatusDetail.Padding = New System.Windows.Forms.Padding(1)
        Me.lblStatusDetail.Size = New System.Drawing.Size(291, 25)
        Me.lblStatusDetail.TabIndex = 1
        Me.lblStatusDetail.Text = "転送開始時刻を待っています"
        Me.lblStatusDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAgrNo
        '
        Me.lblAgrNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.lblAgrNo.BorderColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAgrNo.BorderSize = 1.0!
        Me.lblAgrNo.ColorType = BraleVio.ALabel.EN_COLORTYPE.黄色
        Me.lblAgrNo.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAgrNo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAgrNo.Location = New System.Drawing.Point(131, 10)
        Me.lblAgrNo.Name = "lblAgrNo"
        Me.lblAgrNo.Padding = New System.Windows.Forms.Padding(1)
        Me.lblAgrNo.Size = New System.Drawing.Size(75, 25)
        Me.lblAgrNo.TabIndex = 1
        Me.lblAgrNo.Text = "99999999"
        Me.lblAgrNo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ALabel2
        '
        Me.ALabel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.ALabel2.BorderColor = System.Drawing.Color.DarkGreen
        Me.ALabel2.BorderSize = 1.0!
        Me.ALabel2.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.ALabel2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ALabel2.ForeColor = System.Drawing.Color.DarkGreen
        Me.ALabel2.Location = New System.Drawing.Point(369, 10)
        Me.ALabel2.Name = "ALabel2"
        Me.ALabel2.Padding = New System.Windows.Forms.Padding(1)
        Me.ALabel2.Size = New System.Drawing.Size(84, 25)
        Me.ALabel2.TabIndex = 0
        Me.ALabel2.Text = "状態詳細"
        Me.ALabel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ALabel1
        '
        Me.ALabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.ALabel1.BorderColor = System.Drawing.Color.DarkGreen
        Me.ALabel1.BorderSize = 1.0!
        Me.ALabel1.ColorType = BraleVio.ALabel.EN_COLORTYPE.緑
        Me.ALabel1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ALabel1.ForeColor = System.Drawing.Color.DarkGreen
        Me.ALabel1.Location = New System.Drawing.Point(12, 10)
        Me.ALabel1.Name = "ALabel1"
        Me.ALabel1.Padding = New System.Windows.Forms.Padding(1)
        Me.ALabel1.Size = New System.Drawing.Size(113, 25)
        Me.ALabel1.TabIndex = 0
        Me.ALabel1.Text = "案件番号"
        Me.ALabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnDtEdit
        '
        Me.btnDtEdit.Location = New System.Drawing.Point(292, 72)
        Me.btnDtEdit.Name = "btnDtEdit"
        Me.btnDtEdit.Size = New System.Drawing.Size(56, 26)
        Me.btnDtEdit.TabIndex = 13
        Me.btnDtEdit.Text = "変更"
        Me.btnDtEdit.UseVisualStyleBackColor = True
        '
        'CtlSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnDtEdit)
        Me.Controls.Add(Me.lblPrgTotalCount)
        Me.Controls.Add(Me.btnError)
        Me.Controls.Add(Me.prgBar)
        Me.Controls.Add(Me.lblProgBar)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ALabel6)
        Me.Controls.Add(Me.dtScheduleStartTime)
        Me.Controls.Add(Me.ALabel5)
        Me.Controls.Add(Me.lblWorkName)
        Me.Controls.Add(Me.ALabel3)
        Me.Controls.Add(Me.lblStatusDetail)
        Me.Controls.Add(Me.lblAgrNo)
        Me.Controls.Add(Me.ALabel2)
        Me.Controls.Add(Me.ALabel1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Name = "CtlSchedule"
        Me.Size = New System.Drawing.Size(761, 106)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ALabel1 As BraleVio.ALabel
    Friend WithEvents lblAgrNo As BraleVio.ALabel
    Friend WithEvents ALabel3 As BraleVio.ALabel
    Friend WithEvents lblWorkName As BraleVio.ALabel
    Friend WithEvents ALabel5 As BraleVio.ALabel
    Friend WithEvents dtScheduleStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents ALabel6 As BraleVio.ALabel
    Friend WithEvents lblStatus As BraleVio.ALabel
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents lblProgBar As BraleVio.ALabel
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ALabel2 As BraleVio.ALabel
    Friend WithEvents lblStatusDetail As BraleVio.ALabel
    Friend WithEvents btnError As System.Windows.Forms.Button
    Friend WithEvents lblPrgTotalCount As BraleVio.ALabel
    Friend WithEvents btnDtEdit As System.Windows.Forms.Button

End Class
