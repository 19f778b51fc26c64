<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.btnCheck = New System.Windows.Forms.Button
        Me.btnRegister = New System.Windows.Forms.Button
        Me.txtFolder = New System.Windows.Forms.TextBox
        Me.btnOpen = New System.Windows.Forms.Button
        Me.pnlLeft = New System.Windows.Forms.Panel
        Me.grpFolder = New System.Windows.Forms.GroupBox
        Me.flpFolders = New System.Windows.Forms.FlowLayoutPanel
        Me.grpOption = New System.Windows.Forms.GroupBox
        Me.chkBIMCIM = New System.Windows.Forms.CheckBox
        Me.chkCIM = New System.Windows.Forms.CheckBox
        Me.chkICON = New System.Windows.Forms.CheckBox
        Me.grpItem = New System.Windows.Forms.GroupBox
        Me.chkItem0 = New System.Windows.Forms.CheckBox
        Me.chkItem1 = New System.Windows.Forms.CheckBox
        Me.chkItem2 = New System.Windows.Forms.CheckBox
        Me.chkItem3 = New System.Windows.Forms.CheckBox
        Me.chkItem4 = New System.Windows.Forms.CheckBox
        Me.chkItem5 = New System.Windows.Forms.CheckBox
        Me.chkItem6 = New System.Windows.Forms.CheckBox
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tpError = New System.Windows.Forms.TabPage
        Me.lvError = New System.Windows.Forms.ListView
        Me.chFile = New System.Windows.Forms.ColumnHeader
        Me.chTag = New System.Windows.Forms.ColumnHeader
        Me.chContents = New System.Windows.Forms.ColumnHeader
        Me.chLine = New System.Windows.Forms.ColumnHeader
        Me.chMessage = New System.Windows.Forms.ColumnHeader
        Me.ssMain = New System.Windows.Forms.StatusStrip
        Me.sl_xml_filename = New System.Windows.Forms.ToolStripStatusLabel
        Me.fbdSource = New System.Windows.Forms.FolderBrowserDialog
        Me.components = New System.ComponentModel.Container
        Me.tpView = New System.Windows.Forms.TabPage
        Me.scView = New System.Windows.Forms.SplitContainer
        Me.tvEntry = New System.Windows.Forms.TreeView
        Me.imlEntry = New System.Windows.Forms.ImageList(Me.components)
        Me.lvXml = New System.Windows.Forms.ListView
        Me.pnlLedger = New System.Windows.Forms.Panel
        Me.btnField = New System.Windows.Forms.Button
        Me.tpView.SuspendLayout()
        Me.scView.Panel1.SuspendLayout()
        Me.scView.Panel2.SuspendLayout()
        Me.scView.SuspendLayout()
        Me.pnlLedger.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.grpFolder.SuspendLayout()
        Me.grpOption.SuspendLayout()
        Me.grpItem.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tpError.SuspendLayout()
        Me.ssMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.btnCheck)
        Me.pnlTop.Controls.Add(Me.btnRegister)
        Me.pnlTop.Controls.Add(Me.txtFolder)
        Me.pnlTop.Controls.Add(Me.btnOpen)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(984, 34)
        Me.pnlTop.TabIndex = 0
        '
        'btnCheck
        '
        Me.btnCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCheck.Enabled = False
        Me.btnCheck.Location = New System.Drawing.Point(877, 6)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(95, 23)
        Me.btnCheck.TabIndex = 2
        Me.btnCheck.Text = "チェック実行"
        Me.btnCheck.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        Me.btnRegister.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRegister.Enabled = False
        Me.btnRegister.Location = New System.Drawing.Point(776, 6)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(95, 23)
        Me.btnRegister.TabIndex = 3
        Me.btnRegister.Text = "転送登録"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'txtFolder
        '
        Me.txtFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFolder.Location = New System.Drawing.Point(113, 8)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.ReadOnly = True
        Me.txtFolder.Size = New System.Drawing.Size(657, 19)
        Me.txtFolder.TabIndex = 1
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(12, 6)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(95, 23)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "フォルダを開く"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.grpFolder)
        Me.pnlLeft.Controls.Add(Me.grpOption)
        Me.pnlLeft.Controls.Add(Me.grpItem)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeft.Location = New System.Drawing.Point(0, 34)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Padding = New System.Windows.Forms.Padding(3)
        Me.pnlLeft.Size = New System.Drawing.Size(266, 505)
        Me.pnlLeft.TabIndex = 1
        '
        'grpFolder
        '
        Me.grpFolder.Controls.Add(Me.flpFolders)
        Me.grpFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpFolder.Location = New System.Drawing.Point(3, 3)
        Me.grpFolder.Name = "grpFolder"
        Me.grpFolder.Size = New System.Drawing.Size(260, 322)
        Me.grpFolder.TabIndex = 0
        Me.grpFolder.TabStop = False
        Me.grpFolder.Text = "チェックフォルダ"
        '
        'flpFolders
        '
        Me.flpFolders.AutoScroll = True
        Me.flpFolders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpFolders.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpFolders.Location = New System.Drawing.Point(3, 15)
        Me.flpFolders.Name = "flpFolders"
        Me.flpFolders.Size = New System.Drawing.Size(254, 304)
        Me.flpFolders.TabIndex = 0
        Me.flpFolders.WrapContents = False
        '
        'grpOption
        '
        Me.grpOption.Controls.Add(Me.chkBIMCIM)
        Me.grpOption.Controls.Add(Me.chkCIM)
        Me.grpOption.Controls.Add(Me.chkICON)
        Me.grpOption.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpOption.Location = New System.Drawing.Point(3, 325)
        Me.grpOption.Name = "grpOption"
        Me.grpOption.Size = New System.Drawing.Size(260, 40)
        Me.grpOption.TabIndex = 1
        Me.grpOption.TabStop = False
        Me.grpOption.Text = "フォルダ・ファイルの存在チェック"
        '
        'chkBIMCIM
        '
        Me.chkBIMCIM.AutoSize = True
        Me.chkBIMCIM.Location = New System.Drawing.Point(130, 17)
        Me.chkBIMCIM.Name = "chkBIMCIM"
        Me.chkBIMCIM.Size = New System.Drawing.Size(66, 16)
        Me.chkBIMCIM.TabIndex = 2
        Me.chkBIMCIM.Text = "BIM/CIM"
        Me.chkBIMCIM.UseVisualStyleBackColor = True
        '
        'chkCIM
        '
        Me.chkCIM.AutoSize = True
        Me.chkCIM.Location = New System.Drawing.Point(72, 17)
        Me.chkCIM.Name = "chkCIM"
        Me.chkCIM.Size = New System.Drawing.Size(44, 16)
        Me.chkCIM.TabIndex = 1
        Me.chkCIM.Text = "CIM"
        Me.chkCIM.UseVisualStyleBackColor = True
        '
        'chkICON
        '
        Me.chkICON.AutoSize = True
        Me.chkICON.Location = New System.Drawing.Point(9, 17)
        Me.chkICON.Name = "chkICON"
        Me.chkICON.Size = New System.Drawing.Size(50, 16)
        Me.chkICON.TabIndex = 0
        Me.chkICON.Text = "ICON"
        Me.chkICON.UseVisualStyleBackColor = True
        '
        'grpItem
        '
        Me.grpItem.Controls.Add(Me.chkItem6)
        Me.grpItem.Controls.Add(Me.chkItem5)
        Me.grpItem.Controls.Add(Me.chkItem4)
        Me.grpItem.Controls.Add(Me.chkItem3)
        Me.grpItem.Controls.Add(Me.chkItem2)
        Me.grpItem.Controls.Add(Me.chkItem1)
        Me.grpItem.Controls.Add(Me.chkItem0)
        Me.grpItem.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpItem.Location = New System.Drawing.Point(3, 365)
        Me.grpItem.Name = "grpItem"
        Me.grpItem.Size = New System.Drawing.Size(260, 137)
        Me.grpItem.TabIndex = 2
        Me.grpItem.TabStop = False
        Me.grpItem.Text = "チェック項目"
        '
        'chkItem0
        '
        Me.chkItem0.AutoSize = True
        Me.chkItem0.Checked = True
        Me.chkItem0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem0.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem0.Location = New System.Drawing.Point(3, 15)
        Me.chkItem0.Name = "chkItem0"
        Me.chkItem0.Size = New System.Drawing.Size(254, 16)
        Me.chkItem0.TabIndex = 0
        Me.chkItem0.Tag = DorviRel.CCheckItemManager.ItemKind.禁則文字チェック
        Me.chkItem0.Text = "禁則文字チェック"
        Me.chkItem0.UseVisualStyleBackColor = True
        '
        'chkItem1
        '
        Me.chkItem1.AutoSize = True
        Me.chkItem1.Checked = True
        Me.chkItem1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem1.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem1.Location = New System.Drawing.Point(3, 31)
        Me.chkItem1.Name = "chkItem1"
        Me.chkItem1.Size = New System.Drawing.Size(254, 16)
        Me.chkItem1.TabIndex = 1
        Me.chkItem1.Tag = DorviRel.CCheckItemManager.ItemKind.必須入力チェック
        Me.chkItem1.Text = "必須入力チェック"
        Me.chkItem1.UseVisualStyleBackColor = True
        '
        'chkItem2
        '
        Me.chkItem2.AutoSize = True
        Me.chkItem2.Checked = True
        Me.chkItem2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem2.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem2.Location = New System.Drawing.Point(3, 47)
        Me.chkItem2.Name = "chkItem2"
        Me.chkItem2.Size = New System.Drawing.Size(254, 16)
        Me.chkItem2.TabIndex = 2
        Me.chkItem2.Tag = DorviRel.CCheckItemManager.ItemKind.ファイルの実在チェック
        Me.chkItem2.Text = "ファイルの実在チェック"
        Me.chkItem2.UseVisualStyleBackColor = True
        '
        'chkItem3
        '
        Me.chkItem3.AutoSize = True
        Me.chkItem3.Checked = True
        Me.chkItem3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem3.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem3.Location = New System.Drawing.Point(3, 63)
        Me.chkItem3.Name = "chkItem3"
        Me.chkItem3.Size = New System.Drawing.Size(254, 16)
        Me.chkItem3.TabIndex = 3
        Me.chkItem3.Tag = DorviRel.CCheckItemManager.ItemKind.ネーミングルールチェック
        Me.chkItem3.Text = "ネーミングルールチェック"
        Me.chkItem3.UseVisualStyleBackColor = True
        '
        'chkItem4
        '
        Me.chkItem4.AutoSize = True
        Me.chkItem4.Checked = True
        Me.chkItem4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem4.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem4.Location = New System.Drawing.Point(3, 79)
        Me.chkItem4.Name = "chkItem4"
        Me.chkItem4.Size = New System.Drawing.Size(254, 16)
        Me.chkItem4.TabIndex = 4
        Me.chkItem4.Tag = DorviRel.CCheckItemManager.ItemKind.連番チェック
        Me.chkItem4.Text = "連番チェック"
        Me.chkItem4.UseVisualStyleBackColor = True
        '
        'chkItem5
        '
        Me.chkItem5.AutoSize = True
        Me.chkItem5.Checked = True
        Me.chkItem5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem5.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem5.Location = New System.Drawing.Point(3, 95)
        Me.chkItem5.Name = "chkItem5"
        Me.chkItem5.Size = New System.Drawing.Size(254, 16)
        Me.chkItem5.TabIndex = 5
        Me.chkItem5.Tag = DorviRel.CCheckItemManager.ItemKind.ＣＡＤファイルチェック
        Me.chkItem5.Text = "ＣＡＤファイルチェック"
        Me.chkItem5.UseVisualStyleBackColor = True
        '
        'chkItem6
        '
        Me.chkItem6.AutoSize = True
        Me.chkItem6.Checked = True
        Me.chkItem6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkItem6.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkItem6.Location = New System.Drawing.Point(3, 111)
        Me.chkItem6.Name = "chkItem6"
        Me.chkItem6.Size = New System.Drawing.Size(254, 16)
        Me.chkItem6.TabIndex = 6
        Me.chkItem6.Tag = DorviRel.CCheckItemManager.ItemKind.ＣＡＤ線種線色チェック
        Me.chkItem6.Text = "ＣＡＤ線種線色チェック"
        Me.chkItem6.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tpError)
        Me.tabMain.Controls.Add(Me.tpView)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(266, 34)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(718, 505)
        Me.tabMain.TabIndex = 2
        '
        'tpError
        '
        Me.tpError.Controls.Add(Me.lvError)
        Me.tpError.Location = New System.Drawing.Point(4, 22)
        Me.tpError.Name = "tpError"
        Me.tpError.Padding = New System.Windows.Forms.Padding(3)
        Me.tpError.Size = New System.Drawing.Size(710, 479)
        Me.tpError.TabIndex = 0
        Me.tpError.Text = "エラー一覧"
        Me.tpError.UseVisualStyleBackColor = True
        '
        'lvError
        '
        Me.lvError.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chFile, Me.chTag, Me.chContents, Me.chLine, Me.chMessage})
        Me.lvError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvError.FullRowSelect = True
        Me.lvError.GridLines = True
        Me.lvError.Location = New System.Drawing.Point(3, 3)
        Me.lvError.Name = "lvError"
        Me.lvError.Size = New System.Drawing.Size(704, 473)
        Me.lvError.TabIndex = 0
        Me.lvError.UseCompatibleStateImageBehavior = False
        Me.lvError.View = System.Windows.Forms.View.Details
        '
        'chFile
        '
        Me.chFile.Text = "ファイル"
        Me.chFile.Width = 110
        '
        'chTag
        '
        Me.chTag.Text = "タグ"
        Me.chTag.Width = 120
        '
        'chContents
        '
        Me.chContents.Text = "内容"
        Me.chContents.Width = 120
        '
        'chLine
        '
        Me.chLine.Text = "行"
        Me.chLine.Width = 40
        '
        'chMessage
        '
        Me.chMessage.Text = "メッセージ"
        Me.chMessage.Width = 400
        '
        'tpView
        '
        Me.tpView.Controls.Add(Me.scView)
        Me.tpView.Location = New System.Drawing.Point(4, 22)
        Me.tpView.Name = "tpView"
        Me.tpView.Padding = New System.Windows.Forms.Padding(3)
        Me.tpView.Size = New System.Drawing.Size(710, 479)
        Me.tpView.TabIndex = 1
        Me.tpView.Text = "閲覧"
        Me.tpView.UseVisualStyleBackColor = True
        '
        'scView
        '
        Me.scView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scView.Location = New System.Drawing.Point(3, 3)
        Me.scView.Name = "scView"
        '
        'scView.Panel1
        '
        Me.scView.Panel1.Controls.Add(Me.tvEntry)
        '
        'scView.Panel2
        '
        Me.scView.Panel2.Controls.Add(Me.lvXml)
        Me.scView.Panel2.Controls.Add(Me.pnlLedger)
        Me.scView.Size = New System.Drawing.Size(704, 473)
        Me.scView.SplitterDistance = 260
        Me.scView.TabIndex = 0
        '
        'tvEntry
        '
        Me.tvEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvEntry.HideSelection = False
        Me.tvEntry.ImageIndex = 0
        Me.tvEntry.ImageList = Me.imlEntry
        Me.tvEntry.Location = New System.Drawing.Point(0, 0)
        Me.tvEntry.Name = "tvEntry"
        Me.tvEntry.SelectedImageIndex = 0
        Me.tvEntry.Size = New System.Drawing.Size(260, 473)
        Me.tvEntry.TabIndex = 0
        '
        'imlEntry
        '
        Me.imlEntry.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlEntry.ImageSize = New System.Drawing.Size(16, 16)
        'アイコンは CEntryInfo.IconNumber の順（ROOT, FOLDER, FLOPPY, PHOTO, PDF, LEDGER）。空白の仮の画像
        Me.imlEntry.Images.AddRange(New System.Drawing.Image() {New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16), New System.Drawing.Bitmap(16, 16)})
        '
        'lvXml
        '
        Me.lvXml.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvXml.FullRowSelect = True
        Me.lvXml.GridLines = True
        Me.lvXml.Location = New System.Drawing.Point(0, 30)
        Me.lvXml.Name = "lvXml"
        Me.lvXml.Size = New System.Drawing.Size(440, 443)
        Me.lvXml.TabIndex = 1
        Me.lvXml.UseCompatibleStateImageBehavior = False
        Me.lvXml.View = System.Windows.Forms.View.Details
        '
        'pnlLedger
        '
        Me.pnlLedger.Controls.Add(Me.btnField)
        Me.pnlLedger.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLedger.Location = New System.Drawing.Point(0, 0)
        Me.pnlLedger.Name = "pnlLedger"
        Me.pnlLedger.Size = New System.Drawing.Size(440, 30)
        Me.pnlLedger.TabIndex = 0
        '
        'btnField
        '
        Me.btnField.Enabled = False
        Me.btnField.Location = New System.Drawing.Point(3, 3)
        Me.btnField.Name = "btnField"
        Me.btnField.Size = New System.Drawing.Size(95, 23)
        Me.btnField.TabIndex = 0
        Me.btnField.Text = "表示項目"
        Me.btnField.UseVisualStyleBackColor = True
        '
        'ssMain
        '
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sl_xml_filename})
        Me.ssMain.Location = New System.Drawing.Point(0, 539)
        Me.ssMain.Name = "ssMain"
        Me.ssMain.Size = New System.Drawing.Size(984, 22)
        Me.ssMain.TabIndex = 3
        '
        'sl_xml_filename
        '
        Me.sl_xml_filename.Name = "sl_xml_filename"
        Me.sl_xml_filename.Size = New System.Drawing.Size(969, 17)
        Me.sl_xml_filename.Spring = True
        Me.sl_xml_filename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fbdSource
        '
        Me.fbdSource.Description = "電子納品データのフォルダを選択してください。"
        Me.fbdSource.ShowNewFolderButton = False
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.ssMain)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "電子納品チェックシステム"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.pnlLeft.ResumeLayout(False)
        Me.grpFolder.ResumeLayout(False)
        Me.grpOption.ResumeLayout(False)
        Me.grpOption.PerformLayout()
        Me.grpItem.ResumeLayout(False)
        Me.grpItem.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tpError.ResumeLayout(False)
        Me.tpView.ResumeLayout(False)
        Me.scView.Panel1.ResumeLayout(False)
        Me.scView.Panel2.ResumeLayout(False)
        Me.scView.ResumeLayout(False)
        Me.pnlLedger.ResumeLayout(False)
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents grpFolder As System.Windows.Forms.GroupBox
    Friend WithEvents flpFolders As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents grpOption As System.Windows.Forms.GroupBox
    Friend WithEvents chkICON As System.Windows.Forms.CheckBox
    Friend WithEvents chkCIM As System.Windows.Forms.CheckBox
    Friend WithEvents chkBIMCIM As System.Windows.Forms.CheckBox
    Friend WithEvents grpItem As System.Windows.Forms.GroupBox
    Friend WithEvents chkItem0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkItem6 As System.Windows.Forms.CheckBox
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tpError As System.Windows.Forms.TabPage
    Friend WithEvents lvError As System.Windows.Forms.ListView
    Friend WithEvents chFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents chTag As System.Windows.Forms.ColumnHeader
    Friend WithEvents chContents As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLine As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMessage As System.Windows.Forms.ColumnHeader
    Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents sl_xml_filename As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents fbdSource As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents tpView As System.Windows.Forms.TabPage
    Friend WithEvents scView As System.Windows.Forms.SplitContainer
    Friend WithEvents tvEntry As System.Windows.Forms.TreeView
    Friend WithEvents imlEntry As System.Windows.Forms.ImageList
    Friend WithEvents lvXml As System.Windows.Forms.ListView
    Friend WithEvents pnlLedger As System.Windows.Forms.Panel
    Friend WithEvents btnField As System.Windows.Forms.Button
End Class
