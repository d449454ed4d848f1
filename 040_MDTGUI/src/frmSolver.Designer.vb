<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolver
    Inherits MDTSolverForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSolver))
        Me.labSolverName = New System.Windows.Forms.Label()
        Me.txtSolverName = New System.Windows.Forms.TextBox()
        Me.SolverBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.btnResetEvalConcur = New System.Windows.Forms.Button()
        Me.ckbStoreDiscards = New System.Windows.Forms.CheckBox()
        Me.ckbPrintPop = New System.Windows.Forms.CheckBox()
        Me.labEvalConcur = New System.Windows.Forms.Label()
        Me.labHistLen = New System.Windows.Forms.Label()
        Me.btnSetEvalConcurTo1 = New System.Windows.Forms.Button()
        Me.cscFieldsFromGroups = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspRespGps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.splitGroupsFromFuncs = New System.Windows.Forms.SplitContainer()
        Me.gbRespGps = New Common.CustomControls.ImageGroupBox()
        Me.gridRFGps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.splitUsedFromUnused = New System.Windows.Forms.SplitContainer()
        Me.gbRespFuncs = New Common.CustomControls.ImageGroupBox()
        Me.gridGroupFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.gbUnusedRespFuncs = New Common.CustomControls.ImageGroupBox()
        Me.gridUnusedRespFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.tplMoveBtns = New System.Windows.Forms.TableLayoutPanel()
        Me.btnMoveAllIntoRFGroup = New System.Windows.Forms.Button()
        Me.btnMoveAllOutOfRFGroup = New System.Windows.Forms.Button()
        Me.btnMoveIntoGroup = New System.Windows.Forms.Button()
        Me.btnMoveOutOfGroup = New System.Windows.Forms.Button()
        Me.cspFields = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panFields = New System.Windows.Forms.Panel()
        Me.txtPopSize = New System.Windows.Forms.TextBox()
        Me.labPopSize = New System.Windows.Forms.Label()
        Me.btnViewLogFile = New System.Windows.Forms.Button()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.labLogFile = New System.Windows.Forms.Label()
        Me.comboLogLevel = New System.Windows.Forms.ComboBox()
        Me.labLogLevel = New System.Windows.Forms.Label()
        Me.txtHistLen = New System.Windows.Forms.TextBox()
        Me.txtEvalConcur = New System.Windows.Forms.TextBox()
        Me.txtRandSeed = New System.Windows.Forms.TextBox()
        Me.labRandSeed = New System.Windows.Forms.Label()
        CType(Me.SolverBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cscFieldsFromGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cscFieldsFromGroups.SuspendLayout()
        Me.cspRespGps.SuspendLayout()
        CType(Me.splitGroupsFromFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGroupsFromFuncs.Panel1.SuspendLayout()
        Me.splitGroupsFromFuncs.Panel2.SuspendLayout()
        Me.splitGroupsFromFuncs.SuspendLayout()
        Me.gbRespGps.SuspendLayout()
        CType(Me.gridRFGps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitUsedFromUnused, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitUsedFromUnused.Panel1.SuspendLayout()
        Me.splitUsedFromUnused.Panel2.SuspendLayout()
        Me.splitUsedFromUnused.SuspendLayout()
        Me.gbRespFuncs.SuspendLayout()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbUnusedRespFuncs.SuspendLayout()
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tplMoveBtns.SuspendLayout()
        Me.cspFields.SuspendLayout()
        Me.panFields.SuspendLayout()
        Me.SuspendLayout()
        '
        'SolverBindingSource
        '
        Me.SolverBindingSource.DataSource = GetType(Solver)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 828)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 828)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 828)
        '
        'labSolverName
        '
        Me.labSolverName.AutoSize = True
        Me.labSolverName.Location = New System.Drawing.Point(3, 9)
        Me.labSolverName.Name = "labSolverName"
        Me.labSolverName.Size = New System.Drawing.Size(35, 13)
        Me.labSolverName.TabIndex = 6
        Me.labSolverName.Text = "Name"
        '
        'txtSolverName
        '
        Me.txtSolverName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSolverName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "StringID", True))
        Me.txtSolverName.Location = New System.Drawing.Point(55, 6)
        Me.txtSolverName.Name = "txtSolverName"
        Me.txtSolverName.Size = New System.Drawing.Size(865, 20)
        Me.txtSolverName.TabIndex = 7
        '
        'labNotes
        '
        Me.labNotes.AutoSize = True
        Me.labNotes.Location = New System.Drawing.Point(3, 59)
        Me.labNotes.Name = "labNotes"
        Me.labNotes.Size = New System.Drawing.Size(35, 13)
        Me.labNotes.TabIndex = 6
        Me.labNotes.Text = "Notes"
        '
        'txtNotes
        '
        Me.txtNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "Notes", True))
        Me.txtNotes.Location = New System.Drawing.Point(55, 32)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(865, 66)
        Me.txtNotes.TabIndex = 7
        '
        'btnResetEvalConcur
        '
        Me.btnResetEvalConcur.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetEvalConcur.Image = CType(resources.GetObject("btnResetEvalConcur.Image"), System.Drawing.Image)
        Me.btnResetEvalConcur.Location = New System.Drawing.Point(894, 153)
        Me.btnResetEvalConcur.Name = "btnResetEvalConcur"
        Me.btnResetEvalConcur.Size = New System.Drawing.Size(26, 23)
        Me.btnResetEvalConcur.TabIndex = 50
        Me.toolTip.SetToolTip(Me.btnResetEvalConcur, "Reset to the number of processors available.")
        Me.btnResetEvalConcur.UseVisualStyleBackColor = True
        '
        'ckbStoreDiscards
        '
        Me.ckbStoreDiscards.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbStoreDiscards.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ckbStoreDiscards.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.SolverBindingSource, "StoreDiscards", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbStoreDiscards.Location = New System.Drawing.Point(5, 242)
        Me.ckbStoreDiscards.Name = "ckbStoreDiscards"
        Me.ckbStoreDiscards.Size = New System.Drawing.Size(916, 24)
        Me.ckbStoreDiscards.TabIndex = 49
        Me.ckbStoreDiscards.Text = "Store all Generated Designs Internally"
        Me.ckbStoreDiscards.UseVisualStyleBackColor = True
        '
        'ckbPrintPop
        '
        Me.ckbPrintPop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbPrintPop.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ckbPrintPop.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.SolverBindingSource, "PrintEachPop", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ckbPrintPop.Location = New System.Drawing.Point(5, 217)
        Me.ckbPrintPop.Name = "ckbPrintPop"
        Me.ckbPrintPop.Size = New System.Drawing.Size(916, 19)
        Me.ckbPrintPop.TabIndex = 48
        Me.ckbPrintPop.Text = "Print Each Population to a File"
        Me.ckbPrintPop.UseVisualStyleBackColor = True
        '
        'labEvalConcur
        '
        Me.labEvalConcur.AutoSize = True
        Me.labEvalConcur.Location = New System.Drawing.Point(6, 158)
        Me.labEvalConcur.Name = "labEvalConcur"
        Me.labEvalConcur.Size = New System.Drawing.Size(120, 13)
        Me.labEvalConcur.TabIndex = 44
        Me.labEvalConcur.Text = "Evaluation Concurrency"
        '
        'labHistLen
        '
        Me.labHistLen.AutoSize = True
        Me.labHistLen.Location = New System.Drawing.Point(6, 191)
        Me.labHistLen.Name = "labHistLen"
        Me.labHistLen.Size = New System.Drawing.Size(75, 13)
        Me.labHistLen.TabIndex = 46
        Me.labHistLen.Text = "History Length"
        '
        'btnSetEvalConcurTo1
        '
        Me.btnSetEvalConcurTo1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetEvalConcurTo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetEvalConcurTo1.Location = New System.Drawing.Point(862, 153)
        Me.btnSetEvalConcurTo1.Name = "btnSetEvalConcurTo1"
        Me.btnSetEvalConcurTo1.Size = New System.Drawing.Size(26, 23)
        Me.btnSetEvalConcurTo1.TabIndex = 50
        Me.btnSetEvalConcurTo1.Text = "1"
        Me.toolTip.SetToolTip(Me.btnSetEvalConcurTo1, "Reset to 1 concurrent evaluation.")
        Me.btnSetEvalConcurTo1.UseVisualStyleBackColor = True
        '
        'cscFieldsFromGroups
        '
        Me.cscFieldsFromGroups.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cscFieldsFromGroups.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cscFieldsFromGroups.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cscFieldsFromGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cscFieldsFromGroups.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cscFieldsFromGroups.Location = New System.Drawing.Point(0, 49)
        Me.cscFieldsFromGroups.Name = "cscFieldsFromGroups"
        Me.cscFieldsFromGroups.Panels.Add(Me.cspRespGps)
        Me.cscFieldsFromGroups.Panels.Add(Me.cspFields)
        Me.cscFieldsFromGroups.Size = New System.Drawing.Size(957, 779)
        Me.cscFieldsFromGroups.TabIndex = 51
        '
        'cspRespGps
        '
        Me.cspRespGps.Collapsible = True
        Me.cspRespGps.Controls.Add(Me.splitGroupsFromFuncs)
        Me.cspRespGps.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspRespGps.Height = 355
        Me.cspRespGps.Location = New System.Drawing.Point(0, 452)
        Me.cspRespGps.Name = "cspRespGps"
        Me.cspRespGps.Size = New System.Drawing.Size(957, 327)
        Me.cspRespGps.SizeRatio = 45.77R
        Me.cspRespGps.TabIndex = 0
        Me.cspRespGps.Text = "Response Groups"
        '
        'splitGroupsFromFuncs
        '
        Me.splitGroupsFromFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitGroupsFromFuncs.Location = New System.Drawing.Point(0, 0)
        Me.splitGroupsFromFuncs.Name = "splitGroupsFromFuncs"
        '
        'splitGroupsFromFuncs.Panel1
        '
        Me.splitGroupsFromFuncs.Panel1.Controls.Add(Me.gbRespGps)
        '
        'splitGroupsFromFuncs.Panel2
        '
        Me.splitGroupsFromFuncs.Panel2.Controls.Add(Me.splitUsedFromUnused)
        Me.splitGroupsFromFuncs.Size = New System.Drawing.Size(957, 327)
        Me.splitGroupsFromFuncs.SplitterDistance = 319
        Me.splitGroupsFromFuncs.TabIndex = 51
        '
        'gbRespGps
        '
        Me.gbRespGps.BoxText = "Response Function Groups"
        Me.gbRespGps.Controls.Add(Me.gridRFGps)
        Me.gbRespGps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRespGps.Image = Nothing
        Me.gbRespGps.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopLeft
        Me.gbRespGps.ImageIndex = -1
        Me.gbRespGps.ImageList = Me.ilErrors
        Me.gbRespGps.Location = New System.Drawing.Point(0, 0)
        Me.gbRespGps.Name = "gbRespGps"
        Me.gbRespGps.Padding = New System.Windows.Forms.Padding(5, 10, 5, 5)
        Me.gbRespGps.Size = New System.Drawing.Size(319, 327)
        Me.gbRespGps.TabIndex = 1
        Me.gbRespGps.Text = "Response Function Groups"
        '
        'gridRFGps
        '
        Me.gridRFGps.AllowAddNew = True
        Me.gridRFGps.AllowDelete = True
        Me.gridRFGps.AllowFiltering = True
        Me.gridRFGps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridRFGps.AutoGenerateColumns = False
        Me.gridRFGps.ColumnInfo = resources.GetString("gridRFGps.ColumnInfo")
        Me.gridRFGps.ExtendLastCol = True
        Me.gridRFGps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridRFGps.Location = New System.Drawing.Point(3, 13)
        Me.gridRFGps.Name = "gridRFGps"
        Me.gridRFGps.NewRowWatermark = "double-click or type to add new"
        Me.gridRFGps.Rows.DefaultSize = 19
        Me.gridRFGps.Size = New System.Drawing.Size(313, 311)
        Me.gridRFGps.StyleInfo = resources.GetString("gridRFGps.StyleInfo")
        Me.gridRFGps.TabIndex = 0
        Me.gridRFGps.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(13, 13)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'splitUsedFromUnused
        '
        Me.splitUsedFromUnused.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitUsedFromUnused.Location = New System.Drawing.Point(0, 0)
        Me.splitUsedFromUnused.Name = "splitUsedFromUnused"
        '
        'splitUsedFromUnused.Panel1
        '
        Me.splitUsedFromUnused.Panel1.Controls.Add(Me.gbRespFuncs)
        '
        'splitUsedFromUnused.Panel2
        '
        Me.splitUsedFromUnused.Panel2.Controls.Add(Me.gbUnusedRespFuncs)
        Me.splitUsedFromUnused.Panel2.Controls.Add(Me.tplMoveBtns)
        Me.splitUsedFromUnused.Size = New System.Drawing.Size(634, 327)
        Me.splitUsedFromUnused.SplitterDistance = 270
        Me.splitUsedFromUnused.TabIndex = 0
        '
        'gbRespFuncs
        '
        Me.gbRespFuncs.BoxText = "Response Functions"
        Me.gbRespFuncs.Controls.Add(Me.gridGroupFuncs)
        Me.gbRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRespFuncs.Image = Nothing
        Me.gbRespFuncs.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopLeft
        Me.gbRespFuncs.ImageIndex = -1
        Me.gbRespFuncs.ImageList = Me.ilErrors
        Me.gbRespFuncs.Location = New System.Drawing.Point(0, 0)
        Me.gbRespFuncs.Name = "gbRespFuncs"
        Me.gbRespFuncs.Padding = New System.Windows.Forms.Padding(5, 10, 5, 5)
        Me.gbRespFuncs.Size = New System.Drawing.Size(270, 327)
        Me.gbRespFuncs.TabIndex = 8
        Me.gbRespFuncs.Text = "Response Functions"
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.AllowDelete = True
        Me.gridGroupFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridGroupFuncs.AllowEditing = False
        Me.gridGroupFuncs.AllowFiltering = True
        Me.gridGroupFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridGroupFuncs.AutoClipboard = True
        Me.gridGroupFuncs.AutoGenerateColumns = False
        Me.gridGroupFuncs.ColumnInfo = resources.GetString("gridGroupFuncs.ColumnInfo")
        Me.gridGroupFuncs.ExtendLastCol = True
        Me.gridGroupFuncs.Location = New System.Drawing.Point(3, 13)
        Me.gridGroupFuncs.Name = "gridGroupFuncs"
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.Size = New System.Drawing.Size(264, 311)
        Me.gridGroupFuncs.TabIndex = 7
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.BoxText = "Unused Response Functions"
        Me.gbUnusedRespFuncs.Controls.Add(Me.gridUnusedRespFuncs)
        Me.gbUnusedRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbUnusedRespFuncs.Image = Nothing
        Me.gbUnusedRespFuncs.ImageAlign = Common.CustomControls.ImageGroupBox.ImageAlignment.TopLeft
        Me.gbUnusedRespFuncs.ImageIndex = -1
        Me.gbUnusedRespFuncs.ImageList = Me.ilErrors
        Me.gbUnusedRespFuncs.Location = New System.Drawing.Point(28, 0)
        Me.gbUnusedRespFuncs.Name = "gbUnusedRespFuncs"
        Me.gbUnusedRespFuncs.Padding = New System.Windows.Forms.Padding(5, 10, 5, 5)
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(332, 327)
        Me.gbUnusedRespFuncs.TabIndex = 12
        Me.gbUnusedRespFuncs.Text = "Unused Response Functions"
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridUnusedRespFuncs.AllowEditing = False
        Me.gridUnusedRespFuncs.AllowFiltering = True
        Me.gridUnusedRespFuncs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridUnusedRespFuncs.AutoClipboard = True
        Me.gridUnusedRespFuncs.AutoGenerateColumns = False
        Me.gridUnusedRespFuncs.ColumnInfo = resources.GetString("gridUnusedRespFuncs.ColumnInfo")
        Me.gridUnusedRespFuncs.ExtendLastCol = True
        Me.gridUnusedRespFuncs.Location = New System.Drawing.Point(3, 13)
        Me.gridUnusedRespFuncs.Name = "gridUnusedRespFuncs"
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(326, 311)
        Me.gridUnusedRespFuncs.TabIndex = 0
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
        Me.tplMoveBtns.Size = New System.Drawing.Size(28, 327)
        Me.tplMoveBtns.TabIndex = 13
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveAllIntoRFGroup.Image = CType(resources.GetObject("btnMoveAllIntoRFGroup.Image"), System.Drawing.Image)
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(3, 106)
        Me.btnMoveAllIntoRFGroup.Name = "btnMoveAllIntoRFGroup"
        Me.btnMoveAllIntoRFGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveAllIntoRFGroup.TabIndex = 0
        Me.btnMoveAllIntoRFGroup.UseVisualStyleBackColor = True
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveAllOutOfRFGroup.Image = CType(resources.GetObject("btnMoveAllOutOfRFGroup.Image"), System.Drawing.Image)
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(3, 196)
        Me.btnMoveAllOutOfRFGroup.Name = "btnMoveAllOutOfRFGroup"
        Me.btnMoveAllOutOfRFGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveAllOutOfRFGroup.TabIndex = 0
        Me.btnMoveAllOutOfRFGroup.UseVisualStyleBackColor = True
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveIntoGroup.Image = CType(resources.GetObject("btnMoveIntoGroup.Image"), System.Drawing.Image)
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(3, 136)
        Me.btnMoveIntoGroup.Name = "btnMoveIntoGroup"
        Me.btnMoveIntoGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveIntoGroup.TabIndex = 0
        Me.btnMoveIntoGroup.UseVisualStyleBackColor = True
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMoveOutOfGroup.Image = CType(resources.GetObject("btnMoveOutOfGroup.Image"), System.Drawing.Image)
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(3, 166)
        Me.btnMoveOutOfGroup.Name = "btnMoveOutOfGroup"
        Me.btnMoveOutOfGroup.Size = New System.Drawing.Size(22, 23)
        Me.btnMoveOutOfGroup.TabIndex = 0
        Me.btnMoveOutOfGroup.UseVisualStyleBackColor = True
        '
        'cspFields
        '
        Me.cspFields.Controls.Add(Me.panFields)
        Me.cspFields.Height = 420
        Me.cspFields.Location = New System.Drawing.Point(0, 21)
        Me.cspFields.Name = "cspFields"
        Me.cspFields.Size = New System.Drawing.Size(957, 399)
        Me.cspFields.TabIndex = 1
        Me.cspFields.Text = "Settings"
        '
        'panFields
        '
        Me.panFields.AutoScroll = True
        Me.panFields.Controls.Add(Me.txtPopSize)
        Me.panFields.Controls.Add(Me.labPopSize)
        Me.panFields.Controls.Add(Me.btnViewLogFile)
        Me.panFields.Controls.Add(Me.txtLogFile)
        Me.panFields.Controls.Add(Me.labLogFile)
        Me.panFields.Controls.Add(Me.comboLogLevel)
        Me.panFields.Controls.Add(Me.labLogLevel)
        Me.panFields.Controls.Add(Me.labSolverName)
        Me.panFields.Controls.Add(Me.txtSolverName)
        Me.panFields.Controls.Add(Me.txtHistLen)
        Me.panFields.Controls.Add(Me.txtNotes)
        Me.panFields.Controls.Add(Me.ckbStoreDiscards)
        Me.panFields.Controls.Add(Me.txtEvalConcur)
        Me.panFields.Controls.Add(Me.labNotes)
        Me.panFields.Controls.Add(Me.ckbPrintPop)
        Me.panFields.Controls.Add(Me.labHistLen)
        Me.panFields.Controls.Add(Me.txtRandSeed)
        Me.panFields.Controls.Add(Me.btnSetEvalConcurTo1)
        Me.panFields.Controls.Add(Me.labRandSeed)
        Me.panFields.Controls.Add(Me.labEvalConcur)
        Me.panFields.Controls.Add(Me.btnResetEvalConcur)
        Me.panFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panFields.Location = New System.Drawing.Point(0, 0)
        Me.panFields.Name = "panFields"
        Me.panFields.Size = New System.Drawing.Size(957, 399)
        Me.panFields.TabIndex = 51
        '
        'txtPopSize
        '
        Me.txtPopSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPopSize.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "PopulationSize", True))
        Me.txtPopSize.Location = New System.Drawing.Point(200, 340)
        Me.txtPopSize.Name = "txtPopSize"
        Me.txtPopSize.Size = New System.Drawing.Size(720, 20)
        Me.txtPopSize.TabIndex = 57
        Me.txtPopSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labPopSize
        '
        Me.labPopSize.AutoSize = True
        Me.labPopSize.Location = New System.Drawing.Point(6, 343)
        Me.labPopSize.Name = "labPopSize"
        Me.labPopSize.Size = New System.Drawing.Size(107, 13)
        Me.labPopSize.TabIndex = 56
        Me.labPopSize.Text = "Initial Population Size"
        '
        'btnViewLogFile
        '
        Me.btnViewLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewLogFile.Image = CType(resources.GetObject("btnViewLogFile.Image"), System.Drawing.Image)
        Me.btnViewLogFile.Location = New System.Drawing.Point(894, 309)
        Me.btnViewLogFile.Name = "btnViewLogFile"
        Me.btnViewLogFile.Size = New System.Drawing.Size(26, 23)
        Me.btnViewLogFile.TabIndex = 55
        Me.toolTip.SetToolTip(Me.btnViewLogFile, "View the log file in a text viewer.")
        Me.btnViewLogFile.UseVisualStyleBackColor = True
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "LogFilename", True))
        Me.txtLogFile.Location = New System.Drawing.Point(83, 311)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(805, 20)
        Me.txtLogFile.TabIndex = 54
        '
        'labLogFile
        '
        Me.labLogFile.AutoSize = True
        Me.labLogFile.Location = New System.Drawing.Point(6, 314)
        Me.labLogFile.Name = "labLogFile"
        Me.labLogFile.Size = New System.Drawing.Size(44, 13)
        Me.labLogFile.TabIndex = 53
        Me.labLogFile.Text = "Log File"
        '
        'comboLogLevel
        '
        Me.comboLogLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboLogLevel.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SolverBindingSource, "LoggingLevel", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboLogLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLogLevel.FormattingEnabled = True
        Me.comboLogLevel.Location = New System.Drawing.Point(83, 277)
        Me.comboLogLevel.Name = "comboLogLevel"
        Me.comboLogLevel.Size = New System.Drawing.Size(837, 21)
        Me.comboLogLevel.TabIndex = 52
        '
        'labLogLevel
        '
        Me.labLogLevel.AutoSize = True
        Me.labLogLevel.Location = New System.Drawing.Point(6, 280)
        Me.labLogLevel.Name = "labLogLevel"
        Me.labLogLevel.Size = New System.Drawing.Size(74, 13)
        Me.labLogLevel.TabIndex = 51
        Me.labLogLevel.Text = "Logging Level"
        '
        'txtHistLen
        '
        Me.txtHistLen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHistLen.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "HistoryLength", True))
        Me.txtHistLen.Location = New System.Drawing.Point(200, 188)
        Me.txtHistLen.Name = "txtHistLen"
        Me.txtHistLen.Size = New System.Drawing.Size(720, 20)
        Me.txtHistLen.TabIndex = 47
        Me.txtHistLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEvalConcur
        '
        Me.txtEvalConcur.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEvalConcur.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "EvaluationConcurrency", True))
        Me.txtEvalConcur.Location = New System.Drawing.Point(200, 155)
        Me.txtEvalConcur.Name = "txtEvalConcur"
        Me.txtEvalConcur.Size = New System.Drawing.Size(656, 20)
        Me.txtEvalConcur.TabIndex = 45
        Me.txtEvalConcur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtRandSeed
        '
        Me.txtRandSeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRandSeed.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SolverBindingSource, "RandomSeed", True))
        Me.txtRandSeed.Location = New System.Drawing.Point(200, 119)
        Me.txtRandSeed.Name = "txtRandSeed"
        Me.txtRandSeed.Size = New System.Drawing.Size(720, 20)
        Me.txtRandSeed.TabIndex = 43
        Me.txtRandSeed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labRandSeed
        '
        Me.labRandSeed.AutoSize = True
        Me.labRandSeed.Location = New System.Drawing.Point(6, 122)
        Me.labRandSeed.Name = "labRandSeed"
        Me.labRandSeed.Size = New System.Drawing.Size(75, 13)
        Me.labRandSeed.TabIndex = 42
        Me.labRandSeed.Text = "Random Seed"
        '
        'frmSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 850)
        Me.Controls.Add(Me.cscFieldsFromGroups)
        Me.Name = "frmSolver"
        Me.Text = "Edit Solver Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cscFieldsFromGroups, 0)
        CType(Me.SolverBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cscFieldsFromGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cscFieldsFromGroups.ResumeLayout(False)
        Me.cspRespGps.ResumeLayout(False)
        Me.splitGroupsFromFuncs.Panel1.ResumeLayout(False)
        Me.splitGroupsFromFuncs.Panel2.ResumeLayout(False)
        CType(Me.splitGroupsFromFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGroupsFromFuncs.ResumeLayout(False)
        Me.gbRespGps.ResumeLayout(False)
        CType(Me.gridRFGps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitUsedFromUnused.Panel1.ResumeLayout(False)
        Me.splitUsedFromUnused.Panel2.ResumeLayout(False)
        CType(Me.splitUsedFromUnused, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitUsedFromUnused.ResumeLayout(False)
        Me.gbRespFuncs.ResumeLayout(False)
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbUnusedRespFuncs.ResumeLayout(False)
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tplMoveBtns.ResumeLayout(False)
        Me.cspFields.ResumeLayout(False)
        Me.panFields.ResumeLayout(False)
        Me.panFields.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Form Controls"

    Protected Friend WithEvents labSolverName As System.Windows.Forms.Label
    Protected Friend WithEvents txtSolverName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labNotes As System.Windows.Forms.Label
    Protected Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnResetEvalConcur As System.Windows.Forms.Button
    Protected Friend WithEvents ckbStoreDiscards As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbPrintPop As System.Windows.Forms.CheckBox
    Protected Friend WithEvents labEvalConcur As System.Windows.Forms.Label
    Protected Friend WithEvents labHistLen As System.Windows.Forms.Label
    Protected Friend WithEvents btnSetEvalConcurTo1 As System.Windows.Forms.Button
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents cscFieldsFromGroups As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspRespGps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspFields As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtRandSeed As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEvalConcur As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtHistLen As System.Windows.Forms.TextBox
    Protected Friend WithEvents gridGroupFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbRespGps As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents gridRFGps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbUnusedRespFuncs As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents gridUnusedRespFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbRespFuncs As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents labRandSeed As System.Windows.Forms.Label
    Protected Friend WithEvents SolverBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents splitGroupsFromFuncs As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents splitUsedFromUnused As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents panFields As System.Windows.Forms.Panel
    Protected Friend WithEvents labLogLevel As System.Windows.Forms.Label
    Protected Friend WithEvents comboLogLevel As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Protected Friend WithEvents labLogFile As System.Windows.Forms.Label
    Protected Friend WithEvents btnViewLogFile As System.Windows.Forms.Button
    Protected Friend WithEvents txtPopSize As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPopSize As System.Windows.Forms.Label
    Protected Friend WithEvents tplMoveBtns As System.Windows.Forms.TableLayoutPanel
    Protected Friend WithEvents btnMoveAllIntoRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnMoveAllOutOfRFGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnMoveIntoGroup As System.Windows.Forms.Button
    Protected Friend WithEvents btnMoveOutOfGroup As System.Windows.Forms.Button

#End Region

End Class
