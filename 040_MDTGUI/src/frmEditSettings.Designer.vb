<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSettings))
        Me.tcSettings = New System.Windows.Forms.TabControl()
        Me.tpGeneral = New System.Windows.Forms.TabPage()
        Me.panExecDBMgr = New System.Windows.Forms.Panel()
        Me.btnRestart = New System.Windows.Forms.Button()
        Me.ckbRunDBMgr = New System.Windows.Forms.CheckBox()
        Me.panBackup = New System.Windows.Forms.Panel()
        Me.txtAutoBackupInterval = New System.Windows.Forms.TextBox()
        Me.labAutoBackupInterval = New System.Windows.Forms.Label()
        Me.ckbAutoBackup = New System.Windows.Forms.CheckBox()
        Me.pbNullNodeImage = New System.Windows.Forms.PictureBox()
        Me.ckbShowNullImage = New System.Windows.Forms.CheckBox()
        Me.ckbZoomOut = New System.Windows.Forms.CheckBox()
        Me.ckbZoomIn = New System.Windows.Forms.CheckBox()
        Me.cbNav2InputOnError = New System.Windows.Forms.CheckBox()
        Me.ckCloseForms = New System.Windows.Forms.CheckBox()
        Me.tpErrors = New System.Windows.Forms.TabPage()
        Me.cbShowTags = New System.Windows.Forms.CheckBox()
        Me.ckbRTErrorCk = New System.Windows.Forms.CheckBox()
        Me.ckbShowPreRunWarns = New System.Windows.Forms.CheckBox()
        Me.ckbChngFormErrorCk = New System.Windows.Forms.CheckBox()
        Me.ckbFileLoadErrors = New System.Windows.Forms.CheckBox()
        Me.MyApplicationBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.FrmEditSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tcSettings.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.panExecDBMgr.SuspendLayout()
        Me.panBackup.SuspendLayout()
        CType(Me.pbNullNodeImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpErrors.SuspendLayout()
        CType(Me.MyApplicationBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FrmEditSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcSettings
        '
        Me.tcSettings.Controls.Add(Me.tpGeneral)
        Me.tcSettings.Controls.Add(Me.tpErrors)
        Me.tcSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcSettings.Location = New System.Drawing.Point(0, 0)
        Me.tcSettings.Name = "tcSettings"
        Me.tcSettings.SelectedIndex = 0
        Me.tcSettings.Size = New System.Drawing.Size(509, 411)
        Me.tcSettings.TabIndex = 11
        '
        'tpGeneral
        '
        Me.tpGeneral.Controls.Add(Me.panExecDBMgr)
        Me.tpGeneral.Controls.Add(Me.panBackup)
        Me.tpGeneral.Controls.Add(Me.pbNullNodeImage)
        Me.tpGeneral.Controls.Add(Me.ckbShowNullImage)
        Me.tpGeneral.Controls.Add(Me.ckbZoomOut)
        Me.tpGeneral.Controls.Add(Me.ckbZoomIn)
        Me.tpGeneral.Controls.Add(Me.cbNav2InputOnError)
        Me.tpGeneral.Controls.Add(Me.ckCloseForms)
        Me.tpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGeneral.Size = New System.Drawing.Size(501, 385)
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Text = "General"
        Me.tpGeneral.UseVisualStyleBackColor = True
        '
        'panExecDBMgr
        '
        Me.panExecDBMgr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panExecDBMgr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panExecDBMgr.Controls.Add(Me.btnRestart)
        Me.panExecDBMgr.Controls.Add(Me.ckbRunDBMgr)
        Me.panExecDBMgr.Location = New System.Drawing.Point(8, 63)
        Me.panExecDBMgr.Name = "panExecDBMgr"
        Me.panExecDBMgr.Size = New System.Drawing.Size(472, 37)
        Me.panExecDBMgr.TabIndex = 12
        '
        'btnRestart
        '
        Me.btnRestart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestart.Location = New System.Drawing.Point(383, 6)
        Me.btnRestart.Name = "btnRestart"
        Me.btnRestart.Size = New System.Drawing.Size(75, 23)
        Me.btnRestart.TabIndex = 6
        Me.btnRestart.Text = "Restart"
        Me.btnRestart.UseVisualStyleBackColor = True
        '
        'ckbRunDBMgr
        '
        Me.ckbRunDBMgr.AutoSize = True
        Me.ckbRunDBMgr.Location = New System.Drawing.Point(9, 9)
        Me.ckbRunDBMgr.Name = "ckbRunDBMgr"
        Me.ckbRunDBMgr.Size = New System.Drawing.Size(252, 17)
        Me.ckbRunDBMgr.TabIndex = 4
        Me.ckbRunDBMgr.Text = "Execute Database Manager on Next Invocation"
        Me.ckbRunDBMgr.UseVisualStyleBackColor = True
        '
        'panBackup
        '
        Me.panBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panBackup.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panBackup.Controls.Add(Me.txtAutoBackupInterval)
        Me.panBackup.Controls.Add(Me.labAutoBackupInterval)
        Me.panBackup.Controls.Add(Me.ckbAutoBackup)
        Me.panBackup.Location = New System.Drawing.Point(7, 213)
        Me.panBackup.Name = "panBackup"
        Me.panBackup.Size = New System.Drawing.Size(472, 37)
        Me.panBackup.TabIndex = 11
        '
        'txtAutoBackupInterval
        '
        Me.txtAutoBackupInterval.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAutoBackupInterval.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", My.MySettings.Default, "AutoBackup", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.txtAutoBackupInterval.Enabled = My.MySettings.Default.AutoBackup
        Me.txtAutoBackupInterval.Location = New System.Drawing.Point(355, 7)
        Me.txtAutoBackupInterval.Name = "txtAutoBackupInterval"
        Me.txtAutoBackupInterval.Size = New System.Drawing.Size(102, 20)
        Me.txtAutoBackupInterval.TabIndex = 9
        '
        'labAutoBackupInterval
        '
        Me.labAutoBackupInterval.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labAutoBackupInterval.AutoSize = True
        Me.labAutoBackupInterval.Location = New System.Drawing.Point(202, 10)
        Me.labAutoBackupInterval.Name = "labAutoBackupInterval"
        Me.labAutoBackupInterval.Size = New System.Drawing.Size(131, 13)
        Me.labAutoBackupInterval.TabIndex = 10
        Me.labAutoBackupInterval.Text = "Backup Interval (seconds)"
        '
        'ckbAutoBackup
        '
        Me.ckbAutoBackup.AutoSize = True
        Me.ckbAutoBackup.Checked = My.MySettings.Default.AutoBackup
        Me.ckbAutoBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbAutoBackup.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "AutoBackup", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbAutoBackup.Location = New System.Drawing.Point(9, 9)
        Me.ckbAutoBackup.Name = "ckbAutoBackup"
        Me.ckbAutoBackup.Size = New System.Drawing.Size(165, 17)
        Me.ckbAutoBackup.TabIndex = 5
        Me.ckbAutoBackup.Text = "Automatically Backup Models"
        Me.ckbAutoBackup.UseVisualStyleBackColor = True
        '
        'pbNullNodeImage
        '
        Me.pbNullNodeImage.Image = My.Resources.Resources.EmptyNode
        Me.pbNullNodeImage.Location = New System.Drawing.Point(269, 161)
        Me.pbNullNodeImage.Margin = New System.Windows.Forms.Padding(2)
        Me.pbNullNodeImage.Name = "pbNullNodeImage"
        Me.pbNullNodeImage.Size = New System.Drawing.Size(39, 37)
        Me.pbNullNodeImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbNullNodeImage.TabIndex = 8
        Me.pbNullNodeImage.TabStop = False
        '
        'ckbShowNullImage
        '
        Me.ckbShowNullImage.AutoSize = True
        Me.ckbShowNullImage.Checked = My.MySettings.Default.UseNullDiagramNodeImage
        Me.ckbShowNullImage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowNullImage.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "UseNullDiagramNodeImage", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbShowNullImage.Location = New System.Drawing.Point(17, 173)
        Me.ckbShowNullImage.Margin = New System.Windows.Forms.Padding(2)
        Me.ckbShowNullImage.Name = "ckbShowNullImage"
        Me.ckbShowNullImage.Size = New System.Drawing.Size(244, 17)
        Me.ckbShowNullImage.TabIndex = 7
        Me.ckbShowNullImage.Text = "Show Null Image for Empty Nodes on Diagram"
        Me.ckbShowNullImage.UseVisualStyleBackColor = True
        '
        'ckbZoomOut
        '
        Me.ckbZoomOut.AutoSize = True
        Me.ckbZoomOut.Checked = My.MySettings.Default.ZoomOutOnScroll
        Me.ckbZoomOut.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbZoomOut.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ZoomOutOnScroll", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbZoomOut.Location = New System.Drawing.Point(17, 133)
        Me.ckbZoomOut.Name = "ckbZoomOut"
        Me.ckbZoomOut.Size = New System.Drawing.Size(159, 17)
        Me.ckbZoomOut.TabIndex = 5
        Me.ckbZoomOut.Text = "Zoom Out on Diagram Scroll"
        Me.ckbZoomOut.UseVisualStyleBackColor = True
        '
        'ckbZoomIn
        '
        Me.ckbZoomIn.AutoSize = True
        Me.ckbZoomIn.Checked = My.MySettings.Default.ZoomInOnScroll
        Me.ckbZoomIn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbZoomIn.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ZoomInOnScroll", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbZoomIn.Location = New System.Drawing.Point(17, 110)
        Me.ckbZoomIn.Name = "ckbZoomIn"
        Me.ckbZoomIn.Size = New System.Drawing.Size(151, 17)
        Me.ckbZoomIn.TabIndex = 5
        Me.ckbZoomIn.Text = "Zoom In on Diagram Scroll"
        Me.ckbZoomIn.UseVisualStyleBackColor = True
        '
        'cbNav2InputOnError
        '
        Me.cbNav2InputOnError.AutoSize = True
        Me.cbNav2InputOnError.Checked = My.MySettings.Default.ShowInputOnErrorClick
        Me.cbNav2InputOnError.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbNav2InputOnError.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowInputOnErrorClick", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbNav2InputOnError.Location = New System.Drawing.Point(18, 40)
        Me.cbNav2InputOnError.Name = "cbNav2InputOnError"
        Me.cbNav2InputOnError.Size = New System.Drawing.Size(242, 17)
        Me.cbNav2InputOnError.TabIndex = 2
        Me.cbNav2InputOnError.Text = "Navigate to Input Panel With Error Navigation"
        Me.cbNav2InputOnError.UseVisualStyleBackColor = True
        '
        'ckCloseForms
        '
        Me.ckCloseForms.AutoSize = True
        Me.ckCloseForms.Checked = My.MySettings.Default.CloseForms
        Me.ckCloseForms.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "CloseForms", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckCloseForms.Location = New System.Drawing.Point(18, 17)
        Me.ckCloseForms.Name = "ckCloseForms"
        Me.ckCloseForms.Size = New System.Drawing.Size(169, 17)
        Me.ckCloseForms.TabIndex = 1
        Me.ckCloseForms.Text = "Close Forms When Navigating"
        Me.ckCloseForms.UseVisualStyleBackColor = True
        '
        'tpErrors
        '
        Me.tpErrors.Controls.Add(Me.cbShowTags)
        Me.tpErrors.Controls.Add(Me.ckbRTErrorCk)
        Me.tpErrors.Controls.Add(Me.ckbShowPreRunWarns)
        Me.tpErrors.Controls.Add(Me.ckbChngFormErrorCk)
        Me.tpErrors.Controls.Add(Me.ckbFileLoadErrors)
        Me.tpErrors.Location = New System.Drawing.Point(4, 22)
        Me.tpErrors.Name = "tpErrors"
        Me.tpErrors.Padding = New System.Windows.Forms.Padding(3)
        Me.tpErrors.Size = New System.Drawing.Size(501, 385)
        Me.tpErrors.TabIndex = 1
        Me.tpErrors.Text = "Error Checking"
        Me.tpErrors.UseVisualStyleBackColor = True
        '
        'cbShowTags
        '
        Me.cbShowTags.AutoSize = True
        Me.cbShowTags.Checked = My.MySettings.Default.ShowErrorTags
        Me.cbShowTags.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowErrorTags", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbShowTags.Location = New System.Drawing.Point(20, 109)
        Me.cbShowTags.Name = "cbShowTags"
        Me.cbShowTags.Size = New System.Drawing.Size(211, 17)
        Me.cbShowTags.TabIndex = 4
        Me.cbShowTags.Text = "Show Tags for All Errors and Messages"
        Me.cbShowTags.UseVisualStyleBackColor = True
        '
        'ckbRTErrorCk
        '
        Me.ckbRTErrorCk.AutoSize = True
        Me.ckbRTErrorCk.Checked = My.MySettings.Default.RealTimeErrorCheck
        Me.ckbRTErrorCk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbRTErrorCk.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "RealTimeErrorCheck", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbRTErrorCk.Location = New System.Drawing.Point(20, 17)
        Me.ckbRTErrorCk.Name = "ckbRTErrorCk"
        Me.ckbRTErrorCk.Size = New System.Drawing.Size(147, 17)
        Me.ckbRTErrorCk.TabIndex = 0
        Me.ckbRTErrorCk.Text = "Real Time Error Checking"
        Me.ckbRTErrorCk.UseVisualStyleBackColor = True
        '
        'ckbShowPreRunWarns
        '
        Me.ckbShowPreRunWarns.AutoSize = True
        Me.ckbShowPreRunWarns.Checked = My.MySettings.Default.ShowPreRunInputWarnings
        Me.ckbShowPreRunWarns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowPreRunWarns.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowPreRunInputWarnings", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbShowPreRunWarns.Location = New System.Drawing.Point(20, 86)
        Me.ckbShowPreRunWarns.Name = "ckbShowPreRunWarns"
        Me.ckbShowPreRunWarns.Size = New System.Drawing.Size(204, 17)
        Me.ckbShowPreRunWarns.TabIndex = 0
        Me.ckbShowPreRunWarns.Text = "Show Pre-Run Input Check Warnings"
        Me.ckbShowPreRunWarns.UseVisualStyleBackColor = True
        '
        'ckbChngFormErrorCk
        '
        Me.ckbChngFormErrorCk.AutoSize = True
        Me.ckbChngFormErrorCk.Checked = My.MySettings.Default.ChangeFormErrorCheck
        Me.ckbChngFormErrorCk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbChngFormErrorCk.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ChangeFormErrorCheck", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbChngFormErrorCk.Location = New System.Drawing.Point(20, 40)
        Me.ckbChngFormErrorCk.Name = "ckbChngFormErrorCk"
        Me.ckbChngFormErrorCk.Size = New System.Drawing.Size(198, 17)
        Me.ckbChngFormErrorCk.TabIndex = 0
        Me.ckbChngFormErrorCk.Text = "Check Errors When Changing Forms"
        Me.ckbChngFormErrorCk.UseVisualStyleBackColor = True
        '
        'ckbFileLoadErrors
        '
        Me.ckbFileLoadErrors.AutoSize = True
        Me.ckbFileLoadErrors.Checked = My.MySettings.Default.ShowFileLoadErrors
        Me.ckbFileLoadErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbFileLoadErrors.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowFileLoadErrors", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbFileLoadErrors.Location = New System.Drawing.Point(20, 63)
        Me.ckbFileLoadErrors.Name = "ckbFileLoadErrors"
        Me.ckbFileLoadErrors.Size = New System.Drawing.Size(129, 17)
        Me.ckbFileLoadErrors.TabIndex = 0
        Me.ckbFileLoadErrors.Text = "Show File Load Errors"
        Me.ckbFileLoadErrors.UseVisualStyleBackColor = True
        '
        'frmEditSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 411)
        Me.Controls.Add(Me.tcSettings)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEditSettings"
        Me.Text = "Application Settings"
        Me.tcSettings.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.panExecDBMgr.ResumeLayout(False)
        Me.panExecDBMgr.PerformLayout()
        Me.panBackup.ResumeLayout(False)
        Me.panBackup.PerformLayout()
        CType(Me.pbNullNodeImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpErrors.ResumeLayout(False)
        Me.tpErrors.PerformLayout()
        CType(Me.MyApplicationBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FrmEditSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents tcSettings As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpGeneral As System.Windows.Forms.TabPage
    Protected Friend WithEvents cbNav2InputOnError As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckCloseForms As System.Windows.Forms.CheckBox
    Protected Friend WithEvents FrmEditSettingsBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ckbRunDBMgr As CheckBox
    Protected Friend WithEvents MyApplicationBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ckbZoomOut As CheckBox
    Protected Friend WithEvents ckbZoomIn As CheckBox
    Protected Friend WithEvents btnRestart As Button
    Protected Friend WithEvents pbNullNodeImage As PictureBox
    Protected Friend WithEvents ckbShowNullImage As CheckBox
    Protected Friend WithEvents tpErrors As TabPage
    Protected Friend WithEvents ckbRTErrorCk As CheckBox
    Protected Friend WithEvents ckbShowPreRunWarns As CheckBox
    Protected Friend WithEvents ckbChngFormErrorCk As CheckBox
    Protected Friend WithEvents ckbFileLoadErrors As CheckBox
    Protected Friend WithEvents ckbAutoBackup As CheckBox
    Protected Friend WithEvents labAutoBackupInterval As Label
    Protected Friend WithEvents txtAutoBackupInterval As TextBox
    Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents panExecDBMgr As Panel
    Friend WithEvents panBackup As Panel
    Protected Friend WithEvents cbShowTags As CheckBox
End Class
