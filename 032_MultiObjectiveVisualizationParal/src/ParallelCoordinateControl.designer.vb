Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

    'This method is required by the Visual Basic Component Designer
    'It can be modified using the Visual Basic Component Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ParallelCoordinateControl))
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsdColor = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsItemBackground = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemPrimaryBkgnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemSecondaryBkgnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemBkgdGradient = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsdLayout = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsItemShowGrids = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemShowMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemShowStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemShowStems = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbLineColorScheme = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsItemRainbow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemConstant = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemGradient = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemPrimary = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsItemSecondary = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscbColorAxis = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbMaxRanges = New System.Windows.Forms.ToolStripButton()
        Me.tsbMinRanges = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbMaxAxes = New System.Windows.Forms.ToolStripButton()
        Me.tsbMinAxes = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbShowSelected = New System.Windows.Forms.ToolStripButton()
        Me.tsbShowAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbRTFilter = New System.Windows.Forms.ToolStripButton()
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.panMain = New MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl.MainPanel()
        Me.panAxes = New MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl.AxisPanel()
        Me.gridLower = New System.Windows.Forms.DataGridView()
        Me.gridUpper = New System.Windows.Forms.DataGridView()
        Me.stripStatus = New System.Windows.Forms.StatusStrip()
        Me.labTotal = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labTotalData = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labVisible = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labVisibleData = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labSelected = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labSelectedData = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspbGeneral = New System.Windows.Forms.ToolStripProgressBar()
        Me.labAxes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.labAxesData = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmsMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmItemShowGrids = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmItemShowMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmItemShowStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmItemShowStems = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsMain.SuspendLayout()
        Me.panMain.SuspendLayout()
        CType(Me.gridLower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridUpper, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stripStatus.SuspendLayout()
        Me.cmsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.BackColor = System.Drawing.SystemColors.Control
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsdColor, Me.tsdLayout, Me.ToolStripSeparator1, Me.tsbLineColorScheme, Me.tscbColorAxis, Me.ToolStripSeparator2, Me.tsbMaxRanges, Me.tsbMinRanges, Me.ToolStripSeparator3, Me.tsbMaxAxes, Me.tsbMinAxes, Me.ToolStripSeparator5, Me.tsbShowSelected, Me.tsbShowAll, Me.ToolStripSeparator4, Me.tsbRTFilter})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(856, 25)
        Me.tsMain.TabIndex = 0
        '
        'tsdColor
        '
        Me.tsdColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsdColor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemBackground, Me.tsItemBkgdGradient})
        Me.tsdColor.Image = CType(resources.GetObject("tsdColor.Image"), System.Drawing.Image)
        Me.tsdColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdColor.Name = "tsdColor"
        Me.tsdColor.Size = New System.Drawing.Size(29, 22)
        Me.tsdColor.ToolTipText = "Control Color Options"
        '
        'tsItemBackground
        '
        Me.tsItemBackground.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemPrimaryBkgnd, Me.tsItemSecondaryBkgnd})
        Me.tsItemBackground.Name = "tsItemBackground"
        Me.tsItemBackground.Size = New System.Drawing.Size(240, 22)
        Me.tsItemBackground.Text = "Change Background Color"
        Me.tsItemBackground.ToolTipText = "Change the Background Color"
        '
        'tsItemPrimaryBkgnd
        '
        Me.tsItemPrimaryBkgnd.Name = "tsItemPrimaryBkgnd"
        Me.tsItemPrimaryBkgnd.Size = New System.Drawing.Size(129, 22)
        Me.tsItemPrimaryBkgnd.Text = "Primary"
        '
        'tsItemSecondaryBkgnd
        '
        Me.tsItemSecondaryBkgnd.Name = "tsItemSecondaryBkgnd"
        Me.tsItemSecondaryBkgnd.Size = New System.Drawing.Size(129, 22)
        Me.tsItemSecondaryBkgnd.Text = "Secondary"
        '
        'tsItemBkgdGradient
        '
        Me.tsItemBkgdGradient.Name = "tsItemBkgdGradient"
        Me.tsItemBkgdGradient.Size = New System.Drawing.Size(240, 22)
        Me.tsItemBkgdGradient.Text = "Use Background Color Gradient"
        Me.tsItemBkgdGradient.ToolTipText = "Use a Background Gradient or Not"
        '
        'tsdLayout
        '
        Me.tsdLayout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsdLayout.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemShowGrids, Me.tsItemShowMenu, Me.tsItemShowStatus, Me.tsItemShowStems})
        Me.tsdLayout.Image = CType(resources.GetObject("tsdLayout.Image"), System.Drawing.Image)
        Me.tsdLayout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdLayout.Name = "tsdLayout"
        Me.tsdLayout.Size = New System.Drawing.Size(32, 22)
        Me.tsdLayout.ToolTipText = "Layout Options"
        '
        'tsItemShowGrids
        '
        Me.tsItemShowGrids.Name = "tsItemShowGrids"
        Me.tsItemShowGrids.Size = New System.Drawing.Size(167, 22)
        Me.tsItemShowGrids.Text = "Show Grids"
        '
        'tsItemShowMenu
        '
        Me.tsItemShowMenu.Name = "tsItemShowMenu"
        Me.tsItemShowMenu.Size = New System.Drawing.Size(167, 22)
        Me.tsItemShowMenu.Text = "Show Main Menu"
        Me.tsItemShowMenu.ToolTipText = "Show or Hide The Main Menu"
        '
        'tsItemShowStatus
        '
        Me.tsItemShowStatus.Name = "tsItemShowStatus"
        Me.tsItemShowStatus.Size = New System.Drawing.Size(167, 22)
        Me.tsItemShowStatus.Text = "Show Status Bar"
        Me.tsItemShowStatus.ToolTipText = "Show or Hide the Status Bar"
        '
        'tsItemShowStems
        '
        Me.tsItemShowStems.Name = "tsItemShowStems"
        Me.tsItemShowStems.Size = New System.Drawing.Size(167, 22)
        Me.tsItemShowStems.Text = "Show Axis Stems"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbLineColorScheme
        '
        Me.tsbLineColorScheme.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLineColorScheme.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemRainbow, Me.tsItemConstant, Me.tsItemGradient})
        Me.tsbLineColorScheme.Image = CType(resources.GetObject("tsbLineColorScheme.Image"), System.Drawing.Image)
        Me.tsbLineColorScheme.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLineColorScheme.Name = "tsbLineColorScheme"
        Me.tsbLineColorScheme.Size = New System.Drawing.Size(32, 22)
        Me.tsbLineColorScheme.ToolTipText = "Rescale Color/Select Line Color Scheme"
        '
        'tsItemRainbow
        '
        Me.tsItemRainbow.Enabled = False
        Me.tsItemRainbow.Image = My.Resources.Resources.rainbow
        Me.tsItemRainbow.Name = "tsItemRainbow"
        Me.tsItemRainbow.Size = New System.Drawing.Size(122, 22)
        Me.tsItemRainbow.Text = "Rainbow"
        Me.tsItemRainbow.ToolTipText = "Color Lines According to a Rainbow"
        '
        'tsItemConstant
        '
        Me.tsItemConstant.Image = CType(resources.GetObject("tsItemConstant.Image"), System.Drawing.Image)
        Me.tsItemConstant.Name = "tsItemConstant"
        Me.tsItemConstant.Size = New System.Drawing.Size(122, 22)
        Me.tsItemConstant.Text = "Constant"
        Me.tsItemConstant.ToolTipText = "Make all Lines the Same Color"
        '
        'tsItemGradient
        '
        Me.tsItemGradient.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsItemPrimary, Me.tsItemSecondary})
        Me.tsItemGradient.Enabled = False
        Me.tsItemGradient.Name = "tsItemGradient"
        Me.tsItemGradient.Size = New System.Drawing.Size(122, 22)
        Me.tsItemGradient.Text = "Gradient"
        '
        'tsItemPrimary
        '
        Me.tsItemPrimary.Name = "tsItemPrimary"
        Me.tsItemPrimary.Size = New System.Drawing.Size(129, 22)
        Me.tsItemPrimary.Text = "Primary"
        '
        'tsItemSecondary
        '
        Me.tsItemSecondary.Name = "tsItemSecondary"
        Me.tsItemSecondary.Size = New System.Drawing.Size(129, 22)
        Me.tsItemSecondary.Text = "Secondary"
        '
        'tscbColorAxis
        '
        Me.tscbColorAxis.AutoToolTip = True
        Me.tscbColorAxis.MaxDropDownItems = DEFAULT_AXIS_WIDTH
        Me.tscbColorAxis.Name = "tscbColorAxis"
        Me.tscbColorAxis.Size = New System.Drawing.Size(175, 25)
        Me.tscbColorAxis.ToolTipText = "Axis by Which to Color Lines"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbMaxRanges
        '
        Me.tsbMaxRanges.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMaxRanges.Image = CType(resources.GetObject("tsbMaxRanges.Image"), System.Drawing.Image)
        Me.tsbMaxRanges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMaxRanges.Name = "tsbMaxRanges"
        Me.tsbMaxRanges.Size = New System.Drawing.Size(23, 22)
        Me.tsbMaxRanges.ToolTipText = "Maximize All Ranges"
        '
        'tsbMinRanges
        '
        Me.tsbMinRanges.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMinRanges.Image = CType(resources.GetObject("tsbMinRanges.Image"), System.Drawing.Image)
        Me.tsbMinRanges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMinRanges.Name = "tsbMinRanges"
        Me.tsbMinRanges.Size = New System.Drawing.Size(23, 22)
        Me.tsbMinRanges.ToolTipText = "Minimize All Ranges"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbMaxAxes
        '
        Me.tsbMaxAxes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMaxAxes.Image = CType(resources.GetObject("tsbMaxAxes.Image"), System.Drawing.Image)
        Me.tsbMaxAxes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMaxAxes.Name = "tsbMaxAxes"
        Me.tsbMaxAxes.Size = New System.Drawing.Size(23, 22)
        Me.tsbMaxAxes.ToolTipText = "Maximize Axis Ranges to Data"
        '
        'tsbMinAxes
        '
        Me.tsbMinAxes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMinAxes.Image = CType(resources.GetObject("tsbMinAxes.Image"), System.Drawing.Image)
        Me.tsbMinAxes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMinAxes.Name = "tsbMinAxes"
        Me.tsbMinAxes.Size = New System.Drawing.Size(23, 22)
        Me.tsbMinAxes.ToolTipText = "Minimize Axis Ranges to Filter Locations"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbShowSelected
        '
        Me.tsbShowSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbShowSelected.Image = CType(resources.GetObject("tsbShowSelected.Image"), System.Drawing.Image)
        Me.tsbShowSelected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbShowSelected.Name = "tsbShowSelected"
        Me.tsbShowSelected.Size = New System.Drawing.Size(23, 22)
        Me.tsbShowSelected.ToolTipText = "Show Only Selected"
        '
        'tsbShowAll
        '
        Me.tsbShowAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbShowAll.Image = CType(resources.GetObject("tsbShowAll.Image"), System.Drawing.Image)
        Me.tsbShowAll.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbShowAll.Name = "tsbShowAll"
        Me.tsbShowAll.Size = New System.Drawing.Size(23, 22)
        Me.tsbShowAll.ToolTipText = "Show All In Range"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbRTFilter
        '
        Me.tsbRTFilter.CheckOnClick = True
        Me.tsbRTFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRTFilter.Image = CType(resources.GetObject("tsbRTFilter.Image"), System.Drawing.Image)
        Me.tsbRTFilter.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbRTFilter.Name = "tsbRTFilter"
        Me.tsbRTFilter.Size = New System.Drawing.Size(23, 22)
        Me.tsbRTFilter.Text = "ToolStripButton1"
        Me.tsbRTFilter.ToolTipText = "Toggle Real Time Filter"
        '
        'panMain
        '
        Me.panMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panMain.AutoScroll = True
        Me.panMain.BackColor = System.Drawing.Color.Transparent
        Me.panMain.Controls.Add(Me.panAxes)
        Me.panMain.Controls.Add(Me.gridLower)
        Me.panMain.Controls.Add(Me.gridUpper)
        Me.panMain.Location = New System.Drawing.Point(0, 25)
        Me.panMain.Margin = New System.Windows.Forms.Padding(0)
        Me.panMain.Name = "panMain"
        Me.panMain.Owner = Nothing
        Me.panMain.Size = New System.Drawing.Size(853, 431)
        Me.panMain.TabIndex = 1
        '
        'panAxes
        '
        Me.panAxes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panAxes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.panAxes.Location = New System.Drawing.Point(0, 40)
        Me.panAxes.Margin = New System.Windows.Forms.Padding(0)
        Me.panAxes.Name = "panAxes"
        Me.panAxes.Owner = Nothing
        Me.panAxes.Size = New System.Drawing.Size(853, 351)
        Me.panAxes.TabIndex = 3
        '
        'gridLower
        '
        Me.gridLower.AllowUserToAddRows = False
        Me.gridLower.AllowUserToDeleteRows = False
        Me.gridLower.AllowUserToResizeColumns = False
        Me.gridLower.AllowUserToResizeRows = False
        Me.gridLower.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gridLower.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridLower.ColumnHeadersVisible = False
        Me.gridLower.Location = New System.Drawing.Point(0, 391)
        Me.gridLower.Margin = New System.Windows.Forms.Padding(0)
        Me.gridLower.Name = "gridLower"
        Me.gridLower.RowHeadersVisible = False
        Me.gridLower.RowTemplate.Height = 19
        Me.gridLower.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.gridLower.ShowCellErrors = False
        Me.gridLower.ShowCellToolTips = False
        Me.gridLower.ShowRowErrors = False
        Me.gridLower.Size = New System.Drawing.Size(853, 40)
        Me.gridLower.TabIndex = 2
        '
        'gridUpper
        '
        Me.gridUpper.AllowUserToAddRows = False
        Me.gridUpper.AllowUserToDeleteRows = False
        Me.gridUpper.AllowUserToResizeColumns = False
        Me.gridUpper.AllowUserToResizeRows = False
        Me.gridUpper.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridUpper.ColumnHeadersVisible = False
        Me.gridUpper.Location = New System.Drawing.Point(0, 0)
        Me.gridUpper.Margin = New System.Windows.Forms.Padding(0)
        Me.gridUpper.Name = "gridUpper"
        Me.gridUpper.RowHeadersVisible = False
        Me.gridUpper.RowTemplate.Height = 19
        Me.gridUpper.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.gridUpper.ShowCellErrors = False
        Me.gridUpper.ShowRowErrors = False
        Me.gridUpper.Size = New System.Drawing.Size(853, 40)
        Me.gridUpper.TabIndex = 2
        '
        'stripStatus
        '
        Me.stripStatus.BackColor = System.Drawing.SystemColors.Control
        Me.stripStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.labTotal, Me.labTotalData, Me.labVisible, Me.labVisibleData, Me.labSelected, Me.labSelectedData, Me.tspbGeneral, Me.labAxes, Me.labAxesData})
        Me.stripStatus.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.stripStatus.Location = New System.Drawing.Point(0, 456)
        Me.stripStatus.Name = "stripStatus"
        Me.stripStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.stripStatus.Size = New System.Drawing.Size(856, 22)
        Me.stripStatus.SizingGrip = False
        Me.stripStatus.TabIndex = 2
        '
        'labTotal
        '
        Me.labTotal.AutoSize = False
        Me.labTotal.BackColor = System.Drawing.SystemColors.Control
        Me.labTotal.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labTotal.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labTotal.Name = "labTotal"
        Me.labTotal.Size = New System.Drawing.Size(39, 16)
        Me.labTotal.Text = "Total:"
        Me.labTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labTotalData
        '
        Me.labTotalData.AutoSize = False
        Me.labTotalData.BackColor = System.Drawing.SystemColors.Control
        Me.labTotalData.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labTotalData.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labTotalData.Name = "labTotalData"
        Me.labTotalData.Size = New System.Drawing.Size(60, 16)
        Me.labTotalData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labVisible
        '
        Me.labVisible.AutoSize = False
        Me.labVisible.BackColor = System.Drawing.SystemColors.Control
        Me.labVisible.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labVisible.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labVisible.Name = "labVisible"
        Me.labVisible.Size = New System.Drawing.Size(40, 16)
        Me.labVisible.Text = "Visible:"
        Me.labVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labVisibleData
        '
        Me.labVisibleData.AutoSize = False
        Me.labVisibleData.BackColor = System.Drawing.SystemColors.Control
        Me.labVisibleData.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labVisibleData.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labVisibleData.Name = "labVisibleData"
        Me.labVisibleData.Size = New System.Drawing.Size(60, 16)
        Me.labVisibleData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labSelected
        '
        Me.labSelected.AutoSize = False
        Me.labSelected.BackColor = System.Drawing.SystemColors.Control
        Me.labSelected.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labSelected.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labSelected.Name = "labSelected"
        Me.labSelected.Size = New System.Drawing.Size(52, 16)
        Me.labSelected.Text = "Selected:"
        Me.labSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labSelectedData
        '
        Me.labSelectedData.AutoSize = False
        Me.labSelectedData.BackColor = System.Drawing.SystemColors.Control
        Me.labSelectedData.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labSelectedData.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labSelectedData.Name = "labSelectedData"
        Me.labSelectedData.Size = New System.Drawing.Size(60, 16)
        Me.labSelectedData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tspbGeneral
        '
        Me.tspbGeneral.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tspbGeneral.Name = "tspbGeneral"
        Me.tspbGeneral.Size = New System.Drawing.Size(DEFAULT_AXIS_WIDTH, 16)
        Me.tspbGeneral.Visible = False
        '
        'labAxes
        '
        Me.labAxes.AutoSize = False
        Me.labAxes.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labAxes.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labAxes.Name = "labAxes"
        Me.labAxes.Size = New System.Drawing.Size(39, 16)
        Me.labAxes.Text = "Axes:"
        '
        'labAxesData
        '
        Me.labAxesData.AutoSize = False
        Me.labAxesData.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.labAxesData.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.labAxesData.Name = "labAxesData"
        Me.labAxesData.Size = New System.Drawing.Size(60, 16)
        '
        'cmsMain
        '
        Me.cmsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmItemShowGrids, Me.cmItemShowMenu, Me.cmItemShowStatus, Me.cmItemShowStems})
        Me.cmsMain.Name = "cmsMain"
        Me.cmsMain.Size = New System.Drawing.Size(168, 92)
        '
        'cmItemShowGrids
        '
        Me.cmItemShowGrids.Name = "cmItemShowGrids"
        Me.cmItemShowGrids.Size = New System.Drawing.Size(167, 22)
        Me.cmItemShowGrids.Text = "Show Grids"
        '
        'cmItemShowMenu
        '
        Me.cmItemShowMenu.Name = "cmItemShowMenu"
        Me.cmItemShowMenu.Size = New System.Drawing.Size(167, 22)
        Me.cmItemShowMenu.Text = "Show Main Menu"
        '
        'cmItemShowStatus
        '
        Me.cmItemShowStatus.Name = "cmItemShowStatus"
        Me.cmItemShowStatus.Size = New System.Drawing.Size(167, 22)
        Me.cmItemShowStatus.Text = "Show Status Bar"
        '
        'cmItemShowStems
        '
        Me.cmItemShowStems.Name = "cmItemShowStems"
        Me.cmItemShowStems.Size = New System.Drawing.Size(167, 22)
        Me.cmItemShowStems.Text = "Show Axis Stems"
        '
        'ParallelCoordinateControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ContextMenuStrip = Me.cmsMain
        Me.Controls.Add(Me.stripStatus)
        Me.Controls.Add(Me.panMain)
        Me.Controls.Add(Me.tsMain)
        Me.DoubleBuffered = True
        Me.Name = "ParallelCoordinateControl"
        Me.Size = New System.Drawing.Size(856, 478)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.panMain.ResumeLayout(False)
        CType(Me.gridLower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridUpper, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stripStatus.ResumeLayout(False)
        Me.stripStatus.PerformLayout()
        Me.cmsMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Components"

#Region "Toolbar"

    ''' <summary>
    ''' Toolbar across the top of the interface.
    ''' </summary>
    Protected Friend WithEvents tsMain As ToolStrip

    Protected Friend WithEvents toolTip As ToolTip

    ''' <summary>
    ''' Toolbar Items
    ''' </summary>
    Protected Friend WithEvents tsdColor As ToolStripDropDownButton, _
        tsItemBackground As ToolStripMenuItem, _
        tsItemBkgdGradient As ToolStripMenuItem
#End Region 'Toolbar

#End Region 'Components

End Class
