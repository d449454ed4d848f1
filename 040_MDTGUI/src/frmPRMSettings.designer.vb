Partial Class frmPRMSettings
    Inherits MDTSiteForm

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPRMSettings))
        Me.labSimYrs = New System.Windows.Forms.Label()
        Me.txtSimYrs = New System.Windows.Forms.TextBox()
        Me.PRMSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridDieselTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DieselTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tcControllers = New System.Windows.Forms.TabControl()
        Me.tpStartup = New System.Windows.Forms.TabPage()
        Me.gridStartupSettings = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SettingRowWrapperBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpMicrogrid = New System.Windows.Forms.TabPage()
        Me.comboMGController = New System.Windows.Forms.ComboBox()
        Me.MicrogridControllerSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labMGControllerChoice = New System.Windows.Forms.Label()
        Me.gridMicrogridSettings = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tpGridTied = New System.Windows.Forms.TabPage()
        Me.labDesc = New System.Windows.Forms.Label()
        Me.ckbTrackAllFailures = New System.Windows.Forms.CheckBox()
        Me.ckbTrackLineFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackTransFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackSolarFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackInvFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackUPSFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackBatFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackHydroFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackWindFails = New System.Windows.Forms.CheckBox()
        Me.ckbTrackSwFails = New System.Windows.Forms.CheckBox()
        Me.tpDieselRefueler = New System.Windows.Forms.TabPage()
        Me.txtDieselMaxQty = New System.Windows.Forms.TextBox()
        Me.DieselRefuelingStrategySettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtDieselPeriod = New System.Windows.Forms.TextBox()
        Me.labDieselMaxQty = New System.Windows.Forms.Label()
        Me.txtDieselTofD = New System.Windows.Forms.TextBox()
        Me.labDieselPeriod = New System.Windows.Forms.Label()
        Me.labDieselTofD = New System.Windows.Forms.Label()
        Me.tpPropaneRefueler = New System.Windows.Forms.TabPage()
        Me.txtPropaneMaxQty = New System.Windows.Forms.TextBox()
        Me.PropaneRefuelingStrategySettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtPropanePeriod = New System.Windows.Forms.TextBox()
        Me.labPropaneMaxQty = New System.Windows.Forms.Label()
        Me.txtPropaneTofD = New System.Windows.Forms.TextBox()
        Me.labPropanePeriod = New System.Windows.Forms.Label()
        Me.labPropaneTofD = New System.Windows.Forms.Label()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.cscMGSettings = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspMicrogrids = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridMicrogrids = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MicrogridBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspSettings = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.splitTanksControllers = New System.Windows.Forms.SplitContainer()
        Me.tcTankSettings = New System.Windows.Forms.TabControl()
        Me.tpDieselTanks = New System.Windows.Forms.TabPage()
        Me.tpPropaneTanks = New System.Windows.Forms.TabPage()
        Me.gridPropaneTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PropaneTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbSimSets = New System.Windows.Forms.GroupBox()
        Me.comboPFPrec = New System.Windows.Forms.ComboBox()
        Me.ckbUseFragility = New System.Windows.Forms.CheckBox()
        Me.ckbUseReliability = New System.Windows.Forms.CheckBox()
        Me.labPFPrec = New System.Windows.Forms.Label()
        Me.labPowerflow = New System.Windows.Forms.Label()
        Me.comboPFType = New System.Windows.Forms.ComboBox()
        Me.txtApproxOuts = New System.Windows.Forms.TextBox()
        Me.labApproxOuts = New System.Windows.Forms.Label()
        Me.GridTiedControllerSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.PRMSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDieselTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcControllers.SuspendLayout()
        Me.tpStartup.SuspendLayout()
        CType(Me.gridStartupSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SettingRowWrapperBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpMicrogrid.SuspendLayout()
        CType(Me.MicrogridControllerSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridMicrogridSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpGridTied.SuspendLayout()
        Me.tpDieselRefueler.SuspendLayout()
        CType(Me.DieselRefuelingStrategySettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPropaneRefueler.SuspendLayout()
        CType(Me.PropaneRefuelingStrategySettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMGSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMGSettings.SuspendLayout()
        Me.cspMicrogrids.SuspendLayout()
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspSettings.SuspendLayout()
        CType(Me.splitTanksControllers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitTanksControllers.Panel1.SuspendLayout()
        Me.splitTanksControllers.Panel2.SuspendLayout()
        Me.splitTanksControllers.SuspendLayout()
        Me.tcTankSettings.SuspendLayout()
        Me.tpDieselTanks.SuspendLayout()
        Me.tpPropaneTanks.SuspendLayout()
        CType(Me.gridPropaneTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSimSets.SuspendLayout()
        CType(Me.GridTiedControllerSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(0, 85)
        Me.tspLeft.Size = New System.Drawing.Size(0, 518)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 603)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(957, 85)
        Me.tspRight.Size = New System.Drawing.Size(0, 518)
        '
        'tspTop
        '
        Me.tspTop.Location = New System.Drawing.Point(0, 85)
        '
        'labSimYrs
        '
        Me.labSimYrs.AutoSize = True
        Me.labSimYrs.Location = New System.Drawing.Point(7, 25)
        Me.labSimYrs.Name = "labSimYrs"
        Me.labSimYrs.Size = New System.Drawing.Size(85, 13)
        Me.labSimYrs.TabIndex = 4
        Me.labSimYrs.Text = "Simulation Years"
        '
        'txtSimYrs
        '
        Me.txtSimYrs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSimYrs.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PRMSettingsBindingSource, "SimulationYears", True))
        Me.txtSimYrs.Location = New System.Drawing.Point(98, 22)
        Me.txtSimYrs.MinimumSize = New System.Drawing.Size(60, 4)
        Me.txtSimYrs.Name = "txtSimYrs"
        Me.txtSimYrs.Size = New System.Drawing.Size(418, 20)
        Me.txtSimYrs.TabIndex = 5
        '
        'PRMSettingsBindingSource
        '
        Me.PRMSettingsBindingSource.DataSource = GetType(PRMSettings)
        '
        'gridDieselTanks
        '
        Me.gridDieselTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridDieselTanks.AllowFiltering = True
        Me.gridDieselTanks.AutoClipboard = True
        Me.gridDieselTanks.AutoGenerateColumns = False
        Me.gridDieselTanks.ColumnInfo = resources.GetString("gridDieselTanks.ColumnInfo")
        Me.gridDieselTanks.DataSource = Me.DieselTankBindingSource
        Me.gridDieselTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDieselTanks.ExtendLastCol = True
        Me.gridDieselTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDieselTanks.Location = New System.Drawing.Point(3, 3)
        Me.gridDieselTanks.Name = "gridDieselTanks"
        Me.gridDieselTanks.Rows.Count = 1
        Me.gridDieselTanks.Rows.DefaultSize = 19
        Me.gridDieselTanks.Size = New System.Drawing.Size(943, 105)
        Me.gridDieselTanks.TabIndex = 6
        '
        'DieselTankBindingSource
        '
        Me.DieselTankBindingSource.DataSource = GetType(DieselTank)
        '
        'tcControllers
        '
        Me.tcControllers.Controls.Add(Me.tpStartup)
        Me.tcControllers.Controls.Add(Me.tpMicrogrid)
        Me.tcControllers.Controls.Add(Me.tpGridTied)
        Me.tcControllers.Controls.Add(Me.tpDieselRefueler)
        Me.tcControllers.Controls.Add(Me.tpPropaneRefueler)
        Me.tcControllers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcControllers.ImageList = Me.ilErrors
        Me.tcControllers.Location = New System.Drawing.Point(0, 0)
        Me.tcControllers.Name = "tcControllers"
        Me.tcControllers.SelectedIndex = 0
        Me.tcControllers.Size = New System.Drawing.Size(957, 262)
        Me.tcControllers.TabIndex = 9
        '
        'tpStartup
        '
        Me.tpStartup.Controls.Add(Me.gridStartupSettings)
        Me.tpStartup.Location = New System.Drawing.Point(4, 22)
        Me.tpStartup.Name = "tpStartup"
        Me.tpStartup.Padding = New System.Windows.Forms.Padding(3)
        Me.tpStartup.Size = New System.Drawing.Size(949, 236)
        Me.tpStartup.TabIndex = 0
        Me.tpStartup.Text = "Startup Controller Settings"
        Me.tpStartup.UseVisualStyleBackColor = True
        '
        'gridStartupSettings
        '
        Me.gridStartupSettings.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridStartupSettings.AutoClipboard = True
        Me.gridStartupSettings.AutoGenerateColumns = False
        Me.gridStartupSettings.ColumnInfo = resources.GetString("gridStartupSettings.ColumnInfo")
        Me.gridStartupSettings.DataSource = Me.SettingRowWrapperBindingSource
        Me.gridStartupSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridStartupSettings.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.gridStartupSettings.ExtendLastCol = True
        Me.gridStartupSettings.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridStartupSettings.Location = New System.Drawing.Point(3, 3)
        Me.gridStartupSettings.Name = "gridStartupSettings"
        Me.gridStartupSettings.Rows.Count = 1
        Me.gridStartupSettings.Rows.DefaultSize = 19
        Me.gridStartupSettings.Size = New System.Drawing.Size(943, 230)
        Me.gridStartupSettings.TabIndex = 0
        '
        'SettingRowWrapperBindingSource
        '
        Me.SettingRowWrapperBindingSource.DataSource = GetType(frmPRMSettings.SettingRowWrapper)
        '
        'tpMicrogrid
        '
        Me.tpMicrogrid.Controls.Add(Me.comboMGController)
        Me.tpMicrogrid.Controls.Add(Me.labMGControllerChoice)
        Me.tpMicrogrid.Controls.Add(Me.gridMicrogridSettings)
        Me.tpMicrogrid.Location = New System.Drawing.Point(4, 22)
        Me.tpMicrogrid.Name = "tpMicrogrid"
        Me.tpMicrogrid.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMicrogrid.Size = New System.Drawing.Size(949, 236)
        Me.tpMicrogrid.TabIndex = 1
        Me.tpMicrogrid.Text = "Microgrid Controller Settings"
        Me.tpMicrogrid.UseVisualStyleBackColor = True
        '
        'comboMGController
        '
        Me.comboMGController.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.MicrogridControllerSettingsBindingSource, "ControllerType", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.comboMGController.FormattingEnabled = True
        Me.comboMGController.Location = New System.Drawing.Point(62, 7)
        Me.comboMGController.Name = "comboMGController"
        Me.comboMGController.Size = New System.Drawing.Size(280, 21)
        Me.comboMGController.TabIndex = 3
        '
        'MicrogridControllerSettingsBindingSource
        '
        Me.MicrogridControllerSettingsBindingSource.DataSource = GetType(MicrogridControllerSettings)
        '
        'labMGControllerChoice
        '
        Me.labMGControllerChoice.AutoSize = True
        Me.labMGControllerChoice.Location = New System.Drawing.Point(5, 10)
        Me.labMGControllerChoice.Name = "labMGControllerChoice"
        Me.labMGControllerChoice.Size = New System.Drawing.Size(51, 13)
        Me.labMGControllerChoice.TabIndex = 2
        Me.labMGControllerChoice.Text = "Controller"
        '
        'gridMicrogridSettings
        '
        Me.gridMicrogridSettings.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridMicrogridSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridMicrogridSettings.AutoClipboard = True
        Me.gridMicrogridSettings.AutoGenerateColumns = False
        Me.gridMicrogridSettings.ColumnInfo = resources.GetString("gridMicrogridSettings.ColumnInfo")
        Me.gridMicrogridSettings.DataSource = Me.SettingRowWrapperBindingSource
        Me.gridMicrogridSettings.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.gridMicrogridSettings.ExtendLastCol = True
        Me.gridMicrogridSettings.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridMicrogridSettings.Location = New System.Drawing.Point(3, 31)
        Me.gridMicrogridSettings.Name = "gridMicrogridSettings"
        Me.gridMicrogridSettings.Rows.Count = 1
        Me.gridMicrogridSettings.Rows.DefaultSize = 19
        Me.gridMicrogridSettings.Size = New System.Drawing.Size(943, 188)
        Me.gridMicrogridSettings.TabIndex = 1
        '
        'tpGridTied
        '
        Me.tpGridTied.AutoScroll = True
        Me.tpGridTied.Controls.Add(Me.labDesc)
        Me.tpGridTied.Controls.Add(Me.ckbTrackAllFailures)
        Me.tpGridTied.Controls.Add(Me.ckbTrackLineFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackTransFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackSolarFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackInvFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackUPSFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackBatFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackHydroFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackWindFails)
        Me.tpGridTied.Controls.Add(Me.ckbTrackSwFails)
        Me.tpGridTied.Location = New System.Drawing.Point(4, 22)
        Me.tpGridTied.Name = "tpGridTied"
        Me.tpGridTied.Size = New System.Drawing.Size(949, 236)
        Me.tpGridTied.TabIndex = 3
        Me.tpGridTied.Text = "Grid-Tied Controller Settings"
        Me.tpGridTied.UseVisualStyleBackColor = True
        '
        'labDesc
        '
        Me.labDesc.Dock = System.Windows.Forms.DockStyle.Top
        Me.labDesc.Location = New System.Drawing.Point(0, 0)
        Me.labDesc.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.labDesc.Name = "labDesc"
        Me.labDesc.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.labDesc.Size = New System.Drawing.Size(949, 63)
        Me.labDesc.TabIndex = 7
        Me.labDesc.Text = resources.GetString("labDesc.Text")
        '
        'ckbTrackAllFailures
        '
        Me.ckbTrackAllFailures.AutoSize = True
        Me.ckbTrackAllFailures.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckbTrackAllFailures.Location = New System.Drawing.Point(12, 66)
        Me.ckbTrackAllFailures.Name = "ckbTrackAllFailures"
        Me.ckbTrackAllFailures.Size = New System.Drawing.Size(125, 17)
        Me.ckbTrackAllFailures.TabIndex = 6
        Me.ckbTrackAllFailures.Text = "Track All Failures"
        Me.ckbTrackAllFailures.UseVisualStyleBackColor = True
        '
        'ckbTrackLineFails
        '
        Me.ckbTrackLineFails.AutoSize = True
        Me.ckbTrackLineFails.Location = New System.Drawing.Point(12, 112)
        Me.ckbTrackLineFails.Name = "ckbTrackLineFails"
        Me.ckbTrackLineFails.Size = New System.Drawing.Size(116, 17)
        Me.ckbTrackLineFails.TabIndex = 5
        Me.ckbTrackLineFails.Text = "Track Line Failures"
        Me.ckbTrackLineFails.UseVisualStyleBackColor = True
        '
        'ckbTrackTransFails
        '
        Me.ckbTrackTransFails.AutoSize = True
        Me.ckbTrackTransFails.Location = New System.Drawing.Point(12, 135)
        Me.ckbTrackTransFails.Name = "ckbTrackTransFails"
        Me.ckbTrackTransFails.Size = New System.Drawing.Size(152, 17)
        Me.ckbTrackTransFails.TabIndex = 4
        Me.ckbTrackTransFails.Text = "Track Transformer Failures"
        Me.ckbTrackTransFails.UseVisualStyleBackColor = True
        '
        'ckbTrackSolarFails
        '
        Me.ckbTrackSolarFails.AutoSize = True
        Me.ckbTrackSolarFails.Location = New System.Drawing.Point(218, 112)
        Me.ckbTrackSolarFails.Name = "ckbTrackSolarFails"
        Me.ckbTrackSolarFails.Size = New System.Drawing.Size(170, 17)
        Me.ckbTrackSolarFails.TabIndex = 3
        Me.ckbTrackSolarFails.Text = "Track Solar Generator Failures"
        Me.ckbTrackSolarFails.UseVisualStyleBackColor = True
        '
        'ckbTrackInvFails
        '
        Me.ckbTrackInvFails.AutoSize = True
        Me.ckbTrackInvFails.Location = New System.Drawing.Point(431, 158)
        Me.ckbTrackInvFails.Name = "ckbTrackInvFails"
        Me.ckbTrackInvFails.Size = New System.Drawing.Size(132, 17)
        Me.ckbTrackInvFails.TabIndex = 2
        Me.ckbTrackInvFails.Text = "Track Inverter Failures"
        Me.ckbTrackInvFails.UseVisualStyleBackColor = True
        '
        'ckbTrackUPSFails
        '
        Me.ckbTrackUPSFails.AutoSize = True
        Me.ckbTrackUPSFails.Location = New System.Drawing.Point(431, 135)
        Me.ckbTrackUPSFails.Name = "ckbTrackUPSFails"
        Me.ckbTrackUPSFails.Size = New System.Drawing.Size(118, 17)
        Me.ckbTrackUPSFails.TabIndex = 2
        Me.ckbTrackUPSFails.Text = "Track UPS Failures"
        Me.ckbTrackUPSFails.UseVisualStyleBackColor = True
        '
        'ckbTrackBatFails
        '
        Me.ckbTrackBatFails.AutoSize = True
        Me.ckbTrackBatFails.Location = New System.Drawing.Point(431, 112)
        Me.ckbTrackBatFails.Name = "ckbTrackBatFails"
        Me.ckbTrackBatFails.Size = New System.Drawing.Size(129, 17)
        Me.ckbTrackBatFails.TabIndex = 2
        Me.ckbTrackBatFails.Text = "Track Battery Failures"
        Me.ckbTrackBatFails.UseVisualStyleBackColor = True
        '
        'ckbTrackHydroFails
        '
        Me.ckbTrackHydroFails.AutoSize = True
        Me.ckbTrackHydroFails.Location = New System.Drawing.Point(217, 158)
        Me.ckbTrackHydroFails.Name = "ckbTrackHydroFails"
        Me.ckbTrackHydroFails.Size = New System.Drawing.Size(174, 17)
        Me.ckbTrackHydroFails.TabIndex = 1
        Me.ckbTrackHydroFails.Text = "Track Hydro Generator Failures"
        Me.ckbTrackHydroFails.UseVisualStyleBackColor = True
        '
        'ckbTrackWindFails
        '
        Me.ckbTrackWindFails.AutoSize = True
        Me.ckbTrackWindFails.Location = New System.Drawing.Point(218, 135)
        Me.ckbTrackWindFails.Name = "ckbTrackWindFails"
        Me.ckbTrackWindFails.Size = New System.Drawing.Size(171, 17)
        Me.ckbTrackWindFails.TabIndex = 1
        Me.ckbTrackWindFails.Text = "Track Wind Generator Failures"
        Me.ckbTrackWindFails.UseVisualStyleBackColor = True
        '
        'ckbTrackSwFails
        '
        Me.ckbTrackSwFails.AutoSize = True
        Me.ckbTrackSwFails.Location = New System.Drawing.Point(12, 158)
        Me.ckbTrackSwFails.Name = "ckbTrackSwFails"
        Me.ckbTrackSwFails.Size = New System.Drawing.Size(128, 17)
        Me.ckbTrackSwFails.TabIndex = 0
        Me.ckbTrackSwFails.Text = "Track Switch Failures"
        Me.ckbTrackSwFails.UseVisualStyleBackColor = True
        '
        'tpDieselRefueler
        '
        Me.tpDieselRefueler.Controls.Add(Me.txtDieselMaxQty)
        Me.tpDieselRefueler.Controls.Add(Me.txtDieselPeriod)
        Me.tpDieselRefueler.Controls.Add(Me.labDieselMaxQty)
        Me.tpDieselRefueler.Controls.Add(Me.txtDieselTofD)
        Me.tpDieselRefueler.Controls.Add(Me.labDieselPeriod)
        Me.tpDieselRefueler.Controls.Add(Me.labDieselTofD)
        Me.tpDieselRefueler.Location = New System.Drawing.Point(4, 22)
        Me.tpDieselRefueler.Name = "tpDieselRefueler"
        Me.tpDieselRefueler.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDieselRefueler.Size = New System.Drawing.Size(949, 236)
        Me.tpDieselRefueler.TabIndex = 2
        Me.tpDieselRefueler.Text = "Diesel Refueler Settings"
        Me.tpDieselRefueler.UseVisualStyleBackColor = True
        '
        'txtDieselMaxQty
        '
        Me.txtDieselMaxQty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDieselMaxQty.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DieselRefuelingStrategySettingsBindingSource, "RefuelingQuantity", True))
        Me.txtDieselMaxQty.Location = New System.Drawing.Point(180, 81)
        Me.txtDieselMaxQty.Name = "txtDieselMaxQty"
        Me.txtDieselMaxQty.Size = New System.Drawing.Size(716, 20)
        Me.txtDieselMaxQty.TabIndex = 1
        '
        'DieselRefuelingStrategySettingsBindingSource
        '
        Me.DieselRefuelingStrategySettingsBindingSource.DataSource = GetType(RefuelingStrategySettings)
        '
        'txtDieselPeriod
        '
        Me.txtDieselPeriod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDieselPeriod.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DieselRefuelingStrategySettingsBindingSource, "RefuelingPeriod", True))
        Me.txtDieselPeriod.Location = New System.Drawing.Point(180, 46)
        Me.txtDieselPeriod.Name = "txtDieselPeriod"
        Me.txtDieselPeriod.Size = New System.Drawing.Size(716, 20)
        Me.txtDieselPeriod.TabIndex = 1
        '
        'labDieselMaxQty
        '
        Me.labDieselMaxQty.AutoSize = True
        Me.labDieselMaxQty.Location = New System.Drawing.Point(8, 84)
        Me.labDieselMaxQty.Name = "labDieselMaxQty"
        Me.labDieselMaxQty.Size = New System.Drawing.Size(152, 13)
        Me.labDieselMaxQty.TabIndex = 0
        Me.labDieselMaxQty.Text = "Maximum Quantity per Delivery"
        '
        'txtDieselTofD
        '
        Me.txtDieselTofD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDieselTofD.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.DieselRefuelingStrategySettingsBindingSource, "RefuelingTimeOfDay", True))
        Me.txtDieselTofD.Location = New System.Drawing.Point(180, 13)
        Me.txtDieselTofD.Name = "txtDieselTofD"
        Me.txtDieselTofD.Size = New System.Drawing.Size(716, 20)
        Me.txtDieselTofD.TabIndex = 1
        '
        'labDieselPeriod
        '
        Me.labDieselPeriod.AutoSize = True
        Me.labDieselPeriod.Location = New System.Drawing.Point(8, 49)
        Me.labDieselPeriod.Name = "labDieselPeriod"
        Me.labDieselPeriod.Size = New System.Drawing.Size(37, 13)
        Me.labDieselPeriod.TabIndex = 0
        Me.labDieselPeriod.Text = "Period"
        '
        'labDieselTofD
        '
        Me.labDieselTofD.AutoSize = True
        Me.labDieselTofD.Location = New System.Drawing.Point(8, 16)
        Me.labDieselTofD.Name = "labDieselTofD"
        Me.labDieselTofD.Size = New System.Drawing.Size(64, 13)
        Me.labDieselTofD.TabIndex = 0
        Me.labDieselTofD.Text = "Time of Day"
        '
        'tpPropaneRefueler
        '
        Me.tpPropaneRefueler.Controls.Add(Me.txtPropaneMaxQty)
        Me.tpPropaneRefueler.Controls.Add(Me.txtPropanePeriod)
        Me.tpPropaneRefueler.Controls.Add(Me.labPropaneMaxQty)
        Me.tpPropaneRefueler.Controls.Add(Me.txtPropaneTofD)
        Me.tpPropaneRefueler.Controls.Add(Me.labPropanePeriod)
        Me.tpPropaneRefueler.Controls.Add(Me.labPropaneTofD)
        Me.tpPropaneRefueler.Location = New System.Drawing.Point(4, 22)
        Me.tpPropaneRefueler.Name = "tpPropaneRefueler"
        Me.tpPropaneRefueler.Size = New System.Drawing.Size(949, 236)
        Me.tpPropaneRefueler.TabIndex = 4
        Me.tpPropaneRefueler.Text = "Propane Refueler Settings"
        Me.tpPropaneRefueler.UseVisualStyleBackColor = True
        '
        'txtPropaneMaxQty
        '
        Me.txtPropaneMaxQty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropaneMaxQty.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PropaneRefuelingStrategySettingsBindingSource, "RefuelingQuantity", True))
        Me.txtPropaneMaxQty.Location = New System.Drawing.Point(180, 81)
        Me.txtPropaneMaxQty.Name = "txtPropaneMaxQty"
        Me.txtPropaneMaxQty.Size = New System.Drawing.Size(716, 20)
        Me.txtPropaneMaxQty.TabIndex = 5
        '
        'PropaneRefuelingStrategySettingsBindingSource
        '
        Me.PropaneRefuelingStrategySettingsBindingSource.DataSource = GetType(RefuelingStrategySettings)
        '
        'txtPropanePeriod
        '
        Me.txtPropanePeriod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropanePeriod.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PropaneRefuelingStrategySettingsBindingSource, "RefuelingPeriod", True))
        Me.txtPropanePeriod.Location = New System.Drawing.Point(180, 46)
        Me.txtPropanePeriod.Name = "txtPropanePeriod"
        Me.txtPropanePeriod.Size = New System.Drawing.Size(716, 20)
        Me.txtPropanePeriod.TabIndex = 6
        '
        'labPropaneMaxQty
        '
        Me.labPropaneMaxQty.AutoSize = True
        Me.labPropaneMaxQty.Location = New System.Drawing.Point(8, 84)
        Me.labPropaneMaxQty.Name = "labPropaneMaxQty"
        Me.labPropaneMaxQty.Size = New System.Drawing.Size(152, 13)
        Me.labPropaneMaxQty.TabIndex = 2
        Me.labPropaneMaxQty.Text = "Maximum Quantity per Delivery"
        '
        'txtPropaneTofD
        '
        Me.txtPropaneTofD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPropaneTofD.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PropaneRefuelingStrategySettingsBindingSource, "RefuelingTimeOfDay", True))
        Me.txtPropaneTofD.Location = New System.Drawing.Point(180, 13)
        Me.txtPropaneTofD.Name = "txtPropaneTofD"
        Me.txtPropaneTofD.Size = New System.Drawing.Size(716, 20)
        Me.txtPropaneTofD.TabIndex = 7
        '
        'labPropanePeriod
        '
        Me.labPropanePeriod.AutoSize = True
        Me.labPropanePeriod.Location = New System.Drawing.Point(8, 49)
        Me.labPropanePeriod.Name = "labPropanePeriod"
        Me.labPropanePeriod.Size = New System.Drawing.Size(37, 13)
        Me.labPropanePeriod.TabIndex = 3
        Me.labPropanePeriod.Text = "Period"
        '
        'labPropaneTofD
        '
        Me.labPropaneTofD.AutoSize = True
        Me.labPropaneTofD.Location = New System.Drawing.Point(8, 16)
        Me.labPropaneTofD.Name = "labPropaneTofD"
        Me.labPropaneTofD.Size = New System.Drawing.Size(64, 13)
        Me.labPropaneTofD.TabIndex = 4
        Me.labPropaneTofD.Text = "Time of Day"
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(12, 12)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'cscMGSettings
        '
        Me.cscMGSettings.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMGSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMGSettings.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMGSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMGSettings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMGSettings.Location = New System.Drawing.Point(0, 85)
        Me.cscMGSettings.Name = "cscMGSettings"
        Me.cscMGSettings.Panels.Add(Me.cspMicrogrids)
        Me.cscMGSettings.Panels.Add(Me.cspSettings)
        Me.cscMGSettings.Size = New System.Drawing.Size(957, 518)
        Me.cscMGSettings.TabIndex = 6
        '
        'cspMicrogrids
        '
        Me.cspMicrogrids.Collapsible = True
        Me.cspMicrogrids.Controls.Add(Me.gridMicrogrids)
        Me.cspMicrogrids.Height = 90
        Me.cspMicrogrids.Location = New System.Drawing.Point(0, 0)
        Me.cspMicrogrids.Name = "cspMicrogrids"
        Me.cspMicrogrids.Size = New System.Drawing.Size(957, 83)
        Me.cspMicrogrids.SizeRatio = 17.5R
        Me.cspMicrogrids.TabIndex = 0
        Me.cspMicrogrids.Width = 957
        '
        'gridMicrogrids
        '
        Me.gridMicrogrids.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridMicrogrids.AllowEditing = False
        Me.gridMicrogrids.AllowFiltering = True
        Me.gridMicrogrids.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridMicrogrids.AutoClipboard = True
        Me.gridMicrogrids.AutoGenerateColumns = False
        Me.gridMicrogrids.ColumnInfo = resources.GetString("gridMicrogrids.ColumnInfo")
        Me.gridMicrogrids.DataSource = Me.MicrogridBindingSource
        Me.gridMicrogrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMicrogrids.ExtendLastCol = True
        Me.gridMicrogrids.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridMicrogrids.Location = New System.Drawing.Point(0, 0)
        Me.gridMicrogrids.Name = "gridMicrogrids"
        Me.gridMicrogrids.Rows.Count = 1
        Me.gridMicrogrids.Rows.DefaultSize = 19
        Me.gridMicrogrids.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridMicrogrids.Size = New System.Drawing.Size(957, 83)
        Me.gridMicrogrids.TabIndex = 0
        '
        'MicrogridBindingSource
        '
        Me.MicrogridBindingSource.DataSource = GetType(Microgrid)
        '
        'cspSettings
        '
        Me.cspSettings.Controls.Add(Me.splitTanksControllers)
        Me.cspSettings.Height = 424
        Me.cspSettings.Location = New System.Drawing.Point(0, 115)
        Me.cspSettings.Name = "cspSettings"
        Me.cspSettings.Size = New System.Drawing.Size(957, 403)
        Me.cspSettings.TabIndex = 1
        Me.cspSettings.Text = "Settings for {0}"
        Me.cspSettings.Width = 957
        '
        'splitTanksControllers
        '
        Me.splitTanksControllers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitTanksControllers.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitTanksControllers.Location = New System.Drawing.Point(0, 0)
        Me.splitTanksControllers.Name = "splitTanksControllers"
        Me.splitTanksControllers.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitTanksControllers.Panel1
        '
        Me.splitTanksControllers.Panel1.Controls.Add(Me.tcTankSettings)
        '
        'splitTanksControllers.Panel2
        '
        Me.splitTanksControllers.Panel2.Controls.Add(Me.tcControllers)
        Me.splitTanksControllers.Size = New System.Drawing.Size(957, 403)
        Me.splitTanksControllers.SplitterDistance = 137
        Me.splitTanksControllers.TabIndex = 10
        '
        'tcTankSettings
        '
        Me.tcTankSettings.Controls.Add(Me.tpDieselTanks)
        Me.tcTankSettings.Controls.Add(Me.tpPropaneTanks)
        Me.tcTankSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcTankSettings.Location = New System.Drawing.Point(0, 0)
        Me.tcTankSettings.Name = "tcTankSettings"
        Me.tcTankSettings.SelectedIndex = 0
        Me.tcTankSettings.Size = New System.Drawing.Size(957, 137)
        Me.tcTankSettings.TabIndex = 8
        '
        'tpDieselTanks
        '
        Me.tpDieselTanks.Controls.Add(Me.gridDieselTanks)
        Me.tpDieselTanks.Location = New System.Drawing.Point(4, 22)
        Me.tpDieselTanks.Name = "tpDieselTanks"
        Me.tpDieselTanks.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDieselTanks.Size = New System.Drawing.Size(949, 111)
        Me.tpDieselTanks.TabIndex = 0
        Me.tpDieselTanks.Text = "Diesel Tank Settings"
        Me.tpDieselTanks.UseVisualStyleBackColor = True
        '
        'tpPropaneTanks
        '
        Me.tpPropaneTanks.Controls.Add(Me.gridPropaneTanks)
        Me.tpPropaneTanks.Location = New System.Drawing.Point(4, 22)
        Me.tpPropaneTanks.Name = "tpPropaneTanks"
        Me.tpPropaneTanks.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPropaneTanks.Size = New System.Drawing.Size(949, 111)
        Me.tpPropaneTanks.TabIndex = 1
        Me.tpPropaneTanks.Text = "Propane Tank Settings"
        Me.tpPropaneTanks.UseVisualStyleBackColor = True
        '
        'gridPropaneTanks
        '
        Me.gridPropaneTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPropaneTanks.AllowFiltering = True
        Me.gridPropaneTanks.AutoClipboard = True
        Me.gridPropaneTanks.AutoGenerateColumns = False
        Me.gridPropaneTanks.ColumnInfo = resources.GetString("gridPropaneTanks.ColumnInfo")
        Me.gridPropaneTanks.DataSource = Me.PropaneTankBindingSource
        Me.gridPropaneTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPropaneTanks.ExtendLastCol = True
        Me.gridPropaneTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPropaneTanks.Location = New System.Drawing.Point(3, 3)
        Me.gridPropaneTanks.Name = "gridPropaneTanks"
        Me.gridPropaneTanks.Rows.Count = 1
        Me.gridPropaneTanks.Rows.DefaultSize = 19
        Me.gridPropaneTanks.Size = New System.Drawing.Size(943, 105)
        Me.gridPropaneTanks.TabIndex = 7
        '
        'PropaneTankBindingSource
        '
        Me.PropaneTankBindingSource.DataSource = GetType(PropaneTank)
        '
        'gbSimSets
        '
        Me.gbSimSets.Controls.Add(Me.comboPFPrec)
        Me.gbSimSets.Controls.Add(Me.ckbUseFragility)
        Me.gbSimSets.Controls.Add(Me.ckbUseReliability)
        Me.gbSimSets.Controls.Add(Me.labPFPrec)
        Me.gbSimSets.Controls.Add(Me.labPowerflow)
        Me.gbSimSets.Controls.Add(Me.comboPFType)
        Me.gbSimSets.Controls.Add(Me.txtApproxOuts)
        Me.gbSimSets.Controls.Add(Me.labApproxOuts)
        Me.gbSimSets.Controls.Add(Me.txtSimYrs)
        Me.gbSimSets.Controls.Add(Me.labSimYrs)
        Me.gbSimSets.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbSimSets.Location = New System.Drawing.Point(0, 0)
        Me.gbSimSets.Name = "gbSimSets"
        Me.gbSimSets.Size = New System.Drawing.Size(957, 85)
        Me.gbSimSets.TabIndex = 7
        Me.gbSimSets.TabStop = False
        Me.gbSimSets.Text = "Simulation Settings"
        '
        'comboPFPrec
        '
        Me.comboPFPrec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboPFPrec.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.PRMSettingsBindingSource, "PowerflowPrecision", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.comboPFPrec.FormattingEnabled = True
        Me.comboPFPrec.Location = New System.Drawing.Point(671, 53)
        Me.comboPFPrec.Name = "comboPFPrec"
        Me.comboPFPrec.Size = New System.Drawing.Size(121, 21)
        Me.comboPFPrec.TabIndex = 11
        '
        'ckbUseFragility
        '
        Me.ckbUseFragility.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbUseFragility.AutoSize = True
        Me.ckbUseFragility.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.PRMSettingsBindingSource, "UseFragility", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbUseFragility.Location = New System.Drawing.Point(835, 52)
        Me.ckbUseFragility.Name = "ckbUseFragility"
        Me.ckbUseFragility.Size = New System.Drawing.Size(83, 17)
        Me.ckbUseFragility.TabIndex = 10
        Me.ckbUseFragility.Text = "Use Fragility"
        Me.toolTip.SetToolTip(Me.ckbUseFragility, "Enables or disables the use of fragility in the simulation<br>")
        Me.ckbUseFragility.UseVisualStyleBackColor = True
        '
        'ckbUseReliability
        '
        Me.ckbUseReliability.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbUseReliability.AutoSize = True
        Me.ckbUseReliability.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.PRMSettingsBindingSource, "UseReliability", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbUseReliability.Location = New System.Drawing.Point(835, 24)
        Me.ckbUseReliability.Name = "ckbUseReliability"
        Me.ckbUseReliability.Size = New System.Drawing.Size(92, 17)
        Me.ckbUseReliability.TabIndex = 10
        Me.ckbUseReliability.Text = "Use Reliability"
        Me.toolTip.SetToolTip(Me.ckbUseReliability, "Enables or disables the use of reliability in the simulation<br>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " including all component failure modes and start failures.<br" &
        ">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<br>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<b>This does not disable fragilit" &
        "ies.</b>")
        Me.ckbUseReliability.UseVisualStyleBackColor = True
        '
        'labPFPrec
        '
        Me.labPFPrec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labPFPrec.Location = New System.Drawing.Point(603, 56)
        Me.labPFPrec.Name = "labPFPrec"
        Me.labPFPrec.Size = New System.Drawing.Size(62, 21)
        Me.labPFPrec.TabIndex = 9
        Me.labPFPrec.Text = "Precision"
        '
        'labPowerflow
        '
        Me.labPowerflow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labPowerflow.AutoSize = True
        Me.labPowerflow.Location = New System.Drawing.Point(568, 25)
        Me.labPowerflow.Name = "labPowerflow"
        Me.labPowerflow.Size = New System.Drawing.Size(56, 13)
        Me.labPowerflow.TabIndex = 9
        Me.labPowerflow.Text = "Powerflow"
        '
        'comboPFType
        '
        Me.comboPFType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboPFType.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.PRMSettingsBindingSource, "PowerflowType", True))
        Me.comboPFType.FormattingEnabled = True
        Me.comboPFType.Location = New System.Drawing.Point(630, 22)
        Me.comboPFType.Name = "comboPFType"
        Me.comboPFType.Size = New System.Drawing.Size(162, 21)
        Me.comboPFType.TabIndex = 8
        '
        'txtApproxOuts
        '
        Me.txtApproxOuts.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PRMSettingsBindingSource, "EstimatedSimulatedOutages", True))
        Me.txtApproxOuts.Location = New System.Drawing.Point(223, 50)
        Me.txtApproxOuts.Name = "txtApproxOuts"
        Me.txtApproxOuts.ReadOnly = True
        Me.txtApproxOuts.Size = New System.Drawing.Size(81, 20)
        Me.txtApproxOuts.TabIndex = 7
        '
        'labApproxOuts
        '
        Me.labApproxOuts.AutoSize = True
        Me.labApproxOuts.Location = New System.Drawing.Point(8, 53)
        Me.labApproxOuts.Name = "labApproxOuts"
        Me.labApproxOuts.Size = New System.Drawing.Size(209, 13)
        Me.labApproxOuts.TabIndex = 6
        Me.labApproxOuts.Text = "Approximate Number of Simulated Outages"
        '
        'GridTiedControllerSettingsBindingSource
        '
        Me.GridTiedControllerSettingsBindingSource.DataSource = GetType(GridTiedControllerSettings)
        '
        'frmPRMSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 625)
        Me.Controls.Add(Me.cscMGSettings)
        Me.Controls.Add(Me.gbSimSets)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.Name = "frmPRMSettings"
        Me.Text = "Edit Islanded Simulation Settings"
        Me.Controls.SetChildIndex(Me.gbSimSets, 0)
        Me.Controls.SetChildIndex(Me.cscMGSettings, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        CType(Me.PRMSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDieselTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcControllers.ResumeLayout(False)
        Me.tpStartup.ResumeLayout(False)
        CType(Me.gridStartupSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingRowWrapperBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpMicrogrid.ResumeLayout(False)
        Me.tpMicrogrid.PerformLayout()
        CType(Me.MicrogridControllerSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridMicrogridSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpGridTied.ResumeLayout(False)
        Me.tpGridTied.PerformLayout()
        Me.tpDieselRefueler.ResumeLayout(False)
        Me.tpDieselRefueler.PerformLayout()
        CType(Me.DieselRefuelingStrategySettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPropaneRefueler.ResumeLayout(False)
        Me.tpPropaneRefueler.PerformLayout()
        CType(Me.PropaneRefuelingStrategySettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMGSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMGSettings.ResumeLayout(False)
        Me.cspMicrogrids.ResumeLayout(False)
        CType(Me.gridMicrogrids, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MicrogridBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspSettings.ResumeLayout(False)
        Me.splitTanksControllers.Panel1.ResumeLayout(False)
        Me.splitTanksControllers.Panel2.ResumeLayout(False)
        CType(Me.splitTanksControllers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitTanksControllers.ResumeLayout(False)
        Me.tcTankSettings.ResumeLayout(False)
        Me.tpDieselTanks.ResumeLayout(False)
        Me.tpPropaneTanks.ResumeLayout(False)
        CType(Me.gridPropaneTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSimSets.ResumeLayout(False)
        Me.gbSimSets.PerformLayout()
        CType(Me.GridTiedControllerSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
