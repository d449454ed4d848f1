<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDefineWNTRControlRule
    Inherits MDTUserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If Not DesignMode Then
            RemoveRuleHandlers()
            If _notesBinder IsNot Nothing Then
                _notesBinder.Close()
            End If
        End If
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDefineWNTRControlRule))
        Me.cddcWaterElements = New C1.Win.C1Input.C1DropDownControl()
        Me.gridTrueActions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterActionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridFalseActions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panRuleName = New System.Windows.Forms.Panel()
        Me.txtRuleString = New System.Windows.Forms.TextBox()
        Me.WaterRuleBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridRuleProps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnDeleteRule = New System.Windows.Forms.Button()
        Me.btnCollapse = New System.Windows.Forms.Button()
        Me.ilCollapsBtn = New System.Windows.Forms.ImageList(Me.components)
        Me.cscRuleInput = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspFalseActions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspConditions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gridConditions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterConditionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspTrueActions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panMain = New System.Windows.Forms.Panel()
        CType(Me.cddcWaterElements, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridTrueActions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterActionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridFalseActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panRuleName.SuspendLayout()
        CType(Me.WaterRuleBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRuleProps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscRuleInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscRuleInput.SuspendLayout()
        Me.cspFalseActions.SuspendLayout()
        Me.cspConditions.SuspendLayout()
        CType(Me.gridConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterConditionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspTrueActions.SuspendLayout()
        Me.panMain.SuspendLayout()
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
        '
        'cddcWaterElements
        '
        Me.cddcWaterElements.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcWaterElements.Location = New System.Drawing.Point(77, 30)
        Me.cddcWaterElements.Name = "cddcWaterElements"
        Me.cddcWaterElements.Size = New System.Drawing.Size(88, 20)
        Me.cddcWaterElements.TabIndex = 8
        Me.cddcWaterElements.Tag = Nothing
        Me.cddcWaterElements.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridTrueActions
        '
        Me.gridTrueActions.AllowAddNew = True
        Me.gridTrueActions.AllowDelete = True
        Me.gridTrueActions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTrueActions.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridTrueActions.AutoClipboard = True
        Me.gridTrueActions.AutoGenerateColumns = False
        Me.gridTrueActions.ColumnInfo = resources.GetString("gridTrueActions.ColumnInfo")
        Me.gridTrueActions.DataSource = Me.WaterActionBindingSource
        Me.gridTrueActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTrueActions.ExtendLastCol = True
        Me.gridTrueActions.Location = New System.Drawing.Point(0, 0)
        Me.gridTrueActions.Margin = New System.Windows.Forms.Padding(2)
        Me.gridTrueActions.Name = "gridTrueActions"
        Me.gridTrueActions.NewRowWatermark = "double-click or type to add new"
        Me.gridTrueActions.Rows.Count = 1
        Me.gridTrueActions.Size = New System.Drawing.Size(788, 103)
        Me.gridTrueActions.TabIndex = 0
        '
        'WaterActionBindingSource
        '
        Me.WaterActionBindingSource.DataSource = GetType(MDT.WaterAction)
        '
        'gridFalseActions
        '
        Me.gridFalseActions.AllowAddNew = True
        Me.gridFalseActions.AllowDelete = True
        Me.gridFalseActions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFalseActions.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridFalseActions.AutoGenerateColumns = False
        Me.gridFalseActions.ColumnInfo = resources.GetString("gridFalseActions.ColumnInfo")
        Me.gridFalseActions.DataSource = Me.WaterActionBindingSource
        Me.gridFalseActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFalseActions.ExtendLastCol = True
        Me.gridFalseActions.Location = New System.Drawing.Point(0, 0)
        Me.gridFalseActions.Margin = New System.Windows.Forms.Padding(2)
        Me.gridFalseActions.Name = "gridFalseActions"
        Me.gridFalseActions.NewRowWatermark = "double-click or type to add new"
        Me.gridFalseActions.Rows.Count = 1
        Me.gridFalseActions.Size = New System.Drawing.Size(788, 68)
        Me.gridFalseActions.TabIndex = 1
        '
        'panRuleName
        '
        Me.panRuleName.Controls.Add(Me.txtRuleString)
        Me.panRuleName.Controls.Add(Me.gridRuleProps)
        Me.panRuleName.Controls.Add(Me.btnDeleteRule)
        Me.panRuleName.Controls.Add(Me.btnCollapse)
        Me.panRuleName.Dock = System.Windows.Forms.DockStyle.Top
        Me.panRuleName.Location = New System.Drawing.Point(0, 0)
        Me.panRuleName.Margin = New System.Windows.Forms.Padding(2)
        Me.panRuleName.Name = "panRuleName"
        Me.panRuleName.Size = New System.Drawing.Size(788, 107)
        Me.panRuleName.TabIndex = 3
        '
        'txtRuleString
        '
        Me.txtRuleString.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRuleString.BackColor = System.Drawing.SystemColors.Info
        Me.txtRuleString.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.WaterRuleBindingSource, "RuleString", True))
        Me.txtRuleString.Location = New System.Drawing.Point(1, 55)
        Me.txtRuleString.Margin = New System.Windows.Forms.Padding(2)
        Me.txtRuleString.Multiline = True
        Me.txtRuleString.Name = "txtRuleString"
        Me.txtRuleString.ReadOnly = True
        Me.txtRuleString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRuleString.Size = New System.Drawing.Size(784, 48)
        Me.txtRuleString.TabIndex = 4
        '
        'WaterRuleBindingSource
        '
        Me.WaterRuleBindingSource.DataSource = GetType(MDT.WaterRule)
        '
        'gridRuleProps
        '
        Me.gridRuleProps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRuleProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridRuleProps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRuleProps.AutoClipboard = True
        Me.gridRuleProps.AutoGenerateColumns = False
        Me.gridRuleProps.ColumnInfo = resources.GetString("gridRuleProps.ColumnInfo")
        Me.gridRuleProps.DataSource = Me.WaterRuleBindingSource
        Me.gridRuleProps.ExtendLastCol = True
        Me.gridRuleProps.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRuleProps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRuleProps.Location = New System.Drawing.Point(2, 2)
        Me.gridRuleProps.Margin = New System.Windows.Forms.Padding(2)
        Me.gridRuleProps.Name = "gridRuleProps"
        Me.gridRuleProps.Rows.Count = 1
        Me.gridRuleProps.Size = New System.Drawing.Size(755, 49)
        Me.gridRuleProps.TabIndex = 3
        '
        'btnDeleteRule
        '
        Me.btnDeleteRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRule.Image = CType(resources.GetObject("btnDeleteRule.Image"), System.Drawing.Image)
        Me.btnDeleteRule.Location = New System.Drawing.Point(760, 24)
        Me.btnDeleteRule.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDeleteRule.Name = "btnDeleteRule"
        Me.btnDeleteRule.Size = New System.Drawing.Size(25, 21)
        Me.btnDeleteRule.TabIndex = 2
        Me.toolTip.SetToolTip(Me.btnDeleteRule, "Delete this rule")
        Me.btnDeleteRule.UseVisualStyleBackColor = True
        '
        'btnCollapse
        '
        Me.btnCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCollapse.ImageIndex = 1
        Me.btnCollapse.ImageList = Me.ilCollapsBtn
        Me.btnCollapse.Location = New System.Drawing.Point(760, 2)
        Me.btnCollapse.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCollapse.Name = "btnCollapse"
        Me.btnCollapse.Size = New System.Drawing.Size(25, 23)
        Me.btnCollapse.TabIndex = 2
        Me.toolTip.SetToolTip(Me.btnCollapse, "Collapse/Expand the control for this rule")
        Me.btnCollapse.UseVisualStyleBackColor = True
        '
        'ilCollapsBtn
        '
        Me.ilCollapsBtn.ImageStream = CType(resources.GetObject("ilCollapsBtn.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilCollapsBtn.TransparentColor = System.Drawing.Color.Transparent
        Me.ilCollapsBtn.Images.SetKeyName(0, "DoubleArrowsDown.bmp")
        Me.ilCollapsBtn.Images.SetKeyName(1, "DoubleArrowsUp.bmp")
        '
        'cscRuleInput
        '
        Me.cscRuleInput.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscRuleInput.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscRuleInput.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscRuleInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscRuleInput.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscRuleInput.HeaderButtonBackColor = System.Drawing.Color.Transparent
        Me.cscRuleInput.HeaderHeight = 14
        Me.cscRuleInput.Location = New System.Drawing.Point(0, 107)
        Me.cscRuleInput.Margin = New System.Windows.Forms.Padding(2)
        Me.cscRuleInput.Name = "cscRuleInput"
        Me.cscRuleInput.Panels.Add(Me.cspFalseActions)
        Me.cscRuleInput.Panels.Add(Me.cspConditions)
        Me.cscRuleInput.Panels.Add(Me.cspTrueActions)
        Me.cscRuleInput.Size = New System.Drawing.Size(788, 292)
        Me.cscRuleInput.SplitterWidth = 3
        Me.cscRuleInput.TabIndex = 4
        '
        'cspFalseActions
        '
        Me.cspFalseActions.Collapsible = True
        Me.cspFalseActions.Controls.Add(Me.gridFalseActions)
        Me.cspFalseActions.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Top
        Me.cspFalseActions.HeaderBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cspFalseActions.Height = 89
        Me.cspFalseActions.Location = New System.Drawing.Point(0, 224)
        Me.cspFalseActions.MinHeight = 26
        Me.cspFalseActions.MinWidth = 26
        Me.cspFalseActions.Name = "cspFalseActions"
        Me.cspFalseActions.Size = New System.Drawing.Size(788, 68)
        Me.cspFalseActions.SizeRatio = 30.796R
        Me.cspFalseActions.TabIndex = 0
        Me.cspFalseActions.Text = "Action(s) if False (Optional)"
        Me.cspFalseActions.Width = 788
        '
        'cspConditions
        '
        Me.cspConditions.Controls.Add(Me.gridConditions)
        Me.cspConditions.Height = 80
        Me.cspConditions.KeepRelativeSize = False
        Me.cspConditions.Location = New System.Drawing.Point(0, 14)
        Me.cspConditions.MinHeight = 26
        Me.cspConditions.MinWidth = 26
        Me.cspConditions.Name = "cspConditions"
        Me.cspConditions.Size = New System.Drawing.Size(788, 66)
        Me.cspConditions.SizeRatio = 44.199R
        Me.cspConditions.TabIndex = 1
        Me.cspConditions.Text = "Condition(s)"
        Me.cspConditions.Width = 788
        '
        'gridConditions
        '
        Me.gridConditions.AllowAddNew = True
        Me.gridConditions.AllowDelete = True
        Me.gridConditions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridConditions.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridConditions.AutoClipboard = True
        Me.gridConditions.AutoGenerateColumns = False
        Me.gridConditions.ColumnInfo = resources.GetString("gridConditions.ColumnInfo")
        Me.gridConditions.DataSource = Me.WaterConditionBindingSource
        Me.gridConditions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridConditions.ExtendLastCol = True
        Me.gridConditions.Location = New System.Drawing.Point(0, 0)
        Me.gridConditions.Margin = New System.Windows.Forms.Padding(2)
        Me.gridConditions.Name = "gridConditions"
        Me.gridConditions.NewRowWatermark = "double-click or type to add new"
        Me.gridConditions.Rows.Count = 1
        Me.gridConditions.Size = New System.Drawing.Size(788, 66)
        Me.gridConditions.StyleInfo = resources.GetString("gridConditions.StyleInfo")
        Me.gridConditions.TabIndex = 1
        Me.gridConditions.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'WaterConditionBindingSource
        '
        Me.WaterConditionBindingSource.DataSource = GetType(MDT.WaterCondition)
        '
        'cspTrueActions
        '
        Me.cspTrueActions.Controls.Add(Me.cddcWaterElements)
        Me.cspTrueActions.Controls.Add(Me.gridTrueActions)
        Me.cspTrueActions.Height = 117
        Me.cspTrueActions.Location = New System.Drawing.Point(0, 97)
        Me.cspTrueActions.MinHeight = 26
        Me.cspTrueActions.MinWidth = 26
        Me.cspTrueActions.Name = "cspTrueActions"
        Me.cspTrueActions.Size = New System.Drawing.Size(788, 103)
        Me.cspTrueActions.TabIndex = 2
        Me.cspTrueActions.Text = "Action(s) if True"
        Me.cspTrueActions.Width = 788
        '
        'panMain
        '
        Me.panMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panMain.BackColor = System.Drawing.SystemColors.Control
        Me.panMain.Controls.Add(Me.cscRuleInput)
        Me.panMain.Controls.Add(Me.panRuleName)
        Me.panMain.Location = New System.Drawing.Point(26, 16)
        Me.panMain.Margin = New System.Windows.Forms.Padding(2)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(788, 399)
        Me.panMain.TabIndex = 5
        '
        'ucDefineWNTRControlRule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.panMain)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ucDefineWNTRControlRule"
        Me.Size = New System.Drawing.Size(832, 436)
        CType(Me.cddcWaterElements, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridTrueActions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterActionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridFalseActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panRuleName.ResumeLayout(False)
        Me.panRuleName.PerformLayout()
        CType(Me.WaterRuleBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRuleProps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscRuleInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscRuleInput.ResumeLayout(False)
        Me.cspFalseActions.ResumeLayout(False)
        Me.cspConditions.ResumeLayout(False)
        CType(Me.gridConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterConditionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspTrueActions.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridTrueActions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterActionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents gridFalseActions As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cddcWaterElements As C1.Win.C1Input.C1DropDownControl
    Friend WithEvents panRuleName As System.Windows.Forms.Panel
    Friend WithEvents cscRuleInput As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents cspFalseActions As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cspConditions As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cspTrueActions As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents btnCollapse As System.Windows.Forms.Button
    Friend WithEvents ilCollapsBtn As System.Windows.Forms.ImageList
    Friend WithEvents WaterRuleBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents btnDeleteRule As System.Windows.Forms.Button
    Friend WithEvents gridConditions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterConditionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents gridRuleProps As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents txtRuleString As TextBox
    Friend WithEvents panMain As System.Windows.Forms.Panel
End Class
