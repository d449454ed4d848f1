<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditSettings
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
        Me.tcSettings = New System.Windows.Forms.TabControl()
        Me.tpGeneral = New System.Windows.Forms.TabPage()
        Me.cbShowTags = New System.Windows.Forms.CheckBox()
        Me.cbNav2InputOnError = New System.Windows.Forms.CheckBox()
        Me.ckCloseForms = New System.Windows.Forms.CheckBox()
        Me.ckbShowPreRunWarns = New System.Windows.Forms.CheckBox()
        Me.ckbFileLoadErrors = New System.Windows.Forms.CheckBox()
        Me.ckbChngFormErrorCk = New System.Windows.Forms.CheckBox()
        Me.ckbRTErrorCk = New System.Windows.Forms.CheckBox()
        Me.tcSettings.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcSettings
        '
        Me.tcSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcSettings.Controls.Add(Me.tpGeneral)
        Me.tcSettings.Location = New System.Drawing.Point(5, 12)
        Me.tcSettings.Name = "tcSettings"
        Me.tcSettings.SelectedIndex = 0
        Me.tcSettings.Size = New System.Drawing.Size(492, 376)
        Me.tcSettings.TabIndex = 11
        '
        'tpGeneral
        '
        Me.tpGeneral.Controls.Add(Me.cbShowTags)
        Me.tpGeneral.Controls.Add(Me.cbNav2InputOnError)
        Me.tpGeneral.Controls.Add(Me.ckCloseForms)
        Me.tpGeneral.Controls.Add(Me.ckbShowPreRunWarns)
        Me.tpGeneral.Controls.Add(Me.ckbFileLoadErrors)
        Me.tpGeneral.Controls.Add(Me.ckbChngFormErrorCk)
        Me.tpGeneral.Controls.Add(Me.ckbRTErrorCk)
        Me.tpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGeneral.Size = New System.Drawing.Size(484, 350)
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Text = "General"
        Me.tpGeneral.UseVisualStyleBackColor = True
        '
        'cbShowTags
        '
        Me.cbShowTags.AutoSize = True
        Me.cbShowTags.Checked = My.MySettings.Default.ShowErrorTags
        Me.cbShowTags.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowErrorTags", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbShowTags.Location = New System.Drawing.Point(22, 198)
        Me.cbShowTags.Name = "cbShowTags"
        Me.cbShowTags.Size = New System.Drawing.Size(211, 17)
        Me.cbShowTags.TabIndex = 3
        Me.cbShowTags.Text = "Show Tags for All Errors and Messages"
        Me.cbShowTags.UseVisualStyleBackColor = True
        '
        'cbNav2InputOnError
        '
        Me.cbNav2InputOnError.AutoSize = True
        Me.cbNav2InputOnError.Checked = My.MySettings.Default.ShowInputOnErrorClick
        Me.cbNav2InputOnError.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbNav2InputOnError.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowInputOnErrorClick", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbNav2InputOnError.Location = New System.Drawing.Point(22, 175)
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
        Me.ckCloseForms.Location = New System.Drawing.Point(22, 152)
        Me.ckCloseForms.Name = "ckCloseForms"
        Me.ckCloseForms.Size = New System.Drawing.Size(169, 17)
        Me.ckCloseForms.TabIndex = 1
        Me.ckCloseForms.Text = "Close Forms When Navigating"
        Me.ckCloseForms.UseVisualStyleBackColor = True
        '
        'ckbShowPreRunWarns
        '
        Me.ckbShowPreRunWarns.AutoSize = True
        Me.ckbShowPreRunWarns.Checked = My.MySettings.Default.ShowPreRunInputWarnings
        Me.ckbShowPreRunWarns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowPreRunWarns.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowPreRunInputWarnings", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbShowPreRunWarns.Location = New System.Drawing.Point(22, 86)
        Me.ckbShowPreRunWarns.Name = "ckbShowPreRunWarns"
        Me.ckbShowPreRunWarns.Size = New System.Drawing.Size(204, 17)
        Me.ckbShowPreRunWarns.TabIndex = 0
        Me.ckbShowPreRunWarns.Text = "Show Pre-Run Input Check Warnings"
        Me.ckbShowPreRunWarns.UseVisualStyleBackColor = True
        '
        'ckbFileLoadErrors
        '
        Me.ckbFileLoadErrors.AutoSize = True
        Me.ckbFileLoadErrors.Checked = My.MySettings.Default.ShowFileLoadErrors
        Me.ckbFileLoadErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbFileLoadErrors.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ShowFileLoadErrors", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbFileLoadErrors.Location = New System.Drawing.Point(22, 63)
        Me.ckbFileLoadErrors.Name = "ckbFileLoadErrors"
        Me.ckbFileLoadErrors.Size = New System.Drawing.Size(129, 17)
        Me.ckbFileLoadErrors.TabIndex = 0
        Me.ckbFileLoadErrors.Text = "Show File Load Errors"
        Me.ckbFileLoadErrors.UseVisualStyleBackColor = True
        '
        'ckbChngFormErrorCk
        '
        Me.ckbChngFormErrorCk.AutoSize = True
        Me.ckbChngFormErrorCk.Checked = My.MySettings.Default.ChangeFormErrorCheck
        Me.ckbChngFormErrorCk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbChngFormErrorCk.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ChangeFormErrorCheck", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbChngFormErrorCk.Location = New System.Drawing.Point(22, 40)
        Me.ckbChngFormErrorCk.Name = "ckbChngFormErrorCk"
        Me.ckbChngFormErrorCk.Size = New System.Drawing.Size(198, 17)
        Me.ckbChngFormErrorCk.TabIndex = 0
        Me.ckbChngFormErrorCk.Text = "Check Errors When Changing Forms"
        Me.ckbChngFormErrorCk.UseVisualStyleBackColor = True
        '
        'ckbRTErrorCk
        '
        Me.ckbRTErrorCk.AutoSize = True
        Me.ckbRTErrorCk.Checked = My.MySettings.Default.RealTimeErrorCheck
        Me.ckbRTErrorCk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbRTErrorCk.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "RealTimeErrorCheck", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbRTErrorCk.Location = New System.Drawing.Point(22, 17)
        Me.ckbRTErrorCk.Name = "ckbRTErrorCk"
        Me.ckbRTErrorCk.Size = New System.Drawing.Size(147, 17)
        Me.ckbRTErrorCk.TabIndex = 0
        Me.ckbRTErrorCk.Text = "Real Time Error Checking"
        Me.ckbRTErrorCk.UseVisualStyleBackColor = True
        '
        'frmEditSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 400)
        Me.Controls.Add(Me.tcSettings)
        Me.Name = "frmEditSettings"
        Me.Text = "Application Settings"
        Me.tcSettings.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents tcSettings As TabControl
    Protected Friend WithEvents tpGeneral As TabPage
    Protected Friend WithEvents ckbRTErrorCk As CheckBox
    Protected Friend WithEvents ckbChngFormErrorCk As CheckBox
    Protected Friend WithEvents ckbFileLoadErrors As CheckBox
    Protected Friend WithEvents ckbShowPreRunWarns As CheckBox
    Protected Friend WithEvents cbShowTags As CheckBox
    Protected Friend WithEvents cbNav2InputOnError As CheckBox
    Protected Friend WithEvents ckCloseForms As CheckBox
End Class
