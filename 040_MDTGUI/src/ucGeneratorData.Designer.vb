<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGeneratorData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucGeneratorData))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnGenerate = New System.Windows.Forms.Button()
        Me.txtStdDev = New System.Windows.Forms.TextBox()
        Me.DataGeneratorConfigBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblStdDev = New System.Windows.Forms.Label()
        Me.lblMean = New System.Windows.Forms.Label()
        Me.txtMean = New System.Windows.Forms.TextBox()
        Me.gbNoise = New System.Windows.Forms.GroupBox()
        Me.txtDailyPhase = New System.Windows.Forms.TextBox()
        Me.lblDailyPhase = New System.Windows.Forms.Label()
        Me.txtDailyAmp = New System.Windows.Forms.TextBox()
        Me.lblDailyAmp = New System.Windows.Forms.Label()
        Me.gbDailySine = New System.Windows.Forms.GroupBox()
        Me.lblYearlyPhase = New System.Windows.Forms.Label()
        Me.txtYearlyPhase = New System.Windows.Forms.TextBox()
        Me.txtYearlyAmp = New System.Windows.Forms.TextBox()
        Me.lblYearlyAmp = New System.Windows.Forms.Label()
        Me.gbYearlySine = New System.Windows.Forms.GroupBox()
        Me.tcControls = New System.Windows.Forms.TabControl()
        Me.tpSimpleControls = New System.Windows.Forms.TabPage()
        Me.gbDataProps = New System.Windows.Forms.GroupBox()
        Me.labTOD = New System.Windows.Forms.Label()
        Me.labMonth = New System.Windows.Forms.Label()
        Me.tbPeakTOD = New System.Windows.Forms.TrackBar()
        Me.labPeakMonth2 = New System.Windows.Forms.Label()
        Me.labPeakTOD = New System.Windows.Forms.Label()
        Me.labNoise = New System.Windows.Forms.Label()
        Me.tbPeakMonth = New System.Windows.Forms.TrackBar()
        Me.tbNoisiness = New System.Windows.Forms.TrackBar()
        Me.labAvgPeak = New System.Windows.Forms.Label()
        Me.labDifferential = New System.Windows.Forms.Label()
        Me.txtAvgPeak = New System.Windows.Forms.TextBox()
        Me.tbPeakDifferential = New System.Windows.Forms.TextBox()
        Me.tpDetailedControls = New System.Windows.Forms.TabPage()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.chartData = New C1.Win.C1Chart.C1Chart()
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbNoise.SuspendLayout()
        Me.gbDailySine.SuspendLayout()
        Me.gbYearlySine.SuspendLayout()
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
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(157, 311)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(102, 23)
        Me.btnCancel.TabIndex = 75
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnGenerate
        '
        Me.btnGenerate.Location = New System.Drawing.Point(43, 311)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(102, 23)
        Me.btnGenerate.TabIndex = 74
        Me.btnGenerate.Text = "Generate"
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'txtStdDev
        '
        Me.txtStdDev.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "NoiseStdDev", True))
        Me.txtStdDev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStdDev.Location = New System.Drawing.Point(163, 45)
        Me.txtStdDev.Name = "txtStdDev"
        Me.txtStdDev.Size = New System.Drawing.Size(83, 20)
        Me.txtStdDev.TabIndex = 66
        '
        'DataGeneratorConfigBindingSource
        '
        Me.DataGeneratorConfigBindingSource.DataSource = GetType(Global.MDT.DataGeneratorConfig)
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
        'txtMean
        '
        Me.txtMean.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "NoiseMean", True))
        Me.txtMean.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMean.Location = New System.Drawing.Point(163, 19)
        Me.txtMean.Name = "txtMean"
        Me.txtMean.Size = New System.Drawing.Size(83, 20)
        Me.txtMean.TabIndex = 64
        '
        'gbNoise
        '
        Me.gbNoise.Controls.Add(Me.txtMean)
        Me.gbNoise.Controls.Add(Me.lblMean)
        Me.gbNoise.Controls.Add(Me.lblStdDev)
        Me.gbNoise.Controls.Add(Me.txtStdDev)
        Me.gbNoise.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbNoise.Location = New System.Drawing.Point(6, 171)
        Me.gbNoise.Name = "gbNoise"
        Me.gbNoise.Size = New System.Drawing.Size(252, 75)
        Me.gbNoise.TabIndex = 78
        Me.gbNoise.TabStop = False
        Me.gbNoise.Text = "Gaussian Noise"
        '
        'txtDailyPhase
        '
        Me.txtDailyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyPhase", True))
        Me.txtDailyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyPhase.Location = New System.Drawing.Point(163, 45)
        Me.txtDailyPhase.Name = "txtDailyPhase"
        Me.txtDailyPhase.Size = New System.Drawing.Size(83, 20)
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
        'txtDailyAmp
        '
        Me.txtDailyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyAmplitude", True))
        Me.txtDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDailyAmp.Location = New System.Drawing.Point(163, 19)
        Me.txtDailyAmp.Name = "txtDailyAmp"
        Me.txtDailyAmp.Size = New System.Drawing.Size(83, 20)
        Me.txtDailyAmp.TabIndex = 64
        '
        'lblDailyAmp
        '
        Me.lblDailyAmp.AutoSize = True
        Me.lblDailyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDailyAmp.Location = New System.Drawing.Point(9, 24)
        Me.lblDailyAmp.Name = "lblDailyAmp"
        Me.lblDailyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblDailyAmp.TabIndex = 63
        Me.lblDailyAmp.Text = "Amplitude:"
        '
        'gbDailySine
        '
        Me.gbDailySine.Controls.Add(Me.lblDailyAmp)
        Me.gbDailySine.Controls.Add(Me.txtDailyAmp)
        Me.gbDailySine.Controls.Add(Me.lblDailyPhase)
        Me.gbDailySine.Controls.Add(Me.txtDailyPhase)
        Me.gbDailySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDailySine.Location = New System.Drawing.Point(6, 88)
        Me.gbDailySine.Name = "gbDailySine"
        Me.gbDailySine.Size = New System.Drawing.Size(252, 76)
        Me.gbDailySine.TabIndex = 77
        Me.gbDailySine.TabStop = False
        Me.gbDailySine.Text = "Daily Sinusoidal Variation"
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
        'txtYearlyPhase
        '
        Me.txtYearlyPhase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyPhase", True))
        Me.txtYearlyPhase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyPhase.Location = New System.Drawing.Point(163, 45)
        Me.txtYearlyPhase.Name = "txtYearlyPhase"
        Me.txtYearlyPhase.Size = New System.Drawing.Size(83, 20)
        Me.txtYearlyPhase.TabIndex = 60
        '
        'txtYearlyAmp
        '
        Me.txtYearlyAmp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyAmplitude", True))
        Me.txtYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearlyAmp.Location = New System.Drawing.Point(163, 19)
        Me.txtYearlyAmp.Name = "txtYearlyAmp"
        Me.txtYearlyAmp.Size = New System.Drawing.Size(83, 20)
        Me.txtYearlyAmp.TabIndex = 62
        '
        'lblYearlyAmp
        '
        Me.lblYearlyAmp.AutoSize = True
        Me.lblYearlyAmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearlyAmp.Location = New System.Drawing.Point(9, 22)
        Me.lblYearlyAmp.Name = "lblYearlyAmp"
        Me.lblYearlyAmp.Size = New System.Drawing.Size(56, 13)
        Me.lblYearlyAmp.TabIndex = 61
        Me.lblYearlyAmp.Text = "Amplitude:"
        '
        'gbYearlySine
        '
        Me.gbYearlySine.Controls.Add(Me.lblYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.txtYearlyAmp)
        Me.gbYearlySine.Controls.Add(Me.txtYearlyPhase)
        Me.gbYearlySine.Controls.Add(Me.lblYearlyPhase)
        Me.gbYearlySine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbYearlySine.Location = New System.Drawing.Point(6, 6)
        Me.gbYearlySine.Name = "gbYearlySine"
        Me.gbYearlySine.Size = New System.Drawing.Size(252, 76)
        Me.gbYearlySine.TabIndex = 76
        Me.gbYearlySine.TabStop = False
        Me.gbYearlySine.Text = "Yearly Sinusoidal Variation"
        '
        'tcControls
        '
        Me.tcControls.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tcControls.Controls.Add(Me.tpSimpleControls)
        Me.tcControls.Controls.Add(Me.tpDetailedControls)
        Me.tcControls.Location = New System.Drawing.Point(1, 1)
        Me.tcControls.Multiline = True
        Me.tcControls.Name = "tcControls"
        Me.tcControls.SelectedIndex = 0
        Me.tcControls.Size = New System.Drawing.Size(291, 304)
        Me.tcControls.TabIndex = 80
        '
        'tpSimpleControls
        '
        Me.tpSimpleControls.Controls.Add(Me.gbDataProps)
        Me.tpSimpleControls.Location = New System.Drawing.Point(23, 4)
        Me.tpSimpleControls.Name = "tpSimpleControls"
        Me.tpSimpleControls.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSimpleControls.Size = New System.Drawing.Size(264, 296)
        Me.tpSimpleControls.TabIndex = 1
        Me.tpSimpleControls.Text = "Simple Controls"
        Me.tpSimpleControls.UseVisualStyleBackColor = True
        '
        'gbDataProps
        '
        Me.gbDataProps.Controls.Add(Me.labTOD)
        Me.gbDataProps.Controls.Add(Me.labMonth)
        Me.gbDataProps.Controls.Add(Me.tbPeakTOD)
        Me.gbDataProps.Controls.Add(Me.labPeakMonth2)
        Me.gbDataProps.Controls.Add(Me.labPeakTOD)
        Me.gbDataProps.Controls.Add(Me.labNoise)
        Me.gbDataProps.Controls.Add(Me.tbPeakMonth)
        Me.gbDataProps.Controls.Add(Me.tbNoisiness)
        Me.gbDataProps.Controls.Add(Me.labAvgPeak)
        Me.gbDataProps.Controls.Add(Me.labDifferential)
        Me.gbDataProps.Controls.Add(Me.txtAvgPeak)
        Me.gbDataProps.Controls.Add(Me.tbPeakDifferential)
        Me.gbDataProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDataProps.Location = New System.Drawing.Point(3, 3)
        Me.gbDataProps.Name = "gbDataProps"
        Me.gbDataProps.Size = New System.Drawing.Size(258, 290)
        Me.gbDataProps.TabIndex = 0
        Me.gbDataProps.TabStop = False
        Me.gbDataProps.Text = "Data Properties"
        '
        'labTOD
        '
        Me.labTOD.AutoSize = True
        Me.labTOD.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.labTOD.Location = New System.Drawing.Point(118, 152)
        Me.labTOD.Name = "labTOD"
        Me.labTOD.Size = New System.Drawing.Size(30, 13)
        Me.labTOD.TabIndex = 7
        Me.labTOD.Text = "Time"
        '
        'labMonth
        '
        Me.labMonth.AutoSize = True
        Me.labMonth.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.labMonth.Location = New System.Drawing.Point(88, 20)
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
        Me.tbPeakTOD.Location = New System.Drawing.Point(7, 168)
        Me.tbPeakTOD.Maximum = 270
        Me.tbPeakTOD.Minimum = -90
        Me.tbPeakTOD.Name = "tbPeakTOD"
        Me.tbPeakTOD.Size = New System.Drawing.Size(245, 45)
        Me.tbPeakTOD.SmallChange = 2
        Me.tbPeakTOD.TabIndex = 4
        Me.tbPeakTOD.Value = 90
        '
        'labPeakMonth2
        '
        Me.labPeakMonth2.AutoSize = True
        Me.labPeakMonth2.Location = New System.Drawing.Point(5, 20)
        Me.labPeakMonth2.Name = "labPeakMonth2"
        Me.labPeakMonth2.Size = New System.Drawing.Size(65, 13)
        Me.labPeakMonth2.TabIndex = 5
        Me.labPeakMonth2.Text = "Peak Month"
        '
        'labPeakTOD
        '
        Me.labPeakTOD.AutoSize = True
        Me.labPeakTOD.Location = New System.Drawing.Point(7, 152)
        Me.labPeakTOD.Name = "labPeakTOD"
        Me.labPeakTOD.Size = New System.Drawing.Size(92, 13)
        Me.labPeakTOD.TabIndex = 5
        Me.labPeakTOD.Text = "Peak Time of Day"
        '
        'labNoise
        '
        Me.labNoise.AutoSize = True
        Me.labNoise.Location = New System.Drawing.Point(6, 224)
        Me.labNoise.Name = "labNoise"
        Me.labNoise.Size = New System.Drawing.Size(52, 13)
        Me.labNoise.TabIndex = 5
        Me.labNoise.Text = "Noisiness"
        '
        'tbPeakMonth
        '
        Me.tbPeakMonth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPeakMonth.LargeChange = 10
        Me.tbPeakMonth.Location = New System.Drawing.Point(6, 36)
        Me.tbPeakMonth.Maximum = 270
        Me.tbPeakMonth.Minimum = -90
        Me.tbPeakMonth.Name = "tbPeakMonth"
        Me.tbPeakMonth.Size = New System.Drawing.Size(245, 45)
        Me.tbPeakMonth.SmallChange = 2
        Me.tbPeakMonth.TabIndex = 4
        Me.tbPeakMonth.Value = -90
        '
        'tbNoisiness
        '
        Me.tbNoisiness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbNoisiness.LargeChange = 10
        Me.tbNoisiness.Location = New System.Drawing.Point(7, 240)
        Me.tbNoisiness.Maximum = 100
        Me.tbNoisiness.Name = "tbNoisiness"
        Me.tbNoisiness.Size = New System.Drawing.Size(246, 45)
        Me.tbNoisiness.SmallChange = 2
        Me.tbNoisiness.TabIndex = 4
        '
        'labAvgPeak
        '
        Me.labAvgPeak.AutoSize = True
        Me.labAvgPeak.Location = New System.Drawing.Point(8, 96)
        Me.labAvgPeak.Name = "labAvgPeak"
        Me.labAvgPeak.Size = New System.Drawing.Size(101, 13)
        Me.labAvgPeak.TabIndex = 3
        Me.labAvgPeak.Text = "Average Daily Peak"
        '
        'labDifferential
        '
        Me.labDifferential.AutoSize = True
        Me.labDifferential.Location = New System.Drawing.Point(8, 122)
        Me.labDifferential.Name = "labDifferential"
        Me.labDifferential.Size = New System.Drawing.Size(134, 13)
        Me.labDifferential.TabIndex = 3
        Me.labDifferential.Text = "Daily Peak Differential (+/-)"
        Me.toolTip.SetToolTip(Me.labDifferential, "The % by which the yearly off-peak values tend to be less than the peak values")
        '
        'txtAvgPeak
        '
        Me.txtAvgPeak.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAvgPeak.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "DailyAmplitude", True))
        Me.txtAvgPeak.Location = New System.Drawing.Point(151, 93)
        Me.txtAvgPeak.Name = "txtAvgPeak"
        Me.txtAvgPeak.Size = New System.Drawing.Size(103, 20)
        Me.txtAvgPeak.TabIndex = 2
        Me.toolTip.SetToolTip(Me.txtAvgPeak, "The typical average of the high values attained during a day. ")
        '
        'tbPeakDifferential
        '
        Me.tbPeakDifferential.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPeakDifferential.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DataGeneratorConfigBindingSource, "YearlyAmplitude", True))
        Me.tbPeakDifferential.Location = New System.Drawing.Point(151, 119)
        Me.tbPeakDifferential.Name = "tbPeakDifferential"
        Me.tbPeakDifferential.Size = New System.Drawing.Size(103, 20)
        Me.tbPeakDifferential.TabIndex = 2
        Me.toolTip.SetToolTip(Me.tbPeakDifferential, "The % by which the yearly off-peak values tend to be less than the peak values.")
        '
        'tpDetailedControls
        '
        Me.tpDetailedControls.Controls.Add(Me.gbYearlySine)
        Me.tpDetailedControls.Controls.Add(Me.gbDailySine)
        Me.tpDetailedControls.Controls.Add(Me.gbNoise)
        Me.tpDetailedControls.Location = New System.Drawing.Point(23, 4)
        Me.tpDetailedControls.Name = "tpDetailedControls"
        Me.tpDetailedControls.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDetailedControls.Size = New System.Drawing.Size(264, 296)
        Me.tpDetailedControls.TabIndex = 0
        Me.tpDetailedControls.Text = "Detailed Controls"
        Me.tpDetailedControls.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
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
        Me.chartData.Interaction.ZoomData = "AxisX;Alt;Left"
        Me.chartData.Location = New System.Drawing.Point(294, 5)
        Me.chartData.Name = "chartData"
        Me.chartData.PropBag = resources.GetString("chartData.PropBag")
        Me.chartData.Size = New System.Drawing.Size(519, 338)
        Me.chartData.TabIndex = 81
        Me.toolTip.SetToolTip(Me.chartData, "Press <b>Control</b>, depress the <b>Left Mouse Button</b>, and move the mouse up" &
        " and down to zoom.")
        '
        'ucGeneratorData
        '
        Me.AcceptButton = Me.btnGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(817, 343)
        Me.Controls.Add(Me.chartData)
        Me.Controls.Add(Me.tcControls)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnGenerate)
        Me.Name = "ucGeneratorData"
        CType(Me.DataGeneratorConfigBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbNoise.ResumeLayout(False)
        Me.gbNoise.PerformLayout()
        Me.gbDailySine.ResumeLayout(False)
        Me.gbDailySine.PerformLayout()
        Me.gbYearlySine.ResumeLayout(False)
        Me.gbYearlySine.PerformLayout()
        Me.tcControls.ResumeLayout(False)
        Me.tpSimpleControls.ResumeLayout(False)
        Me.gbDataProps.ResumeLayout(False)
        Me.gbDataProps.PerformLayout()
        CType(Me.tbPeakTOD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPeakMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbNoisiness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpDetailedControls.ResumeLayout(False)
        CType(Me.chartData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Protected Friend WithEvents DataGeneratorConfigBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtStdDev As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblStdDev As System.Windows.Forms.Label
    Protected Friend WithEvents lblMean As System.Windows.Forms.Label
    Protected Friend WithEvents txtMean As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbNoise As System.Windows.Forms.GroupBox
    Protected Friend WithEvents txtDailyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblDailyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents txtDailyAmp As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblDailyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents gbDailySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents lblYearlyPhase As System.Windows.Forms.Label
    Protected Friend WithEvents txtYearlyPhase As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtYearlyAmp As System.Windows.Forms.TextBox
    Protected Friend WithEvents lblYearlyAmp As System.Windows.Forms.Label
    Protected Friend WithEvents gbYearlySine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents tcControls As TabControl
    Protected Friend WithEvents tpDetailedControls As TabPage
    Protected Friend WithEvents tpSimpleControls As TabPage
    Protected Friend WithEvents gbDataProps As GroupBox
    Protected Friend WithEvents labDifferential As Label
    Protected Friend WithEvents tbPeakDifferential As TextBox
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents labAvgPeak As Label
    Protected Friend WithEvents txtAvgPeak As TextBox
    Protected Friend WithEvents tbNoisiness As TrackBar
    Protected Friend WithEvents labNoise As Label
    Protected Friend WithEvents tbPeakMonth As TrackBar
    Protected Friend WithEvents labPeakMonth2 As Label
    Protected Friend WithEvents labPeakTOD As Label
    Protected Friend WithEvents tbPeakTOD As TrackBar
    Protected Friend WithEvents labMonth As Label
    Protected Friend WithEvents labTOD As Label
    Protected Friend WithEvents chartData As C1.Win.C1Chart.C1Chart
End Class
