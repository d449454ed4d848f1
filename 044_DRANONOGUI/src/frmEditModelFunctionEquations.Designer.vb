Partial Class frmEditModelFunctionEquations
    Inherits GUI.TMOModelForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditModelFunctionEquations))
        Me.ParallelCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ModelFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddNewModFunc = New System.Windows.Forms.Button()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.gbFuncs = New Common.CustomControls.ImageGroupBox()
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.gridFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsFuncs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyFunc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemFuncCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemFuncCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemVisMOPEffects = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemFuncShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtNum2Add = New System.Windows.Forms.TextBox()
        Me.gbCutsets = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.tcCutsets = New System.Windows.Forms.TabControl()
        Me.tpSimpleTerms = New System.Windows.Forms.TabPage()
        Me.tcSimpleTerms = New System.Windows.Forms.TabControl()
        Me.tpCurrSimple = New System.Windows.Forms.TabPage()
        Me.btnDelCurrSimples = New System.Windows.Forms.Button()
        Me.btnCreateCurrSimpleFromSel = New System.Windows.Forms.Button()
        Me.btnAddCurrSimple = New System.Windows.Forms.Button()
        Me.gridCurrSimpleTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCurrSimple = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddCurrSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelCurrSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyCurrSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrSimpCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCurrSimpCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCreateCurrSimpleFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrSimpleShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimpleCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpPotSimple = New System.Windows.Forms.TabPage()
        Me.btnDelPotSimples = New System.Windows.Forms.Button()
        Me.btnCreatePotSimpleFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotSimple = New System.Windows.Forms.Button()
        Me.gridPotSimpleTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPotSimple = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddPotSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelPotSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyPotSimple = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPotSimpCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPotSimpCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCreatePotSimpleFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPotSimpleShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.tpParallelTerms = New System.Windows.Forms.TabPage()
        Me.tcParTerms = New System.Windows.Forms.TabControl()
        Me.tpCurrParallel = New System.Windows.Forms.TabPage()
        Me.btnDelCurrPars = New System.Windows.Forms.Button()
        Me.btnCreateCurrParFromSel = New System.Windows.Forms.Button()
        Me.btnAddCurrParallel = New System.Windows.Forms.Button()
        Me.gridCurrParTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCurrPar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddCurrPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelCurrPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyCurrPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrParCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCurrParCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCreateCurrParFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrParShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpPotParallel = New System.Windows.Forms.TabPage()
        Me.btnDelPotPars = New System.Windows.Forms.Button()
        Me.btnCreatePotParFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotParallel = New System.Windows.Forms.Button()
        Me.gridPotParTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPotPar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddPotPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelPotPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyPotPar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPotParCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPotParCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCreatePotParFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPotParShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpMofNTerms = New System.Windows.Forms.TabPage()
        Me.tcMofNTerms = New System.Windows.Forms.TabControl()
        Me.tpCurrMofN = New System.Windows.Forms.TabPage()
        Me.btnDelCurrMofNs = New System.Windows.Forms.Button()
        Me.btnCreateCurrMofNFromSel = New System.Windows.Forms.Button()
        Me.btnAddCurrMofN = New System.Windows.Forms.Button()
        Me.gridCurrMofNTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCurrMofN = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddCurrMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelCurrMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyCurrMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrMofNCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCurrMofNCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCreateCurrMofNFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCurrMofNShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.MofNCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpPotMofN = New System.Windows.Forms.TabPage()
        Me.btnDelPotMofNs = New System.Windows.Forms.Button()
        Me.btnCreatePotMofNFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotMofN = New System.Windows.Forms.Button()
        Me.gridPotMofNTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPotMofN = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemAddPotMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemDelPotMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyPotMofN = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPotMofNCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemPotMofNCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemCreatePotMofNFromSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemPotMofNShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbComps = New Common.CustomControls.ImageGroupBox()
        Me.gridComps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelComponentBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tsmi5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmi6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.ParallelCutsetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.gbFuncs.SuspendLayout()
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFuncs.SuspendLayout()
        Me.gbCutsets.SuspendLayout()
        Me.tcCutsets.SuspendLayout()
        Me.tpSimpleTerms.SuspendLayout()
        Me.tcSimpleTerms.SuspendLayout()
        Me.tpCurrSimple.SuspendLayout()
        CType(Me.gridCurrSimpleTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCurrSimple.SuspendLayout()
        CType(Me.SimpleCutsetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPotSimple.SuspendLayout()
        CType(Me.gridPotSimpleTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPotSimple.SuspendLayout()
        Me.tpParallelTerms.SuspendLayout()
        Me.tcParTerms.SuspendLayout()
        Me.tpCurrParallel.SuspendLayout()
        CType(Me.gridCurrParTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCurrPar.SuspendLayout()
        Me.tpPotParallel.SuspendLayout()
        CType(Me.gridPotParTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPotPar.SuspendLayout()
        Me.tpMofNTerms.SuspendLayout()
        Me.tcMofNTerms.SuspendLayout()
        Me.tpCurrMofN.SuspendLayout()
        CType(Me.gridCurrMofNTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCurrMofN.SuspendLayout()
        CType(Me.MofNCutsetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPotMofN.SuspendLayout()
        CType(Me.gridPotMofNTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPotMofN.SuspendLayout()
        Me.gbComps.SuspendLayout()
        CType(Me.gridComps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelComponentBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 597)
        Me.panFormBtns.Size = New System.Drawing.Size(1012, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 626)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 626)
        Me.tspBottom.Size = New System.Drawing.Size(1012, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1012, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 626)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1012, 49)
        '
        'ParallelCutsetBindingSource
        '
        Me.ParallelCutsetBindingSource.DataSource = GetType(Global.DRANONO.ParallelCutset)
        '
        'ModelFunctionBindingSource
        '
        Me.ModelFunctionBindingSource.DataSource = GetType(Global.DRANONO.ModelFunction)
        '
        'btnAddNewModFunc
        '
        Me.btnAddNewModFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewModFunc.Location = New System.Drawing.Point(620, 144)
        Me.btnAddNewModFunc.Name = "btnAddNewModFunc"
        Me.btnAddNewModFunc.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewModFunc.TabIndex = 4
        Me.btnAddNewModFunc.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddNewModFunc, "Add new functions to the list")
        Me.btnAddNewModFunc.UseVisualStyleBackColor = True
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.gbComps)
        Me.splitMain.Size = New System.Drawing.Size(1012, 548)
        Me.splitMain.SplitterDistance = 680
        Me.splitMain.TabIndex = 3
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.gbFuncs)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.gbCutsets)
        Me.SplitContainer2.Size = New System.Drawing.Size(677, 542)
        Me.SplitContainer2.SplitterDistance = 181
        Me.SplitContainer2.TabIndex = 14
        '
        'gbFuncs
        '
        Me.gbFuncs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbFuncs.Controls.Add(Me.btnDelFuncs)
        Me.gbFuncs.Controls.Add(Me.gridFuncs)
        Me.gbFuncs.Controls.Add(Me.btnAddNewModFunc)
        Me.gbFuncs.Controls.Add(Me.txtNum2Add)
        Me.gbFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbFuncs.ForeColor = System.Drawing.Color.Black
        Me.gbFuncs.Image = Nothing
        Me.gbFuncs.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopLeft
        Me.gbFuncs.ImageIndex = -1
        Me.gbFuncs.ImageList = Nothing
        Me.gbFuncs.Location = New System.Drawing.Point(3, 5)
        Me.gbFuncs.Name = "gbFuncs"
        Me.gbFuncs.Size = New System.Drawing.Size(671, 173)
        Me.gbFuncs.TabIndex = 13
        Me.gbFuncs.TabStop = False
        Me.gbFuncs.Text = "Functions"
        '
        'btnDelFuncs
        '
        Me.btnDelFuncs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFuncs.Location = New System.Drawing.Point(512, 144)
        Me.btnDelFuncs.Name = "btnDelFuncs"
        Me.btnDelFuncs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelFuncs.TabIndex = 2
        Me.btnDelFuncs.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelFuncs, "Delete currently selected function(s)")
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'gridFuncs
        '
        Me.gridFuncs.AllowDelete = True
        Me.gridFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridFuncs.AllowFiltering = True
        Me.gridFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridFuncs.AutoClipboard = True
        Me.gridFuncs.AutoGenerateColumns = False
        Me.gridFuncs.ColumnInfo = "3,1,1,0,0,85,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:184;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;Tex" &
    "tAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Notes"";Caption:""Notes"";Style:""ComboList:""""..."""";"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridFuncs.ContextMenuStrip = Me.cmsFuncs
        Me.gridFuncs.DataSource = Me.ModelFunctionBindingSource
        Me.gridFuncs.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridFuncs.ExtendLastCol = True
        Me.gridFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridFuncs.Location = New System.Drawing.Point(6, 19)
        Me.gridFuncs.Name = "gridFuncs"
        Me.gridFuncs.Rows.Count = 1
        Me.gridFuncs.Rows.DefaultSize = 17
        Me.gridFuncs.ShowCellLabels = True
        Me.gridFuncs.Size = New System.Drawing.Size(659, 119)
        Me.gridFuncs.StyleInfo = resources.GetString("gridFuncs.StyleInfo")
        Me.gridFuncs.TabIndex = 1
        Me.gridFuncs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsFuncs
        '
        Me.cmsFuncs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddFunc, Me.cmsItemDelFunc, Me.cmsItemCopyFunc, Me.ToolStripSeparator9, Me.cmsItemFuncCopyWithHead, Me.cmsItemFuncCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemVisMOPEffects, Me.ToolStripMenuItem8, Me.cmsItemFuncShowAllMsgs})
        Me.cmsFuncs.Name = "cmsFuncs"
        Me.cmsFuncs.Size = New System.Drawing.Size(264, 176)
        '
        'cmsItemAddFunc
        '
        Me.cmsItemAddFunc.Name = "cmsItemAddFunc"
        Me.cmsItemAddFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddFunc.Text = "Add Function"
        '
        'cmsItemDelFunc
        '
        Me.cmsItemDelFunc.Image = CType(resources.GetObject("cmsItemDelFunc.Image"), System.Drawing.Image)
        Me.cmsItemDelFunc.Name = "cmsItemDelFunc"
        Me.cmsItemDelFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelFunc.Text = "Delete Function"
        '
        'cmsItemCopyFunc
        '
        Me.cmsItemCopyFunc.Name = "cmsItemCopyFunc"
        Me.cmsItemCopyFunc.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyFunc.Text = "Copy Function"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemFuncCopyWithHead
        '
        Me.cmsItemFuncCopyWithHead.Name = "cmsItemFuncCopyWithHead"
        Me.cmsItemFuncCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemFuncCopyWithoutHead
        '
        Me.cmsItemFuncCopyWithoutHead.Name = "cmsItemFuncCopyWithoutHead"
        Me.cmsItemFuncCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemFuncCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemVisMOPEffects
        '
        Me.cmsItemVisMOPEffects.Image = CType(resources.GetObject("cmsItemVisMOPEffects.Image"), System.Drawing.Image)
        Me.cmsItemVisMOPEffects.Name = "cmsItemVisMOPEffects"
        Me.cmsItemVisMOPEffects.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemVisMOPEffects.Text = "Visualize All Effects"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemFuncShowAllMsgs
        '
        Me.cmsItemFuncShowAllMsgs.Name = "cmsItemFuncShowAllMsgs"
        Me.cmsItemFuncShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemFuncShowAllMsgs.Text = "Show All Messages"
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(574, 146)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 3
        Me.toolTip.SetToolTip(Me.txtNum2Add, "Enter the number of functions to add")
        '
        'gbCutsets
        '
        Me.gbCutsets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbCutsets.Controls.Add(Me.tcCutsets)
        Me.gbCutsets.EmptyString = "Equation Terms"
        Me.gbCutsets.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCutsets.ForeColor = System.Drawing.Color.Black
        Me.gbCutsets.Location = New System.Drawing.Point(3, 4)
        Me.gbCutsets.Name = "gbCutsets"
        Me.gbCutsets.Size = New System.Drawing.Size(671, 353)
        Me.gbCutsets.StringIdentified = Nothing
        Me.gbCutsets.TabIndex = 0
        Me.gbCutsets.TabStop = False
        Me.gbCutsets.TemplateString = "Equation Terms of ""%s"""
        Me.gbCutsets.Text = "Equation Terms"
        '
        'tcCutsets
        '
        Me.tcCutsets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcCutsets.Controls.Add(Me.tpSimpleTerms)
        Me.tcCutsets.Controls.Add(Me.tpParallelTerms)
        Me.tcCutsets.Controls.Add(Me.tpMofNTerms)
        Me.tcCutsets.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tcCutsets.ImageList = Me.ilErrors
        Me.tcCutsets.Location = New System.Drawing.Point(6, 19)
        Me.tcCutsets.Name = "tcCutsets"
        Me.tcCutsets.SelectedIndex = 0
        Me.tcCutsets.Size = New System.Drawing.Size(659, 328)
        Me.tcCutsets.TabIndex = 0
        '
        'tpSimpleTerms
        '
        Me.tpSimpleTerms.BackColor = System.Drawing.Color.Transparent
        Me.tpSimpleTerms.Controls.Add(Me.tcSimpleTerms)
        Me.tpSimpleTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpSimpleTerms.Name = "tpSimpleTerms"
        Me.tpSimpleTerms.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSimpleTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpSimpleTerms.TabIndex = 0
        Me.tpSimpleTerms.Text = "Simple Terms"
        Me.tpSimpleTerms.UseVisualStyleBackColor = True
        '
        'tcSimpleTerms
        '
        Me.tcSimpleTerms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcSimpleTerms.Controls.Add(Me.tpCurrSimple)
        Me.tcSimpleTerms.Controls.Add(Me.tpPotSimple)
        Me.tcSimpleTerms.ImageList = Me.ilErrors
        Me.tcSimpleTerms.Location = New System.Drawing.Point(0, 0)
        Me.tcSimpleTerms.Name = "tcSimpleTerms"
        Me.tcSimpleTerms.SelectedIndex = 0
        Me.tcSimpleTerms.Size = New System.Drawing.Size(651, 302)
        Me.tcSimpleTerms.TabIndex = 16
        '
        'tpCurrSimple
        '
        Me.tpCurrSimple.BackColor = System.Drawing.Color.Transparent
        Me.tpCurrSimple.Controls.Add(Me.btnDelCurrSimples)
        Me.tpCurrSimple.Controls.Add(Me.btnCreateCurrSimpleFromSel)
        Me.tpCurrSimple.Controls.Add(Me.btnAddCurrSimple)
        Me.tpCurrSimple.Controls.Add(Me.gridCurrSimpleTerms)
        Me.tpCurrSimple.Location = New System.Drawing.Point(4, 22)
        Me.tpCurrSimple.Name = "tpCurrSimple"
        Me.tpCurrSimple.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCurrSimple.Size = New System.Drawing.Size(643, 276)
        Me.tpCurrSimple.TabIndex = 0
        Me.tpCurrSimple.Text = "Current"
        Me.tpCurrSimple.UseVisualStyleBackColor = True
        '
        'btnDelCurrSimples
        '
        Me.btnDelCurrSimples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrSimples.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrSimples.Location = New System.Drawing.Point(534, 250)
        Me.btnDelCurrSimples.Name = "btnDelCurrSimples"
        Me.btnDelCurrSimples.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrSimples.TabIndex = 21
        Me.btnDelCurrSimples.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelCurrSimples, "Delete currently selected cutset(s)")
        Me.btnDelCurrSimples.UseVisualStyleBackColor = True
        '
        'btnCreateCurrSimpleFromSel
        '
        Me.btnCreateCurrSimpleFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrSimpleFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrSimpleFromSel.Location = New System.Drawing.Point(378, 250)
        Me.btnCreateCurrSimpleFromSel.Name = "btnCreateCurrSimpleFromSel"
        Me.btnCreateCurrSimpleFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrSimpleFromSel.TabIndex = 20
        Me.btnCreateCurrSimpleFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrSimpleFromSel, "Creates a new current simple term for every selected (not checked) component.")
        Me.btnCreateCurrSimpleFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrSimple
        '
        Me.btnAddCurrSimple.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrSimple.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrSimple.Location = New System.Drawing.Point(596, 250)
        Me.btnAddCurrSimple.Name = "btnAddCurrSimple"
        Me.btnAddCurrSimple.Size = New System.Drawing.Size(45, 23)
        Me.btnAddCurrSimple.TabIndex = 17
        Me.btnAddCurrSimple.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddCurrSimple, "Adds a new empty current simple term.")
        Me.btnAddCurrSimple.UseVisualStyleBackColor = True
        '
        'gridCurrSimpleTerms
        '
        Me.gridCurrSimpleTerms.AllowDelete = True
        Me.gridCurrSimpleTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridCurrSimpleTerms.AllowFiltering = True
        Me.gridCurrSimpleTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrSimpleTerms.AutoClipboard = True
        Me.gridCurrSimpleTerms.AutoGenerateColumns = False
        Me.gridCurrSimpleTerms.ColumnInfo = resources.GetString("gridCurrSimpleTerms.ColumnInfo")
        Me.gridCurrSimpleTerms.ContextMenuStrip = Me.cmsCurrSimple
        Me.gridCurrSimpleTerms.DataSource = Me.SimpleCutsetBindingSource
        Me.gridCurrSimpleTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridCurrSimpleTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridCurrSimpleTerms.ExtendLastCol = True
        Me.gridCurrSimpleTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCurrSimpleTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridCurrSimpleTerms.Name = "gridCurrSimpleTerms"
        Me.gridCurrSimpleTerms.Rows.Count = 1
        Me.gridCurrSimpleTerms.Rows.DefaultSize = 17
        Me.gridCurrSimpleTerms.ShowCellLabels = True
        Me.gridCurrSimpleTerms.Size = New System.Drawing.Size(643, 246)
        Me.gridCurrSimpleTerms.StyleInfo = resources.GetString("gridCurrSimpleTerms.StyleInfo")
        Me.gridCurrSimpleTerms.TabIndex = 1
        Me.gridCurrSimpleTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsCurrSimple
        '
        Me.cmsCurrSimple.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddCurrSimple, Me.cmsItemDelCurrSimple, Me.cmsItemCopyCurrSimple, Me.ToolStripSeparator3, Me.cmsItemCurrSimpCopyWithHead, Me.cmsItemCurrSimpCopyWithoutHead, Me.ToolStripMenuItem2, Me.cmsItemCreateCurrSimpleFromSel, Me.ToolStripMenuItem9, Me.cmsItemCurrSimpleShowAllMsgs})
        Me.cmsCurrSimple.Name = "cmsFuncs"
        Me.cmsCurrSimple.Size = New System.Drawing.Size(264, 176)
        '
        'cmsItemAddCurrSimple
        '
        Me.cmsItemAddCurrSimple.Name = "cmsItemAddCurrSimple"
        Me.cmsItemAddCurrSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddCurrSimple.Text = "Add Cutset"
        '
        'cmsItemDelCurrSimple
        '
        Me.cmsItemDelCurrSimple.Image = CType(resources.GetObject("cmsItemDelCurrSimple.Image"), System.Drawing.Image)
        Me.cmsItemDelCurrSimple.Name = "cmsItemDelCurrSimple"
        Me.cmsItemDelCurrSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelCurrSimple.Text = "Delete Cutset"
        '
        'cmsItemCopyCurrSimple
        '
        Me.cmsItemCopyCurrSimple.Name = "cmsItemCopyCurrSimple"
        Me.cmsItemCopyCurrSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyCurrSimple.Text = "Copy Cutset"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrSimpCopyWithHead
        '
        Me.cmsItemCurrSimpCopyWithHead.Name = "cmsItemCurrSimpCopyWithHead"
        Me.cmsItemCurrSimpCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrSimpCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCurrSimpCopyWithoutHead
        '
        Me.cmsItemCurrSimpCopyWithoutHead.Name = "cmsItemCurrSimpCopyWithoutHead"
        Me.cmsItemCurrSimpCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCurrSimpCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrSimpCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCreateCurrSimpleFromSel
        '
        Me.cmsItemCreateCurrSimpleFromSel.Name = "cmsItemCreateCurrSimpleFromSel"
        Me.cmsItemCreateCurrSimpleFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreateCurrSimpleFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrSimpleShowAllMsgs
        '
        Me.cmsItemCurrSimpleShowAllMsgs.Name = "cmsItemCurrSimpleShowAllMsgs"
        Me.cmsItemCurrSimpleShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrSimpleShowAllMsgs.Text = "Show All Messages"
        '
        'SimpleCutsetBindingSource
        '
        Me.SimpleCutsetBindingSource.DataSource = GetType(Global.DRANONO.SimpleCutset)
        '
        'tpPotSimple
        '
        Me.tpPotSimple.BackColor = System.Drawing.Color.Transparent
        Me.tpPotSimple.Controls.Add(Me.btnDelPotSimples)
        Me.tpPotSimple.Controls.Add(Me.btnCreatePotSimpleFromSel)
        Me.tpPotSimple.Controls.Add(Me.btnAddPotSimple)
        Me.tpPotSimple.Controls.Add(Me.gridPotSimpleTerms)
        Me.tpPotSimple.Location = New System.Drawing.Point(4, 22)
        Me.tpPotSimple.Name = "tpPotSimple"
        Me.tpPotSimple.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPotSimple.Size = New System.Drawing.Size(643, 276)
        Me.tpPotSimple.TabIndex = 1
        Me.tpPotSimple.Text = "Potential"
        Me.tpPotSimple.UseVisualStyleBackColor = True
        '
        'btnDelPotSimples
        '
        Me.btnDelPotSimples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotSimples.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotSimples.Location = New System.Drawing.Point(530, 250)
        Me.btnDelPotSimples.Name = "btnDelPotSimples"
        Me.btnDelPotSimples.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotSimples.TabIndex = 22
        Me.btnDelPotSimples.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelPotSimples, "Delete currently selected cutset(s)")
        Me.btnDelPotSimples.UseVisualStyleBackColor = True
        '
        'btnCreatePotSimpleFromSel
        '
        Me.btnCreatePotSimpleFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotSimpleFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotSimpleFromSel.Location = New System.Drawing.Point(374, 250)
        Me.btnCreatePotSimpleFromSel.Name = "btnCreatePotSimpleFromSel"
        Me.btnCreatePotSimpleFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotSimpleFromSel.TabIndex = 19
        Me.btnCreatePotSimpleFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotSimpleFromSel, "Creates a new potential simple term for every selected (not checked) component.")
        Me.btnCreatePotSimpleFromSel.UseVisualStyleBackColor = True
        '
        'btnAddPotSimple
        '
        Me.btnAddPotSimple.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPotSimple.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPotSimple.Location = New System.Drawing.Point(592, 250)
        Me.btnAddPotSimple.Name = "btnAddPotSimple"
        Me.btnAddPotSimple.Size = New System.Drawing.Size(45, 23)
        Me.btnAddPotSimple.TabIndex = 17
        Me.btnAddPotSimple.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddPotSimple, "Adds a new empty potential simple term.")
        Me.btnAddPotSimple.UseVisualStyleBackColor = True
        '
        'gridPotSimpleTerms
        '
        Me.gridPotSimpleTerms.AllowDelete = True
        Me.gridPotSimpleTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPotSimpleTerms.AllowFiltering = True
        Me.gridPotSimpleTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotSimpleTerms.AutoClipboard = True
        Me.gridPotSimpleTerms.AutoGenerateColumns = False
        Me.gridPotSimpleTerms.ColumnInfo = resources.GetString("gridPotSimpleTerms.ColumnInfo")
        Me.gridPotSimpleTerms.ContextMenuStrip = Me.cmsPotSimple
        Me.gridPotSimpleTerms.DataSource = Me.SimpleCutsetBindingSource
        Me.gridPotSimpleTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPotSimpleTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPotSimpleTerms.ExtendLastCol = True
        Me.gridPotSimpleTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPotSimpleTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridPotSimpleTerms.Name = "gridPotSimpleTerms"
        Me.gridPotSimpleTerms.Rows.Count = 1
        Me.gridPotSimpleTerms.Rows.DefaultSize = 17
        Me.gridPotSimpleTerms.ShowCellLabels = True
        Me.gridPotSimpleTerms.Size = New System.Drawing.Size(643, 246)
        Me.gridPotSimpleTerms.StyleInfo = resources.GetString("gridPotSimpleTerms.StyleInfo")
        Me.gridPotSimpleTerms.TabIndex = 2
        Me.gridPotSimpleTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPotSimple
        '
        Me.cmsPotSimple.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddPotSimple, Me.cmsItemDelPotSimple, Me.cmsItemCopyPotSimple, Me.ToolStripSeparator4, Me.cmsItemPotSimpCopyWithHead, Me.cmsItemPotSimpCopyWithoutHead, Me.ToolStripMenuItem3, Me.cmsItemCreatePotSimpleFromSel, Me.ToolStripMenuItem10, Me.cmsItemPotSimpleShowAllMsgs})
        Me.cmsPotSimple.Name = "cmsFuncs"
        Me.cmsPotSimple.Size = New System.Drawing.Size(264, 176)
        '
        'cmsItemAddPotSimple
        '
        Me.cmsItemAddPotSimple.Name = "cmsItemAddPotSimple"
        Me.cmsItemAddPotSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddPotSimple.Text = "Add Cutset"
        '
        'cmsItemDelPotSimple
        '
        Me.cmsItemDelPotSimple.Image = CType(resources.GetObject("cmsItemDelPotSimple.Image"), System.Drawing.Image)
        Me.cmsItemDelPotSimple.Name = "cmsItemDelPotSimple"
        Me.cmsItemDelPotSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelPotSimple.Text = "Delete Cutset"
        '
        'cmsItemCopyPotSimple
        '
        Me.cmsItemCopyPotSimple.Name = "cmsItemCopyPotSimple"
        Me.cmsItemCopyPotSimple.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyPotSimple.Text = "Copy Cutset"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPotSimpCopyWithHead
        '
        Me.cmsItemPotSimpCopyWithHead.Name = "cmsItemPotSimpCopyWithHead"
        Me.cmsItemPotSimpCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotSimpCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPotSimpCopyWithoutHead
        '
        Me.cmsItemPotSimpCopyWithoutHead.Name = "cmsItemPotSimpCopyWithoutHead"
        Me.cmsItemPotSimpCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPotSimpCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotSimpCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCreatePotSimpleFromSel
        '
        Me.cmsItemCreatePotSimpleFromSel.Name = "cmsItemCreatePotSimpleFromSel"
        Me.cmsItemCreatePotSimpleFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreatePotSimpleFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPotSimpleShowAllMsgs
        '
        Me.cmsItemPotSimpleShowAllMsgs.Name = "cmsItemPotSimpleShowAllMsgs"
        Me.cmsItemPotSimpleShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotSimpleShowAllMsgs.Text = "Show All Messages"
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(12, 12)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'tpParallelTerms
        '
        Me.tpParallelTerms.BackColor = System.Drawing.Color.Transparent
        Me.tpParallelTerms.Controls.Add(Me.tcParTerms)
        Me.tpParallelTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpParallelTerms.Name = "tpParallelTerms"
        Me.tpParallelTerms.Padding = New System.Windows.Forms.Padding(3)
        Me.tpParallelTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpParallelTerms.TabIndex = 1
        Me.tpParallelTerms.Text = "Parallel Terms"
        Me.tpParallelTerms.UseVisualStyleBackColor = True
        '
        'tcParTerms
        '
        Me.tcParTerms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcParTerms.Controls.Add(Me.tpCurrParallel)
        Me.tcParTerms.Controls.Add(Me.tpPotParallel)
        Me.tcParTerms.ImageList = Me.ilErrors
        Me.tcParTerms.Location = New System.Drawing.Point(0, 0)
        Me.tcParTerms.Name = "tcParTerms"
        Me.tcParTerms.SelectedIndex = 0
        Me.tcParTerms.Size = New System.Drawing.Size(651, 302)
        Me.tcParTerms.TabIndex = 15
        '
        'tpCurrParallel
        '
        Me.tpCurrParallel.BackColor = System.Drawing.Color.Transparent
        Me.tpCurrParallel.Controls.Add(Me.btnDelCurrPars)
        Me.tpCurrParallel.Controls.Add(Me.btnCreateCurrParFromSel)
        Me.tpCurrParallel.Controls.Add(Me.btnAddCurrParallel)
        Me.tpCurrParallel.Controls.Add(Me.gridCurrParTerms)
        Me.tpCurrParallel.Location = New System.Drawing.Point(4, 22)
        Me.tpCurrParallel.Name = "tpCurrParallel"
        Me.tpCurrParallel.Size = New System.Drawing.Size(643, 276)
        Me.tpCurrParallel.TabIndex = 2
        Me.tpCurrParallel.Text = "Current"
        Me.tpCurrParallel.UseVisualStyleBackColor = True
        '
        'btnDelCurrPars
        '
        Me.btnDelCurrPars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrPars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrPars.Location = New System.Drawing.Point(533, 250)
        Me.btnDelCurrPars.Name = "btnDelCurrPars"
        Me.btnDelCurrPars.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrPars.TabIndex = 22
        Me.btnDelCurrPars.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelCurrPars, "Delete currently selected cutset(s)")
        Me.btnDelCurrPars.UseVisualStyleBackColor = True
        '
        'btnCreateCurrParFromSel
        '
        Me.btnCreateCurrParFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrParFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrParFromSel.Location = New System.Drawing.Point(377, 251)
        Me.btnCreateCurrParFromSel.Name = "btnCreateCurrParFromSel"
        Me.btnCreateCurrParFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrParFromSel.TabIndex = 21
        Me.btnCreateCurrParFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrParFromSel, "Creates a new current parallel term containing every selected (not checked) compo" &
        "nent.")
        Me.btnCreateCurrParFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrParallel
        '
        Me.btnAddCurrParallel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrParallel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrParallel.Location = New System.Drawing.Point(595, 250)
        Me.btnAddCurrParallel.Name = "btnAddCurrParallel"
        Me.btnAddCurrParallel.Size = New System.Drawing.Size(45, 23)
        Me.btnAddCurrParallel.TabIndex = 16
        Me.btnAddCurrParallel.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddCurrParallel, "Adds a new empty current parallel term.")
        Me.btnAddCurrParallel.UseVisualStyleBackColor = True
        '
        'gridCurrParTerms
        '
        Me.gridCurrParTerms.AllowDelete = True
        Me.gridCurrParTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridCurrParTerms.AllowFiltering = True
        Me.gridCurrParTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrParTerms.AutoClipboard = True
        Me.gridCurrParTerms.AutoGenerateColumns = False
        Me.gridCurrParTerms.ColumnInfo = resources.GetString("gridCurrParTerms.ColumnInfo")
        Me.gridCurrParTerms.ContextMenuStrip = Me.cmsCurrPar
        Me.gridCurrParTerms.DataSource = Me.ParallelCutsetBindingSource
        Me.gridCurrParTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridCurrParTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridCurrParTerms.ExtendLastCol = True
        Me.gridCurrParTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCurrParTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridCurrParTerms.Name = "gridCurrParTerms"
        Me.gridCurrParTerms.Rows.Count = 1
        Me.gridCurrParTerms.Rows.DefaultSize = 17
        Me.gridCurrParTerms.ShowCellLabels = True
        Me.gridCurrParTerms.Size = New System.Drawing.Size(641, 245)
        Me.gridCurrParTerms.StyleInfo = resources.GetString("gridCurrParTerms.StyleInfo")
        Me.gridCurrParTerms.TabIndex = 3
        Me.gridCurrParTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsCurrPar
        '
        Me.cmsCurrPar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddCurrPar, Me.cmsItemDelCurrPar, Me.cmsItemCopyCurrPar, Me.ToolStripSeparator5, Me.cmsItemCurrParCopyWithHead, Me.cmsItemCurrParCopyWithoutHead, Me.ToolStripMenuItem4, Me.cmsItemCreateCurrParFromSel, Me.ToolStripMenuItem11, Me.cmsItemCurrParShowAllMsgs})
        Me.cmsCurrPar.Name = "cmsFuncs"
        Me.cmsCurrPar.Size = New System.Drawing.Size(264, 176)
        '
        'cmsItemAddCurrPar
        '
        Me.cmsItemAddCurrPar.Name = "cmsItemAddCurrPar"
        Me.cmsItemAddCurrPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddCurrPar.Text = "Add Cutset"
        '
        'cmsItemDelCurrPar
        '
        Me.cmsItemDelCurrPar.Image = CType(resources.GetObject("cmsItemDelCurrPar.Image"), System.Drawing.Image)
        Me.cmsItemDelCurrPar.Name = "cmsItemDelCurrPar"
        Me.cmsItemDelCurrPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelCurrPar.Text = "Delete Cutset"
        '
        'cmsItemCopyCurrPar
        '
        Me.cmsItemCopyCurrPar.Name = "cmsItemCopyCurrPar"
        Me.cmsItemCopyCurrPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyCurrPar.Text = "Copy Cutset"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrParCopyWithHead
        '
        Me.cmsItemCurrParCopyWithHead.Name = "cmsItemCurrParCopyWithHead"
        Me.cmsItemCurrParCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrParCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCurrParCopyWithoutHead
        '
        Me.cmsItemCurrParCopyWithoutHead.Name = "cmsItemCurrParCopyWithoutHead"
        Me.cmsItemCurrParCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCurrParCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrParCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCreateCurrParFromSel
        '
        Me.cmsItemCreateCurrParFromSel.Name = "cmsItemCreateCurrParFromSel"
        Me.cmsItemCreateCurrParFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreateCurrParFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrParShowAllMsgs
        '
        Me.cmsItemCurrParShowAllMsgs.Name = "cmsItemCurrParShowAllMsgs"
        Me.cmsItemCurrParShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrParShowAllMsgs.Text = "Show All Messages"
        '
        'tpPotParallel
        '
        Me.tpPotParallel.BackColor = System.Drawing.Color.Transparent
        Me.tpPotParallel.Controls.Add(Me.btnDelPotPars)
        Me.tpPotParallel.Controls.Add(Me.btnCreatePotParFromSel)
        Me.tpPotParallel.Controls.Add(Me.btnAddPotParallel)
        Me.tpPotParallel.Controls.Add(Me.gridPotParTerms)
        Me.tpPotParallel.Location = New System.Drawing.Point(4, 22)
        Me.tpPotParallel.Name = "tpPotParallel"
        Me.tpPotParallel.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPotParallel.Size = New System.Drawing.Size(643, 276)
        Me.tpPotParallel.TabIndex = 1
        Me.tpPotParallel.Text = "Potential"
        Me.tpPotParallel.UseVisualStyleBackColor = True
        '
        'btnDelPotPars
        '
        Me.btnDelPotPars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotPars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotPars.Location = New System.Drawing.Point(527, 275)
        Me.btnDelPotPars.Name = "btnDelPotPars"
        Me.btnDelPotPars.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotPars.TabIndex = 22
        Me.btnDelPotPars.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelPotPars, "Delete currently selected cutset(s)")
        Me.btnDelPotPars.UseVisualStyleBackColor = True
        '
        'btnCreatePotParFromSel
        '
        Me.btnCreatePotParFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotParFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotParFromSel.Location = New System.Drawing.Point(371, 275)
        Me.btnCreatePotParFromSel.Name = "btnCreatePotParFromSel"
        Me.btnCreatePotParFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotParFromSel.TabIndex = 21
        Me.btnCreatePotParFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotParFromSel, "Creates a new potential parallel term containing every selected (not checked) com" &
        "ponent.")
        Me.btnCreatePotParFromSel.UseVisualStyleBackColor = True
        '
        'btnAddPotParallel
        '
        Me.btnAddPotParallel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPotParallel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPotParallel.Location = New System.Drawing.Point(589, 275)
        Me.btnAddPotParallel.Name = "btnAddPotParallel"
        Me.btnAddPotParallel.Size = New System.Drawing.Size(45, 23)
        Me.btnAddPotParallel.TabIndex = 15
        Me.btnAddPotParallel.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddPotParallel, "Adds a new empty potential parallel term.")
        Me.btnAddPotParallel.UseVisualStyleBackColor = True
        '
        'gridPotParTerms
        '
        Me.gridPotParTerms.AllowDelete = True
        Me.gridPotParTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPotParTerms.AllowFiltering = True
        Me.gridPotParTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotParTerms.AutoClipboard = True
        Me.gridPotParTerms.AutoGenerateColumns = False
        Me.gridPotParTerms.ColumnInfo = resources.GetString("gridPotParTerms.ColumnInfo")
        Me.gridPotParTerms.ContextMenuStrip = Me.cmsPotPar
        Me.gridPotParTerms.DataSource = Me.ParallelCutsetBindingSource
        Me.gridPotParTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPotParTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPotParTerms.ExtendLastCol = True
        Me.gridPotParTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPotParTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridPotParTerms.Name = "gridPotParTerms"
        Me.gridPotParTerms.Rows.Count = 1
        Me.gridPotParTerms.Rows.DefaultSize = 17
        Me.gridPotParTerms.ShowCellLabels = True
        Me.gridPotParTerms.Size = New System.Drawing.Size(637, 270)
        Me.gridPotParTerms.StyleInfo = resources.GetString("gridPotParTerms.StyleInfo")
        Me.gridPotParTerms.TabIndex = 2
        Me.gridPotParTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPotPar
        '
        Me.cmsPotPar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddPotPar, Me.cmsItemDelPotPar, Me.cmsItemCopyPotPar, Me.ToolStripSeparator6, Me.cmsItemPotParCopyWithHead, Me.cmsItemPotParCopyWithoutHead, Me.cmsItemCreatePotParFromSel, Me.ToolStripMenuItem12, Me.cmsItemPotParShowAllMsgs})
        Me.cmsPotPar.Name = "cmsFuncs"
        Me.cmsPotPar.Size = New System.Drawing.Size(264, 170)
        '
        'cmsItemAddPotPar
        '
        Me.cmsItemAddPotPar.Name = "cmsItemAddPotPar"
        Me.cmsItemAddPotPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddPotPar.Text = "Add Cutset"
        '
        'cmsItemDelPotPar
        '
        Me.cmsItemDelPotPar.Image = CType(resources.GetObject("cmsItemDelPotPar.Image"), System.Drawing.Image)
        Me.cmsItemDelPotPar.Name = "cmsItemDelPotPar"
        Me.cmsItemDelPotPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelPotPar.Text = "Delete Cutset"
        '
        'cmsItemCopyPotPar
        '
        Me.cmsItemCopyPotPar.Name = "cmsItemCopyPotPar"
        Me.cmsItemCopyPotPar.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyPotPar.Text = "Copy Cutset"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPotParCopyWithHead
        '
        Me.cmsItemPotParCopyWithHead.Name = "cmsItemPotParCopyWithHead"
        Me.cmsItemPotParCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotParCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPotParCopyWithoutHead
        '
        Me.cmsItemPotParCopyWithoutHead.Name = "cmsItemPotParCopyWithoutHead"
        Me.cmsItemPotParCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPotParCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotParCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'cmsItemCreatePotParFromSel
        '
        Me.cmsItemCreatePotParFromSel.Name = "cmsItemCreatePotParFromSel"
        Me.cmsItemCreatePotParFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreatePotParFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPotParShowAllMsgs
        '
        Me.cmsItemPotParShowAllMsgs.Name = "cmsItemPotParShowAllMsgs"
        Me.cmsItemPotParShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotParShowAllMsgs.Text = "Show All Messages"
        '
        'tpMofNTerms
        '
        Me.tpMofNTerms.BackColor = System.Drawing.Color.Transparent
        Me.tpMofNTerms.Controls.Add(Me.tcMofNTerms)
        Me.tpMofNTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpMofNTerms.Name = "tpMofNTerms"
        Me.tpMofNTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpMofNTerms.TabIndex = 2
        Me.tpMofNTerms.Text = "M of N Terms"
        Me.tpMofNTerms.UseVisualStyleBackColor = True
        '
        'tcMofNTerms
        '
        Me.tcMofNTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcMofNTerms.Controls.Add(Me.tpCurrMofN)
        Me.tcMofNTerms.Controls.Add(Me.tpPotMofN)
        Me.tcMofNTerms.ImageList = Me.ilErrors
        Me.tcMofNTerms.Location = New System.Drawing.Point(0, 0)
        Me.tcMofNTerms.Name = "tcMofNTerms"
        Me.tcMofNTerms.SelectedIndex = 0
        Me.tcMofNTerms.Size = New System.Drawing.Size(651, 302)
        Me.tcMofNTerms.TabIndex = 3
        '
        'tpCurrMofN
        '
        Me.tpCurrMofN.BackColor = System.Drawing.Color.Transparent
        Me.tpCurrMofN.Controls.Add(Me.btnDelCurrMofNs)
        Me.tpCurrMofN.Controls.Add(Me.btnCreateCurrMofNFromSel)
        Me.tpCurrMofN.Controls.Add(Me.btnAddCurrMofN)
        Me.tpCurrMofN.Controls.Add(Me.gridCurrMofNTerms)
        Me.tpCurrMofN.Location = New System.Drawing.Point(4, 22)
        Me.tpCurrMofN.Name = "tpCurrMofN"
        Me.tpCurrMofN.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCurrMofN.Size = New System.Drawing.Size(643, 276)
        Me.tpCurrMofN.TabIndex = 0
        Me.tpCurrMofN.Text = "Current"
        Me.tpCurrMofN.UseVisualStyleBackColor = True
        '
        'btnDelCurrMofNs
        '
        Me.btnDelCurrMofNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrMofNs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrMofNs.Location = New System.Drawing.Point(530, 250)
        Me.btnDelCurrMofNs.Name = "btnDelCurrMofNs"
        Me.btnDelCurrMofNs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrMofNs.TabIndex = 23
        Me.btnDelCurrMofNs.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelCurrMofNs, "Delete currently selected cutset(s)")
        Me.btnDelCurrMofNs.UseVisualStyleBackColor = True
        '
        'btnCreateCurrMofNFromSel
        '
        Me.btnCreateCurrMofNFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrMofNFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrMofNFromSel.Location = New System.Drawing.Point(374, 250)
        Me.btnCreateCurrMofNFromSel.Name = "btnCreateCurrMofNFromSel"
        Me.btnCreateCurrMofNFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrMofNFromSel.TabIndex = 22
        Me.btnCreateCurrMofNFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrMofNFromSel, "Creates a new current M of N term containing every selected (not checked) compone" &
        "nt.")
        Me.btnCreateCurrMofNFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrMofN
        '
        Me.btnAddCurrMofN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrMofN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrMofN.Location = New System.Drawing.Point(592, 250)
        Me.btnAddCurrMofN.Name = "btnAddCurrMofN"
        Me.btnAddCurrMofN.Size = New System.Drawing.Size(45, 23)
        Me.btnAddCurrMofN.TabIndex = 4
        Me.btnAddCurrMofN.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddCurrMofN, "Adds a new empty current M of N term.")
        Me.btnAddCurrMofN.UseVisualStyleBackColor = True
        '
        'gridCurrMofNTerms
        '
        Me.gridCurrMofNTerms.AllowDelete = True
        Me.gridCurrMofNTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridCurrMofNTerms.AllowFiltering = True
        Me.gridCurrMofNTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrMofNTerms.AutoClipboard = True
        Me.gridCurrMofNTerms.AutoGenerateColumns = False
        Me.gridCurrMofNTerms.ColumnInfo = resources.GetString("gridCurrMofNTerms.ColumnInfo")
        Me.gridCurrMofNTerms.ContextMenuStrip = Me.cmsCurrMofN
        Me.gridCurrMofNTerms.DataSource = Me.MofNCutsetBindingSource
        Me.gridCurrMofNTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridCurrMofNTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridCurrMofNTerms.ExtendLastCol = True
        Me.gridCurrMofNTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCurrMofNTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridCurrMofNTerms.Name = "gridCurrMofNTerms"
        Me.gridCurrMofNTerms.Rows.Count = 1
        Me.gridCurrMofNTerms.Rows.DefaultSize = 17
        Me.gridCurrMofNTerms.ShowCellLabels = True
        Me.gridCurrMofNTerms.Size = New System.Drawing.Size(640, 246)
        Me.gridCurrMofNTerms.StyleInfo = resources.GetString("gridCurrMofNTerms.StyleInfo")
        Me.gridCurrMofNTerms.TabIndex = 0
        Me.gridCurrMofNTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsCurrMofN
        '
        Me.cmsCurrMofN.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddCurrMofN, Me.cmsItemDelCurrMofN, Me.cmsItemCopyCurrMofN, Me.ToolStripSeparator7, Me.cmsItemCurrMofNCopyWithHead, Me.cmsItemCurrMofNCopyWithoutHead, Me.cmsItemCreateCurrMofNFromSel, Me.ToolStripMenuItem13, Me.cmsItemCurrMofNShowAllMsgs})
        Me.cmsCurrMofN.Name = "cmsFuncs"
        Me.cmsCurrMofN.Size = New System.Drawing.Size(264, 170)
        '
        'cmsItemAddCurrMofN
        '
        Me.cmsItemAddCurrMofN.Name = "cmsItemAddCurrMofN"
        Me.cmsItemAddCurrMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddCurrMofN.Text = "Add Cutset"
        '
        'cmsItemDelCurrMofN
        '
        Me.cmsItemDelCurrMofN.Image = CType(resources.GetObject("cmsItemDelCurrMofN.Image"), System.Drawing.Image)
        Me.cmsItemDelCurrMofN.Name = "cmsItemDelCurrMofN"
        Me.cmsItemDelCurrMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelCurrMofN.Text = "Delete Cutset"
        '
        'cmsItemCopyCurrMofN
        '
        Me.cmsItemCopyCurrMofN.Name = "cmsItemCopyCurrMofN"
        Me.cmsItemCopyCurrMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyCurrMofN.Text = "Copy Cutset"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrMofNCopyWithHead
        '
        Me.cmsItemCurrMofNCopyWithHead.Name = "cmsItemCurrMofNCopyWithHead"
        Me.cmsItemCurrMofNCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrMofNCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCurrMofNCopyWithoutHead
        '
        Me.cmsItemCurrMofNCopyWithoutHead.Name = "cmsItemCurrMofNCopyWithoutHead"
        Me.cmsItemCurrMofNCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCurrMofNCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrMofNCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'cmsItemCreateCurrMofNFromSel
        '
        Me.cmsItemCreateCurrMofNFromSel.Name = "cmsItemCreateCurrMofNFromSel"
        Me.cmsItemCreateCurrMofNFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreateCurrMofNFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCurrMofNShowAllMsgs
        '
        Me.cmsItemCurrMofNShowAllMsgs.Name = "cmsItemCurrMofNShowAllMsgs"
        Me.cmsItemCurrMofNShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCurrMofNShowAllMsgs.Text = "Show All Messages"
        '
        'MofNCutsetBindingSource
        '
        Me.MofNCutsetBindingSource.DataSource = GetType(Global.DRANONO.MofNCutset)
        '
        'tpPotMofN
        '
        Me.tpPotMofN.BackColor = System.Drawing.Color.Transparent
        Me.tpPotMofN.Controls.Add(Me.btnDelPotMofNs)
        Me.tpPotMofN.Controls.Add(Me.btnCreatePotMofNFromSel)
        Me.tpPotMofN.Controls.Add(Me.btnAddPotMofN)
        Me.tpPotMofN.Controls.Add(Me.gridPotMofNTerms)
        Me.tpPotMofN.Location = New System.Drawing.Point(4, 22)
        Me.tpPotMofN.Name = "tpPotMofN"
        Me.tpPotMofN.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPotMofN.Size = New System.Drawing.Size(643, 276)
        Me.tpPotMofN.TabIndex = 1
        Me.tpPotMofN.Text = "Potential"
        Me.tpPotMofN.UseVisualStyleBackColor = True
        '
        'btnDelPotMofNs
        '
        Me.btnDelPotMofNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotMofNs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotMofNs.Location = New System.Drawing.Point(527, 275)
        Me.btnDelPotMofNs.Name = "btnDelPotMofNs"
        Me.btnDelPotMofNs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotMofNs.TabIndex = 23
        Me.btnDelPotMofNs.Text = "Delete"
        Me.toolTip.SetToolTip(Me.btnDelPotMofNs, "Delete currently selected cutset(s)")
        Me.btnDelPotMofNs.UseVisualStyleBackColor = True
        '
        'btnCreatePotMofNFromSel
        '
        Me.btnCreatePotMofNFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotMofNFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotMofNFromSel.Location = New System.Drawing.Point(371, 275)
        Me.btnCreatePotMofNFromSel.Name = "btnCreatePotMofNFromSel"
        Me.btnCreatePotMofNFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotMofNFromSel.TabIndex = 22
        Me.btnCreatePotMofNFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotMofNFromSel, "Creates a new potential M of N term containing every selected (not checked) compon" &
        "ent.")
        Me.btnCreatePotMofNFromSel.UseVisualStyleBackColor = True
        '
        'btnAddPotMofN
        '
        Me.btnAddPotMofN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPotMofN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPotMofN.Location = New System.Drawing.Point(589, 275)
        Me.btnAddPotMofN.Name = "btnAddPotMofN"
        Me.btnAddPotMofN.Size = New System.Drawing.Size(45, 23)
        Me.btnAddPotMofN.TabIndex = 3
        Me.btnAddPotMofN.Text = "Add"
        Me.toolTip.SetToolTip(Me.btnAddPotMofN, "Adds a new empty potential M of N term.")
        Me.btnAddPotMofN.UseVisualStyleBackColor = True
        '
        'gridPotMofNTerms
        '
        Me.gridPotMofNTerms.AllowDelete = True
        Me.gridPotMofNTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPotMofNTerms.AllowFiltering = True
        Me.gridPotMofNTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotMofNTerms.AutoClipboard = True
        Me.gridPotMofNTerms.AutoGenerateColumns = False
        Me.gridPotMofNTerms.ColumnInfo = resources.GetString("gridPotMofNTerms.ColumnInfo")
        Me.gridPotMofNTerms.ContextMenuStrip = Me.cmsPotMofN
        Me.gridPotMofNTerms.DataSource = Me.MofNCutsetBindingSource
        Me.gridPotMofNTerms.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridPotMofNTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPotMofNTerms.ExtendLastCol = True
        Me.gridPotMofNTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPotMofNTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridPotMofNTerms.Name = "gridPotMofNTerms"
        Me.gridPotMofNTerms.Rows.Count = 1
        Me.gridPotMofNTerms.Rows.DefaultSize = 17
        Me.gridPotMofNTerms.ShowCellLabels = True
        Me.gridPotMofNTerms.Size = New System.Drawing.Size(637, 271)
        Me.gridPotMofNTerms.StyleInfo = resources.GetString("gridPotMofNTerms.StyleInfo")
        Me.gridPotMofNTerms.TabIndex = 1
        Me.gridPotMofNTerms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsPotMofN
        '
        Me.cmsPotMofN.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemAddPotMofN, Me.cmsItemDelPotMofN, Me.cmsItemCopyPotMofN, Me.cmsItemPotMofNCopyWithHead, Me.cmsItemPotMofNCopyWithoutHead, Me.ToolStripMenuItem7, Me.cmsItemCreatePotMofNFromSel, Me.ToolStripMenuItem14, Me.cmsItemPotMofNShowAllMsgs})
        Me.cmsPotMofN.Name = "cmsFuncs"
        Me.cmsPotMofN.Size = New System.Drawing.Size(264, 170)
        '
        'cmsItemAddPotMofN
        '
        Me.cmsItemAddPotMofN.Name = "cmsItemAddPotMofN"
        Me.cmsItemAddPotMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemAddPotMofN.Text = "Add Cutset"
        '
        'cmsItemDelPotMofN
        '
        Me.cmsItemDelPotMofN.Image = CType(resources.GetObject("cmsItemDelPotMofN.Image"), System.Drawing.Image)
        Me.cmsItemDelPotMofN.Name = "cmsItemDelPotMofN"
        Me.cmsItemDelPotMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemDelPotMofN.Text = "Delete Cutset"
        '
        'cmsItemCopyPotMofN
        '
        Me.cmsItemCopyPotMofN.Name = "cmsItemCopyPotMofN"
        Me.cmsItemCopyPotMofN.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyPotMofN.Text = "Copy Cutset"
        '
        'cmsItemPotMofNCopyWithHead
        '
        Me.cmsItemPotMofNCopyWithHead.Name = "cmsItemPotMofNCopyWithHead"
        Me.cmsItemPotMofNCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotMofNCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemPotMofNCopyWithoutHead
        '
        Me.cmsItemPotMofNCopyWithoutHead.Name = "cmsItemPotMofNCopyWithoutHead"
        Me.cmsItemPotMofNCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemPotMofNCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotMofNCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemCreatePotMofNFromSel
        '
        Me.cmsItemCreatePotMofNFromSel.Name = "cmsItemCreatePotMofNFromSel"
        Me.cmsItemCreatePotMofNFromSel.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCreatePotMofNFromSel.Text = "Create From Selected"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemPotMofNShowAllMsgs
        '
        Me.cmsItemPotMofNShowAllMsgs.Name = "cmsItemPotMofNShowAllMsgs"
        Me.cmsItemPotMofNShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemPotMofNShowAllMsgs.Text = "Show All Messages"
        '
        'gbComps
        '
        Me.gbComps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbComps.Controls.Add(Me.gridComps)
        Me.gbComps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbComps.ForeColor = System.Drawing.Color.Black
        Me.gbComps.Image = Nothing
        Me.gbComps.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopLeft
        Me.gbComps.ImageIndex = -1
        Me.gbComps.ImageList = Nothing
        Me.gbComps.Location = New System.Drawing.Point(4, 5)
        Me.gbComps.Name = "gbComps"
        Me.gbComps.Size = New System.Drawing.Size(321, 537)
        Me.gbComps.TabIndex = 3
        Me.gbComps.TabStop = False
        Me.gbComps.Text = "Components"
        '
        'gridComps
        '
        Me.gridComps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridComps.AllowFiltering = True
        Me.gridComps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridComps.AutoClipboard = True
        Me.gridComps.AutoGenerateColumns = False
        Me.gridComps.ColumnInfo = resources.GetString("gridComps.ColumnInfo")
        Me.gridComps.DataSource = Me.ModelComponentBindingSource
        Me.gridComps.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridComps.ExtendLastCol = True
        Me.gridComps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridComps.Location = New System.Drawing.Point(6, 19)
        Me.gridComps.Name = "gridComps"
        Me.gridComps.Rows.Count = 1
        Me.gridComps.Rows.DefaultSize = 17
        Me.gridComps.ShowCellLabels = True
        Me.gridComps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridComps.Size = New System.Drawing.Size(309, 512)
        Me.gridComps.StyleInfo = resources.GetString("gridComps.StyleInfo")
        Me.gridComps.TabIndex = 2
        Me.gridComps.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ModelComponentBindingSource
        '
        Me.ModelComponentBindingSource.DataSource = GetType(Global.DRANONO.ModelComponent)
        '
        'tsmi5
        '
        Me.tsmi5.Name = "tsmi5"
        Me.tsmi5.Size = New System.Drawing.Size(256, 6)
        '
        'tsmi6
        '
        Me.tsmi6.Name = "tsmi6"
        Me.tsmi6.Size = New System.Drawing.Size(256, 6)
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(256, 6)
        '
        'frmEditModelFunctionEquations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1012, 648)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 525)
        Me.Name = "frmEditModelFunctionEquations"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Model Function Equations"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.ParallelCutsetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.gbFuncs.ResumeLayout(False)
        Me.gbFuncs.PerformLayout()
        CType(Me.gridFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFuncs.ResumeLayout(False)
        Me.gbCutsets.ResumeLayout(False)
        Me.tcCutsets.ResumeLayout(False)
        Me.tpSimpleTerms.ResumeLayout(False)
        Me.tcSimpleTerms.ResumeLayout(False)
        Me.tpCurrSimple.ResumeLayout(False)
        CType(Me.gridCurrSimpleTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCurrSimple.ResumeLayout(False)
        CType(Me.SimpleCutsetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPotSimple.ResumeLayout(False)
        CType(Me.gridPotSimpleTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPotSimple.ResumeLayout(False)
        Me.tpParallelTerms.ResumeLayout(False)
        Me.tcParTerms.ResumeLayout(False)
        Me.tpCurrParallel.ResumeLayout(False)
        CType(Me.gridCurrParTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCurrPar.ResumeLayout(False)
        Me.tpPotParallel.ResumeLayout(False)
        CType(Me.gridPotParTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPotPar.ResumeLayout(False)
        Me.tpMofNTerms.ResumeLayout(False)
        Me.tcMofNTerms.ResumeLayout(False)
        Me.tpCurrMofN.ResumeLayout(False)
        CType(Me.gridCurrMofNTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCurrMofN.ResumeLayout(False)
        CType(Me.MofNCutsetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPotMofN.ResumeLayout(False)
        CType(Me.gridPotMofNTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPotMofN.ResumeLayout(False)
        Me.gbComps.ResumeLayout(False)
        CType(Me.gridComps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ModelComponentBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
