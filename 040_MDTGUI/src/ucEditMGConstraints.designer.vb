Partial Class ucEditMGConstraints
    Inherits MDT.GUI.MDTUserControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditMGConstraints))
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab
        Me.ctpCostMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscCostMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailCostMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailCostMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspCostMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridCostMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpLoadMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscLoadMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailLoadMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailLoadMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspLoadMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.cddcLoadTier = New C1.Win.C1Input.C1DropDownControl
        Me.gridLoadMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpFuelMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscFuelMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailFuelMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailFuelMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspFuelMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridFuelMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpRenewMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscRenewMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailRenewMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailRenewMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspRenewMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridRenewMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpEffMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscEffMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailEffMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailEffMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspEffMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridEffMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpFaultMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscFaultMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailFaultMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailFaultMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspFaultMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridFaultMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpFootMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscFootMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailFootMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailFootMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspFootMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridFootMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpOpMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscOpMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailOpMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailOpMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspOpMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridOpMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpPFMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscPFMetrics = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailPFMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailPFMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspChosenPFMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridPFMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ctpMissionMetrics = New C1.Win.C1Command.C1DockingTabPage
        Me.cscMissions = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspAvailMissionMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridAvailMissionMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cspMissionMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.cddcMissions = New C1.Win.C1Input.C1DropDownControl
        Me.gridMissionMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.SiteMissionFunctionConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SiteMissionConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmsAddMetric = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddToChosen = New System.Windows.Forms.ToolStripMenuItem
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer
        Me.cspSummary1 = New C1.Win.C1SplitContainer.C1SplitterPanel
        Me.gridSummary = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.ctpCostMetrics.SuspendLayout()
        CType(Me.cscCostMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscCostMetrics.SuspendLayout()
        Me.cspAvailCostMetrics.SuspendLayout()
        CType(Me.gridAvailCostMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspCostMetrics.SuspendLayout()
        CType(Me.gridCostMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpLoadMetrics.SuspendLayout()
        CType(Me.cscLoadMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscLoadMetrics.SuspendLayout()
        Me.cspAvailLoadMetrics.SuspendLayout()
        CType(Me.gridAvailLoadMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspLoadMetrics.SuspendLayout()
        CType(Me.cddcLoadTier, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridLoadMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpFuelMetrics.SuspendLayout()
        CType(Me.cscFuelMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscFuelMetrics.SuspendLayout()
        Me.cspAvailFuelMetrics.SuspendLayout()
        CType(Me.gridAvailFuelMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspFuelMetrics.SuspendLayout()
        CType(Me.gridFuelMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpRenewMetrics.SuspendLayout()
        CType(Me.cscRenewMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscRenewMetrics.SuspendLayout()
        Me.cspAvailRenewMetrics.SuspendLayout()
        CType(Me.gridAvailRenewMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspRenewMetrics.SuspendLayout()
        CType(Me.gridRenewMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpEffMetrics.SuspendLayout()
        CType(Me.cscEffMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscEffMetrics.SuspendLayout()
        Me.cspAvailEffMetrics.SuspendLayout()
        CType(Me.gridAvailEffMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspEffMetrics.SuspendLayout()
        CType(Me.gridEffMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpFaultMetrics.SuspendLayout()
        CType(Me.cscFaultMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscFaultMetrics.SuspendLayout()
        Me.cspAvailFaultMetrics.SuspendLayout()
        CType(Me.gridAvailFaultMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspFaultMetrics.SuspendLayout()
        CType(Me.gridFaultMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpFootMetrics.SuspendLayout()
        CType(Me.cscFootMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscFootMetrics.SuspendLayout()
        Me.cspAvailFootMetrics.SuspendLayout()
        CType(Me.gridAvailFootMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspFootMetrics.SuspendLayout()
        CType(Me.gridFootMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpOpMetrics.SuspendLayout()
        CType(Me.cscOpMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscOpMetrics.SuspendLayout()
        Me.cspAvailOpMetrics.SuspendLayout()
        CType(Me.gridAvailOpMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspOpMetrics.SuspendLayout()
        CType(Me.gridOpMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpPFMetrics.SuspendLayout()
        CType(Me.cscPFMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscPFMetrics.SuspendLayout()
        Me.cspAvailPFMetrics.SuspendLayout()
        CType(Me.gridAvailPFMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspChosenPFMetrics.SuspendLayout()
        CType(Me.gridPFMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctpMissionMetrics.SuspendLayout()
        CType(Me.cscMissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMissions.SuspendLayout()
        Me.cspAvailMissionMetrics.SuspendLayout()
        CType(Me.gridAvailMissionMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMissionMetrics.SuspendLayout()
        CType(Me.cddcMissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridMissionMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SiteMissionFunctionConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SiteMissionConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsAddMetric.SuspendLayout()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspSummary1.SuspendLayout()
        CType(Me.gridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConstraintBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMetrics.SuspendLayout()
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
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.cdtMain.Controls.Add(Me.ctpCostMetrics)
        Me.cdtMain.Controls.Add(Me.ctpLoadMetrics)
        Me.cdtMain.Controls.Add(Me.ctpFuelMetrics)
        Me.cdtMain.Controls.Add(Me.ctpRenewMetrics)
        Me.cdtMain.Controls.Add(Me.ctpEffMetrics)
        Me.cdtMain.Controls.Add(Me.ctpFaultMetrics)
        Me.cdtMain.Controls.Add(Me.ctpFootMetrics)
        Me.cdtMain.Controls.Add(Me.ctpOpMetrics)
        Me.cdtMain.Controls.Add(Me.ctpPFMetrics)
        Me.cdtMain.Controls.Add(Me.ctpMissionMetrics)
        Me.cdtMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cdtMain.ImageList = Me.ilErrors
        Me.cdtMain.ItemSize = New System.Drawing.Size(50, 0)
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.Size = New System.Drawing.Size(866, 548)
        Me.cdtMain.TabIndex = 5
        Me.cdtMain.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fixed
        Me.cdtMain.TabsSpacing = 0
        Me.cdtMain.TabStyle = C1.Win.C1Command.TabStyleEnum.Default
        Me.cdtMain.TabTextAlignment = System.Drawing.StringAlignment.Near
        Me.cdtMain.TextDirection = C1.Win.C1Command.TabTextDirectionEnum.Horizontal
        Me.cdtMain.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cdtMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'ctpCostMetrics
        '
        Me.ctpCostMetrics.Controls.Add(Me.cscCostMetrics)
        Me.ctpCostMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpCostMetrics.Name = "ctpCostMetrics"
        Me.ctpCostMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpCostMetrics.TabIndex = 1
        Me.ctpCostMetrics.Text = "Cost Metrics"
        '
        'cscCostMetrics
        '
        CType(Me.cscCostMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscCostMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscCostMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscCostMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscCostMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscCostMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscCostMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscCostMetrics.Name = "cscCostMetrics"
        Me.cscCostMetrics.Panels.Add(Me.cspAvailCostMetrics)
        Me.cscCostMetrics.Panels.Add(Me.cspCostMetrics)
        Me.cscCostMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscCostMetrics.TabIndex = 0
        '
        'cspAvailCostMetrics
        '
        Me.cspAvailCostMetrics.Collapsible = True
        Me.cspAvailCostMetrics.Controls.Add(Me.gridAvailCostMetrics)
        Me.cspAvailCostMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailCostMetrics.Height = 544
        Me.cspAvailCostMetrics.Location = New System.Drawing.Point(0, 21)
        Me.cspAvailCostMetrics.Name = "cspAvailCostMetrics"
        Me.cspAvailCostMetrics.Size = New System.Drawing.Size(117, 523)
        Me.cspAvailCostMetrics.SizeRatio = 16.945
        Me.cspAvailCostMetrics.TabIndex = 0
        Me.cspAvailCostMetrics.Text = "Available Cost Metrics"
        Me.cspAvailCostMetrics.Width = 126
        '
        'gridAvailCostMetrics
        '
        Me.gridAvailCostMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailCostMetrics.AllowEditing = False
        Me.gridAvailCostMetrics.AllowFiltering = True
        Me.gridAvailCostMetrics.AutoClipboard = True
        Me.gridAvailCostMetrics.AutoGenerateColumns = False
        Me.gridAvailCostMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailCostMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailCostMetrics.ExtendLastCol = True
        Me.gridAvailCostMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailCostMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailCostMetrics.Name = "gridAvailCostMetrics"
        Me.gridAvailCostMetrics.Rows.Count = 1
        Me.gridAvailCostMetrics.Rows.DefaultSize = 19
        Me.gridAvailCostMetrics.Size = New System.Drawing.Size(117, 523)
        Me.gridAvailCostMetrics.TabIndex = 1
        '
        'cspCostMetrics
        '
        Me.cspCostMetrics.Controls.Add(Me.gridCostMetrics)
        Me.cspCostMetrics.Height = 544
        Me.cspCostMetrics.Location = New System.Drawing.Point(130, 21)
        Me.cspCostMetrics.Name = "cspCostMetrics"
        Me.cspCostMetrics.Size = New System.Drawing.Size(615, 523)
        Me.cspCostMetrics.TabIndex = 1
        Me.cspCostMetrics.Text = "Chosen Cost Metrics"
        Me.cspCostMetrics.Width = 615
        '
        'gridCostMetrics
        '
        Me.gridCostMetrics.AllowDelete = True
        Me.gridCostMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCostMetrics.AllowFiltering = True
        Me.gridCostMetrics.AutoGenerateColumns = False
        Me.gridCostMetrics.ColumnInfo = resources.GetString("gridCostMetrics.ColumnInfo")
        Me.gridCostMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCostMetrics.ExtendLastCol = True
        Me.gridCostMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridCostMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCostMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridCostMetrics.Name = "gridCostMetrics"
        Me.gridCostMetrics.Rows.Count = 1
        Me.gridCostMetrics.Rows.DefaultSize = 19
        Me.gridCostMetrics.Size = New System.Drawing.Size(615, 523)
        Me.gridCostMetrics.StyleInfo = resources.GetString("gridCostMetrics.StyleInfo")
        Me.gridCostMetrics.TabIndex = 0
        Me.gridCostMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpLoadMetrics
        '
        Me.ctpLoadMetrics.Controls.Add(Me.cscLoadMetrics)
        Me.ctpLoadMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpLoadMetrics.Name = "ctpLoadMetrics"
        Me.ctpLoadMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpLoadMetrics.TabBackColor = System.Drawing.SystemColors.Control
        Me.ctpLoadMetrics.TabIndex = 0
        Me.ctpLoadMetrics.Text = "Load Metrics"
        '
        'cscLoadMetrics
        '
        CType(Me.cscLoadMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscLoadMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscLoadMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscLoadMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscLoadMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscLoadMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscLoadMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscLoadMetrics.Name = "cscLoadMetrics"
        Me.cscLoadMetrics.Panels.Add(Me.cspAvailLoadMetrics)
        Me.cscLoadMetrics.Panels.Add(Me.cspLoadMetrics)
        Me.cscLoadMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscLoadMetrics.TabIndex = 1
        '
        'cspAvailLoadMetrics
        '
        Me.cspAvailLoadMetrics.Collapsible = True
        Me.cspAvailLoadMetrics.Controls.Add(Me.gridAvailLoadMetrics)
        Me.cspAvailLoadMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailLoadMetrics.Height = 425
        Me.cspAvailLoadMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailLoadMetrics.Name = "cspAvailLoadMetrics"
        Me.cspAvailLoadMetrics.Size = New System.Drawing.Size(186, 404)
        Me.cspAvailLoadMetrics.SizeRatio = 25.666
        Me.cspAvailLoadMetrics.TabIndex = 0
        Me.cspAvailLoadMetrics.Text = "Available Load Metrics"
        Me.cspAvailLoadMetrics.Width = 186
        '
        'gridAvailLoadMetrics
        '
        Me.gridAvailLoadMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailLoadMetrics.AllowEditing = False
        Me.gridAvailLoadMetrics.AllowFiltering = True
        Me.gridAvailLoadMetrics.AutoClipboard = True
        Me.gridAvailLoadMetrics.AutoGenerateColumns = False
        Me.gridAvailLoadMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:150;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign" & _
            ":LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailLoadMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailLoadMetrics.ExtendLastCol = True
        Me.gridAvailLoadMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailLoadMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailLoadMetrics.Name = "gridAvailLoadMetrics"
        Me.gridAvailLoadMetrics.Rows.Count = 1
        Me.gridAvailLoadMetrics.Rows.DefaultSize = 19
        Me.gridAvailLoadMetrics.Size = New System.Drawing.Size(186, 404)
        Me.gridAvailLoadMetrics.TabIndex = 0
        '
        'cspLoadMetrics
        '
        Me.cspLoadMetrics.Controls.Add(Me.cddcLoadTier)
        Me.cspLoadMetrics.Controls.Add(Me.gridLoadMetrics)
        Me.cspLoadMetrics.Height = 425
        Me.cspLoadMetrics.Location = New System.Drawing.Point(197, 20)
        Me.cspLoadMetrics.Name = "cspLoadMetrics"
        Me.cspLoadMetrics.Size = New System.Drawing.Size(558, 404)
        Me.cspLoadMetrics.TabIndex = 1
        Me.cspLoadMetrics.Text = "Chosen Load Metrics"
        Me.cspLoadMetrics.Width = 558
        '
        'cddcLoadTier
        '
        Me.cddcLoadTier.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLoadTier.Location = New System.Drawing.Point(301, 25)
        Me.cddcLoadTier.Name = "cddcLoadTier"
        Me.cddcLoadTier.Size = New System.Drawing.Size(141, 20)
        Me.cddcLoadTier.TabIndex = 18
        Me.cddcLoadTier.Tag = Nothing
        Me.cddcLoadTier.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridLoadMetrics
        '
        Me.gridLoadMetrics.AllowDelete = True
        Me.gridLoadMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridLoadMetrics.AllowFiltering = True
        Me.gridLoadMetrics.AutoGenerateColumns = False
        Me.gridLoadMetrics.ColumnInfo = resources.GetString("gridLoadMetrics.ColumnInfo")
        Me.gridLoadMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLoadMetrics.ExtendLastCol = True
        Me.gridLoadMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLoadMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLoadMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridLoadMetrics.Name = "gridLoadMetrics"
        Me.gridLoadMetrics.Rows.Count = 1
        Me.gridLoadMetrics.Rows.DefaultSize = 19
        Me.gridLoadMetrics.Size = New System.Drawing.Size(558, 404)
        Me.gridLoadMetrics.StyleInfo = resources.GetString("gridLoadMetrics.StyleInfo")
        Me.gridLoadMetrics.TabIndex = 0
        Me.gridLoadMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpFuelMetrics
        '
        Me.ctpFuelMetrics.Controls.Add(Me.cscFuelMetrics)
        Me.ctpFuelMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpFuelMetrics.Name = "ctpFuelMetrics"
        Me.ctpFuelMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpFuelMetrics.TabIndex = 2
        Me.ctpFuelMetrics.Text = "Fuel Metrics"
        '
        'cscFuelMetrics
        '
        CType(Me.cscFuelMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscFuelMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscFuelMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscFuelMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscFuelMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscFuelMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscFuelMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscFuelMetrics.Name = "cscFuelMetrics"
        Me.cscFuelMetrics.Panels.Add(Me.cspAvailFuelMetrics)
        Me.cscFuelMetrics.Panels.Add(Me.cspFuelMetrics)
        Me.cscFuelMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscFuelMetrics.TabIndex = 1
        '
        'cspAvailFuelMetrics
        '
        Me.cspAvailFuelMetrics.Collapsible = True
        Me.cspAvailFuelMetrics.Controls.Add(Me.gridAvailFuelMetrics)
        Me.cspAvailFuelMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailFuelMetrics.Height = 425
        Me.cspAvailFuelMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailFuelMetrics.Name = "cspAvailFuelMetrics"
        Me.cspAvailFuelMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailFuelMetrics.SizeRatio = 23.777
        Me.cspAvailFuelMetrics.TabIndex = 0
        Me.cspAvailFuelMetrics.Text = "Available Fuel Metrics"
        Me.cspAvailFuelMetrics.Width = 172
        '
        'gridAvailFuelMetrics
        '
        Me.gridAvailFuelMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailFuelMetrics.AllowEditing = False
        Me.gridAvailFuelMetrics.AllowFiltering = True
        Me.gridAvailFuelMetrics.AutoClipboard = True
        Me.gridAvailFuelMetrics.AutoGenerateColumns = False
        Me.gridAvailFuelMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailFuelMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailFuelMetrics.ExtendLastCol = True
        Me.gridAvailFuelMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailFuelMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailFuelMetrics.Name = "gridAvailFuelMetrics"
        Me.gridAvailFuelMetrics.Rows.Count = 1
        Me.gridAvailFuelMetrics.Rows.DefaultSize = 19
        Me.gridAvailFuelMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailFuelMetrics.TabIndex = 1
        '
        'cspFuelMetrics
        '
        Me.cspFuelMetrics.Controls.Add(Me.gridFuelMetrics)
        Me.cspFuelMetrics.Height = 425
        Me.cspFuelMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspFuelMetrics.Name = "cspFuelMetrics"
        Me.cspFuelMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspFuelMetrics.TabIndex = 1
        Me.cspFuelMetrics.Text = "Chosen Fuel Metrics"
        Me.cspFuelMetrics.Width = 572
        '
        'gridFuelMetrics
        '
        Me.gridFuelMetrics.AllowDelete = True
        Me.gridFuelMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFuelMetrics.AllowFiltering = True
        Me.gridFuelMetrics.AutoGenerateColumns = False
        Me.gridFuelMetrics.ColumnInfo = resources.GetString("gridFuelMetrics.ColumnInfo")
        Me.gridFuelMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFuelMetrics.ExtendLastCol = True
        Me.gridFuelMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridFuelMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFuelMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridFuelMetrics.Name = "gridFuelMetrics"
        Me.gridFuelMetrics.Rows.Count = 1
        Me.gridFuelMetrics.Rows.DefaultSize = 19
        Me.gridFuelMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridFuelMetrics.StyleInfo = resources.GetString("gridFuelMetrics.StyleInfo")
        Me.gridFuelMetrics.TabIndex = 0
        Me.gridFuelMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpRenewMetrics
        '
        Me.ctpRenewMetrics.Controls.Add(Me.cscRenewMetrics)
        Me.ctpRenewMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpRenewMetrics.Name = "ctpRenewMetrics"
        Me.ctpRenewMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpRenewMetrics.TabIndex = 3
        Me.ctpRenewMetrics.Text = "Renewable Metrics"
        '
        'cscRenewMetrics
        '
        CType(Me.cscRenewMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscRenewMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscRenewMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscRenewMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscRenewMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscRenewMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscRenewMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscRenewMetrics.Name = "cscRenewMetrics"
        Me.cscRenewMetrics.Panels.Add(Me.cspAvailRenewMetrics)
        Me.cscRenewMetrics.Panels.Add(Me.cspRenewMetrics)
        Me.cscRenewMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscRenewMetrics.TabIndex = 1
        '
        'cspAvailRenewMetrics
        '
        Me.cspAvailRenewMetrics.Collapsible = True
        Me.cspAvailRenewMetrics.Controls.Add(Me.gridAvailRenewMetrics)
        Me.cspAvailRenewMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailRenewMetrics.Height = 425
        Me.cspAvailRenewMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailRenewMetrics.Name = "cspAvailRenewMetrics"
        Me.cspAvailRenewMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailRenewMetrics.SizeRatio = 23.777
        Me.cspAvailRenewMetrics.TabIndex = 0
        Me.cspAvailRenewMetrics.Text = "Available Renewable Metrics"
        Me.cspAvailRenewMetrics.Width = 172
        '
        'gridAvailRenewMetrics
        '
        Me.gridAvailRenewMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailRenewMetrics.AllowEditing = False
        Me.gridAvailRenewMetrics.AllowFiltering = True
        Me.gridAvailRenewMetrics.AutoClipboard = True
        Me.gridAvailRenewMetrics.AutoGenerateColumns = False
        Me.gridAvailRenewMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailRenewMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailRenewMetrics.ExtendLastCol = True
        Me.gridAvailRenewMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailRenewMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailRenewMetrics.Name = "gridAvailRenewMetrics"
        Me.gridAvailRenewMetrics.Rows.Count = 1
        Me.gridAvailRenewMetrics.Rows.DefaultSize = 19
        Me.gridAvailRenewMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailRenewMetrics.TabIndex = 1
        '
        'cspRenewMetrics
        '
        Me.cspRenewMetrics.Controls.Add(Me.gridRenewMetrics)
        Me.cspRenewMetrics.Height = 425
        Me.cspRenewMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspRenewMetrics.Name = "cspRenewMetrics"
        Me.cspRenewMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspRenewMetrics.TabIndex = 1
        Me.cspRenewMetrics.Text = "Chosen Renewable Metrics"
        Me.cspRenewMetrics.Width = 572
        '
        'gridRenewMetrics
        '
        Me.gridRenewMetrics.AllowDelete = True
        Me.gridRenewMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRenewMetrics.AllowFiltering = True
        Me.gridRenewMetrics.AutoGenerateColumns = False
        Me.gridRenewMetrics.ColumnInfo = resources.GetString("gridRenewMetrics.ColumnInfo")
        Me.gridRenewMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRenewMetrics.ExtendLastCol = True
        Me.gridRenewMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridRenewMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRenewMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridRenewMetrics.Name = "gridRenewMetrics"
        Me.gridRenewMetrics.Rows.Count = 1
        Me.gridRenewMetrics.Rows.DefaultSize = 19
        Me.gridRenewMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridRenewMetrics.StyleInfo = resources.GetString("gridRenewMetrics.StyleInfo")
        Me.gridRenewMetrics.TabIndex = 0
        Me.gridRenewMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpEffMetrics
        '
        Me.ctpEffMetrics.Controls.Add(Me.cscEffMetrics)
        Me.ctpEffMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpEffMetrics.Name = "ctpEffMetrics"
        Me.ctpEffMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpEffMetrics.TabIndex = 4
        Me.ctpEffMetrics.Text = "Efficiency Metrics"
        '
        'cscEffMetrics
        '
        CType(Me.cscEffMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscEffMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscEffMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscEffMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscEffMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscEffMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscEffMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscEffMetrics.Name = "cscEffMetrics"
        Me.cscEffMetrics.Panels.Add(Me.cspAvailEffMetrics)
        Me.cscEffMetrics.Panels.Add(Me.cspEffMetrics)
        Me.cscEffMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscEffMetrics.TabIndex = 1
        '
        'cspAvailEffMetrics
        '
        Me.cspAvailEffMetrics.Collapsible = True
        Me.cspAvailEffMetrics.Controls.Add(Me.gridAvailEffMetrics)
        Me.cspAvailEffMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailEffMetrics.Height = 425
        Me.cspAvailEffMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailEffMetrics.Name = "cspAvailEffMetrics"
        Me.cspAvailEffMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailEffMetrics.SizeRatio = 23.777
        Me.cspAvailEffMetrics.TabIndex = 0
        Me.cspAvailEffMetrics.Text = "Available Efficiency Metrics"
        Me.cspAvailEffMetrics.Width = 172
        '
        'gridAvailEffMetrics
        '
        Me.gridAvailEffMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailEffMetrics.AllowEditing = False
        Me.gridAvailEffMetrics.AllowFiltering = True
        Me.gridAvailEffMetrics.AutoClipboard = True
        Me.gridAvailEffMetrics.AutoGenerateColumns = False
        Me.gridAvailEffMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailEffMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailEffMetrics.ExtendLastCol = True
        Me.gridAvailEffMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailEffMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailEffMetrics.Name = "gridAvailEffMetrics"
        Me.gridAvailEffMetrics.Rows.Count = 1
        Me.gridAvailEffMetrics.Rows.DefaultSize = 19
        Me.gridAvailEffMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailEffMetrics.TabIndex = 1
        '
        'cspEffMetrics
        '
        Me.cspEffMetrics.Controls.Add(Me.gridEffMetrics)
        Me.cspEffMetrics.Height = 425
        Me.cspEffMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspEffMetrics.Name = "cspEffMetrics"
        Me.cspEffMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspEffMetrics.TabIndex = 1
        Me.cspEffMetrics.Text = "Chosen Efficiency Metrics"
        Me.cspEffMetrics.Width = 572
        '
        'gridEffMetrics
        '
        Me.gridEffMetrics.AllowDelete = True
        Me.gridEffMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEffMetrics.AllowFiltering = True
        Me.gridEffMetrics.AutoGenerateColumns = False
        Me.gridEffMetrics.ColumnInfo = resources.GetString("gridEffMetrics.ColumnInfo")
        Me.gridEffMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridEffMetrics.ExtendLastCol = True
        Me.gridEffMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridEffMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridEffMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridEffMetrics.Name = "gridEffMetrics"
        Me.gridEffMetrics.Rows.Count = 1
        Me.gridEffMetrics.Rows.DefaultSize = 19
        Me.gridEffMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridEffMetrics.StyleInfo = resources.GetString("gridEffMetrics.StyleInfo")
        Me.gridEffMetrics.TabIndex = 0
        Me.gridEffMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpFaultMetrics
        '
        Me.ctpFaultMetrics.Controls.Add(Me.cscFaultMetrics)
        Me.ctpFaultMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpFaultMetrics.Name = "ctpFaultMetrics"
        Me.ctpFaultMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpFaultMetrics.TabIndex = 5
        Me.ctpFaultMetrics.Text = "Fault Metrics"
        '
        'cscFaultMetrics
        '
        CType(Me.cscFaultMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscFaultMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscFaultMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscFaultMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscFaultMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscFaultMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscFaultMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscFaultMetrics.Name = "cscFaultMetrics"
        Me.cscFaultMetrics.Panels.Add(Me.cspAvailFaultMetrics)
        Me.cscFaultMetrics.Panels.Add(Me.cspFaultMetrics)
        Me.cscFaultMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscFaultMetrics.TabIndex = 1
        '
        'cspAvailFaultMetrics
        '
        Me.cspAvailFaultMetrics.Collapsible = True
        Me.cspAvailFaultMetrics.Controls.Add(Me.gridAvailFaultMetrics)
        Me.cspAvailFaultMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailFaultMetrics.Height = 425
        Me.cspAvailFaultMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailFaultMetrics.Name = "cspAvailFaultMetrics"
        Me.cspAvailFaultMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailFaultMetrics.SizeRatio = 23.777
        Me.cspAvailFaultMetrics.TabIndex = 0
        Me.cspAvailFaultMetrics.Text = "Available Fault Metrics"
        Me.cspAvailFaultMetrics.Width = 172
        '
        'gridAvailFaultMetrics
        '
        Me.gridAvailFaultMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailFaultMetrics.AllowEditing = False
        Me.gridAvailFaultMetrics.AllowFiltering = True
        Me.gridAvailFaultMetrics.AutoClipboard = True
        Me.gridAvailFaultMetrics.AutoGenerateColumns = False
        Me.gridAvailFaultMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailFaultMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailFaultMetrics.ExtendLastCol = True
        Me.gridAvailFaultMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailFaultMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailFaultMetrics.Name = "gridAvailFaultMetrics"
        Me.gridAvailFaultMetrics.Rows.Count = 1
        Me.gridAvailFaultMetrics.Rows.DefaultSize = 19
        Me.gridAvailFaultMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailFaultMetrics.TabIndex = 0
        '
        'cspFaultMetrics
        '
        Me.cspFaultMetrics.Controls.Add(Me.gridFaultMetrics)
        Me.cspFaultMetrics.Height = 425
        Me.cspFaultMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspFaultMetrics.Name = "cspFaultMetrics"
        Me.cspFaultMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspFaultMetrics.TabIndex = 1
        Me.cspFaultMetrics.Text = "Chosen Fault Metrics"
        Me.cspFaultMetrics.Width = 572
        '
        'gridFaultMetrics
        '
        Me.gridFaultMetrics.AllowDelete = True
        Me.gridFaultMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFaultMetrics.AllowFiltering = True
        Me.gridFaultMetrics.AutoGenerateColumns = False
        Me.gridFaultMetrics.ColumnInfo = resources.GetString("gridFaultMetrics.ColumnInfo")
        Me.gridFaultMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFaultMetrics.ExtendLastCol = True
        Me.gridFaultMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridFaultMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFaultMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridFaultMetrics.Name = "gridFaultMetrics"
        Me.gridFaultMetrics.Rows.Count = 1
        Me.gridFaultMetrics.Rows.DefaultSize = 19
        Me.gridFaultMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridFaultMetrics.StyleInfo = resources.GetString("gridFaultMetrics.StyleInfo")
        Me.gridFaultMetrics.TabIndex = 0
        Me.gridFaultMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpFootMetrics
        '
        Me.ctpFootMetrics.Controls.Add(Me.cscFootMetrics)
        Me.ctpFootMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpFootMetrics.Name = "ctpFootMetrics"
        Me.ctpFootMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpFootMetrics.TabIndex = 6
        Me.ctpFootMetrics.Text = "Footprint Metrics"
        '
        'cscFootMetrics
        '
        CType(Me.cscFootMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscFootMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscFootMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscFootMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscFootMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscFootMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscFootMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscFootMetrics.Name = "cscFootMetrics"
        Me.cscFootMetrics.Panels.Add(Me.cspAvailFootMetrics)
        Me.cscFootMetrics.Panels.Add(Me.cspFootMetrics)
        Me.cscFootMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscFootMetrics.TabIndex = 2
        '
        'cspAvailFootMetrics
        '
        Me.cspAvailFootMetrics.Collapsible = True
        Me.cspAvailFootMetrics.Controls.Add(Me.gridAvailFootMetrics)
        Me.cspAvailFootMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailFootMetrics.Height = 544
        Me.cspAvailFootMetrics.Location = New System.Drawing.Point(0, 21)
        Me.cspAvailFootMetrics.Name = "cspAvailFootMetrics"
        Me.cspAvailFootMetrics.Size = New System.Drawing.Size(167, 523)
        Me.cspAvailFootMetrics.SizeRatio = 23.777
        Me.cspAvailFootMetrics.TabIndex = 0
        Me.cspAvailFootMetrics.Text = "Available Footprint Metrics"
        Me.cspAvailFootMetrics.Width = 167
        '
        'gridAvailFootMetrics
        '
        Me.gridAvailFootMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailFootMetrics.AllowEditing = False
        Me.gridAvailFootMetrics.AllowFiltering = True
        Me.gridAvailFootMetrics.AutoClipboard = True
        Me.gridAvailFootMetrics.AutoGenerateColumns = False
        Me.gridAvailFootMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailFootMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailFootMetrics.ExtendLastCol = True
        Me.gridAvailFootMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailFootMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailFootMetrics.Name = "gridAvailFootMetrics"
        Me.gridAvailFootMetrics.Rows.Count = 1
        Me.gridAvailFootMetrics.Rows.DefaultSize = 19
        Me.gridAvailFootMetrics.Size = New System.Drawing.Size(167, 523)
        Me.gridAvailFootMetrics.TabIndex = 0
        '
        'cspFootMetrics
        '
        Me.cspFootMetrics.Controls.Add(Me.gridFootMetrics)
        Me.cspFootMetrics.Height = 544
        Me.cspFootMetrics.Location = New System.Drawing.Point(180, 21)
        Me.cspFootMetrics.Name = "cspFootMetrics"
        Me.cspFootMetrics.Size = New System.Drawing.Size(565, 523)
        Me.cspFootMetrics.TabIndex = 1
        Me.cspFootMetrics.Text = "Chosen Footprint Metrics"
        Me.cspFootMetrics.Width = 565
        '
        'gridFootMetrics
        '
        Me.gridFootMetrics.AllowDelete = True
        Me.gridFootMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFootMetrics.AllowFiltering = True
        Me.gridFootMetrics.AutoGenerateColumns = False
        Me.gridFootMetrics.ColumnInfo = resources.GetString("gridFootMetrics.ColumnInfo")
        Me.gridFootMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFootMetrics.ExtendLastCol = True
        Me.gridFootMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridFootMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridFootMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridFootMetrics.Name = "gridFootMetrics"
        Me.gridFootMetrics.Rows.Count = 1
        Me.gridFootMetrics.Rows.DefaultSize = 19
        Me.gridFootMetrics.Size = New System.Drawing.Size(565, 523)
        Me.gridFootMetrics.StyleInfo = resources.GetString("gridFootMetrics.StyleInfo")
        Me.gridFootMetrics.TabIndex = 0
        Me.gridFootMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpOpMetrics
        '
        Me.ctpOpMetrics.Controls.Add(Me.cscOpMetrics)
        Me.ctpOpMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpOpMetrics.Name = "ctpOpMetrics"
        Me.ctpOpMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpOpMetrics.TabIndex = 7
        Me.ctpOpMetrics.Text = "Operational Metrics"
        '
        'cscOpMetrics
        '
        CType(Me.cscOpMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscOpMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscOpMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscOpMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscOpMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscOpMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscOpMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscOpMetrics.Name = "cscOpMetrics"
        Me.cscOpMetrics.Panels.Add(Me.cspAvailOpMetrics)
        Me.cscOpMetrics.Panels.Add(Me.cspOpMetrics)
        Me.cscOpMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscOpMetrics.TabIndex = 3
        '
        'cspAvailOpMetrics
        '
        Me.cspAvailOpMetrics.Collapsible = True
        Me.cspAvailOpMetrics.Controls.Add(Me.gridAvailOpMetrics)
        Me.cspAvailOpMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailOpMetrics.Height = 425
        Me.cspAvailOpMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailOpMetrics.Name = "cspAvailOpMetrics"
        Me.cspAvailOpMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailOpMetrics.SizeRatio = 23.777
        Me.cspAvailOpMetrics.TabIndex = 0
        Me.cspAvailOpMetrics.Text = "Available Operational Metrics"
        Me.cspAvailOpMetrics.Width = 172
        '
        'gridAvailOpMetrics
        '
        Me.gridAvailOpMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailOpMetrics.AllowEditing = False
        Me.gridAvailOpMetrics.AllowFiltering = True
        Me.gridAvailOpMetrics.AutoClipboard = True
        Me.gridAvailOpMetrics.AutoGenerateColumns = False
        Me.gridAvailOpMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailOpMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailOpMetrics.ExtendLastCol = True
        Me.gridAvailOpMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailOpMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailOpMetrics.Name = "gridAvailOpMetrics"
        Me.gridAvailOpMetrics.Rows.Count = 1
        Me.gridAvailOpMetrics.Rows.DefaultSize = 19
        Me.gridAvailOpMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailOpMetrics.TabIndex = 0
        '
        'cspOpMetrics
        '
        Me.cspOpMetrics.Controls.Add(Me.gridOpMetrics)
        Me.cspOpMetrics.Height = 425
        Me.cspOpMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspOpMetrics.Name = "cspOpMetrics"
        Me.cspOpMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspOpMetrics.TabIndex = 1
        Me.cspOpMetrics.Text = "Chosen Operational Metrics"
        Me.cspOpMetrics.Width = 572
        '
        'gridOpMetrics
        '
        Me.gridOpMetrics.AllowDelete = True
        Me.gridOpMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridOpMetrics.AllowFiltering = True
        Me.gridOpMetrics.AutoGenerateColumns = False
        Me.gridOpMetrics.ColumnInfo = resources.GetString("gridOpMetrics.ColumnInfo")
        Me.gridOpMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridOpMetrics.ExtendLastCol = True
        Me.gridOpMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridOpMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridOpMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridOpMetrics.Name = "gridOpMetrics"
        Me.gridOpMetrics.Rows.Count = 1
        Me.gridOpMetrics.Rows.DefaultSize = 19
        Me.gridOpMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridOpMetrics.StyleInfo = resources.GetString("gridOpMetrics.StyleInfo")
        Me.gridOpMetrics.TabIndex = 0
        Me.gridOpMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpPFMetrics
        '
        Me.ctpPFMetrics.Controls.Add(Me.cscPFMetrics)
        Me.ctpPFMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpPFMetrics.Name = "ctpPFMetrics"
        Me.ctpPFMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpPFMetrics.TabIndex = 8
        Me.ctpPFMetrics.Text = "Powerflow Metrics"
        '
        'cscPFMetrics
        '
        CType(Me.cscPFMetrics, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscPFMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscPFMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscPFMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscPFMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscPFMetrics.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscPFMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscPFMetrics.Name = "cscPFMetrics"
        Me.cscPFMetrics.Panels.Add(Me.cspAvailPFMetrics)
        Me.cscPFMetrics.Panels.Add(Me.cspChosenPFMetrics)
        Me.cscPFMetrics.Size = New System.Drawing.Size(745, 544)
        Me.cscPFMetrics.TabIndex = 4
        '
        'cspAvailPFMetrics
        '
        Me.cspAvailPFMetrics.Collapsible = True
        Me.cspAvailPFMetrics.Controls.Add(Me.gridAvailPFMetrics)
        Me.cspAvailPFMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailPFMetrics.Height = 425
        Me.cspAvailPFMetrics.Location = New System.Drawing.Point(0, 20)
        Me.cspAvailPFMetrics.Name = "cspAvailPFMetrics"
        Me.cspAvailPFMetrics.Size = New System.Drawing.Size(172, 404)
        Me.cspAvailPFMetrics.SizeRatio = 23.777
        Me.cspAvailPFMetrics.TabIndex = 0
        Me.cspAvailPFMetrics.Text = "Available Powerflow Metrics"
        Me.cspAvailPFMetrics.Width = 172
        '
        'gridAvailPFMetrics
        '
        Me.gridAvailPFMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailPFMetrics.AllowEditing = False
        Me.gridAvailPFMetrics.AllowFiltering = True
        Me.gridAvailPFMetrics.AutoClipboard = True
        Me.gridAvailPFMetrics.AutoGenerateColumns = False
        Me.gridAvailPFMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:L" & _
            "eftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailPFMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailPFMetrics.ExtendLastCol = True
        Me.gridAvailPFMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailPFMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailPFMetrics.Name = "gridAvailPFMetrics"
        Me.gridAvailPFMetrics.Rows.Count = 1
        Me.gridAvailPFMetrics.Rows.DefaultSize = 19
        Me.gridAvailPFMetrics.Size = New System.Drawing.Size(172, 404)
        Me.gridAvailPFMetrics.TabIndex = 0
        '
        'cspChosenPFMetrics
        '
        Me.cspChosenPFMetrics.Controls.Add(Me.gridPFMetrics)
        Me.cspChosenPFMetrics.Height = 425
        Me.cspChosenPFMetrics.Location = New System.Drawing.Point(183, 20)
        Me.cspChosenPFMetrics.Name = "cspChosenPFMetrics"
        Me.cspChosenPFMetrics.Size = New System.Drawing.Size(572, 404)
        Me.cspChosenPFMetrics.TabIndex = 1
        Me.cspChosenPFMetrics.Text = "Chosen Powerflow Metrics"
        Me.cspChosenPFMetrics.Width = 572
        '
        'gridPFMetrics
        '
        Me.gridPFMetrics.AllowDelete = True
        Me.gridPFMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPFMetrics.AllowFiltering = True
        Me.gridPFMetrics.AutoGenerateColumns = False
        Me.gridPFMetrics.ColumnInfo = resources.GetString("gridPFMetrics.ColumnInfo")
        Me.gridPFMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPFMetrics.ExtendLastCol = True
        Me.gridPFMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridPFMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPFMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridPFMetrics.Name = "gridPFMetrics"
        Me.gridPFMetrics.Rows.Count = 1
        Me.gridPFMetrics.Rows.DefaultSize = 19
        Me.gridPFMetrics.Size = New System.Drawing.Size(572, 404)
        Me.gridPFMetrics.StyleInfo = resources.GetString("gridPFMetrics.StyleInfo")
        Me.gridPFMetrics.TabIndex = 0
        Me.gridPFMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpMissionMetrics
        '
        Me.ctpMissionMetrics.Controls.Add(Me.cscMissions)
        Me.ctpMissionMetrics.Location = New System.Drawing.Point(119, 2)
        Me.ctpMissionMetrics.Name = "ctpMissionMetrics"
        Me.ctpMissionMetrics.Size = New System.Drawing.Size(745, 544)
        Me.ctpMissionMetrics.TabIndex = 9
        Me.ctpMissionMetrics.Text = "Mission Metrics"
        '
        'cscMissions
        '
        CType(Me.cscMissions, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMissions.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMissions.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscMissions.Location = New System.Drawing.Point(0, 0)
        Me.cscMissions.Name = "cscMissions"
        Me.cscMissions.Panels.Add(Me.cspAvailMissionMetrics)
        Me.cscMissions.Panels.Add(Me.cspMissionMetrics)
        Me.cscMissions.Size = New System.Drawing.Size(745, 544)
        Me.cscMissions.SplitterWidth = 3
        Me.cscMissions.TabIndex = 2
        Me.cscMissions.UseParentVisualStyle = False
        '
        'cspAvailMissionMetrics
        '
        Me.cspAvailMissionMetrics.Collapsible = True
        Me.cspAvailMissionMetrics.Controls.Add(Me.gridAvailMissionMetrics)
        Me.cspAvailMissionMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailMissionMetrics.Height = 544
        Me.cspAvailMissionMetrics.Location = New System.Drawing.Point(0, 21)
        Me.cspAvailMissionMetrics.Name = "cspAvailMissionMetrics"
        Me.cspAvailMissionMetrics.Size = New System.Drawing.Size(184, 523)
        Me.cspAvailMissionMetrics.SizeRatio = 25.998
        Me.cspAvailMissionMetrics.TabIndex = 0
        Me.cspAvailMissionMetrics.Text = "Available Mission Metrics"
        Me.cspAvailMissionMetrics.Width = 193
        '
        'gridAvailMissionMetrics
        '
        Me.gridAvailMissionMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailMissionMetrics.AllowEditing = False
        Me.gridAvailMissionMetrics.AllowFiltering = True
        Me.gridAvailMissionMetrics.AutoClipboard = True
        Me.gridAvailMissionMetrics.AutoGenerateColumns = False
        Me.gridAvailMissionMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:150;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign" & _
            ":LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailMissionMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailMissionMetrics.ExtendLastCol = True
        Me.gridAvailMissionMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailMissionMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailMissionMetrics.Name = "gridAvailMissionMetrics"
        Me.gridAvailMissionMetrics.Rows.Count = 1
        Me.gridAvailMissionMetrics.Rows.DefaultSize = 19
        Me.gridAvailMissionMetrics.Size = New System.Drawing.Size(184, 523)
        Me.gridAvailMissionMetrics.TabIndex = 0
        '
        'cspMissionMetrics
        '
        Me.cspMissionMetrics.Controls.Add(Me.cddcMissions)
        Me.cspMissionMetrics.Controls.Add(Me.gridMissionMetrics)
        Me.cspMissionMetrics.Height = 544
        Me.cspMissionMetrics.Location = New System.Drawing.Point(196, 21)
        Me.cspMissionMetrics.Name = "cspMissionMetrics"
        Me.cspMissionMetrics.Size = New System.Drawing.Size(549, 523)
        Me.cspMissionMetrics.TabIndex = 1
        Me.cspMissionMetrics.Text = "Chosen Mission Metrics"
        Me.cspMissionMetrics.Width = 549
        '
        'cddcMissions
        '
        Me.cddcMissions.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcMissions.Location = New System.Drawing.Point(155, 25)
        Me.cddcMissions.Name = "cddcMissions"
        Me.cddcMissions.Size = New System.Drawing.Size(141, 20)
        Me.cddcMissions.TabIndex = 18
        Me.cddcMissions.Tag = Nothing
        Me.cddcMissions.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridMissionMetrics
        '
        Me.gridMissionMetrics.AllowDelete = True
        Me.gridMissionMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridMissionMetrics.AllowFiltering = True
        Me.gridMissionMetrics.AutoGenerateColumns = False
        Me.gridMissionMetrics.ColumnInfo = resources.GetString("gridMissionMetrics.ColumnInfo")
        Me.gridMissionMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMissionMetrics.ExtendLastCol = True
        Me.gridMissionMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridMissionMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridMissionMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridMissionMetrics.Name = "gridMissionMetrics"
        Me.gridMissionMetrics.Rows.Count = 1
        Me.gridMissionMetrics.Rows.DefaultSize = 19
        Me.gridMissionMetrics.Size = New System.Drawing.Size(549, 523)
        Me.gridMissionMetrics.StyleInfo = resources.GetString("gridMissionMetrics.StyleInfo")
        Me.gridMissionMetrics.TabIndex = 0
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'SiteMissionFunctionConstraintBindingSource
        '
        Me.SiteMissionFunctionConstraintBindingSource.DataSource = GetType(SiteMissionFunctionConstraint)
        '
        'SiteMissionConstraintBindingSource
        '
        Me.SiteMissionConstraintBindingSource.DataSource = GetType(SiteMissionConstraint)
        '
        'cmsAddMetric
        '
        Me.cmsAddMetric.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsAddMetric.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddToChosen})
        Me.cmsAddMetric.Name = "cmsAddMetric"
        Me.cmsAddMetric.Size = New System.Drawing.Size(229, 28)
        '
        'cmsItemAddToChosen
        '
        Me.cmsItemAddToChosen.Name = "cmsItemAddToChosen"
        Me.cmsItemAddToChosen.Size = New System.Drawing.Size(228, 24)
        Me.cmsItemAddToChosen.Text = "Add to Chosen Metrics"
        '
        'cspMain
        '
        CType(Me.cspMain, C1.Framework.XView).AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cspMain.HeaderHeight = 0
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspSummary1)
        Me.cspMain.Panels.Add(Me.cspMetrics)
        Me.cspMain.Size = New System.Drawing.Size(866, 788)
        Me.cspMain.TabIndex = 6
        '
        'cspSummary1
        '
        Me.cspSummary1.Collapsible = True
        Me.cspSummary1.Controls.Add(Me.gridSummary)
        Me.cspSummary1.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspSummary1.Height = 236
        Me.cspSummary1.Location = New System.Drawing.Point(0, 561)
        Me.cspSummary1.Name = "cspSummary1"
        Me.cspSummary1.Size = New System.Drawing.Size(866, 227)
        Me.cspSummary1.SizeRatio = 30.051
        Me.cspSummary1.TabIndex = 0
        Me.cspSummary1.Text = "Summary"
        Me.cspSummary1.Width = 866
        '
        'gridSummary
        '
        Me.gridSummary.AllowDelete = True
        Me.gridSummary.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSummary.AllowFiltering = True
        Me.gridSummary.AutoClipboard = True
        Me.gridSummary.AutoGenerateColumns = False
        Me.gridSummary.ColumnInfo = resources.GetString("gridSummary.ColumnInfo")
        Me.gridSummary.DataSource = Me.ConstraintBindingSource
        Me.gridSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSummary.ExtendLastCol = True
        Me.gridSummary.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSummary.Location = New System.Drawing.Point(0, 0)
        Me.gridSummary.Name = "gridSummary"
        Me.gridSummary.Rows.Count = 1
        Me.gridSummary.Rows.DefaultSize = 19
        Me.gridSummary.Size = New System.Drawing.Size(866, 227)
        Me.gridSummary.TabIndex = 0
        '
        'ConstraintBindingSource
        '
        Me.ConstraintBindingSource.DataSource = GetType(DRANONO.Constraint)
        '
        'cspMetrics
        '
        Me.cspMetrics.Collapsible = True
        Me.cspMetrics.Controls.Add(Me.cdtMain)
        Me.cspMetrics.Height = 548
        Me.cspMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cspMetrics.Name = "cspMetrics"
        Me.cspMetrics.Size = New System.Drawing.Size(866, 548)
        Me.cspMetrics.TabIndex = 1
        Me.cspMetrics.Text = "Metrics"
        Me.cspMetrics.Width = 866
        '
        'ucEditMGConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cspMain)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucEditMGConstraints"
        Me.Size = New System.Drawing.Size(866, 788)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.ctpCostMetrics.ResumeLayout(False)
        CType(Me.cscCostMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscCostMetrics.ResumeLayout(False)
        Me.cspAvailCostMetrics.ResumeLayout(False)
        CType(Me.gridAvailCostMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspCostMetrics.ResumeLayout(False)
        CType(Me.gridCostMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpLoadMetrics.ResumeLayout(False)
        CType(Me.cscLoadMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscLoadMetrics.ResumeLayout(False)
        Me.cspAvailLoadMetrics.ResumeLayout(False)
        CType(Me.gridAvailLoadMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspLoadMetrics.ResumeLayout(False)
        CType(Me.cddcLoadTier, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridLoadMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpFuelMetrics.ResumeLayout(False)
        CType(Me.cscFuelMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscFuelMetrics.ResumeLayout(False)
        Me.cspAvailFuelMetrics.ResumeLayout(False)
        CType(Me.gridAvailFuelMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspFuelMetrics.ResumeLayout(False)
        CType(Me.gridFuelMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpRenewMetrics.ResumeLayout(False)
        CType(Me.cscRenewMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscRenewMetrics.ResumeLayout(False)
        Me.cspAvailRenewMetrics.ResumeLayout(False)
        CType(Me.gridAvailRenewMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspRenewMetrics.ResumeLayout(False)
        CType(Me.gridRenewMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpEffMetrics.ResumeLayout(False)
        CType(Me.cscEffMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscEffMetrics.ResumeLayout(False)
        Me.cspAvailEffMetrics.ResumeLayout(False)
        CType(Me.gridAvailEffMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspEffMetrics.ResumeLayout(False)
        CType(Me.gridEffMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpFaultMetrics.ResumeLayout(False)
        CType(Me.cscFaultMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscFaultMetrics.ResumeLayout(False)
        Me.cspAvailFaultMetrics.ResumeLayout(False)
        CType(Me.gridAvailFaultMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspFaultMetrics.ResumeLayout(False)
        CType(Me.gridFaultMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpFootMetrics.ResumeLayout(False)
        CType(Me.cscFootMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscFootMetrics.ResumeLayout(False)
        Me.cspAvailFootMetrics.ResumeLayout(False)
        CType(Me.gridAvailFootMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspFootMetrics.ResumeLayout(False)
        CType(Me.gridFootMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpOpMetrics.ResumeLayout(False)
        CType(Me.cscOpMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscOpMetrics.ResumeLayout(False)
        Me.cspAvailOpMetrics.ResumeLayout(False)
        CType(Me.gridAvailOpMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspOpMetrics.ResumeLayout(False)
        CType(Me.gridOpMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpPFMetrics.ResumeLayout(False)
        CType(Me.cscPFMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscPFMetrics.ResumeLayout(False)
        Me.cspAvailPFMetrics.ResumeLayout(False)
        CType(Me.gridAvailPFMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspChosenPFMetrics.ResumeLayout(False)
        CType(Me.gridPFMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctpMissionMetrics.ResumeLayout(False)
        CType(Me.cscMissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMissions.ResumeLayout(False)
        Me.cspAvailMissionMetrics.ResumeLayout(False)
        CType(Me.gridAvailMissionMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMissionMetrics.ResumeLayout(False)
        CType(Me.cddcMissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridMissionMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SiteMissionFunctionConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SiteMissionConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsAddMetric.ResumeLayout(False)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspSummary1.ResumeLayout(False)
        CType(Me.gridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConstraintBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMetrics.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
