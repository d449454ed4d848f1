<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucBatterySpecGenerator
    Inherits ucSpecGenerator

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.components IsNot Nothing Then Me.components.Dispose()
        MyBase.Dispose(disposing)
        Me.myBatSpecGen = Nothing
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucBatterySpecGenerator))
        Me.labMinMaxChargeRate = New System.Windows.Forms.Label()
        Me.labMaxMaxChargeRate = New System.Windows.Forms.Label()
        Me.txtMinMaxChargeRate = New System.Windows.Forms.TextBox()
        Me.BatterySpecGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtMaxMaxChargeRate = New System.Windows.Forms.TextBox()
        Me.labMaxChargeRateIncrement = New System.Windows.Forms.Label()
        Me.txtMaxChargeRateIncrement = New System.Windows.Forms.TextBox()
        Me.labMultInstructions = New System.Windows.Forms.Label()
        Me.cscPowerEnergy = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspEnergy = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.labEngVolMult = New System.Windows.Forms.Label()
        Me.labEngWeightMult = New System.Windows.Forms.Label()
        Me.labEngOpCostMult = New System.Windows.Forms.Label()
        Me.labEngCostMult = New System.Windows.Forms.Label()
        Me.txtEngVolMult = New System.Windows.Forms.TextBox()
        Me.txtEngWeightMult = New System.Windows.Forms.TextBox()
        Me.txtEngOpCostMult = New System.Windows.Forms.TextBox()
        Me.txtEngCostMult = New System.Windows.Forms.TextBox()
        Me.rbSweepKWH = New System.Windows.Forms.RadioButton()
        Me.rbSweepHRS = New System.Windows.Forms.RadioButton()
        Me.txtEngCapInc = New System.Windows.Forms.TextBox()
        Me.labEngCapInc = New System.Windows.Forms.Label()
        Me.labMaxEngCap = New System.Windows.Forms.Label()
        Me.txtMaxEngCap = New System.Windows.Forms.TextBox()
        Me.txtMinEngCap = New System.Windows.Forms.TextBox()
        Me.labMinEngCap = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cspPower = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspBaseValues = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gbName.SuspendLayout
        Me.gbFailModes.SuspendLayout
        Me.gbProps.SuspendLayout
        CType(Me.gridFailModes,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.SpecificationGeneratorBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.FailureModeBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.cddcDistEdit,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.BatterySpecGeneratorBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.cscPowerEnergy,System.ComponentModel.ISupportInitialize).BeginInit
        Me.cscPowerEnergy.SuspendLayout
        Me.cspEnergy.SuspendLayout
        Me.cspPower.SuspendLayout
        Me.cspBaseValues.SuspendLayout
        Me.SuspendLayout
        '
        'gbName
        '
        Me.gbName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbName.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbName.Size = New System.Drawing.Size(1075, 50)
        '
        'txtNamePat
        '
        Me.txtNamePat.Size = New System.Drawing.Size(797, 20)
        '
        'gbFailModes
        '
        Me.gbFailModes.Location = New System.Drawing.Point(0, 447)
        Me.gbFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbFailModes.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbFailModes.Size = New System.Drawing.Size(1075, 165)
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.cscPowerEnergy)
        Me.gbProps.Location = New System.Drawing.Point(0, 50)
        Me.gbProps.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbProps.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbProps.Size = New System.Drawing.Size(1075, 397)
        '
        'gridFailModes
        '
        Me.gridFailModes.ColumnInfo = resources.GetString("gridFailModes.ColumnInfo")
        Me.gridFailModes.Location = New System.Drawing.Point(4, 18)
        Me.gridFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridFailModes.Rows.Count = 1
        Me.gridFailModes.Size = New System.Drawing.Size(1067, 142)
        '
        'txtCostMult
        '
        Me.txtCostMult.Location = New System.Drawing.Point(271, 136)
        Me.txtCostMult.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtCostMult.Size = New System.Drawing.Size(95, 20)
        Me.txtCostMult.TabIndex = 3
        '
        'txtBaseCost
        '
        Me.txtBaseCost.Location = New System.Drawing.Point(141, 80)
        Me.txtBaseCost.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBaseCost.Size = New System.Drawing.Size(95, 20)
        Me.txtBaseCost.TabIndex = 0
        '
        'labCostMult
        '
        Me.labCostMult.Location = New System.Drawing.Point(28, 137)
        Me.labCostMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labCostMult.Size = New System.Drawing.Size(161, 15)
        Me.labCostMult.Text = "Power Cost Multiplier ($/kW)"
        '
        'labBaseCost
        '
        Me.labBaseCost.Location = New System.Drawing.Point(8, 84)
        Me.labBaseCost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        '
        'txtVolMult
        '
        Me.txtVolMult.Location = New System.Drawing.Point(271, 265)
        Me.txtVolMult.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtVolMult.Size = New System.Drawing.Size(95, 20)
        Me.txtVolMult.TabIndex = 6
        '
        'txtWeightMult
        '
        Me.txtWeightMult.Location = New System.Drawing.Point(271, 222)
        Me.txtWeightMult.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtWeightMult.Size = New System.Drawing.Size(95, 20)
        Me.txtWeightMult.TabIndex = 5
        '
        'txtBaseVol
        '
        Me.txtBaseVol.Location = New System.Drawing.Point(141, 209)
        Me.txtBaseVol.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBaseVol.Size = New System.Drawing.Size(95, 20)
        Me.txtBaseVol.TabIndex = 3
        '
        'labVolMult
        '
        Me.labVolMult.Location = New System.Drawing.Point(28, 266)
        Me.labVolMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labVolMult.Size = New System.Drawing.Size(191, 15)
        Me.labVolMult.Text = "Power Volume Multiplier (ft^3/kW)"
        '
        'txtBaseWeight
        '
        Me.txtBaseWeight.Location = New System.Drawing.Point(141, 166)
        Me.txtBaseWeight.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBaseWeight.Size = New System.Drawing.Size(95, 20)
        Me.txtBaseWeight.TabIndex = 2
        '
        'labWeightMult
        '
        Me.labWeightMult.Location = New System.Drawing.Point(28, 223)
        Me.labWeightMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labWeightMult.Size = New System.Drawing.Size(184, 15)
        Me.labWeightMult.Text = "Power Weight Multiplier (lbs/kW)"
        '
        'labBaseVol
        '
        Me.labBaseVol.Location = New System.Drawing.Point(8, 213)
        Me.labBaseVol.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        '
        'labBaseWeight
        '
        Me.labBaseWeight.Location = New System.Drawing.Point(8, 170)
        Me.labBaseWeight.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        '
        'txtOpCostMult
        '
        Me.txtOpCostMult.Location = New System.Drawing.Point(271, 178)
        Me.txtOpCostMult.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtOpCostMult.Size = New System.Drawing.Size(95, 20)
        Me.txtOpCostMult.TabIndex = 4
        '
        'txtBaseOpCost
        '
        Me.txtBaseOpCost.Location = New System.Drawing.Point(141, 122)
        Me.txtBaseOpCost.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBaseOpCost.Size = New System.Drawing.Size(95, 20)
        '
        'labOpCostMult
        '
        Me.labOpCostMult.Location = New System.Drawing.Point(28, 178)
        Me.labOpCostMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labOpCostMult.Size = New System.Drawing.Size(242, 15)
        Me.labOpCostMult.Text = "Power Operational Cost Multiplier ($/hr/kW)"
        '
        'labBaseOpCost
        '
        Me.labBaseOpCost.Location = New System.Drawing.Point(8, 125)
        Me.labBaseOpCost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        '
        'btnInsertTag
        '
        Me.btnInsertTag.Location = New System.Drawing.Point(838, 17)
        '
        'comboNameTags
        '
        Me.comboNameTags.Location = New System.Drawing.Point(917, 18)
        Me.comboNameTags.Size = New System.Drawing.Size(129, 21)
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        '
        'labMultInst
        '
        Me.labMultInst.Location = New System.Drawing.Point(26, 99)
        Me.labMultInst.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labMultInst.Size = New System.Drawing.Size(311, 20)
        Me.labMultInst.Text = "Multipliers multiply the Charge Rate"
        '
        'labBaseInst
        '
        Me.labBaseInst.AutoSize = false
        Me.labBaseInst.Location = New System.Drawing.Point(8, 12)
        Me.labBaseInst.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labBaseInst.Size = New System.Drawing.Size(252, 49)
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"),System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"),System.Drawing.Image)))
        '
        'labMinMaxChargeRate
        '
        Me.labMinMaxChargeRate.AutoSize = true
        Me.labMinMaxChargeRate.Location = New System.Drawing.Point(26, 20)
        Me.labMinMaxChargeRate.Name = "labMinMaxChargeRate"
        Me.labMinMaxChargeRate.Size = New System.Drawing.Size(88, 15)
        Me.labMinMaxChargeRate.TabIndex = 4
        Me.labMinMaxChargeRate.Text = "Minimum (kW)"
        '
        'labMaxMaxChargeRate
        '
        Me.labMaxMaxChargeRate.AutoSize = true
        Me.labMaxMaxChargeRate.Location = New System.Drawing.Point(198, 20)
        Me.labMaxMaxChargeRate.Name = "labMaxMaxChargeRate"
        Me.labMaxMaxChargeRate.Size = New System.Drawing.Size(91, 15)
        Me.labMaxMaxChargeRate.TabIndex = 4
        Me.labMaxMaxChargeRate.Text = "Maximum (kW)"
        '
        'txtMinMaxChargeRate
        '
        Me.txtMinMaxChargeRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "LowChargeRate", true))
        Me.txtMinMaxChargeRate.Location = New System.Drawing.Point(106, 17)
        Me.txtMinMaxChargeRate.Name = "txtMinMaxChargeRate"
        Me.txtMinMaxChargeRate.Size = New System.Drawing.Size(64, 20)
        Me.txtMinMaxChargeRate.TabIndex = 0
        '
        'BatterySpecGeneratorBindingSource
        '
        Me.BatterySpecGeneratorBindingSource.DataSource = GetType(MDT.BatterySpecGenerator)
        '
        'txtMaxMaxChargeRate
        '
        Me.txtMaxMaxChargeRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "HighChargeRate", true))
        Me.txtMaxMaxChargeRate.Location = New System.Drawing.Point(281, 17)
        Me.txtMaxMaxChargeRate.Name = "txtMaxMaxChargeRate"
        Me.txtMaxMaxChargeRate.Size = New System.Drawing.Size(64, 20)
        Me.txtMaxMaxChargeRate.TabIndex = 1
        '
        'labMaxChargeRateIncrement
        '
        Me.labMaxChargeRateIncrement.AutoSize = true
        Me.labMaxChargeRateIncrement.Location = New System.Drawing.Point(20, 59)
        Me.labMaxChargeRateIncrement.Name = "labMaxChargeRateIncrement"
        Me.labMaxChargeRateIncrement.Size = New System.Drawing.Size(90, 15)
        Me.labMaxChargeRateIncrement.TabIndex = 4
        Me.labMaxChargeRateIncrement.Text = "Increment (kW)"
        '
        'txtMaxChargeRateIncrement
        '
        Me.txtMaxChargeRateIncrement.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "ChargeRateIncrement", true))
        Me.txtMaxChargeRateIncrement.Location = New System.Drawing.Point(106, 56)
        Me.txtMaxChargeRateIncrement.Name = "txtMaxChargeRateIncrement"
        Me.txtMaxChargeRateIncrement.Size = New System.Drawing.Size(64, 20)
        Me.txtMaxChargeRateIncrement.TabIndex = 2
        '
        'labMultInstructions
        '
        Me.labMultInstructions.Location = New System.Drawing.Point(6, 12)
        Me.labMultInstructions.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labMultInstructions.Name = "labMultInstructions"
        Me.labMultInstructions.Size = New System.Drawing.Size(369, 49)
        Me.labMultInstructions.TabIndex = 25
        Me.labMultInstructions.Text = "Regardless of whether you sweep energy values in hours or kWh, the multipliers wi"& _
    "ll always multiply the kWh, either directly or determined from the hour rating a"& _
    "nd power rating."
        '
        'cscPowerEnergy
        '
        Me.cscPowerEnergy.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscPowerEnergy.BackColor = System.Drawing.Color.FromArgb(CType(CType(240,Byte),Integer), CType(CType(240,Byte),Integer), CType(CType(240,Byte),Integer))
        Me.cscPowerEnergy.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133,Byte),Integer), CType(CType(133,Byte),Integer), CType(CType(150,Byte),Integer))
        Me.cscPowerEnergy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscPowerEnergy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.cscPowerEnergy.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscPowerEnergy.Location = New System.Drawing.Point(4, 18)
        Me.cscPowerEnergy.Name = "cscPowerEnergy"
        Me.cscPowerEnergy.Panels.Add(Me.cspEnergy)
        Me.cscPowerEnergy.Panels.Add(Me.cspPower)
        Me.cscPowerEnergy.Panels.Add(Me.cspBaseValues)
        Me.cscPowerEnergy.Size = New System.Drawing.Size(1067, 374)
        Me.cscPowerEnergy.TabIndex = 6
        '
        'cspEnergy
        '
        Me.cspEnergy.Controls.Add(Me.labMultInstructions)
        Me.cspEnergy.Controls.Add(Me.labEngVolMult)
        Me.cspEnergy.Controls.Add(Me.labEngWeightMult)
        Me.cspEnergy.Controls.Add(Me.labEngOpCostMult)
        Me.cspEnergy.Controls.Add(Me.labEngCostMult)
        Me.cspEnergy.Controls.Add(Me.txtEngVolMult)
        Me.cspEnergy.Controls.Add(Me.txtEngWeightMult)
        Me.cspEnergy.Controls.Add(Me.txtEngOpCostMult)
        Me.cspEnergy.Controls.Add(Me.txtEngCostMult)
        Me.cspEnergy.Controls.Add(Me.rbSweepKWH)
        Me.cspEnergy.Controls.Add(Me.rbSweepHRS)
        Me.cspEnergy.Controls.Add(Me.txtEngCapInc)
        Me.cspEnergy.Controls.Add(Me.labEngCapInc)
        Me.cspEnergy.Controls.Add(Me.labMaxEngCap)
        Me.cspEnergy.Controls.Add(Me.txtMaxEngCap)
        Me.cspEnergy.Controls.Add(Me.txtMinEngCap)
        Me.cspEnergy.Controls.Add(Me.labMinEngCap)
        Me.cspEnergy.Controls.Add(Me.Label6)
        Me.cspEnergy.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspEnergy.Location = New System.Drawing.Point(673, 21)
        Me.cspEnergy.Name = "cspEnergy"
        Me.cspEnergy.Size = New System.Drawing.Size(394, 353)
        Me.cspEnergy.SizeRatio = 37.065R
        Me.cspEnergy.TabIndex = 0
        Me.cspEnergy.Text = "Energy"
        Me.cspEnergy.Width = 394
        '
        'labEngVolMult
        '
        Me.labEngVolMult.AutoSize = true
        Me.labEngVolMult.Location = New System.Drawing.Point(26, 326)
        Me.labEngVolMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labEngVolMult.Name = "labEngVolMult"
        Me.labEngVolMult.Size = New System.Drawing.Size(201, 15)
        Me.labEngVolMult.TabIndex = 40
        Me.labEngVolMult.Text = "Energy Volume Multiplier (ft^3/kWh)"
        '
        'labEngWeightMult
        '
        Me.labEngWeightMult.AutoSize = true
        Me.labEngWeightMult.Location = New System.Drawing.Point(26, 294)
        Me.labEngWeightMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labEngWeightMult.Name = "labEngWeightMult"
        Me.labEngWeightMult.Size = New System.Drawing.Size(194, 15)
        Me.labEngWeightMult.TabIndex = 39
        Me.labEngWeightMult.Text = "Energy Weight Multiplier (lbs/kWh)"
        '
        'labEngOpCostMult
        '
        Me.labEngOpCostMult.AutoSize = true
        Me.labEngOpCostMult.Location = New System.Drawing.Point(26, 261)
        Me.labEngOpCostMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labEngOpCostMult.Name = "labEngOpCostMult"
        Me.labEngOpCostMult.Size = New System.Drawing.Size(252, 15)
        Me.labEngOpCostMult.TabIndex = 38
        Me.labEngOpCostMult.Text = "Energy Operational Cost Multiplier ($/hr/kWh)"
        '
        'labEngCostMult
        '
        Me.labEngCostMult.AutoSize = true
        Me.labEngCostMult.Location = New System.Drawing.Point(26, 230)
        Me.labEngCostMult.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.labEngCostMult.Name = "labEngCostMult"
        Me.labEngCostMult.Size = New System.Drawing.Size(171, 15)
        Me.labEngCostMult.TabIndex = 37
        Me.labEngCostMult.Text = "Energy Cost Multiplier ($/kWh)"
        '
        'txtEngVolMult
        '
        Me.txtEngVolMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "EnergyVolumeMultiplier", true))
        Me.txtEngVolMult.Location = New System.Drawing.Point(254, 324)
        Me.txtEngVolMult.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEngVolMult.Name = "txtEngVolMult"
        Me.txtEngVolMult.Size = New System.Drawing.Size(95, 20)
        Me.txtEngVolMult.TabIndex = 6
        '
        'txtEngWeightMult
        '
        Me.txtEngWeightMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "EnergyWeightMultiplier", true))
        Me.txtEngWeightMult.Location = New System.Drawing.Point(254, 292)
        Me.txtEngWeightMult.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEngWeightMult.Name = "txtEngWeightMult"
        Me.txtEngWeightMult.Size = New System.Drawing.Size(95, 20)
        Me.txtEngWeightMult.TabIndex = 5
        '
        'txtEngOpCostMult
        '
        Me.txtEngOpCostMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "EnergyOperationalCostMultiplier", true))
        Me.txtEngOpCostMult.Location = New System.Drawing.Point(254, 259)
        Me.txtEngOpCostMult.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEngOpCostMult.Name = "txtEngOpCostMult"
        Me.txtEngOpCostMult.Size = New System.Drawing.Size(95, 20)
        Me.txtEngOpCostMult.TabIndex = 4
        '
        'txtEngCostMult
        '
        Me.txtEngCostMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "EnergyCostMultiplier", true))
        Me.txtEngCostMult.Location = New System.Drawing.Point(254, 228)
        Me.txtEngCostMult.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEngCostMult.Name = "txtEngCostMult"
        Me.txtEngCostMult.Size = New System.Drawing.Size(95, 20)
        Me.txtEngCostMult.TabIndex = 3
        '
        'rbSweepKWH
        '
        Me.rbSweepKWH.AutoSize = true
        Me.rbSweepKWH.Checked = true
        Me.rbSweepKWH.Location = New System.Drawing.Point(29, 71)
        Me.rbSweepKWH.Margin = New System.Windows.Forms.Padding(2)
        Me.rbSweepKWH.Name = "rbSweepKWH"
        Me.rbSweepKWH.Size = New System.Drawing.Size(93, 19)
        Me.rbSweepKWH.TabIndex = 31
        Me.rbSweepKWH.TabStop = true
        Me.rbSweepKWH.Text = "Sweep kWh"
        Me.rbSweepKWH.UseVisualStyleBackColor = true
        '
        'rbSweepHRS
        '
        Me.rbSweepHRS.AutoSize = true
        Me.rbSweepHRS.Location = New System.Drawing.Point(161, 71)
        Me.rbSweepHRS.Margin = New System.Windows.Forms.Padding(2)
        Me.rbSweepHRS.Name = "rbSweepHRS"
        Me.rbSweepHRS.Size = New System.Drawing.Size(102, 19)
        Me.rbSweepHRS.TabIndex = 32
        Me.rbSweepHRS.Text = "Sweep Hours"
        Me.toolTip.SetToolTip(Me.rbSweepHRS, "Energy will be determined using associated power")
        Me.rbSweepHRS.UseVisualStyleBackColor = true
        '
        'txtEngCapInc
        '
        Me.txtEngCapInc.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "EnergyCapacityIncrement", true))
        Me.txtEngCapInc.Location = New System.Drawing.Point(110, 137)
        Me.txtEngCapInc.Name = "txtEngCapInc"
        Me.txtEngCapInc.Size = New System.Drawing.Size(60, 20)
        Me.txtEngCapInc.TabIndex = 2
        '
        'labEngCapInc
        '
        Me.labEngCapInc.AutoSize = true
        Me.labEngCapInc.Location = New System.Drawing.Point(10, 139)
        Me.labEngCapInc.Name = "labEngCapInc"
        Me.labEngCapInc.Size = New System.Drawing.Size(88, 15)
        Me.labEngCapInc.TabIndex = 27
        Me.labEngCapInc.Text = "Increment ({0})"
        '
        'labMaxEngCap
        '
        Me.labMaxEngCap.AutoSize = true
        Me.labMaxEngCap.Location = New System.Drawing.Point(202, 108)
        Me.labMaxEngCap.Name = "labMaxEngCap"
        Me.labMaxEngCap.Size = New System.Drawing.Size(89, 15)
        Me.labMaxEngCap.TabIndex = 28
        Me.labMaxEngCap.Text = "Maximum ({0})"
        '
        'txtMaxEngCap
        '
        Me.txtMaxEngCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "HighEnergyCapacity", true))
        Me.txtMaxEngCap.Location = New System.Drawing.Point(292, 105)
        Me.txtMaxEngCap.Name = "txtMaxEngCap"
        Me.txtMaxEngCap.Size = New System.Drawing.Size(60, 20)
        Me.txtMaxEngCap.TabIndex = 1
        '
        'txtMinEngCap
        '
        Me.txtMinEngCap.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.BatterySpecGeneratorBindingSource, "LowEnergyCapacity", true))
        Me.txtMinEngCap.Location = New System.Drawing.Point(110, 104)
        Me.txtMinEngCap.Name = "txtMinEngCap"
        Me.txtMinEngCap.Size = New System.Drawing.Size(60, 20)
        Me.txtMinEngCap.TabIndex = 0
        '
        'labMinEngCap
        '
        Me.labMinEngCap.AutoSize = true
        Me.labMinEngCap.Location = New System.Drawing.Point(18, 108)
        Me.labMinEngCap.Name = "labMinEngCap"
        Me.labMinEngCap.Size = New System.Drawing.Size(86, 15)
        Me.labMinEngCap.TabIndex = 25
        Me.labMinEngCap.Text = "Minimum ({0})"
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label6.Location = New System.Drawing.Point(26, 181)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(343, 20)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Multipliers multiply the Energy Capacity"
        '
        'cspPower
        '
        Me.cspPower.Controls.Add(Me.labCostMult)
        Me.cspPower.Controls.Add(Me.labMultInst)
        Me.cspPower.Controls.Add(Me.labOpCostMult)
        Me.cspPower.Controls.Add(Me.labVolMult)
        Me.cspPower.Controls.Add(Me.labWeightMult)
        Me.cspPower.Controls.Add(Me.txtCostMult)
        Me.cspPower.Controls.Add(Me.txtOpCostMult)
        Me.cspPower.Controls.Add(Me.txtVolMult)
        Me.cspPower.Controls.Add(Me.txtWeightMult)
        Me.cspPower.Controls.Add(Me.txtMinMaxChargeRate)
        Me.cspPower.Controls.Add(Me.txtMaxChargeRateIncrement)
        Me.cspPower.Controls.Add(Me.labMaxChargeRateIncrement)
        Me.cspPower.Controls.Add(Me.labMinMaxChargeRate)
        Me.cspPower.Controls.Add(Me.txtMaxMaxChargeRate)
        Me.cspPower.Controls.Add(Me.labMaxMaxChargeRate)
        Me.cspPower.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.cspPower.Height = 374
        Me.cspPower.Location = New System.Drawing.Point(266, 21)
        Me.cspPower.Name = "cspPower"
        Me.cspPower.Size = New System.Drawing.Size(403, 353)
        Me.cspPower.SizeRatio = 60.602R
        Me.cspPower.TabIndex = 1
        Me.cspPower.Text = "Power"
        Me.cspPower.Width = 403
        Me.cspPower.Controls.SetChildIndex(Me.labMaxMaxChargeRate, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtMaxMaxChargeRate, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labMinMaxChargeRate, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labMaxChargeRateIncrement, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtMaxChargeRateIncrement, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtMinMaxChargeRate, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtWeightMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtVolMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtOpCostMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.txtCostMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labWeightMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labVolMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labOpCostMult, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labMultInst, 0)
        Me.cspPower.Controls.SetChildIndex(Me.labCostMult, 0)
        '
        'cspBaseValues
        '
        Me.cspBaseValues.Controls.Add(Me.labBaseCost)
        Me.cspBaseValues.Controls.Add(Me.labBaseInst)
        Me.cspBaseValues.Controls.Add(Me.labBaseOpCost)
        Me.cspBaseValues.Controls.Add(Me.labBaseVol)
        Me.cspBaseValues.Controls.Add(Me.labBaseWeight)
        Me.cspBaseValues.Controls.Add(Me.txtBaseCost)
        Me.cspBaseValues.Controls.Add(Me.txtBaseOpCost)
        Me.cspBaseValues.Controls.Add(Me.txtBaseVol)
        Me.cspBaseValues.Controls.Add(Me.txtBaseWeight)
        Me.cspBaseValues.Height = 374
        Me.cspBaseValues.Location = New System.Drawing.Point(0, 21)
        Me.cspBaseValues.Name = "cspBaseValues"
        Me.cspBaseValues.Size = New System.Drawing.Size(262, 353)
        Me.cspBaseValues.TabIndex = 2
        Me.cspBaseValues.Text = "Base Values"
        '
        'ucBatterySpecGenerator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "ucBatterySpecGenerator"
        Me.Size = New System.Drawing.Size(1075, 612)
        Me.gbName.ResumeLayout(false)
        Me.gbName.PerformLayout
        Me.gbFailModes.ResumeLayout(false)
        Me.gbProps.ResumeLayout(false)
        CType(Me.gridFailModes,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.SpecificationGeneratorBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.FailureModeBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.cddcDistEdit,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.BatterySpecGeneratorBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.cscPowerEnergy,System.ComponentModel.ISupportInitialize).EndInit
        Me.cscPowerEnergy.ResumeLayout(false)
        Me.cspEnergy.ResumeLayout(false)
        Me.cspEnergy.PerformLayout
        Me.cspPower.ResumeLayout(false)
        Me.cspPower.PerformLayout
        Me.cspBaseValues.ResumeLayout(false)
        Me.cspBaseValues.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Protected Friend WithEvents labMaxMaxChargeRate As System.Windows.Forms.Label
    Protected Friend WithEvents labMinMaxChargeRate As System.Windows.Forms.Label
    Protected Friend WithEvents txtMaxMaxChargeRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMinMaxChargeRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMaxChargeRateIncrement As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMaxChargeRateIncrement As System.Windows.Forms.Label
    Protected Friend WithEvents BatterySpecGeneratorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents labMultInstructions As System.Windows.Forms.Label
    Protected Friend WithEvents cscPowerEnergy As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspEnergy As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspPower As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents labEngVolMult As System.Windows.Forms.Label
    Protected Friend WithEvents labEngWeightMult As System.Windows.Forms.Label
    Protected Friend WithEvents labEngOpCostMult As System.Windows.Forms.Label
    Protected Friend WithEvents labEngCostMult As System.Windows.Forms.Label
    Protected Friend WithEvents txtEngVolMult As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEngWeightMult As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEngOpCostMult As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEngCostMult As System.Windows.Forms.TextBox
    Protected Friend WithEvents rbSweepKWH As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSweepHRS As System.Windows.Forms.RadioButton
    Protected Friend WithEvents txtEngCapInc As System.Windows.Forms.TextBox
    Protected Friend WithEvents labEngCapInc As System.Windows.Forms.Label
    Protected Friend WithEvents labMaxEngCap As System.Windows.Forms.Label
    Protected Friend WithEvents txtMaxEngCap As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMinEngCap As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMinEngCap As System.Windows.Forms.Label
    Protected Friend WithEvents Label6 As System.Windows.Forms.Label
    Protected Friend WithEvents cspBaseValues As C1.Win.C1SplitContainer.C1SplitterPanel

End Class
