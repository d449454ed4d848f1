<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditModelTechnologyOptions
    Inherits TMOModelForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelTechnologyOptions))
        Me.txtNumOpt2Add = New System.Windows.Forms.TextBox()
        Me.gridTecOpts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsOpts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddOpt = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelOpt = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyOpt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemOptCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemOptCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemOptShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologyOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelTecOpts = New System.Windows.Forms.Button()
        Me.btnAddTecOpt = New System.Windows.Forms.Button()
        Me.labBSODesc = New System.Windows.Forms.Label()
        Me.btnBridgeBuy = New System.Windows.Forms.Button()
        Me.gridSubopts = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSubopts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddSubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelSubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopySubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemSuboptCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemSuboptCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditSubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCreateBridgeBuys = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemSuboptShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelTechnologySuboptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnEditSuboptProbs = New System.Windows.Forms.Button()
        Me.btnEditSubopt = New System.Windows.Forms.Button()
        Me.btnDelSubOpts = New System.Windows.Forms.Button()
        Me.txtNumSubopt2Add = New System.Windows.Forms.TextBox()
        Me.btnAddSubopt = New System.Windows.Forms.Button()
        Me.cscMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSuboptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspOptions = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsOpts.SuspendLayout()
        CType(Me.ModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSubopts.SuspendLayout()
        CType(Me.ModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscMain.SuspendLayout()
        Me.cspSuboptions.SuspendLayout()
        Me.cspOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(1652, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(1590, 5)
        Me.btnFinish.Margin = New System.Windows.Forms.Padding(2)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 462)
        Me.panFormBtns.Size = New System.Drawing.Size(821, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 462)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 462)
        Me.tspBottom.Size = New System.Drawing.Size(821, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(821, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 462)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(821, 61)
        '
        'txtNumOpt2Add
        '
        Me.txtNumOpt2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumOpt2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumOpt2Add.Location = New System.Drawing.Point(729, 153)
        Me.txtNumOpt2Add.Name = "txtNumOpt2Add"
        Me.txtNumOpt2Add.Size = New System.Drawing.Size(40, 23)
        Me.txtNumOpt2Add.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtNumOpt2Add, "Enter the number of options to add")
        '
        'gridTecOpts
        '
        Me.gridTecOpts.AllowAddNew = True
        Me.gridTecOpts.AllowDelete = True
        Me.gridTecOpts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTecOpts.AllowFiltering = True
        Me.gridTecOpts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridTecOpts.AutoClipboard = True
        Me.gridTecOpts.AutoGenerateColumns = False
        Me.gridTecOpts.ColumnInfo = resources.GetString("gridTecOpts.ColumnInfo")
        Me.gridTecOpts.ContextMenuStrip = Me.cmsOpts
        Me.gridTecOpts.DataSource = Me.ModelTechnologyOptionBindingSource
        Me.gridTecOpts.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTecOpts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridTecOpts.ExtendLastCol = True
        Me.gridTecOpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTecOpts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTecOpts.Location = New System.Drawing.Point(0, 0)
        Me.gridTecOpts.Name = "gridTecOpts"
        Me.gridTecOpts.Rows.Count = 1
        Me.gridTecOpts.Rows.DefaultSize = 19
        Me.gridTecOpts.ShowCellLabels = True
        Me.gridTecOpts.Size = New System.Drawing.Size(821, 147)
        Me.gridTecOpts.StyleInfo = resources.GetString("gridTecOpts.StyleInfo")
        Me.gridTecOpts.TabIndex = 1
        Me.gridTecOpts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsOpts
        '
        Me.cmsOpts.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsOpts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddOpt, Me.cmsItemDelOpt, Me.cmsItemCopyOpt, Me.ToolStripSeparator3, Me.cmsItemOptCopyWithHead, Me.cmsItemOptCopyWithoutHead, Me.ToolStripMenuItem3, Me.cmsItemOptShowAllMsgs})
        Me.cmsOpts.Name = "cmsFuncs"
        Me.cmsOpts.Size = New System.Drawing.Size(324, 196)
        '
        'cmsItemAddOpt
        '
        Me.cmsItemAddOpt.Name = "cmsItemAddOpt"
        Me.cmsItemAddOpt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemAddOpt.Text = "Add Option"
        '
        'cmsItemDelOpt
        '
        Me.cmsItemDelOpt.Image = CType(resources.GetObject("cmsItemDelOpt.Image"), System.Drawing.Image)
        Me.cmsItemDelOpt.Name = "cmsItemDelOpt"
        Me.cmsItemDelOpt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemDelOpt.Text = "Delete Option"
        '
        'cmsItemCopyOpt
        '
        Me.cmsItemCopyOpt.Name = "cmsItemCopyOpt"
        Me.cmsItemCopyOpt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemCopyOpt.Text = "Copy Option"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemOptCopyWithHead
        '
        Me.cmsItemOptCopyWithHead.Name = "cmsItemOptCopyWithHead"
        Me.cmsItemOptCopyWithHead.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemOptCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemOptCopyWithoutHead
        '
        Me.cmsItemOptCopyWithoutHead.Name = "cmsItemOptCopyWithoutHead"
        Me.cmsItemOptCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemOptCopyWithoutHead.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemOptCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemOptShowAllMsgs
        '
        Me.cmsItemOptShowAllMsgs.Name = "cmsItemOptShowAllMsgs"
        Me.cmsItemOptShowAllMsgs.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemOptShowAllMsgs.Text = "Show All Messages"
        '
        'ModelTechnologyOptionBindingSource
        '
        Me.ModelTechnologyOptionBindingSource.DataSource = GetType(DRANONO.ModelTechnologyOption)
        '
        'btnDelTecOpts
        '
        Me.btnDelTecOpts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTecOpts.Location = New System.Drawing.Point(667, 152)
        Me.btnDelTecOpts.Name = "btnDelTecOpts"
        Me.btnDelTecOpts.Size = New System.Drawing.Size(56, 23)
        Me.btnDelTecOpts.TabIndex = 2
        Me.btnDelTecOpts.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelTecOpts, "Delete currently selected option(s)")
        Me.btnDelTecOpts.UseVisualStyleBackColor = True
        '
        'btnAddTecOpt
        '
        Me.btnAddTecOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddTecOpt.Location = New System.Drawing.Point(775, 152)
        Me.btnAddTecOpt.Name = "btnAddTecOpt"
        Me.btnAddTecOpt.Size = New System.Drawing.Size(43, 23)
        Me.btnAddTecOpt.TabIndex = 4
        Me.btnAddTecOpt.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddTecOpt, "Add new options to the list")
        Me.btnAddTecOpt.UseVisualStyleBackColor = True
        '
        'labBSODesc
        '
        Me.labBSODesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labBSODesc.AutoSize = True
        Me.labBSODesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labBSODesc.Location = New System.Drawing.Point(3, 144)
        Me.labBSODesc.Name = "labBSODesc"
        Me.labBSODesc.Size = New System.Drawing.Size(156, 17)
        Me.labBSODesc.TabIndex = 9
        Me.labBSODesc.Text = "* -> Baseline Suboption"
        '
        'btnBridgeBuy
        '
        Me.btnBridgeBuy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBridgeBuy.Location = New System.Drawing.Point(241, 142)
        Me.btnBridgeBuy.Name = "btnBridgeBuy"
        Me.btnBridgeBuy.Size = New System.Drawing.Size(173, 23)
        Me.btnBridgeBuy.TabIndex = 8
        Me.btnBridgeBuy.Text = "Create Bridge-Buy Variants"
        Me.btnBridgeBuy.UseVisualStyleBackColor = True
        '
        'gridSubopts
        '
        Me.gridSubopts.AllowDelete = True
        Me.gridSubopts.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSubopts.AllowFiltering = True
        Me.gridSubopts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSubopts.AutoClipboard = True
        Me.gridSubopts.AutoGenerateColumns = False
        Me.gridSubopts.ColumnInfo = resources.GetString("gridSubopts.ColumnInfo")
        Me.gridSubopts.ContextMenuStrip = Me.cmsSubopts
        Me.gridSubopts.DataSource = Me.ModelTechnologySuboptionBindingSource
        Me.gridSubopts.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridSubopts.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSubopts.ExtendLastCol = True
        Me.gridSubopts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSubopts.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubopts.Location = New System.Drawing.Point(3, 0)
        Me.gridSubopts.Name = "gridSubopts"
        Me.gridSubopts.Rows.Count = 1
        Me.gridSubopts.Rows.DefaultSize = 19
        Me.gridSubopts.ShowCellLabels = True
        Me.gridSubopts.Size = New System.Drawing.Size(815, 137)
        Me.gridSubopts.StyleInfo = resources.GetString("gridSubopts.StyleInfo")
        Me.gridSubopts.TabIndex = 1
        Me.gridSubopts.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsSubopts
        '
        Me.cmsSubopts.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSubopts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddSubopt, Me.cmsItemDelSubopt, Me.cmsItemCopySubopt, Me.ToolStripSeparator4, Me.cmsItemSuboptCopyWithHead, Me.cmsItemSuboptCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemEditSubopt, Me.ToolStripMenuItem1, Me.cmsItemCreateBridgeBuys, Me.ToolStripMenuItem4, Me.cmsItemSuboptShowAllMsgs})
        Me.cmsSubopts.Name = "cmsFuncs"
        Me.cmsSubopts.Size = New System.Drawing.Size(324, 268)
        '
        'cmsItemAddSubopt
        '
        Me.cmsItemAddSubopt.Name = "cmsItemAddSubopt"
        Me.cmsItemAddSubopt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemAddSubopt.Text = "Add Suboption"
        '
        'cmsItemDelSubopt
        '
        Me.cmsItemDelSubopt.Image = CType(resources.GetObject("cmsItemDelSubopt.Image"), System.Drawing.Image)
        Me.cmsItemDelSubopt.Name = "cmsItemDelSubopt"
        Me.cmsItemDelSubopt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemDelSubopt.Text = "Delete Suboption"
        '
        'cmsItemCopySubopt
        '
        Me.cmsItemCopySubopt.Name = "cmsItemCopySubopt"
        Me.cmsItemCopySubopt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemCopySubopt.Text = "Copy Suboption"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemSuboptCopyWithHead
        '
        Me.cmsItemSuboptCopyWithHead.Name = "cmsItemSuboptCopyWithHead"
        Me.cmsItemSuboptCopyWithHead.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemSuboptCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemSuboptCopyWithoutHead
        '
        Me.cmsItemSuboptCopyWithoutHead.Name = "cmsItemSuboptCopyWithoutHead"
        Me.cmsItemSuboptCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemSuboptCopyWithoutHead.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemSuboptCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemEditSubopt
        '
        Me.cmsItemEditSubopt.Image = CType(resources.GetObject("cmsItemEditSubopt.Image"), System.Drawing.Image)
        Me.cmsItemEditSubopt.Name = "cmsItemEditSubopt"
        Me.cmsItemEditSubopt.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemEditSubopt.Text = "Edit Suboption"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemCreateBridgeBuys
        '
        Me.cmsItemCreateBridgeBuys.Name = "cmsItemCreateBridgeBuys"
        Me.cmsItemCreateBridgeBuys.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemCreateBridgeBuys.Text = "Create Bridge-Buy Variants"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(320, 6)
        '
        'cmsItemSuboptShowAllMsgs
        '
        Me.cmsItemSuboptShowAllMsgs.Name = "cmsItemSuboptShowAllMsgs"
        Me.cmsItemSuboptShowAllMsgs.Size = New System.Drawing.Size(323, 30)
        Me.cmsItemSuboptShowAllMsgs.Text = "Show All Messages"
        '
        'ModelTechnologySuboptionBindingSource
        '
        Me.ModelTechnologySuboptionBindingSource.DataSource = GetType(DRANONO.ModelTechnologySuboption)
        '
        'btnEditSuboptProbs
        '
        Me.btnEditSuboptProbs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditSuboptProbs.Location = New System.Drawing.Point(420, 142)
        Me.btnEditSuboptProbs.Name = "btnEditSuboptProbs"
        Me.btnEditSuboptProbs.Size = New System.Drawing.Size(131, 23)
        Me.btnEditSuboptProbs.TabIndex = 2
        Me.btnEditSuboptProbs.Text = "Edit All Probabilities"
        Me.toolTip.SetToolTip(Me.btnEditSuboptProbs, "Edit the probability of application for all suboptions of the currently selected " &
        "option")
        Me.btnEditSuboptProbs.UseVisualStyleBackColor = True
        '
        'btnEditSubopt
        '
        Me.btnEditSubopt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditSubopt.Location = New System.Drawing.Point(557, 142)
        Me.btnEditSubopt.Name = "btnEditSubopt"
        Me.btnEditSubopt.Size = New System.Drawing.Size(106, 23)
        Me.btnEditSubopt.TabIndex = 3
        Me.btnEditSubopt.Text = "Edit Suboption"
        Me.toolTip.SetToolTip(Me.btnEditSubopt, "Edit the currently selected suboption")
        Me.btnEditSubopt.UseVisualStyleBackColor = True
        '
        'btnDelSubOpts
        '
        Me.btnDelSubOpts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelSubOpts.Location = New System.Drawing.Point(669, 142)
        Me.btnDelSubOpts.Name = "btnDelSubOpts"
        Me.btnDelSubOpts.Size = New System.Drawing.Size(56, 23)
        Me.btnDelSubOpts.TabIndex = 4
        Me.btnDelSubOpts.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelSubOpts, "Delete currently selected suboption(s)")
        Me.btnDelSubOpts.UseVisualStyleBackColor = True
        '
        'txtNumSubopt2Add
        '
        Me.txtNumSubopt2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumSubopt2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumSubopt2Add.Location = New System.Drawing.Point(729, 141)
        Me.txtNumSubopt2Add.Name = "txtNumSubopt2Add"
        Me.txtNumSubopt2Add.Size = New System.Drawing.Size(40, 23)
        Me.txtNumSubopt2Add.TabIndex = 5
        Me.toolTip.SetToolTip(Me.txtNumSubopt2Add, "Enter the number of suboptions to add")
        '
        'btnAddSubopt
        '
        Me.btnAddSubopt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddSubopt.Location = New System.Drawing.Point(775, 142)
        Me.btnAddSubopt.Name = "btnAddSubopt"
        Me.btnAddSubopt.Size = New System.Drawing.Size(41, 23)
        Me.btnAddSubopt.TabIndex = 6
        Me.btnAddSubopt.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddSubopt, "Add new suboptions to the list")
        Me.btnAddSubopt.UseVisualStyleBackColor = True
        '
        'cscMain
        '
        Me.cscMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscMain.Location = New System.Drawing.Point(0, 61)
        Me.cscMain.Name = "cscMain"
        Me.cscMain.Panels.Add(Me.cspSuboptions)
        Me.cscMain.Panels.Add(Me.cspOptions)
        Me.cscMain.Size = New System.Drawing.Size(821, 401)
        Me.cscMain.TabIndex = 6
        '
        'cspSuboptions
        '
        Me.cspSuboptions.Collapsible = True
        Me.cspSuboptions.Controls.Add(Me.btnBridgeBuy)
        Me.cspSuboptions.Controls.Add(Me.labBSODesc)
        Me.cspSuboptions.Controls.Add(Me.gridSubopts)
        Me.cspSuboptions.Controls.Add(Me.txtNumSubopt2Add)
        Me.cspSuboptions.Controls.Add(Me.btnEditSuboptProbs)
        Me.cspSuboptions.Controls.Add(Me.btnAddSubopt)
        Me.cspSuboptions.Controls.Add(Me.btnDelSubOpts)
        Me.cspSuboptions.Controls.Add(Me.btnEditSubopt)
        Me.cspSuboptions.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspSuboptions.Height = 198
        Me.cspSuboptions.Location = New System.Drawing.Point(0, 233)
        Me.cspSuboptions.Name = "cspSuboptions"
        Me.cspSuboptions.Size = New System.Drawing.Size(821, 168)
        Me.cspSuboptions.TabIndex = 0
        Me.cspSuboptions.Text = "Suboptions"
        Me.cspSuboptions.Width = 821
        '
        'cspOptions
        '
        Me.cspOptions.Controls.Add(Me.gridTecOpts)
        Me.cspOptions.Controls.Add(Me.txtNumOpt2Add)
        Me.cspOptions.Controls.Add(Me.btnAddTecOpt)
        Me.cspOptions.Controls.Add(Me.btnDelTecOpts)
        Me.cspOptions.Height = 199
        Me.cspOptions.Location = New System.Drawing.Point(0, 21)
        Me.cspOptions.Name = "cspOptions"
        Me.cspOptions.Size = New System.Drawing.Size(821, 178)
        Me.cspOptions.TabIndex = 1
        Me.cspOptions.Text = "Options"
        Me.cspOptions.Width = 821
        '
        'frmEditModelTechnologyOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(821, 517)
        Me.Controls.Add(Me.cscMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.MinimumSize = New System.Drawing.Size(199, 197)
        Me.Name = "frmEditModelTechnologyOptions"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Local Model Technology Options"
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.gridTecOpts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsOpts.ResumeLayout(False)
        CType(Me.ModelTechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSubopts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSubopts.ResumeLayout(False)
        CType(Me.ModelTechnologySuboptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscMain.ResumeLayout(False)
        Me.cspSuboptions.ResumeLayout(False)
        Me.cspSuboptions.PerformLayout()
        Me.cspOptions.ResumeLayout(False)
        Me.cspOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents btnAddTecOpt As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddSubopt As System.Windows.Forms.Button
    Protected Friend WithEvents gridSubopts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNumOpt2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtNumSubopt2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnEditSubopt As System.Windows.Forms.Button
    Protected Friend WithEvents ModelTechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelTechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnEditSuboptProbs As System.Windows.Forms.Button
    Protected Friend WithEvents cmsSubopts As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelSubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsOpts As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDelOpt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEditSubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnDelTecOpts As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelSubOpts As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemAddOpt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemAddSubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCreateBridgeBuys As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopySubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCopyOpt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnBridgeBuy As Button
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents cmsItemOptCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemOptCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemSuboptCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemSuboptCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Protected Friend WithEvents cmsItemOptShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemSuboptShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents labBSODesc As Label
    Protected Friend WithEvents gridTecOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSuboptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
