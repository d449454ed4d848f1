<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGenerateWindData
    Inherits C1.Win.C1Input.DropDownForm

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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnGenerate = New System.Windows.Forms.Button()
        Me.gbNoise = New System.Windows.Forms.GroupBox()
        Me.txtMean = New System.Windows.Forms.TextBox()
        Me.DataGeneratorConfigBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblMean = New System.Windows.Forms.Label()
        Me.lblStdDev = New System.Windows.Forms.Label()
        Me.txtStdDev = New System.Windows.Forms.TextBox()
        Me.gbDailySine = New System.Windows.Forms.GroupBox()
        Me.lblDailyAmp = New System.Windows.Forms.Label()
        Me.txtDailyAmp = New System.Windows.Forms.TextBox()
        Me.lblDailyPhase = New System.Windows.Forms.Label()
        Me.txtDailyPhase = New System.Windows.Forms.TextBox()
        Me.gbYearlySine = New System.Windows.Forms.GroupBox()
        Me.lblYearlyAmp = New System.Windows.Forms.Label()
        Me.txtYearlyAmp = New System.Windows.Forms.TextBox()
        Me.txtYearlyPhase = New System.Windows.Forms.TextBox()
        Me.lblYearlyPhase = New System.Windows.Forms.Label()
        Me.gbNoise.SuspendLayout()
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDailySine.SuspendLayout()
        Me.gbYearlySine.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(127, 256)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(102, 23)
        Me.btnCancel.TabIndex = 75
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnGenerate
        '
        Me.btnGenerate.Location = New System.Drawing.Point(12, 256)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(102, 23)
        Me.btnGenerate.TabIndex = 74
        Me.btnGenerate.Text = "Generate"
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'gbNoise
        '
        Me.gbNoise.Controls.Add(Me.txtMean)
        Me.gbNoise.Controls.Add(Me.lblMean)
        Me.gbNoise.Controls.Add(Me.lblStdDev)
        Me.gbNoise.Controls.Add(Me.txtStdDev)
        Me.gbNoise.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbNoise.Location = New System.Drawing.Point(12, 172)
        Me.gbNoise.Name = "gbNoise"
        Me.gbNoise.Size = New System.Drawing.Size(217, 78)
        Me.gbNoise.TabIndex = 78
        Me.gbNoise.TabStop = False
        Me.gbNoise.Text = "Gaussian Noise"
        '
        'txtMean
        '
        Me.txtMean.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "Mean", True))
        Me.txtMean.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMean.Location = New System.Drawing.Point(163, 19)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.Size = New System.Drawing.Size(48, 20)
        Me.txtMean.TabIndex = 64
        '
        'DataGeneratorConfigBindingSource
        '
        Me.DataGeneratorConfigBindingSource.DataSource = GetType(Global.MDT.DataGeneratorConfig)
        '
        'lblMean
        '
        Me.lblMean.AutoSize = True
        Me.lblMean.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMean.Location = New System.Drawing.Point(8, 22)
        Me.lblMean.Name = "lblMean"
        Me.lblMean.Size = New System.Drawing.Size(37, 13)
        Me.lblMean.TabIndex = 63
        Me.lblMean.Text = "Mean:"
        '
        'lblStdDev
        '
        Me.lblStdDev.AutoSize = True
        Me.lblStdDev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStdDev.Location = New System.Drawing.Point(8, 48)
        Me.lblStdDev.Name = "lblStdDev"
        Me.lblStdDev.Size = New System.Drawing.Size(101, 13)
        Me.lblStdDev.TabIndex = 65
        Me.lblStdDev.Text = "Standard Deviation:"
        '
        'txtStdDev
        '
        Me.txtStdDev.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "StdDev", True))
        Me.txtStdDev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStdDev.Location = New System.Drawing.Point(163, 45)
        Me.txtStdDev.Name = "txtStdDev"
        Me.txtStdDev.Size = New System.Drawing.Size(48, 20)
        Me.txtStdDev.TabIndex = 66
        '
        'gbDailySine
        '
        Me.gbDailySine.Controls.Add(Me.lblDailyAmp)
        Me.gbDailySine.Controls.Add(Me.txtDailyAmp)
        Me.gbDailySine.Controls.Add(Me.lblDailyPhase)
        Me.gbDailySine.Controls.Add(Me.txtDailyPhase)
        Me.gbDailySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDailySine.Location = New System.Drawing.Point(12, 94)
        Me.gbDailySine.Name = "gbDailySine"
        Me.gbDailySine.Size = New System.Drawing.Size(217, 72)
        Me.gbDailySine.TabIndex = 77
        Me.gbDailySine.TabStop = False
        Me.gbDailySine.Text = "Daily Sinusoidal Variation"
        '
        'lblDailyAmp
        '
        Me.lblDailyAmp.AutoSize = True
        Me.lblDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDailyAmp.Location = New System.Drawing.Point(9, 25)
        Me.lblDailyAmp.Name = "lblDailyAmp"
        Me.lblDailyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblDailyAmp.TabIndex = 63
        Me.lblDailyAmp.Text = "Amplitude:"
        '
        'txtDailyAmp
        '
        Me.txtDailyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyAmplitude", True))
        Me.txtDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyAmp.Location = New System.Drawing.Point(163, 20)
        Me.txtDailyAmp.Name = "txtDailyAmp"
        Me.txtDailyAmp.Size = New System.Drawing.Size(48, 20)
        Me.txtDailyAmp.TabIndex = 64
        '
        'lblDailyPhase
        '
        Me.lblDailyPhase.AutoSize = True
        Me.lblDailyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDailyPhase.Location = New System.Drawing.Point(9, 51)
        Me.lblDailyPhase.Name = "lblDailyPhase"
        Me.lblDailyPhase.Size = New System.Drawing.Size(113, 13)
        Me.lblDailyPhase.TabIndex = 61
        Me.lblDailyPhase.Text = "Phase Shift (Degrees):"
        '
        'txtDailyPhase
        '
        Me.txtDailyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyPhase", True))
        Me.txtDailyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyPhase.Location = New System.Drawing.Point(163, 46)
        Me.txtDailyPhase.Name = "txtDailyPhase"
        Me.txtDailyPhase.Size = New System.Drawing.Size(48, 20)
        Me.txtDailyPhase.TabIndex = 62
        '
        'gbYearlySine
        '
        Me.gbYearlySine.Controls.Add(Me.lblYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.txtYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.txtYearlyPhase)
        Me.gbYearlySine.Controls.Add(Me.lblYearlyPhase)
        Me.gbYearlySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbYearlySine.Location = New System.Drawing.Point(12, 12)
        Me.gbYearlySine.Name = "gbYearlySine"
        Me.gbYearlySine.Size = New System.Drawing.Size(217, 76)
        Me.gbYearlySine.TabIndex = 76
        Me.gbYearlySine.TabStop = False
        Me.gbYearlySine.Text = "Yearly Sinusoidal Variation"
        '
        'lblYearlyAmp
        '
        Me.lblYearlyAmp.AutoSize = True
        Me.lblYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearlyAmp.Location = New System.Drawing.Point(9, 25)
        Me.lblYearlyAmp.Name = "lblYearlyAmp"
        Me.lblYearlyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblYearlyAmp.TabIndex = 61
        Me.lblYearlyAmp.Text = "Amplitude:"
        '
        'txtYearlyAmp
        '
        Me.txtYearlyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyAmplitude", True))
        Me.txtYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyAmp.Location = New System.Drawing.Point(163, 22)
        Me.txtYearlyAmp.Name = "txtYearlyAmp"
        Me.txtYearlyAmp.Size = New System.Drawing.Size(48, 20)
        Me.txtYearlyAmp.TabIndex = 62
        '
        'txtYearlyPhase
        '
        Me.txtYearlyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyPhase", True))
        Me.txtYearlyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyPhase.Location = New System.Drawing.Point(163, 48)
        Me.txtYearlyPhase.Name = "txtYearlyPhase"
        Me.txtYearlyPhase.Size = New System.Drawing.Size(48, 20)
        Me.txtYearlyPhase.TabIndex = 60
        '
        'lblYearlyPhase
        '
        Me.lblYearlyPhase.AutoSize = True
        Me.lblYearlyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearlyPhase.Location = New System.Drawing.Point(9, 51)
        Me.lblYearlyPhase.Name = "lblYearlyPhase"
        Me.lblYearlyPhase.Size = New System.Drawing.Size(113, 13)
        Me.lblYearlyPhase.TabIndex = 59
        Me.lblYearlyPhase.Text = "Phase Shift (Degrees):"
        '
        'ucGenerateWindData
        '
        Me.AcceptButton = Me.btnGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(238, 285)
        Me.Controls.Add(Me.gbNoise)
        Me.Controls.Add(Me.gbDailySine)
        Me.Controls.Add(Me.gbYearlySine)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnGenerate)
        Me.Name = "ucGenerateWindData"
        Me.gbNoise.ResumeLayout(False)
        Me.gbNoise.PerformLayout()
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDailySine.ResumeLayout(False)
        Me.gbDailySine.PerformLayout()
        Me.gbYearlySine.ResumeLayout(False)
        Me.gbYearlySine.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Protected Friend WithEvents DataGeneratorConfigBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gbNoise As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtMean As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblMean As System.Windows.Forms.Label
    Protected Friend WithEvents lblStdDev As System.Windows.Forms.Label
    Protected Friend WithEvents txtStdDev As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbDailySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents lblDailyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents txtDailyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbYearlySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtYearlyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblYearlyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents lblYearlyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents txtYearlyAmp As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblDailyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents txtDailyAmp As System.Windows.Forms.TextBox
End Class
