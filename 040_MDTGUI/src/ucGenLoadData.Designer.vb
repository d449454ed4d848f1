<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGenLoadData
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucGenLoadData))
        Me.txtStdDev = New System.Windows.Forms.TextBox
        Me.DataGeneratorConfigBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblStdDev = New System.Windows.Forms.Label
        Me.txtMean = New System.Windows.Forms.TextBox
        Me.lblMean = New System.Windows.Forms.Label
        Me.txtDailyPhase = New System.Windows.Forms.TextBox
        Me.lblDailyPhase = New System.Windows.Forms.Label
        Me.txtYearlyPhase = New System.Windows.Forms.TextBox
        Me.lblYearlyPhase = New System.Windows.Forms.Label
        Me.txtDailyAmp = New System.Windows.Forms.TextBox
        Me.lblDailyAmp = New System.Windows.Forms.Label
        Me.txtYearlyAmp = New System.Windows.Forms.TextBox
        Me.lblYearlyAmp = New System.Windows.Forms.Label
        Me.txtBaseMag = New System.Windows.Forms.TextBox
        Me.lblBaseMag = New System.Windows.Forms.Label
        Me.gbYearlySine = New System.Windows.Forms.GroupBox
        Me.gbDailySine = New System.Windows.Forms.GroupBox
        Me.gbNoise = New System.Windows.Forms.GroupBox
        Me.btnGenerate = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tcControls = New System.Windows.Forms.TabControl
        Me.tpSimpleControls = New System.Windows.Forms.TabPage
        Me.gbDataProps = New System.Windows.Forms.GroupBox
        Me.labSimpBaseMag = New System.Windows.Forms.Label
        Me.txtSimpBaseMag = New System.Windows.Forms.TextBox
        Me.labTOD = New System.Windows.Forms.Label
        Me.labNoise = New System.Windows.Forms.Label
        Me.labMonth = New System.Windows.Forms.Label
        Me.tbPeakTOD = New System.Windows.Forms.TrackBar
        Me.labPeakMonth2 = New System.Windows.Forms.Label
        Me.labPeakTOD = New System.Windows.Forms.Label
        Me.tbPeakMonth = New System.Windows.Forms.TrackBar
        Me.tbNoisiness = New System.Windows.Forms.TrackBar
        Me.labAvgPeak = New System.Windows.Forms.Label
        Me.labDifferential = New System.Windows.Forms.Label
        Me.txtAvgPeak = New System.Windows.Forms.TextBox
        Me.tbPeakDifferential = New System.Windows.Forms.TextBox
        Me.tpDetailedControls = New System.Windows.Forms.TabPage
        Me.chartData = New C1.Win.C1Chart.C1Chart
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbYearlySine.SuspendLayout()
        Me.gbDailySine.SuspendLayout()
        Me.gbNoise.SuspendLayout()
        Me.tcControls.SuspendLayout()
        Me.tpSimpleControls.SuspendLayout()
        Me.gbDataProps.SuspendLayout()
        CType(Me.tbPeakTOD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPeakMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbNoisiness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpDetailedControls.SuspendLayout()
        CType(Me.chartData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtStdDev
        '
        Me.txtStdDev.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "NoiseStdDev", True))
        Me.txtStdDev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStdDev.Location = New System.Drawing.Point(163, 45)
        Me.txtStdDev.Name = "txtStdDev"
        Me.txtStdDev.Size = New System.Drawing.Size(48, 20)
        Me.txtStdDev.TabIndex = 66
        '
        'DataGeneratorConfigBindingSource
        '
        Me.DataGeneratorConfigBindingSource.DataSource = GetType(DataGeneratorConfig)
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
        'txtMean
        '
        Me.txtMean.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "NoiseMean", True))
        Me.txtMean.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMean.Location = New System.Drawing.Point(163, 19)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.Size = New System.Drawing.Size(48, 20)
        Me.txtMean.TabIndex = 64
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
        'txtDailyPhase
        '
        Me.txtDailyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyPhase", True))
        Me.txtDailyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyPhase.Location = New System.Drawing.Point(163, 45)
        Me.txtDailyPhase.Name = "txtDailyPhase"
        Me.txtDailyPhase.Size = New System.Drawing.Size(48, 20)
        Me.txtDailyPhase.TabIndex = 62
        '
        'lblDailyPhase
        '
        Me.lblDailyPhase.AutoSize = True
        Me.lblDailyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDailyPhase.Location = New System.Drawing.Point(9, 50)
        Me.lblDailyPhase.Name = "lblDailyPhase"
        Me.lblDailyPhase.Size = New System.Drawing.Size(113, 13)
        Me.lblDailyPhase.TabIndex = 61
        Me.lblDailyPhase.Text = "Phase Shift (Degrees):"
        '
        'txtYearlyPhase
        '
        Me.txtYearlyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyPhase", True))
        Me.txtYearlyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyPhase.Location = New System.Drawing.Point(163, 45)
        Me.txtYearlyPhase.Name = "txtYearlyPhase"
        Me.txtYearlyPhase.Size = New System.Drawing.Size(48, 20)
        Me.txtYearlyPhase.TabIndex = 60
        '
        'lblYearlyPhase
        '
        Me.lblYearlyPhase.AutoSize = True
        Me.lblYearlyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearlyPhase.Location = New System.Drawing.Point(9, 48)
        Me.lblYearlyPhase.Name = "lblYearlyPhase"
        Me.lblYearlyPhase.Size = New System.Drawing.Size(113, 13)
        Me.lblYearlyPhase.TabIndex = 59
        Me.lblYearlyPhase.Text = "Phase Shift (Degrees):"
        '
        'txtDailyAmp
        '
        Me.txtDailyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyAmplitude", True))
        Me.txtDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyAmp.Location = New System.Drawing.Point(163, 19)
        Me.txtDailyAmp.Name = "txtDailyAmp"
        Me.txtDailyAmp.Size = New System.Drawing.Size(48, 20)
        Me.txtDailyAmp.TabIndex = 58
        '
        'lblDailyAmp
        '
        Me.lblDailyAmp.AutoSize = True
        Me.lblDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDailyAmp.Location = New System.Drawing.Point(9, 24)
        Me.lblDailyAmp.Name = "lblDailyAmp"
        Me.lblDailyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblDailyAmp.TabIndex = 57
        Me.lblDailyAmp.Text = "Amplitude:"
        '
        'txtYearlyAmp
        '
        Me.txtYearlyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyAmplitude", True))
        Me.txtYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyAmp.Location = New System.Drawing.Point(163, 19)
        Me.txtYearlyAmp.Name = "txtYearlyAmp"
        Me.txtYearlyAmp.Size = New System.Drawing.Size(48, 20)
        Me.txtYearlyAmp.TabIndex = 56
        '
        'lblYearlyAmp
        '
        Me.lblYearlyAmp.AutoSize = True
        Me.lblYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearlyAmp.Location = New System.Drawing.Point(9, 22)
        Me.lblYearlyAmp.Name = "lblYearlyAmp"
        Me.lblYearlyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblYearlyAmp.TabIndex = 55
        Me.lblYearlyAmp.Text = "Amplitude:"
        '
        'txtBaseMag
        '
        Me.txtBaseMag.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "OverallShift", True))
        Me.txtBaseMag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBaseMag.Location = New System.Drawing.Point(169, 5)
        Me.txtBaseMag.Name = "txtBaseMag"
        Me.txtBaseMag.Size = New System.Drawing.Size(48, 20)
        Me.txtBaseMag.TabIndex = 68
        '
        'lblBaseMag
        '
        Me.lblBaseMag.AutoSize = True
        Me.lblBaseMag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaseMag.Location = New System.Drawing.Point(6, 8)
        Me.lblBaseMag.Name = "lblBaseMag"
        Me.lblBaseMag.Size = New System.Drawing.Size(122, 13)
        Me.lblBaseMag.TabIndex = 67
        Me.lblBaseMag.Text = "Baseline Magnitude:"
        '
        'gbYearlySine
        '
        Me.gbYearlySine.Controls.Add(Me.txtYearlyPhase)
        Me.gbYearlySine.Controls.Add(Me.lblYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.txtYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.lblYearlyPhase)
        Me.gbYearlySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbYearlySine.Location = New System.Drawing.Point(6, 31)
        Me.gbYearlySine.Name = "gbYearlySine"
        Me.gbYearlySine.Size = New System.Drawing.Size(217, 68)
        Me.gbYearlySine.TabIndex = 69
        Me.gbYearlySine.TabStop = False
        Me.gbYearlySine.Text = "Yearly Sinusoidal Variation"
        '
        'gbDailySine
        '
        Me.gbDailySine.Controls.Add(Me.lblDailyAmp)
        Me.gbDailySine.Controls.Add(Me.txtDailyAmp)
        Me.gbDailySine.Controls.Add(Me.lblDailyPhase)
        Me.gbDailySine.Controls.Add(Me.txtDailyPhase)
        Me.gbDailySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDailySine.Location = New System.Drawing.Point(6, 105)
        Me.gbDailySine.Name = "gbDailySine"
        Me.gbDailySine.Size = New System.Drawing.Size(217, 71)
        Me.gbDailySine.TabIndex = 70
        Me.gbDailySine.TabStop = False
        Me.gbDailySine.Text = "Daily Sinusoidal Variation"
        '
        'gbNoise
        '
        Me.gbNoise.Controls.Add(Me.txtMean)
        Me.gbNoise.Controls.Add(Me.lblMean)
        Me.gbNoise.Controls.Add(Me.lblStdDev)
        Me.gbNoise.Controls.Add(Me.txtStdDev)
        Me.gbNoise.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbNoise.Location = New System.Drawing.Point(6, 182)
        Me.gbNoise.Name = "gbNoise"
        Me.gbNoise.Size = New System.Drawing.Size(217, 78)
        Me.gbNoise.TabIndex = 71
        Me.gbNoise.TabStop = False
        Me.gbNoise.Text = "Gaussian Noise"
        '
        'btnGenerate
        '
        Me.btnGenerate.Location = New System.Drawing.Point(28, 311)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(102, 23)
        Me.btnGenerate.TabIndex = 72
        Me.btnGenerate.Text = "Generate"
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(143, 311)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(102, 23)
        Me.btnCancel.TabIndex = 73
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tcControls
        '
        Me.tcControls.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tcControls.Controls.Add(Me.tpSimpleControls)
        Me.tcControls.Controls.Add(Me.tpDetailedControls)
        Me.tcControls.Location = New System.Drawing.Point(3, 3)
        Me.tcControls.Multiline = True
        Me.tcControls.Name = "tcControls"
        Me.tcControls.SelectedIndex = 0
        Me.tcControls.Size = New System.Drawing.Size(256, 302)
        Me.tcControls.TabIndex = 75
        '
        'tpSimpleControls
        '
        Me.tpSimpleControls.Controls.Add(Me.gbDataProps)
        Me.tpSimpleControls.Location = New System.Drawing.Point(23, 4)
        Me.tpSimpleControls.Name = "tpSimpleControls"
        Me.tpSimpleControls.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSimpleControls.Size = New System.Drawing.Size(229, 294)
        Me.tpSimpleControls.TabIndex = 1
        Me.tpSimpleControls.Text = "Simple Controls"
        Me.tpSimpleControls.UseVisualStyleBackColor = True
        '
        'gbDataProps
        '
        Me.gbDataProps.Controls.Add(Me.labSimpBaseMag)
        Me.gbDataProps.Controls.Add(Me.txtSimpBaseMag)
        Me.gbDataProps.Controls.Add(Me.labTOD)
        Me.gbDataProps.Controls.Add(Me.labNoise)
        Me.gbDataProps.Controls.Add(Me.labMonth)
        Me.gbDataProps.Controls.Add(Me.tbPeakTOD)
        Me.gbDataProps.Controls.Add(Me.labPeakMonth2)
        Me.gbDataProps.Controls.Add(Me.labPeakTOD)
        Me.gbDataProps.Controls.Add(Me.tbPeakMonth)
        Me.gbDataProps.Controls.Add(Me.tbNoisiness)
        Me.gbDataProps.Controls.Add(Me.labAvgPeak)
        Me.gbDataProps.Controls.Add(Me.labDifferential)
        Me.gbDataProps.Controls.Add(Me.txtAvgPeak)
        Me.gbDataProps.Controls.Add(Me.tbPeakDifferential)
        Me.gbDataProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDataProps.Location = New System.Drawing.Point(3, 3)
        Me.gbDataProps.Name = "gbDataProps"
        Me.gbDataProps.Size = New System.Drawing.Size(223, 288)
        Me.gbDataProps.TabIndex = 1
        Me.gbDataProps.TabStop = False
        Me.gbDataProps.Text = "Data Properties"
        '
        'labSimpBaseMag
        '
        Me.labSimpBaseMag.AutoSize = True
        Me.labSimpBaseMag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSimpBaseMag.Location = New System.Drawing.Point(9, 26)
        Me.labSimpBaseMag.Name = "labSimpBaseMag"
        Me.labSimpBaseMag.Size = New System.Drawing.Size(122, 13)
        Me.labSimpBaseMag.TabIndex = 69
        Me.labSimpBaseMag.Text = "Baseline Magnitude:"
        '
        'txtSimpBaseMag
        '
        Me.txtSimpBaseMag.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "OverallShift", True))
        Me.txtSimpBaseMag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSimpBaseMag.Location = New System.Drawing.Point(172, 23)
        Me.txtSimpBaseMag.Name = "txtSimpBaseMag"
        Me.txtSimpBaseMag.Size = New System.Drawing.Size(48, 20)
        Me.txtSimpBaseMag.TabIndex = 70
        '
        'labTOD
        '
        Me.labTOD.AutoSize = True
        Me.labTOD.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.labTOD.Location = New System.Drawing.Point(112, 169)
        Me.labTOD.Name = "labTOD"
        Me.labTOD.Size = New System.Drawing.Size(30, 13)
        Me.labTOD.TabIndex = 8
        Me.labTOD.Text = "Time"
        '
        'labNoise
        '
        Me.labNoise.AutoSize = True
        Me.labNoise.Location = New System.Drawing.Point(7, 223)
        Me.labNoise.Name = "labNoise"
        Me.labNoise.Size = New System.Drawing.Size(52, 13)
        Me.labNoise.TabIndex = 5
        Me.labNoise.Text = "Noisiness"
        '
        'labMonth
        '
        Me.labMonth.AutoSize = True
        Me.labMonth.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.labMonth.Location = New System.Drawing.Point(90, 53)
        Me.labMonth.Name = "labMonth"
        Me.labMonth.Size = New System.Drawing.Size(37, 13)
        Me.labMonth.TabIndex = 6
        Me.labMonth.Text = "Month"
        '
        'tbPeakTOD
        '
        Me.tbPeakTOD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPeakTOD.LargeChange = 10
        Me.tbPeakTOD.Location = New System.Drawing.Point(7, 185)
        Me.tbPeakTOD.Maximum = 270
        Me.tbPeakTOD.Minimum = -90
        Me.tbPeakTOD.Name = "tbPeakTOD"
        Me.tbPeakTOD.Size = New System.Drawing.Size(210, 45)
        Me.tbPeakTOD.SmallChange = 2
        Me.tbPeakTOD.TabIndex = 4
        Me.tbPeakTOD.Value = -90
        '
        'labPeakMonth2
        '
        Me.labPeakMonth2.AutoSize = True
        Me.labPeakMonth2.Location = New System.Drawing.Point(7, 53)
        Me.labPeakMonth2.Name = "labPeakMonth2"
        Me.labPeakMonth2.Size = New System.Drawing.Size(65, 13)
        Me.labPeakMonth2.TabIndex = 5
        Me.labPeakMonth2.Text = "Peak Month"
        '
        'labPeakTOD
        '
        Me.labPeakTOD.AutoSize = True
        Me.labPeakTOD.Location = New System.Drawing.Point(7, 169)
        Me.labPeakTOD.Name = "labPeakTOD"
        Me.labPeakTOD.Size = New System.Drawing.Size(92, 13)
        Me.labPeakTOD.TabIndex = 5
        Me.labPeakTOD.Text = "Peak Time of Day"
        '
        'tbPeakMonth
        '
        Me.tbPeakMonth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPeakMonth.LargeChange = 10
        Me.tbPeakMonth.Location = New System.Drawing.Point(8, 69)
        Me.tbPeakMonth.Maximum = 270
        Me.tbPeakMonth.Minimum = -90
        Me.tbPeakMonth.Name = "tbPeakMonth"
        Me.tbPeakMonth.Size = New System.Drawing.Size(210, 45)
        Me.tbPeakMonth.SmallChange = 2
        Me.tbPeakMonth.TabIndex = 4
        Me.tbPeakMonth.Value = -90
        '
        'tbNoisiness
        '
        Me.tbNoisiness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbNoisiness.LargeChange = 10
        Me.tbNoisiness.Location = New System.Drawing.Point(8, 239)
        Me.tbNoisiness.Maximum = 100
        Me.tbNoisiness.Name = "tbNoisiness"
        Me.tbNoisiness.Size = New System.Drawing.Size(211, 45)
        Me.tbNoisiness.SmallChange = 2
        Me.tbNoisiness.TabIndex = 4
        '
        'labAvgPeak
        '
        Me.labAvgPeak.AutoSize = True
        Me.labAvgPeak.Location = New System.Drawing.Point(9, 123)
        Me.labAvgPeak.Name = "labAvgPeak"
        Me.labAvgPeak.Size = New System.Drawing.Size(101, 13)
        Me.labAvgPeak.TabIndex = 3
        Me.labAvgPeak.Text = "Average Daily Peak"
        '
        'labDifferential
        '
        Me.labDifferential.AutoSize = True
        Me.labDifferential.Location = New System.Drawing.Point(9, 149)
        Me.labDifferential.Name = "labDifferential"
        Me.labDifferential.Size = New System.Drawing.Size(134, 13)
        Me.labDifferential.TabIndex = 3
        Me.labDifferential.Text = "Daily Peak Differential (+/-)"
        '
        'txtAvgPeak
        '
        Me.txtAvgPeak.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAvgPeak.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyAmplitude", True))
        Me.txtAvgPeak.Location = New System.Drawing.Point(152, 120)
        Me.txtAvgPeak.Name = "txtAvgPeak"
        Me.txtAvgPeak.Size = New System.Drawing.Size(68, 20)
        Me.txtAvgPeak.TabIndex = 2
        '
        'tbPeakDifferential
        '
        Me.tbPeakDifferential.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPeakDifferential.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyAmplitude", True))
        Me.tbPeakDifferential.Location = New System.Drawing.Point(152, 146)
        Me.tbPeakDifferential.Name = "tbPeakDifferential"
        Me.tbPeakDifferential.Size = New System.Drawing.Size(68, 20)
        Me.tbPeakDifferential.TabIndex = 2
        '
        'tpDetailedControls
        '
        Me.tpDetailedControls.Controls.Add(Me.lblBaseMag)
        Me.tpDetailedControls.Controls.Add(Me.gbYearlySine)
        Me.tpDetailedControls.Controls.Add(Me.gbDailySine)
        Me.tpDetailedControls.Controls.Add(Me.gbNoise)
        Me.tpDetailedControls.Controls.Add(Me.txtBaseMag)
        Me.tpDetailedControls.Location = New System.Drawing.Point(23, 4)
        Me.tpDetailedControls.Name = "tpDetailedControls"
        Me.tpDetailedControls.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDetailedControls.Size = New System.Drawing.Size(229, 294)
        Me.tpDetailedControls.TabIndex = 0
        Me.tpDetailedControls.Text = "Detailed Controls"
        Me.tpDetailedControls.UseVisualStyleBackColor = True
        '
        'chartData
        '
        Me.chartData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartData.Interaction.Enabled = True
        Me.chartData.Interaction.RotateData = "AxesXY;None;Left"
        Me.chartData.Interaction.ScaleData = "AxisX;Control;Left"
        Me.chartData.Interaction.TranslationData = "AxisX;None;Left"
        Me.chartData.Interaction.ZoomData = "AxesXY;Alt;Left"
        Me.chartData.Location = New System.Drawing.Point(261, 3)
        Me.chartData.Name = "chartData"
        Me.chartData.PropBag = resources.GetString("chartData.PropBag")
        Me.chartData.Size = New System.Drawing.Size(540, 336)
        Me.chartData.TabIndex = 76
        '
        'ucGenLoadData
        '
        Me.AcceptButton = Me.btnGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(804, 341)
        Me.Controls.Add(Me.chartData)
        Me.Controls.Add(Me.tcControls)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnGenerate)
        Me.Name = "ucGenLoadData"
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbYearlySine.ResumeLayout(False)
        Me.gbYearlySine.PerformLayout()
        Me.gbDailySine.ResumeLayout(False)
        Me.gbDailySine.PerformLayout()
        Me.gbNoise.ResumeLayout(False)
        Me.gbNoise.PerformLayout()
        Me.tcControls.ResumeLayout(False)
        Me.tpSimpleControls.ResumeLayout(False)
        Me.gbDataProps.ResumeLayout(False)
        Me.gbDataProps.PerformLayout()
        CType(Me.tbPeakTOD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPeakMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbNoisiness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpDetailedControls.ResumeLayout(False)
        Me.tpDetailedControls.PerformLayout()
        CType(Me.chartData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents txtStdDev As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblStdDev As System.Windows.Forms.Label
    Protected Friend WithEvents txtMean As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblMean As System.Windows.Forms.Label
    Protected Friend WithEvents txtDailyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblDailyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents txtYearlyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblYearlyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents txtDailyAmp As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblDailyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents txtYearlyAmp As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblYearlyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents txtBaseMag As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblBaseMag As System.Windows.Forms.Label
    Protected Friend WithEvents gbYearlySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbDailySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbNoise As System.Windows.Forms.GroupBox
    Protected Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents DataGeneratorConfigBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcControls As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpDetailedControls As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpSimpleControls As System.Windows.Forms.TabPage
    Protected Friend WithEvents gbDataProps As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labMonth As System.Windows.Forms.Label
    Protected Friend WithEvents tbPeakTOD As System.Windows.Forms.TrackBar
    Protected Friend WithEvents labPeakMonth2 As System.Windows.Forms.Label
    Protected Friend WithEvents labPeakTOD As System.Windows.Forms.Label
    Protected Friend WithEvents labNoise As System.Windows.Forms.Label
    Protected Friend WithEvents tbPeakMonth As System.Windows.Forms.TrackBar
    Protected Friend WithEvents tbNoisiness As System.Windows.Forms.TrackBar
    Protected Friend WithEvents labAvgPeak As System.Windows.Forms.Label
    Protected Friend WithEvents labDifferential As System.Windows.Forms.Label
    Protected Friend WithEvents txtAvgPeak As System.Windows.Forms.TextBox
    Protected Friend WithEvents tbPeakDifferential As System.Windows.Forms.TextBox
    Protected Friend WithEvents labTOD As System.Windows.Forms.Label
    Protected Friend WithEvents labSimpBaseMag As System.Windows.Forms.Label
    Protected Friend WithEvents txtSimpBaseMag As System.Windows.Forms.TextBox
    Friend WithEvents chartData As C1.Win.C1Chart.C1Chart

End Class
