Partial Class ucEditWNDesignOptions
    Inherits MDTUserControl

    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditWNDesignOptions))
        Dim CentralTabMinimumSize1 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Me.cscDesOpts = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridDesOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspComps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.ccdDef = New C1.Win.C1Command.C1CommandDock()
        Me.cdtDes = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpPipes = New C1.Win.C1Command.C1DockingTabPage()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcPipeNodes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcPipeSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridPipes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterPipeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cdtpPumps = New C1.Win.C1Command.C1DockingTabPage()
        Me.cddcPumpSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridPumps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cdtpValves = New C1.Win.C1Command.C1DockingTabPage()
        Me.cddcValveSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridValves = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterValveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cdtpJunctions = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridJunctions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cdtpReservoirs = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridReservoirs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cdtpTanks = New C1.Win.C1Command.C1DockingTabPage()
        Me.cddcTankSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterStorageTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterJunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.WaterReservoirBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.cmsJunctions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownJunctions = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownTanks = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsValves = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownValves = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsReservoirs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownReservoirs = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsPumps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownPumps = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsPipes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDownPipes = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.cscDesOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscDesOpts.SuspendLayout()
        Me.cspOptions.SuspendLayout()
        CType(Me.gridDesOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspComps.SuspendLayout()
        CType(Me.ccdDef, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdDef.SuspendLayout()
        CType(Me.cdtDes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtDes.SuspendLayout()
        Me.cdtpPipes.SuspendLayout()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcPipeNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcPipeSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpPumps.SuspendLayout()
        CType(Me.cddcPumpSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPumps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpValves.SuspendLayout()
        CType(Me.cddcValveSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridValves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpJunctions.SuspendLayout()
        CType(Me.gridJunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpReservoirs.SuspendLayout()
        CType(Me.gridReservoirs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpTanks.SuspendLayout()
        CType(Me.cddcTankSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsJunctions.SuspendLayout()
        Me.cmsTanks.SuspendLayout()
        Me.cmsValves.SuspendLayout()
        Me.cmsReservoirs.SuspendLayout()
        Me.cmsPumps.SuspendLayout()
        Me.cmsPipes.SuspendLayout()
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
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images33"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images34"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images35"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images36"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images37"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images38"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images39"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images40"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images41"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images42"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images43"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images44"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images45"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images46"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images47"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images48"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images49"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images50"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images51"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images52"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images53"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images54"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images55"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images56"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images57"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images58"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images59"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images60"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images61"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images62"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images63"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images64"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images65"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images66"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images67"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images68"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images69"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images70"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images71"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images72"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images73"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images74"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images75"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images76"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images77"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images78"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images79"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images80"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images81"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images82"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images83"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images84"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images85"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images86"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images87"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images88"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images89"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images90"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images91"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images92"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images93"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images94"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images95"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images96"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images97"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images98"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images99"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images100"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images101"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images102"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images103"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images104"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images105"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images106"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images107"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images108"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images109"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images110"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images111"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images112"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images113"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images114"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images115"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images116"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images117"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images118"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images119"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images120"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images121"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images122"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images123"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images124"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images125"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images126"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images127"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images128"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images129"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images130"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images131"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images132"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images133"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images134"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images135"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images136"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images137"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images138"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images139"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images140"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images141"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images142"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images143"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images144"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images145"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images146"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images147"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images148"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images149"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images150"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images151"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images152"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images153"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images154"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images155"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images156"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images157"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images158"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images159"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images160"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images161"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images162"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images163"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images164"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images165"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images166"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images167"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images168"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images169"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images170"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images171"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images172"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images173"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images174"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images175"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images176"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images177"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images178"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images179"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images180"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images181"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images182"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images183"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images184"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images185"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images186"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Task", CType(resources.GetObject("toolTip.Images187"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Verbose", CType(resources.GetObject("toolTip.Images188"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Resume", CType(resources.GetObject("toolTip.Images189"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Suspend", CType(resources.GetObject("toolTip.Images190"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Stop", CType(resources.GetObject("toolTip.Images191"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Start", CType(resources.GetObject("toolTip.Images192"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Information", CType(resources.GetObject("toolTip.Images193"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Recommendation", CType(resources.GetObject("toolTip.Images194"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Warning", CType(resources.GetObject("toolTip.Images195"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Error", CType(resources.GetObject("toolTip.Images196"), System.Drawing.Image)))
        Me.toolTip.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Critical", CType(resources.GetObject("toolTip.Images197"), System.Drawing.Image)))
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
        Me.cscDesOpts.Size = New System.Drawing.Size(1016, 584)
        Me.cscDesOpts.TabIndex = 13
        '
        'cspOptions
        '
        Me.cspOptions.Controls.Add(Me.gridDesOpts)
        Me.cspOptions.Height = 141
        Me.cspOptions.Location = New System.Drawing.Point(0, 21)
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(1016, 120)
        Me.cspOptions.SizeRatio = 24.25R
        Me.cspOptions.TabIndex = 1
        Me.cspOptions.Text = "Design Options"
        Me.cspOptions.Width = 1016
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
        Me.gridDesOpts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDesOpts.ExtendLastCol = True
        Me.gridDesOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridDesOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridDesOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridDesOpts.Name = "gridDesOpts"
        Me.gridDesOpts.NewRowWatermark = "double-click or type to add new"
        Me.gridDesOpts.Rows.Count = 1
        Me.gridDesOpts.Rows.DefaultSize = 19
        Me.gridDesOpts.Size = New System.Drawing.Size(1016, 120)
        Me.gridDesOpts.StyleInfo = resources.GetString("gridDesOpts.StyleInfo")
        Me.gridDesOpts.TabIndex = 4
        Me.gridDesOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'cspComps
        '
        Me.cspComps.Collapsible = True
        Me.cspComps.Controls.Add(Me.ccdDef)
        Me.cspComps.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Fill
        Me.cspComps.Height = 439
        Me.cspComps.Location = New System.Drawing.Point(0, 166)
        Me.cspComps.Name = "cspComps"
        Me.cspComps.Size = New System.Drawing.Size(1016, 418)
        Me.cspComps.TabIndex = 0
        Me.cspComps.Text = "Definition"
        Me.cspComps.Width = 1016
        '
        'ccdDef
        '
        CentralTabMinimumSize1.Width = 20
        CentralTabMinimumSize1.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdDef.CentralTabMinimumSize = CentralTabMinimumSize1
        Me.ccdDef.Controls.Add(Me.cdtDes)
        Me.ccdDef.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ccdDef.Id = 1
        Me.ccdDef.Location = New System.Drawing.Point(0, 0)
        Me.ccdDef.Name = "ccdDef"
        Me.ccdDef.Size = New System.Drawing.Size(1016, 418)
        '
        'cdtDes
        '
        Me.cdtDes.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtDes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtDes.Controls.Add(Me.cdtpPipes)
        Me.cdtDes.Controls.Add(Me.cdtpPumps)
        Me.cdtDes.Controls.Add(Me.cdtpValves)
        Me.cdtDes.Controls.Add(Me.cdtpJunctions)
        Me.cdtDes.Controls.Add(Me.cdtpReservoirs)
        Me.cdtDes.Controls.Add(Me.cdtpTanks)
        Me.cdtDes.Location = New System.Drawing.Point(0, 0)
        Me.cdtDes.Name = "cdtDes"
        Me.cdtDes.ShowCaption = True
        Me.cdtDes.Size = New System.Drawing.Size(1016, 418)
        Me.cdtDes.TabIndex = 0
        Me.cdtDes.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FitWhole
        Me.cdtDes.TabsSpacing = 0
        Me.cdtDes.TabStyle = C1.Win.C1Command.TabStyleEnum.Classic
        Me.cdtDes.TabTextAlignment = System.Drawing.StringAlignment.Near
        Me.cdtDes.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cdtDes.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'cdtpPipes
        '
        Me.cdtpPipes.CaptionVisible = True
        Me.cdtpPipes.Controls.Add(Me.cddcFragCurves)
        Me.cdtpPipes.Controls.Add(Me.cddcPipeNodes)
        Me.cdtpPipes.Controls.Add(Me.cddcFailModes)
        Me.cdtpPipes.Controls.Add(Me.cddcPipeSpecs)
        Me.cdtpPipes.Controls.Add(Me.gridPipes)
        Me.cdtpPipes.Location = New System.Drawing.Point(0, 0)
        Me.cdtpPipes.Name = "cdtpPipes"
        Me.cdtpPipes.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpPipes.TabIndex = 2
        Me.cdtpPipes.Text = "Pipes"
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
        'cddcPipeNodes
        '
        Me.cddcPipeNodes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPipeNodes.Location = New System.Drawing.Point(245, 47)
        Me.cddcPipeNodes.Name = "cddcPipeNodes"
        Me.cddcPipeNodes.Size = New System.Drawing.Size(88, 20)
        Me.cddcPipeNodes.TabIndex = 10
        Me.cddcPipeNodes.Tag = Nothing
        Me.cddcPipeNodes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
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
        'cddcPipeSpecs
        '
        Me.cddcPipeSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPipeSpecs.Location = New System.Drawing.Point(647, 47)
        Me.cddcPipeSpecs.Name = "cddcPipeSpecs"
        Me.cddcPipeSpecs.Size = New System.Drawing.Size(134, 20)
        Me.cddcPipeSpecs.TabIndex = 8
        Me.cddcPipeSpecs.Tag = Nothing
        Me.cddcPipeSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridPipes
        '
        Me.gridPipes.AllowAddNew = True
        Me.gridPipes.AllowDelete = True
        Me.gridPipes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPipes.AllowFiltering = True
        Me.gridPipes.AutoGenerateColumns = False
        Me.gridPipes.ColumnInfo = resources.GetString("gridPipes.ColumnInfo")
        Me.gridPipes.DataSource = Me.WaterPipeBindingSource
        Me.gridPipes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPipes.ExtendLastCol = True
        Me.gridPipes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPipes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPipes.Location = New System.Drawing.Point(0, 24)
        Me.gridPipes.Name = "gridPipes"
        Me.gridPipes.NewRowWatermark = "double-click or type to add new"
        Me.gridPipes.Rows.Count = 1
        Me.gridPipes.Rows.DefaultSize = 19
        Me.gridPipes.Size = New System.Drawing.Size(1016, 370)
        Me.gridPipes.StyleInfo = resources.GetString("gridPipes.StyleInfo")
        Me.gridPipes.TabIndex = 5
        '
        'WaterPipeBindingSource
        '
        Me.WaterPipeBindingSource.DataSource = GetType(WaterPipe)
        '
        'cdtpPumps
        '
        Me.cdtpPumps.CaptionVisible = True
        Me.cdtpPumps.Controls.Add(Me.cddcPumpSpecs)
        Me.cdtpPumps.Controls.Add(Me.gridPumps)
        Me.cdtpPumps.Location = New System.Drawing.Point(0, 0)
        Me.cdtpPumps.Name = "cdtpPumps"
        Me.cdtpPumps.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpPumps.TabIndex = 8
        Me.cdtpPumps.Text = "Pumps"
        '
        'cddcPumpSpecs
        '
        Me.cddcPumpSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPumpSpecs.Location = New System.Drawing.Point(911, 71)
        Me.cddcPumpSpecs.Name = "cddcPumpSpecs"
        Me.cddcPumpSpecs.Size = New System.Drawing.Size(135, 20)
        Me.cddcPumpSpecs.TabIndex = 12
        Me.cddcPumpSpecs.Tag = Nothing
        Me.cddcPumpSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridPumps
        '
        Me.gridPumps.AllowAddNew = True
        Me.gridPumps.AllowDelete = True
        Me.gridPumps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPumps.AllowFiltering = True
        Me.gridPumps.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridPumps.AutoClipboard = True
        Me.gridPumps.AutoGenerateColumns = False
        Me.gridPumps.ColumnInfo = resources.GetString("gridPumps.ColumnInfo")
        Me.gridPumps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPumps.ExtendLastCol = True
        Me.gridPumps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPumps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPumps.Location = New System.Drawing.Point(0, 24)
        Me.gridPumps.Name = "gridPumps"
        Me.gridPumps.NewRowWatermark = "double-click or type to add new"
        Me.gridPumps.Rows.Count = 1
        Me.gridPumps.Rows.DefaultSize = 19
        Me.gridPumps.Size = New System.Drawing.Size(1016, 370)
        Me.gridPumps.StyleInfo = resources.GetString("gridPumps.StyleInfo")
        Me.gridPumps.TabIndex = 11
        '
        'cdtpValves
        '
        Me.cdtpValves.CaptionVisible = True
        Me.cdtpValves.Controls.Add(Me.cddcValveSpecs)
        Me.cdtpValves.Controls.Add(Me.gridValves)
        Me.cdtpValves.Location = New System.Drawing.Point(0, 0)
        Me.cdtpValves.Name = "cdtpValves"
        Me.cdtpValves.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpValves.TabIndex = 5
        Me.cdtpValves.Text = "Valves"
        '
        'cddcValveSpecs
        '
        Me.cddcValveSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcValveSpecs.Location = New System.Drawing.Point(377, 52)
        Me.cddcValveSpecs.Name = "cddcValveSpecs"
        Me.cddcValveSpecs.Size = New System.Drawing.Size(135, 20)
        Me.cddcValveSpecs.TabIndex = 11
        Me.cddcValveSpecs.Tag = Nothing
        Me.cddcValveSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridValves
        '
        Me.gridValves.AllowAddNew = True
        Me.gridValves.AllowDelete = True
        Me.gridValves.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridValves.AllowFiltering = True
        Me.gridValves.AutoClipboard = True
        Me.gridValves.AutoGenerateColumns = False
        Me.gridValves.ColumnInfo = resources.GetString("gridValves.ColumnInfo")
        Me.gridValves.DataSource = Me.WaterValveBindingSource
        Me.gridValves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridValves.ExtendLastCol = True
        Me.gridValves.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridValves.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridValves.Location = New System.Drawing.Point(0, 24)
        Me.gridValves.Name = "gridValves"
        Me.gridValves.NewRowWatermark = "double-click or type to add new"
        Me.gridValves.Rows.Count = 1
        Me.gridValves.Rows.DefaultSize = 19
        Me.gridValves.Size = New System.Drawing.Size(1016, 370)
        Me.gridValves.StyleInfo = resources.GetString("gridValves.StyleInfo")
        Me.gridValves.TabIndex = 8
        '
        'WaterValveBindingSource
        '
        Me.WaterValveBindingSource.DataSource = GetType(WaterValve)
        '
        'cdtpJunctions
        '
        Me.cdtpJunctions.CaptionVisible = True
        Me.cdtpJunctions.Controls.Add(Me.gridJunctions)
        Me.cdtpJunctions.Location = New System.Drawing.Point(0, 0)
        Me.cdtpJunctions.Name = "cdtpJunctions"
        Me.cdtpJunctions.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpJunctions.TabIndex = 3
        Me.cdtpJunctions.Text = "Junctions"
        '
        'gridJunctions
        '
        Me.gridJunctions.AllowAddNew = True
        Me.gridJunctions.AllowDelete = True
        Me.gridJunctions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridJunctions.AllowFiltering = True
        Me.gridJunctions.AutoClipboard = True
        Me.gridJunctions.AutoGenerateColumns = False
        Me.gridJunctions.ColumnInfo = resources.GetString("gridJunctions.ColumnInfo")
        Me.gridJunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridJunctions.ExtendLastCol = True
        Me.gridJunctions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridJunctions.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridJunctions.Location = New System.Drawing.Point(0, 24)
        Me.gridJunctions.Name = "gridJunctions"
        Me.gridJunctions.NewRowWatermark = "double-click or type to add new"
        Me.gridJunctions.Rows.Count = 1
        Me.gridJunctions.Rows.DefaultSize = 19
        Me.gridJunctions.Size = New System.Drawing.Size(1016, 370)
        Me.gridJunctions.StyleInfo = resources.GetString("gridJunctions.StyleInfo")
        Me.gridJunctions.TabIndex = 15
        '
        'cdtpReservoirs
        '
        Me.cdtpReservoirs.CaptionVisible = True
        Me.cdtpReservoirs.Controls.Add(Me.gridReservoirs)
        Me.cdtpReservoirs.Location = New System.Drawing.Point(0, 0)
        Me.cdtpReservoirs.Name = "cdtpReservoirs"
        Me.cdtpReservoirs.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpReservoirs.TabIndex = 6
        Me.cdtpReservoirs.Text = "Reservoirs"
        '
        'gridReservoirs
        '
        Me.gridReservoirs.AllowAddNew = True
        Me.gridReservoirs.AllowDelete = True
        Me.gridReservoirs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridReservoirs.AllowFiltering = True
        Me.gridReservoirs.AutoClipboard = True
        Me.gridReservoirs.AutoGenerateColumns = False
        Me.gridReservoirs.ColumnInfo = resources.GetString("gridReservoirs.ColumnInfo")
        Me.gridReservoirs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridReservoirs.ExtendLastCol = True
        Me.gridReservoirs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridReservoirs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridReservoirs.Location = New System.Drawing.Point(0, 24)
        Me.gridReservoirs.Name = "gridReservoirs"
        Me.gridReservoirs.NewRowWatermark = "double-click or type to add new"
        Me.gridReservoirs.Rows.Count = 1
        Me.gridReservoirs.Rows.DefaultSize = 19
        Me.gridReservoirs.Size = New System.Drawing.Size(1016, 370)
        Me.gridReservoirs.StyleInfo = resources.GetString("gridReservoirs.StyleInfo")
        Me.gridReservoirs.TabIndex = 14
        '
        'cdtpTanks
        '
        Me.cdtpTanks.CaptionVisible = True
        Me.cdtpTanks.Controls.Add(Me.cddcTankSpecs)
        Me.cdtpTanks.Controls.Add(Me.gridTanks)
        Me.cdtpTanks.Location = New System.Drawing.Point(0, 0)
        Me.cdtpTanks.Name = "cdtpTanks"
        Me.cdtpTanks.Size = New System.Drawing.Size(1016, 394)
        Me.cdtpTanks.TabIndex = 7
        Me.cdtpTanks.Text = "Tanks"
        '
        'cddcTankSpecs
        '
        Me.cddcTankSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTankSpecs.Location = New System.Drawing.Point(500, 56)
        Me.cddcTankSpecs.Name = "cddcTankSpecs"
        Me.cddcTankSpecs.Size = New System.Drawing.Size(135, 20)
        Me.cddcTankSpecs.TabIndex = 13
        Me.cddcTankSpecs.Tag = Nothing
        Me.cddcTankSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridTanks
        '
        Me.gridTanks.AllowAddNew = True
        Me.gridTanks.AllowDelete = True
        Me.gridTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTanks.AllowFiltering = True
        Me.gridTanks.AutoClipboard = True
        Me.gridTanks.AutoGenerateColumns = False
        Me.gridTanks.ColumnInfo = resources.GetString("gridTanks.ColumnInfo")
        Me.gridTanks.DataSource = Me.WaterStorageTankBindingSource
        Me.gridTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTanks.ExtendLastCol = True
        Me.gridTanks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTanks.Location = New System.Drawing.Point(0, 24)
        Me.gridTanks.Name = "gridTanks"
        Me.gridTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridTanks.Rows.Count = 1
        Me.gridTanks.Rows.DefaultSize = 19
        Me.gridTanks.Size = New System.Drawing.Size(1016, 370)
        Me.gridTanks.StyleInfo = resources.GetString("gridTanks.StyleInfo")
        Me.gridTanks.TabIndex = 10
        '
        'WaterStorageTankBindingSource
        '
        Me.WaterStorageTankBindingSource.DataSource = GetType(WaterStorageTank)
        '
        'WaterJunctionBindingSource
        '
        Me.WaterJunctionBindingSource.DataSource = GetType(WaterJunction)
        '
        'WaterReservoirBindingSource
        '
        Me.WaterReservoirBindingSource.DataSource = GetType(WaterReservoir)
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'cmsJunctions
        '
        Me.cmsJunctions.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsJunctions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownJunctions})
        Me.cmsJunctions.Name = "cmsLines"
        Me.cmsJunctions.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownJunctions
        '
        Me.cmsItemCopyDownJunctions.Name = "cmsItemCopyDownJunctions"
        Me.cmsItemCopyDownJunctions.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownJunctions.Text = "Copy Down"
        '
        'cmsTanks
        '
        Me.cmsTanks.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsTanks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownTanks})
        Me.cmsTanks.Name = "cmsLines"
        Me.cmsTanks.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownTanks
        '
        Me.cmsItemCopyDownTanks.Name = "cmsItemCopyDownTanks"
        Me.cmsItemCopyDownTanks.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownTanks.Text = "Copy Down"
        '
        'cmsValves
        '
        Me.cmsValves.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsValves.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownValves})
        Me.cmsValves.Name = "cmsLines"
        Me.cmsValves.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownValves
        '
        Me.cmsItemCopyDownValves.Name = "cmsItemCopyDownValves"
        Me.cmsItemCopyDownValves.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownValves.Text = "Copy Down"
        '
        'cmsReservoirs
        '
        Me.cmsReservoirs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsReservoirs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownReservoirs})
        Me.cmsReservoirs.Name = "cmsLines"
        Me.cmsReservoirs.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownReservoirs
        '
        Me.cmsItemCopyDownReservoirs.Name = "cmsItemCopyDownReservoirs"
        Me.cmsItemCopyDownReservoirs.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownReservoirs.Text = "Copy Down"
        '
        'cmsPumps
        '
        Me.cmsPumps.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPumps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownPumps})
        Me.cmsPumps.Name = "cmsLines"
        Me.cmsPumps.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownPumps
        '
        Me.cmsItemCopyDownPumps.Name = "cmsItemCopyDownPumps"
        Me.cmsItemCopyDownPumps.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownPumps.Text = "Copy Down"
        '
        'cmsPipes
        '
        Me.cmsPipes.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPipes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDownPipes})
        Me.cmsPipes.Name = "cmsLines"
        Me.cmsPipes.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDownPipes
        '
        Me.cmsItemCopyDownPipes.Name = "cmsItemCopyDownPipes"
        Me.cmsItemCopyDownPipes.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDownPipes.Text = "Copy Down"
        '
        'ucEditWNDesignOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cscDesOpts)
        Me.Name = "ucEditWNDesignOptions"
        Me.Size = New System.Drawing.Size(1016, 584)
        CType(Me.cscDesOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscDesOpts.ResumeLayout(False)
        Me.cspOptions.ResumeLayout(False)
        CType(Me.gridDesOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspComps.ResumeLayout(False)
        CType(Me.ccdDef, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdDef.ResumeLayout(False)
        CType(Me.cdtDes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtDes.ResumeLayout(False)
        Me.cdtpPipes.ResumeLayout(False)
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcPipeNodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcPipeSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpPumps.ResumeLayout(False)
        CType(Me.cddcPumpSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridPumps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpValves.ResumeLayout(False)
        CType(Me.cddcValveSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridValves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpJunctions.ResumeLayout(False)
        CType(Me.gridJunctions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpReservoirs.ResumeLayout(False)
        CType(Me.gridReservoirs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpTanks.ResumeLayout(False)
        CType(Me.cddcTankSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterReservoirBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsJunctions.ResumeLayout(False)
        Me.cmsTanks.ResumeLayout(False)
        Me.cmsValves.ResumeLayout(False)
        Me.cmsReservoirs.ResumeLayout(False)
        Me.cmsPumps.ResumeLayout(False)
        Me.cmsPipes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WaterPipeBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents cdtpPumps As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents WaterValveBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents cdtpReservoirs As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cdtpTanks As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents WaterStorageTankBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents WaterJunctionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents WaterReservoirBindingSource As System.Windows.Forms.BindingSource

End Class
