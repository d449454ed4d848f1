Partial Class frmEditEchelonFunctionEquations
    Inherits GUI.TMOEchelonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEchelonFunctionEquations))
        Me.ParallelCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ModelFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddNewEchFunc = New System.Windows.Forms.Button()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.gbFuncs = New System.Windows.Forms.GroupBox()
        Me.btnDelFuncs = New System.Windows.Forms.Button()
        Me.gridEchFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.EchelonFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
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
        Me.SimpleCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpPotSimple = New System.Windows.Forms.TabPage()
        Me.btnDelPotSimples = New System.Windows.Forms.Button()
        Me.btnCreatePotSimpleFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotSimple = New System.Windows.Forms.Button()
        Me.gridPotSimpleTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.tpParallelTerms = New System.Windows.Forms.TabPage()
        Me.tcParTerms = New System.Windows.Forms.TabControl()
        Me.tpCurrParallel = New System.Windows.Forms.TabPage()
        Me.btnDelCurrPars = New System.Windows.Forms.Button()
        Me.btnCreateCurrParFromSel = New System.Windows.Forms.Button()
        Me.btnAddCurrParallel = New System.Windows.Forms.Button()
        Me.gridCurrParTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tpPotParallel = New System.Windows.Forms.TabPage()
        Me.btnDelPotPars = New System.Windows.Forms.Button()
        Me.btnCreatePotParFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotParallel = New System.Windows.Forms.Button()
        Me.gridPotParTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tpMofNTerms = New System.Windows.Forms.TabPage()
        Me.tcMofNTerms = New System.Windows.Forms.TabControl()
        Me.tpCurrMofN = New System.Windows.Forms.TabPage()
        Me.btnDelCurrMofNs = New System.Windows.Forms.Button()
        Me.btnCreateCurrMofNFromSel = New System.Windows.Forms.Button()
        Me.btnAddCurrMofN = New System.Windows.Forms.Button()
        Me.gridCurrMofNTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MofNCutsetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpPotMofN = New System.Windows.Forms.TabPage()
        Me.btnDelPotMofNs = New System.Windows.Forms.Button()
        Me.btnCreatePotMofNFromSel = New System.Windows.Forms.Button()
        Me.btnAddPotMofN = New System.Windows.Forms.Button()
        Me.gridPotMofNTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.gbSubEchFuncs = New System.Windows.Forms.GroupBox()
        Me.gridSubEchFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbModFuncs = New System.Windows.Forms.GroupBox()
        Me.gridModFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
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
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EchelonFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCutsets.SuspendLayout()
        Me.tcCutsets.SuspendLayout()
        Me.tpSimpleTerms.SuspendLayout()
        Me.tcSimpleTerms.SuspendLayout()
        Me.tpCurrSimple.SuspendLayout()
        CType(Me.gridCurrSimpleTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SimpleCutsetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPotSimple.SuspendLayout()
        CType(Me.gridPotSimpleTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpParallelTerms.SuspendLayout()
        Me.tcParTerms.SuspendLayout()
        Me.tpCurrParallel.SuspendLayout()
        CType(Me.gridCurrParTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPotParallel.SuspendLayout()
        CType(Me.gridPotParTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpMofNTerms.SuspendLayout()
        Me.tcMofNTerms.SuspendLayout()
        Me.tpCurrMofN.SuspendLayout()
        CType(Me.gridCurrMofNTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MofNCutsetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPotMofN.SuspendLayout()
        CType(Me.gridPotMofNTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.gbSubEchFuncs.SuspendLayout()
        CType(Me.gridSubEchFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbModFuncs.SuspendLayout()
        CType(Me.gridModFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ParallelCutsetBindingSource.DataSource = GetType(DRANONO.ParallelCutset)
        '
        'ModelFunctionBindingSource
        '
        Me.ModelFunctionBindingSource.DataSource = GetType(DRANONO.ModelFunction)
        '
        'btnAddNewEchFunc
        '
        Me.btnAddNewEchFunc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewEchFunc.Location = New System.Drawing.Point(620, 144)
        Me.btnAddNewEchFunc.Name = "btnAddNewEchFunc"
        Me.btnAddNewEchFunc.Size = New System.Drawing.Size(45, 23)
        Me.btnAddNewEchFunc.TabIndex = 1
        Me.btnAddNewEchFunc.Text = "Add"
        Me.btnAddNewEchFunc.UseVisualStyleBackColor = True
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
        Me.splitMain.Panel2.Controls.Add(Me.SplitContainer3)
        Me.splitMain.Size = New System.Drawing.Size(1012, 548)
        Me.splitMain.SplitterDistance = 680
        Me.splitMain.TabIndex = 3
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.gbFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFuncs.Controls.Add(Me.btnDelFuncs)
        Me.gbFuncs.Controls.Add(Me.gridEchFuncs)
        Me.gbFuncs.Controls.Add(Me.btnAddNewEchFunc)
        Me.gbFuncs.Controls.Add(Me.txtNum2Add)
        Me.gbFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbFuncs.ForeColor = System.Drawing.Color.Black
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
        Me.btnDelFuncs.TabIndex = 16
        Me.btnDelFuncs.Text = "Delete"
        Me.btnDelFuncs.UseVisualStyleBackColor = True
        '
        'gridEchFuncs
        '
        Me.gridEchFuncs.AllowDelete = True
        Me.gridEchFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridEchFuncs.AllowFiltering = True
        Me.gridEchFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridEchFuncs.AutoClipboard = True
        Me.gridEchFuncs.AutoGenerateColumns = False
        Me.gridEchFuncs.ColumnInfo = resources.GetString("gridEchFuncs.ColumnInfo")
        Me.gridEchFuncs.DataSource = Me.EchelonFunctionBindingSource
        Me.gridEchFuncs.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridEchFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridEchFuncs.ExtendLastCol = True
        Me.gridEchFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridEchFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridEchFuncs.Location = New System.Drawing.Point(6, 19)
        Me.gridEchFuncs.Name = "gridEchFuncs"
        Me.gridEchFuncs.Rows.Count = 1
        Me.gridEchFuncs.Rows.DefaultSize = 17
        Me.gridEchFuncs.ShowCellLabels = True
        Me.gridEchFuncs.Size = New System.Drawing.Size(659, 119)
        Me.gridEchFuncs.StyleInfo = resources.GetString("gridEchFuncs.StyleInfo")
        Me.gridEchFuncs.TabIndex = 8
        '
        'EchelonFunctionBindingSource
        '
        Me.EchelonFunctionBindingSource.DataSource = GetType(DRANONO.EchelonFunction)
        '
        'txtNum2Add
        '
        Me.txtNum2Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNum2Add.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNum2Add.Location = New System.Drawing.Point(574, 146)
        Me.txtNum2Add.Name = "txtNum2Add"
        Me.txtNum2Add.Size = New System.Drawing.Size(40, 20)
        Me.txtNum2Add.TabIndex = 7
        '
        'gbCutsets
        '
        Me.gbCutsets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.tcCutsets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.tpSimpleTerms.BackColor = System.Drawing.SystemColors.Control
        Me.tpSimpleTerms.Controls.Add(Me.tcSimpleTerms)
        Me.tpSimpleTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpSimpleTerms.Name = "tpSimpleTerms"
        Me.tpSimpleTerms.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSimpleTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpSimpleTerms.TabIndex = 0
        Me.tpSimpleTerms.Text = "Simple Terms"
        '
        'tcSimpleTerms
        '
        Me.tcSimpleTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.tpCurrSimple.BackColor = System.Drawing.SystemColors.Control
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
        '
        'btnDelCurrSimples
        '
        Me.btnDelCurrSimples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrSimples.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrSimples.Location = New System.Drawing.Point(530, 250)
        Me.btnDelCurrSimples.Name = "btnDelCurrSimples"
        Me.btnDelCurrSimples.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrSimples.TabIndex = 22
        Me.btnDelCurrSimples.Text = "Delete"
        Me.btnDelCurrSimples.UseVisualStyleBackColor = True
        '
        'btnCreateCurrSimpleFromSel
        '
        Me.btnCreateCurrSimpleFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrSimpleFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrSimpleFromSel.Location = New System.Drawing.Point(374, 250)
        Me.btnCreateCurrSimpleFromSel.Name = "btnCreateCurrSimpleFromSel"
        Me.btnCreateCurrSimpleFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrSimpleFromSel.TabIndex = 21
        Me.btnCreateCurrSimpleFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrSimpleFromSel, "Creates a new current simple term for every selected (not checked) model and sube" &
        "chelon function.")
        Me.btnCreateCurrSimpleFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrSimple
        '
        Me.btnAddCurrSimple.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrSimple.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrSimple.Location = New System.Drawing.Point(589, 250)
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
        Me.gridCurrSimpleTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCurrSimpleTerms.AllowFiltering = True
        Me.gridCurrSimpleTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrSimpleTerms.AutoClipboard = True
        Me.gridCurrSimpleTerms.AutoGenerateColumns = False
        Me.gridCurrSimpleTerms.ColumnInfo = resources.GetString("gridCurrSimpleTerms.ColumnInfo")
        Me.gridCurrSimpleTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.gridCurrSimpleTerms.DataSource = Me.SimpleCutsetBindingSource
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
        '
        'SimpleCutsetBindingSource
        '
        Me.SimpleCutsetBindingSource.DataSource = GetType(DRANONO.SimpleCutset)
        '
        'tpPotSimple
        '
        Me.tpPotSimple.BackColor = System.Drawing.SystemColors.Control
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
        '
        'btnDelPotSimples
        '
        Me.btnDelPotSimples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotSimples.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotSimples.Location = New System.Drawing.Point(530, 250)
        Me.btnDelPotSimples.Name = "btnDelPotSimples"
        Me.btnDelPotSimples.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotSimples.TabIndex = 23
        Me.btnDelPotSimples.Text = "Delete"
        Me.btnDelPotSimples.UseVisualStyleBackColor = True
        '
        'btnCreatePotSimpleFromSel
        '
        Me.btnCreatePotSimpleFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotSimpleFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotSimpleFromSel.Location = New System.Drawing.Point(374, 250)
        Me.btnCreatePotSimpleFromSel.Name = "btnCreatePotSimpleFromSel"
        Me.btnCreatePotSimpleFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotSimpleFromSel.TabIndex = 22
        Me.btnCreatePotSimpleFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotSimpleFromSel, "Creates a new potential simple term for every selected (not checked) model and sub" &
        "echelon function.")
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
        Me.gridPotSimpleTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPotSimpleTerms.AllowFiltering = True
        Me.gridPotSimpleTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotSimpleTerms.AutoClipboard = True
        Me.gridPotSimpleTerms.AutoGenerateColumns = False
        Me.gridPotSimpleTerms.ColumnInfo = resources.GetString("gridPotSimpleTerms.ColumnInfo")
        Me.gridPotSimpleTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.gridPotSimpleTerms.DataSource = Me.SimpleCutsetBindingSource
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
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(12, 12)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'tpParallelTerms
        '
        Me.tpParallelTerms.BackColor = System.Drawing.SystemColors.Control
        Me.tpParallelTerms.Controls.Add(Me.tcParTerms)
        Me.tpParallelTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpParallelTerms.Name = "tpParallelTerms"
        Me.tpParallelTerms.Padding = New System.Windows.Forms.Padding(3)
        Me.tpParallelTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpParallelTerms.TabIndex = 1
        Me.tpParallelTerms.Text = "Parallel Terms"
        '
        'tcParTerms
        '
        Me.tcParTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcParTerms.Controls.Add(Me.tpCurrParallel)
        Me.tcParTerms.Controls.Add(Me.tpPotParallel)
        Me.tcParTerms.ImageList = Me.ilErrors
        Me.tcParTerms.Location = New System.Drawing.Point(0, 0)
        Me.tcParTerms.Name = "tcParTerms"
        Me.tcParTerms.SelectedIndex = 0
        Me.tcParTerms.Size = New System.Drawing.Size(653, 302)
        Me.tcParTerms.TabIndex = 15
        '
        'tpCurrParallel
        '
        Me.tpCurrParallel.BackColor = System.Drawing.SystemColors.Control
        Me.tpCurrParallel.Controls.Add(Me.btnDelCurrPars)
        Me.tpCurrParallel.Controls.Add(Me.btnCreateCurrParFromSel)
        Me.tpCurrParallel.Controls.Add(Me.btnAddCurrParallel)
        Me.tpCurrParallel.Controls.Add(Me.gridCurrParTerms)
        Me.tpCurrParallel.Location = New System.Drawing.Point(4, 22)
        Me.tpCurrParallel.Name = "tpCurrParallel"
        Me.tpCurrParallel.Size = New System.Drawing.Size(645, 276)
        Me.tpCurrParallel.TabIndex = 2
        Me.tpCurrParallel.Text = "Current"
        '
        'btnDelCurrPars
        '
        Me.btnDelCurrPars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrPars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrPars.Location = New System.Drawing.Point(534, 250)
        Me.btnDelCurrPars.Name = "btnDelCurrPars"
        Me.btnDelCurrPars.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrPars.TabIndex = 23
        Me.btnDelCurrPars.Text = "Delete"
        Me.btnDelCurrPars.UseVisualStyleBackColor = True
        '
        'btnCreateCurrParFromSel
        '
        Me.btnCreateCurrParFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrParFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrParFromSel.Location = New System.Drawing.Point(378, 250)
        Me.btnCreateCurrParFromSel.Name = "btnCreateCurrParFromSel"
        Me.btnCreateCurrParFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrParFromSel.TabIndex = 22
        Me.btnCreateCurrParFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrParFromSel, "Creates a new current parallel term containing every selected (not checked) model" &
        " and subechelon function.")
        Me.btnCreateCurrParFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrParallel
        '
        Me.btnAddCurrParallel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrParallel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrParallel.Location = New System.Drawing.Point(596, 250)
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
        Me.gridCurrParTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCurrParTerms.AllowFiltering = True
        Me.gridCurrParTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrParTerms.AutoClipboard = True
        Me.gridCurrParTerms.AutoGenerateColumns = False
        Me.gridCurrParTerms.ColumnInfo = resources.GetString("gridCurrParTerms.ColumnInfo")
        Me.gridCurrParTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.gridCurrParTerms.DataSource = Me.ParallelCutsetBindingSource
        Me.gridCurrParTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridCurrParTerms.ExtendLastCol = True
        Me.gridCurrParTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCurrParTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridCurrParTerms.Name = "gridCurrParTerms"
        Me.gridCurrParTerms.Rows.Count = 1
        Me.gridCurrParTerms.Rows.DefaultSize = 17
        Me.gridCurrParTerms.ShowCellLabels = True
        Me.gridCurrParTerms.Size = New System.Drawing.Size(645, 245)
        Me.gridCurrParTerms.StyleInfo = resources.GetString("gridCurrParTerms.StyleInfo")
        Me.gridCurrParTerms.TabIndex = 3
        '
        'tpPotParallel
        '
        Me.tpPotParallel.BackColor = System.Drawing.SystemColors.Control
        Me.tpPotParallel.Controls.Add(Me.btnDelPotPars)
        Me.tpPotParallel.Controls.Add(Me.btnCreatePotParFromSel)
        Me.tpPotParallel.Controls.Add(Me.btnAddPotParallel)
        Me.tpPotParallel.Controls.Add(Me.gridPotParTerms)
        Me.tpPotParallel.Location = New System.Drawing.Point(4, 22)
        Me.tpPotParallel.Name = "tpPotParallel"
        Me.tpPotParallel.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPotParallel.Size = New System.Drawing.Size(645, 276)
        Me.tpPotParallel.TabIndex = 1
        Me.tpPotParallel.Text = "Potential"
        '
        'btnDelPotPars
        '
        Me.btnDelPotPars.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotPars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotPars.Location = New System.Drawing.Point(531, 275)
        Me.btnDelPotPars.Name = "btnDelPotPars"
        Me.btnDelPotPars.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotPars.TabIndex = 23
        Me.btnDelPotPars.Text = "Delete"
        Me.btnDelPotPars.UseVisualStyleBackColor = True
        '
        'btnCreatePotParFromSel
        '
        Me.btnCreatePotParFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotParFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotParFromSel.Location = New System.Drawing.Point(375, 275)
        Me.btnCreatePotParFromSel.Name = "btnCreatePotParFromSel"
        Me.btnCreatePotParFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotParFromSel.TabIndex = 22
        Me.btnCreatePotParFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotParFromSel, "Creates a new potential parallel term containing every selected (not checked) mod" &
        "el and subechelon function.")
        Me.btnCreatePotParFromSel.UseVisualStyleBackColor = True
        '
        'btnAddPotParallel
        '
        Me.btnAddPotParallel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPotParallel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPotParallel.Location = New System.Drawing.Point(593, 275)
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
        Me.gridPotParTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPotParTerms.AllowFiltering = True
        Me.gridPotParTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotParTerms.AutoClipboard = True
        Me.gridPotParTerms.AutoGenerateColumns = False
        Me.gridPotParTerms.ColumnInfo = resources.GetString("gridPotParTerms.ColumnInfo")
        Me.gridPotParTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.gridPotParTerms.DataSource = Me.ParallelCutsetBindingSource
        Me.gridPotParTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPotParTerms.ExtendLastCol = True
        Me.gridPotParTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPotParTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridPotParTerms.Name = "gridPotParTerms"
        Me.gridPotParTerms.Rows.Count = 1
        Me.gridPotParTerms.Rows.DefaultSize = 17
        Me.gridPotParTerms.ShowCellLabels = True
        Me.gridPotParTerms.Size = New System.Drawing.Size(641, 270)
        Me.gridPotParTerms.StyleInfo = resources.GetString("gridPotParTerms.StyleInfo")
        Me.gridPotParTerms.TabIndex = 2
        '
        'tpMofNTerms
        '
        Me.tpMofNTerms.BackColor = System.Drawing.SystemColors.Control
        Me.tpMofNTerms.Controls.Add(Me.tcMofNTerms)
        Me.tpMofNTerms.Location = New System.Drawing.Point(4, 22)
        Me.tpMofNTerms.Name = "tpMofNTerms"
        Me.tpMofNTerms.Size = New System.Drawing.Size(651, 302)
        Me.tpMofNTerms.TabIndex = 2
        Me.tpMofNTerms.Text = "M of N Terms"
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
        Me.tcMofNTerms.Size = New System.Drawing.Size(653, 302)
        Me.tcMofNTerms.TabIndex = 3
        '
        'tpCurrMofN
        '
        Me.tpCurrMofN.BackColor = System.Drawing.SystemColors.Control
        Me.tpCurrMofN.Controls.Add(Me.btnDelCurrMofNs)
        Me.tpCurrMofN.Controls.Add(Me.btnCreateCurrMofNFromSel)
        Me.tpCurrMofN.Controls.Add(Me.btnAddCurrMofN)
        Me.tpCurrMofN.Controls.Add(Me.gridCurrMofNTerms)
        Me.tpCurrMofN.Location = New System.Drawing.Point(4, 22)
        Me.tpCurrMofN.Name = "tpCurrMofN"
        Me.tpCurrMofN.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCurrMofN.Size = New System.Drawing.Size(645, 276)
        Me.tpCurrMofN.TabIndex = 0
        Me.tpCurrMofN.Text = "Current"
        '
        'btnDelCurrMofNs
        '
        Me.btnDelCurrMofNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelCurrMofNs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelCurrMofNs.Location = New System.Drawing.Point(532, 250)
        Me.btnDelCurrMofNs.Name = "btnDelCurrMofNs"
        Me.btnDelCurrMofNs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelCurrMofNs.TabIndex = 23
        Me.btnDelCurrMofNs.Text = "Delete"
        Me.btnDelCurrMofNs.UseVisualStyleBackColor = True
        '
        'btnCreateCurrMofNFromSel
        '
        Me.btnCreateCurrMofNFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateCurrMofNFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateCurrMofNFromSel.Location = New System.Drawing.Point(376, 250)
        Me.btnCreateCurrMofNFromSel.Name = "btnCreateCurrMofNFromSel"
        Me.btnCreateCurrMofNFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreateCurrMofNFromSel.TabIndex = 22
        Me.btnCreateCurrMofNFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreateCurrMofNFromSel, "Creates a new current M of N term containing every selected (not checked) model an" &
        "d subechelon function.")
        Me.btnCreateCurrMofNFromSel.UseVisualStyleBackColor = True
        '
        'btnAddCurrMofN
        '
        Me.btnAddCurrMofN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrMofN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddCurrMofN.Location = New System.Drawing.Point(594, 250)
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
        Me.gridCurrMofNTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCurrMofNTerms.AllowFiltering = True
        Me.gridCurrMofNTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCurrMofNTerms.AutoClipboard = True
        Me.gridCurrMofNTerms.AutoGenerateColumns = False
        Me.gridCurrMofNTerms.ColumnInfo = resources.GetString("gridCurrMofNTerms.ColumnInfo")
        Me.gridCurrMofNTerms.DataSource = Me.MofNCutsetBindingSource
        Me.gridCurrMofNTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridCurrMofNTerms.ExtendLastCol = True
        Me.gridCurrMofNTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCurrMofNTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridCurrMofNTerms.Name = "gridCurrMofNTerms"
        Me.gridCurrMofNTerms.Rows.Count = 1
        Me.gridCurrMofNTerms.Rows.DefaultSize = 17
        Me.gridCurrMofNTerms.ShowCellLabels = True
        Me.gridCurrMofNTerms.Size = New System.Drawing.Size(645, 246)
        Me.gridCurrMofNTerms.StyleInfo = resources.GetString("gridCurrMofNTerms.StyleInfo")
        Me.gridCurrMofNTerms.TabIndex = 0
        '
        'MofNCutsetBindingSource
        '
        Me.MofNCutsetBindingSource.DataSource = GetType(DRANONO.MofNCutset)
        '
        'tpPotMofN
        '
        Me.tpPotMofN.BackColor = System.Drawing.SystemColors.Control
        Me.tpPotMofN.Controls.Add(Me.btnDelPotMofNs)
        Me.tpPotMofN.Controls.Add(Me.btnCreatePotMofNFromSel)
        Me.tpPotMofN.Controls.Add(Me.btnAddPotMofN)
        Me.tpPotMofN.Controls.Add(Me.gridPotMofNTerms)
        Me.tpPotMofN.Location = New System.Drawing.Point(4, 22)
        Me.tpPotMofN.Name = "tpPotMofN"
        Me.tpPotMofN.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPotMofN.Size = New System.Drawing.Size(645, 276)
        Me.tpPotMofN.TabIndex = 1
        Me.tpPotMofN.Text = "Potential"
        '
        'btnDelPotMofNs
        '
        Me.btnDelPotMofNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelPotMofNs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPotMofNs.Location = New System.Drawing.Point(529, 272)
        Me.btnDelPotMofNs.Name = "btnDelPotMofNs"
        Me.btnDelPotMofNs.Size = New System.Drawing.Size(56, 23)
        Me.btnDelPotMofNs.TabIndex = 23
        Me.btnDelPotMofNs.Text = "Delete"
        Me.btnDelPotMofNs.UseVisualStyleBackColor = True
        '
        'btnCreatePotMofNFromSel
        '
        Me.btnCreatePotMofNFromSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePotMofNFromSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePotMofNFromSel.Location = New System.Drawing.Point(373, 272)
        Me.btnCreatePotMofNFromSel.Name = "btnCreatePotMofNFromSel"
        Me.btnCreatePotMofNFromSel.Size = New System.Drawing.Size(150, 23)
        Me.btnCreatePotMofNFromSel.TabIndex = 22
        Me.btnCreatePotMofNFromSel.Text = "Create From Selected"
        Me.toolTip.SetToolTip(Me.btnCreatePotMofNFromSel, "Creates a new potential M of N term containing every selected (not checked) model" &
        " and subechelon function.")
        Me.btnCreatePotMofNFromSel.UseVisualStyleBackColor = True
        '
        'btnAddPotMofN
        '
        Me.btnAddPotMofN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPotMofN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPotMofN.Location = New System.Drawing.Point(591, 272)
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
        Me.gridPotMofNTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPotMofNTerms.AllowFiltering = True
        Me.gridPotMofNTerms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPotMofNTerms.AutoClipboard = True
        Me.gridPotMofNTerms.AutoGenerateColumns = False
        Me.gridPotMofNTerms.ColumnInfo = resources.GetString("gridPotMofNTerms.ColumnInfo")
        Me.gridPotMofNTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.gridPotMofNTerms.DataSource = Me.MofNCutsetBindingSource
        Me.gridPotMofNTerms.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridPotMofNTerms.ExtendLastCol = True
        Me.gridPotMofNTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPotMofNTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridPotMofNTerms.Name = "gridPotMofNTerms"
        Me.gridPotMofNTerms.Rows.Count = 1
        Me.gridPotMofNTerms.Rows.DefaultSize = 17
        Me.gridPotMofNTerms.ShowCellLabels = True
        Me.gridPotMofNTerms.Size = New System.Drawing.Size(639, 271)
        Me.gridPotMofNTerms.StyleInfo = resources.GetString("gridPotMofNTerms.StyleInfo")
        Me.gridPotMofNTerms.TabIndex = 1
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 5)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.gbSubEchFuncs)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.gbModFuncs)
        Me.SplitContainer3.Size = New System.Drawing.Size(322, 540)
        Me.SplitContainer3.SplitterDistance = 220
        Me.SplitContainer3.TabIndex = 6
        '
        'gbSubEchFuncs
        '
        Me.gbSubEchFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSubEchFuncs.Controls.Add(Me.gridSubEchFuncs)
        Me.gbSubEchFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSubEchFuncs.ForeColor = System.Drawing.Color.Black
        Me.gbSubEchFuncs.Location = New System.Drawing.Point(0, 3)
        Me.gbSubEchFuncs.Name = "gbSubEchFuncs"
        Me.gbSubEchFuncs.Size = New System.Drawing.Size(317, 214)
        Me.gbSubEchFuncs.TabIndex = 0
        Me.gbSubEchFuncs.TabStop = False
        Me.gbSubEchFuncs.Text = "Subechelon Functions"
        '
        'gridSubEchFuncs
        '
        Me.gridSubEchFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSubEchFuncs.AllowFiltering = True
        Me.gridSubEchFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSubEchFuncs.AutoClipboard = True
        Me.gridSubEchFuncs.AutoGenerateColumns = False
        Me.gridSubEchFuncs.ColumnInfo = "3,1,1,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:100;Name:""StringID"";Caption:""Name"";Style:""DataType:System.String;Te" &
    "xtAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:54;Name:""Echelon"";Caption:""Echelon"";AllowEditing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridSubEchFuncs.DataSource = Me.EchelonFunctionBindingSource
        Me.gridSubEchFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridSubEchFuncs.ExtendLastCol = True
        Me.gridSubEchFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridSubEchFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSubEchFuncs.Location = New System.Drawing.Point(9, 19)
        Me.gridSubEchFuncs.Name = "gridSubEchFuncs"
        Me.gridSubEchFuncs.Rows.Count = 1
        Me.gridSubEchFuncs.Rows.DefaultSize = 17
        Me.gridSubEchFuncs.ShowCellLabels = True
        Me.gridSubEchFuncs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridSubEchFuncs.Size = New System.Drawing.Size(302, 189)
        Me.gridSubEchFuncs.TabIndex = 0
        '
        'gbModFuncs
        '
        Me.gbModFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbModFuncs.Controls.Add(Me.gridModFuncs)
        Me.gbModFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbModFuncs.ForeColor = System.Drawing.Color.Black
        Me.gbModFuncs.Location = New System.Drawing.Point(3, 3)
        Me.gbModFuncs.Name = "gbModFuncs"
        Me.gbModFuncs.Size = New System.Drawing.Size(314, 310)
        Me.gbModFuncs.TabIndex = 3
        Me.gbModFuncs.TabStop = False
        Me.gbModFuncs.Text = "Model Functions"
        '
        'gridModFuncs
        '
        Me.gridModFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridModFuncs.AllowFiltering = True
        Me.gridModFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridModFuncs.AutoClipboard = True
        Me.gridModFuncs.AutoGenerateColumns = False
        Me.gridModFuncs.ColumnInfo = resources.GetString("gridModFuncs.ColumnInfo")
        Me.gridModFuncs.DataSource = Me.ModelFunctionBindingSource
        Me.gridModFuncs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridModFuncs.ExtendLastCol = True
        Me.gridModFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gridModFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridModFuncs.Location = New System.Drawing.Point(6, 19)
        Me.gridModFuncs.Name = "gridModFuncs"
        Me.gridModFuncs.Rows.Count = 1
        Me.gridModFuncs.Rows.DefaultSize = 17
        Me.gridModFuncs.ShowCellLabels = True
        Me.gridModFuncs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridModFuncs.Size = New System.Drawing.Size(302, 285)
        Me.gridModFuncs.StyleInfo = resources.GetString("gridModFuncs.StyleInfo")
        Me.gridModFuncs.TabIndex = 4
        '
        'frmEditEchelonFunctionEquations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1012, 648)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 525)
        Me.Name = "frmEditEchelonFunctionEquations"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Echelon Function Equations"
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
        CType(Me.gridEchFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EchelonFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCutsets.ResumeLayout(False)
        Me.tcCutsets.ResumeLayout(False)
        Me.tpSimpleTerms.ResumeLayout(False)
        Me.tcSimpleTerms.ResumeLayout(False)
        Me.tpCurrSimple.ResumeLayout(False)
        CType(Me.gridCurrSimpleTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SimpleCutsetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPotSimple.ResumeLayout(False)
        CType(Me.gridPotSimpleTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpParallelTerms.ResumeLayout(False)
        Me.tcParTerms.ResumeLayout(False)
        Me.tpCurrParallel.ResumeLayout(False)
        CType(Me.gridCurrParTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPotParallel.ResumeLayout(False)
        CType(Me.gridPotParTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpMofNTerms.ResumeLayout(False)
        Me.tcMofNTerms.ResumeLayout(False)
        Me.tpCurrMofN.ResumeLayout(False)
        CType(Me.gridCurrMofNTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MofNCutsetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPotMofN.ResumeLayout(False)
        CType(Me.gridPotMofNTerms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.gbSubEchFuncs.ResumeLayout(False)
        CType(Me.gridSubEchFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbModFuncs.ResumeLayout(False)
        CType(Me.gridModFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
