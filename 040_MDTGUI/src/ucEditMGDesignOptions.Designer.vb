Imports C1.Win.C1FlexGrid

Partial Class ucEditMGDesignOptions
    Inherits MDTUserControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditMGDesignOptions))
        Dim CentralTabMinimumSize3 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize
        Dim CentralTabMinimumSize4 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize
        Me.cmsTransformers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownTrans = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsSwitches = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownSwitches = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsDTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownDTanks = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsDGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownDGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsNGGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownNGGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsSGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownSGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsWGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownWGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsBats = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownBats = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsUPSs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownUPSs = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsInverters = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownInverters = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsHGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownHGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsLines = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownLines = New System.Windows.Forms.ToolStripMenuItem
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.BusDesignOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MicrogridDesignOptionNodeInsertionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MicrogridDesignOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cscDesOpts = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridDesOpts = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspComps = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.ccdDef = New C1.Win.C1Command.C1CommandDock
        Me.cdtDes = New C1.Win.C1Command.C1DockingTab
        Me.cdtpLines = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl
        Me.cddcLineNodes = New C1.Win.C1Input.C1DropDownControl
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl
        Me.cddcLineSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridLines = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpTrans = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcTransSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridTransformers = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpSwitches = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcSwitchSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridSwitches = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpDTanks = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcDTankSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridDTanks = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpPTanks = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcPTankSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridPTanks = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PropaneTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cdtpNodes = New C1.Win.C1Command.C1DockingTabPage
        Me.gridNodes = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpBusOpts = New C1.Win.C1Command.C1DockingTabPage
        Me.cscBusOpts = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspBusOptAssets = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.ccdBusAssets = New C1.Win.C1Command.C1CommandDock
        Me.cdtBusAssets = New C1.Win.C1Command.C1DockingTab
        Me.cdtpDGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcDGenThermalLoad = New C1.Win.C1Input.C1DropDownControl
        Me.cddcDTanks = New C1.Win.C1Input.C1DropDownControl
        Me.cddcDGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridDGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpNGGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcNGGenThermalLoad = New C1.Win.C1Input.C1DropDownControl
        Me.cddcNGGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridNGGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpPGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcPTanks = New C1.Win.C1Input.C1DropDownControl
        Me.cddcPGenThermalLoad = New C1.Win.C1Input.C1DropDownControl
        Me.cddcPGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridPGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PropaneGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cdtpSGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcSResources = New C1.Win.C1Input.C1DropDownControl
        Me.cddcSGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridSGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpWGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcWResources = New C1.Win.C1Input.C1DropDownControl
        Me.cddcWGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridWGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpHGens = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcHResources = New C1.Win.C1Input.C1DropDownControl
        Me.cddcHGenSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridHGens = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpBats = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcBatSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridBats = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpUPSs = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcLoadSect = New C1.Win.C1Input.C1DropDownControl
        Me.cddcUPSSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridUPSs = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpInvs = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcInvSpecs = New C1.Win.C1Input.C1DropDownControl
        Me.gridInverters = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpLoads = New C1.Win.C1Command.C1DockingTabPage
        Me.gridLoadSects = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspBusOpts = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridBusOpts = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpThermLoads = New C1.Win.C1Command.C1DockingTabPage
        Me.gridThermLoads = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cdtpLineBreaks = New C1.Win.C1Command.C1DockingTabPage
        Me.cddcLine = New C1.Win.C1Input.C1DropDownControl
        Me.cddcBreakNodes = New C1.Win.C1Input.C1DropDownControl
        Me.gridNodeInserts = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsPGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownPGens = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsPTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownPTanks = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsTransformers.SuspendLayout()
        Me.cmsSwitches.SuspendLayout()
        Me.cmsDTanks.SuspendLayout()
        Me.cmsDGens.SuspendLayout()
        Me.cmsNGGens.SuspendLayout()
        Me.cmsSGens.SuspendLayout()
        Me.cmsWGens.SuspendLayout()
        Me.cmsBats.SuspendLayout()
        Me.cmsUPSs.SuspendLayout()
        Me.cmsInverters.SuspendLayout()
        Me.cmsHGens.SuspendLayout()
        Me.cmsLines.SuspendLayout()
        CType(Me.BusDesignOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MicrogridDesignOptionNodeInsertionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MicrogridDesignOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscDesOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscDesOpts.SuspendLayout()
        Me.cspOptions.SuspendLayout()
        CType(Me.gridDesOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspComps.SuspendLayout()
        CType(Me.ccdDef, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdDef.SuspendLayout()
        CType(Me.cdtDes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtDes.SuspendLayout()
        Me.cdtpLines.SuspendLayout()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcLineNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcLineSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpTrans.SuspendLayout()
        CType(Me.cddcTransSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridTransformers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpSwitches.SuspendLayout()
        CType(Me.cddcSwitchSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSwitches, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpDTanks.SuspendLayout()
        CType(Me.cddcDTankSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpPTanks.SuspendLayout()
        CType(Me.cddcPTankSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpNodes.SuspendLayout()
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpBusOpts.SuspendLayout()
        CType(Me.cscBusOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscBusOpts.SuspendLayout()
        Me.cspBusOptAssets.SuspendLayout()
        CType(Me.ccdBusAssets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBusAssets.SuspendLayout()
        CType(Me.cdtBusAssets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBusAssets.SuspendLayout()
        Me.cdtpDGens.SuspendLayout()
        CType(Me.cddcDGenThermalLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpNGGens.SuspendLayout()
        CType(Me.cddcNGGenThermalLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcNGGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridNGGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpPGens.SuspendLayout()
        CType(Me.cddcPTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcPGenThermalLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcPGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPGens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropaneGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpSGens.SuspendLayout()
        CType(Me.cddcSResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpWGens.SuspendLayout()
        CType(Me.cddcWResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcWGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridWGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpHGens.SuspendLayout()
        CType(Me.cddcHResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcHGenSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridHGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpBats.SuspendLayout()
        CType(Me.cddcBatSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridBats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpUPSs.SuspendLayout()
        CType(Me.cddcLoadSect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcUPSSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridUPSs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpInvs.SuspendLayout()
        CType(Me.cddcInvSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridInverters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpLoads.SuspendLayout()
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspBusOpts.SuspendLayout()
        CType(Me.gridBusOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpThermLoads.SuspendLayout()
        CType(Me.gridThermLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpLineBreaks.SuspendLayout()
        CType(Me.cddcLine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcBreakNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridNodeInserts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPGens.SuspendLayout()
        Me.cmsPTanks.SuspendLayout()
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
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images11"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images12"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images13"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images14"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images15"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images16"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images17"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images18"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images19"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images20"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images21"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images22"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images23"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images24"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images25"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images26"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images27"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images28"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images29"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images30"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images31"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images32"), System.Drawing.Image)))
        '
        'cmsTransformers
        '
        Me.cmsTransformers.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsTransformers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownTrans})
        Me.cmsTransformers.Name = "cmsLines"
        Me.cmsTransformers.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownTrans
        '
        Me.cmsItemCopyDownTrans.Name = "cmsItemCopyDownTrans"
        Me.cmsItemCopyDownTrans.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownTrans.Text = "Copy Down"
        '
        'cmsSwitches
        '
        Me.cmsSwitches.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSwitches.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownSwitches})
        Me.cmsSwitches.Name = "cmsLines"
        Me.cmsSwitches.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownSwitches
        '
        Me.cmsItemCopyDownSwitches.Name = "cmsItemCopyDownSwitches"
        Me.cmsItemCopyDownSwitches.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownSwitches.Text = "Copy Down"
        '
        'cmsDTanks
        '
        Me.cmsDTanks.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsDTanks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownDTanks})
        Me.cmsDTanks.Name = "cmsLines"
        Me.cmsDTanks.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownDTanks
        '
        Me.cmsItemCopyDownDTanks.Name = "cmsItemCopyDownDTanks"
        Me.cmsItemCopyDownDTanks.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownDTanks.Text = "Copy Down"
        '
        'cmsDGens
        '
        Me.cmsDGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsDGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownDGens})
        Me.cmsDGens.Name = "cmsLines"
        Me.cmsDGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownDGens
        '
        Me.cmsItemCopyDownDGens.Name = "cmsItemCopyDownDGens"
        Me.cmsItemCopyDownDGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownDGens.Text = "Copy Down"
        '
        'cmsNGGens
        '
        Me.cmsNGGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsNGGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownNGGens})
        Me.cmsNGGens.Name = "cmsLines"
        Me.cmsNGGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownNGGens
        '
        Me.cmsItemCopyDownNGGens.Name = "cmsItemCopyDownNGGens"
        Me.cmsItemCopyDownNGGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownNGGens.Text = "Copy Down"
        '
        'cmsSGens
        '
        Me.cmsSGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownSGens})
        Me.cmsSGens.Name = "cmsLines"
        Me.cmsSGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownSGens
        '
        Me.cmsItemCopyDownSGens.Name = "cmsItemCopyDownSGens"
        Me.cmsItemCopyDownSGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownSGens.Text = "Copy Down"
        '
        'cmsWGens
        '
        Me.cmsWGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsWGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownWGens})
        Me.cmsWGens.Name = "cmsLines"
        Me.cmsWGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownWGens
        '
        Me.cmsItemCopyDownWGens.Name = "cmsItemCopyDownWGens"
        Me.cmsItemCopyDownWGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownWGens.Text = "Copy Down"
        '
        'cmsBats
        '
        Me.cmsBats.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsBats.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownBats})
        Me.cmsBats.Name = "cmsLines"
        Me.cmsBats.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownBats
        '
        Me.cmsItemCopyDownBats.Name = "cmsItemCopyDownBats"
        Me.cmsItemCopyDownBats.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownBats.Text = "Copy Down"
        '
        'cmsUPSs
        '
        Me.cmsUPSs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsUPSs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownUPSs})
        Me.cmsUPSs.Name = "cmsLines"
        Me.cmsUPSs.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownUPSs
        '
        Me.cmsItemCopyDownUPSs.Name = "cmsItemCopyDownUPSs"
        Me.cmsItemCopyDownUPSs.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownUPSs.Text = "Copy Down"
        '
        'cmsInverters
        '
        Me.cmsInverters.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsInverters.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownInverters})
        Me.cmsInverters.Name = "cmsLines"
        Me.cmsInverters.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownInverters
        '
        Me.cmsItemCopyDownInverters.Name = "cmsItemCopyDownInverters"
        Me.cmsItemCopyDownInverters.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownInverters.Text = "Copy Down"
        '
        'cmsHGens
        '
        Me.cmsHGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsHGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownHGens})
        Me.cmsHGens.Name = "cmsLines"
        Me.cmsHGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownHGens
        '
        Me.cmsItemCopyDownHGens.Name = "cmsItemCopyDownHGens"
        Me.cmsItemCopyDownHGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownHGens.Text = "Copy Down"
        '
        'cmsLines
        '
        Me.cmsLines.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsLines.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownLines})
        Me.cmsLines.Name = "cmsLines"
        Me.cmsLines.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownLines
        '
        Me.cmsItemCopyDownLines.Name = "cmsItemCopyDownLines"
        Me.cmsItemCopyDownLines.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownLines.Text = "Copy Down"
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'BusDesignOptionBindingSource
        '
        Me.BusDesignOptionBindingSource.DataSource = GetType(BusDesignOption)
        '
        'MicrogridDesignOptionNodeInsertionBindingSource
        '
        Me.MicrogridDesignOptionNodeInsertionBindingSource.DataSource = GetType(MicrogridDesignOptionNodeInsertion)
        '
        'MicrogridDesignOptionBindingSource
        '
        Me.MicrogridDesignOptionBindingSource.DataSource = GetType(MicrogridDesignOption)
        '
        'cscDesOpts
        '
        Me.cscDesOpts.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscDesOpts.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscDesOpts.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscDesOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscDesOpts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscDesOpts.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscDesOpts.Location = New System.Drawing.Point(0, 0)
        Me.cscDesOpts.Name = "cscDesOpts"
        Me.cscDesOpts.Panels.Add(Me.cspOptions)
        Me.cscDesOpts.Panels.Add(Me.cspComps)
        Me.cscDesOpts.Size = New System.Drawing.Size(1106, 773)
        Me.cscDesOpts.TabIndex = 12
        '
        'cspOptions
        '
        Me.cspOptions.Controls.Add(Me.gridDesOpts)
        Me.cspOptions.Height = 186
        Me.cspOptions.Location = New System.Drawing.Point(0, 21)
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(1106, 165)
        Me.cspOptions.SizeRatio = 24.25
        Me.cspOptions.TabIndex = 1
        Me.cspOptions.Text = "Design Options"
        Me.cspOptions.Width = 1106
        '
        'gridDesOpts
        '
        Me.gridDesOpts.AllowAddNew = True
        Me.gridDesOpts.AllowDelete = True
        Me.gridDesOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridDesOpts.AllowFiltering = True
        Me.gridDesOpts.AutoClipboard = True
        Me.gridDesOpts.AutoGenerateColumns = False
        Me.gridDesOpts.ColumnInfo = resources.GetString("gridDesOpts.ColumnInfo")
        Me.gridDesOpts.DataSource = Me.MicrogridDesignOptionBindingSource
        Me.gridDesOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDesOpts.ExtendLastCol = True
        Me.gridDesOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridDesOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDesOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridDesOpts.Name = "gridDesOpts"
        Me.gridDesOpts.NewRowWatermark = "double-click or type to add new"
        Me.gridDesOpts.Rows.Count = 1
        Me.gridDesOpts.Rows.DefaultSize = 19
        Me.gridDesOpts.Size = New System.Drawing.Size(1106, 165)
        Me.gridDesOpts.StyleInfo = resources.GetString("gridDesOpts.StyleInfo")
        Me.gridDesOpts.TabIndex = 4
        Me.gridDesOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cspComps
        '
        Me.cspComps.Collapsible = True
        Me.cspComps.Controls.Add(Me.ccdDef)
        Me.cspComps.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspComps.Height = 583
        Me.cspComps.Location = New System.Drawing.Point(0, 211)
        Me.cspComps.Name = "cspComps"
        Me.cspComps.Size = New System.Drawing.Size(1106, 562)
        Me.cspComps.TabIndex = 0
        Me.cspComps.Text = "Definition"
        Me.cspComps.Width = 1106
        '
        'ccdDef
        '
        CentralTabMinimumSize3.Width = 20
        CentralTabMinimumSize3.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdDef.CentralTabMinimumSize = CentralTabMinimumSize3
        Me.ccdDef.Controls.Add(Me.cdtDes)
        Me.ccdDef.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdDef.Id = 1
        Me.ccdDef.Location = New System.Drawing.Point(0, 0)
        Me.ccdDef.Name = "ccdDef"
        Me.ccdDef.Size = New System.Drawing.Size(1106, 562)
        '
        'cdtDes
        '
        Me.cdtDes.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtDes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtDes.Controls.Add(Me.cdtpLines)
        Me.cdtDes.Controls.Add(Me.cdtpTrans)
        Me.cdtDes.Controls.Add(Me.cdtpSwitches)
        Me.cdtDes.Controls.Add(Me.cdtpDTanks)
        Me.cdtDes.Controls.Add(Me.cdtpPTanks)
        Me.cdtDes.Controls.Add(Me.cdtpNodes)
        Me.cdtDes.Controls.Add(Me.cdtpBusOpts)
        Me.cdtDes.Controls.Add(Me.cdtpThermLoads)
        Me.cdtDes.Controls.Add(Me.cdtpLineBreaks)
        Me.cdtDes.ImageList = Me.ilErrors
        Me.cdtDes.Location = New System.Drawing.Point(0, 0)
        Me.cdtDes.Name = "cdtDes"
        Me.cdtDes.ShowCaption = True
        Me.cdtDes.Size = New System.Drawing.Size(1106, 562)
        Me.cdtDes.TabIndex = 0
        Me.cdtDes.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FillToEnd
        Me.cdtDes.TabsSpacing = 0
        Me.cdtDes.TabStyle = C1.Win.C1Command.TabStyleEnum.Classic
        Me.cdtDes.TabTextAlignment = System.Drawing.StringAlignment.Near
        Me.cdtDes.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cdtDes.VisualStyleBase = C1.Win.C1Command.VisualStyle.Classic
        '
        'cdtpLines
        '
        Me.cdtpLines.CaptionVisible = True
        Me.cdtpLines.Controls.Add(Me.cddcFragCurves)
        Me.cdtpLines.Controls.Add(Me.cddcLineNodes)
        Me.cdtpLines.Controls.Add(Me.cddcFailModes)
        Me.cdtpLines.Controls.Add(Me.cddcLineSpecs)
        Me.cdtpLines.Controls.Add(Me.gridLines)
        Me.cdtpLines.Location = New System.Drawing.Point(0, 0)
        Me.cdtpLines.Name = "cdtpLines"
        Me.cdtpLines.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpLines.TabIndex = 2
        Me.cdtpLines.Text = "Lines"
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(529, 47)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(88, 20)
        Me.cddcFragCurves.TabIndex = 11
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcLineNodes
        '
        Me.cddcLineNodes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLineNodes.Location = New System.Drawing.Point(245, 47)
        Me.cddcLineNodes.Name = "cddcLineNodes"
        Me.cddcLineNodes.Size = New System.Drawing.Size(88, 20)
        Me.cddcLineNodes.TabIndex = 10
        Me.cddcLineNodes.Tag = Nothing
        Me.cddcLineNodes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(419, 47)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(88, 20)
        Me.cddcFailModes.TabIndex = 9
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcLineSpecs
        '
        Me.cddcLineSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLineSpecs.Location = New System.Drawing.Point(647, 47)
        Me.cddcLineSpecs.Name = "cddcLineSpecs"
        Me.cddcLineSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcLineSpecs.TabIndex = 8
        Me.cddcLineSpecs.Tag = Nothing
        Me.cddcLineSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridLines
        '
        Me.gridLines.AllowAddNew = True
        Me.gridLines.AllowDelete = True
        Me.gridLines.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridLines.AllowFiltering = True
        Me.gridLines.AutoGenerateColumns = False
        Me.gridLines.ColumnInfo = resources.GetString("gridLines.ColumnInfo")
        Me.gridLines.ContextMenuStrip = Me.cmsLines
        Me.gridLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLines.ExtendLastCol = True
        Me.gridLines.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLines.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLines.Location = New System.Drawing.Point(0, 24)
        Me.gridLines.Name = "gridLines"
        Me.gridLines.NewRowWatermark = "double-click or type to add new"
        Me.gridLines.Rows.Count = 1
        Me.gridLines.Rows.DefaultSize = 19
        Me.gridLines.Size = New System.Drawing.Size(1106, 514)
        Me.gridLines.StyleInfo = resources.GetString("gridLines.StyleInfo")
        Me.gridLines.TabIndex = 5
        '
        'cdtpTrans
        '
        Me.cdtpTrans.CaptionVisible = True
        Me.cdtpTrans.Controls.Add(Me.cddcTransSpecs)
        Me.cdtpTrans.Controls.Add(Me.gridTransformers)
        Me.cdtpTrans.Location = New System.Drawing.Point(0, 0)
        Me.cdtpTrans.Name = "cdtpTrans"
        Me.cdtpTrans.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpTrans.TabIndex = 1
        Me.cdtpTrans.Text = "Transformers"
        '
        'cddcTransSpecs
        '
        Me.cddcTransSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTransSpecs.Location = New System.Drawing.Point(362, 43)
        Me.cddcTransSpecs.Name = "cddcTransSpecs"
        Me.cddcTransSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcTransSpecs.TabIndex = 10
        Me.cddcTransSpecs.Tag = Nothing
        Me.cddcTransSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridTransformers
        '
        Me.gridTransformers.AllowAddNew = True
        Me.gridTransformers.AllowDelete = True
        Me.gridTransformers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTransformers.AllowFiltering = True
        Me.gridTransformers.AutoClipboard = True
        Me.gridTransformers.AutoGenerateColumns = False
        Me.gridTransformers.ColumnInfo = resources.GetString("gridTransformers.ColumnInfo")
        Me.gridTransformers.ContextMenuStrip = Me.cmsTransformers
        Me.gridTransformers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTransformers.ExtendLastCol = True
        Me.gridTransformers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTransformers.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTransformers.Location = New System.Drawing.Point(0, 24)
        Me.gridTransformers.Name = "gridTransformers"
        Me.gridTransformers.NewRowWatermark = "double-click or type to add new"
        Me.gridTransformers.Rows.Count = 1
        Me.gridTransformers.Rows.DefaultSize = 19
        Me.gridTransformers.Size = New System.Drawing.Size(1106, 514)
        Me.gridTransformers.StyleInfo = resources.GetString("gridTransformers.StyleInfo")
        Me.gridTransformers.TabIndex = 5
        '
        'cdtpSwitches
        '
        Me.cdtpSwitches.CaptionVisible = True
        Me.cdtpSwitches.Controls.Add(Me.cddcSwitchSpecs)
        Me.cdtpSwitches.Controls.Add(Me.gridSwitches)
        Me.cdtpSwitches.Location = New System.Drawing.Point(0, 0)
        Me.cdtpSwitches.Name = "cdtpSwitches"
        Me.cdtpSwitches.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpSwitches.TabIndex = 5
        Me.cdtpSwitches.Text = "Switches"
        '
        'cddcSwitchSpecs
        '
        Me.cddcSwitchSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSwitchSpecs.Location = New System.Drawing.Point(498, 44)
        Me.cddcSwitchSpecs.Name = "cddcSwitchSpecs"
        Me.cddcSwitchSpecs.Size = New System.Drawing.Size(135, 20)
        Me.cddcSwitchSpecs.TabIndex = 11
        Me.cddcSwitchSpecs.Tag = Nothing
        Me.cddcSwitchSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridSwitches
        '
        Me.gridSwitches.AllowAddNew = True
        Me.gridSwitches.AllowDelete = True
        Me.gridSwitches.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSwitches.AllowFiltering = True
        Me.gridSwitches.AutoClipboard = True
        Me.gridSwitches.AutoGenerateColumns = False
        Me.gridSwitches.ColumnInfo = resources.GetString("gridSwitches.ColumnInfo")
        Me.gridSwitches.ContextMenuStrip = Me.cmsSwitches
        Me.gridSwitches.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSwitches.ExtendLastCol = True
        Me.gridSwitches.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSwitches.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSwitches.Location = New System.Drawing.Point(0, 24)
        Me.gridSwitches.Name = "gridSwitches"
        Me.gridSwitches.NewRowWatermark = "double-click or type to add new"
        Me.gridSwitches.Rows.Count = 1
        Me.gridSwitches.Rows.DefaultSize = 19
        Me.gridSwitches.Size = New System.Drawing.Size(1106, 514)
        Me.gridSwitches.StyleInfo = resources.GetString("gridSwitches.StyleInfo")
        Me.gridSwitches.TabIndex = 8
        '
        'cdtpDTanks
        '
        Me.cdtpDTanks.CaptionVisible = True
        Me.cdtpDTanks.Controls.Add(Me.cddcDTankSpecs)
        Me.cdtpDTanks.Controls.Add(Me.gridDTanks)
        Me.cdtpDTanks.Location = New System.Drawing.Point(0, 0)
        Me.cdtpDTanks.Name = "cdtpDTanks"
        Me.cdtpDTanks.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpDTanks.TabIndex = 6
        Me.cdtpDTanks.Text = "Diesel Tanks"
        '
        'cddcDTankSpecs
        '
        Me.cddcDTankSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDTankSpecs.Location = New System.Drawing.Point(458, 51)
        Me.cddcDTankSpecs.Name = "cddcDTankSpecs"
        Me.cddcDTankSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcDTankSpecs.TabIndex = 8
        Me.cddcDTankSpecs.Tag = Nothing
        Me.cddcDTankSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridDTanks
        '
        Me.gridDTanks.AllowAddNew = True
        Me.gridDTanks.AllowDelete = True
        Me.gridDTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridDTanks.AllowFiltering = True
        Me.gridDTanks.AutoGenerateColumns = False
        Me.gridDTanks.ColumnInfo = resources.GetString("gridDTanks.ColumnInfo")
        Me.gridDTanks.ContextMenuStrip = Me.cmsDTanks
        Me.gridDTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDTanks.ExtendLastCol = True
        Me.gridDTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDTanks.Location = New System.Drawing.Point(0, 24)
        Me.gridDTanks.Name = "gridDTanks"
        Me.gridDTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridDTanks.Rows.Count = 1
        Me.gridDTanks.Rows.DefaultSize = 19
        Me.gridDTanks.Size = New System.Drawing.Size(1106, 514)
        Me.gridDTanks.TabIndex = 7
        '
        'cdtpPTanks
        '
        Me.cdtpPTanks.CaptionVisible = True
        Me.cdtpPTanks.Controls.Add(Me.cddcPTankSpecs)
        Me.cdtpPTanks.Controls.Add(Me.gridPTanks)
        Me.cdtpPTanks.Location = New System.Drawing.Point(0, 0)
        Me.cdtpPTanks.Name = "cdtpPTanks"
        Me.cdtpPTanks.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpPTanks.TabIndex = 8
        Me.cdtpPTanks.Text = "Propane Tanks"
        '
        'cddcPTankSpecs
        '
        Me.cddcPTankSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPTankSpecs.Location = New System.Drawing.Point(453, 54)
        Me.cddcPTankSpecs.Name = "cddcPTankSpecs"
        Me.cddcPTankSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcPTankSpecs.TabIndex = 10
        Me.cddcPTankSpecs.Tag = Nothing
        Me.cddcPTankSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridPTanks
        '
        Me.gridPTanks.AllowAddNew = True
        Me.gridPTanks.AllowDelete = True
        Me.gridPTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPTanks.AllowFiltering = True
        Me.gridPTanks.AutoGenerateColumns = False
        Me.gridPTanks.ColumnInfo = resources.GetString("gridPTanks.ColumnInfo")
        Me.gridPTanks.ContextMenuStrip = Me.cmsDTanks
        Me.gridPTanks.DataSource = Me.PropaneTankBindingSource
        Me.gridPTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPTanks.ExtendLastCol = True
        Me.gridPTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPTanks.Location = New System.Drawing.Point(0, 24)
        Me.gridPTanks.Name = "gridPTanks"
        Me.gridPTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridPTanks.Rows.Count = 1
        Me.gridPTanks.Rows.DefaultSize = 19
        Me.gridPTanks.Size = New System.Drawing.Size(1106, 514)
        Me.gridPTanks.TabIndex = 9
        '
        'PropaneTankBindingSource
        '
        Me.PropaneTankBindingSource.DataSource = GetType(PropaneTank)
        '
        'cdtpNodes
        '
        Me.cdtpNodes.CaptionVisible = True
        Me.cdtpNodes.Controls.Add(Me.gridNodes)
        Me.cdtpNodes.Location = New System.Drawing.Point(0, 0)
        Me.cdtpNodes.Name = "cdtpNodes"
        Me.cdtpNodes.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpNodes.TabIndex = 3
        Me.cdtpNodes.Text = "Nodes"
        '
        'gridNodes
        '
        Me.gridNodes.AllowAddNew = True
        Me.gridNodes.AllowDelete = True
        Me.gridNodes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNodes.AllowFiltering = True
        Me.gridNodes.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridNodes.AutoClipboard = True
        Me.gridNodes.AutoGenerateColumns = False
        Me.gridNodes.ColumnInfo = resources.GetString("gridNodes.ColumnInfo")
        Me.gridNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNodes.ExtendLastCol = True
        Me.gridNodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNodes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNodes.Location = New System.Drawing.Point(0, 24)
        Me.gridNodes.Name = "gridNodes"
        Me.gridNodes.NewRowWatermark = "double-click or type to add new"
        Me.gridNodes.Rows.Count = 2
        Me.gridNodes.Rows.DefaultSize = 19
        Me.gridNodes.Rows.Fixed = 2
        Me.gridNodes.Size = New System.Drawing.Size(1106, 514)
        Me.gridNodes.StyleInfo = resources.GetString("gridNodes.StyleInfo")
        Me.gridNodes.TabIndex = 1
        '
        'cdtpBusOpts
        '
        Me.cdtpBusOpts.CaptionVisible = True
        Me.cdtpBusOpts.Controls.Add(Me.cscBusOpts)
        Me.cdtpBusOpts.Location = New System.Drawing.Point(0, 0)
        Me.cdtpBusOpts.Name = "cdtpBusOpts"
        Me.cdtpBusOpts.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpBusOpts.TabIndex = 0
        Me.cdtpBusOpts.Text = "Bus Options"
        '
        'cscBusOpts
        '
        Me.cscBusOpts.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscBusOpts.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscBusOpts.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscBusOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscBusOpts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscBusOpts.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscBusOpts.Location = New System.Drawing.Point(0, 24)
        Me.cscBusOpts.Name = "cscBusOpts"
        Me.cscBusOpts.Panels.Add(Me.cspBusOptAssets)
        Me.cscBusOpts.Panels.Add(Me.cspBusOpts)
        Me.cscBusOpts.Size = New System.Drawing.Size(1106, 514)
        Me.cscBusOpts.TabIndex = 12
        '
        'cspBusOptAssets
        '
        Me.cspBusOptAssets.Collapsible = True
        Me.cspBusOptAssets.Controls.Add(Me.ccdBusAssets)
        Me.cspBusOptAssets.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspBusOptAssets.Height = 304
        Me.cspBusOptAssets.Location = New System.Drawing.Point(0, 238)
        Me.cspBusOptAssets.Name = "cspBusOptAssets"
        Me.cspBusOptAssets.Size = New System.Drawing.Size(1106, 276)
        Me.cspBusOptAssets.SizeRatio = 59.665
        Me.cspBusOptAssets.TabIndex = 0
        Me.cspBusOptAssets.Text = "Definition"
        Me.cspBusOptAssets.Width = 1106
        '
        'ccdBusAssets
        '
        CentralTabMinimumSize4.Width = 20
        CentralTabMinimumSize4.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdBusAssets.CentralTabMinimumSize = CentralTabMinimumSize4
        Me.ccdBusAssets.Controls.Add(Me.cdtBusAssets)
        Me.ccdBusAssets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdBusAssets.Id = 3
        Me.ccdBusAssets.Location = New System.Drawing.Point(0, 0)
        Me.ccdBusAssets.Name = "ccdBusAssets"
        Me.ccdBusAssets.Size = New System.Drawing.Size(1106, 276)
        '
        'cdtBusAssets
        '
        Me.cdtBusAssets.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtBusAssets.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtBusAssets.Controls.Add(Me.cdtpDGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpNGGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpPGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpSGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpWGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpHGens)
        Me.cdtBusAssets.Controls.Add(Me.cdtpBats)
        Me.cdtBusAssets.Controls.Add(Me.cdtpUPSs)
        Me.cdtBusAssets.Controls.Add(Me.cdtpInvs)
        Me.cdtBusAssets.Controls.Add(Me.cdtpLoads)
        Me.cdtBusAssets.ImageList = Me.ilErrors
        Me.cdtBusAssets.Location = New System.Drawing.Point(0, 0)
        Me.cdtBusAssets.Name = "cdtBusAssets"
        Me.cdtBusAssets.ShowCaption = True
        Me.cdtBusAssets.Size = New System.Drawing.Size(1106, 276)
        Me.cdtBusAssets.TabIndex = 0
        Me.cdtBusAssets.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FillToEnd
        Me.cdtBusAssets.TabsSpacing = 0
        Me.cdtBusAssets.TabStyle = C1.Win.C1Command.TabStyleEnum.Classic
        Me.cdtBusAssets.TabTextAlignment = System.Drawing.StringAlignment.Near
        Me.cdtBusAssets.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cdtBusAssets.VisualStyleBase = C1.Win.C1Command.VisualStyle.Classic
        '
        'cdtpDGens
        '
        Me.cdtpDGens.CaptionVisible = True
        Me.cdtpDGens.Controls.Add(Me.cddcDGenThermalLoad)
        Me.cdtpDGens.Controls.Add(Me.cddcDTanks)
        Me.cdtpDGens.Controls.Add(Me.cddcDGenSpecs)
        Me.cdtpDGens.Controls.Add(Me.gridDGens)
        Me.cdtpDGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpDGens.Name = "cdtpDGens"
        Me.cdtpDGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpDGens.TabIndex = 0
        Me.cdtpDGens.Text = "Diesel Generators"
        '
        'cddcDGenThermalLoad
        '
        Me.cddcDGenThermalLoad.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDGenThermalLoad.Location = New System.Drawing.Point(762, 48)
        Me.cddcDGenThermalLoad.Name = "cddcDGenThermalLoad"
        Me.cddcDGenThermalLoad.Size = New System.Drawing.Size(91, 20)
        Me.cddcDGenThermalLoad.TabIndex = 12
        Me.cddcDGenThermalLoad.Tag = Nothing
        Me.cddcDGenThermalLoad.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcDTanks
        '
        Me.cddcDTanks.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDTanks.Location = New System.Drawing.Point(859, 48)
        Me.cddcDTanks.Name = "cddcDTanks"
        Me.cddcDTanks.Size = New System.Drawing.Size(92, 20)
        Me.cddcDTanks.TabIndex = 11
        Me.cddcDTanks.Tag = Nothing
        Me.cddcDTanks.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcDGenSpecs
        '
        Me.cddcDGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDGenSpecs.Location = New System.Drawing.Point(363, 48)
        Me.cddcDGenSpecs.Name = "cddcDGenSpecs"
        Me.cddcDGenSpecs.Size = New System.Drawing.Size(133, 20)
        Me.cddcDGenSpecs.TabIndex = 10
        Me.cddcDGenSpecs.Tag = Nothing
        Me.cddcDGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridDGens
        '
        Me.gridDGens.AllowAddNew = True
        Me.gridDGens.AllowDelete = True
        Me.gridDGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridDGens.AllowFiltering = True
        Me.gridDGens.AutoClipboard = True
        Me.gridDGens.AutoGenerateColumns = False
        Me.gridDGens.ColumnInfo = resources.GetString("gridDGens.ColumnInfo")
        Me.gridDGens.ContextMenuStrip = Me.cmsDGens
        Me.gridDGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDGens.ExtendLastCol = True
        Me.gridDGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDGens.Location = New System.Drawing.Point(0, 24)
        Me.gridDGens.Name = "gridDGens"
        Me.gridDGens.NewRowWatermark = "double-click or type to add new"
        Me.gridDGens.Rows.Count = 1
        Me.gridDGens.Rows.DefaultSize = 19
        Me.gridDGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridDGens.TabIndex = 9
        '
        'cdtpNGGens
        '
        Me.cdtpNGGens.CaptionVisible = True
        Me.cdtpNGGens.Controls.Add(Me.cddcNGGenThermalLoad)
        Me.cdtpNGGens.Controls.Add(Me.cddcNGGenSpecs)
        Me.cdtpNGGens.Controls.Add(Me.gridNGGens)
        Me.cdtpNGGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpNGGens.Name = "cdtpNGGens"
        Me.cdtpNGGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpNGGens.TabIndex = 1
        Me.cdtpNGGens.Text = "Natural Gas Generators"
        '
        'cddcNGGenThermalLoad
        '
        Me.cddcNGGenThermalLoad.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcNGGenThermalLoad.Location = New System.Drawing.Point(763, 45)
        Me.cddcNGGenThermalLoad.Name = "cddcNGGenThermalLoad"
        Me.cddcNGGenThermalLoad.Size = New System.Drawing.Size(91, 20)
        Me.cddcNGGenThermalLoad.TabIndex = 13
        Me.cddcNGGenThermalLoad.Tag = Nothing
        Me.cddcNGGenThermalLoad.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcNGGenSpecs
        '
        Me.cddcNGGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcNGGenSpecs.Location = New System.Drawing.Point(363, 45)
        Me.cddcNGGenSpecs.Name = "cddcNGGenSpecs"
        Me.cddcNGGenSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcNGGenSpecs.TabIndex = 7
        Me.cddcNGGenSpecs.Tag = Nothing
        Me.cddcNGGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridNGGens
        '
        Me.gridNGGens.AllowAddNew = True
        Me.gridNGGens.AllowDelete = True
        Me.gridNGGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNGGens.AllowFiltering = True
        Me.gridNGGens.AutoClipboard = True
        Me.gridNGGens.AutoGenerateColumns = False
        Me.gridNGGens.ColumnInfo = resources.GetString("gridNGGens.ColumnInfo")
        Me.gridNGGens.ContextMenuStrip = Me.cmsNGGens
        Me.gridNGGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNGGens.ExtendLastCol = True
        Me.gridNGGens.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNGGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNGGens.Location = New System.Drawing.Point(0, 24)
        Me.gridNGGens.Name = "gridNGGens"
        Me.gridNGGens.NewRowWatermark = "double-click or type to add new"
        Me.gridNGGens.Rows.Count = 1
        Me.gridNGGens.Rows.DefaultSize = 19
        Me.gridNGGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridNGGens.StyleInfo = resources.GetString("gridNGGens.StyleInfo")
        Me.gridNGGens.TabIndex = 6
        '
        'cdtpPGens
        '
        Me.cdtpPGens.CaptionVisible = True
        Me.cdtpPGens.Controls.Add(Me.cddcPTanks)
        Me.cdtpPGens.Controls.Add(Me.cddcPGenThermalLoad)
        Me.cdtpPGens.Controls.Add(Me.cddcPGenSpecs)
        Me.cdtpPGens.Controls.Add(Me.gridPGens)
        Me.cdtpPGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpPGens.Name = "cdtpPGens"
        Me.cdtpPGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpPGens.TabIndex = 9
        Me.cdtpPGens.Text = "Propane Generators"
        '
        'cddcPTanks
        '
        Me.cddcPTanks.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPTanks.Location = New System.Drawing.Point(762, 52)
        Me.cddcPTanks.Name = "cddcPTanks"
        Me.cddcPTanks.Size = New System.Drawing.Size(91, 20)
        Me.cddcPTanks.TabIndex = 16
        Me.cddcPTanks.Tag = Nothing
        Me.cddcPTanks.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcPGenThermalLoad
        '
        Me.cddcPGenThermalLoad.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPGenThermalLoad.Location = New System.Drawing.Point(859, 52)
        Me.cddcPGenThermalLoad.Name = "cddcPGenThermalLoad"
        Me.cddcPGenThermalLoad.Size = New System.Drawing.Size(92, 20)
        Me.cddcPGenThermalLoad.TabIndex = 15
        Me.cddcPGenThermalLoad.Tag = Nothing
        Me.cddcPGenThermalLoad.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcPGenSpecs
        '
        Me.cddcPGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPGenSpecs.Location = New System.Drawing.Point(362, 52)
        Me.cddcPGenSpecs.Name = "cddcPGenSpecs"
        Me.cddcPGenSpecs.Size = New System.Drawing.Size(133, 20)
        Me.cddcPGenSpecs.TabIndex = 14
        Me.cddcPGenSpecs.Tag = Nothing
        Me.cddcPGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridPGens
        '
        Me.gridPGens.AllowAddNew = True
        Me.gridPGens.AllowDelete = True
        Me.gridPGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPGens.AllowFiltering = True
        Me.gridPGens.AutoClipboard = True
        Me.gridPGens.AutoGenerateColumns = False
        Me.gridPGens.ColumnInfo = resources.GetString("gridPGens.ColumnInfo")
        Me.gridPGens.ContextMenuStrip = Me.cmsDGens
        Me.gridPGens.DataSource = Me.PropaneGeneratorBindingSource
        Me.gridPGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPGens.ExtendLastCol = True
        Me.gridPGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPGens.Location = New System.Drawing.Point(0, 24)
        Me.gridPGens.Name = "gridPGens"
        Me.gridPGens.NewRowWatermark = "double-click or type to add new"
        Me.gridPGens.Rows.Count = 1
        Me.gridPGens.Rows.DefaultSize = 19
        Me.gridPGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridPGens.TabIndex = 13
        '
        'PropaneGeneratorBindingSource
        '
        Me.PropaneGeneratorBindingSource.DataSource = GetType(PropaneGenerator)
        '
        'cdtpSGens
        '
        Me.cdtpSGens.CaptionVisible = True
        Me.cdtpSGens.Controls.Add(Me.cddcSResources)
        Me.cdtpSGens.Controls.Add(Me.cddcSGenSpecs)
        Me.cdtpSGens.Controls.Add(Me.gridSGens)
        Me.cdtpSGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpSGens.Name = "cdtpSGens"
        Me.cdtpSGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpSGens.TabIndex = 3
        Me.cdtpSGens.Text = "Solar Generators"
        '
        'cddcSResources
        '
        Me.cddcSResources.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSResources.Location = New System.Drawing.Point(739, 45)
        Me.cddcSResources.Name = "cddcSResources"
        Me.cddcSResources.Size = New System.Drawing.Size(88, 20)
        Me.cddcSResources.TabIndex = 10
        Me.cddcSResources.Tag = Nothing
        Me.cddcSResources.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSGenSpecs
        '
        Me.cddcSGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSGenSpecs.Location = New System.Drawing.Point(364, 45)
        Me.cddcSGenSpecs.Name = "cddcSGenSpecs"
        Me.cddcSGenSpecs.Size = New System.Drawing.Size(127, 20)
        Me.cddcSGenSpecs.TabIndex = 7
        Me.cddcSGenSpecs.Tag = Nothing
        Me.cddcSGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridSGens
        '
        Me.gridSGens.AllowAddNew = True
        Me.gridSGens.AllowDelete = True
        Me.gridSGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSGens.AllowFiltering = True
        Me.gridSGens.AutoClipboard = True
        Me.gridSGens.AutoGenerateColumns = False
        Me.gridSGens.ColumnInfo = resources.GetString("gridSGens.ColumnInfo")
        Me.gridSGens.ContextMenuStrip = Me.cmsSGens
        Me.gridSGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSGens.ExtendLastCol = True
        Me.gridSGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSGens.Location = New System.Drawing.Point(0, 24)
        Me.gridSGens.Name = "gridSGens"
        Me.gridSGens.NewRowWatermark = "double-click or type to add new"
        Me.gridSGens.Rows.Count = 1
        Me.gridSGens.Rows.DefaultSize = 19
        Me.gridSGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridSGens.TabIndex = 6
        '
        'cdtpWGens
        '
        Me.cdtpWGens.CaptionVisible = True
        Me.cdtpWGens.Controls.Add(Me.cddcWResources)
        Me.cdtpWGens.Controls.Add(Me.cddcWGenSpecs)
        Me.cdtpWGens.Controls.Add(Me.gridWGens)
        Me.cdtpWGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpWGens.Name = "cdtpWGens"
        Me.cdtpWGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpWGens.TabIndex = 2
        Me.cdtpWGens.Text = "Wind Generators"
        '
        'cddcWResources
        '
        Me.cddcWResources.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcWResources.Location = New System.Drawing.Point(739, 45)
        Me.cddcWResources.Name = "cddcWResources"
        Me.cddcWResources.Size = New System.Drawing.Size(88, 20)
        Me.cddcWResources.TabIndex = 10
        Me.cddcWResources.Tag = Nothing
        Me.cddcWResources.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcWGenSpecs
        '
        Me.cddcWGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcWGenSpecs.Location = New System.Drawing.Point(366, 45)
        Me.cddcWGenSpecs.Name = "cddcWGenSpecs"
        Me.cddcWGenSpecs.Size = New System.Drawing.Size(125, 20)
        Me.cddcWGenSpecs.TabIndex = 7
        Me.cddcWGenSpecs.Tag = Nothing
        Me.cddcWGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridWGens
        '
        Me.gridWGens.AllowAddNew = True
        Me.gridWGens.AllowDelete = True
        Me.gridWGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridWGens.AllowFiltering = True
        Me.gridWGens.AutoClipboard = True
        Me.gridWGens.AutoGenerateColumns = False
        Me.gridWGens.ColumnInfo = resources.GetString("gridWGens.ColumnInfo")
        Me.gridWGens.ContextMenuStrip = Me.cmsWGens
        Me.gridWGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWGens.ExtendLastCol = True
        Me.gridWGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridWGens.Location = New System.Drawing.Point(0, 24)
        Me.gridWGens.Name = "gridWGens"
        Me.gridWGens.NewRowWatermark = "double-click or type to add new"
        Me.gridWGens.Rows.Count = 1
        Me.gridWGens.Rows.DefaultSize = 19
        Me.gridWGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridWGens.TabIndex = 6
        '
        'cdtpHGens
        '
        Me.cdtpHGens.CaptionVisible = True
        Me.cdtpHGens.Controls.Add(Me.cddcHResources)
        Me.cdtpHGens.Controls.Add(Me.cddcHGenSpecs)
        Me.cdtpHGens.Controls.Add(Me.gridHGens)
        Me.cdtpHGens.Location = New System.Drawing.Point(0, 0)
        Me.cdtpHGens.Name = "cdtpHGens"
        Me.cdtpHGens.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpHGens.TabIndex = 8
        Me.cdtpHGens.Text = "Hydro Generators"
        '
        'cddcHResources
        '
        Me.cddcHResources.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHResources.Location = New System.Drawing.Point(737, 46)
        Me.cddcHResources.Name = "cddcHResources"
        Me.cddcHResources.Size = New System.Drawing.Size(88, 20)
        Me.cddcHResources.TabIndex = 13
        Me.cddcHResources.Tag = Nothing
        Me.cddcHResources.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcHGenSpecs
        '
        Me.cddcHGenSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHGenSpecs.Location = New System.Drawing.Point(367, 46)
        Me.cddcHGenSpecs.Name = "cddcHGenSpecs"
        Me.cddcHGenSpecs.Size = New System.Drawing.Size(125, 20)
        Me.cddcHGenSpecs.TabIndex = 12
        Me.cddcHGenSpecs.Tag = Nothing
        Me.cddcHGenSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridHGens
        '
        Me.gridHGens.AllowAddNew = True
        Me.gridHGens.AllowDelete = True
        Me.gridHGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridHGens.AllowFiltering = True
        Me.gridHGens.AutoClipboard = True
        Me.gridHGens.AutoGenerateColumns = False
        Me.gridHGens.ColumnInfo = resources.GetString("gridHGens.ColumnInfo")
        Me.gridHGens.ContextMenuStrip = Me.cmsWGens
        Me.gridHGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHGens.ExtendLastCol = True
        Me.gridHGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridHGens.Location = New System.Drawing.Point(0, 24)
        Me.gridHGens.Name = "gridHGens"
        Me.gridHGens.NewRowWatermark = "double-click or type to add new"
        Me.gridHGens.Rows.Count = 1
        Me.gridHGens.Rows.DefaultSize = 19
        Me.gridHGens.Size = New System.Drawing.Size(1106, 228)
        Me.gridHGens.TabIndex = 11
        '
        'cdtpBats
        '
        Me.cdtpBats.CaptionVisible = True
        Me.cdtpBats.Controls.Add(Me.cddcBatSpecs)
        Me.cdtpBats.Controls.Add(Me.gridBats)
        Me.cdtpBats.Location = New System.Drawing.Point(0, 0)
        Me.cdtpBats.Name = "cdtpBats"
        Me.cdtpBats.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpBats.TabIndex = 4
        Me.cdtpBats.Text = "Batteries"
        '
        'cddcBatSpecs
        '
        Me.cddcBatSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcBatSpecs.Location = New System.Drawing.Point(364, 43)
        Me.cddcBatSpecs.Name = "cddcBatSpecs"
        Me.cddcBatSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcBatSpecs.TabIndex = 11
        Me.cddcBatSpecs.Tag = Nothing
        Me.cddcBatSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridBats
        '
        Me.gridBats.AllowAddNew = True
        Me.gridBats.AllowDelete = True
        Me.gridBats.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridBats.AllowFiltering = True
        Me.gridBats.AutoClipboard = True
        Me.gridBats.AutoGenerateColumns = False
        Me.gridBats.ColumnInfo = resources.GetString("gridBats.ColumnInfo")
        Me.gridBats.ContextMenuStrip = Me.cmsBats
        Me.gridBats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBats.ExtendLastCol = True
        Me.gridBats.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBats.Location = New System.Drawing.Point(0, 24)
        Me.gridBats.Name = "gridBats"
        Me.gridBats.NewRowWatermark = "double-click or type to add new"
        Me.gridBats.Rows.Count = 1
        Me.gridBats.Rows.DefaultSize = 19
        Me.gridBats.Size = New System.Drawing.Size(1106, 228)
        Me.gridBats.TabIndex = 10
        '
        'cdtpUPSs
        '
        Me.cdtpUPSs.CaptionVisible = True
        Me.cdtpUPSs.Controls.Add(Me.cddcLoadSect)
        Me.cdtpUPSs.Controls.Add(Me.cddcUPSSpecs)
        Me.cdtpUPSs.Controls.Add(Me.gridUPSs)
        Me.cdtpUPSs.Location = New System.Drawing.Point(0, 0)
        Me.cdtpUPSs.Name = "cdtpUPSs"
        Me.cdtpUPSs.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpUPSs.TabIndex = 5
        Me.cdtpUPSs.Text = "UPSs"
        '
        'cddcLoadSect
        '
        Me.cddcLoadSect.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLoadSect.Location = New System.Drawing.Point(241, 45)
        Me.cddcLoadSect.Name = "cddcLoadSect"
        Me.cddcLoadSect.Size = New System.Drawing.Size(152, 20)
        Me.cddcLoadSect.TabIndex = 20
        Me.cddcLoadSect.Tag = Nothing
        Me.cddcLoadSect.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcUPSSpecs
        '
        Me.cddcUPSSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcUPSSpecs.Location = New System.Drawing.Point(522, 45)
        Me.cddcUPSSpecs.Name = "cddcUPSSpecs"
        Me.cddcUPSSpecs.Size = New System.Drawing.Size(119, 20)
        Me.cddcUPSSpecs.TabIndex = 11
        Me.cddcUPSSpecs.Tag = Nothing
        Me.cddcUPSSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridUPSs
        '
        Me.gridUPSs.AllowAddNew = True
        Me.gridUPSs.AllowDelete = True
        Me.gridUPSs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridUPSs.AllowFiltering = True
        Me.gridUPSs.AutoClipboard = True
        Me.gridUPSs.AutoGenerateColumns = False
        Me.gridUPSs.ColumnInfo = resources.GetString("gridUPSs.ColumnInfo")
        Me.gridUPSs.ContextMenuStrip = Me.cmsUPSs
        Me.gridUPSs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUPSs.ExtendLastCol = True
        Me.gridUPSs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridUPSs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUPSs.Location = New System.Drawing.Point(0, 24)
        Me.gridUPSs.Name = "gridUPSs"
        Me.gridUPSs.NewRowWatermark = "double-click or type to add new"
        Me.gridUPSs.Rows.Count = 1
        Me.gridUPSs.Rows.DefaultSize = 19
        Me.gridUPSs.Size = New System.Drawing.Size(1106, 228)
        Me.gridUPSs.StyleInfo = resources.GetString("gridUPSs.StyleInfo")
        Me.gridUPSs.TabIndex = 10
        '
        'cdtpInvs
        '
        Me.cdtpInvs.CaptionVisible = True
        Me.cdtpInvs.Controls.Add(Me.cddcInvSpecs)
        Me.cdtpInvs.Controls.Add(Me.gridInverters)
        Me.cdtpInvs.Location = New System.Drawing.Point(0, 0)
        Me.cdtpInvs.Name = "cdtpInvs"
        Me.cdtpInvs.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpInvs.TabIndex = 7
        Me.cdtpInvs.Text = "Inverters"
        '
        'cddcInvSpecs
        '
        Me.cddcInvSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcInvSpecs.Location = New System.Drawing.Point(368, 43)
        Me.cddcInvSpecs.Name = "cddcInvSpecs"
        Me.cddcInvSpecs.Size = New System.Drawing.Size(122, 20)
        Me.cddcInvSpecs.TabIndex = 13
        Me.cddcInvSpecs.Tag = Nothing
        Me.cddcInvSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridInverters
        '
        Me.gridInverters.AllowAddNew = True
        Me.gridInverters.AllowDelete = True
        Me.gridInverters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridInverters.AllowFiltering = True
        Me.gridInverters.AutoClipboard = True
        Me.gridInverters.AutoGenerateColumns = False
        Me.gridInverters.ColumnInfo = resources.GetString("gridInverters.ColumnInfo")
        Me.gridInverters.ContextMenuStrip = Me.cmsInverters
        Me.gridInverters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridInverters.ExtendLastCol = True
        Me.gridInverters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridInverters.Location = New System.Drawing.Point(0, 24)
        Me.gridInverters.Name = "gridInverters"
        Me.gridInverters.NewRowWatermark = "double-click or type to add new"
        Me.gridInverters.Rows.Count = 1
        Me.gridInverters.Rows.DefaultSize = 19
        Me.gridInverters.Size = New System.Drawing.Size(1106, 228)
        Me.gridInverters.TabIndex = 12
        '
        'cdtpLoads
        '
        Me.cdtpLoads.CaptionVisible = True
        Me.cdtpLoads.Controls.Add(Me.gridLoadSects)
        Me.cdtpLoads.Location = New System.Drawing.Point(0, 0)
        Me.cdtpLoads.Name = "cdtpLoads"
        Me.cdtpLoads.Size = New System.Drawing.Size(1106, 252)
        Me.cdtpLoads.TabIndex = 6
        Me.cdtpLoads.Text = "Loads"
        '
        'gridLoadSects
        '
        Me.gridLoadSects.AllowAddNew = True
        Me.gridLoadSects.AllowDelete = True
        Me.gridLoadSects.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridLoadSects.AllowFiltering = True
        Me.gridLoadSects.AutoClipboard = True
        Me.gridLoadSects.AutoGenerateColumns = False
        Me.gridLoadSects.ColumnInfo = resources.GetString("gridLoadSects.ColumnInfo")
        Me.gridLoadSects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLoadSects.ExtendLastCol = True
        Me.gridLoadSects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLoadSects.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLoadSects.Location = New System.Drawing.Point(0, 24)
        Me.gridLoadSects.Name = "gridLoadSects"
        Me.gridLoadSects.NewRowWatermark = "double-click or type to add new"
        Me.gridLoadSects.Rows.Count = 1
        Me.gridLoadSects.Rows.DefaultSize = 19
        Me.gridLoadSects.Size = New System.Drawing.Size(1106, 228)
        Me.gridLoadSects.StyleInfo = resources.GetString("gridLoadSects.StyleInfo")
        Me.gridLoadSects.TabIndex = 5
        '
        'cspBusOpts
        '
        Me.cspBusOpts.Controls.Add(Me.gridBusOpts)
        Me.cspBusOpts.Height = 206
        Me.cspBusOpts.Location = New System.Drawing.Point(0, 0)
        Me.cspBusOpts.Name = "cspBusOpts"
        Me.cspBusOpts.Size = New System.Drawing.Size(1106, 206)
        Me.cspBusOpts.TabIndex = 1
        Me.cspBusOpts.Width = 1106
        '
        'gridBusOpts
        '
        Me.gridBusOpts.AllowAddNew = True
        Me.gridBusOpts.AllowDelete = True
        Me.gridBusOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridBusOpts.AllowFiltering = True
        Me.gridBusOpts.AutoClipboard = True
        Me.gridBusOpts.AutoGenerateColumns = False
        Me.gridBusOpts.ColumnInfo = resources.GetString("gridBusOpts.ColumnInfo")
        Me.gridBusOpts.DataSource = Me.BusDesignOptionBindingSource
        Me.gridBusOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBusOpts.ExtendLastCol = True
        Me.gridBusOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridBusOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBusOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridBusOpts.Name = "gridBusOpts"
        Me.gridBusOpts.NewRowWatermark = "double-click or type to add new"
        Me.gridBusOpts.Rows.Count = 1
        Me.gridBusOpts.Rows.DefaultSize = 19
        Me.gridBusOpts.Size = New System.Drawing.Size(1106, 206)
        Me.gridBusOpts.StyleInfo = resources.GetString("gridBusOpts.StyleInfo")
        Me.gridBusOpts.TabIndex = 1
        Me.gridBusOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cdtpThermLoads
        '
        Me.cdtpThermLoads.CaptionVisible = True
        Me.cdtpThermLoads.Controls.Add(Me.gridThermLoads)
        Me.cdtpThermLoads.Location = New System.Drawing.Point(0, 0)
        Me.cdtpThermLoads.Name = "cdtpThermLoads"
        Me.cdtpThermLoads.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpThermLoads.TabIndex = 7
        Me.cdtpThermLoads.Text = "Thermal Loads"
        '
        'gridThermLoads
        '
        Me.gridThermLoads.AllowAddNew = True
        Me.gridThermLoads.AllowDelete = True
        Me.gridThermLoads.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridThermLoads.AutoClipboard = True
        Me.gridThermLoads.AutoGenerateColumns = False
        Me.gridThermLoads.ColumnInfo = resources.GetString("gridThermLoads.ColumnInfo")
        Me.gridThermLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridThermLoads.ExtendLastCol = True
        Me.gridThermLoads.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridThermLoads.Location = New System.Drawing.Point(0, 24)
        Me.gridThermLoads.Name = "gridThermLoads"
        Me.gridThermLoads.NewRowWatermark = "double-click or type to add new"
        Me.gridThermLoads.Rows.Count = 1
        Me.gridThermLoads.Rows.DefaultSize = 19
        Me.gridThermLoads.Size = New System.Drawing.Size(1106, 514)
        Me.gridThermLoads.TabIndex = 5
        '
        'cdtpLineBreaks
        '
        Me.cdtpLineBreaks.CaptionVisible = True
        Me.cdtpLineBreaks.Controls.Add(Me.cddcLine)
        Me.cdtpLineBreaks.Controls.Add(Me.cddcBreakNodes)
        Me.cdtpLineBreaks.Controls.Add(Me.gridNodeInserts)
        Me.cdtpLineBreaks.Location = New System.Drawing.Point(0, 0)
        Me.cdtpLineBreaks.Name = "cdtpLineBreaks"
        Me.cdtpLineBreaks.Size = New System.Drawing.Size(1106, 538)
        Me.cdtpLineBreaks.TabIndex = 4
        Me.cdtpLineBreaks.Text = "Line Breaks"
        '
        'cddcLine
        '
        Me.cddcLine.ErrorInfo.ShowErrorMessage = False
        Me.cddcLine.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLine.Location = New System.Drawing.Point(401, 46)
        Me.cddcLine.Name = "cddcLine"
        Me.cddcLine.PostValidation.Validation = C1.Win.C1Input.PostValidationTypeEnum.PostValidatingEvent
        Me.cddcLine.Size = New System.Drawing.Size(139, 20)
        Me.cddcLine.TabIndex = 12
        Me.cddcLine.Tag = Nothing
        Me.cddcLine.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcBreakNodes
        '
        Me.cddcBreakNodes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcBreakNodes.Location = New System.Drawing.Point(244, 46)
        Me.cddcBreakNodes.Name = "cddcBreakNodes"
        Me.cddcBreakNodes.Size = New System.Drawing.Size(151, 20)
        Me.cddcBreakNodes.TabIndex = 11
        Me.cddcBreakNodes.Tag = Nothing
        Me.cddcBreakNodes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridNodeInserts
        '
        Me.gridNodeInserts.AllowAddNew = True
        Me.gridNodeInserts.AllowDelete = True
        Me.gridNodeInserts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNodeInserts.AllowFiltering = True
        Me.gridNodeInserts.AutoClipboard = True
        Me.gridNodeInserts.AutoGenerateColumns = False
        Me.gridNodeInserts.ColumnInfo = resources.GetString("gridNodeInserts.ColumnInfo")
        Me.gridNodeInserts.DataSource = Me.MicrogridDesignOptionNodeInsertionBindingSource
        Me.gridNodeInserts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNodeInserts.ExtendLastCol = True
        Me.gridNodeInserts.Location = New System.Drawing.Point(0, 24)
        Me.gridNodeInserts.Name = "gridNodeInserts"
        Me.gridNodeInserts.NewRowWatermark = "double-click or type to add new"
        Me.gridNodeInserts.Rows.Count = 1
        Me.gridNodeInserts.Rows.DefaultSize = 19
        Me.gridNodeInserts.Size = New System.Drawing.Size(1106, 514)
        Me.gridNodeInserts.TabIndex = 0
        '
        'cmsPGens
        '
        Me.cmsPGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownPGens})
        Me.cmsPGens.Name = "cmsLines"
        Me.cmsPGens.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownPGens
        '
        Me.cmsItemCopyDownPGens.Name = "cmsItemCopyDownPGens"
        Me.cmsItemCopyDownPGens.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownPGens.Text = "Copy Down"
        '
        'cmsPTanks
        '
        Me.cmsPTanks.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPTanks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownPTanks})
        Me.cmsPTanks.Name = "cmsLines"
        Me.cmsPTanks.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDownPTanks
        '
        Me.cmsItemCopyDownPTanks.Name = "cmsItemCopyDownPTanks"
        Me.cmsItemCopyDownPTanks.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDownPTanks.Text = "Copy Down"
        '
        'ucEditMGDesignOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscDesOpts)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucEditMGDesignOptions"
        Me.Size = New System.Drawing.Size(1106, 773)
        Me.cmsTransformers.ResumeLayout(False)
        Me.cmsSwitches.ResumeLayout(False)
        Me.cmsDTanks.ResumeLayout(False)
        Me.cmsDGens.ResumeLayout(False)
        Me.cmsNGGens.ResumeLayout(False)
        Me.cmsSGens.ResumeLayout(False)
        Me.cmsWGens.ResumeLayout(False)
        Me.cmsBats.ResumeLayout(False)
        Me.cmsUPSs.ResumeLayout(False)
        Me.cmsInverters.ResumeLayout(False)
        Me.cmsHGens.ResumeLayout(False)
        Me.cmsLines.ResumeLayout(False)
        CType(Me.BusDesignOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MicrogridDesignOptionNodeInsertionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MicrogridDesignOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscDesOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscDesOpts.ResumeLayout(False)
        Me.cspOptions.ResumeLayout(False)
        CType(Me.gridDesOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspComps.ResumeLayout(False)
        CType(Me.ccdDef, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdDef.ResumeLayout(False)
        CType(Me.cdtDes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtDes.ResumeLayout(False)
        Me.cdtpLines.ResumeLayout(False)
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcLineNodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcLineSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpTrans.ResumeLayout(False)
        CType(Me.cddcTransSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridTransformers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpSwitches.ResumeLayout(False)
        CType(Me.cddcSwitchSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSwitches, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpDTanks.ResumeLayout(False)
        CType(Me.cddcDTankSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDTanks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpPTanks.ResumeLayout(False)
        CType(Me.cddcPTankSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpNodes.ResumeLayout(False)
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpBusOpts.ResumeLayout(False)
        CType(Me.cscBusOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscBusOpts.ResumeLayout(False)
        Me.cspBusOptAssets.ResumeLayout(False)
        CType(Me.ccdBusAssets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBusAssets.ResumeLayout(False)
        CType(Me.cdtBusAssets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBusAssets.ResumeLayout(False)
        Me.cdtpDGens.ResumeLayout(False)
        CType(Me.cddcDGenThermalLoad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpNGGens.ResumeLayout(False)
        CType(Me.cddcNGGenThermalLoad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcNGGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridNGGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpPGens.ResumeLayout(False)
        CType(Me.cddcPTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcPGenThermalLoad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcPGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPGens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropaneGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpSGens.ResumeLayout(False)
        CType(Me.cddcSResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpWGens.ResumeLayout(False)
        CType(Me.cddcWResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcWGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridWGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpHGens.ResumeLayout(False)
        CType(Me.cddcHResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcHGenSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridHGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpBats.ResumeLayout(False)
        CType(Me.cddcBatSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridBats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpUPSs.ResumeLayout(False)
        CType(Me.cddcLoadSect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcUPSSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridUPSs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpInvs.ResumeLayout(False)
        CType(Me.cddcInvSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridInverters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpLoads.ResumeLayout(False)
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspBusOpts.ResumeLayout(False)
        CType(Me.gridBusOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpThermLoads.ResumeLayout(False)
        CType(Me.gridThermLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpLineBreaks.ResumeLayout(False)
        CType(Me.cddcLine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcBreakNodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridNodeInserts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPGens.ResumeLayout(False)
        Me.cmsPTanks.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
