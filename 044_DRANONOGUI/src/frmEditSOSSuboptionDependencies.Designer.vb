Partial Class frmEditSOSSuboptionDependencies
    Inherits DRANONO.GUI.TMOSOSForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSOSSuboptionDependencies))
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpNecessitate = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbNecDeps = New System.Windows.Forms.GroupBox()
        Me.btnViewNecDesc = New System.Windows.Forms.Button()
        Me.gridNecSuboptDep = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsNecDeps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddNecDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelNecDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyNecDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemNecDepCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemNecDepCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditNecSrcSubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemViewNecDepDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemNecDepShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelSuboptionDependencyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelNecDeps = New System.Windows.Forms.Button()
        Me.btnAddNewNecDep = New System.Windows.Forms.Button()
        Me.gbNecDepTerms = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.gridNecTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsNecDepTerms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddNecDepTerm = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelNecDepTerms = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyNecTerm = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemNecDepTermCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemNecDepTermCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditNecDepTermElems = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemNecTermShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.DependencyTermBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDelNecDepTerms = New System.Windows.Forms.Button()
        Me.btnAddNewNecDepTerm = New System.Windows.Forms.Button()
        Me.tpObviate = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.gbObvDeps = New System.Windows.Forms.GroupBox()
        Me.btnViewObvDesc = New System.Windows.Forms.Button()
        Me.gridObvSuboptDep = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsObvDeps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddObvDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelObvDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyObvDep = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemObvDepCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemObvDepCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditObvSrcSubopt = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemViewObvDepDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemObvDepShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDelObvDeps = New System.Windows.Forms.Button()
        Me.btnAddNewObvDep = New System.Windows.Forms.Button()
        Me.gbObvDepTerms = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.gridObvTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsObvDepTerms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddObvDepTerm = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelObvDepTerms = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyObvTerm = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemObvDepTermCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemObvDepTermCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemEditObvDepTermElems = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemObvTermShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDelObvDepTerms = New System.Windows.Forms.Button()
        Me.btnAddNewObvDepTerm = New System.Windows.Forms.Button()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.tss1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tss2 = New System.Windows.Forms.ToolStripSeparator()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tcMain.SuspendLayout()
        Me.tpNecessitate.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbNecDeps.SuspendLayout()
        CType(Me.gridNecSuboptDep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsNecDeps.SuspendLayout()
        CType(Me.ModelSuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbNecDepTerms.SuspendLayout()
        CType(Me.gridNecTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsNecDepTerms.SuspendLayout()
        CType(Me.DependencyTermBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpObviate.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.gbObvDeps.SuspendLayout()
        CType(Me.gridObvSuboptDep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsObvDeps.SuspendLayout()
        Me.gbObvDepTerms.SuspendLayout()
        CType(Me.gridObvTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsObvDepTerms.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 671)
        Me.panFormBtns.Size = New System.Drawing.Size(1088, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 700)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 700)
        Me.tspBottom.Size = New System.Drawing.Size(1088, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1088, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 700)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1088, 49)
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpNecessitate)
        Me.tcMain.Controls.Add(Me.tpObviate)
        Me.tcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcMain.ImageList = Me.ilErrors
        Me.tcMain.Location = New System.Drawing.Point(0, 49)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(1088, 622)
        Me.tcMain.TabIndex = 11
        '
        'tpNecessitate
        '
        Me.tpNecessitate.BackColor = System.Drawing.Color.Transparent
        Me.tpNecessitate.Controls.Add(Me.SplitContainer1)
        Me.tpNecessitate.Location = New System.Drawing.Point(4, 22)
        Me.tpNecessitate.Name = "tpNecessitate"
        Me.tpNecessitate.Padding = New System.Windows.Forms.Padding(3)
        Me.tpNecessitate.Size = New System.Drawing.Size(1080, 596)
        Me.tpNecessitate.TabIndex = 0
        Me.tpNecessitate.Text = "Necessitation"
        Me.tpNecessitate.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbNecDeps)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbNecDepTerms)
        Me.SplitContainer1.Size = New System.Drawing.Size(1071, 587)
        Me.SplitContainer1.SplitterDistance = 304
        Me.SplitContainer1.TabIndex = 2
        '
        'gbNecDeps
        '
        Me.gbNecDeps.Controls.Add(Me.btnViewNecDesc)
        Me.gbNecDeps.Controls.Add(Me.gridNecSuboptDep)
        Me.gbNecDeps.Controls.Add(Me.btnDelNecDeps)
        Me.gbNecDeps.Controls.Add(Me.btnAddNewNecDep)
        Me.gbNecDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbNecDeps.ForeColor = System.Drawing.Color.Black
        Me.gbNecDeps.Location = New System.Drawing.Point(0, 0)
        Me.gbNecDeps.Name = "gbNecDeps"
        Me.gbNecDeps.Size = New System.Drawing.Size(1071, 304)
        Me.gbNecDeps.TabIndex = 7
        Me.gbNecDeps.TabStop = False
        Me.gbNecDeps.Text = "Dependencies"
        '
        'btnViewNecDesc
        '
        Me.btnViewNecDesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewNecDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewNecDesc.Location = New System.Drawing.Point(829, 275)
        Me.btnViewNecDesc.Name = "btnViewNecDesc"
        Me.btnViewNecDesc.Size = New System.Drawing.Size(123, 23)
        Me.btnViewNecDesc.TabIndex = 10
        Me.btnViewNecDesc.Text = "View Description"
        Me.btnViewNecDesc.UseVisualStyleBackColor = True
        '
        'gridNecSuboptDep
        '
        Me.gridNecSuboptDep.AllowDelete = True
        Me.gridNecSuboptDep.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNecSuboptDep.AllowFiltering = True
        Me.gridNecSuboptDep.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridNecSuboptDep.AutoClipboard = True
        Me.gridNecSuboptDep.AutoGenerateColumns = False
        Me.gridNecSuboptDep.ColumnInfo = resources.GetString("gridNecSuboptDep.ColumnInfo")
        Me.gridNecSuboptDep.ContextMenuStrip = Me.cmsNecDeps
        Me.gridNecSuboptDep.DataSource = Me.ModelSuboptionDependencyBindingSource
        Me.gridNecSuboptDep.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridNecSuboptDep.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridNecSuboptDep.ExtendLastCol = True
        Me.gridNecSuboptDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNecSuboptDep.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNecSuboptDep.Location = New System.Drawing.Point(6, 19)
        Me.gridNecSuboptDep.Name = "gridNecSuboptDep"
        Me.gridNecSuboptDep.Rows.Count = 1
        Me.gridNecSuboptDep.Rows.DefaultSize = 19
        Me.gridNecSuboptDep.ShowCellLabels = True
        Me.gridNecSuboptDep.Size = New System.Drawing.Size(1059, 250)
        Me.gridNecSuboptDep.StyleInfo = resources.GetString("gridNecSuboptDep.StyleInfo")
        Me.gridNecSuboptDep.TabIndex = 0
        Me.gridNecSuboptDep.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsNecDeps
        '
        Me.cmsNecDeps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddNecDep, Me.cmsItemDelNecDep, Me.cmsItemCopyNecDep, Me.ToolStripSeparator5, Me.cmsItemNecDepCopyWithHead, Me.cmsItemNecDepCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemEditNecSrcSubopt, Me.ToolStripMenuItem3, Me.cmsItemViewNecDepDesc, Me.cmsItemNecDepShowAllMsgs})
        Me.cmsNecDeps.Name = "cmsUserDefCons"
        Me.cmsNecDeps.Size = New System.Drawing.Size(264, 198)
        '
        'cmsItemAddNecDep
        '
        Me.cmsItemAddNecDep.Name = "cmsItemAddNecDep"
        Me.cmsItemAddNecDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddNecDep.Text = "Add Dependency"
        '
        'cmsItemDelNecDep
        '
        Me.cmsItemDelNecDep.Image = CType(resources.GetObject("cmsItemDelNecDep.Image"), System.Drawing.Image)
        Me.cmsItemDelNecDep.Name = "cmsItemDelNecDep"
        Me.cmsItemDelNecDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelNecDep.Text = "Delete Dependency"
        '
        'cmsItemCopyNecDep
        '
        Me.cmsItemCopyNecDep.Name = "cmsItemCopyNecDep"
        Me.cmsItemCopyNecDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyNecDep.Text = "Copy Dependency"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemNecDepCopyWithHead
        '
        Me.cmsItemNecDepCopyWithHead.Name = "cmsItemNecDepCopyWithHead"
        Me.cmsItemNecDepCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecDepCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemNecDepCopyWithoutHead
        '
        Me.cmsItemNecDepCopyWithoutHead.Name = "cmsItemNecDepCopyWithoutHead"
        Me.cmsItemNecDepCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemNecDepCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecDepCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditNecSrcSubopt
        '
        Me.cmsItemEditNecSrcSubopt.Name = "cmsItemEditNecSrcSubopt"
        Me.cmsItemEditNecSrcSubopt.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditNecSrcSubopt.Text = "Edit Target Suboption"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemViewNecDepDesc
        '
        Me.cmsItemViewNecDepDesc.Name = "cmsItemViewNecDepDesc"
        Me.cmsItemViewNecDepDesc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemViewNecDepDesc.Text = "View Description"
        '
        'cmsItemNecDepShowAllMsgs
        '
        Me.cmsItemNecDepShowAllMsgs.Name = "cmsItemNecDepShowAllMsgs"
        Me.cmsItemNecDepShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecDepShowAllMsgs.Text = "Show All Messages"
        '
        'ModelSuboptionDependencyBindingSource
        '
        Me.ModelSuboptionDependencyBindingSource.DataSource = GetType(DRANONO.ModelSuboptionDependency)
        '
        'btnDelNecDeps
        '
        Me.btnDelNecDeps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelNecDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelNecDeps.Location = New System.Drawing.Point(958, 275)
        Me.btnDelNecDeps.Name = "btnDelNecDeps"
        Me.btnDelNecDeps.Size = New System.Drawing.Size(56, 23)
        Me.btnDelNecDeps.TabIndex = 5
        Me.btnDelNecDeps.Text = "Delete"
        Me.btnDelNecDeps.UseVisualStyleBackColor = True
        '
        'btnAddNewNecDep
        '
        Me.btnAddNewNecDep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewNecDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewNecDep.Location = New System.Drawing.Point(1020, 275)
        Me.btnAddNewNecDep.Name = "btnAddNewNecDep"
        Me.btnAddNewNecDep.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewNecDep.TabIndex = 6
        Me.btnAddNewNecDep.Text = "Add"
        Me.btnAddNewNecDep.UseVisualStyleBackColor = True
        '
        'gbNecDepTerms
        '
        Me.gbNecDepTerms.Controls.Add(Me.gridNecTerms)
        Me.gbNecDepTerms.Controls.Add(Me.btnDelNecDepTerms)
        Me.gbNecDepTerms.Controls.Add(Me.btnAddNewNecDepTerm)
        Me.gbNecDepTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbNecDepTerms.EmptyString = "Terms"
        Me.gbNecDepTerms.ForeColor = System.Drawing.Color.Black
        Me.gbNecDepTerms.Location = New System.Drawing.Point(0, 0)
        Me.gbNecDepTerms.Name = "gbNecDepTerms"
        Me.gbNecDepTerms.Size = New System.Drawing.Size(1071, 279)
        Me.gbNecDepTerms.StringIdentified = Nothing
        Me.gbNecDepTerms.TabIndex = 9
        Me.gbNecDepTerms.TabStop = False
        Me.gbNecDepTerms.TemplateString = "Terms of ""%s"""
        Me.gbNecDepTerms.Text = "Terms"
        '
        'gridNecTerms
        '
        Me.gridNecTerms.AllowDelete = True
        Me.gridNecTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNecTerms.AllowFiltering = True
        Me.gridNecTerms.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.gridNecTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridNecTerms.AutoGenerateColumns = False
        Me.gridNecTerms.ColumnInfo = resources.GetString("gridNecTerms.ColumnInfo")
        Me.gridNecTerms.ContextMenuStrip = Me.cmsNecDepTerms
        Me.gridNecTerms.DataSource = Me.DependencyTermBindingSource
        Me.gridNecTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridNecTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridNecTerms.ExtendLastCol = True
        Me.gridNecTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNecTerms.Location = New System.Drawing.Point(6, 19)
        Me.gridNecTerms.Name = "gridNecTerms"
        Me.gridNecTerms.Rows.Count = 1
        Me.gridNecTerms.Rows.DefaultSize = 19
        Me.gridNecTerms.ShowCellLabels = True
        Me.gridNecTerms.Size = New System.Drawing.Size(1059, 225)
        Me.gridNecTerms.StyleInfo = resources.GetString("gridNecTerms.StyleInfo")
        Me.gridNecTerms.TabIndex = 0
        Me.gridNecTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsNecDepTerms
        '
        Me.cmsNecDepTerms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddNecDepTerm, Me.cmsItemDelNecDepTerms, Me.cmsItemCopyNecTerm, Me.ToolStripSeparator7, Me.cmsItemNecDepTermCopyWithHead, Me.cmsItemNecDepTermCopyWithoutHead, Me.ToolStripSeparator3, Me.cmsItemEditNecDepTermElems, Me.cmsItemNecTermShowAllMsgs})
        Me.cmsNecDepTerms.Name = "cmsUserDefCons"
        Me.cmsNecDepTerms.Size = New System.Drawing.Size(264, 170)
        '
        'cmsItemAddNecDepTerm
        '
        Me.cmsItemAddNecDepTerm.Name = "cmsItemAddNecDepTerm"
        Me.cmsItemAddNecDepTerm.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddNecDepTerm.Text = "Add Term"
        '
        'cmsItemDelNecDepTerms
        '
        Me.cmsItemDelNecDepTerms.Image = CType(resources.GetObject("cmsItemDelNecDepTerms.Image"), System.Drawing.Image)
        Me.cmsItemDelNecDepTerms.Name = "cmsItemDelNecDepTerms"
        Me.cmsItemDelNecDepTerms.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelNecDepTerms.Text = "Delete Term"
        '
        'cmsItemCopyNecTerm
        '
        Me.cmsItemCopyNecTerm.Name = "cmsItemCopyNecTerm"
        Me.cmsItemCopyNecTerm.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyNecTerm.Text = "Copy Term"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemNecDepTermCopyWithHead
        '
        Me.cmsItemNecDepTermCopyWithHead.Name = "cmsItemNecDepTermCopyWithHead"
        Me.cmsItemNecDepTermCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecDepTermCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemNecDepTermCopyWithoutHead
        '
        Me.cmsItemNecDepTermCopyWithoutHead.Name = "cmsItemNecDepTermCopyWithoutHead"
        Me.cmsItemNecDepTermCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemNecDepTermCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecDepTermCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditNecDepTermElems
        '
        Me.cmsItemEditNecDepTermElems.Name = "cmsItemEditNecDepTermElems"
        Me.cmsItemEditNecDepTermElems.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditNecDepTermElems.Text = "Edit Term Elements"
        '
        'cmsItemNecTermShowAllMsgs
        '
        Me.cmsItemNecTermShowAllMsgs.Name = "cmsItemNecTermShowAllMsgs"
        Me.cmsItemNecTermShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemNecTermShowAllMsgs.Text = "Show All Messages"
        '
        'DependencyTermBindingSource
        '
        Me.DependencyTermBindingSource.DataSource = GetType(DRANONO.SuboptionDependencyTerm)
        '
        'btnDelNecDepTerms
        '
        Me.btnDelNecDepTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelNecDepTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelNecDepTerms.Location = New System.Drawing.Point(958, 250)
        Me.btnDelNecDepTerms.Name = "btnDelNecDepTerms"
        Me.btnDelNecDepTerms.Size = New System.Drawing.Size(56, 23)
        Me.btnDelNecDepTerms.TabIndex = 7
        Me.btnDelNecDepTerms.Text = "Delete"
        Me.btnDelNecDepTerms.UseVisualStyleBackColor = True
        '
        'btnAddNewNecDepTerm
        '
        Me.btnAddNewNecDepTerm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewNecDepTerm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewNecDepTerm.Location = New System.Drawing.Point(1020, 250)
        Me.btnAddNewNecDepTerm.Name = "btnAddNewNecDepTerm"
        Me.btnAddNewNecDepTerm.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewNecDepTerm.TabIndex = 8
        Me.btnAddNewNecDepTerm.Text = "Add"
        Me.btnAddNewNecDepTerm.UseVisualStyleBackColor = True
        '
        'tpObviate
        '
        Me.tpObviate.BackColor = System.Drawing.Color.Transparent
        Me.tpObviate.Controls.Add(Me.SplitContainer2)
        Me.tpObviate.Location = New System.Drawing.Point(4, 22)
        Me.tpObviate.Name = "tpObviate"
        Me.tpObviate.Padding = New System.Windows.Forms.Padding(3)
        Me.tpObviate.Size = New System.Drawing.Size(1080, 596)
        Me.tpObviate.TabIndex = 1
        Me.tpObviate.Text = "Obviation"
        Me.tpObviate.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.gbObvDeps)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.gbObvDepTerms)
        Me.SplitContainer2.Size = New System.Drawing.Size(1060, 625)
        Me.SplitContainer2.SplitterDistance = 324
        Me.SplitContainer2.TabIndex = 3
        '
        'gbObvDeps
        '
        Me.gbObvDeps.Controls.Add(Me.btnViewObvDesc)
        Me.gbObvDeps.Controls.Add(Me.gridObvSuboptDep)
        Me.gbObvDeps.Controls.Add(Me.btnDelObvDeps)
        Me.gbObvDeps.Controls.Add(Me.btnAddNewObvDep)
        Me.gbObvDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbObvDeps.ForeColor = System.Drawing.Color.Black
        Me.gbObvDeps.Location = New System.Drawing.Point(0, 0)
        Me.gbObvDeps.Name = "gbObvDeps"
        Me.gbObvDeps.Size = New System.Drawing.Size(1060, 324)
        Me.gbObvDeps.TabIndex = 7
        Me.gbObvDeps.TabStop = False
        Me.gbObvDeps.Text = "Dependencies"
        '
        'btnViewObvDesc
        '
        Me.btnViewObvDesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewObvDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewObvDesc.Location = New System.Drawing.Point(818, 295)
        Me.btnViewObvDesc.Name = "btnViewObvDesc"
        Me.btnViewObvDesc.Size = New System.Drawing.Size(123, 23)
        Me.btnViewObvDesc.TabIndex = 9
        Me.btnViewObvDesc.Text = "View Description"
        Me.btnViewObvDesc.UseVisualStyleBackColor = True
        '
        'gridObvSuboptDep
        '
        Me.gridObvSuboptDep.AllowDelete = True
        Me.gridObvSuboptDep.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridObvSuboptDep.AllowFiltering = True
        Me.gridObvSuboptDep.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridObvSuboptDep.AutoClipboard = True
        Me.gridObvSuboptDep.AutoGenerateColumns = False
        Me.gridObvSuboptDep.ColumnInfo = resources.GetString("gridObvSuboptDep.ColumnInfo")
        Me.gridObvSuboptDep.ContextMenuStrip = Me.cmsObvDeps
        Me.gridObvSuboptDep.DataSource = Me.ModelSuboptionDependencyBindingSource
        Me.gridObvSuboptDep.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridObvSuboptDep.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridObvSuboptDep.ExtendLastCol = True
        Me.gridObvSuboptDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridObvSuboptDep.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridObvSuboptDep.Location = New System.Drawing.Point(6, 19)
        Me.gridObvSuboptDep.Name = "gridObvSuboptDep"
        Me.gridObvSuboptDep.Rows.Count = 1
        Me.gridObvSuboptDep.Rows.DefaultSize = 19
        Me.gridObvSuboptDep.ShowCellLabels = True
        Me.gridObvSuboptDep.Size = New System.Drawing.Size(1048, 270)
        Me.gridObvSuboptDep.StyleInfo = resources.GetString("gridObvSuboptDep.StyleInfo")
        Me.gridObvSuboptDep.TabIndex = 0
        Me.gridObvSuboptDep.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsObvDeps
        '
        Me.cmsObvDeps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddObvDep, Me.cmsItemDelObvDep, Me.cmsItemCopyObvDep, Me.ToolStripSeparator6, Me.cmsItemObvDepCopyWithHead, Me.cmsItemObvDepCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemEditObvSrcSubopt, Me.ToolStripMenuItem4, Me.cmsItemViewObvDepDesc, Me.cmsItemObvDepShowAllMsgs})
        Me.cmsObvDeps.Name = "cmsUserDefCons"
        Me.cmsObvDeps.Size = New System.Drawing.Size(264, 198)
        '
        'cmsItemAddObvDep
        '
        Me.cmsItemAddObvDep.Name = "cmsItemAddObvDep"
        Me.cmsItemAddObvDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddObvDep.Text = "Add Dependency"
        '
        'cmsItemDelObvDep
        '
        Me.cmsItemDelObvDep.Image = CType(resources.GetObject("cmsItemDelObvDep.Image"), System.Drawing.Image)
        Me.cmsItemDelObvDep.Name = "cmsItemDelObvDep"
        Me.cmsItemDelObvDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelObvDep.Text = "Delete Dependency"
        '
        'cmsItemCopyObvDep
        '
        Me.cmsItemCopyObvDep.Name = "cmsItemCopyObvDep"
        Me.cmsItemCopyObvDep.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyObvDep.Text = "Copy Dependency"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemObvDepCopyWithHead
        '
        Me.cmsItemObvDepCopyWithHead.Name = "cmsItemObvDepCopyWithHead"
        Me.cmsItemObvDepCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvDepCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemObvDepCopyWithoutHead
        '
        Me.cmsItemObvDepCopyWithoutHead.Name = "cmsItemObvDepCopyWithoutHead"
        Me.cmsItemObvDepCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemObvDepCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvDepCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditObvSrcSubopt
        '
        Me.cmsItemEditObvSrcSubopt.Name = "cmsItemEditObvSrcSubopt"
        Me.cmsItemEditObvSrcSubopt.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditObvSrcSubopt.Text = "Edit Target Suboption"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemViewObvDepDesc
        '
        Me.cmsItemViewObvDepDesc.Name = "cmsItemViewObvDepDesc"
        Me.cmsItemViewObvDepDesc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemViewObvDepDesc.Text = "View Description"
        '
        'cmsItemObvDepShowAllMsgs
        '
        Me.cmsItemObvDepShowAllMsgs.Name = "cmsItemObvDepShowAllMsgs"
        Me.cmsItemObvDepShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvDepShowAllMsgs.Text = "Show All Messages"
        '
        'btnDelObvDeps
        '
        Me.btnDelObvDeps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelObvDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelObvDeps.Location = New System.Drawing.Point(947, 295)
        Me.btnDelObvDeps.Name = "btnDelObvDeps"
        Me.btnDelObvDeps.Size = New System.Drawing.Size(56, 23)
        Me.btnDelObvDeps.TabIndex = 5
        Me.btnDelObvDeps.Text = "Delete"
        Me.btnDelObvDeps.UseVisualStyleBackColor = True
        '
        'btnAddNewObvDep
        '
        Me.btnAddNewObvDep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewObvDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewObvDep.Location = New System.Drawing.Point(1009, 295)
        Me.btnAddNewObvDep.Name = "btnAddNewObvDep"
        Me.btnAddNewObvDep.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewObvDep.TabIndex = 6
        Me.btnAddNewObvDep.Text = "Add"
        Me.btnAddNewObvDep.UseVisualStyleBackColor = True
        '
        'gbObvDepTerms
        '
        Me.gbObvDepTerms.Controls.Add(Me.gridObvTerms)
        Me.gbObvDepTerms.Controls.Add(Me.btnDelObvDepTerms)
        Me.gbObvDepTerms.Controls.Add(Me.btnAddNewObvDepTerm)
        Me.gbObvDepTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbObvDepTerms.EmptyString = "Terms"
        Me.gbObvDepTerms.ForeColor = System.Drawing.Color.Black
        Me.gbObvDepTerms.Location = New System.Drawing.Point(0, 0)
        Me.gbObvDepTerms.Name = "gbObvDepTerms"
        Me.gbObvDepTerms.Size = New System.Drawing.Size(1060, 297)
        Me.gbObvDepTerms.StringIdentified = Nothing
        Me.gbObvDepTerms.TabIndex = 9
        Me.gbObvDepTerms.TabStop = False
        Me.gbObvDepTerms.TemplateString = "Terms of ""%s"""
        Me.gbObvDepTerms.Text = "Terms"
        '
        'gridObvTerms
        '
        Me.gridObvTerms.AllowDelete = True
        Me.gridObvTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridObvTerms.AllowFiltering = True
        Me.gridObvTerms.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.gridObvTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridObvTerms.AutoGenerateColumns = False
        Me.gridObvTerms.ColumnInfo = resources.GetString("gridObvTerms.ColumnInfo")
        Me.gridObvTerms.ContextMenuStrip = Me.cmsObvDepTerms
        Me.gridObvTerms.DataSource = Me.DependencyTermBindingSource
        Me.gridObvTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridObvTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridObvTerms.ExtendLastCol = True
        Me.gridObvTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridObvTerms.Location = New System.Drawing.Point(6, 19)
        Me.gridObvTerms.Name = "gridObvTerms"
        Me.gridObvTerms.Rows.Count = 1
        Me.gridObvTerms.Rows.DefaultSize = 19
        Me.gridObvTerms.ShowCellLabels = True
        Me.gridObvTerms.Size = New System.Drawing.Size(1048, 243)
        Me.gridObvTerms.StyleInfo = resources.GetString("gridObvTerms.StyleInfo")
        Me.gridObvTerms.TabIndex = 0
        Me.gridObvTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsObvDepTerms
        '
        Me.cmsObvDepTerms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddObvDepTerm, Me.cmsItemDelObvDepTerms, Me.cmsItemCopyObvTerm, Me.ToolStripSeparator8, Me.cmsItemObvDepTermCopyWithHead, Me.cmsItemObvDepTermCopyWithoutHead, Me.ToolStripSeparator4, Me.cmsItemEditObvDepTermElems, Me.cmsItemObvTermShowAllMsgs})
        Me.cmsObvDepTerms.Name = "cmsUserDefCons"
        Me.cmsObvDepTerms.Size = New System.Drawing.Size(264, 170)
        '
        'cmsItemAddObvDepTerm
        '
        Me.cmsItemAddObvDepTerm.Name = "cmsItemAddObvDepTerm"
        Me.cmsItemAddObvDepTerm.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddObvDepTerm.Text = "Add Term"
        '
        'cmsItemDelObvDepTerms
        '
        Me.cmsItemDelObvDepTerms.Image = CType(resources.GetObject("cmsItemDelObvDepTerms.Image"), System.Drawing.Image)
        Me.cmsItemDelObvDepTerms.Name = "cmsItemDelObvDepTerms"
        Me.cmsItemDelObvDepTerms.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelObvDepTerms.Text = "Delete Term"
        '
        'cmsItemCopyObvTerm
        '
        Me.cmsItemCopyObvTerm.Name = "cmsItemCopyObvTerm"
        Me.cmsItemCopyObvTerm.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyObvTerm.Text = "Copy Term"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemObvDepTermCopyWithHead
        '
        Me.cmsItemObvDepTermCopyWithHead.Name = "cmsItemObvDepTermCopyWithHead"
        Me.cmsItemObvDepTermCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvDepTermCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemObvDepTermCopyWithoutHead
        '
        Me.cmsItemObvDepTermCopyWithoutHead.Name = "cmsItemObvDepTermCopyWithoutHead"
        Me.cmsItemObvDepTermCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemObvDepTermCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvDepTermCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemEditObvDepTermElems
        '
        Me.cmsItemEditObvDepTermElems.Name = "cmsItemEditObvDepTermElems"
        Me.cmsItemEditObvDepTermElems.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemEditObvDepTermElems.Text = "Edit Term Elements"
        '
        'cmsItemObvTermShowAllMsgs
        '
        Me.cmsItemObvTermShowAllMsgs.Name = "cmsItemObvTermShowAllMsgs"
        Me.cmsItemObvTermShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemObvTermShowAllMsgs.Text = "Show All Messages"
        '
        'btnDelObvDepTerms
        '
        Me.btnDelObvDepTerms.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelObvDepTerms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelObvDepTerms.Location = New System.Drawing.Point(947, 268)
        Me.btnDelObvDepTerms.Name = "btnDelObvDepTerms"
        Me.btnDelObvDepTerms.Size = New System.Drawing.Size(56, 23)
        Me.btnDelObvDepTerms.TabIndex = 7
        Me.btnDelObvDepTerms.Text = "Delete"
        Me.btnDelObvDepTerms.UseVisualStyleBackColor = True
        '
        'btnAddNewObvDepTerm
        '
        Me.btnAddNewObvDepTerm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewObvDepTerm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNewObvDepTerm.Location = New System.Drawing.Point(1009, 268)
        Me.btnAddNewObvDepTerm.Name = "btnAddNewObvDepTerm"
        Me.btnAddNewObvDepTerm.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewObvDepTerm.TabIndex = 8
        Me.btnAddNewObvDepTerm.Text = "Add"
        Me.btnAddNewObvDepTerm.UseVisualStyleBackColor = True
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(12, 12)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'tss1
        '
        Me.tss1.Name = "tss1"
        Me.tss1.Size = New System.Drawing.Size(256, 6)
        '
        'tss2
        '
        Me.tss2.Name = "tss2"
        Me.tss2.Size = New System.Drawing.Size(256, 6)
        '
        'frmEditSOSSuboptionDependencies
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1088, 722)
        Me.Controls.Add(Me.tcMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmEditSOSSuboptionDependencies"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Suboption Dependencies"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.tcMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tcMain.ResumeLayout(False)
        Me.tpNecessitate.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbNecDeps.ResumeLayout(False)
        CType(Me.gridNecSuboptDep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsNecDeps.ResumeLayout(False)
        CType(Me.ModelSuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbNecDepTerms.ResumeLayout(False)
        CType(Me.gridNecTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsNecDepTerms.ResumeLayout(False)
        CType(Me.DependencyTermBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpObviate.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.gbObvDeps.ResumeLayout(False)
        CType(Me.gridObvSuboptDep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsObvDeps.ResumeLayout(False)
        Me.gbObvDepTerms.ResumeLayout(False)
        CType(Me.gridObvTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsObvDepTerms.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
