<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureSOLLENIX
	Inherits DRANONO.GUI.frmConfigureSolver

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
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureSOLLENIX))
        Me.tpLogging = New System.Windows.Forms.TabPage()
        Me.comboLogLevel = New System.Windows.Forms.ComboBox()
        Me.SOLLENIXInterfaceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labLogLevel = New System.Windows.Forms.Label()
        Me.labLogFile = New System.Windows.Forms.Label()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.btnViewLogfile = New System.Windows.Forms.Button()
        Me.tpConvergence = New System.Windows.Forms.TabPage()
        Me.txtMaxTime = New System.Windows.Forms.TextBox()
        Me.labMaxTime = New System.Windows.Forms.Label()
        Me.comboConvergence = New System.Windows.Forms.ComboBox()
        Me.txtMaxGens = New System.Windows.Forms.TextBox()
        Me.txtPctChng = New System.Windows.Forms.TextBox()
        Me.txtMaxEvals = New System.Windows.Forms.TextBox()
        Me.txtTrackedGens = New System.Windows.Forms.TextBox()
        Me.labConvergence = New System.Windows.Forms.Label()
        Me.labMaxGens = New System.Windows.Forms.Label()
        Me.labPctChng = New System.Windows.Forms.Label()
        Me.labMaxEvals = New System.Windows.Forms.Label()
        Me.labTrackedGens = New System.Windows.Forms.Label()
        Me.tpMutation = New System.Windows.Forms.TabPage()
        Me.comboMutation = New System.Windows.Forms.ComboBox()
        Me.txtMutRate = New System.Windows.Forms.TextBox()
        Me.labMutRate = New System.Windows.Forms.Label()
        Me.labMutation = New System.Windows.Forms.Label()
        Me.tpCrossover = New System.Windows.Forms.TabPage()
        Me.txtCrossRate = New System.Windows.Forms.TextBox()
        Me.txtNumCrossPts = New System.Windows.Forms.TextBox()
        Me.labCrossRate = New System.Windows.Forms.Label()
        Me.labCrossover = New System.Windows.Forms.Label()
        Me.labNumCrossPts = New System.Windows.Forms.Label()
        Me.comboCrossover = New System.Windows.Forms.ComboBox()
        Me.btnResetEvalConcur = New System.Windows.Forms.Button()
        Me.txtRandSeed = New System.Windows.Forms.TextBox()
        Me.txtEvalConcur = New System.Windows.Forms.TextBox()
        Me.txtHistLen = New System.Windows.Forms.TextBox()
        Me.ckbStoreDiscards = New System.Windows.Forms.CheckBox()
        Me.ckbPrintPop = New System.Windows.Forms.CheckBox()
        Me.labRandSeed = New System.Windows.Forms.Label()
        Me.labEvalConcur = New System.Windows.Forms.Label()
        Me.labHistLen = New System.Windows.Forms.Label()
        Me.tpInitialization = New System.Windows.Forms.TabPage()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.labMinutes = New System.Windows.Forms.Label()
        Me.labTimeout = New System.Windows.Forms.Label()
        Me.ckbEnumInit = New System.Windows.Forms.CheckBox()
        Me.btnViewInitFile = New System.Windows.Forms.Button()
        Me.btnBrowseInitFile = New System.Windows.Forms.Button()
        Me.txtInitFile = New System.Windows.Forms.TextBox()
        Me.labInitFile = New System.Windows.Forms.Label()
        Me.labInitMeth = New System.Windows.Forms.Label()
        Me.comboInitMeth = New System.Windows.Forms.ComboBox()
        Me.txtPopSize = New System.Windows.Forms.TextBox()
        Me.labPopSize = New System.Windows.Forms.Label()
        Me.labAlgName = New System.Windows.Forms.Label()
        Me.txtAlgName = New System.Windows.Forms.TextBox()
        Me.labSolCache = New System.Windows.Forms.Label()
        Me.labMaxDiscBufSize = New System.Windows.Forms.Label()
        Me.txtMaxDiscBufSize = New System.Windows.Forms.TextBox()
        Me.gbLocalSearch = New System.Windows.Forms.GroupBox()
        Me.labLocSrchMinGens = New System.Windows.Forms.Label()
        Me.labLocSrchProb = New System.Windows.Forms.Label()
        Me.txtLocSrchMinGens = New System.Windows.Forms.TextBox()
        Me.txtLocSrchProb = New System.Windows.Forms.TextBox()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitEvalFtns.Panel1.SuspendLayout()
        Me.splitEvalFtns.Panel2.SuspendLayout()
        Me.splitEvalFtns.SuspendLayout()
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcAlgorithmMain.SuspendLayout()
        Me.tpAlgorithm.SuspendLayout()
        Me.tpResponseGroups.SuspendLayout()
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGroupFromResps.Panel1.SuspendLayout()
        Me.splitGroupFromResps.Panel2.SuspendLayout()
        Me.splitGroupFromResps.SuspendLayout()
        Me.splitRespFuncs.Panel1.SuspendLayout()
        Me.splitRespFuncs.Panel2.SuspendLayout()
        Me.splitRespFuncs.SuspendLayout()
        Me.gbGroupRespFuncs.SuspendLayout()
        Me.gbUnusedRespFuncs.SuspendLayout()
        Me.gbRespFuncGroups.SuspendLayout()
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tplMoveBtns.SuspendLayout()
        Me.panRFGps.SuspendLayout()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tpLogging.SuspendLayout()
        CType(Me.SOLLENIXInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConvergence.SuspendLayout()
        Me.tpMutation.SuspendLayout()
        Me.tpCrossover.SuspendLayout()
        Me.tpInitialization.SuspendLayout()
        Me.gbLocalSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitMain
        '
        Me.splitMain.Size = New System.Drawing.Size(921, 502)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Controls.Add(Me.tpInitialization)
        Me.tcAlgorithmMain.Controls.Add(Me.tpCrossover)
        Me.tcAlgorithmMain.Controls.Add(Me.tpMutation)
        Me.tcAlgorithmMain.Controls.Add(Me.tpConvergence)
        Me.tcAlgorithmMain.Controls.Add(Me.tpLogging)
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(917, 406)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpLogging, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpConvergence, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpMutation, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpCrossover, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpInitialization, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpResponseGroups, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpAlgorithm, 0)
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Controls.Add(Me.gbLocalSearch)
        Me.tpAlgorithm.Controls.Add(Me.txtMaxDiscBufSize)
        Me.tpAlgorithm.Controls.Add(Me.labMaxDiscBufSize)
        Me.tpAlgorithm.Controls.Add(Me.btnResetEvalConcur)
        Me.tpAlgorithm.Controls.Add(Me.txtRandSeed)
        Me.tpAlgorithm.Controls.Add(Me.txtEvalConcur)
        Me.tpAlgorithm.Controls.Add(Me.txtAlgName)
        Me.tpAlgorithm.Controls.Add(Me.txtHistLen)
        Me.tpAlgorithm.Controls.Add(Me.labAlgName)
        Me.tpAlgorithm.Controls.Add(Me.ckbStoreDiscards)
        Me.tpAlgorithm.Controls.Add(Me.ckbPrintPop)
        Me.tpAlgorithm.Controls.Add(Me.labRandSeed)
        Me.tpAlgorithm.Controls.Add(Me.labEvalConcur)
        Me.tpAlgorithm.Controls.Add(Me.labSolCache)
        Me.tpAlgorithm.Controls.Add(Me.labHistLen)
        Me.tpAlgorithm.Size = New System.Drawing.Size(909, 380)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(1162, 617)
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.Size = New System.Drawing.Size(271, 566)
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(1162, 617)
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(881, 617)
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(5, 194)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(5, 165)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(426, 617)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(423, 617)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(277, 617)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(5, 223)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(5, 136)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(417, 598)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.Size = New System.Drawing.Size(420, 598)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 551)
        Me.panFormBtns.Size = New System.Drawing.Size(921, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 580)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 580)
        Me.tspBottom.Size = New System.Drawing.Size(921, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(921, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 580)
        '
        'tpLogging
        '
        Me.tpLogging.Controls.Add(Me.comboLogLevel)
        Me.tpLogging.Controls.Add(Me.labLogLevel)
        Me.tpLogging.Controls.Add(Me.labLogFile)
        Me.tpLogging.Controls.Add(Me.txtLogFile)
        Me.tpLogging.Controls.Add(Me.btnViewLogfile)
        Me.tpLogging.Location = New System.Drawing.Point(4, 22)
        Me.tpLogging.Name = "tpLogging"
        Me.tpLogging.Size = New System.Drawing.Size(1162, 617)
        Me.tpLogging.TabIndex = 4
        Me.tpLogging.Text = "Logging"
        Me.tpLogging.UseVisualStyleBackColor = True
        '
        'comboLogLevel
        '
        Me.comboLogLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboLogLevel.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SOLLENIXInterfaceBindingSource, "LoggingLevel", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboLogLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLogLevel.FormattingEnabled = True
        Me.comboLogLevel.Location = New System.Drawing.Point(96, 15)
        Me.comboLogLevel.Name = "comboLogLevel"
        Me.comboLogLevel.Size = New System.Drawing.Size(741, 21)
        Me.comboLogLevel.TabIndex = 31
        '
        'SOLLENIXInterfaceBindingSource
        '
        Me.SOLLENIXInterfaceBindingSource.DataSource = GetType(DRANONO.SOLLENIXInterface)
        '
        'labLogLevel
        '
        Me.labLogLevel.AutoSize = True
        Me.labLogLevel.Location = New System.Drawing.Point(8, 18)
        Me.labLogLevel.Name = "labLogLevel"
        Me.labLogLevel.Size = New System.Drawing.Size(74, 13)
        Me.labLogLevel.TabIndex = 30
        Me.labLogLevel.Text = "Logging Level"
        '
        'labLogFile
        '
        Me.labLogFile.AutoSize = True
        Me.labLogFile.Location = New System.Drawing.Point(8, 56)
        Me.labLogFile.Name = "labLogFile"
        Me.labLogFile.Size = New System.Drawing.Size(70, 13)
        Me.labLogFile.TabIndex = 32
        Me.labLogFile.Text = "Log Filename"
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "LogFilename", True))
        Me.txtLogFile.Location = New System.Drawing.Point(96, 53)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(741, 20)
        Me.txtLogFile.TabIndex = 33
        Me.txtLogFile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnViewLogfile
        '
        Me.btnViewLogfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewLogfile.Image = CType(resources.GetObject("btnViewLogfile.Image"), System.Drawing.Image)
        Me.btnViewLogfile.Location = New System.Drawing.Point(1108, 51)
        Me.btnViewLogfile.Name = "btnViewLogfile"
        Me.btnViewLogfile.Size = New System.Drawing.Size(31, 23)
        Me.btnViewLogfile.TabIndex = 34
        Me.toolTip.SetToolTip(Me.btnViewLogfile, "View the Log File")
        Me.btnViewLogfile.UseVisualStyleBackColor = True
        '
        'tpConvergence
        '
        Me.tpConvergence.Controls.Add(Me.txtMaxTime)
        Me.tpConvergence.Controls.Add(Me.labMaxTime)
        Me.tpConvergence.Controls.Add(Me.comboConvergence)
        Me.tpConvergence.Controls.Add(Me.txtMaxGens)
        Me.tpConvergence.Controls.Add(Me.txtPctChng)
        Me.tpConvergence.Controls.Add(Me.txtMaxEvals)
        Me.tpConvergence.Controls.Add(Me.txtTrackedGens)
        Me.tpConvergence.Controls.Add(Me.labConvergence)
        Me.tpConvergence.Controls.Add(Me.labMaxGens)
        Me.tpConvergence.Controls.Add(Me.labPctChng)
        Me.tpConvergence.Controls.Add(Me.labMaxEvals)
        Me.tpConvergence.Controls.Add(Me.labTrackedGens)
        Me.tpConvergence.Location = New System.Drawing.Point(4, 22)
        Me.tpConvergence.Name = "tpConvergence"
        Me.tpConvergence.Size = New System.Drawing.Size(1162, 617)
        Me.tpConvergence.TabIndex = 3
        Me.tpConvergence.Text = "Convergence"
        Me.tpConvergence.UseVisualStyleBackColor = True
        '
        'txtMaxTime
        '
        Me.txtMaxTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxTime.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "MaxTime", True))
        Me.txtMaxTime.Location = New System.Drawing.Point(195, 118)
        Me.txtMaxTime.Name = "txtMaxTime"
        Me.txtMaxTime.Size = New System.Drawing.Size(642, 20)
        Me.txtMaxTime.TabIndex = 29
        Me.txtMaxTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labMaxTime
        '
        Me.labMaxTime.AutoSize = True
        Me.labMaxTime.Location = New System.Drawing.Point(9, 121)
        Me.labMaxTime.Name = "labMaxTime"
        Me.labMaxTime.Size = New System.Drawing.Size(128, 13)
        Me.labMaxTime.TabIndex = 28
        Me.labMaxTime.Text = "Maximum Time (Seconds)"
        '
        'comboConvergence
        '
        Me.comboConvergence.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboConvergence.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SOLLENIXInterfaceBindingSource, "ConvergerName", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboConvergence.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboConvergence.FormattingEnabled = True
        Me.comboConvergence.Location = New System.Drawing.Point(195, 16)
        Me.comboConvergence.Name = "comboConvergence"
        Me.comboConvergence.Size = New System.Drawing.Size(642, 21)
        Me.comboConvergence.TabIndex = 19
        '
        'txtMaxGens
        '
        Me.txtMaxGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxGens.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "MaxGenerations", True))
        Me.txtMaxGens.Location = New System.Drawing.Point(195, 52)
        Me.txtMaxGens.Name = "txtMaxGens"
        Me.txtMaxGens.Size = New System.Drawing.Size(642, 20)
        Me.txtMaxGens.TabIndex = 21
        Me.txtMaxGens.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPctChng
        '
        Me.txtPctChng.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPctChng.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "TrackedPercentChange", True))
        Me.txtPctChng.Location = New System.Drawing.Point(195, 150)
        Me.txtPctChng.Name = "txtPctChng"
        Me.txtPctChng.Size = New System.Drawing.Size(642, 20)
        Me.txtPctChng.TabIndex = 25
        Me.txtPctChng.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMaxEvals
        '
        Me.txtMaxEvals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxEvals.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "MaxEvaluations", True))
        Me.txtMaxEvals.Location = New System.Drawing.Point(195, 87)
        Me.txtMaxEvals.Name = "txtMaxEvals"
        Me.txtMaxEvals.Size = New System.Drawing.Size(642, 20)
        Me.txtMaxEvals.TabIndex = 23
        Me.txtMaxEvals.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTrackedGens
        '
        Me.txtTrackedGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrackedGens.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "NumTrackedGenerations", True))
        Me.txtTrackedGens.Location = New System.Drawing.Point(195, 183)
        Me.txtTrackedGens.Name = "txtTrackedGens"
        Me.txtTrackedGens.Size = New System.Drawing.Size(642, 20)
        Me.txtTrackedGens.TabIndex = 27
        Me.txtTrackedGens.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labConvergence
        '
        Me.labConvergence.AutoSize = True
        Me.labConvergence.Location = New System.Drawing.Point(8, 19)
        Me.labConvergence.Name = "labConvergence"
        Me.labConvergence.Size = New System.Drawing.Size(110, 13)
        Me.labConvergence.TabIndex = 18
        Me.labConvergence.Text = "Convergence Method"
        '
        'labMaxGens
        '
        Me.labMaxGens.AutoSize = True
        Me.labMaxGens.Location = New System.Drawing.Point(9, 55)
        Me.labMaxGens.Name = "labMaxGens"
        Me.labMaxGens.Size = New System.Drawing.Size(111, 13)
        Me.labMaxGens.TabIndex = 20
        Me.labMaxGens.Text = "Maximum Generations"
        '
        'labPctChng
        '
        Me.labPctChng.AutoSize = True
        Me.labPctChng.Location = New System.Drawing.Point(9, 152)
        Me.labPctChng.Name = "labPctChng"
        Me.labPctChng.Size = New System.Drawing.Size(98, 13)
        Me.labPctChng.TabIndex = 24
        Me.labPctChng.Text = "Tracked % Change"
        '
        'labMaxEvals
        '
        Me.labMaxEvals.AutoSize = True
        Me.labMaxEvals.Location = New System.Drawing.Point(9, 90)
        Me.labMaxEvals.Name = "labMaxEvals"
        Me.labMaxEvals.Size = New System.Drawing.Size(109, 13)
        Me.labMaxEvals.TabIndex = 22
        Me.labMaxEvals.Text = "Maximum Evaluations"
        '
        'labTrackedGens
        '
        Me.labTrackedGens.AutoSize = True
        Me.labTrackedGens.Location = New System.Drawing.Point(9, 186)
        Me.labTrackedGens.Name = "labTrackedGens"
        Me.labTrackedGens.Size = New System.Drawing.Size(159, 13)
        Me.labTrackedGens.TabIndex = 26
        Me.labTrackedGens.Text = "Number of Tracked Generations"
        '
        'tpMutation
        '
        Me.tpMutation.Controls.Add(Me.comboMutation)
        Me.tpMutation.Controls.Add(Me.txtMutRate)
        Me.tpMutation.Controls.Add(Me.labMutRate)
        Me.tpMutation.Controls.Add(Me.labMutation)
        Me.tpMutation.Location = New System.Drawing.Point(4, 22)
        Me.tpMutation.Name = "tpMutation"
        Me.tpMutation.Size = New System.Drawing.Size(862, 383)
        Me.tpMutation.TabIndex = 2
        Me.tpMutation.Text = "Mutation"
        Me.tpMutation.UseVisualStyleBackColor = True
        '
        'comboMutation
        '
        Me.comboMutation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboMutation.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SOLLENIXInterfaceBindingSource, "MutatorName", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboMutation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboMutation.FormattingEnabled = True
        Me.comboMutation.Location = New System.Drawing.Point(113, 14)
        Me.comboMutation.Name = "comboMutation"
        Me.comboMutation.Size = New System.Drawing.Size(724, 21)
        Me.comboMutation.TabIndex = 15
        '
        'txtMutRate
        '
        Me.txtMutRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMutRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "MutationRate", True))
        Me.txtMutRate.Location = New System.Drawing.Point(113, 50)
        Me.txtMutRate.Name = "txtMutRate"
        Me.txtMutRate.Size = New System.Drawing.Size(724, 20)
        Me.txtMutRate.TabIndex = 17
        Me.txtMutRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labMutRate
        '
        Me.labMutRate.AutoSize = True
        Me.labMutRate.Location = New System.Drawing.Point(9, 53)
        Me.labMutRate.Name = "labMutRate"
        Me.labMutRate.Size = New System.Drawing.Size(74, 13)
        Me.labMutRate.TabIndex = 16
        Me.labMutRate.Text = "Mutation Rate"
        '
        'labMutation
        '
        Me.labMutation.AutoSize = True
        Me.labMutation.Location = New System.Drawing.Point(9, 17)
        Me.labMutation.Name = "labMutation"
        Me.labMutation.Size = New System.Drawing.Size(87, 13)
        Me.labMutation.TabIndex = 14
        Me.labMutation.Text = "Mutation Method"
        '
        'tpCrossover
        '
        Me.tpCrossover.Controls.Add(Me.txtCrossRate)
        Me.tpCrossover.Controls.Add(Me.txtNumCrossPts)
        Me.tpCrossover.Controls.Add(Me.labCrossRate)
        Me.tpCrossover.Controls.Add(Me.labCrossover)
        Me.tpCrossover.Controls.Add(Me.labNumCrossPts)
        Me.tpCrossover.Controls.Add(Me.comboCrossover)
        Me.tpCrossover.Location = New System.Drawing.Point(4, 22)
        Me.tpCrossover.Name = "tpCrossover"
        Me.tpCrossover.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCrossover.Size = New System.Drawing.Size(1162, 617)
        Me.tpCrossover.TabIndex = 1
        Me.tpCrossover.Text = "Crossover"
        Me.tpCrossover.UseVisualStyleBackColor = True
        '
        'txtCrossRate
        '
        Me.txtCrossRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCrossRate.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "CrossoverRate", True))
        Me.txtCrossRate.Location = New System.Drawing.Point(162, 51)
        Me.txtCrossRate.Name = "txtCrossRate"
        Me.txtCrossRate.Size = New System.Drawing.Size(674, 20)
        Me.txtCrossRate.TabIndex = 11
        Me.txtCrossRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtNumCrossPts
        '
        Me.txtNumCrossPts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumCrossPts.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "NumCrossoverPoints", True))
        Me.txtNumCrossPts.Location = New System.Drawing.Point(162, 86)
        Me.txtNumCrossPts.Name = "txtNumCrossPts"
        Me.txtNumCrossPts.Size = New System.Drawing.Size(674, 20)
        Me.txtNumCrossPts.TabIndex = 13
        Me.txtNumCrossPts.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labCrossRate
        '
        Me.labCrossRate.AutoSize = True
        Me.labCrossRate.Location = New System.Drawing.Point(8, 54)
        Me.labCrossRate.Name = "labCrossRate"
        Me.labCrossRate.Size = New System.Drawing.Size(80, 13)
        Me.labCrossRate.TabIndex = 10
        Me.labCrossRate.Text = "Crossover Rate"
        '
        'labCrossover
        '
        Me.labCrossover.AutoSize = True
        Me.labCrossover.Location = New System.Drawing.Point(7, 18)
        Me.labCrossover.Name = "labCrossover"
        Me.labCrossover.Size = New System.Drawing.Size(93, 13)
        Me.labCrossover.TabIndex = 8
        Me.labCrossover.Text = "Crossover Method"
        '
        'labNumCrossPts
        '
        Me.labNumCrossPts.AutoSize = True
        Me.labNumCrossPts.Location = New System.Drawing.Point(8, 89)
        Me.labNumCrossPts.Name = "labNumCrossPts"
        Me.labNumCrossPts.Size = New System.Drawing.Size(138, 13)
        Me.labNumCrossPts.TabIndex = 12
        Me.labNumCrossPts.Text = "Number of Crossover Points"
        '
        'comboCrossover
        '
        Me.comboCrossover.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboCrossover.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SOLLENIXInterfaceBindingSource, "CrosserName", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboCrossover.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCrossover.FormattingEnabled = True
        Me.comboCrossover.Location = New System.Drawing.Point(162, 15)
        Me.comboCrossover.Name = "comboCrossover"
        Me.comboCrossover.Size = New System.Drawing.Size(674, 21)
        Me.comboCrossover.TabIndex = 9
        '
        'btnResetEvalConcur
        '
        Me.btnResetEvalConcur.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetEvalConcur.Image = CType(resources.GetObject("btnResetEvalConcur.Image"), System.Drawing.Image)
        Me.btnResetEvalConcur.Location = New System.Drawing.Point(811, 82)
        Me.btnResetEvalConcur.Name = "btnResetEvalConcur"
        Me.btnResetEvalConcur.Size = New System.Drawing.Size(26, 23)
        Me.btnResetEvalConcur.TabIndex = 38
        Me.toolTip.SetToolTip(Me.btnResetEvalConcur, "Reset to the number of processors available.")
        Me.btnResetEvalConcur.UseVisualStyleBackColor = True
        '
        'txtRandSeed
        '
        Me.txtRandSeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRandSeed.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "RandomSeed", True))
        Me.txtRandSeed.Location = New System.Drawing.Point(163, 48)
        Me.txtRandSeed.Name = "txtRandSeed"
        Me.txtRandSeed.Size = New System.Drawing.Size(674, 20)
        Me.txtRandSeed.TabIndex = 3
        Me.txtRandSeed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEvalConcur
        '
        Me.txtEvalConcur.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEvalConcur.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "EvaluationConcurrency", True))
        Me.txtEvalConcur.Location = New System.Drawing.Point(163, 84)
        Me.txtEvalConcur.Name = "txtEvalConcur"
        Me.txtEvalConcur.Size = New System.Drawing.Size(642, 20)
        Me.txtEvalConcur.TabIndex = 29
        Me.txtEvalConcur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtHistLen
        '
        Me.txtHistLen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHistLen.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "HistoryLength", True))
        Me.txtHistLen.Location = New System.Drawing.Point(163, 117)
        Me.txtHistLen.Name = "txtHistLen"
        Me.txtHistLen.Size = New System.Drawing.Size(674, 20)
        Me.txtHistLen.TabIndex = 35
        Me.txtHistLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ckbStoreDiscards
        '
        Me.ckbStoreDiscards.AutoSize = True
        Me.ckbStoreDiscards.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ckbStoreDiscards.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.SOLLENIXInterfaceBindingSource, "StoreDiscards", True))
        Me.ckbStoreDiscards.Location = New System.Drawing.Point(6, 187)
        Me.ckbStoreDiscards.Name = "ckbStoreDiscards"
        Me.ckbStoreDiscards.Size = New System.Drawing.Size(203, 17)
        Me.ckbStoreDiscards.TabIndex = 37
        Me.ckbStoreDiscards.Text = "Store all Generated Designs Internally"
        Me.ckbStoreDiscards.UseVisualStyleBackColor = True
        '
        'ckbPrintPop
        '
        Me.ckbPrintPop.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ckbPrintPop.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.SOLLENIXInterfaceBindingSource, "PrintEachPop", True))
        Me.ckbPrintPop.Location = New System.Drawing.Point(6, 152)
        Me.ckbPrintPop.Name = "ckbPrintPop"
        Me.ckbPrintPop.Size = New System.Drawing.Size(203, 19)
        Me.ckbPrintPop.TabIndex = 36
        Me.ckbPrintPop.Text = "Print Each Population to a File"
        Me.ckbPrintPop.UseVisualStyleBackColor = True
        '
        'labRandSeed
        '
        Me.labRandSeed.AutoSize = True
        Me.labRandSeed.Location = New System.Drawing.Point(8, 51)
        Me.labRandSeed.Name = "labRandSeed"
        Me.labRandSeed.Size = New System.Drawing.Size(75, 13)
        Me.labRandSeed.TabIndex = 2
        Me.labRandSeed.Text = "Random Seed"
        '
        'labEvalConcur
        '
        Me.labEvalConcur.AutoSize = True
        Me.labEvalConcur.Location = New System.Drawing.Point(8, 87)
        Me.labEvalConcur.Name = "labEvalConcur"
        Me.labEvalConcur.Size = New System.Drawing.Size(120, 13)
        Me.labEvalConcur.TabIndex = 28
        Me.labEvalConcur.Text = "Evaluation Concurrency"
        '
        'labHistLen
        '
        Me.labHistLen.AutoSize = True
        Me.labHistLen.Location = New System.Drawing.Point(8, 120)
        Me.labHistLen.Name = "labHistLen"
        Me.labHistLen.Size = New System.Drawing.Size(75, 13)
        Me.labHistLen.TabIndex = 34
        Me.labHistLen.Text = "History Length"
        '
        'tpInitialization
        '
        Me.tpInitialization.Controls.Add(Me.txtTimeout)
        Me.tpInitialization.Controls.Add(Me.labMinutes)
        Me.tpInitialization.Controls.Add(Me.labTimeout)
        Me.tpInitialization.Controls.Add(Me.ckbEnumInit)
        Me.tpInitialization.Controls.Add(Me.btnViewInitFile)
        Me.tpInitialization.Controls.Add(Me.btnBrowseInitFile)
        Me.tpInitialization.Controls.Add(Me.txtInitFile)
        Me.tpInitialization.Controls.Add(Me.labInitFile)
        Me.tpInitialization.Controls.Add(Me.labInitMeth)
        Me.tpInitialization.Controls.Add(Me.comboInitMeth)
        Me.tpInitialization.Controls.Add(Me.txtPopSize)
        Me.tpInitialization.Controls.Add(Me.labPopSize)
        Me.tpInitialization.Location = New System.Drawing.Point(4, 22)
        Me.tpInitialization.Name = "tpInitialization"
        Me.tpInitialization.Size = New System.Drawing.Size(1162, 617)
        Me.tpInitialization.TabIndex = 5
        Me.tpInitialization.Text = "Initialization"
        Me.tpInitialization.UseVisualStyleBackColor = True
        '
        'txtTimeout
        '
        Me.txtTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTimeout.Location = New System.Drawing.Point(1020, 87)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(67, 20)
        Me.txtTimeout.TabIndex = 42
        '
        'labMinutes
        '
        Me.labMinutes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labMinutes.AutoSize = True
        Me.labMinutes.Location = New System.Drawing.Point(1093, 90)
        Me.labMinutes.Name = "labMinutes"
        Me.labMinutes.Size = New System.Drawing.Size(44, 13)
        Me.labMinutes.TabIndex = 44
        Me.labMinutes.Text = "Minutes"
        '
        'labTimeout
        '
        Me.labTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labTimeout.AutoSize = True
        Me.labTimeout.Location = New System.Drawing.Point(968, 90)
        Me.labTimeout.Name = "labTimeout"
        Me.labTimeout.Size = New System.Drawing.Size(48, 13)
        Me.labTimeout.TabIndex = 43
        Me.labTimeout.Text = "Timeout:"
        '
        'ckbEnumInit
        '
        Me.ckbEnumInit.AutoSize = True
        Me.ckbEnumInit.Location = New System.Drawing.Point(9, 89)
        Me.ckbEnumInit.Name = "ckbEnumInit"
        Me.ckbEnumInit.Size = New System.Drawing.Size(201, 17)
        Me.ckbEnumInit.TabIndex = 41
        Me.ckbEnumInit.Text = "Use Greedy Enumerative Initialization"
        Me.ckbEnumInit.UseVisualStyleBackColor = True
        '
        'btnViewInitFile
        '
        Me.btnViewInitFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewInitFile.Image = CType(resources.GetObject("btnViewInitFile.Image"), System.Drawing.Image)
        Me.btnViewInitFile.Location = New System.Drawing.Point(1111, 49)
        Me.btnViewInitFile.Name = "btnViewInitFile"
        Me.btnViewInitFile.Size = New System.Drawing.Size(26, 23)
        Me.btnViewInitFile.TabIndex = 16
        Me.btnViewInitFile.Text = String.Empty
        Me.toolTip.SetToolTip(Me.btnViewInitFile, "View the Intialization File")
        Me.btnViewInitFile.UseVisualStyleBackColor = True
        '
        'btnBrowseInitFile
        '
        Me.btnBrowseInitFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseInitFile.Location = New System.Drawing.Point(1079, 49)
        Me.btnBrowseInitFile.Name = "btnBrowseInitFile"
        Me.btnBrowseInitFile.Size = New System.Drawing.Size(26, 23)
        Me.btnBrowseInitFile.TabIndex = 16
        Me.btnBrowseInitFile.Text = "..."
        Me.btnBrowseInitFile.UseVisualStyleBackColor = True
        '
        'txtInitFile
        '
        Me.txtInitFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInitFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "InitializationFile", True))
        Me.txtInitFile.Location = New System.Drawing.Point(162, 51)
        Me.txtInitFile.Name = "txtInitFile"
        Me.txtInitFile.Size = New System.Drawing.Size(674, 20)
        Me.txtInitFile.TabIndex = 15
        Me.txtInitFile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labInitFile
        '
        Me.labInitFile.AutoSize = True
        Me.labInitFile.Location = New System.Drawing.Point(8, 54)
        Me.labInitFile.Name = "labInitFile"
        Me.labInitFile.Size = New System.Drawing.Size(80, 13)
        Me.labInitFile.TabIndex = 14
        Me.labInitFile.Text = "Initialization File"
        '
        'labInitMeth
        '
        Me.labInitMeth.AutoSize = True
        Me.labInitMeth.Location = New System.Drawing.Point(7, 18)
        Me.labInitMeth.Name = "labInitMeth"
        Me.labInitMeth.Size = New System.Drawing.Size(100, 13)
        Me.labInitMeth.TabIndex = 12
        Me.labInitMeth.Text = "Initialization Method"
        '
        'comboInitMeth
        '
        Me.comboInitMeth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboInitMeth.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.SOLLENIXInterfaceBindingSource, "InitializerName", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboInitMeth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboInitMeth.FormattingEnabled = True
        Me.comboInitMeth.Location = New System.Drawing.Point(162, 15)
        Me.comboInitMeth.Name = "comboInitMeth"
        Me.comboInitMeth.Size = New System.Drawing.Size(674, 21)
        Me.comboInitMeth.TabIndex = 13
        '
        'txtPopSize
        '
        Me.txtPopSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPopSize.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "PopulationSize", True))
        Me.txtPopSize.Location = New System.Drawing.Point(162, 116)
        Me.txtPopSize.Name = "txtPopSize"
        Me.txtPopSize.Size = New System.Drawing.Size(674, 20)
        Me.txtPopSize.TabIndex = 7
        Me.txtPopSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labPopSize
        '
        Me.labPopSize.AutoSize = True
        Me.labPopSize.Location = New System.Drawing.Point(8, 119)
        Me.labPopSize.Name = "labPopSize"
        Me.labPopSize.Size = New System.Drawing.Size(80, 13)
        Me.labPopSize.TabIndex = 6
        Me.labPopSize.Text = "Population Size"
        '
        'labAlgName
        '
        Me.labAlgName.AutoSize = True
        Me.labAlgName.Location = New System.Drawing.Point(8, 19)
        Me.labAlgName.Name = "labAlgName"
        Me.labAlgName.Size = New System.Drawing.Size(81, 13)
        Me.labAlgName.TabIndex = 0
        Me.labAlgName.Text = "Algorithm Name"
        '
        'txtAlgName
        '
        Me.txtAlgName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAlgName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "AlgorithmName", True))
        Me.txtAlgName.Location = New System.Drawing.Point(163, 16)
        Me.txtAlgName.Name = "txtAlgName"
        Me.txtAlgName.Size = New System.Drawing.Size(674, 20)
        Me.txtAlgName.TabIndex = 1
        Me.txtAlgName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labSolCache
        '
        Me.labSolCache.Location = New System.Drawing.Point(0, 0)
        Me.labSolCache.Name = "labSolCache"
        Me.labSolCache.Size = New System.Drawing.Size(100, 23)
        Me.labSolCache.TabIndex = 39
        '
        'labMaxDiscBufSize
        '
        Me.labMaxDiscBufSize.AutoSize = True
        Me.labMaxDiscBufSize.Location = New System.Drawing.Point(247, 188)
        Me.labMaxDiscBufSize.Name = "labMaxDiscBufSize"
        Me.labMaxDiscBufSize.Size = New System.Drawing.Size(125, 13)
        Me.labMaxDiscBufSize.TabIndex = 40
        Me.labMaxDiscBufSize.Text = "Max Discards Buffer Size"
        '
        'txtMaxDiscBufSize
        '
        Me.txtMaxDiscBufSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxDiscBufSize.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "MaxStoredDiscards", True))
        Me.txtMaxDiscBufSize.Location = New System.Drawing.Point(388, 185)
        Me.txtMaxDiscBufSize.Name = "txtMaxDiscBufSize"
        Me.txtMaxDiscBufSize.Size = New System.Drawing.Size(449, 20)
        Me.txtMaxDiscBufSize.TabIndex = 41
        '
        'gbLocalSearch
        '
        Me.gbLocalSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLocalSearch.Controls.Add(Me.txtLocSrchProb)
        Me.gbLocalSearch.Controls.Add(Me.txtLocSrchMinGens)
        Me.gbLocalSearch.Controls.Add(Me.labLocSrchProb)
        Me.gbLocalSearch.Controls.Add(Me.labLocSrchMinGens)
        Me.gbLocalSearch.Location = New System.Drawing.Point(11, 225)
        Me.gbLocalSearch.Name = "gbLocalSearch"
        Me.gbLocalSearch.Size = New System.Drawing.Size(850, 85)
        Me.gbLocalSearch.TabIndex = 42
        Me.gbLocalSearch.TabStop = False
        Me.gbLocalSearch.Text = "Local Search Configuration"
        '
        'labLocSrchMinGens
        '
        Me.labLocSrchMinGens.AutoSize = True
        Me.labLocSrchMinGens.Location = New System.Drawing.Point(16, 25)
        Me.labLocSrchMinGens.Name = "labLocSrchMinGens"
        Me.labLocSrchMinGens.Size = New System.Drawing.Size(190, 13)
        Me.labLocSrchMinGens.TabIndex = 0
        Me.labLocSrchMinGens.Text = "Min Generations Before Any Searching"
        '
        'labLocSrchProb
        '
        Me.labLocSrchProb.AutoSize = True
        Me.labLocSrchProb.Location = New System.Drawing.Point(16, 55)
        Me.labLocSrchProb.Name = "labLocSrchProb"
        Me.labLocSrchProb.Size = New System.Drawing.Size(198, 13)
        Me.labLocSrchProb.TabIndex = 0
        Me.labLocSrchProb.Text = "Probability of Local Search on a Solution"
        '
        'txtLocSrchMinGens
        '
        Me.txtLocSrchMinGens.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocSrchMinGens.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "LocalSearchStartIteration", True))
        Me.txtLocSrchMinGens.Location = New System.Drawing.Point(227, 22)
        Me.txtLocSrchMinGens.Name = "txtLocSrchMinGens"
        Me.txtLocSrchMinGens.Size = New System.Drawing.Size(599, 20)
        Me.txtLocSrchMinGens.TabIndex = 1
        '
        'txtLocSrchProb
        '
        Me.txtLocSrchProb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocSrchProb.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SOLLENIXInterfaceBindingSource, "LocalSearchProbability", True))
        Me.txtLocSrchProb.Location = New System.Drawing.Point(227, 52)
        Me.txtLocSrchProb.Name = "txtLocSrchProb"
        Me.txtLocSrchProb.Size = New System.Drawing.Size(599, 20)
        Me.txtLocSrchProb.TabIndex = 1
        '
        'frmConfigureSOLLENIX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(921, 602)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureSOLLENIX"
        Me.hpMain.SetShowHelp(Me, True)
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
        Me.tpAlgorithm.ResumeLayout(False)
        Me.tpAlgorithm.PerformLayout()
        Me.tpResponseGroups.ResumeLayout(False)
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGroupFromResps.Panel1.ResumeLayout(False)
        Me.splitGroupFromResps.Panel2.ResumeLayout(False)
        Me.splitGroupFromResps.ResumeLayout(False)
        Me.splitRespFuncs.Panel1.ResumeLayout(False)
        Me.splitRespFuncs.Panel2.ResumeLayout(False)
        Me.splitRespFuncs.ResumeLayout(False)
        Me.gbGroupRespFuncs.ResumeLayout(False)
        Me.gbUnusedRespFuncs.ResumeLayout(False)
        Me.gbRespFuncGroups.ResumeLayout(False)
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tplMoveBtns.ResumeLayout(False)
        Me.panRFGps.ResumeLayout(False)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tpLogging.ResumeLayout(False)
        Me.tpLogging.PerformLayout()
        CType(Me.SOLLENIXInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConvergence.ResumeLayout(False)
        Me.tpConvergence.PerformLayout()
        Me.tpMutation.ResumeLayout(False)
        Me.tpMutation.PerformLayout()
        Me.tpCrossover.ResumeLayout(False)
        Me.tpCrossover.PerformLayout()
        Me.tpInitialization.ResumeLayout(False)
        Me.tpInitialization.PerformLayout()
        Me.gbLocalSearch.ResumeLayout(False)
        Me.gbLocalSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents txtRandSeed As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtEvalConcur As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtHistLen As System.Windows.Forms.TextBox
    Protected Friend WithEvents ckbStoreDiscards As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbPrintPop As System.Windows.Forms.CheckBox
    Protected Friend WithEvents labRandSeed As System.Windows.Forms.Label
    Protected Friend WithEvents labEvalConcur As System.Windows.Forms.Label
    Protected Friend WithEvents labHistLen As System.Windows.Forms.Label
    Protected Friend WithEvents tpCrossover As System.Windows.Forms.TabPage
    Protected Friend WithEvents txtCrossRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtNumCrossPts As System.Windows.Forms.TextBox
    Protected Friend WithEvents labCrossRate As System.Windows.Forms.Label
    Protected Friend WithEvents labCrossover As System.Windows.Forms.Label
    Protected Friend WithEvents labNumCrossPts As System.Windows.Forms.Label
    Protected Friend WithEvents comboCrossover As System.Windows.Forms.ComboBox
    Protected Friend WithEvents tpMutation As System.Windows.Forms.TabPage
    Protected Friend WithEvents comboMutation As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtMutRate As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMutRate As System.Windows.Forms.Label
    Protected Friend WithEvents labMutation As System.Windows.Forms.Label
    Protected Friend WithEvents tpConvergence As System.Windows.Forms.TabPage
    Protected Friend WithEvents comboConvergence As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtMaxGens As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPctChng As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtMaxEvals As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtTrackedGens As System.Windows.Forms.TextBox
    Protected Friend WithEvents labConvergence As System.Windows.Forms.Label
    Protected Friend WithEvents labMaxGens As System.Windows.Forms.Label
    Protected Friend WithEvents labPctChng As System.Windows.Forms.Label
    Protected Friend WithEvents labMaxEvals As System.Windows.Forms.Label
    Protected Friend WithEvents labTrackedGens As System.Windows.Forms.Label
    Protected Friend WithEvents tpLogging As System.Windows.Forms.TabPage
    Protected Friend WithEvents comboLogLevel As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labLogLevel As System.Windows.Forms.Label
    Protected Friend WithEvents labLogFile As System.Windows.Forms.Label
    Protected Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Protected Friend WithEvents tpInitialization As System.Windows.Forms.TabPage
    Protected Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMinutes As System.Windows.Forms.Label
    Protected Friend WithEvents labTimeout As System.Windows.Forms.Label
    Protected Friend WithEvents ckbEnumInit As System.Windows.Forms.CheckBox
    Protected Friend WithEvents btnBrowseInitFile As System.Windows.Forms.Button
    Protected Friend WithEvents txtInitFile As System.Windows.Forms.TextBox
    Protected Friend WithEvents labInitFile As System.Windows.Forms.Label
    Protected Friend WithEvents labInitMeth As System.Windows.Forms.Label
    Protected Friend WithEvents comboInitMeth As System.Windows.Forms.ComboBox
    Protected Friend WithEvents txtPopSize As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPopSize As System.Windows.Forms.Label
    Protected Friend WithEvents btnResetEvalConcur As System.Windows.Forms.Button
    Protected Friend WithEvents txtAlgName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labAlgName As System.Windows.Forms.Label
    Protected Friend WithEvents labSolCache As System.Windows.Forms.Label
    Protected Friend WithEvents SOLLENIXInterfaceBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnViewLogfile As System.Windows.Forms.Button
    Protected Friend WithEvents btnViewInitFile As System.Windows.Forms.Button
    Protected Friend WithEvents txtMaxTime As System.Windows.Forms.TextBox
    Protected Friend WithEvents labMaxTime As System.Windows.Forms.Label
    Protected Friend WithEvents labMaxDiscBufSize As System.Windows.Forms.Label
    Protected Friend WithEvents txtMaxDiscBufSize As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbLocalSearch As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labLocSrchMinGens As System.Windows.Forms.Label
    Protected Friend WithEvents labLocSrchProb As System.Windows.Forms.Label
    Protected Friend WithEvents txtLocSrchProb As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtLocSrchMinGens As System.Windows.Forms.TextBox
End Class
