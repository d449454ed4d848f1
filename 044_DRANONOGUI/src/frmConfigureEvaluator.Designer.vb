<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureEvaluator
    Inherits DRANONO.GUI.TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureEvaluator))
        Me.labFileDir = New System.Windows.Forms.Label()
        Me.labResultPat = New System.Windows.Forms.Label()
        Me.labParamPat = New System.Windows.Forms.Label()
        Me.labDriver = New System.Windows.Forms.Label()
        Me.ckbPurgeFiles = New System.Windows.Forms.CheckBox()
        Me.EvaluatorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDriverBrowse = New System.Windows.Forms.Button()
        Me.btnFileDirBrowse = New System.Windows.Forms.Button()
        Me.txtFileDir = New System.Windows.Forms.TextBox()
        Me.txtResultPat = New System.Windows.Forms.TextBox()
        Me.txtParamPat = New System.Windows.Forms.TextBox()
        Me.txtDriver = New System.Windows.Forms.TextBox()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.ckbTrackVisStats = New System.Windows.Forms.CheckBox()
        Me.ckbBatchEval = New System.Windows.Forms.CheckBox()
        Me.tcEvalConfig = New System.Windows.Forms.TabControl()
        Me.tpIndirect = New System.Windows.Forms.TabPage()
        Me.gbCmdLine = New System.Windows.Forms.GroupBox()
        Me.txtCmdLine = New System.Windows.Forms.TextBox()
        Me.labWndStyle = New System.Windows.Forms.Label()
        Me.comboWndStyle = New System.Windows.Forms.ComboBox()
        Me.tpDirect = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbAssemblies = New System.Windows.Forms.GroupBox()
        Me.btnEditEvalParams = New System.Windows.Forms.Button()
        Me.btnAddAssembly = New System.Windows.Forms.Button()
        Me.btnRemAssembly = New System.Windows.Forms.Button()
        Me.gridAssemblies = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DirectAssembliesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbRespFuncs = New System.Windows.Forms.GroupBox()
        Me.gridRespFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsDirectEvalerGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemEvalerCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResponseFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.btnNotes = New System.Windows.Forms.Button()
        Me.labName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.EvaluatorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.tcEvalConfig.SuspendLayout()
        Me.tpIndirect.SuspendLayout()
        Me.gbCmdLine.SuspendLayout()
        Me.tpDirect.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbAssemblies.SuspendLayout()
        CType(Me.gridAssemblies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DirectAssembliesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRespFuncs.SuspendLayout()
        CType(Me.gridRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsDirectEvalerGrid.SuspendLayout()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2017, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(1936, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 467)
        Me.panFormBtns.Size = New System.Drawing.Size(1005, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 496)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 496)
        Me.tspBottom.Size = New System.Drawing.Size(1005, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1005, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 496)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1005, 55)
        '
        'labFileDir
        '
        Me.labFileDir.AutoSize = True
        Me.labFileDir.Location = New System.Drawing.Point(11, 117)
        Me.labFileDir.Name = "labFileDir"
        Me.labFileDir.Size = New System.Drawing.Size(78, 15)
        Me.labFileDir.TabIndex = 3
        Me.labFileDir.Text = "File Directory"
        '
        'labResultPat
        '
        Me.labResultPat.AutoSize = True
        Me.labResultPat.Location = New System.Drawing.Point(11, 87)
        Me.labResultPat.Name = "labResultPat"
        Me.labResultPat.Size = New System.Drawing.Size(144, 15)
        Me.labResultPat.TabIndex = 3
        Me.labResultPat.Text = "Result File Name Pattern"
        '
        'labParamPat
        '
        Me.labParamPat.AutoSize = True
        Me.labParamPat.Location = New System.Drawing.Point(11, 55)
        Me.labParamPat.Name = "labParamPat"
        Me.labParamPat.Size = New System.Drawing.Size(167, 15)
        Me.labParamPat.TabIndex = 3
        Me.labParamPat.Text = "Parameter File Name Pattern"
        '
        'labDriver
        '
        Me.labDriver.AutoSize = True
        Me.labDriver.Location = New System.Drawing.Point(11, 22)
        Me.labDriver.Name = "labDriver"
        Me.labDriver.Size = New System.Drawing.Size(122, 15)
        Me.labDriver.TabIndex = 3
        Me.labDriver.Text = "Evaluation Driver File"
        '
        'ckbPurgeFiles
        '
        Me.ckbPurgeFiles.AutoSize = True
        Me.ckbPurgeFiles.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.EvaluatorBindingSource, "PurgeIndirectFiles", True))
        Me.ckbPurgeFiles.Location = New System.Drawing.Point(14, 145)
        Me.ckbPurgeFiles.Name = "ckbPurgeFiles"
        Me.ckbPurgeFiles.Size = New System.Drawing.Size(178, 19)
        Me.ckbPurgeFiles.TabIndex = 6
        Me.ckbPurgeFiles.Text = "Purge Files After Evaluation"
        Me.ckbPurgeFiles.UseVisualStyleBackColor = True
        '
        'EvaluatorBindingSource
        '
        Me.EvaluatorBindingSource.DataSource = GetType(Evaluator)
        '
        'btnDriverBrowse
        '
        Me.btnDriverBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDriverBrowse.Location = New System.Drawing.Point(923, 19)
        Me.btnDriverBrowse.Name = "btnDriverBrowse"
        Me.btnDriverBrowse.Size = New System.Drawing.Size(24, 20)
        Me.btnDriverBrowse.TabIndex = 1
        Me.btnDriverBrowse.Text = "..."
        Me.btnDriverBrowse.UseVisualStyleBackColor = True
        '
        'btnFileDirBrowse
        '
        Me.btnFileDirBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFileDirBrowse.Location = New System.Drawing.Point(923, 114)
        Me.btnFileDirBrowse.Name = "btnFileDirBrowse"
        Me.btnFileDirBrowse.Size = New System.Drawing.Size(24, 20)
        Me.btnFileDirBrowse.TabIndex = 5
        Me.btnFileDirBrowse.Text = "..."
        Me.btnFileDirBrowse.UseVisualStyleBackColor = True
        '
        'txtFileDir
        '
        Me.txtFileDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileDir.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EvaluatorBindingSource, "IndirectFileDirectory", True))
        Me.txtFileDir.Location = New System.Drawing.Point(157, 114)
        Me.txtFileDir.Name = "txtFileDir"
        Me.txtFileDir.Size = New System.Drawing.Size(760, 20)
        Me.txtFileDir.TabIndex = 4
        Me.txtFileDir.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtResultPat
        '
        Me.txtResultPat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResultPat.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EvaluatorBindingSource, "IndirectResultFilePattern", True))
        Me.txtResultPat.Location = New System.Drawing.Point(157, 84)
        Me.txtResultPat.Name = "txtResultPat"
        Me.txtResultPat.Size = New System.Drawing.Size(790, 20)
        Me.txtResultPat.TabIndex = 3
        Me.txtResultPat.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtParamPat
        '
        Me.txtParamPat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParamPat.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EvaluatorBindingSource, "IndirectParameterFilePattern", True))
        Me.txtParamPat.Location = New System.Drawing.Point(157, 52)
        Me.txtParamPat.Name = "txtParamPat"
        Me.txtParamPat.Size = New System.Drawing.Size(790, 20)
        Me.txtParamPat.TabIndex = 2
        Me.txtParamPat.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDriver
        '
        Me.txtDriver.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDriver.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EvaluatorBindingSource, "IndirectEvaluationDriver", True))
        Me.txtDriver.Location = New System.Drawing.Point(157, 19)
        Me.txtDriver.Name = "txtDriver"
        Me.txtDriver.Size = New System.Drawing.Size(760, 20)
        Me.txtDriver.TabIndex = 0
        Me.txtDriver.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.ckbTrackVisStats)
        Me.panMain.Controls.Add(Me.ckbBatchEval)
        Me.panMain.Controls.Add(Me.tcEvalConfig)
        Me.panMain.Controls.Add(Me.btnNotes)
        Me.panMain.Controls.Add(Me.labName)
        Me.panMain.Controls.Add(Me.txtName)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 55)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(1005, 412)
        Me.panMain.TabIndex = 12
        '
        'ckbTrackVisStats
        '
        Me.ckbTrackVisStats.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbTrackVisStats.AutoSize = True
        Me.ckbTrackVisStats.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.EvaluatorBindingSource, "TrackVisitationStatistics", True))
        Me.ckbTrackVisStats.Location = New System.Drawing.Point(772, 8)
        Me.ckbTrackVisStats.Name = "ckbTrackVisStats"
        Me.ckbTrackVisStats.Size = New System.Drawing.Size(221, 19)
        Me.ckbTrackVisStats.TabIndex = 15
        Me.ckbTrackVisStats.Text = "Track Suboption Visitation Statistics"
        Me.ckbTrackVisStats.UseVisualStyleBackColor = True
        '
        'ckbBatchEval
        '
        Me.ckbBatchEval.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbBatchEval.AutoSize = True
        Me.ckbBatchEval.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.EvaluatorBindingSource, "IsBatchEvaluator", True))
        Me.ckbBatchEval.Location = New System.Drawing.Point(666, 8)
        Me.ckbBatchEval.Name = "ckbBatchEval"
        Me.ckbBatchEval.Size = New System.Drawing.Size(126, 19)
        Me.ckbBatchEval.TabIndex = 15
        Me.ckbBatchEval.Text = "Is Batch Evaluator"
        Me.ckbBatchEval.UseVisualStyleBackColor = True
        '
        'tcEvalConfig
        '
        Me.tcEvalConfig.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcEvalConfig.Controls.Add(Me.tpIndirect)
        Me.tcEvalConfig.Controls.Add(Me.tpDirect)
        Me.tcEvalConfig.ImageList = Me.ilErrors
        Me.tcEvalConfig.Location = New System.Drawing.Point(6, 33)
        Me.tcEvalConfig.Name = "tcEvalConfig"
        Me.tcEvalConfig.SelectedIndex = 0
        Me.tcEvalConfig.Size = New System.Drawing.Size(991, 376)
        Me.tcEvalConfig.TabIndex = 14
        '
        'tpIndirect
        '
        Me.tpIndirect.Controls.Add(Me.gbCmdLine)
        Me.tpIndirect.Controls.Add(Me.labWndStyle)
        Me.tpIndirect.Controls.Add(Me.comboWndStyle)
        Me.tpIndirect.Controls.Add(Me.labFileDir)
        Me.tpIndirect.Controls.Add(Me.txtDriver)
        Me.tpIndirect.Controls.Add(Me.labResultPat)
        Me.tpIndirect.Controls.Add(Me.txtParamPat)
        Me.tpIndirect.Controls.Add(Me.labParamPat)
        Me.tpIndirect.Controls.Add(Me.txtResultPat)
        Me.tpIndirect.Controls.Add(Me.labDriver)
        Me.tpIndirect.Controls.Add(Me.txtFileDir)
        Me.tpIndirect.Controls.Add(Me.ckbPurgeFiles)
        Me.tpIndirect.Controls.Add(Me.btnFileDirBrowse)
        Me.tpIndirect.Controls.Add(Me.btnDriverBrowse)
        Me.tpIndirect.Location = New System.Drawing.Point(4, 22)
        Me.tpIndirect.Name = "tpIndirect"
        Me.tpIndirect.Padding = New System.Windows.Forms.Padding(3)
        Me.tpIndirect.Size = New System.Drawing.Size(983, 350)
        Me.tpIndirect.TabIndex = 0
        Me.tpIndirect.Text = "Indirect"
        Me.tpIndirect.UseVisualStyleBackColor = True
        '
        'gbCmdLine
        '
        Me.gbCmdLine.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbCmdLine.Controls.Add(Me.txtCmdLine)
        Me.gbCmdLine.Location = New System.Drawing.Point(14, 172)
        Me.gbCmdLine.Name = "gbCmdLine"
        Me.gbCmdLine.Size = New System.Drawing.Size(963, 172)
        Me.gbCmdLine.TabIndex = 10
        Me.gbCmdLine.TabStop = False
        Me.gbCmdLine.Text = "Example Command Line"
        '
        'txtCmdLine
        '
        Me.txtCmdLine.BackColor = System.Drawing.SystemColors.Info
        Me.txtCmdLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCmdLine.Location = New System.Drawing.Point(3, 16)
        Me.txtCmdLine.Multiline = True
        Me.txtCmdLine.Name = "txtCmdLine"
        Me.txtCmdLine.ReadOnly = True
        Me.txtCmdLine.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCmdLine.Size = New System.Drawing.Size(957, 153)
        Me.txtCmdLine.TabIndex = 9
        '
        'labWndStyle
        '
        Me.labWndStyle.AutoSize = True
        Me.labWndStyle.Location = New System.Drawing.Point(222, 146)
        Me.labWndStyle.Name = "labWndStyle"
        Me.labWndStyle.Size = New System.Drawing.Size(170, 15)
        Me.labWndStyle.TabIndex = 8
        Me.labWndStyle.Text = "Indirect Process Window Style"
        '
        'comboWndStyle
        '
        Me.comboWndStyle.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.EvaluatorBindingSource, "IndirectWindowStyle", True))
        Me.comboWndStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboWndStyle.FormattingEnabled = True
        Me.comboWndStyle.Location = New System.Drawing.Point(385, 143)
        Me.comboWndStyle.Name = "comboWndStyle"
        Me.comboWndStyle.Size = New System.Drawing.Size(121, 21)
        Me.comboWndStyle.TabIndex = 7
        '
        'tpDirect
        '
        Me.tpDirect.Controls.Add(Me.SplitContainer1)
        Me.tpDirect.Location = New System.Drawing.Point(4, 22)
        Me.tpDirect.Name = "tpDirect"
        Me.tpDirect.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDirect.Size = New System.Drawing.Size(983, 350)
        Me.tpDirect.TabIndex = 1
        Me.tpDirect.Text = "Direct"
        Me.tpDirect.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbAssemblies)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbRespFuncs)
        Me.SplitContainer1.Size = New System.Drawing.Size(977, 344)
        Me.SplitContainer1.SplitterDistance = 103
        Me.SplitContainer1.TabIndex = 4
        '
        'gbAssemblies
        '
        Me.gbAssemblies.Controls.Add(Me.btnEditEvalParams)
        Me.gbAssemblies.Controls.Add(Me.btnAddAssembly)
        Me.gbAssemblies.Controls.Add(Me.btnRemAssembly)
        Me.gbAssemblies.Controls.Add(Me.gridAssemblies)
        Me.gbAssemblies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAssemblies.Location = New System.Drawing.Point(0, 0)
        Me.gbAssemblies.Name = "gbAssemblies"
        Me.gbAssemblies.Size = New System.Drawing.Size(977, 103)
        Me.gbAssemblies.TabIndex = 2
        Me.gbAssemblies.TabStop = False
        Me.gbAssemblies.Text = "Assemblies"
        '
        'btnEditEvalParams
        '
        Me.btnEditEvalParams.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditEvalParams.Location = New System.Drawing.Point(695, 74)
        Me.btnEditEvalParams.Name = "btnEditEvalParams"
        Me.btnEditEvalParams.Size = New System.Drawing.Size(153, 23)
        Me.btnEditEvalParams.TabIndex = 3
        Me.btnEditEvalParams.Text = "Edit Evaluator Parameters"
        Me.btnEditEvalParams.UseVisualStyleBackColor = True
        '
        'btnAddAssembly
        '
        Me.btnAddAssembly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddAssembly.Location = New System.Drawing.Point(927, 74)
        Me.btnAddAssembly.Name = "btnAddAssembly"
        Me.btnAddAssembly.Size = New System.Drawing.Size(44, 23)
        Me.btnAddAssembly.TabIndex = 2
        Me.btnAddAssembly.Text = "Add"
        Me.btnAddAssembly.UseVisualStyleBackColor = True
        '
        'btnRemAssembly
        '
        Me.btnRemAssembly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemAssembly.Location = New System.Drawing.Point(863, 74)
        Me.btnRemAssembly.Name = "btnRemAssembly"
        Me.btnRemAssembly.Size = New System.Drawing.Size(58, 23)
        Me.btnRemAssembly.TabIndex = 2
        Me.btnRemAssembly.Text = "Remove"
        Me.btnRemAssembly.UseVisualStyleBackColor = True
        '
        'gridAssemblies
        '
        Me.gridAssemblies.AllowDelete = True
        Me.gridAssemblies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridAssemblies.AutoGenerateColumns = False
        Me.gridAssemblies.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:40;Style:""Font:Microsoft Sans Serif, 8.25pt;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""Assembly"";Caption:""Assembly"";Style:""ComboList:""""|...""""" & _
    ";DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridAssemblies.DataSource = Me.DirectAssembliesBindingSource
        Me.gridAssemblies.ExtendLastCol = True
        Me.gridAssemblies.Location = New System.Drawing.Point(6, 19)
        Me.gridAssemblies.Name = "gridAssemblies"
        Me.gridAssemblies.Rows.Count = 1
        Me.gridAssemblies.Rows.DefaultSize = 17
        Me.gridAssemblies.ShowCellLabels = True
        Me.gridAssemblies.Size = New System.Drawing.Size(965, 50)
        Me.gridAssemblies.TabIndex = 1
        Me.gridAssemblies.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'DirectAssembliesBindingSource
        '
        Me.DirectAssembliesBindingSource.DataMember = "DirectAssemblies"
        Me.DirectAssembliesBindingSource.DataSource = Me.EvaluatorBindingSource
        '
        'gbRespFuncs
        '
        Me.gbRespFuncs.Controls.Add(Me.gridRespFuncs)
        Me.gbRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRespFuncs.Location = New System.Drawing.Point(0, 0)
        Me.gbRespFuncs.Name = "gbRespFuncs"
        Me.gbRespFuncs.Size = New System.Drawing.Size(977, 237)
        Me.gbRespFuncs.TabIndex = 3
        Me.gbRespFuncs.TabStop = False
        Me.gbRespFuncs.Text = "Response Functions"
        '
        'gridRespFuncs
        '
        Me.gridRespFuncs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridRespFuncs.AllowFiltering = True
        Me.gridRespFuncs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridRespFuncs.AutoClipboard = True
        Me.gridRespFuncs.AutoGenerateColumns = False
        Me.gridRespFuncs.ColumnInfo = resources.GetString("gridRespFuncs.ColumnInfo")
        Me.gridRespFuncs.ContextMenuStrip = Me.cmsDirectEvalerGrid
        Me.gridRespFuncs.DataSource = Me.ResponseFunctionBindingSource
        Me.gridRespFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridRespFuncs.ExtendLastCol = True
        Me.gridRespFuncs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridRespFuncs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridRespFuncs.Location = New System.Drawing.Point(3, 16)
        Me.gridRespFuncs.Name = "gridRespFuncs"
        Me.gridRespFuncs.Rows.Count = 1
        Me.gridRespFuncs.Rows.DefaultSize = 19
        Me.gridRespFuncs.ShowCellLabels = True
        Me.gridRespFuncs.Size = New System.Drawing.Size(971, 218)
        Me.gridRespFuncs.StyleInfo = resources.GetString("gridRespFuncs.StyleInfo")
        Me.gridRespFuncs.TabIndex = 0
        Me.gridRespFuncs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsDirectEvalerGrid
        '
        Me.cmsDirectEvalerGrid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsDirectEvalerGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemEvalerCopyDown})
        Me.cmsDirectEvalerGrid.Name = "cmsDirectEvalerGrid"
        Me.cmsDirectEvalerGrid.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemEvalerCopyDown
        '
        Me.cmsItemEvalerCopyDown.Name = "cmsItemEvalerCopyDown"
        Me.cmsItemEvalerCopyDown.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemEvalerCopyDown.Text = "Copy Down"
        '
        'ResponseFunctionBindingSource
        '
        Me.ResponseFunctionBindingSource.DataSource = GetType(ResponseFunction)
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(13, 13)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnNotes
        '
        Me.btnNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotes.Location = New System.Drawing.Point(603, 4)
        Me.btnNotes.Name = "btnNotes"
        Me.btnNotes.Size = New System.Drawing.Size(70, 23)
        Me.btnNotes.TabIndex = 1
        Me.btnNotes.Text = "Notes"
        Me.btnNotes.UseVisualStyleBackColor = True
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Location = New System.Drawing.Point(3, 9)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(41, 15)
        Me.labName.TabIndex = 13
        Me.labName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.EvaluatorBindingSource, "StringID", True))
        Me.txtName.Location = New System.Drawing.Point(44, 6)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(528, 20)
        Me.txtName.TabIndex = 0
        '
        'frmConfigureEvaluator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1005, 522)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureEvaluator"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Evaluator Configuration"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.EvaluatorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.tcEvalConfig.ResumeLayout(False)
        Me.tpIndirect.ResumeLayout(False)
        Me.tpIndirect.PerformLayout()
        Me.gbCmdLine.ResumeLayout(False)
        Me.gbCmdLine.PerformLayout()
        Me.tpDirect.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbAssemblies.ResumeLayout(False)
        CType(Me.gridAssemblies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DirectAssembliesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRespFuncs.ResumeLayout(False)
        CType(Me.gridRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsDirectEvalerGrid.ResumeLayout(False)
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnFileDirBrowse As System.Windows.Forms.Button
    Protected Friend WithEvents txtFileDir As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtResultPat As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtParamPat As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtDriver As System.Windows.Forms.TextBox
    Protected Friend WithEvents ckbPurgeFiles As System.Windows.Forms.CheckBox
    Protected Friend WithEvents labFileDir As System.Windows.Forms.Label
    Protected Friend WithEvents labResultPat As System.Windows.Forms.Label
    Protected Friend WithEvents labParamPat As System.Windows.Forms.Label
    Protected Friend WithEvents labDriver As System.Windows.Forms.Label
    Protected Friend WithEvents btnDriverBrowse As System.Windows.Forms.Button
    Protected Friend WithEvents EvaluatorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcEvalConfig As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpIndirect As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpDirect As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridAssemblies As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridRespFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gbRespFuncs As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbAssemblies As System.Windows.Forms.GroupBox
    Protected Friend WithEvents btnAddAssembly As System.Windows.Forms.Button
    Protected Friend WithEvents btnRemAssembly As System.Windows.Forms.Button
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents DirectAssembliesBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ResponseFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents ckbBatchEval As System.Windows.Forms.CheckBox
    Protected Friend WithEvents labWndStyle As System.Windows.Forms.Label
    Protected Friend WithEvents comboWndStyle As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtCmdLine As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbCmdLine As System.Windows.Forms.GroupBox
    Protected Friend WithEvents cmsDirectEvalerGrid As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemEvalerCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnEditEvalParams As System.Windows.Forms.Button
    Protected Friend WithEvents ckbTrackVisStats As System.Windows.Forms.CheckBox
End Class
