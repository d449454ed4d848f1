Imports C1Common.FlexGrid

Partial Public Class ucMissionDiagram
	Inherits MDTUserControl

	'UserControl overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)

		RemoveSiteHandlers()

		_mfNotesBinder?.Close() ' made in OnLoad, which a never-shown control has not run
		_missNotesBinder?.Close()

		gridMissions.RebindGrid(EMPTY_MISS_SRC, EMPTY_MISS_SRC, Sub(s, evt) list_SortApplied(s, evt))
		gridMissionFuncs.RebindGrid(EMPTY_MISS_FUNC_SRC, EMPTY_MISS_FUNC_SRC, Sub(s, evt) list_SortApplied(s, evt))
		gridLoadSections.DataSource() = Nothing

		mySite = Nothing
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMissionDiagram))
		Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer
		Me.cspLoadNodes = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.cspLoadsAndJunctions = New C1.Win.C1SplitContainer.C1SplitContainer
		Me.cspWaterLoads = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.gridWaterJunctions = New C1.Win.C1FlexGrid.C1FlexGrid
		Me.WaterJunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.cspElecLoads = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.gridLoadSections = New C1.Win.C1FlexGrid.C1FlexGrid
		Me.ILoadSectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.cspDiagram = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.gvMain = New Northwoods.Go.GoView
		Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
		Me.tsbCopyDiagramToClipboard = New System.Windows.Forms.ToolStripButton
		Me.tsbMissFuncOnly = New System.Windows.Forms.ToolStripButton
		Me.tsbZoomFull = New System.Windows.Forms.ToolStripButton
		Me.tsbZoomSelection = New System.Windows.Forms.ToolStripButton
		Me.tsOperators = New System.Windows.Forms.ToolStrip
		Me.tsbAnd = New System.Windows.Forms.ToolStripButton
		Me.tsbOr = New System.Windows.Forms.ToolStripButton
		Me.tsbMofN = New System.Windows.Forms.ToolStripButton
		Me.tsbNot = New System.Windows.Forms.ToolStripButton
		Me.cspMissions = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.gridMissions = New C1.Win.C1FlexGrid.C1FlexGrid
		Me.MissionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.cspMissionFuncs = New C1.Win.C1SplitContainer.C1SplitterPanel
		Me.gridMissionFuncs = New C1.Win.C1FlexGrid.C1FlexGrid
		Me.MissionFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.ILoadContainerBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cscMain.SuspendLayout()
		Me.cspLoadNodes.SuspendLayout()
		CType(Me.cspLoadsAndJunctions, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cspLoadsAndJunctions.SuspendLayout()
		Me.cspWaterLoads.SuspendLayout()
		CType(Me.gridWaterJunctions, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cspElecLoads.SuspendLayout()
		CType(Me.gridLoadSections, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ILoadSectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cspDiagram.SuspendLayout()
		Me.ToolStrip1.SuspendLayout()
		Me.tsOperators.SuspendLayout()
		Me.cspMissions.SuspendLayout()
		CType(Me.gridMissions, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.MissionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cspMissionFuncs.SuspendLayout()
		CType(Me.gridMissionFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.MissionFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ILoadContainerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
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
		'
		'cscMain
		'
		Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
		Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
		Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
		Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.cscMain.HeaderButtonBackColor = System.Drawing.Color.Transparent
		Me.cscMain.HeaderHeight = 14
		Me.cscMain.Location = New System.Drawing.Point(0, 0)
		Me.cscMain.Margin = New System.Windows.Forms.Padding(2)
		Me.cscMain.Name = "cscMain"
		Me.cscMain.Panels.Add(Me.cspLoadNodes)
		Me.cscMain.Panels.Add(Me.cspDiagram)
		Me.cscMain.Panels.Add(Me.cspMissions)
		Me.cscMain.Panels.Add(Me.cspMissionFuncs)
		Me.cscMain.Size = New System.Drawing.Size(946, 633)
		Me.cscMain.SplitterWidth = 3
		Me.cscMain.TabIndex = 0
		'
		'cspLoadNodes
		'
		Me.cspLoadNodes.Controls.Add(Me.cspLoadsAndJunctions)
		Me.cspLoadNodes.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
		Me.cspLoadNodes.Height = 633
		Me.cspLoadNodes.KeepRelativeSize = False
		Me.cspLoadNodes.Location = New System.Drawing.Point(651, 14)
		Me.cspLoadNodes.MinHeight = 26
		Me.cspLoadNodes.MinWidth = 26
		Me.cspLoadNodes.Name = "cspLoadNodes"
		Me.cspLoadNodes.Size = New System.Drawing.Size(295, 619)
		Me.cspLoadNodes.SizeRatio = 31.35
		Me.cspLoadNodes.TabIndex = 0
		Me.cspLoadNodes.Text = "Mission Load Nodes"
		Me.cspLoadNodes.Width = 295
		'
		'cspLoadsAndJunctions
		'
		Me.cspLoadsAndJunctions.AutoSizeElement = C1.Framework.AutoSizeElement.Both
		Me.cspLoadsAndJunctions.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
		Me.cspLoadsAndJunctions.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cspLoadsAndJunctions.HeaderButtonBackColor = System.Drawing.Color.Transparent
		Me.cspLoadsAndJunctions.HeaderHeight = 14
		Me.cspLoadsAndJunctions.Location = New System.Drawing.Point(0, 0)
		Me.cspLoadsAndJunctions.Margin = New System.Windows.Forms.Padding(2)
		Me.cspLoadsAndJunctions.Name = "cspLoadsAndJunctions"
		Me.cspLoadsAndJunctions.Panels.Add(Me.cspWaterLoads)
		Me.cspLoadsAndJunctions.Panels.Add(Me.cspElecLoads)
		Me.cspLoadsAndJunctions.Size = New System.Drawing.Size(295, 619)
		Me.cspLoadsAndJunctions.SplitterWidth = 3
		Me.cspLoadsAndJunctions.TabIndex = 1
		'
		'cspWaterLoads
		'
		Me.cspWaterLoads.Collapsible = True
		Me.cspWaterLoads.Controls.Add(Me.gridWaterJunctions)
		Me.cspWaterLoads.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
		Me.cspWaterLoads.Height = 237
		Me.cspWaterLoads.Location = New System.Drawing.Point(0, 403)
		Me.cspWaterLoads.MinHeight = 26
		Me.cspWaterLoads.MinWidth = 26
		Me.cspWaterLoads.Name = "cspWaterLoads"
		Me.cspWaterLoads.Size = New System.Drawing.Size(295, 216)
		Me.cspWaterLoads.SizeRatio = 38.436
		Me.cspWaterLoads.TabIndex = 0
		Me.cspWaterLoads.Text = "Water Junctions"
		Me.cspWaterLoads.Width = 295
		'
		'gridWaterJunctions
		'
		Me.gridWaterJunctions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridWaterJunctions.AllowEditing = False
		Me.gridWaterJunctions.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.gridWaterJunctions.AutoGenerateColumns = False
		Me.gridWaterJunctions.ColumnInfo = resources.GetString("gridWaterJunctions.ColumnInfo")
		Me.gridWaterJunctions.DataSource = Me.WaterJunctionBindingSource
		Me.gridWaterJunctions.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridWaterJunctions.ExtendLastCol = True
		Me.gridWaterJunctions.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
		Me.gridWaterJunctions.Location = New System.Drawing.Point(0, 0)
		Me.gridWaterJunctions.Margin = New System.Windows.Forms.Padding(2)
		Me.gridWaterJunctions.Name = "gridWaterJunctions"
		Me.gridWaterJunctions.Rows.Count = 1
		Me.gridWaterJunctions.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
		Me.gridWaterJunctions.Size = New System.Drawing.Size(295, 216)
		Me.gridWaterJunctions.TabIndex = 0
		'
		'WaterJunctionBindingSource
		'
		Me.WaterJunctionBindingSource.DataSource = GetType(WaterJunction)
		'
		'cspElecLoads
		'
		Me.cspElecLoads.Controls.Add(Me.gridLoadSections)
		Me.cspElecLoads.Height = 379
		Me.cspElecLoads.Location = New System.Drawing.Point(0, 14)
		Me.cspElecLoads.MinHeight = 26
		Me.cspElecLoads.MinWidth = 26
		Me.cspElecLoads.Name = "cspElecLoads"
		Me.cspElecLoads.Size = New System.Drawing.Size(295, 365)
		Me.cspElecLoads.TabIndex = 1
		Me.cspElecLoads.Text = "Electrical Loads"
		Me.cspElecLoads.Width = 295
		'
		'gridLoadSections
		'
		Me.gridLoadSections.AllowEditing = False
		Me.gridLoadSections.AutoGenerateColumns = False
		Me.gridLoadSections.ColumnInfo = resources.GetString("gridLoadSections.ColumnInfo")
		Me.gridLoadSections.DataSource = Me.ILoadSectionBindingSource
		Me.gridLoadSections.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridLoadSections.ExtendLastCol = True
		Me.gridLoadSections.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
		Me.gridLoadSections.Location = New System.Drawing.Point(0, 0)
		Me.gridLoadSections.Margin = New System.Windows.Forms.Padding(2)
		Me.gridLoadSections.Name = "gridLoadSections"
		Me.gridLoadSections.Rows.Count = 1
		Me.gridLoadSections.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
		Me.gridLoadSections.Size = New System.Drawing.Size(295, 365)
		Me.gridLoadSections.TabIndex = 0
		'
		'ILoadSectionBindingSource
		'
		Me.ILoadSectionBindingSource.DataSource = GetType(ILoadSection)
		'
		'cspDiagram
		'
		Me.cspDiagram.Controls.Add(Me.gvMain)
		Me.cspDiagram.Controls.Add(Me.ToolStrip1)
		Me.cspDiagram.Controls.Add(Me.tsOperators)
		Me.cspDiagram.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
		Me.cspDiagram.Height = 633
		Me.cspDiagram.Location = New System.Drawing.Point(322, 14)
		Me.cspDiagram.MinHeight = 26
		Me.cspDiagram.MinWidth = 26
		Me.cspDiagram.Name = "cspDiagram"
		Me.cspDiagram.Size = New System.Drawing.Size(326, 619)
		Me.cspDiagram.SizeRatio = 50.546
		Me.cspDiagram.TabIndex = 1
		Me.cspDiagram.Text = "Diagram"
		Me.cspDiagram.Width = 326
		'
		'gvMain
		'
		Me.gvMain.AllowCopy = False
		Me.gvMain.AllowDelete = False
		Me.gvMain.AllowInsert = False
		Me.gvMain.AllowKey = False
		Me.gvMain.AllowLink = False
		Me.gvMain.AllowMove = False
		Me.gvMain.AllowReshape = False
		Me.gvMain.AllowResize = False
		Me.gvMain.ArrowMoveLarge = 10.0!
		Me.gvMain.ArrowMoveSmall = 1.0!
		Me.gvMain.BackColor = System.Drawing.Color.White
		Me.gvMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gvMain.GridLineWidth = 1.0!
		Me.gvMain.Location = New System.Drawing.Point(0, 31)
		Me.gvMain.Margin = New System.Windows.Forms.Padding(2)
		Me.gvMain.Name = "gvMain"
		Me.gvMain.Size = New System.Drawing.Size(297, 588)
		Me.gvMain.TabIndex = 0
		Me.gvMain.Text = "GoView1"
		'
		'ToolStrip1
		'
		Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbCopyDiagramToClipboard, Me.tsbMissFuncOnly, Me.tsbZoomFull, Me.tsbZoomSelection})
		Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
		Me.ToolStrip1.Name = "ToolStrip1"
		Me.ToolStrip1.Size = New System.Drawing.Size(297, 31)
		Me.ToolStrip1.TabIndex = 3
		Me.ToolStrip1.Text = "ToolStrip1"
		'
		'tsbCopyDiagramToClipboard
		'
		Me.tsbCopyDiagramToClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbCopyDiagramToClipboard.Image = CType(resources.GetObject("tsbCopyDiagramToClipboard.Image"), System.Drawing.Image)
		Me.tsbCopyDiagramToClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbCopyDiagramToClipboard.Name = "tsbCopyDiagramToClipboard"
		Me.tsbCopyDiagramToClipboard.Size = New System.Drawing.Size(28, 28)
		Me.tsbCopyDiagramToClipboard.ToolTipText = "Copy Diagram to Clipboard"
		'
		'tsbMissFuncOnly
		'
		Me.tsbMissFuncOnly.CheckOnClick = True
		Me.tsbMissFuncOnly.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbMissFuncOnly.Image = CType(resources.GetObject("tsbMissFuncOnly.Image"), System.Drawing.Image)
		Me.tsbMissFuncOnly.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbMissFuncOnly.Name = "tsbMissFuncOnly"
		Me.tsbMissFuncOnly.Size = New System.Drawing.Size(28, 28)
		Me.tsbMissFuncOnly.ToolTipText = "Toggle show only to Mission Function"
		'
		'tsbZoomFull
		'
		Me.tsbZoomFull.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbZoomFull.Image = CType(resources.GetObject("tsbZoomFull.Image"), System.Drawing.Image)
		Me.tsbZoomFull.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbZoomFull.Name = "tsbZoomFull"
		Me.tsbZoomFull.Size = New System.Drawing.Size(28, 28)
		Me.tsbZoomFull.ToolTipText = "Zoom Full Diagram"
		'
		'tsbZoomSelection
		'
		Me.tsbZoomSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbZoomSelection.Image = CType(resources.GetObject("tsbZoomSelection.Image"), System.Drawing.Image)
		Me.tsbZoomSelection.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbZoomSelection.Name = "tsbZoomSelection"
		Me.tsbZoomSelection.Size = New System.Drawing.Size(28, 28)
		Me.tsbZoomSelection.ToolTipText = "Zoom Current Selection"
		'
		'tsOperators
		'
		Me.tsOperators.Dock = System.Windows.Forms.DockStyle.Right
		Me.tsOperators.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.tsOperators.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAnd, Me.tsbOr, Me.tsbMofN, Me.tsbNot})
		Me.tsOperators.Location = New System.Drawing.Point(297, 0)
		Me.tsOperators.Name = "tsOperators"
		Me.tsOperators.Size = New System.Drawing.Size(29, 619)
		Me.tsOperators.TabIndex = 1
		'
		'tsbAnd
		'
		Me.tsbAnd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbAnd.Image = CType(resources.GetObject("tsbAnd.Image"), System.Drawing.Image)
		Me.tsbAnd.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbAnd.Name = "tsbAnd"
		Me.tsbAnd.Size = New System.Drawing.Size(26, 28)
		Me.tsbAnd.ToolTipText = "And Operator"
		'
		'tsbOr
		'
		Me.tsbOr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbOr.Image = CType(resources.GetObject("tsbOr.Image"), System.Drawing.Image)
		Me.tsbOr.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbOr.Name = "tsbOr"
		Me.tsbOr.Size = New System.Drawing.Size(26, 28)
		Me.tsbOr.ToolTipText = "Or Operator"
		'
		'tsbMofN
		'
		Me.tsbMofN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbMofN.Image = CType(resources.GetObject("tsbMofN.Image"), System.Drawing.Image)
		Me.tsbMofN.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbMofN.Name = "tsbMofN"
		Me.tsbMofN.Size = New System.Drawing.Size(26, 28)
		Me.tsbMofN.Text = "ToolStripButton1"
		Me.tsbMofN.ToolTipText = "M of N Voting Or Operator"
		'
		'tsbNot
		'
		Me.tsbNot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsbNot.Image = CType(resources.GetObject("tsbNot.Image"), System.Drawing.Image)
		Me.tsbNot.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbNot.Name = "tsbNot"
		Me.tsbNot.Size = New System.Drawing.Size(26, 28)
		Me.tsbNot.ToolTipText = "Not Operator"
		'
		'cspMissions
		'
		Me.cspMissions.Controls.Add(Me.gridMissions)
		Me.cspMissions.Height = 294
		Me.cspMissions.KeepRelativeSize = False
		Me.cspMissions.Location = New System.Drawing.Point(0, 14)
		Me.cspMissions.MinHeight = 26
		Me.cspMissions.MinWidth = 26
		Me.cspMissions.Name = "cspMissions"
		Me.cspMissions.Size = New System.Drawing.Size(319, 280)
		Me.cspMissions.SizeRatio = 46.815
		Me.cspMissions.TabIndex = 2
		Me.cspMissions.Text = "Missions"
		Me.cspMissions.Width = 319
		'
		'gridMissions
		'
		Me.gridMissions.AllowAddNew = True
		Me.gridMissions.AllowDelete = True
		Me.gridMissions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridMissions.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.gridMissions.AutoClipboard = True
		Me.gridMissions.AutoGenerateColumns = False
		Me.gridMissions.ColumnInfo = resources.GetString("gridMissions.ColumnInfo")
		Me.gridMissions.DataSource = Me.MissionBindingSource
		Me.gridMissions.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridMissions.ExtendLastCol = True
		Me.gridMissions.Location = New System.Drawing.Point(0, 0)
		Me.gridMissions.Margin = New System.Windows.Forms.Padding(2)
		Me.gridMissions.Name = "gridMissions"
		Me.gridMissions.NewRowWatermark = "double-click or type to add new"
		Me.gridMissions.Rows.Count = 1
		Me.gridMissions.Size = New System.Drawing.Size(319, 280)
		Me.gridMissions.TabIndex = 0
		'
		'MissionBindingSource
		'
		Me.MissionBindingSource.DataSource = GetType(Mission)
		'
		'cspMissionFuncs
		'
		Me.cspMissionFuncs.Controls.Add(Me.gridMissionFuncs)
		Me.cspMissionFuncs.Height = 336
		Me.cspMissionFuncs.KeepRelativeSize = False
		Me.cspMissionFuncs.Location = New System.Drawing.Point(0, 311)
		Me.cspMissionFuncs.MinHeight = 26
		Me.cspMissionFuncs.MinWidth = 26
		Me.cspMissionFuncs.Name = "cspMissionFuncs"
		Me.cspMissionFuncs.Size = New System.Drawing.Size(319, 322)
		Me.cspMissionFuncs.TabIndex = 3
		Me.cspMissionFuncs.Text = "Mission Functions"
		Me.cspMissionFuncs.Width = 319
		'
		'gridMissionFuncs
		'
		Me.gridMissionFuncs.AllowAddNew = True
		Me.gridMissionFuncs.AllowDelete = True
		Me.gridMissionFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridMissionFuncs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
		Me.gridMissionFuncs.AutoGenerateColumns = False
		Me.gridMissionFuncs.ColumnInfo = "3,1,0,0,0,-1,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign" & _
		":LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Notes"";Caption:""Notes"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
		Me.gridMissionFuncs.DataSource = Me.MissionFunctionBindingSource
		Me.gridMissionFuncs.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridMissionFuncs.ExtendLastCol = True
		Me.gridMissionFuncs.Location = New System.Drawing.Point(0, 0)
		Me.gridMissionFuncs.Margin = New System.Windows.Forms.Padding(2)
		Me.gridMissionFuncs.Name = "gridMissionFuncs"
		Me.gridMissionFuncs.NewRowWatermark = "double-click or type to add new"
		Me.gridMissionFuncs.Rows.Count = 1
		Me.gridMissionFuncs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
		Me.gridMissionFuncs.Size = New System.Drawing.Size(319, 322)
		Me.gridMissionFuncs.TabIndex = 0
		'
		'MissionFunctionBindingSource
		'
		Me.MissionFunctionBindingSource.DataSource = GetType(MissionFunction)
		'
		'ILoadContainerBindingSource
		'
		Me.ILoadContainerBindingSource.DataSource = GetType(ILoadContainer)
		'
		'ucMissionDiagram
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.cscMain)
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.Name = "ucMissionDiagram"
		Me.Size = New System.Drawing.Size(946, 633)
		CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cscMain.ResumeLayout(False)
		Me.cspLoadNodes.ResumeLayout(False)
		CType(Me.cspLoadsAndJunctions, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cspLoadsAndJunctions.ResumeLayout(False)
		Me.cspWaterLoads.ResumeLayout(False)
		CType(Me.gridWaterJunctions, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.WaterJunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cspElecLoads.ResumeLayout(False)
		CType(Me.gridLoadSections, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ILoadSectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cspDiagram.ResumeLayout(False)
		Me.cspDiagram.PerformLayout()
		Me.ToolStrip1.ResumeLayout(False)
		Me.ToolStrip1.PerformLayout()
		Me.tsOperators.ResumeLayout(False)
		Me.tsOperators.PerformLayout()
		Me.cspMissions.ResumeLayout(False)
		CType(Me.gridMissions, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.MissionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cspMissionFuncs.ResumeLayout(False)
		CType(Me.gridMissionFuncs, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.MissionFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ILoadContainerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
	Protected Friend WithEvents cspLoadNodes As C1.Win.C1SplitContainer.C1SplitterPanel
	Protected Friend WithEvents cspDiagram As C1.Win.C1SplitContainer.C1SplitterPanel
	Protected Friend WithEvents cspMissions As C1.Win.C1SplitContainer.C1SplitterPanel
	Protected Friend WithEvents cspMissionFuncs As C1.Win.C1SplitContainer.C1SplitterPanel

	Protected Friend WithEvents gvMain As Northwoods.Go.GoView
	Protected Friend WithEvents tsOperators As System.Windows.Forms.ToolStrip
	Protected Friend WithEvents tsbAnd As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents tsbOr As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents tsbNot As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents gridLoadSections As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents gridMissions As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents MissionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents gridMissionFuncs As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents MissionFunctionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
	Protected Friend WithEvents tsbMissFuncOnly As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents tsbMofN As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents tsbZoomFull As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents ILoadContainerBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents ILoadSectionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents cspLoadsAndJunctions As C1.Win.C1SplitContainer.C1SplitContainer
	Protected Friend WithEvents cspWaterLoads As C1.Win.C1SplitContainer.C1SplitterPanel
	Protected Friend WithEvents gridWaterJunctions As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents WaterJunctionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents cspElecLoads As C1.Win.C1SplitContainer.C1SplitterPanel
	Protected Friend WithEvents tsbCopyDiagramToClipboard As System.Windows.Forms.ToolStripButton
	Protected Friend WithEvents tsbZoomSelection As System.Windows.Forms.ToolStripButton
End Class
