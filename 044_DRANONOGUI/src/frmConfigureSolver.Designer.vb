<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureSolver
    Inherits TMOForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureSolver))
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.splitEvalFtns = New System.Windows.Forms.SplitContainer()
        Me.btnEditEvaler = New System.Windows.Forms.Button()
        Me.comboEvaler = New System.Windows.Forms.ComboBox()
        Me.labEvaler = New System.Windows.Forms.Label()
        Me.btnEditFtnsAssess = New System.Windows.Forms.Button()
        Me.comboFtnsAssess = New System.Windows.Forms.ComboBox()
        Me.labFtnsAssess = New System.Windows.Forms.Label()
        Me.btnNotes = New System.Windows.Forms.Button()
        Me.labName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.SolverInterfaceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tcAlgorithmMain = New System.Windows.Forms.TabControl()
        Me.tpAlgorithm = New System.Windows.Forms.TabPage()
        Me.tpResponseGroups = New System.Windows.Forms.TabPage()
        Me.splitGroupFromResps = New System.Windows.Forms.SplitContainer()
        Me.gbRespFuncGroups = New Common.CustomControls.ImageGroupBox()
        Me.gridRFGroups = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ResponseFunctionGroupBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panRFGps = New System.Windows.Forms.Panel()
        Me.btnRemRFGroup = New System.Windows.Forms.Button()
        Me.btnAddRFGroup = New System.Windows.Forms.Button()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.splitRespFuncs = New System.Windows.Forms.SplitContainer()
        Me.gbGroupRespFuncs = New Common.Identified.GUI.StringIDBoundGroupBox()
        Me.gridGroupFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ResponseFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbUnusedRespFuncs = New Common.CustomControls.ImageGroupBox()
        Me.gridUnusedRespFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tplMoveBtns = New System.Windows.Forms.TableLayoutPanel()
        Me.btnMoveAllIntoRFGroup = New System.Windows.Forms.Button()
        Me.btnMoveAllOutOfRFGroup = New System.Windows.Forms.Button()
        Me.btnMoveIntoGroup = New System.Windows.Forms.Button()
        Me.btnMoveOutOfGroup = New System.Windows.Forms.Button()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitEvalFtns.Panel1.SuspendLayout()
        Me.splitEvalFtns.Panel2.SuspendLayout()
        Me.splitEvalFtns.SuspendLayout()
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcAlgorithmMain.SuspendLayout()
        Me.tpResponseGroups.SuspendLayout()
        Me.splitGroupFromResps.Panel1.SuspendLayout()
        Me.splitGroupFromResps.Panel2.SuspendLayout()
        Me.splitGroupFromResps.SuspendLayout()
        Me.gbRespFuncGroups.SuspendLayout()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panRFGps.SuspendLayout()
        Me.splitRespFuncs.Panel1.SuspendLayout()
        Me.splitRespFuncs.Panel2.SuspendLayout()
        Me.splitRespFuncs.SuspendLayout()
        Me.gbGroupRespFuncs.SuspendLayout()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbUnusedRespFuncs.SuspendLayout()
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tplMoveBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(4110, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(4029, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 717)
        Me.panFormBtns.Size = New System.Drawing.Size(1174, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 746)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 746)
        Me.tspBottom.Size = New System.Drawing.Size(1174, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1174, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 746)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1174, 49)
        '
        'splitMain
        '
        Me.splitMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 49)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.splitEvalFtns)
        Me.splitMain.Panel1.Controls.Add(Me.btnNotes)
        Me.splitMain.Panel1.Controls.Add(Me.labName)
        Me.splitMain.Panel1.Controls.Add(Me.txtName)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.tcAlgorithmMain)
        Me.splitMain.Size = New System.Drawing.Size(1174, 668)
        Me.splitMain.SplitterDistance = 88
        Me.splitMain.TabIndex = 11
        '
        'splitEvalFtns
        '
        Me.splitEvalFtns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splitEvalFtns.Location = New System.Drawing.Point(0, 38)
        Me.splitEvalFtns.Name = "splitEvalFtns"
        '
        'splitEvalFtns.Panel1
        '
        Me.splitEvalFtns.Panel1.Controls.Add(Me.btnEditEvaler)
        Me.splitEvalFtns.Panel1.Controls.Add(Me.comboEvaler)
        Me.splitEvalFtns.Panel1.Controls.Add(Me.labEvaler)
        '
        'splitEvalFtns.Panel2
        '
        Me.splitEvalFtns.Panel2.Controls.Add(Me.btnEditFtnsAssess)
        Me.splitEvalFtns.Panel2.Controls.Add(Me.comboFtnsAssess)
        Me.splitEvalFtns.Panel2.Controls.Add(Me.labFtnsAssess)
        Me.splitEvalFtns.Size = New System.Drawing.Size(1146, 43)
        Me.splitEvalFtns.SplitterDistance = 536
        Me.splitEvalFtns.TabIndex = 0
        '
        'btnEditEvaler
        '
        Me.btnEditEvaler.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditEvaler.Image = CType(resources.GetObject("btnEditEvaler.Image"), System.Drawing.Image)
        Me.btnEditEvaler.Location = New System.Drawing.Point(469, 7)
        Me.btnEditEvaler.Name = "btnEditEvaler"
        Me.btnEditEvaler.Size = New System.Drawing.Size(26, 26)
        Me.btnEditEvaler.TabIndex = 4
        Me.btnEditEvaler.UseVisualStyleBackColor = True
        '
        'comboEvaler
        '
        Me.comboEvaler.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboEvaler.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEvaler.FormattingEnabled = True
        Me.comboEvaler.Location = New System.Drawing.Point(61, 10)
        Me.comboEvaler.Name = "comboEvaler"
        Me.comboEvaler.Size = New System.Drawing.Size(402, 21)
        Me.comboEvaler.TabIndex = 3
        '
        'labEvaler
        '
        Me.labEvaler.AutoSize = True
        Me.labEvaler.Location = New System.Drawing.Point(3, 14)
        Me.labEvaler.Name = "labEvaler"
        Me.labEvaler.Size = New System.Drawing.Size(52, 13)
        Me.labEvaler.TabIndex = 2
        Me.labEvaler.Text = "Evaluator"
        '
        'btnEditFtnsAssess
        '
        Me.btnEditFtnsAssess.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditFtnsAssess.Image = CType(resources.GetObject("btnEditFtnsAssess.Image"), System.Drawing.Image)
        Me.btnEditFtnsAssess.Location = New System.Drawing.Point(538, 7)
        Me.btnEditFtnsAssess.Name = "btnEditFtnsAssess"
        Me.btnEditFtnsAssess.Size = New System.Drawing.Size(26, 26)
        Me.btnEditFtnsAssess.TabIndex = 4
        Me.btnEditFtnsAssess.UseVisualStyleBackColor = True
        '
        'comboFtnsAssess
        '
        Me.comboFtnsAssess.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboFtnsAssess.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFtnsAssess.FormattingEnabled = True
        Me.comboFtnsAssess.Location = New System.Drawing.Point(99, 10)
        Me.comboFtnsAssess.Name = "comboFtnsAssess"
        Me.comboFtnsAssess.Size = New System.Drawing.Size(433, 21)
        Me.comboFtnsAssess.TabIndex = 3
        '
        'labFtnsAssess
        '
        Me.labFtnsAssess.AutoSize = True
        Me.labFtnsAssess.Location = New System.Drawing.Point(8, 14)
        Me.labFtnsAssess.Name = "labFtnsAssess"
        Me.labFtnsAssess.Size = New System.Drawing.Size(85, 13)
        Me.labFtnsAssess.TabIndex = 2
        Me.labFtnsAssess.Text = "Fitness Assessor"
        '
        'btnNotes
        '
        Me.btnNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotes.Location = New System.Drawing.Point(1063, 10)
        Me.btnNotes.Name = "btnNotes"
        Me.btnNotes.Size = New System.Drawing.Size(71, 23)
        Me.btnNotes.TabIndex = 0
        Me.btnNotes.Text = "Edit Notes"
        Me.btnNotes.UseVisualStyleBackColor = True
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Location = New System.Drawing.Point(3, 15)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(35, 13)
        Me.labName.TabIndex = 1
        Me.labName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverInterfaceBindingSource, "StringID", True))
        Me.txtName.Location = New System.Drawing.Point(61, 12)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(977, 20)
        Me.txtName.TabIndex = 0
        '
        'SolverInterfaceBindingSource
        '
        Me.SolverInterfaceBindingSource.DataSource = GetType(SolverInterface)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Controls.Add(Me.tpAlgorithm)
        Me.tcAlgorithmMain.Controls.Add(Me.tpResponseGroups)
        Me.tcAlgorithmMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcAlgorithmMain.ImageList = Me.ilErrors
        Me.tcAlgorithmMain.Location = New System.Drawing.Point(0, 0)
        Me.tcAlgorithmMain.Name = "tcAlgorithmMain"
        Me.tcAlgorithmMain.SelectedIndex = 0
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(1170, 572)
        Me.tcAlgorithmMain.TabIndex = 0
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Location = New System.Drawing.Point(4, 22)
        Me.tpAlgorithm.Name = "tpAlgorithm"
        Me.tpAlgorithm.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAlgorithm.Size = New System.Drawing.Size(1162, 546)
        Me.tpAlgorithm.TabIndex = 0
        Me.tpAlgorithm.Text = "Algorithm"
        Me.tpAlgorithm.UseVisualStyleBackColor = True
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.AutoScroll = True
        Me.tpResponseGroups.Controls.Add(Me.splitGroupFromResps)
        Me.tpResponseGroups.Location = New System.Drawing.Point(4, 22)
        Me.tpResponseGroups.Name = "tpResponseGroups"
        Me.tpResponseGroups.Size = New System.Drawing.Size(1162, 546)
        Me.tpResponseGroups.TabIndex = 1
        Me.tpResponseGroups.Text = "Response Groups"
        Me.tpResponseGroups.UseVisualStyleBackColor = True
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitGroupFromResps.Location = New System.Drawing.Point(0, 0)
        Me.splitGroupFromResps.Name = "splitGroupFromResps"
        '
        'splitGroupFromResps.Panel1
        '
        Me.splitGroupFromResps.Panel1.Controls.Add(Me.gbRespFuncGroups)
        '
        'splitGroupFromResps.Panel2
        '
        Me.splitGroupFromResps.Panel2.Controls.Add(Me.splitRespFuncs)
        Me.splitGroupFromResps.Size = New System.Drawing.Size(1162, 546)
        Me.splitGroupFromResps.SplitterDistance = 277
        Me.splitGroupFromResps.TabIndex = 2
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Controls.Add(Me.gridRFGroups)
        Me.gbRespFuncGroups.Controls.Add(Me.panRFGps)
        Me.gbRespFuncGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRespFuncGroups.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbRespFuncGroups.Image = Nothing
        Me.gbRespFuncGroups.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopRight
        Me.gbRespFuncGroups.ImageIndex = -1
        Me.gbRespFuncGroups.ImageList = Me.ilErrors
        Me.gbRespFuncGroups.Location = New System.Drawing.Point(0, 0)
        Me.gbRespFuncGroups.Name = "gbRespFuncGroups"
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(277, 546)
        Me.gbRespFuncGroups.TabIndex = 1
        Me.gbRespFuncGroups.TabStop = False
        Me.gbRespFuncGroups.Text = "Response Function Groups"
        '
        'gridRFGroups
        '
        Me.gridRFGroups.AllowDelete = True
        Me.gridRFGroups.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridRFGroups.AutoClipboard = True
        Me.gridRFGroups.AutoGenerateColumns = False
        Me.gridRFGroups.ColumnInfo = resources.GetString("gridRFGroups.ColumnInfo")
        Me.gridRFGroups.DataSource = Me.ResponseFunctionGroupBindingSource
        Me.gridRFGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRFGroups.ExtendLastCol = True
        Me.gridRFGroups.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridRFGroups.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRFGroups.Location = New System.Drawing.Point(3, 16)
        Me.gridRFGroups.Name = "gridRFGroups"
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridRFGroups.ShowCellLabels = True
        Me.gridRFGroups.Size = New System.Drawing.Size(271, 495)
        Me.gridRFGroups.StyleInfo = resources.GetString("gridRFGroups.StyleInfo")
        Me.gridRFGroups.TabIndex = 0
        '
        'ResponseFunctionGroupBindingSource
        '
        Me.ResponseFunctionGroupBindingSource.DataSource = GetType(ResponseFunctionGroup)
        '
        'panRFGps
        '
        Me.panRFGps.Controls.Add(Me.btnRemRFGroup)
        Me.panRFGps.Controls.Add(Me.btnAddRFGroup)
        Me.panRFGps.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panRFGps.Location = New System.Drawing.Point(3, 511)
        Me.panRFGps.Name = "panRFGps"
        Me.panRFGps.Size = New System.Drawing.Size(271, 32)
        Me.panRFGps.TabIndex = 2
        '
        'btnRemRFGroup
        '
        Me.btnRemRFGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemRFGroup.Location = New System.Drawing.Point(151, 6)
        Me.btnRemRFGroup.Name = "btnRemRFGroup"
        Me.btnRemRFGroup.Size = New System.Drawing.Size(58, 23)
        Me.btnRemRFGroup.TabIndex = 1
        Me.btnRemRFGroup.Text = "Remove"
        Me.btnRemRFGroup.UseVisualStyleBackColor = True
        '
        'btnAddRFGroup
        '
        Me.btnAddRFGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddRFGroup.Location = New System.Drawing.Point(215, 6)
        Me.btnAddRFGroup.Name = "btnAddRFGroup"
        Me.btnAddRFGroup.Size = New System.Drawing.Size(53, 23)
        Me.btnAddRFGroup.TabIndex = 1
        Me.btnAddRFGroup.Text = "Add"
        Me.btnAddRFGroup.UseVisualStyleBackColor = True
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(13, 13)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitRespFuncs.Location = New System.Drawing.Point(0, 0)
        Me.splitRespFuncs.Name = "splitRespFuncs"
        '
        'splitRespFuncs.Panel1
        '
        Me.splitRespFuncs.Panel1.Controls.Add(Me.gbGroupRespFuncs)
        '
        'splitRespFuncs.Panel2
        '
        Me.splitRespFuncs.Panel2.Controls.Add(Me.gbUnusedRespFuncs)
        Me.splitRespFuncs.Panel2.Controls.Add(Me.tplMoveBtns)
        Me.splitRespFuncs.Size = New System.Drawing.Size(881, 546)
        Me.splitRespFuncs.SplitterDistance = 426
        Me.splitRespFuncs.TabIndex = 3
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Controls.Add(Me.gridGroupFuncs)
        Me.gbGroupRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbGroupRespFuncs.EmptyString = "Response Functions"
        Me.gbGroupRespFuncs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbGroupRespFuncs.Location = New System.Drawing.Point(0, 0)
        Me.gbGroupRespFuncs.Name = "gbGroupRespFuncs"
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(426, 546)
        Me.gbGroupRespFuncs.StringIdentified = Nothing
        Me.gbGroupRespFuncs.TabIndex = 2
        Me.gbGroupRespFuncs.TabStop = False
        Me.gbGroupRespFuncs.TemplateString = "Response Functions of ""%s"""
        Me.gbGroupRespFuncs.Text = "Response Functions"
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridGroupFuncs.AllowEditing = False
        Me.gridGroupFuncs.AutoClipboard = True
        Me.gridGroupFuncs.AutoGenerateColumns = False
        Me.gridGroupFuncs.ColumnInfo = "3,1,0,0,0,95,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:253;Name:""ResponseFunction"";Caption:""Response " & _
    "Function"";Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Owner"";Caption:""Owner"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridGroupFuncs.DataSource = Me.ResponseFunctionBindingSource
        Me.gridGroupFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridGroupFuncs.ExtendLastCol = True
        Me.gridGroupFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridGroupFuncs.Location = New System.Drawing.Point(3, 16)
        Me.gridGroupFuncs.Name = "gridGroupFuncs"
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridGroupFuncs.ShowCellLabels = True
        Me.gridGroupFuncs.Size = New System.Drawing.Size(420, 527)
        Me.gridGroupFuncs.TabIndex = 1
        '
        'ResponseFunctionBindingSource
        '
        Me.ResponseFunctionBindingSource.DataSource = GetType(ResponseFunction)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Controls.Add(Me.gridUnusedRespFuncs)
        Me.gbUnusedRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbUnusedRespFuncs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbUnusedRespFuncs.Image = Nothing
        Me.gbUnusedRespFuncs.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopRight
        Me.gbUnusedRespFuncs.ImageIndex = -1
        Me.gbUnusedRespFuncs.ImageList = Me.ilErrors
        Me.gbUnusedRespFuncs.Location = New System.Drawing.Point(28, 0)
        Me.gbUnusedRespFuncs.Name = "gbUnusedRespFuncs"
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(423, 546)
        Me.gbUnusedRespFuncs.TabIndex = 3
        Me.gbUnusedRespFuncs.TabStop = False
        Me.gbUnusedRespFuncs.Text = "Unused Response Functions"
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUnusedRespFuncs.AutoClipboard = True
        Me.gridUnusedRespFuncs.AutoGenerateColumns = False
        Me.gridUnusedRespFuncs.ColumnInfo = "3,1,0,0,0,95,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:255;Name:""ResponseFunction"";Caption:""Response Function" & _
    """;Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""Owner"";Caption:""Owner"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridUnusedRespFuncs.DataSource = Me.ResponseFunctionBindingSource
        Me.gridUnusedRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUnusedRespFuncs.ExtendLastCol = True
        Me.gridUnusedRespFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUnusedRespFuncs.Location = New System.Drawing.Point(3, 16)
        Me.gridUnusedRespFuncs.Name = "gridUnusedRespFuncs"
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.gridUnusedRespFuncs.ShowCellLabels = True
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(417, 527)
        Me.gridUnusedRespFuncs.TabIndex = 2
        '
        'tplMoveBtns
        '
        Me.tplMoveBtns.ColumnCount = 1
        Me.tplMoveBtns.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tplMoveBtns.Controls.Add(Me.btnMoveAllIntoRFGroup, 0, 1)
        Me.tplMoveBtns.Controls.Add(Me.btnMoveAllOutOfRFGroup, 0, 4)
        Me.tplMoveBtns.Controls.Add(Me.btnMoveIntoGroup, 0, 2)
        Me.tplMoveBtns.Controls.Add(Me.btnMoveOutOfGroup, 0, 3)
        Me.tplMoveBtns.Dock = System.Windows.Forms.DockStyle.Left
        Me.tplMoveBtns.Location = New System.Drawing.Point(0, 0)
        Me.tplMoveBtns.Name = "tplMoveBtns"
        Me.tplMoveBtns.RowCount = 6
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tplMoveBtns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tplMoveBtns.Size = New System.Drawing.Size(28, 546)
        Me.tplMoveBtns.TabIndex = 1
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveAllIntoRFGroup.Image = CType(resources.GetObject("btnMoveAllIntoRFGroup.Image"), System.Drawing.Image)
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(3, 216)
        Me.btnMoveAllIntoRFGroup.Name = "btnMoveAllIntoRFGroup"
        Me.btnMoveAllIntoRFGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveAllIntoRFGroup.TabIndex = 0
        Me.btnMoveAllIntoRFGroup.UseVisualStyleBackColor = True
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveAllOutOfRFGroup.Image = CType(resources.GetObject("btnMoveAllOutOfRFGroup.Image"), System.Drawing.Image)
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(3, 306)
        Me.btnMoveAllOutOfRFGroup.Name = "btnMoveAllOutOfRFGroup"
        Me.btnMoveAllOutOfRFGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveAllOutOfRFGroup.TabIndex = 0
        Me.btnMoveAllOutOfRFGroup.UseVisualStyleBackColor = True
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveIntoGroup.Image = CType(resources.GetObject("btnMoveIntoGroup.Image"), System.Drawing.Image)
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(3, 246)
        Me.btnMoveIntoGroup.Name = "btnMoveIntoGroup"
        Me.btnMoveIntoGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveIntoGroup.TabIndex = 0
        Me.btnMoveIntoGroup.UseVisualStyleBackColor = True
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveOutOfGroup.Image = CType(resources.GetObject("btnMoveOutOfGroup.Image"), System.Drawing.Image)
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(3, 276)
        Me.btnMoveOutOfGroup.Name = "btnMoveOutOfGroup"
        Me.btnMoveOutOfGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveOutOfGroup.TabIndex = 0
        Me.btnMoveOutOfGroup.UseVisualStyleBackColor = True
        '
        'frmConfigureSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1174, 768)
        Me.Controls.Add(Me.splitMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureSolver"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Solver Configuration"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.splitMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.PerformLayout()
        Me.splitEvalFtns.Panel2.ResumeLayout(False)
        Me.splitEvalFtns.Panel2.PerformLayout()
        Me.splitEvalFtns.ResumeLayout(False)
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcAlgorithmMain.ResumeLayout(False)
        Me.tpResponseGroups.ResumeLayout(False)
        Me.splitGroupFromResps.Panel1.ResumeLayout(False)
        Me.splitGroupFromResps.Panel2.ResumeLayout(False)
        Me.splitGroupFromResps.ResumeLayout(False)
        Me.gbRespFuncGroups.ResumeLayout(False)
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panRFGps.ResumeLayout(False)
        Me.splitRespFuncs.Panel1.ResumeLayout(False)
        Me.splitRespFuncs.Panel2.ResumeLayout(False)
        Me.splitRespFuncs.ResumeLayout(False)
        Me.gbGroupRespFuncs.ResumeLayout(False)
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbUnusedRespFuncs.ResumeLayout(False)
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tplMoveBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnEditEvaler As System.Windows.Forms.Button
    Protected Friend WithEvents comboEvaler As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labEvaler As System.Windows.Forms.Label
    Protected Friend WithEvents splitEvalFtns As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnEditFtnsAssess As System.Windows.Forms.Button
    Protected Friend WithEvents comboFtnsAssess As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labFtnsAssess As System.Windows.Forms.Label
    Protected Friend WithEvents SolverInterfaceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcAlgorithmMain As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpAlgorithm As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpResponseGroups As System.Windows.Forms.TabPage
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents ResponseFunctionGroupBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridRFGroups As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ResponseFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents splitGroupFromResps As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents splitRespFuncs As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnMoveOutOfGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnMoveIntoGroup As System.Windows.Forms.Button
    Protected Friend WithEvents gbGroupRespFuncs As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gbUnusedRespFuncs As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents gbRespFuncGroups As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents btnMoveAllOutOfRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnMoveAllIntoRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnRemRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents gridUnusedRespFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridGroupFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents panRFGps As System.Windows.Forms.Panel
    Protected Friend WithEvents tplMoveBtns As System.Windows.Forms.TableLayoutPanel
End Class
