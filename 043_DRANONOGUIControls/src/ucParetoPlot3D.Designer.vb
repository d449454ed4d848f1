Partial Class ucParetoPlot3D
    Inherits ucViewManaged

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucParetoPlot3D))
        Dim CentralTabMinimumSize7 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize8 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize12 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Dim CentralTabMinimumSize13 As C1.Win.C1Command.CentralTabMinimumSize = New C1.Win.C1Command.CentralTabMinimumSize()
        Me.chrtPareto = New C1.Win.C1Chart3D.C1Chart3D()
        Me.rbShowAll = New System.Windows.Forms.RadioButton()
        Me.rbShowFeas = New System.Windows.Forms.RadioButton()
        Me.tsControls = New System.Windows.Forms.ToolStrip()
        Me.tsbCopyChart = New System.Windows.Forms.ToolStripButton()
        Me.labPtSize = New System.Windows.Forms.Label()
        Me.nudPointSize = New System.Windows.Forms.NumericUpDown()
        Me.gbOrthoView = New System.Windows.Forms.GroupBox()
        Me.btnBackOrtho = New System.Windows.Forms.Button()
        Me.btnFrontOrtho = New System.Windows.Forms.Button()
        Me.btnRightOrtho = New System.Windows.Forms.Button()
        Me.btnLeftOrtho = New System.Windows.Forms.Button()
        Me.btnBottomOrtho = New System.Windows.Forms.Button()
        Me.btnTopOrtho = New System.Windows.Forms.Button()
        Me.gbIsoView = New System.Windows.Forms.GroupBox()
        Me.btnSEIso = New System.Windows.Forms.Button()
        Me.btnSWIso = New System.Windows.Forms.Button()
        Me.btnNWIso = New System.Windows.Forms.Button()
        Me.btnNEIso = New System.Windows.Forms.Button()
        Me.cbShowGrids = New System.Windows.Forms.CheckBox()
        Me.cbPointLabels = New System.Windows.Forms.CheckBox()
        Me.cbDropLines = New System.Windows.Forms.CheckBox()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.ccdControls = New C1.Win.C1Command.C1CommandDock()
        Me.cdtControls = New C1.Win.C1Command.C1DockingTab()
        Me.cdtpControls = New C1.Win.C1Command.C1DockingTabPage()
        Me.panControls = New System.Windows.Forms.Panel()
        Me.ckbDupFilter = New System.Windows.Forms.CheckBox()
        Me.ckbDupFilterAll = New System.Windows.Forms.CheckBox()
        Me.btnRescaleAxes = New System.Windows.Forms.Button()
        Me.ckbColorByFeas = New System.Windows.Forms.CheckBox()
        Me.gbAxes = New System.Windows.Forms.GroupBox()
        Me.comboZAxis = New System.Windows.Forms.ComboBox()
        Me.comboYAxis = New System.Windows.Forms.ComboBox()
        Me.comboXAxis = New System.Windows.Forms.ComboBox()
        Me.labZAxis = New System.Windows.Forms.Label()
        Me.labYAxis = New System.Windows.Forms.Label()
        Me.labXAxis = New System.Windows.Forms.Label()
        Me.cdtpActionKey = New C1.Win.C1Command.C1DockingTabPage()
        Me.gridActionKey = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tslNumPts = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslNumPtsDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslFeasible = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslFeasibleDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslInfeasible = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslInfeasibleDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.t = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslAction = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ccdLeft = New C1.Win.C1Command.C1CommandDock()
        Me.ccdTop = New C1.Win.C1Command.C1CommandDock()
        Me.ccdBottom = New C1.Win.C1Command.C1CommandDock()
        CType(Me.chrtPareto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsControls.SuspendLayout()
        CType(Me.nudPointSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOrthoView.SuspendLayout()
        Me.gbIsoView.SuspendLayout()
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdControls.SuspendLayout()
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtControls.SuspendLayout()
        Me.cdtpControls.SuspendLayout()
        Me.panControls.SuspendLayout()
        Me.gbAxes.SuspendLayout()
        Me.cdtpActionKey.SuspendLayout()
        CType(Me.gridActionKey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ssMain.SuspendLayout()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtPareto
        '
        Me.chrtPareto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtPareto.InteractionData = "Zoom,True,Left,Shift, Alt;Scale,True,Middle,Shift;Rotate,True,Left,Shift;Transla" & _
"te,True,Left,Alt"
        Me.chrtPareto.Location = New System.Drawing.Point(0, 0)
        Me.chrtPareto.Name = "chrtPareto"
        Me.chrtPareto.PropBag = resources.GetString("chrtPareto.PropBag")
        Me.chrtPareto.Size = New System.Drawing.Size(566, 619)
        Me.chrtPareto.TabIndex = 0
        '
        'rbShowAll
        '
        Me.rbShowAll.AutoSize = True
        Me.rbShowAll.BackColor = System.Drawing.Color.Transparent
        Me.rbShowAll.Location = New System.Drawing.Point(6, 30)
        Me.rbShowAll.Name = "rbShowAll"
        Me.rbShowAll.Size = New System.Drawing.Size(98, 17)
        Me.rbShowAll.TabIndex = 1
        Me.rbShowAll.TabStop = True
        Me.rbShowAll.Text = "Show All Points"
        Me.toolTip.SetToolTip(Me.rbShowAll, "Select this to see all points on the plot including those with limit violations.")
        Me.rbShowAll.UseVisualStyleBackColor = False
        '
        'rbShowFeas
        '
        Me.rbShowFeas.AutoSize = True
        Me.rbShowFeas.BackColor = System.Drawing.Color.Transparent
        Me.rbShowFeas.Location = New System.Drawing.Point(6, 7)
        Me.rbShowFeas.Name = "rbShowFeas"
        Me.rbShowFeas.Size = New System.Drawing.Size(150, 17)
        Me.rbShowFeas.TabIndex = 1
        Me.rbShowFeas.TabStop = True
        Me.rbShowFeas.Text = "Show Feasible Points Only"
        Me.toolTip.SetToolTip(Me.rbShowFeas, "Select this to see only the limit violation free points on the plot.")
        Me.rbShowFeas.UseVisualStyleBackColor = False
        '
        'tsControls
        '
        Me.tsControls.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsControls.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsControls.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbCopyChart})
        Me.tsControls.Location = New System.Drawing.Point(0, 24)
        Me.tsControls.Name = "tsControls"
        Me.tsControls.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsControls.Size = New System.Drawing.Size(222, 31)
        Me.tsControls.TabIndex = 9
        '
        'tsbCopyChart
        '
        Me.tsbCopyChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopyChart.Image = CType(resources.GetObject("tsbCopyChart.Image"), System.Drawing.Image)
        Me.tsbCopyChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopyChart.Name = "tsbCopyChart"
        Me.tsbCopyChart.Size = New System.Drawing.Size(28, 28)
        Me.tsbCopyChart.Text = "Copy Chart to Clipboard"
        '
        'labPtSize
        '
        Me.labPtSize.AutoSize = True
        Me.labPtSize.Location = New System.Drawing.Point(9, 154)
        Me.labPtSize.Name = "labPtSize"
        Me.labPtSize.Size = New System.Drawing.Size(54, 13)
        Me.labPtSize.TabIndex = 7
        Me.labPtSize.Text = "Point Size"
        '
        'nudPointSize
        '
        Me.nudPointSize.Location = New System.Drawing.Point(69, 152)
        Me.nudPointSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPointSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPointSize.Name = "nudPointSize"
        Me.nudPointSize.Size = New System.Drawing.Size(112, 20)
        Me.nudPointSize.TabIndex = 6
        Me.toolTip.SetToolTip(Me.nudPointSize, "Controls the size of the points on the plot (value in pixels).")
        Me.nudPointSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'gbOrthoView
        '
        Me.gbOrthoView.Controls.Add(Me.btnBackOrtho)
        Me.gbOrthoView.Controls.Add(Me.btnFrontOrtho)
        Me.gbOrthoView.Controls.Add(Me.btnRightOrtho)
        Me.gbOrthoView.Controls.Add(Me.btnLeftOrtho)
        Me.gbOrthoView.Controls.Add(Me.btnBottomOrtho)
        Me.gbOrthoView.Controls.Add(Me.btnTopOrtho)
        Me.gbOrthoView.Location = New System.Drawing.Point(6, 385)
        Me.gbOrthoView.Name = "gbOrthoView"
        Me.gbOrthoView.Size = New System.Drawing.Size(176, 132)
        Me.gbOrthoView.TabIndex = 5
        Me.gbOrthoView.TabStop = False
        Me.gbOrthoView.Text = "Orthogonal View"
        '
        'btnBackOrtho
        '
        Me.btnBackOrtho.BackColor = System.Drawing.SystemColors.ControlDark
        Me.btnBackOrtho.Location = New System.Drawing.Point(88, 49)
        Me.btnBackOrtho.Name = "btnBackOrtho"
        Me.btnBackOrtho.Size = New System.Drawing.Size(40, 30)
        Me.btnBackOrtho.TabIndex = 4
        Me.btnBackOrtho.Text = "Back"
        Me.btnBackOrtho.UseVisualStyleBackColor = False
        '
        'btnFrontOrtho
        '
        Me.btnFrontOrtho.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnFrontOrtho.Location = New System.Drawing.Point(49, 66)
        Me.btnFrontOrtho.Name = "btnFrontOrtho"
        Me.btnFrontOrtho.Size = New System.Drawing.Size(39, 30)
        Me.btnFrontOrtho.TabIndex = 4
        Me.btnFrontOrtho.Text = "Front"
        Me.toolTip.SetToolTip(Me.btnFrontOrtho, "View Orthogonally from the Front")
        Me.btnFrontOrtho.UseVisualStyleBackColor = False
        '
        'btnRightOrtho
        '
        Me.btnRightOrtho.Location = New System.Drawing.Point(128, 61)
        Me.btnRightOrtho.Name = "btnRightOrtho"
        Me.btnRightOrtho.Size = New System.Drawing.Size(42, 30)
        Me.btnRightOrtho.TabIndex = 4
        Me.btnRightOrtho.Text = "Right"
        Me.toolTip.SetToolTip(Me.btnRightOrtho, "View Orthogonally from the Right")
        Me.btnRightOrtho.UseVisualStyleBackColor = True
        '
        'btnLeftOrtho
        '
        Me.btnLeftOrtho.Location = New System.Drawing.Point(6, 61)
        Me.btnLeftOrtho.Name = "btnLeftOrtho"
        Me.btnLeftOrtho.Size = New System.Drawing.Size(42, 30)
        Me.btnLeftOrtho.TabIndex = 4
        Me.btnLeftOrtho.Text = "Left"
        Me.toolTip.SetToolTip(Me.btnLeftOrtho, "View Orthogonally from the Left")
        Me.btnLeftOrtho.UseVisualStyleBackColor = True
        '
        'btnBottomOrtho
        '
        Me.btnBottomOrtho.Location = New System.Drawing.Point(55, 97)
        Me.btnBottomOrtho.Name = "btnBottomOrtho"
        Me.btnBottomOrtho.Size = New System.Drawing.Size(66, 30)
        Me.btnBottomOrtho.TabIndex = 4
        Me.btnBottomOrtho.Text = "Bottom"
        Me.toolTip.SetToolTip(Me.btnBottomOrtho, "View Orthogonally from the Bottom")
        Me.btnBottomOrtho.UseVisualStyleBackColor = True
        '
        'btnTopOrtho
        '
        Me.btnTopOrtho.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnTopOrtho.Location = New System.Drawing.Point(55, 19)
        Me.btnTopOrtho.Name = "btnTopOrtho"
        Me.btnTopOrtho.Size = New System.Drawing.Size(66, 30)
        Me.btnTopOrtho.TabIndex = 4
        Me.btnTopOrtho.Text = "Top"
        Me.toolTip.SetToolTip(Me.btnTopOrtho, "View Orthogonally from the Top")
        Me.btnTopOrtho.UseVisualStyleBackColor = True
        '
        'gbIsoView
        '
        Me.gbIsoView.Controls.Add(Me.btnSEIso)
        Me.gbIsoView.Controls.Add(Me.btnSWIso)
        Me.gbIsoView.Controls.Add(Me.btnNWIso)
        Me.gbIsoView.Controls.Add(Me.btnNEIso)
        Me.gbIsoView.Location = New System.Drawing.Point(6, 285)
        Me.gbIsoView.Name = "gbIsoView"
        Me.gbIsoView.Size = New System.Drawing.Size(176, 94)
        Me.gbIsoView.TabIndex = 4
        Me.gbIsoView.TabStop = False
        Me.gbIsoView.Text = "Isometric View"
        '
        'btnSEIso
        '
        Me.btnSEIso.Location = New System.Drawing.Point(90, 55)
        Me.btnSEIso.Name = "btnSEIso"
        Me.btnSEIso.Size = New System.Drawing.Size(80, 30)
        Me.btnSEIso.TabIndex = 3
        Me.btnSEIso.Text = "South East"
        Me.toolTip.SetToolTip(Me.btnSEIso, "View Isometrically from the Southeast")
        Me.btnSEIso.UseVisualStyleBackColor = True
        '
        'btnSWIso
        '
        Me.btnSWIso.Location = New System.Drawing.Point(6, 55)
        Me.btnSWIso.Name = "btnSWIso"
        Me.btnSWIso.Size = New System.Drawing.Size(78, 30)
        Me.btnSWIso.TabIndex = 3
        Me.btnSWIso.Text = "South West"
        Me.toolTip.SetToolTip(Me.btnSWIso, "View Isometrically from the Southwest")
        Me.btnSWIso.UseVisualStyleBackColor = True
        '
        'btnNWIso
        '
        Me.btnNWIso.Location = New System.Drawing.Point(6, 19)
        Me.btnNWIso.Name = "btnNWIso"
        Me.btnNWIso.Size = New System.Drawing.Size(78, 30)
        Me.btnNWIso.TabIndex = 3
        Me.btnNWIso.Text = "North West"
        Me.toolTip.SetToolTip(Me.btnNWIso, "View Isometrically from the Northwest")
        Me.btnNWIso.UseVisualStyleBackColor = True
        '
        'btnNEIso
        '
        Me.btnNEIso.Location = New System.Drawing.Point(90, 19)
        Me.btnNEIso.Name = "btnNEIso"
        Me.btnNEIso.Size = New System.Drawing.Size(80, 30)
        Me.btnNEIso.TabIndex = 3
        Me.btnNEIso.Text = "North East*"
        Me.toolTip.SetToolTip(Me.btnNEIso, "View Isometrically from the Northeast")
        Me.btnNEIso.UseVisualStyleBackColor = True
        '
        'cbShowGrids
        '
        Me.cbShowGrids.AutoSize = True
        Me.cbShowGrids.Location = New System.Drawing.Point(6, 98)
        Me.cbShowGrids.Name = "cbShowGrids"
        Me.cbShowGrids.Size = New System.Drawing.Size(80, 17)
        Me.cbShowGrids.TabIndex = 2
        Me.cbShowGrids.Text = "Show Grids"
        Me.toolTip.SetToolTip(Me.cbShowGrids, "Check this box to see grids drawn on all forward facing planes of the plot.")
        Me.cbShowGrids.UseVisualStyleBackColor = True
        '
        'cbPointLabels
        '
        Me.cbPointLabels.AutoSize = True
        Me.cbPointLabels.Location = New System.Drawing.Point(6, 76)
        Me.cbPointLabels.Name = "cbPointLabels"
        Me.cbPointLabels.Size = New System.Drawing.Size(114, 17)
        Me.cbPointLabels.TabIndex = 2
        Me.cbPointLabels.Text = "Show Point Labels"
        Me.toolTip.SetToolTip(Me.cbPointLabels, "Check this box to have the point index labels displayed on the plot.")
        Me.cbPointLabels.UseVisualStyleBackColor = True
        '
        'cbDropLines
        '
        Me.cbDropLines.AutoSize = True
        Me.cbDropLines.Location = New System.Drawing.Point(6, 53)
        Me.cbDropLines.Name = "cbDropLines"
        Me.cbDropLines.Size = New System.Drawing.Size(100, 17)
        Me.cbDropLines.TabIndex = 2
        Me.cbDropLines.Text = "Show Droplines"
        Me.toolTip.SetToolTip(Me.cbDropLines, "Check this to see lines dropped from the points on the plot to the XY plane.")
        Me.cbDropLines.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'ccdControls
        '
        Me.ccdControls.AllowFloat = False
        CentralTabMinimumSize7.Width = 20
        CentralTabMinimumSize7.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdControls.CentralTabMinimumSize = CentralTabMinimumSize7
        Me.ccdControls.Controls.Add(Me.cdtControls)
        Me.ccdControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.ccdControls.Id = 2
        Me.ccdControls.Location = New System.Drawing.Point(566, 0)
        Me.ccdControls.Name = "ccdControls"
        Me.ccdControls.Size = New System.Drawing.Size(225, 619)
        '
        'cdtControls
        '
        Me.cdtControls.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.cdtControls.AutoHiding = True
        Me.cdtControls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cdtControls.CanAutoHide = True
        Me.cdtControls.CanMoveTabs = True
        Me.cdtControls.Controls.Add(Me.cdtpControls)
        Me.cdtControls.Controls.Add(Me.cdtpActionKey)
        Me.cdtControls.Location = New System.Drawing.Point(0, 0)
        Me.cdtControls.Name = "cdtControls"
        Me.cdtControls.ShowCaption = True
        Me.cdtControls.ShowSingleTab = False
        Me.cdtControls.Size = New System.Drawing.Size(225, 619)
        Me.cdtControls.TabIndex = 0
        Me.cdtControls.TabsSpacing = 0
        Me.cdtControls.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'cdtpControls
        '
        Me.cdtpControls.CaptionVisible = True
        Me.cdtpControls.Controls.Add(Me.panControls)
        Me.cdtpControls.Controls.Add(Me.tsControls)
        Me.cdtpControls.Location = New System.Drawing.Point(3, 0)
        Me.cdtpControls.Name = "cdtpControls"
        Me.cdtpControls.Size = New System.Drawing.Size(222, 595)
        Me.cdtpControls.TabIndex = 0
        Me.cdtpControls.Text = "Controls"
        '
        'panControls
        '
        Me.panControls.AutoScroll = True
        Me.panControls.Controls.Add(Me.ckbDupFilter)
        Me.panControls.Controls.Add(Me.ckbDupFilterAll)
        Me.panControls.Controls.Add(Me.btnRescaleAxes)
        Me.panControls.Controls.Add(Me.ckbColorByFeas)
        Me.panControls.Controls.Add(Me.gbOrthoView)
        Me.panControls.Controls.Add(Me.rbShowFeas)
        Me.panControls.Controls.Add(Me.gbIsoView)
        Me.panControls.Controls.Add(Me.rbShowAll)
        Me.panControls.Controls.Add(Me.nudPointSize)
        Me.panControls.Controls.Add(Me.cbDropLines)
        Me.panControls.Controls.Add(Me.gbAxes)
        Me.panControls.Controls.Add(Me.cbShowGrids)
        Me.panControls.Controls.Add(Me.labPtSize)
        Me.panControls.Controls.Add(Me.cbPointLabels)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panControls.Location = New System.Drawing.Point(0, 55)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(222, 540)
        Me.panControls.TabIndex = 12
        '
        'ckbDupFilter
        '
        Me.ckbDupFilter.Appearance = System.Windows.Forms.Appearance.Button
        Me.ckbDupFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ckbDupFilter.Location = New System.Drawing.Point(0, 546)
        Me.ckbDupFilter.Name = "ckbDupFilter"
        Me.ckbDupFilter.Size = New System.Drawing.Size(205, 24)
        Me.ckbDupFilter.TabIndex = 14
        Me.ckbDupFilter.Text = "Last Period Duplicate Filter"
        Me.ckbDupFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ckbDupFilter.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ckbDupFilter.UseVisualStyleBackColor = True
        '
        'ckbDupFilterAll
        '
        Me.ckbDupFilterAll.Appearance = System.Windows.Forms.Appearance.Button
        Me.ckbDupFilterAll.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ckbDupFilterAll.Location = New System.Drawing.Point(0, 570)
        Me.ckbDupFilterAll.Name = "ckbDupFilterAll"
        Me.ckbDupFilterAll.Size = New System.Drawing.Size(205, 24)
        Me.ckbDupFilterAll.TabIndex = 13
        Me.ckbDupFilterAll.Text = "All Periods Duplicate Filter"
        Me.ckbDupFilterAll.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ckbDupFilterAll.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ckbDupFilterAll.UseVisualStyleBackColor = True
        '
        'btnRescaleAxes
        '
        Me.btnRescaleAxes.Location = New System.Drawing.Point(7, 523)
        Me.btnRescaleAxes.Name = "btnRescaleAxes"
        Me.btnRescaleAxes.Size = New System.Drawing.Size(175, 23)
        Me.btnRescaleAxes.TabIndex = 13
        Me.btnRescaleAxes.Text = "Rescale Axes to Data"
        Me.btnRescaleAxes.UseVisualStyleBackColor = True
        '
        'ckbColorByFeas
        '
        Me.ckbColorByFeas.Appearance = System.Windows.Forms.Appearance.Button
        Me.ckbColorByFeas.Location = New System.Drawing.Point(6, 121)
        Me.ckbColorByFeas.Name = "ckbColorByFeas"
        Me.ckbColorByFeas.Size = New System.Drawing.Size(181, 24)
        Me.ckbColorByFeas.TabIndex = 12
        Me.ckbColorByFeas.Text = "Color By Feasibility"
        Me.ckbColorByFeas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ckbColorByFeas.UseVisualStyleBackColor = True
        '
        'gbAxes
        '
        Me.gbAxes.Controls.Add(Me.comboZAxis)
        Me.gbAxes.Controls.Add(Me.comboYAxis)
        Me.gbAxes.Controls.Add(Me.comboXAxis)
        Me.gbAxes.Controls.Add(Me.labZAxis)
        Me.gbAxes.Controls.Add(Me.labYAxis)
        Me.gbAxes.Controls.Add(Me.labXAxis)
        Me.gbAxes.Location = New System.Drawing.Point(6, 173)
        Me.gbAxes.Name = "gbAxes"
        Me.gbAxes.Size = New System.Drawing.Size(176, 106)
        Me.gbAxes.TabIndex = 10
        Me.gbAxes.TabStop = False
        Me.gbAxes.Text = "Axes"
        '
        'comboZAxis
        '
        Me.comboZAxis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboZAxis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboZAxis.FormattingEnabled = True
        Me.comboZAxis.Location = New System.Drawing.Point(29, 74)
        Me.comboZAxis.Name = "comboZAxis"
        Me.comboZAxis.Size = New System.Drawing.Size(141, 21)
        Me.comboZAxis.TabIndex = 1
        '
        'comboYAxis
        '
        Me.comboYAxis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboYAxis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboYAxis.FormattingEnabled = True
        Me.comboYAxis.Location = New System.Drawing.Point(29, 48)
        Me.comboYAxis.Name = "comboYAxis"
        Me.comboYAxis.Size = New System.Drawing.Size(141, 21)
        Me.comboYAxis.TabIndex = 1
        '
        'comboXAxis
        '
        Me.comboXAxis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboXAxis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboXAxis.FormattingEnabled = True
        Me.comboXAxis.Location = New System.Drawing.Point(29, 20)
        Me.comboXAxis.Name = "comboXAxis"
        Me.comboXAxis.Size = New System.Drawing.Size(141, 21)
        Me.comboXAxis.TabIndex = 1
        '
        'labZAxis
        '
        Me.labZAxis.AutoSize = True
        Me.labZAxis.Location = New System.Drawing.Point(6, 77)
        Me.labZAxis.Name = "labZAxis"
        Me.labZAxis.Size = New System.Drawing.Size(17, 13)
        Me.labZAxis.TabIndex = 0
        Me.labZAxis.Text = "Z:"
        '
        'labYAxis
        '
        Me.labYAxis.AutoSize = True
        Me.labYAxis.Location = New System.Drawing.Point(6, 51)
        Me.labYAxis.Name = "labYAxis"
        Me.labYAxis.Size = New System.Drawing.Size(17, 13)
        Me.labYAxis.TabIndex = 0
        Me.labYAxis.Text = "Y:"
        '
        'labXAxis
        '
        Me.labXAxis.AutoSize = True
        Me.labXAxis.Location = New System.Drawing.Point(6, 23)
        Me.labXAxis.Name = "labXAxis"
        Me.labXAxis.Size = New System.Drawing.Size(17, 13)
        Me.labXAxis.TabIndex = 0
        Me.labXAxis.Text = "X:"
        '
        'cdtpActionKey
        '
        Me.cdtpActionKey.CaptionVisible = True
        Me.cdtpActionKey.Controls.Add(Me.gridActionKey)
        Me.cdtpActionKey.Location = New System.Drawing.Point(3, 0)
        Me.cdtpActionKey.Name = "cdtpActionKey"
        Me.cdtpActionKey.Size = New System.Drawing.Size(222, 595)
        Me.cdtpActionKey.TabIndex = 1
        Me.cdtpActionKey.Text = "Interaction Key"
        '
        'gridActionKey
        '
        Me.gridActionKey.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridActionKey.AllowEditing = False
        Me.gridActionKey.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.gridActionKey.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridActionKey.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridActionKey.AutoClipboard = True
        Me.gridActionKey.ColumnInfo = "2,0,0,0,0,95,Columns:0{Width:83;Caption:""Modifiers"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Caption:""Action"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridActionKey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridActionKey.ExtendLastCol = True
        Me.gridActionKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridActionKey.Location = New System.Drawing.Point(0, 24)
        Me.gridActionKey.Name = "gridActionKey"
        Me.gridActionKey.Rows.Count = 7
        Me.gridActionKey.Rows.DefaultSize = 19
        Me.gridActionKey.Size = New System.Drawing.Size(222, 571)
        Me.gridActionKey.StyleInfo = resources.GetString("gridActionKey.StyleInfo")
        Me.gridActionKey.TabIndex = 0
        Me.gridActionKey.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'tslNumPts
        '
        Me.tslNumPts.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslNumPts.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslNumPts.Name = "tslNumPts"
        Me.tslNumPts.Size = New System.Drawing.Size(76, 20)
        Me.tslNumPts.Text = "Total Points:"
        '
        'tslNumPtsDat
        '
        Me.tslNumPtsDat.AutoSize = False
        Me.tslNumPtsDat.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslNumPtsDat.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslNumPtsDat.Name = "tslNumPtsDat"
        Me.tslNumPtsDat.Size = New System.Drawing.Size(77, 20)
        Me.tslNumPtsDat.Text = "0"
        '
        'tslFeasible
        '
        Me.tslFeasible.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslFeasible.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslFeasible.Name = "tslFeasible"
        Me.tslFeasible.Size = New System.Drawing.Size(56, 20)
        Me.tslFeasible.Text = "Feasible:"
        '
        'tslFeasibleDat
        '
        Me.tslFeasibleDat.AutoSize = False
        Me.tslFeasibleDat.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslFeasibleDat.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslFeasibleDat.Name = "tslFeasibleDat"
        Me.tslFeasibleDat.Size = New System.Drawing.Size(77, 20)
        Me.tslFeasibleDat.Text = "0"
        '
        'tslInfeasible
        '
        Me.tslInfeasible.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslInfeasible.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslInfeasible.Name = "tslInfeasible"
        Me.tslInfeasible.Size = New System.Drawing.Size(64, 20)
        Me.tslInfeasible.Text = "Infeasible:"
        '
        'tslInfeasibleDat
        '
        Me.tslInfeasibleDat.AutoSize = False
        Me.tslInfeasibleDat.BorderSides = CType(((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tslInfeasibleDat.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tslInfeasibleDat.Name = "tslInfeasibleDat"
        Me.tslInfeasibleDat.Size = New System.Drawing.Size(77, 20)
        Me.tslInfeasibleDat.Text = "0"
        '
        'ssMain
        '
        Me.ssMain.AutoSize = False
        Me.ssMain.BackColor = System.Drawing.SystemColors.Control
        Me.ssMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslNumPts, Me.tslNumPtsDat, Me.tslFeasible, Me.tslFeasibleDat, Me.tslInfeasible, Me.tslInfeasibleDat, Me.t, Me.tsslAction})
        Me.ssMain.Location = New System.Drawing.Point(0, 594)
        Me.ssMain.Name = "ssMain"
        Me.ssMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ssMain.Size = New System.Drawing.Size(566, 25)
        Me.ssMain.SizingGrip = False
        Me.ssMain.TabIndex = 1
        '
        't
        '
        Me.t.Name = "t"
        Me.t.Size = New System.Drawing.Size(86, 20)
        Me.t.Spring = True
        '
        'tsslAction
        '
        Me.tsslAction.Name = "tsslAction"
        Me.tsslAction.Size = New System.Drawing.Size(38, 20)
        Me.tsslAction.Text = "Select"
        '
        'ccdLeft
        '
        CentralTabMinimumSize8.Width = 20
        CentralTabMinimumSize8.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdLeft.CentralTabMinimumSize = CentralTabMinimumSize8
        Me.ccdLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ccdLeft.Id = 7
        Me.ccdLeft.Location = New System.Drawing.Point(0, 0)
        Me.ccdLeft.Name = "ccdLeft"
        Me.ccdLeft.Size = New System.Drawing.Size(11, 594)
        '
        'ccdTop
        '
        CentralTabMinimumSize12.Width = 20
        CentralTabMinimumSize12.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdTop.CentralTabMinimumSize = CentralTabMinimumSize12
        Me.ccdTop.Id = 13
        Me.ccdTop.Location = New System.Drawing.Point(11, 0)
        Me.ccdTop.Name = "ccdTop"
        Me.ccdTop.Size = New System.Drawing.Size(555, 8)
        '
        'ccdBottom
        '
        CentralTabMinimumSize13.Width = 20
        CentralTabMinimumSize13.WidthType = System.Windows.Forms.SizeType.AutoSize
        Me.ccdBottom.CentralTabMinimumSize = CentralTabMinimumSize13
        Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ccdBottom.Id = 20
        Me.ccdBottom.Location = New System.Drawing.Point(11, 577)
        Me.ccdBottom.Name = "ccdBottom"
        Me.ccdBottom.Size = New System.Drawing.Size(555, 17)
        '
        'ucParetoPlot3D
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.ccdBottom)
        Me.Controls.Add(Me.ccdTop)
        Me.Controls.Add(Me.ccdLeft)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.chrtPareto)
        Me.Controls.Add(Me.ccdControls)
        Me.Name = "ucParetoPlot3D"
        Me.Size = New System.Drawing.Size(791, 619)
        CType(Me.chrtPareto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsControls.ResumeLayout(False)
        Me.tsControls.PerformLayout()
        CType(Me.nudPointSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOrthoView.ResumeLayout(False)
        Me.gbIsoView.ResumeLayout(False)
        CType(Me.ccdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdControls.ResumeLayout(False)
        CType(Me.cdtControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtControls.ResumeLayout(False)
        Me.cdtpControls.ResumeLayout(False)
        Me.cdtpControls.PerformLayout()
        Me.panControls.ResumeLayout(False)
        Me.panControls.PerformLayout()
        Me.gbAxes.ResumeLayout(False)
        Me.gbAxes.PerformLayout()
        Me.cdtpActionKey.ResumeLayout(False)
        CType(Me.gridActionKey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        CType(Me.ccdLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
