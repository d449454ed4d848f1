Partial Class ucDiagram
    Inherits MDT.GUI.MDTUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDiagram))
        Dim CentralTabMinimumSize1 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize2 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Me.goOverview = New Northwoods.Go.GoOverview()
        Me.gvDiagram = New MDT.GUI.MDTGoView()
        Me.cmsDiagram = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemConnectLoads = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemConnectLoadsWithSwitches = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemConnectLoadsWithoutSwitches = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateComplexOptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveComplexOptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsEditor = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtOverview = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpOverview = New C1.Win.C1Command.C1DockingTabPage()
        Me.cdtProperties = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpComplexOptions = New C1.Win.C1Command.C1DockingTabPage()
        Me.ucDesOptSelector = New MDT.GUI.ucDesignOptionSelectorPanel()
        Me.cbShowComplexOptions = New System.Windows.Forms.CheckBox()
        Me.cdtpProperties = New C1.Win.C1Command.C1DockingTabPage()
        Me.pgProperties = New MDT.GUI.ucPropertiesGrid()
        Me.cdtpPaths = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridPaths = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSelectPath = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemSelectPathItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.PathBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnRefreshPaths = New System.Windows.Forms.Button()
        Me.cdtpVariables = New C1.Win.C1Command.C1DockingTabPage()
        Me.ucVarSummary = New MDT.GUI.ucVariableSummaryPanel()
        Me.cdtpVarSel = New C1.Win.C1Command.C1DockingTabPage()
        Me.ucVarSel = New MDT.GUI.ucVariableSelectionPanel()
        Me.cdtpPreDefLoads = New C1.Win.C1Command.C1DockingTabPage()
        Me.ucPreDefLoads = New MDT.GUI.ucPreDefLoadList()
        Me.cdtpGroupBoxProps = New C1.Win.C1Command.C1DockingTabPage()
        Me.panNodeBoxes = New System.Windows.Forms.Panel()
        Me.cdtpVoltageAreas = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridVoltageAreas = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSelectVoltArea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemSelectVoltAreaItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.VoltageAreaBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnRefreshVoltageAreas = New System.Windows.Forms.Button()
        Me.cdtpSubGrids = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridSubGrids = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSelectSubGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemSelectSubGridItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRefreshSubGrids = New System.Windows.Forms.Button()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbResetDiagram = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsbItemMaintainNodeLocs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbItemResetNodeLocs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuTreeLayout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuDirectedLayout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuLayeredLayout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCopyDiagramToClipboard = New System.Windows.Forms.ToolStripButton()
        Me.tsbExportDiagram = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmExportDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmExportVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPrintDiagram = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbShowDieselTanks = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsComboLinkType = New System.Windows.Forms.ToolStripComboBox()
        Me.tsbOrthogonal = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbZoomFull = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomSelection = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomMicrogrid = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomWaterNet = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbResetLayout = New System.Windows.Forms.ToolStripButton()
        Me.tsComboWaterNetUnits = New System.Windows.Forms.ToolStripComboBox()
        Me.btnShowGrid = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSimplifyNetwork = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSelect = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsMenuItemSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuItemSelectPower = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMenuItemSelectWater = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsHighlights = New System.Windows.Forms.ToolStrip()
        Me.tslPower = New System.Windows.Forms.ToolStripLabel()
        Me.tsbHighlightBusses = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightNodes = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightDieselGens = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightDieselTanks = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightNatGasGens = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightPropaneGens = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightPropaneTanks = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightWind = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightSolar = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightHydro = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightBatteries = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightUPSs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightSwitches = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightTransformers = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightInverters = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightLoads = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightThermLoads = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightLines = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbInsertFeeder = New System.Windows.Forms.ToolStripButton()
        Me.tsbInsertLBSystem = New System.Windows.Forms.ToolStripButton()
        Me.tscDiagram = New System.Windows.Forms.ToolStripContainer()
        Me.ccdDeps = New C1.Win.C1Command.C1CommandDock()
        Me.cdtDeps = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpDependencies = New C1.Win.C1Command.C1DockingTabPage()
        Me.ucDeps = New MDT.GUI.ucDependencies()
        Me.cdtpFindNodes = New C1.Win.C1Command.C1DockingTabPage()
        Me.ckbRTScroll = New System.Windows.Forms.CheckBox()
        Me.ucNodeFinder = New MDT.GUI.ucFindNode()
        Me.tsWaterNodes = New System.Windows.Forms.ToolStrip()
        Me.tslWater = New System.Windows.Forms.ToolStripLabel()
        Me.tsbHighlightWaterPumps = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightWaterTanks = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightWaterValves = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightWaterReservoirs = New System.Windows.Forms.ToolStripButton()
        Me.tsbHighlightWaterJunctions = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbHighlightPipes = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.cstHints = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.cmsDiagram.SuspendLayout()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtOverview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtOverview.SuspendLayout()
        Me.cdtpOverview.SuspendLayout()
        CType(Me.cdtProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtProperties.SuspendLayout()
        Me.cdtpComplexOptions.SuspendLayout()
        Me.cdtpProperties.SuspendLayout()
        Me.cdtpPaths.SuspendLayout()
        CType(Me.gridPaths, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSelectPath.SuspendLayout()
        CType(Me.PathBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpVariables.SuspendLayout()
        Me.cdtpVarSel.SuspendLayout()
        Me.cdtpPreDefLoads.SuspendLayout()
        Me.cdtpGroupBoxProps.SuspendLayout()
        Me.cdtpVoltageAreas.SuspendLayout()
        CType(Me.gridVoltageAreas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSelectVoltArea.SuspendLayout()
        CType(Me.VoltageAreaBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpSubGrids.SuspendLayout()
        CType(Me.gridSubGrids, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSelectSubGrid.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.tsHighlights.SuspendLayout()
        Me.tscDiagram.ContentPanel.SuspendLayout()
        Me.tscDiagram.LeftToolStripPanel.SuspendLayout()
        Me.tscDiagram.TopToolStripPanel.SuspendLayout()
        Me.tscDiagram.SuspendLayout()
        CType(Me.ccdDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdDeps.SuspendLayout()
        CType(Me.cdtDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtDeps.SuspendLayout()
        Me.cdtpDependencies.SuspendLayout()
        Me.cdtpFindNodes.SuspendLayout()
        Me.tsWaterNodes.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTip
        '
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images1"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images2"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images3"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images4"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images5"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images6"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images7"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images8"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images9"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images10"), System.Drawing.Image)))
        '
        'goOverview
        '
        Me.goOverview.AllowCopy = False
        Me.goOverview.AllowDelete = False
        Me.goOverview.AllowDragOut = False
        Me.goOverview.AllowDrop = False
        Me.goOverview.AllowEdit = False
        Me.goOverview.AllowInsert = False
        Me.goOverview.AllowLink = False
        Me.goOverview.ArrowMoveLarge = 10.0!
        Me.goOverview.ArrowMoveSmall = 1.0!
        Me.goOverview.BackColor = System.Drawing.Color.WhiteSmoke
        Me.goOverview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.goOverview.DocScale = 0.125!
        Me.goOverview.DragsRealtime = True
        Me.goOverview.Location = New System.Drawing.Point(0, 24)
        Me.goOverview.Name = "goOverview"
        Me.goOverview.ShowsNegativeCoordinates = False
        Me.goOverview.Size = New System.Drawing.Size(272, 275)
        Me.goOverview.TabIndex = 0
        Me.goOverview.Text = "GoOverview1"
        '
        'gvDiagram
        '
        Me.gvDiagram.AllowCopy = False
        Me.gvDiagram.AllowDelete = False
        Me.gvDiagram.AllowDragOut = False
        Me.gvDiagram.AllowInsert = False
        Me.gvDiagram.AllowKey = False
        Me.gvDiagram.ArrowMoveLarge = 25.0!
        Me.gvDiagram.ArrowMoveSmall = 1.0!
        Me.gvDiagram.BackColor = System.Drawing.Color.White
        Me.gvDiagram.ContextClickSingleSelection = False
        Me.gvDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvDiagram.DragsRealtime = True
        Me.gvDiagram.GridLineDashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Me.gvDiagram.GridLineWidth = 1.0!
        Me.gvDiagram.GridMajorLineWidth = 1.0!
        Me.gvDiagram.GridStyle = Northwoods.Go.GoViewGridStyle.LinesAndDots
        Me.gvDiagram.IsReadOnly = False
        Me.gvDiagram.Location = New System.Drawing.Point(0, 0)
        Me.gvDiagram.Name = "gvDiagram"
        Me.gvDiagram.PortGravity = 25.0!
        Me.gvDiagram.RelinkingInfo = Nothing
        Me.gvDiagram.Size = New System.Drawing.Size(837, 671)
        Me.gvDiagram.TabIndex = 1
        Me.gvDiagram.Text = "GoView1"
        '
        'cmsDiagram
        '
        Me.cmsDiagram.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsDiagram.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemConnectLoads, Me.CreateComplexOptionToolStripMenuItem, Me.RemoveComplexOptionToolStripMenuItem})
        Me.cmsDiagram.Name = "cmsDiagram"
        Me.cmsDiagram.Size = New System.Drawing.Size(246, 76)
        '
        'cmsItemConnectLoads
        '
        Me.cmsItemConnectLoads.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemConnectLoadsWithSwitches, Me.cmsItemConnectLoadsWithoutSwitches})
        Me.cmsItemConnectLoads.Name = "cmsItemConnectLoads"
        Me.cmsItemConnectLoads.Size = New System.Drawing.Size(245, 24)
        Me.cmsItemConnectLoads.Text = "Connect All Loads"
        '
        'cmsItemConnectLoadsWithSwitches
        '
        Me.cmsItemConnectLoadsWithSwitches.Name = "cmsItemConnectLoadsWithSwitches"
        Me.cmsItemConnectLoadsWithSwitches.Size = New System.Drawing.Size(206, 26)
        Me.cmsItemConnectLoadsWithSwitches.Text = "With Switches"
        '
        'cmsItemConnectLoadsWithoutSwitches
        '
        Me.cmsItemConnectLoadsWithoutSwitches.Name = "cmsItemConnectLoadsWithoutSwitches"
        Me.cmsItemConnectLoadsWithoutSwitches.Size = New System.Drawing.Size(206, 26)
        Me.cmsItemConnectLoadsWithoutSwitches.Text = "Without Switches"
        '
        'CreateComplexOptionToolStripMenuItem
        '
        Me.CreateComplexOptionToolStripMenuItem.Name = "CreateComplexOptionToolStripMenuItem"
        Me.CreateComplexOptionToolStripMenuItem.Size = New System.Drawing.Size(245, 24)
        Me.CreateComplexOptionToolStripMenuItem.Text = "Create Complex Option"
        '
        'RemoveComplexOptionToolStripMenuItem
        '
        Me.RemoveComplexOptionToolStripMenuItem.Name = "RemoveComplexOptionToolStripMenuItem"
        Me.RemoveComplexOptionToolStripMenuItem.Size = New System.Drawing.Size(245, 24)
        Me.RemoveComplexOptionToolStripMenuItem.Text = "Remove Complex Option"
        '
        'cmsEditor
        '
        Me.cmsEditor.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsEditor.Name = "cmsEditor"
        Me.cmsEditor.ShowItemToolTips = False
        Me.cmsEditor.Size = New System.Drawing.Size(61, 4)
        '
        'ccdControls
        '
        CentralTabMinimumSize1.Width = 20
        CentralTabMinimumSize1.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdControls.CentralTabMinimumSize = CentralTabMinimumSize1
        Me.ccdControls.Controls.Add(Me.cdtOverview)
        Me.ccdControls.Controls.Add(Me.cdtProperties)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 1
        Me.ccdControls.Location = New System.Drawing.Point(893, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(275, 902)
        '
        'cdtOverview
        '
        Me.cdtOverview.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtOverview.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtOverview.CanAutoHide = True
        Me.cdtOverview.CanMoveTabs = True
        Me.cdtOverview.Controls.Add(Me.cdtpOverview)
        Me.cdtOverview.Location = New System.Drawing.Point(0, 0)
        Me.cdtOverview.Name = "cdtOverview"
        Me.cdtOverview.SelectedIndex = 1
        Me.cdtOverview.ShowCaption = True
        Me.cdtOverview.ShowSingleTab = False
        Me.cdtOverview.Size = New System.Drawing.Size(275, 303)
        Me.cdtOverview.TabIndex = 0
        Me.cdtOverview.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Stretch
        Me.cdtOverview.TabsSpacing = 0
        Me.cdtOverview.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'cdtpOverview
        '
        Me.cdtpOverview.CaptionVisible = True
        Me.cdtpOverview.Controls.Add(Me.goOverview)
        Me.cdtpOverview.Location = New System.Drawing.Point(3, 0)
        Me.cdtpOverview.Name = "cdtpOverview"
        Me.cdtpOverview.Size = New System.Drawing.Size(272, 299)
        Me.cdtpOverview.TabIndex = 0
        Me.cdtpOverview.Text = "Overview"
        '
        'cdtProperties
        '
        Me.cdtProperties.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtProperties.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtProperties.CanAutoHide = True
        Me.cdtProperties.CanMoveTabs = True
        Me.cdtProperties.Controls.Add(Me.cdtpComplexOptions)
        Me.cdtProperties.Controls.Add(Me.cdtpProperties)
        Me.cdtProperties.Controls.Add(Me.cdtpPaths)
        Me.cdtProperties.Controls.Add(Me.cdtpVariables)
        Me.cdtProperties.Controls.Add(Me.cdtpVarSel)
        Me.cdtProperties.Controls.Add(Me.cdtpPreDefLoads)
        Me.cdtProperties.Controls.Add(Me.cdtpGroupBoxProps)
        Me.cdtProperties.Controls.Add(Me.cdtpVoltageAreas)
        Me.cdtProperties.Controls.Add(Me.cdtpSubGrids)
        Me.cdtProperties.ImageList = Me.ilErrors
        Me.cdtProperties.Location = New System.Drawing.Point(0, 303)
        Me.cdtProperties.MultiLine = True
        Me.cdtProperties.Name = "cdtProperties"
        Me.cdtProperties.SelectedIndex = 8
        Me.cdtProperties.ShowCaption = True
        Me.cdtProperties.ShowSingleTab = False
        Me.cdtProperties.Size = New System.Drawing.Size(275, 599)
        Me.cdtProperties.TabIndex = 2
        Me.cdtProperties.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Stretch
        Me.cdtProperties.TabsSpacing = 0
        Me.cdtProperties.TabStyle = C1.Win.C1Command.TabStyleEnum.Default
        Me.cdtProperties.TabTextAlignment = System.Drawing.StringAlignment.Near
        Me.cdtProperties.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Black
        Me.cdtProperties.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'cdtpComplexOptions
        '
        Me.cdtpComplexOptions.CaptionVisible = True
        Me.cdtpComplexOptions.Controls.Add(Me.ucDesOptSelector)
        Me.cdtpComplexOptions.Controls.Add(Me.cbShowComplexOptions)
        Me.cdtpComplexOptions.Location = New System.Drawing.Point(3, 3)
        Me.cdtpComplexOptions.Name = "cdtpComplexOptions"
        Me.cdtpComplexOptions.Size = New System.Drawing.Size(272, 488)
        Me.cdtpComplexOptions.TabIndex = 1
        Me.cdtpComplexOptions.Text = "Complex Options"
        '
        'ucDesOptSelector
        '
        Me.ucDesOptSelector.AllowSelection = True
        Me.ucDesOptSelector.AutoScroll = True
        Me.ucDesOptSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucDesOptSelector.Location = New System.Drawing.Point(0, 43)
        Me.ucDesOptSelector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucDesOptSelector.Microgrid = Nothing
        Me.ucDesOptSelector.Name = "ucDesOptSelector"
        Me.ucDesOptSelector.NeedsErrorCheck = True
        Me.ucDesOptSelector.NeedsNewControls = Nothing
        Me.ucDesOptSelector.NeedsSaveCheck = True
        Me.ucDesOptSelector.NeedsTaskCheck = True
        Me.ucDesOptSelector.Size = New System.Drawing.Size(272, 445)
        Me.ucDesOptSelector.TabIndex = 1
        '
        'cbShowComplexOptions
        '
        Me.cbShowComplexOptions.AutoSize = True
        Me.cbShowComplexOptions.Checked = True
        Me.cbShowComplexOptions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbShowComplexOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.cbShowComplexOptions.Location = New System.Drawing.Point(0, 24)
        Me.cbShowComplexOptions.Name = "cbShowComplexOptions"
        Me.cbShowComplexOptions.Size = New System.Drawing.Size(272, 19)
        Me.cbShowComplexOptions.TabIndex = 0
        Me.cbShowComplexOptions.Text = "Display Complex Options on Chart"
        Me.cbShowComplexOptions.UseVisualStyleBackColor = True
        '
        'cdtpProperties
        '
        Me.cdtpProperties.CaptionVisible = True
        Me.cdtpProperties.Controls.Add(Me.pgProperties)
        Me.cdtpProperties.Location = New System.Drawing.Point(3, 3)
        Me.cdtpProperties.Name = "cdtpProperties"
        Me.cdtpProperties.Size = New System.Drawing.Size(272, 488)
        Me.cdtpProperties.TabIndex = 0
        Me.cdtpProperties.Text = "Properties"
        '
        'pgProperties
        '
        Me.pgProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgProperties.EventsSuspended = False
        Me.pgProperties.Location = New System.Drawing.Point(0, 24)
        Me.pgProperties.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pgProperties.Name = "pgProperties"
        Me.pgProperties.SelectedObject = Nothing
        Me.pgProperties.ShowUnitsColumn = True
        Me.pgProperties.Size = New System.Drawing.Size(272, 464)
        Me.pgProperties.StoredExpansionStates = Nothing
        Me.pgProperties.TabIndex = 1
        Me.pgProperties.ViewManager = Nothing
        '
        'cdtpPaths
        '
        Me.cdtpPaths.CaptionVisible = True
        Me.cdtpPaths.Controls.Add(Me.gridPaths)
        Me.cdtpPaths.Controls.Add(Me.btnRefreshPaths)
        Me.cdtpPaths.Location = New System.Drawing.Point(3, 3)
        Me.cdtpPaths.Name = "cdtpPaths"
        Me.cdtpPaths.Size = New System.Drawing.Size(272, 488)
        Me.cdtpPaths.TabIndex = 2
        Me.cdtpPaths.Text = "Identified Paths"
        '
        'gridPaths
        '
        Me.gridPaths.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPaths.AllowEditing = False
        Me.gridPaths.AllowFiltering = True
        Me.gridPaths.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridPaths.AutoClipboard = True
        Me.gridPaths.AutoGenerateColumns = False
        Me.gridPaths.ColumnInfo = resources.GetString("gridPaths.ColumnInfo")
        Me.gridPaths.ContextMenuStrip = Me.cmsSelectPath
        Me.gridPaths.DataSource = Me.PathBindingSource
        Me.gridPaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPaths.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridPaths.Location = New System.Drawing.Point(0, 24)
        Me.gridPaths.Name = "gridPaths"
        Me.gridPaths.Rows.Count = 1
        Me.gridPaths.Rows.DefaultSize = 19
        Me.gridPaths.Size = New System.Drawing.Size(272, 441)
        Me.gridPaths.TabIndex = 0
        '
        'cmsSelectPath
        '
        Me.cmsSelectPath.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsSelectPath.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemSelectPathItems})
        Me.cmsSelectPath.Name = "cmsSelectSubGrid"
        Me.cmsSelectPath.Size = New System.Drawing.Size(181, 28)
        '
        'cmsItemSelectPathItems
        '
        Me.cmsItemSelectPathItems.Name = "cmsItemSelectPathItems"
        Me.cmsItemSelectPathItems.Size = New System.Drawing.Size(180, 24)
        Me.cmsItemSelectPathItems.Text = "Select All Items"
        '
        'PathBindingSource
        '
        Me.PathBindingSource.DataSource = GetType(MDT.Path)
        '
        'btnRefreshPaths
        '
        Me.btnRefreshPaths.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnRefreshPaths.Location = New System.Drawing.Point(0, 465)
        Me.btnRefreshPaths.Name = "btnRefreshPaths"
        Me.btnRefreshPaths.Size = New System.Drawing.Size(272, 23)
        Me.btnRefreshPaths.TabIndex = 1
        Me.btnRefreshPaths.Text = "Refresh"
        Me.btnRefreshPaths.UseVisualStyleBackColor = True
        '
        'cdtpVariables
        '
        Me.cdtpVariables.CaptionText = "Variable Summary"
        Me.cdtpVariables.CaptionVisible = True
        Me.cdtpVariables.Controls.Add(Me.ucVarSummary)
        Me.cdtpVariables.Location = New System.Drawing.Point(3, 3)
        Me.cdtpVariables.Name = "cdtpVariables"
        Me.cdtpVariables.Size = New System.Drawing.Size(272, 488)
        Me.cdtpVariables.TabIndex = 3
        Me.cdtpVariables.Text = "Variable Summary"
        '
        'ucVarSummary
        '
        Me.ucVarSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucVarSummary.Location = New System.Drawing.Point(0, 24)
        Me.ucVarSummary.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucVarSummary.Microgrid = Nothing
        Me.ucVarSummary.Name = "ucVarSummary"
        Me.ucVarSummary.Size = New System.Drawing.Size(272, 464)
        Me.ucVarSummary.TabIndex = 0
        Me.ucVarSummary.WaterNetwork = Nothing
        '
        'cdtpVarSel
        '
        Me.cdtpVarSel.CaptionVisible = True
        Me.cdtpVarSel.Controls.Add(Me.ucVarSel)
        Me.cdtpVarSel.Location = New System.Drawing.Point(3, 3)
        Me.cdtpVarSel.Name = "cdtpVarSel"
        Me.cdtpVarSel.Size = New System.Drawing.Size(272, 488)
        Me.cdtpVarSel.TabIndex = 4
        Me.cdtpVarSel.Text = "Variable Selections"
        '
        'ucVarSel
        '
        Me.ucVarSel.AutoScroll = True
        Me.ucVarSel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucVarSel.Location = New System.Drawing.Point(0, 24)
        Me.ucVarSel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucVarSel.MicrogridRealization = Nothing
        Me.ucVarSel.Name = "ucVarSel"
        Me.ucVarSel.Size = New System.Drawing.Size(272, 464)
        Me.ucVarSel.TabIndex = 0
        '
        'cdtpPreDefLoads
        '
        Me.cdtpPreDefLoads.CaptionVisible = True
        Me.cdtpPreDefLoads.Controls.Add(Me.ucPreDefLoads)
        Me.cdtpPreDefLoads.Location = New System.Drawing.Point(3, 3)
        Me.cdtpPreDefLoads.Name = "cdtpPreDefLoads"
        Me.cdtpPreDefLoads.Size = New System.Drawing.Size(272, 488)
        Me.cdtpPreDefLoads.TabIndex = 5
        Me.cdtpPreDefLoads.Text = "Pre-defined Loads"
        '
        'ucPreDefLoads
        '
        Me.ucPreDefLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucPreDefLoads.Location = New System.Drawing.Point(0, 24)
        Me.ucPreDefLoads.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucPreDefLoads.Microgrid = Nothing
        Me.ucPreDefLoads.Name = "ucPreDefLoads"
        Me.ucPreDefLoads.Size = New System.Drawing.Size(272, 464)
        Me.ucPreDefLoads.TabIndex = 0
        '
        'cdtpGroupBoxProps
        '
        Me.cdtpGroupBoxProps.CaptionVisible = True
        Me.cdtpGroupBoxProps.Controls.Add(Me.panNodeBoxes)
        Me.cdtpGroupBoxProps.Location = New System.Drawing.Point(3, 3)
        Me.cdtpGroupBoxProps.Name = "cdtpGroupBoxProps"
        Me.cdtpGroupBoxProps.Size = New System.Drawing.Size(272, 488)
        Me.cdtpGroupBoxProps.TabIndex = 6
        Me.cdtpGroupBoxProps.Text = "Group Box Properties"
        '
        'panNodeBoxes
        '
        Me.panNodeBoxes.AutoScroll = True
        Me.panNodeBoxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panNodeBoxes.Location = New System.Drawing.Point(0, 24)
        Me.panNodeBoxes.Name = "panNodeBoxes"
        Me.panNodeBoxes.Size = New System.Drawing.Size(272, 464)
        Me.panNodeBoxes.TabIndex = 0
        '
        'cdtpVoltageAreas
        '
        Me.cdtpVoltageAreas.CaptionVisible = True
        Me.cdtpVoltageAreas.Controls.Add(Me.gridVoltageAreas)
        Me.cdtpVoltageAreas.Controls.Add(Me.btnRefreshVoltageAreas)
        Me.cdtpVoltageAreas.Location = New System.Drawing.Point(3, 3)
        Me.cdtpVoltageAreas.Name = "cdtpVoltageAreas"
        Me.cdtpVoltageAreas.Size = New System.Drawing.Size(272, 488)
        Me.cdtpVoltageAreas.TabIndex = 7
        Me.cdtpVoltageAreas.Text = "Voltage Areas"
        '
        'gridVoltageAreas
        '
        Me.gridVoltageAreas.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridVoltageAreas.AllowFiltering = True
        Me.gridVoltageAreas.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridVoltageAreas.AutoClipboard = True
        Me.gridVoltageAreas.AutoGenerateColumns = False
        Me.gridVoltageAreas.ColumnInfo = resources.GetString("gridVoltageAreas.ColumnInfo")
        Me.gridVoltageAreas.ContextMenuStrip = Me.cmsSelectVoltArea
        Me.gridVoltageAreas.DataSource = Me.VoltageAreaBindingSource
        Me.gridVoltageAreas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridVoltageAreas.ExtendLastCol = True
        Me.gridVoltageAreas.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridVoltageAreas.Location = New System.Drawing.Point(0, 24)
        Me.gridVoltageAreas.Name = "gridVoltageAreas"
        Me.gridVoltageAreas.Rows.Count = 2
        Me.gridVoltageAreas.Rows.DefaultSize = 19
        Me.gridVoltageAreas.Rows.Fixed = 2
        Me.gridVoltageAreas.Size = New System.Drawing.Size(272, 441)
        Me.gridVoltageAreas.StyleInfo = resources.GetString("gridVoltageAreas.StyleInfo")
        Me.gridVoltageAreas.TabIndex = 0
        '
        'cmsSelectVoltArea
        '
        Me.cmsSelectVoltArea.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsSelectVoltArea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemSelectVoltAreaItems})
        Me.cmsSelectVoltArea.Name = "cmsSelectSubGrid"
        Me.cmsSelectVoltArea.Size = New System.Drawing.Size(181, 28)
        '
        'cmsItemSelectVoltAreaItems
        '
        Me.cmsItemSelectVoltAreaItems.Name = "cmsItemSelectVoltAreaItems"
        Me.cmsItemSelectVoltAreaItems.Size = New System.Drawing.Size(180, 24)
        Me.cmsItemSelectVoltAreaItems.Text = "Select All Items"
        '
        'VoltageAreaBindingSource
        '
        Me.VoltageAreaBindingSource.DataSource = GetType(MDT.VoltageArea)
        '
        'btnRefreshVoltageAreas
        '
        Me.btnRefreshVoltageAreas.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnRefreshVoltageAreas.Location = New System.Drawing.Point(0, 465)
        Me.btnRefreshVoltageAreas.Name = "btnRefreshVoltageAreas"
        Me.btnRefreshVoltageAreas.Size = New System.Drawing.Size(272, 23)
        Me.btnRefreshVoltageAreas.TabIndex = 2
        Me.btnRefreshVoltageAreas.Text = "Refresh"
        Me.btnRefreshVoltageAreas.UseVisualStyleBackColor = True
        '
        'cdtpSubGrids
        '
        Me.cdtpSubGrids.CaptionVisible = True
        Me.cdtpSubGrids.Controls.Add(Me.gridSubGrids)
        Me.cdtpSubGrids.Controls.Add(Me.btnRefreshSubGrids)
        Me.cdtpSubGrids.Location = New System.Drawing.Point(3, 3)
        Me.cdtpSubGrids.Name = "cdtpSubGrids"
        Me.cdtpSubGrids.Size = New System.Drawing.Size(272, 488)
        Me.cdtpSubGrids.TabIndex = 8
        Me.cdtpSubGrids.Text = "Sub-Grids"
        '
        'gridSubGrids
        '
        Me.gridSubGrids.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSubGrids.AllowEditing = False
        Me.gridSubGrids.AllowFiltering = True
        Me.gridSubGrids.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridSubGrids.AutoClipboard = True
        Me.gridSubGrids.AutoGenerateColumns = False
        Me.gridSubGrids.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:111;Caption:""Number of Nodes"";AllowMerging:True;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridSubGrids.ContextMenuStrip = Me.cmsSelectSubGrid
        Me.gridSubGrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSubGrids.ExtendLastCol = True
        Me.gridSubGrids.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubGrids.Location = New System.Drawing.Point(0, 24)
        Me.gridSubGrids.Name = "gridSubGrids"
        Me.gridSubGrids.Rows.Count = 1
        Me.gridSubGrids.Rows.DefaultSize = 19
        Me.gridSubGrids.Size = New System.Drawing.Size(272, 441)
        Me.gridSubGrids.StyleInfo = resources.GetString("gridSubGrids.StyleInfo")
        Me.gridSubGrids.TabIndex = 1
        '
        'cmsSelectSubGrid
        '
        Me.cmsSelectSubGrid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsSelectSubGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemSelectSubGridItems})
        Me.cmsSelectSubGrid.Name = "cmsSelectSubGrid"
        Me.cmsSelectSubGrid.Size = New System.Drawing.Size(181, 28)
        '
        'cmsItemSelectSubGridItems
        '
        Me.cmsItemSelectSubGridItems.Name = "cmsItemSelectSubGridItems"
        Me.cmsItemSelectSubGridItems.Size = New System.Drawing.Size(180, 24)
        Me.cmsItemSelectSubGridItems.Text = "Select All Items"
        '
        'btnRefreshSubGrids
        '
        Me.btnRefreshSubGrids.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnRefreshSubGrids.Location = New System.Drawing.Point(0, 465)
        Me.btnRefreshSubGrids.Name = "btnRefreshSubGrids"
        Me.btnRefreshSubGrids.Size = New System.Drawing.Size(272, 23)
        Me.btnRefreshSubGrids.TabIndex = 3
        Me.btnRefreshSubGrids.Text = "Refresh"
        Me.btnRefreshSubGrids.UseVisualStyleBackColor = True
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'tsMain
        '
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbResetDiagram, Me.ToolStripSeparator1, Me.tsbCopyDiagramToClipboard, Me.tsbExportDiagram, Me.ToolStripSeparator2, Me.tsbPrintDiagram, Me.ToolStripSeparator3, Me.tsbShowDieselTanks, Me.ToolStripSeparator11, Me.tsComboLinkType, Me.tsbOrthogonal, Me.ToolStripSeparator10, Me.tsbZoomFull, Me.tsbZoomSelection, Me.tsbZoomMicrogrid, Me.tsbZoomWaterNet, Me.ToolStripSeparator12, Me.tsbResetLayout, Me.tsComboWaterNetUnits, Me.btnShowGrid, Me.ToolStripSeparator15, Me.tsbSimplifyNetwork, Me.ToolStripSeparator16, Me.tsbSelect})
        Me.tsMain.Location = New System.Drawing.Point(4, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(889, 31)
        Me.tsMain.TabIndex = 2
        '
        'tsbResetDiagram
        '
        Me.tsbResetDiagram.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbResetDiagram.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbItemMaintainNodeLocs, Me.tsbItemResetNodeLocs})
        Me.tsbResetDiagram.Image = CType(resources.GetObject("tsbResetDiagram.Image"), System.Drawing.Image)
        Me.tsbResetDiagram.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetDiagram.Name = "tsbResetDiagram"
        Me.tsbResetDiagram.Size = New System.Drawing.Size(43, 28)
        Me.tsbResetDiagram.ToolTipText = "Reset Diagram Layout"
        '
        'tsbItemMaintainNodeLocs
        '
        Me.tsbItemMaintainNodeLocs.Name = "tsbItemMaintainNodeLocs"
        Me.tsbItemMaintainNodeLocs.Size = New System.Drawing.Size(258, 26)
        Me.tsbItemMaintainNodeLocs.Text = "Maintain Node Locations"
        '
        'tsbItemResetNodeLocs
        '
        Me.tsbItemResetNodeLocs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMenuTreeLayout, Me.tsMenuDirectedLayout, Me.tsMenuLayeredLayout})
        Me.tsbItemResetNodeLocs.Name = "tsbItemResetNodeLocs"
        Me.tsbItemResetNodeLocs.Size = New System.Drawing.Size(258, 26)
        Me.tsbItemResetNodeLocs.Text = "Reset Node Locations"
        '
        'tsMenuTreeLayout
        '
        Me.tsMenuTreeLayout.Name = "tsMenuTreeLayout"
        Me.tsMenuTreeLayout.Size = New System.Drawing.Size(202, 26)
        Me.tsMenuTreeLayout.Text = "Tree"
        '
        'tsMenuDirectedLayout
        '
        Me.tsMenuDirectedLayout.Name = "tsMenuDirectedLayout"
        Me.tsMenuDirectedLayout.Size = New System.Drawing.Size(202, 26)
        Me.tsMenuDirectedLayout.Text = "Force Directed"
        '
        'tsMenuLayeredLayout
        '
        Me.tsMenuLayeredLayout.Name = "tsMenuLayeredLayout"
        Me.tsMenuLayeredLayout.Size = New System.Drawing.Size(202, 26)
        Me.tsMenuLayeredLayout.Text = "Layered Digraph"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'tsbCopyDiagramToClipboard
        '
        Me.tsbCopyDiagramToClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopyDiagramToClipboard.Image = CType(resources.GetObject("tsbCopyDiagramToClipboard.Image"), System.Drawing.Image)
        Me.tsbCopyDiagramToClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopyDiagramToClipboard.Name = "tsbCopyDiagramToClipboard"
        Me.tsbCopyDiagramToClipboard.Size = New System.Drawing.Size(29, 28)
        Me.tsbCopyDiagramToClipboard.ToolTipText = "Copy Diagram to Clipboard"
        '
        'tsbExportDiagram
        '
        Me.tsbExportDiagram.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExportDiagram.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmExportDocument, Me.tsmExportVisible})
        Me.tsbExportDiagram.Image = CType(resources.GetObject("tsbExportDiagram.Image"), System.Drawing.Image)
        Me.tsbExportDiagram.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExportDiagram.Name = "tsbExportDiagram"
        Me.tsbExportDiagram.Size = New System.Drawing.Size(38, 28)
        Me.tsbExportDiagram.ToolTipText = "Export"
        '
        'tsmExportDocument
        '
        Me.tsmExportDocument.Name = "tsmExportDocument"
        Me.tsmExportDocument.Size = New System.Drawing.Size(197, 26)
        Me.tsmExportDocument.Tag = ""
        Me.tsmExportDocument.Text = "Diagram..."
        Me.tsmExportDocument.ToolTipText = "Export the entire diagram."
        '
        'tsmExportVisible
        '
        Me.tsmExportVisible.Name = "tsmExportVisible"
        Me.tsmExportVisible.Size = New System.Drawing.Size(197, 26)
        Me.tsmExportVisible.Tag = ""
        Me.tsmExportVisible.Text = "Visible in View..."
        Me.tsmExportVisible.ToolTipText = "Export the part of the diagram visible in the view."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'tsbPrintDiagram
        '
        Me.tsbPrintDiagram.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintDiagram.Image = CType(resources.GetObject("tsbPrintDiagram.Image"), System.Drawing.Image)
        Me.tsbPrintDiagram.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintDiagram.Name = "tsbPrintDiagram"
        Me.tsbPrintDiagram.Size = New System.Drawing.Size(29, 28)
        Me.tsbPrintDiagram.ToolTipText = "Print"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 31)
        '
        'tsbShowDieselTanks
        '
        Me.tsbShowDieselTanks.Checked = True
        Me.tsbShowDieselTanks.CheckOnClick = True
        Me.tsbShowDieselTanks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbShowDieselTanks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbShowDieselTanks.Image = CType(resources.GetObject("tsbShowDieselTanks.Image"), System.Drawing.Image)
        Me.tsbShowDieselTanks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbShowDieselTanks.Name = "tsbShowDieselTanks"
        Me.tsbShowDieselTanks.Size = New System.Drawing.Size(29, 28)
        Me.tsbShowDieselTanks.ToolTipText = "Toggle showing of diesel tank connections"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 31)
        '
        'tsComboLinkType
        '
        Me.tsComboLinkType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tsComboLinkType.Name = "tsComboLinkType"
        Me.tsComboLinkType.Size = New System.Drawing.Size(180, 31)
        Me.tsComboLinkType.ToolTipText = "The Diagram Line Style"
        '
        'tsbOrthogonal
        '
        Me.tsbOrthogonal.CheckOnClick = True
        Me.tsbOrthogonal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbOrthogonal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOrthogonal.Name = "tsbOrthogonal"
        Me.tsbOrthogonal.Size = New System.Drawing.Size(93, 28)
        Me.tsbOrthogonal.Text = " Orthogonal"
        Me.tsbOrthogonal.ToolTipText = "Toggle Right Angle Lines (line type dependent)"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 31)
        '
        'tsbZoomFull
        '
        Me.tsbZoomFull.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomFull.Image = CType(resources.GetObject("tsbZoomFull.Image"), System.Drawing.Image)
        Me.tsbZoomFull.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomFull.Name = "tsbZoomFull"
        Me.tsbZoomFull.Size = New System.Drawing.Size(29, 28)
        Me.tsbZoomFull.ToolTipText = "Zoom Full Diagram"
        '
        'tsbZoomSelection
        '
        Me.tsbZoomSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomSelection.Image = CType(resources.GetObject("tsbZoomSelection.Image"), System.Drawing.Image)
        Me.tsbZoomSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomSelection.Name = "tsbZoomSelection"
        Me.tsbZoomSelection.Size = New System.Drawing.Size(29, 28)
        Me.tsbZoomSelection.ToolTipText = "Zoom Current Selection"
        '
        'tsbZoomMicrogrid
        '
        Me.tsbZoomMicrogrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomMicrogrid.Image = CType(resources.GetObject("tsbZoomMicrogrid.Image"), System.Drawing.Image)
        Me.tsbZoomMicrogrid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomMicrogrid.Name = "tsbZoomMicrogrid"
        Me.tsbZoomMicrogrid.Size = New System.Drawing.Size(29, 28)
        Me.tsbZoomMicrogrid.ToolTipText = "Zoom Full Electrical Network"
        '
        'tsbZoomWaterNet
        '
        Me.tsbZoomWaterNet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomWaterNet.Image = CType(resources.GetObject("tsbZoomWaterNet.Image"), System.Drawing.Image)
        Me.tsbZoomWaterNet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomWaterNet.Name = "tsbZoomWaterNet"
        Me.tsbZoomWaterNet.Size = New System.Drawing.Size(29, 28)
        Me.tsbZoomWaterNet.ToolTipText = "Zoom Full Water Network"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 31)
        Me.ToolStripSeparator12.Visible = False
        '
        'tsbResetLayout
        '
        Me.tsbResetLayout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbResetLayout.Image = CType(resources.GetObject("tsbResetLayout.Image"), System.Drawing.Image)
        Me.tsbResetLayout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetLayout.Name = "tsbResetLayout"
        Me.tsbResetLayout.Size = New System.Drawing.Size(29, 28)
        Me.tsbResetLayout.Text = "ToolStripButton1"
        Me.tsbResetLayout.ToolTipText = "Reset Form Layout"
        '
        'tsComboWaterNetUnits
        '
        Me.tsComboWaterNetUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tsComboWaterNetUnits.Name = "tsComboWaterNetUnits"
        Me.tsComboWaterNetUnits.Size = New System.Drawing.Size(121, 31)
        Me.tsComboWaterNetUnits.ToolTipText = "Unit System used by the Water Network"
        '
        'btnShowGrid
        '
        Me.btnShowGrid.CheckOnClick = True
        Me.btnShowGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowGrid.Image = CType(resources.GetObject("btnShowGrid.Image"), System.Drawing.Image)
        Me.btnShowGrid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowGrid.Name = "btnShowGrid"
        Me.btnShowGrid.Size = New System.Drawing.Size(29, 28)
        Me.btnShowGrid.Text = "ToolStripButton1"
        Me.btnShowGrid.ToolTipText = "Show or Hide the Diagram Grid"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 31)
        '
        'tsbSimplifyNetwork
        '
        Me.tsbSimplifyNetwork.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSimplifyNetwork.Image = CType(resources.GetObject("tsbSimplifyNetwork.Image"), System.Drawing.Image)
        Me.tsbSimplifyNetwork.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSimplifyNetwork.Name = "tsbSimplifyNetwork"
        Me.tsbSimplifyNetwork.Size = New System.Drawing.Size(29, 28)
        Me.tsbSimplifyNetwork.ToolTipText = "Combine all lines and nodes along simple paths."
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(6, 31)
        '
        'tsbSelect
        '
        Me.tsbSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSelect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMenuItemSelectAll, Me.tsMenuItemSelectPower, Me.tsMenuItemSelectWater})
        Me.tsbSelect.Image = CType(resources.GetObject("tsbSelect.Image"), System.Drawing.Image)
        Me.tsbSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSelect.Name = "tsbSelect"
        Me.tsbSelect.Size = New System.Drawing.Size(68, 24)
        Me.tsbSelect.Text = "Select"
        '
        'tsMenuItemSelectAll
        '
        Me.tsMenuItemSelectAll.Name = "tsMenuItemSelectAll"
        Me.tsMenuItemSelectAll.Size = New System.Drawing.Size(218, 26)
        Me.tsMenuItemSelectAll.Text = "All (Ctrl-A)"
        '
        'tsMenuItemSelectPower
        '
        Me.tsMenuItemSelectPower.Name = "tsMenuItemSelectPower"
        Me.tsMenuItemSelectPower.Size = New System.Drawing.Size(218, 26)
        Me.tsMenuItemSelectPower.Text = "All Power Elements"
        '
        'tsMenuItemSelectWater
        '
        Me.tsMenuItemSelectWater.Name = "tsMenuItemSelectWater"
        Me.tsMenuItemSelectWater.Size = New System.Drawing.Size(218, 26)
        Me.tsMenuItemSelectWater.Text = "All Water Elements"
        '
        'tsHighlights
        '
        Me.tsHighlights.BackColor = System.Drawing.Color.Ivory
        Me.tsHighlights.Dock = System.Windows.Forms.DockStyle.None
        Me.tsHighlights.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsHighlights.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslPower, Me.tsbHighlightBusses, Me.tsbHighlightNodes, Me.ToolStripSeparator7, Me.tsbHighlightDieselGens, Me.tsbHighlightDieselTanks, Me.tsbHighlightNatGasGens, Me.tsbHighlightPropaneGens, Me.tsbHighlightPropaneTanks, Me.tsbHighlightWind, Me.tsbHighlightSolar, Me.tsbHighlightHydro, Me.ToolStripSeparator4, Me.tsbHighlightBatteries, Me.tsbHighlightUPSs, Me.ToolStripSeparator5, Me.tsbHighlightSwitches, Me.tsbHighlightTransformers, Me.tsbHighlightInverters, Me.ToolStripSeparator6, Me.tsbHighlightLoads, Me.tsbHighlightThermLoads, Me.ToolStripSeparator9, Me.tsbHighlightLines, Me.ToolStripSeparator8, Me.tsbInsertFeeder, Me.tsbInsertLBSystem})
        Me.tsHighlights.Location = New System.Drawing.Point(0, 4)
        Me.tsHighlights.Name = "tsHighlights"
        Me.tsHighlights.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsHighlights.Size = New System.Drawing.Size(56, 687)
        Me.tsHighlights.TabIndex = 4
        '
        'tslPower
        '
        Me.tslPower.BackColor = System.Drawing.Color.Ivory
        Me.tslPower.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tslPower.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslPower.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tslPower.Name = "tslPower"
        Me.tslPower.Size = New System.Drawing.Size(54, 20)
        Me.tslPower.Text = "Power"
        '
        'tsbHighlightBusses
        '
        Me.tsbHighlightBusses.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightBusses.CheckOnClick = True
        Me.tsbHighlightBusses.DoubleClickEnabled = True
        Me.tsbHighlightBusses.Image = CType(resources.GetObject("tsbHighlightBusses.Image"), System.Drawing.Image)
        Me.tsbHighlightBusses.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightBusses.Name = "tsbHighlightBusses"
        Me.tsbHighlightBusses.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightBusses.Text = "(0)"
        Me.tsbHighlightBusses.ToolTipText = "Highlight All Busses"
        '
        'tsbHighlightNodes
        '
        Me.tsbHighlightNodes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightNodes.CheckOnClick = True
        Me.tsbHighlightNodes.DoubleClickEnabled = True
        Me.tsbHighlightNodes.Image = CType(resources.GetObject("tsbHighlightNodes.Image"), System.Drawing.Image)
        Me.tsbHighlightNodes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightNodes.Name = "tsbHighlightNodes"
        Me.tsbHighlightNodes.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightNodes.Text = "(0)"
        Me.tsbHighlightNodes.ToolTipText = "Highlight All Nodes"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightDieselGens
        '
        Me.tsbHighlightDieselGens.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightDieselGens.CheckOnClick = True
        Me.tsbHighlightDieselGens.DoubleClickEnabled = True
        Me.tsbHighlightDieselGens.Image = CType(resources.GetObject("tsbHighlightDieselGens.Image"), System.Drawing.Image)
        Me.tsbHighlightDieselGens.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightDieselGens.Name = "tsbHighlightDieselGens"
        Me.tsbHighlightDieselGens.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightDieselGens.Text = "(0)"
        Me.tsbHighlightDieselGens.ToolTipText = "Highlight All Diesel Generators"
        '
        'tsbHighlightDieselTanks
        '
        Me.tsbHighlightDieselTanks.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightDieselTanks.CheckOnClick = True
        Me.tsbHighlightDieselTanks.DoubleClickEnabled = True
        Me.tsbHighlightDieselTanks.Image = CType(resources.GetObject("tsbHighlightDieselTanks.Image"), System.Drawing.Image)
        Me.tsbHighlightDieselTanks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightDieselTanks.Name = "tsbHighlightDieselTanks"
        Me.tsbHighlightDieselTanks.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightDieselTanks.Text = "(0)"
        Me.tsbHighlightDieselTanks.ToolTipText = "Highlight All Diesel Tanks"
        '
        'tsbHighlightNatGasGens
        '
        Me.tsbHighlightNatGasGens.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightNatGasGens.CheckOnClick = True
        Me.tsbHighlightNatGasGens.DoubleClickEnabled = True
        Me.tsbHighlightNatGasGens.Image = My.Resources.Resources.NaturalGasGen
        Me.tsbHighlightNatGasGens.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightNatGasGens.Name = "tsbHighlightNatGasGens"
        Me.tsbHighlightNatGasGens.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightNatGasGens.Text = "(0)"
        Me.tsbHighlightNatGasGens.ToolTipText = "Highlight All Natural Gas Generators"
        '
        'tsbHighlightPropaneGens
        '
        Me.tsbHighlightPropaneGens.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightPropaneGens.CheckOnClick = True
        Me.tsbHighlightPropaneGens.DoubleClickEnabled = True
        Me.tsbHighlightPropaneGens.Image = My.Resources.Resources.PropaneGen
        Me.tsbHighlightPropaneGens.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightPropaneGens.Name = "tsbHighlightPropaneGens"
        Me.tsbHighlightPropaneGens.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightPropaneGens.Text = "(0)"
        Me.tsbHighlightPropaneGens.ToolTipText = "Highlight All Propane Generators"
        '
        'tsbHighlightPropaneTanks
        '
        Me.tsbHighlightPropaneTanks.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightPropaneTanks.CheckOnClick = True
        Me.tsbHighlightPropaneTanks.DoubleClickEnabled = True
        Me.tsbHighlightPropaneTanks.Image = My.Resources.Resources.PropaneTank
        Me.tsbHighlightPropaneTanks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightPropaneTanks.Name = "tsbHighlightPropaneTanks"
        Me.tsbHighlightPropaneTanks.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightPropaneTanks.Text = "(0)"
        Me.tsbHighlightPropaneTanks.ToolTipText = "Highlight All Propane Tanks"
        '
        'tsbHighlightWind
        '
        Me.tsbHighlightWind.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWind.CheckOnClick = True
        Me.tsbHighlightWind.DoubleClickEnabled = True
        Me.tsbHighlightWind.Image = CType(resources.GetObject("tsbHighlightWind.Image"), System.Drawing.Image)
        Me.tsbHighlightWind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWind.Name = "tsbHighlightWind"
        Me.tsbHighlightWind.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWind.Text = "(0)"
        Me.tsbHighlightWind.ToolTipText = "Highlight All Wind Generators"
        '
        'tsbHighlightSolar
        '
        Me.tsbHighlightSolar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightSolar.CheckOnClick = True
        Me.tsbHighlightSolar.DoubleClickEnabled = True
        Me.tsbHighlightSolar.Image = CType(resources.GetObject("tsbHighlightSolar.Image"), System.Drawing.Image)
        Me.tsbHighlightSolar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightSolar.Name = "tsbHighlightSolar"
        Me.tsbHighlightSolar.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightSolar.Text = "(0)"
        Me.tsbHighlightSolar.ToolTipText = "Highlight All Solar Generators"
        '
        'tsbHighlightHydro
        '
        Me.tsbHighlightHydro.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightHydro.CheckOnClick = True
        Me.tsbHighlightHydro.DoubleClickEnabled = True
        Me.tsbHighlightHydro.Image = CType(resources.GetObject("tsbHighlightHydro.Image"), System.Drawing.Image)
        Me.tsbHighlightHydro.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightHydro.Name = "tsbHighlightHydro"
        Me.tsbHighlightHydro.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightHydro.Text = "(0)"
        Me.tsbHighlightHydro.ToolTipText = "Highlight All Hydro Generators"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightBatteries
        '
        Me.tsbHighlightBatteries.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightBatteries.CheckOnClick = True
        Me.tsbHighlightBatteries.DoubleClickEnabled = True
        Me.tsbHighlightBatteries.Image = CType(resources.GetObject("tsbHighlightBatteries.Image"), System.Drawing.Image)
        Me.tsbHighlightBatteries.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightBatteries.Name = "tsbHighlightBatteries"
        Me.tsbHighlightBatteries.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightBatteries.Text = "(0)"
        Me.tsbHighlightBatteries.ToolTipText = "Highlight All Batteries"
        '
        'tsbHighlightUPSs
        '
        Me.tsbHighlightUPSs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightUPSs.CheckOnClick = True
        Me.tsbHighlightUPSs.DoubleClickEnabled = True
        Me.tsbHighlightUPSs.Image = CType(resources.GetObject("tsbHighlightUPSs.Image"), System.Drawing.Image)
        Me.tsbHighlightUPSs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightUPSs.Name = "tsbHighlightUPSs"
        Me.tsbHighlightUPSs.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightUPSs.Text = "(0)"
        Me.tsbHighlightUPSs.ToolTipText = "Highlight All UPSs"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightSwitches
        '
        Me.tsbHighlightSwitches.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightSwitches.CheckOnClick = True
        Me.tsbHighlightSwitches.DoubleClickEnabled = True
        Me.tsbHighlightSwitches.Image = CType(resources.GetObject("tsbHighlightSwitches.Image"), System.Drawing.Image)
        Me.tsbHighlightSwitches.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightSwitches.Name = "tsbHighlightSwitches"
        Me.tsbHighlightSwitches.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightSwitches.Text = "(0)"
        Me.tsbHighlightSwitches.ToolTipText = "Highlight All Switches"
        '
        'tsbHighlightTransformers
        '
        Me.tsbHighlightTransformers.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightTransformers.CheckOnClick = True
        Me.tsbHighlightTransformers.DoubleClickEnabled = True
        Me.tsbHighlightTransformers.Image = CType(resources.GetObject("tsbHighlightTransformers.Image"), System.Drawing.Image)
        Me.tsbHighlightTransformers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightTransformers.Name = "tsbHighlightTransformers"
        Me.tsbHighlightTransformers.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightTransformers.Text = "(0)"
        Me.tsbHighlightTransformers.ToolTipText = "Highlight All Transformers"
        '
        'tsbHighlightInverters
        '
        Me.tsbHighlightInverters.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightInverters.CheckOnClick = True
        Me.tsbHighlightInverters.DoubleClickEnabled = True
        Me.tsbHighlightInverters.Image = CType(resources.GetObject("tsbHighlightInverters.Image"), System.Drawing.Image)
        Me.tsbHighlightInverters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightInverters.Name = "tsbHighlightInverters"
        Me.tsbHighlightInverters.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightInverters.Text = "(0)"
        Me.tsbHighlightInverters.ToolTipText = "Highlight All Inverters"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightLoads
        '
        Me.tsbHighlightLoads.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightLoads.CheckOnClick = True
        Me.tsbHighlightLoads.DoubleClickEnabled = True
        Me.tsbHighlightLoads.Image = CType(resources.GetObject("tsbHighlightLoads.Image"), System.Drawing.Image)
        Me.tsbHighlightLoads.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightLoads.Name = "tsbHighlightLoads"
        Me.tsbHighlightLoads.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightLoads.Text = "(0)"
        Me.tsbHighlightLoads.ToolTipText = "Highlight All Loads"
        '
        'tsbHighlightThermLoads
        '
        Me.tsbHighlightThermLoads.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightThermLoads.CheckOnClick = True
        Me.tsbHighlightThermLoads.DoubleClickEnabled = True
        Me.tsbHighlightThermLoads.Image = My.Resources.Resources.ThermalLoad
        Me.tsbHighlightThermLoads.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightThermLoads.Name = "tsbHighlightThermLoads"
        Me.tsbHighlightThermLoads.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightThermLoads.Text = "(0)"
        Me.tsbHighlightThermLoads.ToolTipText = "Highlight All Thermal Loads"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightLines
        '
        Me.tsbHighlightLines.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightLines.CheckOnClick = True
        Me.tsbHighlightLines.DoubleClickEnabled = True
        Me.tsbHighlightLines.Image = CType(resources.GetObject("tsbHighlightLines.Image"), System.Drawing.Image)
        Me.tsbHighlightLines.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbHighlightLines.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightLines.Name = "tsbHighlightLines"
        Me.tsbHighlightLines.Size = New System.Drawing.Size(54, 24)
        Me.tsbHighlightLines.Text = "(0)"
        Me.tsbHighlightLines.ToolTipText = "Highlight All Lines"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(54, 6)
        '
        'tsbInsertFeeder
        '
        Me.tsbInsertFeeder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInsertFeeder.Image = CType(resources.GetObject("tsbInsertFeeder.Image"), System.Drawing.Image)
        Me.tsbInsertFeeder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbInsertFeeder.Name = "tsbInsertFeeder"
        Me.tsbInsertFeeder.Size = New System.Drawing.Size(54, 28)
        Me.tsbInsertFeeder.ToolTipText = "Drag and Drop a New Feeder"
        '
        'tsbInsertLBSystem
        '
        Me.tsbInsertLBSystem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInsertLBSystem.Image = CType(resources.GetObject("tsbInsertLBSystem.Image"), System.Drawing.Image)
        Me.tsbInsertLBSystem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbInsertLBSystem.Name = "tsbInsertLBSystem"
        Me.tsbInsertLBSystem.Size = New System.Drawing.Size(54, 28)
        Me.tsbInsertLBSystem.ToolTipText = "Drag and Drop a Load Bus and Generator Bus System"
        '
        'tscDiagram
        '
        '
        'tscDiagram.ContentPanel
        '
        Me.tscDiagram.ContentPanel.Controls.Add(Me.gvDiagram)
        Me.tscDiagram.ContentPanel.Controls.Add(Me.ccdDeps)
        Me.tscDiagram.ContentPanel.Size = New System.Drawing.Size(837, 871)
        Me.tscDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tscDiagram.LeftToolStripPanel
        '
        Me.tscDiagram.LeftToolStripPanel.Controls.Add(Me.tsWaterNodes)
        Me.tscDiagram.LeftToolStripPanel.Controls.Add(Me.tsHighlights)
        Me.tscDiagram.Location = New System.Drawing.Point(0, 0)
        Me.tscDiagram.Name = "tscDiagram"
        Me.tscDiagram.Size = New System.Drawing.Size(893, 902)
        Me.tscDiagram.TabIndex = 6
        Me.tscDiagram.Text = "ToolStripContainer1"
        '
        'tscDiagram.TopToolStripPanel
        '
        Me.tscDiagram.TopToolStripPanel.Controls.Add(Me.tsMain)
        '
        'ccdDeps
        '
        CentralTabMinimumSize2.Width = 20
        CentralTabMinimumSize2.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdDeps.CentralTabMinimumSize = CentralTabMinimumSize2
        Me.ccdDeps.Controls.Add(Me.cdtDeps)
        Me.ccdDeps.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdDeps.Id = 2
        Me.ccdDeps.Location = New System.Drawing.Point(0, 671)
        Me.ccdDeps.Name = "ccdDeps"
        Me.ccdDeps.Size = New System.Drawing.Size(837, 200)
        '
        'cdtDeps
        '
        Me.cdtDeps.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtDeps.AutoHiding = True
        Me.cdtDeps.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtDeps.CanAutoHide = True
        Me.cdtDeps.CanMoveTabs = True
        Me.cdtDeps.Controls.Add(Me.cdtpDependencies)
        Me.cdtDeps.Controls.Add(Me.cdtpFindNodes)
        Me.cdtDeps.ImageList = Me.ilErrors
        Me.cdtDeps.Location = New System.Drawing.Point(0, 0)
        Me.cdtDeps.Name = "cdtDeps"
        Me.cdtDeps.SelectedIndex = 1
        Me.cdtDeps.ShowCaption = True
        Me.cdtDeps.Size = New System.Drawing.Size(843, 200)
        Me.cdtDeps.TabIndex = 0
        Me.cdtDeps.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Stretch
        Me.cdtDeps.TabsSpacing = 0
        Me.cdtDeps.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'cdtpDependencies
        '
        Me.cdtpDependencies.CaptionVisible = True
        Me.cdtpDependencies.Controls.Add(Me.ucDeps)
        Me.cdtpDependencies.Location = New System.Drawing.Point(0, 3)
        Me.cdtpDependencies.Name = "cdtpDependencies"
        Me.cdtpDependencies.Size = New System.Drawing.Size(840, 173)
        Me.cdtpDependencies.TabIndex = 0
        Me.cdtpDependencies.Text = "Dependencies"
        '
        'ucDeps
        '
        Me.ucDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucDeps.IsReadOnly = False
        Me.ucDeps.Location = New System.Drawing.Point(0, 24)
        Me.ucDeps.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.ucDeps.Name = "ucDeps"
        Me.ucDeps.NeedsErrorCheck = True
        Me.ucDeps.NeedsSaveCheck = True
        Me.ucDeps.NeedsTaskCheck = True
        Me.ucDeps.Site = Nothing
        Me.ucDeps.Size = New System.Drawing.Size(840, 149)
        Me.ucDeps.TabIndex = 0
        '
        'cdtpFindNodes
        '
        Me.cdtpFindNodes.CaptionVisible = True
        Me.cdtpFindNodes.Controls.Add(Me.ckbRTScroll)
        Me.cdtpFindNodes.Controls.Add(Me.ucNodeFinder)
        Me.cdtpFindNodes.Location = New System.Drawing.Point(0, 3)
        Me.cdtpFindNodes.Name = "cdtpFindNodes"
        Me.cdtpFindNodes.Size = New System.Drawing.Size(840, 173)
        Me.cdtpFindNodes.TabIndex = 1
        Me.cdtpFindNodes.Text = "Find Nodes"
        '
        'ckbRTScroll
        '
        Me.ckbRTScroll.AutoSize = True
        Me.ckbRTScroll.Checked = True
        Me.ckbRTScroll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbRTScroll.Location = New System.Drawing.Point(592, 106)
        Me.ckbRTScroll.Name = "ckbRTScroll"
        Me.ckbRTScroll.Size = New System.Drawing.Size(120, 19)
        Me.ckbRTScroll.TabIndex = 2
        Me.ckbRTScroll.Text = "Scroll Real Time"
        Me.ckbRTScroll.UseVisualStyleBackColor = True
        '
        'ucNodeFinder
        '
        Me.ucNodeFinder.AutoScroll = True
        Me.ucNodeFinder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucNodeFinder.Location = New System.Drawing.Point(0, 24)
        Me.ucNodeFinder.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ucNodeFinder.Name = "ucNodeFinder"
        Me.ucNodeFinder.Size = New System.Drawing.Size(840, 149)
        Me.ucNodeFinder.TabIndex = 0
        '
        'tsWaterNodes
        '
        Me.tsWaterNodes.BackColor = System.Drawing.Color.Azure
        Me.tsWaterNodes.Dock = System.Windows.Forms.DockStyle.None
        Me.tsWaterNodes.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsWaterNodes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslWater, Me.tsbHighlightWaterPumps, Me.tsbHighlightWaterTanks, Me.tsbHighlightWaterValves, Me.tsbHighlightWaterReservoirs, Me.tsbHighlightWaterJunctions, Me.ToolStripSeparator13, Me.tsbHighlightPipes, Me.ToolStripSeparator14})
        Me.tsWaterNodes.Location = New System.Drawing.Point(0, 691)
        Me.tsWaterNodes.Name = "tsWaterNodes"
        Me.tsWaterNodes.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsWaterNodes.Size = New System.Drawing.Size(56, 180)
        Me.tsWaterNodes.TabIndex = 5
        '
        'tslWater
        '
        Me.tslWater.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tslWater.Name = "tslWater"
        Me.tslWater.Size = New System.Drawing.Size(54, 20)
        Me.tslWater.Text = "Water"
        '
        'tsbHighlightWaterPumps
        '
        Me.tsbHighlightWaterPumps.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWaterPumps.CheckOnClick = True
        Me.tsbHighlightWaterPumps.DoubleClickEnabled = True
        Me.tsbHighlightWaterPumps.Image = CType(resources.GetObject("tsbHighlightWaterPumps.Image"), System.Drawing.Image)
        Me.tsbHighlightWaterPumps.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWaterPumps.Name = "tsbHighlightWaterPumps"
        Me.tsbHighlightWaterPumps.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWaterPumps.Text = "(0)"
        Me.tsbHighlightWaterPumps.ToolTipText = "Highlight All Water Pumps"
        '
        'tsbHighlightWaterTanks
        '
        Me.tsbHighlightWaterTanks.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWaterTanks.CheckOnClick = True
        Me.tsbHighlightWaterTanks.DoubleClickEnabled = True
        Me.tsbHighlightWaterTanks.Image = CType(resources.GetObject("tsbHighlightWaterTanks.Image"), System.Drawing.Image)
        Me.tsbHighlightWaterTanks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWaterTanks.Name = "tsbHighlightWaterTanks"
        Me.tsbHighlightWaterTanks.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWaterTanks.Text = "(0)"
        Me.tsbHighlightWaterTanks.ToolTipText = "Highlight All Water Tanks"
        '
        'tsbHighlightWaterValves
        '
        Me.tsbHighlightWaterValves.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWaterValves.CheckOnClick = True
        Me.tsbHighlightWaterValves.DoubleClickEnabled = True
        Me.tsbHighlightWaterValves.Image = CType(resources.GetObject("tsbHighlightWaterValves.Image"), System.Drawing.Image)
        Me.tsbHighlightWaterValves.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWaterValves.Name = "tsbHighlightWaterValves"
        Me.tsbHighlightWaterValves.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWaterValves.Text = "(0)"
        Me.tsbHighlightWaterValves.ToolTipText = "Highlight All Water Valves"
        '
        'tsbHighlightWaterReservoirs
        '
        Me.tsbHighlightWaterReservoirs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWaterReservoirs.CheckOnClick = True
        Me.tsbHighlightWaterReservoirs.DoubleClickEnabled = True
        Me.tsbHighlightWaterReservoirs.Image = CType(resources.GetObject("tsbHighlightWaterReservoirs.Image"), System.Drawing.Image)
        Me.tsbHighlightWaterReservoirs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWaterReservoirs.Name = "tsbHighlightWaterReservoirs"
        Me.tsbHighlightWaterReservoirs.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWaterReservoirs.Text = "(0)"
        Me.tsbHighlightWaterReservoirs.ToolTipText = "Highlight All Water Reservoirs"
        '
        'tsbHighlightWaterJunctions
        '
        Me.tsbHighlightWaterJunctions.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightWaterJunctions.CheckOnClick = True
        Me.tsbHighlightWaterJunctions.DoubleClickEnabled = True
        Me.tsbHighlightWaterJunctions.Image = CType(resources.GetObject("tsbHighlightWaterJunctions.Image"), System.Drawing.Image)
        Me.tsbHighlightWaterJunctions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHighlightWaterJunctions.Name = "tsbHighlightWaterJunctions"
        Me.tsbHighlightWaterJunctions.Size = New System.Drawing.Size(54, 28)
        Me.tsbHighlightWaterJunctions.Text = "(0)"
        Me.tsbHighlightWaterJunctions.ToolTipText = "Highlight All Water Junctions"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(54, 6)
        '
        'tsbHighlightPipes
        '
        Me.tsbHighlightPipes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tsbHighlightPipes.CheckOnClick = True
        Me.tsbHighlightPipes.DoubleClickEnabled = True
        Me.tsbHighlightPipes.Image = CType(resources.GetObject("tsbHighlightPipes.Image"), System.Drawing.Image)
        Me.tsbHighlightPipes.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbHighlightPipes.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbHighlightPipes.Name = "tsbHighlightPipes"
        Me.tsbHighlightPipes.Size = New System.Drawing.Size(54, 24)
        Me.tsbHighlightPipes.Text = "(0)"
        Me.tsbHighlightPipes.ToolTipText = "Highlight All Water Pipes"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(54, 6)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(90, 28)
        Me.ToolStripLabel1.Text = "Structures"
        '
        'cstHints
        '
        Me.cstHints.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cstHints.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cstHints.IsBalloon = True
        Me.cstHints.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ucDiagram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ContextMenuStrip = Me.cmsEditor
        Me.Controls.Add(Me.tscDiagram)
        Me.Controls.Add(Me.ccdControls)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucDiagram"
        Me.Size = New System.Drawing.Size(1168, 902)
        Me.cmsDiagram.ResumeLayout(False)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtOverview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtOverview.ResumeLayout(False)
        Me.cdtpOverview.ResumeLayout(False)
        CType(Me.cdtProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtProperties.ResumeLayout(False)
        Me.cdtpComplexOptions.ResumeLayout(False)
        Me.cdtpComplexOptions.PerformLayout()
        Me.cdtpProperties.ResumeLayout(False)
        Me.cdtpPaths.ResumeLayout(False)
        CType(Me.gridPaths, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSelectPath.ResumeLayout(False)
        CType(Me.PathBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpVariables.ResumeLayout(False)
        Me.cdtpVarSel.ResumeLayout(False)
        Me.cdtpPreDefLoads.ResumeLayout(False)
        Me.cdtpGroupBoxProps.ResumeLayout(False)
        Me.cdtpVoltageAreas.ResumeLayout(False)
        CType(Me.gridVoltageAreas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSelectVoltArea.ResumeLayout(False)
        CType(Me.VoltageAreaBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpSubGrids.ResumeLayout(False)
        CType(Me.gridSubGrids, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSelectSubGrid.ResumeLayout(False)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.tsHighlights.ResumeLayout(False)
        Me.tsHighlights.PerformLayout()
        Me.tscDiagram.ContentPanel.ResumeLayout(False)
        Me.tscDiagram.LeftToolStripPanel.ResumeLayout(False)
        Me.tscDiagram.LeftToolStripPanel.PerformLayout()
        Me.tscDiagram.TopToolStripPanel.ResumeLayout(False)
        Me.tscDiagram.TopToolStripPanel.PerformLayout()
        Me.tscDiagram.ResumeLayout(False)
        Me.tscDiagram.PerformLayout()
        CType(Me.ccdDeps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdDeps.ResumeLayout(False)
        CType(Me.cdtDeps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtDeps.ResumeLayout(False)
        Me.cdtpDependencies.ResumeLayout(False)
        Me.cdtpFindNodes.ResumeLayout(False)
        Me.cdtpFindNodes.PerformLayout()
        Me.tsWaterNodes.ResumeLayout(False)
        Me.tsWaterNodes.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
