<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWNTRSettings
    Inherits MDT.GUI.MDTSiteForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWNTRSettings))
        Me.panRules = New System.Windows.Forms.Panel()
        Me.tsRules = New System.Windows.Forms.ToolStrip()
        Me.tsbAddRule = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearRules = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbExpandAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseAll = New System.Windows.Forms.ToolStripButton()
        Me.comboHeadlossModel = New System.Windows.Forms.ComboBox()
        Me.WNTRSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtViscosity = New System.Windows.Forms.TextBox()
        Me.labVisc = New System.Windows.Forms.Label()
        Me.labHeadlossModel = New System.Windows.Forms.Label()
        Me.HeadlossModelEnumBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspRules = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.txtChkFrequency = New System.Windows.Forms.TextBox()
        Me.ckbEmitterBackflow = New System.Windows.Forms.CheckBox()
        Me.comboDemandModel = New System.Windows.Forms.ComboBox()
        Me.txtFlowChng = New System.Windows.Forms.TextBox()
        Me.labDemandModel = New System.Windows.Forms.Label()
        Me.txtMaxChecks = New System.Windows.Forms.TextBox()
        Me.txtPressExp = New System.Windows.Forms.TextBox()
        Me.txtDemMult = New System.Windows.Forms.TextBox()
        Me.txtAccuracy = New System.Windows.Forms.TextBox()
        Me.txtHeadError = New System.Windows.Forms.TextBox()
        Me.labFlowChng = New System.Windows.Forms.Label()
        Me.labMaxChecks = New System.Windows.Forms.Label()
        Me.labPressExp = New System.Windows.Forms.Label()
        Me.labChkFrequency = New System.Windows.Forms.Label()
        Me.labDemMult = New System.Windows.Forms.Label()
        Me.txtDampLimit = New System.Windows.Forms.TextBox()
        Me.labHeadError = New System.Windows.Forms.Label()
        Me.labAccuracy = New System.Windows.Forms.Label()
        Me.txtEmitExp = New System.Windows.Forms.TextBox()
        Me.labDampLimit = New System.Windows.Forms.Label()
        Me.labMinPress = New System.Windows.Forms.Label()
        Me.txtSpecGrav = New System.Windows.Forms.TextBox()
        Me.txtMinPress = New System.Windows.Forms.TextBox()
        Me.labReqPress = New System.Windows.Forms.Label()
        Me.labSpecGrav = New System.Windows.Forms.Label()
        Me.labEmitExp = New System.Windows.Forms.Label()
        Me.txtReqPress = New System.Windows.Forms.TextBox()
        Me.txtTrials = New System.Windows.Forms.TextBox()
        Me.labTrials = New System.Windows.Forms.Label()
        Me.cspWaterNets = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridWaterNets = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterNetworkBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterStorageTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterPumpBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterPipeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterValveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterReservoirBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tsRules.SuspendLayout()
        CType(Me.WNTRSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeadlossModelEnumBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspRules.SuspendLayout()
        Me.cspOptions.SuspendLayout()
        Me.cspWaterNets.SuspendLayout()
        CType(Me.gridWaterNets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterNetworkBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterPumpBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 773)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 773)
        Me.tspBottom.Size = New System.Drawing.Size(1056, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1056, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 773)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1056, 49)
        '
        'panRules
        '
        Me.panRules.AutoScroll = True
        Me.panRules.BackColor = System.Drawing.SystemColors.ControlDark
        Me.panRules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panRules.Location = New System.Drawing.Point(0, 31)
        Me.panRules.Margin = New System.Windows.Forms.Padding(2)
        Me.panRules.Name = "panRules"
        Me.panRules.Size = New System.Drawing.Size(1056, 370)
        Me.panRules.TabIndex = 6
        '
        'tsRules
        '
        Me.tsRules.BackColor = System.Drawing.SystemColors.Control
        Me.tsRules.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsRules.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAddRule, Me.tsbClearRules, Me.ToolStripSeparator1, Me.tsbExpandAll, Me.tsbCollapseAll})
        Me.tsRules.Location = New System.Drawing.Point(0, 0)
        Me.tsRules.Name = "tsRules"
        Me.tsRules.Size = New System.Drawing.Size(1056, 31)
        Me.tsRules.TabIndex = 7
        Me.tsRules.Text = "ToolStrip1"
        '
        'tsbAddRule
        '
        Me.tsbAddRule.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAddRule.Image = CType(resources.GetObject("tsbAddRule.Image"), System.Drawing.Image)
        Me.tsbAddRule.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddRule.Name = "tsbAddRule"
        Me.tsbAddRule.Size = New System.Drawing.Size(28, 28)
        Me.tsbAddRule.ToolTipText = "Add a New Rule"
        '
        'tsbClearRules
        '
        Me.tsbClearRules.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearRules.Image = CType(resources.GetObject("tsbClearRules.Image"), System.Drawing.Image)
        Me.tsbClearRules.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearRules.Name = "tsbClearRules"
        Me.tsbClearRules.Size = New System.Drawing.Size(28, 28)
        Me.tsbClearRules.ToolTipText = "Clear All Rules"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'tsbExpandAll
        '
        Me.tsbExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandAll.Image = My.Resources.Resources.TreeExpandAll
        Me.tsbExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandAll.Name = "tsbExpandAll"
        Me.tsbExpandAll.Size = New System.Drawing.Size(28, 28)
        Me.tsbExpandAll.ToolTipText = "Expand all Rule Panels"
        '
        'tsbCollapseAll
        '
        Me.tsbCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseAll.Image = My.Resources.Resources.TreeCollapseAll
        Me.tsbCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseAll.Name = "tsbCollapseAll"
        Me.tsbCollapseAll.Size = New System.Drawing.Size(28, 28)
        Me.tsbCollapseAll.ToolTipText = "Collapse all Rule Panels"
        '
        'comboHeadlossModel
        '
        Me.comboHeadlossModel.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.WNTRSettingsBindingSource, "HeadlossModel", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.comboHeadlossModel.FormattingEnabled = True
        Me.comboHeadlossModel.Location = New System.Drawing.Point(164, 11)
        Me.comboHeadlossModel.Name = "comboHeadlossModel"
        Me.comboHeadlossModel.Size = New System.Drawing.Size(163, 21)
        Me.comboHeadlossModel.TabIndex = 2
        '
        'WNTRSettingsBindingSource
        '
        Me.WNTRSettingsBindingSource.DataSource = GetType(WNTRSettings)
        '
        'txtViscosity
        '
        Me.txtViscosity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtViscosity.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "Viscosity", True))
        Me.txtViscosity.Location = New System.Drawing.Point(164, 47)
        Me.txtViscosity.Name = "txtViscosity"
        Me.txtViscosity.Size = New System.Drawing.Size(163, 20)
        Me.txtViscosity.TabIndex = 1
        '
        'labVisc
        '
        Me.labVisc.AutoSize = True
        Me.labVisc.Location = New System.Drawing.Point(12, 50)
        Me.labVisc.Name = "labVisc"
        Me.labVisc.Size = New System.Drawing.Size(48, 13)
        Me.labVisc.TabIndex = 0
        Me.labVisc.Text = "Viscosity"
        '
        'labHeadlossModel
        '
        Me.labHeadlossModel.AutoSize = True
        Me.labHeadlossModel.Location = New System.Drawing.Point(12, 14)
        Me.labHeadlossModel.Name = "labHeadlossModel"
        Me.labHeadlossModel.Size = New System.Drawing.Size(83, 13)
        Me.labHeadlossModel.TabIndex = 0
        Me.labHeadlossModel.Text = "Headloss Model"
        '
        'HeadlossModelEnumBindingSource
        '
        Me.HeadlossModelEnumBindingSource.DataSource = GetType(WNTRSettings.HeadlossModelEnum)
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscMain.HeaderHeight = 0
        Me.cscMain.Location = New System.Drawing.Point(0, 49)
        Me.cscMain.Margin = New System.Windows.Forms.Padding(2)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspRules)
        Me.cscMain.Panels.Add(Me.cspOptions)
        Me.cscMain.Panels.Add(Me.cspWaterNets)
        Me.cscMain.Size = New System.Drawing.Size(1056, 724)
        Me.cscMain.SplitterWidth = 3
        Me.cscMain.TabIndex = 15
        '
        'cspRules
        '
        Me.cspRules.AutoScroll = True
        Me.cspRules.Collapsible = True
        Me.cspRules.Controls.Add(Me.panRules)
        Me.cspRules.Controls.Add(Me.tsRules)
        Me.cspRules.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspRules.Height = 408
        Me.cspRules.Location = New System.Drawing.Point(0, 323)
        Me.cspRules.MinHeight = 26
        Me.cspRules.MinWidth = 26
        Me.cspRules.Name = "cspRules"
        Me.cspRules.Size = New System.Drawing.Size(1056, 401)
        Me.cspRules.SizeRatio = 56.643R
        Me.cspRules.TabIndex = 0
        Me.cspRules.Text = "Rules"
        Me.cspRules.Width = 1056
        '
        'cspOptions
        '
        Me.cspOptions.Controls.Add(Me.txtChkFrequency)
        Me.cspOptions.Controls.Add(Me.ckbEmitterBackflow)
        Me.cspOptions.Controls.Add(Me.comboDemandModel)
        Me.cspOptions.Controls.Add(Me.txtFlowChng)
        Me.cspOptions.Controls.Add(Me.labDemandModel)
        Me.cspOptions.Controls.Add(Me.txtMaxChecks)
        Me.cspOptions.Controls.Add(Me.txtPressExp)
        Me.cspOptions.Controls.Add(Me.comboHeadlossModel)
        Me.cspOptions.Controls.Add(Me.txtDemMult)
        Me.cspOptions.Controls.Add(Me.txtAccuracy)
        Me.cspOptions.Controls.Add(Me.txtHeadError)
        Me.cspOptions.Controls.Add(Me.labVisc)
        Me.cspOptions.Controls.Add(Me.labFlowChng)
        Me.cspOptions.Controls.Add(Me.labMaxChecks)
        Me.cspOptions.Controls.Add(Me.labPressExp)
        Me.cspOptions.Controls.Add(Me.labHeadlossModel)
        Me.cspOptions.Controls.Add(Me.labChkFrequency)
        Me.cspOptions.Controls.Add(Me.labDemMult)
        Me.cspOptions.Controls.Add(Me.txtDampLimit)
        Me.cspOptions.Controls.Add(Me.labHeadError)
        Me.cspOptions.Controls.Add(Me.txtViscosity)
        Me.cspOptions.Controls.Add(Me.labAccuracy)
        Me.cspOptions.Controls.Add(Me.txtEmitExp)
        Me.cspOptions.Controls.Add(Me.labDampLimit)
        Me.cspOptions.Controls.Add(Me.labMinPress)
        Me.cspOptions.Controls.Add(Me.txtSpecGrav)
        Me.cspOptions.Controls.Add(Me.txtMinPress)
        Me.cspOptions.Controls.Add(Me.labReqPress)
        Me.cspOptions.Controls.Add(Me.labSpecGrav)
        Me.cspOptions.Controls.Add(Me.labEmitExp)
        Me.cspOptions.Controls.Add(Me.txtReqPress)
        Me.cspOptions.Controls.Add(Me.txtTrials)
        Me.cspOptions.Controls.Add(Me.labTrials)
        Me.cspOptions.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspOptions.Height = 239
        Me.cspOptions.Location = New System.Drawing.Point(0, 74)
        Me.cspOptions.MinHeight = 26
        Me.cspOptions.MinWidth = 26
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(1056, 239)
        Me.cspOptions.SizeRatio = 77.199R
        Me.cspOptions.TabIndex = 1
        Me.cspOptions.Text = "Rules"
        Me.cspOptions.Width = 1056
        '
        'txtChkFrequency
        '
        Me.txtChkFrequency.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtChkFrequency.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "CheckFrequency", True))
        Me.txtChkFrequency.Location = New System.Drawing.Point(861, 11)
        Me.txtChkFrequency.Name = "txtChkFrequency"
        Me.txtChkFrequency.Size = New System.Drawing.Size(163, 20)
        Me.txtChkFrequency.TabIndex = 1
        '
        'ckbEmitterBackflow
        '
        Me.ckbEmitterBackflow.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ckbEmitterBackflow.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.WNTRSettingsBindingSource, "EmitterBackflow", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbEmitterBackflow.Location = New System.Drawing.Point(358, 85)
        Me.ckbEmitterBackflow.Name = "ckbEmitterBackflow"
        Me.ckbEmitterBackflow.Size = New System.Drawing.Size(317, 18)
        Me.ckbEmitterBackflow.TabIndex = 3
        Me.ckbEmitterBackflow.Text = "Emitter Backflow"
        Me.ckbEmitterBackflow.UseVisualStyleBackColor = True
        '
        'comboDemandModel
        '
        Me.comboDemandModel.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.WNTRSettingsBindingSource, "DemandModel", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.comboDemandModel.FormattingEnabled = True
        Me.comboDemandModel.Location = New System.Drawing.Point(512, 11)
        Me.comboDemandModel.Name = "comboDemandModel"
        Me.comboDemandModel.Size = New System.Drawing.Size(163, 21)
        Me.comboDemandModel.TabIndex = 2
        '
        'txtFlowChng
        '
        Me.txtFlowChng.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFlowChng.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "FlowChange", True))
        Me.txtFlowChng.Location = New System.Drawing.Point(861, 152)
        Me.txtFlowChng.Name = "txtFlowChng"
        Me.txtFlowChng.Size = New System.Drawing.Size(163, 20)
        Me.txtFlowChng.TabIndex = 1
        '
        'labDemandModel
        '
        Me.labDemandModel.AutoSize = True
        Me.labDemandModel.Location = New System.Drawing.Point(360, 14)
        Me.labDemandModel.Name = "labDemandModel"
        Me.labDemandModel.Size = New System.Drawing.Size(79, 13)
        Me.labDemandModel.TabIndex = 0
        Me.labDemandModel.Text = "Demand Model"
        '
        'txtMaxChecks
        '
        Me.txtMaxChecks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMaxChecks.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "MaximumChecks", True))
        Me.txtMaxChecks.Location = New System.Drawing.Point(512, 190)
        Me.txtMaxChecks.Name = "txtMaxChecks"
        Me.txtMaxChecks.Size = New System.Drawing.Size(163, 20)
        Me.txtMaxChecks.TabIndex = 1
        '
        'txtPressExp
        '
        Me.txtPressExp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPressExp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "PressureExponent", True))
        Me.txtPressExp.Location = New System.Drawing.Point(861, 116)
        Me.txtPressExp.Name = "txtPressExp"
        Me.txtPressExp.Size = New System.Drawing.Size(163, 20)
        Me.txtPressExp.TabIndex = 1
        '
        'txtDemMult
        '
        Me.txtDemMult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDemMult.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "DemandMultiplier", True))
        Me.txtDemMult.Location = New System.Drawing.Point(861, 81)
        Me.txtDemMult.Name = "txtDemMult"
        Me.txtDemMult.Size = New System.Drawing.Size(163, 20)
        Me.txtDemMult.TabIndex = 1
        '
        'txtAccuracy
        '
        Me.txtAccuracy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAccuracy.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "Accuracy", True))
        Me.txtAccuracy.Location = New System.Drawing.Point(512, 154)
        Me.txtAccuracy.Name = "txtAccuracy"
        Me.txtAccuracy.Size = New System.Drawing.Size(163, 20)
        Me.txtAccuracy.TabIndex = 1
        '
        'txtHeadError
        '
        Me.txtHeadError.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHeadError.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "HeadError", True))
        Me.txtHeadError.Location = New System.Drawing.Point(861, 46)
        Me.txtHeadError.Name = "txtHeadError"
        Me.txtHeadError.Size = New System.Drawing.Size(163, 20)
        Me.txtHeadError.TabIndex = 1
        '
        'labFlowChng
        '
        Me.labFlowChng.AutoSize = True
        Me.labFlowChng.Location = New System.Drawing.Point(709, 155)
        Me.labFlowChng.Name = "labFlowChng"
        Me.labFlowChng.Size = New System.Drawing.Size(69, 13)
        Me.labFlowChng.TabIndex = 0
        Me.labFlowChng.Text = "Flow Change"
        '
        'labMaxChecks
        '
        Me.labMaxChecks.AutoSize = True
        Me.labMaxChecks.Location = New System.Drawing.Point(360, 192)
        Me.labMaxChecks.Name = "labMaxChecks"
        Me.labMaxChecks.Size = New System.Drawing.Size(90, 13)
        Me.labMaxChecks.TabIndex = 0
        Me.labMaxChecks.Text = "Maximum Checks"
        '
        'labPressExp
        '
        Me.labPressExp.AutoSize = True
        Me.labPressExp.Location = New System.Drawing.Point(709, 119)
        Me.labPressExp.Name = "labPressExp"
        Me.labPressExp.Size = New System.Drawing.Size(96, 13)
        Me.labPressExp.TabIndex = 0
        Me.labPressExp.Text = "Pressure Exponent"
        '
        'labChkFrequency
        '
        Me.labChkFrequency.AutoSize = True
        Me.labChkFrequency.Location = New System.Drawing.Point(709, 14)
        Me.labChkFrequency.Name = "labChkFrequency"
        Me.labChkFrequency.Size = New System.Drawing.Size(91, 13)
        Me.labChkFrequency.TabIndex = 0
        Me.labChkFrequency.Text = "Check Frequency"
        '
        'labDemMult
        '
        Me.labDemMult.AutoSize = True
        Me.labDemMult.Location = New System.Drawing.Point(709, 84)
        Me.labDemMult.Name = "labDemMult"
        Me.labDemMult.Size = New System.Drawing.Size(91, 13)
        Me.labDemMult.TabIndex = 0
        Me.labDemMult.Text = "Demand Multiplier"
        '
        'txtDampLimit
        '
        Me.txtDampLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDampLimit.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "DampingLimit", True))
        Me.txtDampLimit.Location = New System.Drawing.Point(512, 117)
        Me.txtDampLimit.Name = "txtDampLimit"
        Me.txtDampLimit.Size = New System.Drawing.Size(163, 20)
        Me.txtDampLimit.TabIndex = 1
        '
        'labHeadError
        '
        Me.labHeadError.AutoSize = True
        Me.labHeadError.Location = New System.Drawing.Point(709, 49)
        Me.labHeadError.Name = "labHeadError"
        Me.labHeadError.Size = New System.Drawing.Size(58, 13)
        Me.labHeadError.TabIndex = 0
        Me.labHeadError.Text = "Head Error"
        '
        'labAccuracy
        '
        Me.labAccuracy.AutoSize = True
        Me.labAccuracy.Location = New System.Drawing.Point(360, 156)
        Me.labAccuracy.Name = "labAccuracy"
        Me.labAccuracy.Size = New System.Drawing.Size(52, 13)
        Me.labAccuracy.TabIndex = 0
        Me.labAccuracy.Text = "Accuracy"
        '
        'txtEmitExp
        '
        Me.txtEmitExp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmitExp.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "EmitterExponent", True))
        Me.txtEmitExp.Location = New System.Drawing.Point(164, 190)
        Me.txtEmitExp.Name = "txtEmitExp"
        Me.txtEmitExp.Size = New System.Drawing.Size(163, 20)
        Me.txtEmitExp.TabIndex = 1
        '
        'labDampLimit
        '
        Me.labDampLimit.AutoSize = True
        Me.labDampLimit.Location = New System.Drawing.Point(360, 120)
        Me.labDampLimit.Name = "labDampLimit"
        Me.labDampLimit.Size = New System.Drawing.Size(73, 13)
        Me.labDampLimit.TabIndex = 0
        Me.labDampLimit.Text = "Damping Limit"
        '
        'labMinPress
        '
        Me.labMinPress.AutoSize = True
        Me.labMinPress.Location = New System.Drawing.Point(12, 85)
        Me.labMinPress.Name = "labMinPress"
        Me.labMinPress.Size = New System.Drawing.Size(92, 13)
        Me.labMinPress.TabIndex = 0
        Me.labMinPress.Text = "Minimum Pressure"
        '
        'txtSpecGrav
        '
        Me.txtSpecGrav.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSpecGrav.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "SpecificGravity", True))
        Me.txtSpecGrav.Location = New System.Drawing.Point(164, 153)
        Me.txtSpecGrav.Name = "txtSpecGrav"
        Me.txtSpecGrav.Size = New System.Drawing.Size(163, 20)
        Me.txtSpecGrav.TabIndex = 1
        '
        'txtMinPress
        '
        Me.txtMinPress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMinPress.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "MinimumPressure", True))
        Me.txtMinPress.Location = New System.Drawing.Point(164, 82)
        Me.txtMinPress.Name = "txtMinPress"
        Me.txtMinPress.Size = New System.Drawing.Size(163, 20)
        Me.txtMinPress.TabIndex = 1
        '
        'labReqPress
        '
        Me.labReqPress.AutoSize = True
        Me.labReqPress.Location = New System.Drawing.Point(12, 120)
        Me.labReqPress.Name = "labReqPress"
        Me.labReqPress.Size = New System.Drawing.Size(94, 13)
        Me.labReqPress.TabIndex = 0
        Me.labReqPress.Text = "Required Pressure"
        '
        'labSpecGrav
        '
        Me.labSpecGrav.AutoSize = True
        Me.labSpecGrav.Location = New System.Drawing.Point(12, 156)
        Me.labSpecGrav.Name = "labSpecGrav"
        Me.labSpecGrav.Size = New System.Drawing.Size(81, 13)
        Me.labSpecGrav.TabIndex = 0
        Me.labSpecGrav.Text = "Specific Gravity"
        '
        'labEmitExp
        '
        Me.labEmitExp.AutoSize = True
        Me.labEmitExp.Location = New System.Drawing.Point(12, 193)
        Me.labEmitExp.Name = "labEmitExp"
        Me.labEmitExp.Size = New System.Drawing.Size(87, 13)
        Me.labEmitExp.TabIndex = 0
        Me.labEmitExp.Text = "Emitter Exponent"
        '
        'txtReqPress
        '
        Me.txtReqPress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtReqPress.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "RequiredPressure", True))
        Me.txtReqPress.Location = New System.Drawing.Point(164, 117)
        Me.txtReqPress.Name = "txtReqPress"
        Me.txtReqPress.Size = New System.Drawing.Size(163, 20)
        Me.txtReqPress.TabIndex = 1
        '
        'txtTrials
        '
        Me.txtTrials.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTrials.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WNTRSettingsBindingSource, "Trials", True))
        Me.txtTrials.Location = New System.Drawing.Point(512, 47)
        Me.txtTrials.Name = "txtTrials"
        Me.txtTrials.Size = New System.Drawing.Size(163, 20)
        Me.txtTrials.TabIndex = 1
        '
        'labTrials
        '
        Me.labTrials.AutoSize = True
        Me.labTrials.Location = New System.Drawing.Point(360, 50)
        Me.labTrials.Name = "labTrials"
        Me.labTrials.Size = New System.Drawing.Size(32, 13)
        Me.labTrials.TabIndex = 0
        Me.labTrials.Text = "Trials"
        '
        'cspWaterNets
        '
        Me.cspWaterNets.Controls.Add(Me.gridWaterNets)
        Me.cspWaterNets.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspWaterNets.Height = 71
        Me.cspWaterNets.Location = New System.Drawing.Point(0, 0)
        Me.cspWaterNets.Name = "cspWaterNets"
        Me.cspWaterNets.Size = New System.Drawing.Size(1056, 71)
        Me.cspWaterNets.TabIndex = 2
        Me.cspWaterNets.Text = "Panel 3"
        '
        'gridWaterNets
        '
        Me.gridWaterNets.AutoGenerateColumns = False
        Me.gridWaterNets.ColumnInfo = resources.GetString("gridWaterNets.ColumnInfo")
        Me.gridWaterNets.DataSource = Me.WaterNetworkBindingSource
        Me.gridWaterNets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWaterNets.ExtendLastCol = True
        Me.gridWaterNets.Location = New System.Drawing.Point(0, 0)
        Me.gridWaterNets.Name = "gridWaterNets"
        Me.gridWaterNets.Rows.Count = 1
        Me.gridWaterNets.Size = New System.Drawing.Size(1056, 71)
        Me.gridWaterNets.TabIndex = 0
        '
        'WaterNetworkBindingSource
        '
        Me.WaterNetworkBindingSource.DataSource = GetType(WaterNetwork)
        '
        'WaterStorageTankBindingSource
        '
        Me.WaterStorageTankBindingSource.DataSource = GetType(WaterStorageTank)
        '
        'WaterPumpBindingSource
        '
        Me.WaterPumpBindingSource.DataSource = GetType(WaterPump)
        '
        'WaterPipeBindingSource
        '
        Me.WaterPipeBindingSource.DataSource = GetType(WaterPipe)
        '
        'WaterValveBindingSource
        '
        Me.WaterValveBindingSource.DataSource = GetType(WaterValve)
        '
        'WaterReservoirBindingSource
        '
        Me.WaterReservoirBindingSource.DataSource = GetType(WaterReservoir)
        '
        'frmWNTRSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1056, 795)
        Me.Controls.Add(Me.cscMain)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWNTRSettings"
        Me.Text = "Edit WNTR Control Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        Me.tsRules.ResumeLayout(False)
        Me.tsRules.PerformLayout()
        CType(Me.WNTRSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeadlossModelEnumBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspRules.ResumeLayout(False)
        Me.cspRules.PerformLayout()
        Me.cspOptions.ResumeLayout(False)
        Me.cspOptions.PerformLayout()
        Me.cspWaterNets.ResumeLayout(False)
        CType(Me.gridWaterNets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterNetworkBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterPumpBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents WaterStorageTankBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents WaterPumpBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents WaterPipeBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents WaterValveBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents WaterReservoirBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents panRules As System.Windows.Forms.Panel
    Protected Friend WithEvents tsRules As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbAddRule As ToolStripButton
    Protected Friend WithEvents tsbClearRules As ToolStripButton
    Protected Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Protected Friend WithEvents tsbExpandAll As ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As ToolStripButton
    Protected Friend WithEvents comboHeadlossModel As ComboBox
    Protected Friend WithEvents txtViscosity As TextBox
    Protected Friend WithEvents labVisc As Label
    Protected Friend WithEvents labHeadlossModel As Label
    Protected Friend WithEvents HeadlossModelEnumBindingSource As BindingSource
    Protected Friend WithEvents WNTRSettingsBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspRules As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtReqPress As TextBox
    Protected Friend WithEvents labReqPress As Label
    Protected Friend WithEvents txtMinPress As TextBox
    Protected Friend WithEvents labMinPress As Label
    Protected Friend WithEvents txtSpecGrav As TextBox
    Protected Friend WithEvents labSpecGrav As Label
    Protected Friend WithEvents comboDemandModel As ComboBox
    Protected Friend WithEvents labDemandModel As Label
    Protected Friend WithEvents txtTrials As TextBox
    Protected Friend WithEvents labTrials As Label
    Friend WithEvents ckbEmitterBackflow As CheckBox
    Protected Friend WithEvents txtDampLimit As TextBox
    Protected Friend WithEvents labDampLimit As Label
    Protected Friend WithEvents txtAccuracy As TextBox
    Protected Friend WithEvents labAccuracy As Label
    Protected Friend WithEvents txtChkFrequency As TextBox
    Protected Friend WithEvents labChkFrequency As Label
    Protected Friend WithEvents txtHeadError As TextBox
    Protected Friend WithEvents labHeadError As Label
    Protected Friend WithEvents txtDemMult As TextBox
    Protected Friend WithEvents labDemMult As Label
    Protected Friend WithEvents txtPressExp As TextBox
    Protected Friend WithEvents labPressExp As Label
    Protected Friend WithEvents txtFlowChng As TextBox
    Protected Friend WithEvents labFlowChng As Label
    Protected Friend WithEvents txtEmitExp As TextBox
    Protected Friend WithEvents labEmitExp As Label
    Protected Friend WithEvents txtMaxChecks As TextBox
    Protected Friend WithEvents labMaxChecks As Label
    Friend WithEvents cspWaterNets As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents gridWaterNets As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterNetworkBindingSource As System.Windows.Forms.BindingSource
End Class
