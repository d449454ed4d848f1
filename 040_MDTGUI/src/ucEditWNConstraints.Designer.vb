<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucEditWNConstraints
    Inherits MDTUserControl

    ''' <summary>
    '''clean up any resources being used.
    '''    </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        If disposing AndAlso Not Me.DesignMode Then
            _tierSelector.Close()

            For Each ed As Common.Entities.GUI.FlexGridNoteEditorTie In _notesEditors
                ed.Close()
            Next

            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

            myWaterNet = Nothing
            mySite = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditWNConstraints))
        Me.cdtMain = New C1.Win.C1Command.C1DockingTab()
        Me.ctpCostMetrics = New C1.Win.C1Command.C1DockingTabPage()
        Me.cscCostMetrics = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspAvailCostMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridAvailCostMetrics = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspCostMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridCostMetrics = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ctpLoadMetrics = New C1.Win.C1Command.C1DockingTabPage()
        Me.cscLoadMetrics = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspAvailDemandMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridAvailLoadMetrics = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspDemandMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cddcLoadTier = New C1.Win.C1Input.C1DropDownControl()
        Me.gridLoadMetrics = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.SiteMissionFunctionConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SiteMissionConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmsAddMetric = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddToChosen = New System.Windows.Forms.ToolStripMenuItem()
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSummary1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridSummary = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ConstraintBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspMetrics = New C1.Win.C1SplitContainer.C1SplitterPanel()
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
        Me.cspAvailDemandMetrics.SuspendLayout()
        CType(Me.gridAvailLoadMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspDemandMetrics.SuspendLayout()
        CType(Me.cddcLoadTier, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridLoadMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'cdtMain
        '
        Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.cdtMain.Controls.Add(Me.ctpCostMetrics)
        Me.cdtMain.Controls.Add(Me.ctpLoadMetrics)
        Me.cdtMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cdtMain.ImageList = Me.ilErrors
        Me.cdtMain.ItemSize = New System.Drawing.Size(50, 0)
        Me.cdtMain.Location = New System.Drawing.Point(0, 0)
        Me.cdtMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cdtMain.Name = "cdtMain"
        Me.cdtMain.Size = New System.Drawing.Size(1299, 656)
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
        Me.ctpCostMetrics.Location = New System.Drawing.Point(142, 2)
        Me.ctpCostMetrics.Name = "ctpCostMetrics"
        Me.ctpCostMetrics.Size = New System.Drawing.Size(1155, 652)
        Me.ctpCostMetrics.TabIndex = 1
        Me.ctpCostMetrics.Text = "Cost Metrics"
        '
        'cscCostMetrics
        '
        Me.cscCostMetrics.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscCostMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscCostMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscCostMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscCostMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscCostMetrics.HeaderHeight = 31
        Me.cscCostMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscCostMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cscCostMetrics.Name = "cscCostMetrics"
        Me.cscCostMetrics.Panels.Add(Me.cspAvailCostMetrics)
        Me.cscCostMetrics.Panels.Add(Me.cspCostMetrics)
        Me.cscCostMetrics.Size = New System.Drawing.Size(1155, 652)
        Me.cscCostMetrics.SplitterWidth = 6
        Me.cscCostMetrics.TabIndex = 0
        '
        'cspAvailCostMetrics
        '
        Me.cspAvailCostMetrics.Collapsible = True
        Me.cspAvailCostMetrics.Controls.Add(Me.gridAvailCostMetrics)
        Me.cspAvailCostMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailCostMetrics.Height = 652
        Me.cspAvailCostMetrics.Location = New System.Drawing.Point(0, 31)
        Me.cspAvailCostMetrics.MinHeight = 61
        Me.cspAvailCostMetrics.MinWidth = 61
        Me.cspAvailCostMetrics.Name = "cspAvailCostMetrics"
        Me.cspAvailCostMetrics.Size = New System.Drawing.Size(405, 621)
        Me.cspAvailCostMetrics.SizeRatio = 36.111R
        Me.cspAvailCostMetrics.TabIndex = 0
        Me.cspAvailCostMetrics.Text = "Available Cost Metrics"
        Me.cspAvailCostMetrics.Width = 405
        '
        'gridAvailCostMetrics
        '
        Me.gridAvailCostMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailCostMetrics.AllowEditing = False
        Me.gridAvailCostMetrics.AllowFiltering = True
        Me.gridAvailCostMetrics.AutoClipboard = True
        Me.gridAvailCostMetrics.AutoGenerateColumns = False
        Me.gridAvailCostMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAlign:LeftC" &
    "enter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailCostMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailCostMetrics.ExtendLastCol = True
        Me.gridAvailCostMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailCostMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailCostMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridAvailCostMetrics.Name = "gridAvailCostMetrics"
        Me.gridAvailCostMetrics.Rows.Count = 1
        Me.gridAvailCostMetrics.Rows.DefaultSize = 19
        Me.gridAvailCostMetrics.Size = New System.Drawing.Size(405, 621)
        Me.gridAvailCostMetrics.TabIndex = 1
        '
        'cspCostMetrics
        '
        Me.cspCostMetrics.Controls.Add(Me.gridCostMetrics)
        Me.cspCostMetrics.Height = 652
        Me.cspCostMetrics.Location = New System.Drawing.Point(421, 31)
        Me.cspCostMetrics.MinHeight = 61
        Me.cspCostMetrics.MinWidth = 61
        Me.cspCostMetrics.Name = "cspCostMetrics"
        Me.cspCostMetrics.Size = New System.Drawing.Size(734, 621)
        Me.cspCostMetrics.TabIndex = 1
        Me.cspCostMetrics.Text = "Chosen Cost Metrics"
        Me.cspCostMetrics.Width = 734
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
        Me.gridCostMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridCostMetrics.Name = "gridCostMetrics"
        Me.gridCostMetrics.Rows.Count = 1
        Me.gridCostMetrics.Rows.DefaultSize = 19
        Me.gridCostMetrics.Size = New System.Drawing.Size(734, 621)
        Me.gridCostMetrics.StyleInfo = resources.GetString("gridCostMetrics.StyleInfo")
        Me.gridCostMetrics.TabIndex = 0
        Me.gridCostMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ctpLoadMetrics
        '
        Me.ctpLoadMetrics.Controls.Add(Me.cscLoadMetrics)
        Me.ctpLoadMetrics.Location = New System.Drawing.Point(142, 2)
        Me.ctpLoadMetrics.Name = "ctpLoadMetrics"
        Me.ctpLoadMetrics.Size = New System.Drawing.Size(1155, 652)
        Me.ctpLoadMetrics.TabBackColor = System.Drawing.SystemColors.Control
        Me.ctpLoadMetrics.TabIndex = 0
        Me.ctpLoadMetrics.Text = "Demand Metrics"
        '
        'cscLoadMetrics
        '
        Me.cscLoadMetrics.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscLoadMetrics.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscLoadMetrics.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscLoadMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscLoadMetrics.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscLoadMetrics.HeaderHeight = 31
        Me.cscLoadMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cscLoadMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cscLoadMetrics.Name = "cscLoadMetrics"
        Me.cscLoadMetrics.Panels.Add(Me.cspAvailDemandMetrics)
        Me.cscLoadMetrics.Panels.Add(Me.cspDemandMetrics)
        Me.cscLoadMetrics.Size = New System.Drawing.Size(1155, 652)
        Me.cscLoadMetrics.SplitterWidth = 6
        Me.cscLoadMetrics.TabIndex = 1
        '
        'cspAvailDemandMetrics
        '
        Me.cspAvailDemandMetrics.Collapsible = True
        Me.cspAvailDemandMetrics.Controls.Add(Me.gridAvailLoadMetrics)
        Me.cspAvailDemandMetrics.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.cspAvailDemandMetrics.Height = 652
        Me.cspAvailDemandMetrics.Location = New System.Drawing.Point(0, 31)
        Me.cspAvailDemandMetrics.MinHeight = 61
        Me.cspAvailDemandMetrics.MinWidth = 61
        Me.cspAvailDemandMetrics.Name = "cspAvailDemandMetrics"
        Me.cspAvailDemandMetrics.Size = New System.Drawing.Size(263, 621)
        Me.cspAvailDemandMetrics.SizeRatio = 23.777R
        Me.cspAvailDemandMetrics.TabIndex = 0
        Me.cspAvailDemandMetrics.Text = "Available Demand Metrics"
        Me.cspAvailDemandMetrics.Width = 273
        '
        'gridAvailLoadMetrics
        '
        Me.gridAvailLoadMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAvailLoadMetrics.AllowEditing = False
        Me.gridAvailLoadMetrics.AllowFiltering = True
        Me.gridAvailLoadMetrics.AutoClipboard = True
        Me.gridAvailLoadMetrics.AutoGenerateColumns = False
        Me.gridAvailLoadMetrics.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:150;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;TextAl" &
    "ign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridAvailLoadMetrics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridAvailLoadMetrics.ExtendLastCol = True
        Me.gridAvailLoadMetrics.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridAvailLoadMetrics.Location = New System.Drawing.Point(0, 0)
        Me.gridAvailLoadMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridAvailLoadMetrics.Name = "gridAvailLoadMetrics"
        Me.gridAvailLoadMetrics.Rows.Count = 1
        Me.gridAvailLoadMetrics.Rows.DefaultSize = 19
        Me.gridAvailLoadMetrics.Size = New System.Drawing.Size(263, 621)
        Me.gridAvailLoadMetrics.TabIndex = 0
        '
        'cspDemandMetrics
        '
        Me.cspDemandMetrics.Controls.Add(Me.cddcLoadTier)
        Me.cspDemandMetrics.Controls.Add(Me.gridLoadMetrics)
        Me.cspDemandMetrics.Height = 652
        Me.cspDemandMetrics.Location = New System.Drawing.Point(279, 31)
        Me.cspDemandMetrics.MinHeight = 61
        Me.cspDemandMetrics.MinWidth = 61
        Me.cspDemandMetrics.Name = "cspDemandMetrics"
        Me.cspDemandMetrics.Size = New System.Drawing.Size(876, 621)
        Me.cspDemandMetrics.TabIndex = 1
        Me.cspDemandMetrics.Text = "Chosen Demand Metrics"
        Me.cspDemandMetrics.Width = 876
        '
        'cddcLoadTier
        '
        Me.cddcLoadTier.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLoadTier.Location = New System.Drawing.Point(452, 38)
        Me.cddcLoadTier.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcLoadTier.Name = "cddcLoadTier"
        Me.cddcLoadTier.Size = New System.Drawing.Size(212, 24)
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
        Me.gridLoadMetrics.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridLoadMetrics.Name = "gridLoadMetrics"
        Me.gridLoadMetrics.Rows.Count = 1
        Me.gridLoadMetrics.Rows.DefaultSize = 19
        Me.gridLoadMetrics.Size = New System.Drawing.Size(876, 621)
        Me.gridLoadMetrics.StyleInfo = resources.GetString("gridLoadMetrics.StyleInfo")
        Me.gridLoadMetrics.TabIndex = 0
        Me.gridLoadMetrics.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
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
        Me.cmsAddMetric.Size = New System.Drawing.Size(267, 36)
        '
        'cmsItemAddToChosen
        '
        Me.cmsItemAddToChosen.Name = "cmsItemAddToChosen"
        Me.cmsItemAddToChosen.Size = New System.Drawing.Size(266, 32)
        Me.cmsItemAddToChosen.Text = "Add to Chosen Metrics"
        '
        'cspMain
        '
        Me.cspMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.HeaderHeight = 0
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspSummary1)
        Me.cspMain.Panels.Add(Me.cspMetrics)
        Me.cspMain.Size = New System.Drawing.Size(1299, 1212)
        Me.cspMain.SplitterWidth = 6
        Me.cspMain.TabIndex = 6
        '
        'cspSummary1
        '
        Me.cspSummary1.Collapsible = True
        Me.cspSummary1.Controls.Add(Me.gridSummary)
        Me.cspSummary1.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspSummary1.Height = 550
        Me.cspSummary1.Location = New System.Drawing.Point(0, 672)
        Me.cspSummary1.MinHeight = 61
        Me.cspSummary1.MinWidth = 61
        Me.cspSummary1.Name = "cspSummary1"
        Me.cspSummary1.Size = New System.Drawing.Size(1299, 540)
        Me.cspSummary1.SizeRatio = 45.613R
        Me.cspSummary1.TabIndex = 0
        Me.cspSummary1.Text = "Summary"
        Me.cspSummary1.Width = 1299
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
        Me.gridSummary.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridSummary.Name = "gridSummary"
        Me.gridSummary.Rows.Count = 1
        Me.gridSummary.Rows.DefaultSize = 19
        Me.gridSummary.Size = New System.Drawing.Size(1299, 540)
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
        Me.cspMetrics.Height = 656
        Me.cspMetrics.Location = New System.Drawing.Point(0, 0)
        Me.cspMetrics.MinHeight = 61
        Me.cspMetrics.MinWidth = 61
        Me.cspMetrics.Name = "cspMetrics"
        Me.cspMetrics.Size = New System.Drawing.Size(1299, 656)
        Me.cspMetrics.TabIndex = 1
        Me.cspMetrics.Text = "Metrics"
        Me.cspMetrics.Width = 1299
        '
        'ucEditWNConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cspMain)
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "ucEditWNConstraints"
        Me.Size = New System.Drawing.Size(1299, 1212)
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
        Me.cspAvailDemandMetrics.ResumeLayout(False)
        CType(Me.gridAvailLoadMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspDemandMetrics.ResumeLayout(False)
        CType(Me.cddcLoadTier, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridLoadMetrics, System.ComponentModel.ISupportInitialize).EndInit()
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

    ''' <summary>
    ''' The <see cref="C1.Win.C1Command.C1DockingTab"/> that contains the demand and cost metric tabs.
    ''' </summary>
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab

    ''' <summary>
    ''' The <see cref="C1.Win.C1Command.C1DockingTabPage"/> in which the cost metric data is presented.
    ''' </summary>
    Protected Friend WithEvents ctpCostMetrics As C1.Win.C1Command.C1DockingTabPage

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitContainer"/> in which 
    ''' the available and chosen cost metrics will be presented.
    ''' </summary>
    Protected Friend WithEvents cscCostMetrics As C1.Win.C1SplitContainer.C1SplitContainer

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitterPanel"/> for presenting the available cost metrics.
    ''' </summary>
    Protected Friend WithEvents cspAvailCostMetrics As C1.Win.C1SplitContainer.C1SplitterPanel

    ''' <summary>
    ''' The <see cref="C1.Win.C1FlexGrid.C1FlexGrid"/> that presents the available list of metrics 
    ''' for the cost analysis.
    ''' </summary>
    Protected Friend WithEvents gridAvailCostMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitterPanel"/> for 
    ''' presenting the selected cost metrics.
    ''' </summary>
    Protected Friend WithEvents cspCostMetrics As C1.Win.C1SplitContainer.C1SplitterPanel

    ''' <summary>
    ''' The <see cref="C1.Win.C1FlexGrid.C1FlexGrid"/> that presents the chosen list of metrics 
    ''' for the cost analysis.
    ''' </summary>
    Protected Friend WithEvents gridCostMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' The <see cref="C1.Win.C1Command.C1DockingTabPage"/> in which the demand metric data is presented.
    ''' </summary>
    Protected Friend WithEvents ctpLoadMetrics As C1.Win.C1Command.C1DockingTabPage

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitContainer"/> in which 
    ''' the available and chosen load metrics will be presented.
    ''' </summary>
    Protected Friend WithEvents cscLoadMetrics As C1.Win.C1SplitContainer.C1SplitContainer

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitterPanel"/> for presenting the available load metrics.
    ''' </summary>
    Protected Friend WithEvents cspAvailDemandMetrics As C1.Win.C1SplitContainer.C1SplitterPanel

    ''' <summary>
    ''' The <see cref="C1.Win.C1FlexGrid.C1FlexGrid"/> that presents the 
    ''' available list of metrics for the load analysis.
    ''' </summary>
    Protected Friend WithEvents gridAvailLoadMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' The <see cref="C1.Win.C1SplitContainer.C1SplitterPanel"/> for presenting the selected load metrics.
    ''' </summary>
    Protected Friend WithEvents cspDemandMetrics As C1.Win.C1SplitContainer.C1SplitterPanel

    ''' <summary>
    ''' The <see cref="C1.Win.C1Input.C1DropDownControl"/> used to edit the load tier.
    ''' </summary>
    Protected Friend WithEvents cddcLoadTier As C1.Win.C1Input.C1DropDownControl

    ''' <summary>
    ''' The <see cref="C1.Win.C1FlexGrid.C1FlexGrid"/> that presents the chosen list 
    ''' of metrics for the load analysis.
    ''' </summary>
    Protected Friend WithEvents gridLoadMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' The <see cref="ImageList"/> containing the error icons.
    ''' </summary>
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmsAddMetric As ContextMenuStrip
    Protected Friend WithEvents cmsItemAddToChosen As ToolStripMenuItem
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSummary1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridSummary As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ConstraintBindingSource As BindingSource
    Protected Friend WithEvents SiteMissionConstraintBindingSource As BindingSource
    Protected Friend WithEvents SiteMissionFunctionConstraintBindingSource As BindingSource
End Class
