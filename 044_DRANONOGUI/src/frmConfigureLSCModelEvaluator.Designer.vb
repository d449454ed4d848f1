<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureLSCModelEvaluator
    Inherits frmConfigureEvaluator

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureLSCModelEvaluator))
        Me.tpLSC = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.txtConnStr = New System.Windows.Forms.TextBox()
        Me.LSCModelEvaluatorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labConnStr = New System.Windows.Forms.Label()
        Me.labServerConn = New System.Windows.Forms.Label()
        Me.ilServerConn = New System.Windows.Forms.ImageList(Me.components)
        Me.btnConnServer = New System.Windows.Forms.Button()
        Me.btnBrowseJobFolder = New System.Windows.Forms.Button()
        Me.labLSCJobFolder = New System.Windows.Forms.Label()
        Me.txtLSCJobFolder = New System.Windows.Forms.TextBox()
        Me.ckbAutoDetDeps = New System.Windows.Forms.CheckBox()
        Me.labAltFName = New System.Windows.Forms.Label()
        Me.txtAltFName = New System.Windows.Forms.TextBox()
        Me.labDesFName = New System.Windows.Forms.Label()
        Me.txtDesFName = New System.Windows.Forms.TextBox()
        Me.splitFiles = New System.Windows.Forms.SplitContainer()
        Me.gbCopyFiles = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAddCopyFile = New System.Windows.Forms.Button()
        Me.gridCopyFiles = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCopyFiles = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemDeleteCopyFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilesToCopyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbDetDeps = New System.Windows.Forms.GroupBox()
        Me.gridCopyBackFiles = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FilesToCopyBackBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAddCopyBackFile = New System.Windows.Forms.Button()
        Me.txtCopyBackDir = New System.Windows.Forms.TextBox()
        Me.labCopyBackDir = New System.Windows.Forms.Label()
        Me.btnBrowseCopyBackDir = New System.Windows.Forms.Button()
        Me.panMain.SuspendLayout()
        CType(Me.EvaluatorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcEvalConfig.SuspendLayout()
        Me.tpIndirect.SuspendLayout()
        Me.tpDirect.SuspendLayout()
        CType(Me.gridAssemblies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRespFuncs.SuspendLayout()
        Me.gbAssemblies.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DirectAssembliesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCmdLine.SuspendLayout()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tpLSC.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.LSCModelEvaluatorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitFiles.Panel1.SuspendLayout()
        Me.splitFiles.Panel2.SuspendLayout()
        Me.splitFiles.SuspendLayout()
        Me.gbCopyFiles.SuspendLayout()
        CType(Me.gridCopyFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCopyFiles.SuspendLayout()
        CType(Me.FilesToCopyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDetDeps.SuspendLayout()
        CType(Me.gridCopyBackFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilesToCopyBackBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panMain
        '
        Me.panMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Size = New System.Drawing.Size(1005, 422)
        '
        'tcEvalConfig
        '
        Me.tcEvalConfig.Controls.Add(Me.tpLSC)
        Me.tcEvalConfig.Size = New System.Drawing.Size(991, 386)
        Me.tcEvalConfig.Controls.SetChildIndex(Me.tpDirect, 0)
        Me.tcEvalConfig.Controls.SetChildIndex(Me.tpIndirect, 0)
        Me.tcEvalConfig.Controls.SetChildIndex(Me.tpLSC, 0)
        '
        'tpIndirect
        '
        Me.tpIndirect.Size = New System.Drawing.Size(983, 360)
        '
        'tpDirect
        '
        Me.tpDirect.Size = New System.Drawing.Size(983, 360)
        '
        'gridAssemblies
        '
        Me.gridAssemblies.Rows.Count = 1
        Me.gridAssemblies.Rows.DefaultSize = 17
        Me.gridAssemblies.ShowCellLabels = True
        Me.gridAssemblies.Size = New System.Drawing.Size(965, 54)
        '
        'gridRespFuncs
        '
        Me.gridRespFuncs.Rows.Count = 1
        Me.gridRespFuncs.Rows.DefaultSize = 17
        Me.gridRespFuncs.ShowCellLabels = True
        Me.gridRespFuncs.Size = New System.Drawing.Size(971, 224)
        '
        'gbRespFuncs
        '
        Me.gbRespFuncs.Size = New System.Drawing.Size(977, 243)
        '
        'gbAssemblies
        '
        Me.gbAssemblies.Size = New System.Drawing.Size(977, 107)
        '
        'btnAddAssembly
        '
        Me.btnAddAssembly.Location = New System.Drawing.Point(927, 78)
        '
        'btnRemAssembly
        '
        Me.btnRemAssembly.Location = New System.Drawing.Point(863, 78)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Size = New System.Drawing.Size(977, 354)
        Me.SplitContainer1.SplitterDistance = 107
        '
        'ckbBatchEval
        '
        Me.ckbBatchEval.Enabled = False
        '
        'txtCmdLine
        '
        Me.txtCmdLine.Size = New System.Drawing.Size(957, 166)
        '
        'gbCmdLine
        '
        Me.gbCmdLine.Size = New System.Drawing.Size(963, 185)
        '
        'tpLSC
        '
        Me.tpLSC.Controls.Add(Me.SplitContainer2)
        Me.tpLSC.Controls.Add(Me.splitFiles)
        Me.tpLSC.Location = New System.Drawing.Point(4, 22)
        Me.tpLSC.Name = "tpLSC"
        Me.tpLSC.Size = New System.Drawing.Size(983, 360)
        Me.tpLSC.TabIndex = 2
        Me.tpLSC.Text = "LSC"
        Me.tpLSC.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.IsSplitterFixed = True
        Me.SplitContainer2.Location = New System.Drawing.Point(6, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.txtConnStr)
        Me.SplitContainer2.Panel1.Controls.Add(Me.labConnStr)
        Me.SplitContainer2.Panel1.Controls.Add(Me.labServerConn)
        Me.SplitContainer2.Panel1.Controls.Add(Me.btnConnServer)
        Me.SplitContainer2.Panel1.Controls.Add(Me.btnBrowseJobFolder)
        Me.SplitContainer2.Panel1.Controls.Add(Me.labLSCJobFolder)
        Me.SplitContainer2.Panel1.Controls.Add(Me.txtLSCJobFolder)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.ckbAutoDetDeps)
        Me.SplitContainer2.Panel2.Controls.Add(Me.labAltFName)
        Me.SplitContainer2.Panel2.Controls.Add(Me.txtAltFName)
        Me.SplitContainer2.Panel2.Controls.Add(Me.labDesFName)
        Me.SplitContainer2.Panel2.Controls.Add(Me.txtDesFName)
        Me.SplitContainer2.Size = New System.Drawing.Size(971, 104)
        Me.SplitContainer2.SplitterDistance = 487
        Me.SplitContainer2.TabIndex = 4
        '
        'txtConnStr
        '
        Me.txtConnStr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtConnStr.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LSCModelEvaluatorBindingSource, "LSCConnectionString", True))
        Me.txtConnStr.Location = New System.Drawing.Point(138, 12)
        Me.txtConnStr.Name = "txtConnStr"
        Me.txtConnStr.Size = New System.Drawing.Size(325, 20)
        Me.txtConnStr.TabIndex = 7
        '
        'LSCModelEvaluatorBindingSource
        '
        Me.LSCModelEvaluatorBindingSource.DataSource = GetType(LSCModelEvaluator)
        '
        'labConnStr
        '
        Me.labConnStr.AutoSize = True
        Me.labConnStr.Location = New System.Drawing.Point(7, 15)
        Me.labConnStr.Name = "labConnStr"
        Me.labConnStr.Size = New System.Drawing.Size(114, 13)
        Me.labConnStr.TabIndex = 6
        Me.labConnStr.Text = "LSC Connection String"
        '
        'labServerConn
        '
        Me.labServerConn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labServerConn.ImageIndex = 1
        Me.labServerConn.ImageList = Me.ilServerConn
        Me.labServerConn.Location = New System.Drawing.Point(7, 66)
        Me.labServerConn.Name = "labServerConn"
        Me.labServerConn.Size = New System.Drawing.Size(57, 23)
        Me.labServerConn.TabIndex = 5
        Me.labServerConn.Text = "Offline"
        Me.labServerConn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ilServerConn
        '
        Me.ilServerConn.ImageStream = CType(resources.GetObject("ilServerConn.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilServerConn.TransparentColor = System.Drawing.Color.Magenta
        Me.ilServerConn.Images.SetKeyName(0, "OK.bmp")
        Me.ilServerConn.Images.SetKeyName(1, "Offline.bmp")
        '
        'btnConnServer
        '
        Me.btnConnServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnServer.Location = New System.Drawing.Point(70, 66)
        Me.btnConnServer.Name = "btnConnServer"
        Me.btnConnServer.Size = New System.Drawing.Size(393, 23)
        Me.btnConnServer.TabIndex = 4
        Me.btnConnServer.Text = "Connect"
        Me.btnConnServer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConnServer.UseVisualStyleBackColor = True
        '
        'btnBrowseJobFolder
        '
        Me.btnBrowseJobFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseJobFolder.Location = New System.Drawing.Point(439, 36)
        Me.btnBrowseJobFolder.Name = "btnBrowseJobFolder"
        Me.btnBrowseJobFolder.Size = New System.Drawing.Size(24, 23)
        Me.btnBrowseJobFolder.TabIndex = 2
        Me.btnBrowseJobFolder.Text = "..."
        Me.btnBrowseJobFolder.UseVisualStyleBackColor = True
        '
        'labLSCJobFolder
        '
        Me.labLSCJobFolder.AutoSize = True
        Me.labLSCJobFolder.Location = New System.Drawing.Point(6, 41)
        Me.labLSCJobFolder.Name = "labLSCJobFolder"
        Me.labLSCJobFolder.Size = New System.Drawing.Size(79, 13)
        Me.labLSCJobFolder.TabIndex = 0
        Me.labLSCJobFolder.Text = "LSC Job Folder"
        '
        'txtLSCJobFolder
        '
        Me.txtLSCJobFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLSCJobFolder.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LSCModelEvaluatorBindingSource, "JobFolder", True))
        Me.txtLSCJobFolder.Location = New System.Drawing.Point(197, 38)
        Me.txtLSCJobFolder.Name = "txtLSCJobFolder"
        Me.txtLSCJobFolder.Size = New System.Drawing.Size(236, 20)
        Me.txtLSCJobFolder.TabIndex = 1
        '
        'ckbAutoDetDeps
        '
        Me.ckbAutoDetDeps.AutoSize = True
        Me.ckbAutoDetDeps.Location = New System.Drawing.Point(13, 70)
        Me.ckbAutoDetDeps.Name = "ckbAutoDetDeps"
        Me.ckbAutoDetDeps.Size = New System.Drawing.Size(248, 17)
        Me.ckbAutoDetDeps.TabIndex = 2
        Me.ckbAutoDetDeps.Text = "Automatically Detect Evaluation Dependencies"
        Me.ckbAutoDetDeps.UseVisualStyleBackColor = True
        '
        'labAltFName
        '
        Me.labAltFName.AutoSize = True
        Me.labAltFName.Location = New System.Drawing.Point(10, 15)
        Me.labAltFName.Name = "labAltFName"
        Me.labAltFName.Size = New System.Drawing.Size(99, 13)
        Me.labAltFName.TabIndex = 0
        Me.labAltFName.Text = "Alternate File Name"
        '
        'txtAltFName
        '
        Me.txtAltFName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAltFName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LSCModelEvaluatorBindingSource, "AlternateFileName", True))
        Me.txtAltFName.Location = New System.Drawing.Point(115, 12)
        Me.txtAltFName.Name = "txtAltFName"
        Me.txtAltFName.Size = New System.Drawing.Size(343, 20)
        Me.txtAltFName.TabIndex = 1
        '
        'labDesFName
        '
        Me.labDesFName.AutoSize = True
        Me.labDesFName.Location = New System.Drawing.Point(10, 43)
        Me.labDesFName.Name = "labDesFName"
        Me.labDesFName.Size = New System.Drawing.Size(90, 13)
        Me.labDesFName.TabIndex = 0
        Me.labDesFName.Text = "Design File Name"
        '
        'txtDesFName
        '
        Me.txtDesFName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesFName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LSCModelEvaluatorBindingSource, "DesignFileName", True))
        Me.txtDesFName.Location = New System.Drawing.Point(115, 39)
        Me.txtDesFName.Name = "txtDesFName"
        Me.txtDesFName.Size = New System.Drawing.Size(343, 20)
        Me.txtDesFName.TabIndex = 1
        Me.toolTip.SetToolTip(Me.txtDesFName, "The full path and name of the file into which to write the design configurations" & _
                " for evaluation.")
        '
        'splitFiles
        '
        Me.splitFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitFiles.Location = New System.Drawing.Point(3, 113)
        Me.splitFiles.Name = "splitFiles"
        '
        'splitFiles.Panel1
        '
        Me.splitFiles.Panel1.Controls.Add(Me.gbCopyFiles)
        '
        'splitFiles.Panel2
        '
        Me.splitFiles.Panel2.Controls.Add(Me.gbDetDeps)
        Me.splitFiles.Size = New System.Drawing.Size(977, 244)
        Me.splitFiles.SplitterDistance = 490
        Me.splitFiles.TabIndex = 3
        '
        'gbCopyFiles
        '
        Me.gbCopyFiles.Controls.Add(Me.Label1)
        Me.gbCopyFiles.Controls.Add(Me.btnAddCopyFile)
        Me.gbCopyFiles.Controls.Add(Me.gridCopyFiles)
        Me.gbCopyFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbCopyFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCopyFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbCopyFiles.Location = New System.Drawing.Point(0, 0)
        Me.gbCopyFiles.Name = "gbCopyFiles"
        Me.gbCopyFiles.Size = New System.Drawing.Size(490, 244)
        Me.gbCopyFiles.TabIndex = 3
        Me.gbCopyFiles.TabStop = False
        Me.gbCopyFiles.Text = "Additional Files to Copy to Working Directory"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.DarkRed
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(466, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "These are in addition to any direct assemblies and the external evaluation driver" & _
            " file if there is one."
        '
        'btnAddCopyFile
        '
        Me.btnAddCopyFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCopyFile.Location = New System.Drawing.Point(432, 214)
        Me.btnAddCopyFile.Name = "btnAddCopyFile"
        Me.btnAddCopyFile.Size = New System.Drawing.Size(52, 23)
        Me.btnAddCopyFile.TabIndex = 1
        Me.btnAddCopyFile.Text = "Add"
        Me.btnAddCopyFile.UseVisualStyleBackColor = True
        '
        'gridCopyFiles
        '
        Me.gridCopyFiles.AllowDelete = True
        Me.gridCopyFiles.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCopyFiles.AllowFiltering = True
        Me.gridCopyFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCopyFiles.AutoClipboard = True
        Me.gridCopyFiles.AutoGenerateColumns = False
        Me.gridCopyFiles.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""File"";Caption:""File"";Style:""DataType:System.String;TextAlign:" & _
            "LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridCopyFiles.ContextMenuStrip = Me.cmsCopyFiles
        Me.gridCopyFiles.DataSource = Me.FilesToCopyBindingSource
        Me.gridCopyFiles.ExtendLastCol = True
        Me.gridCopyFiles.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCopyFiles.Location = New System.Drawing.Point(3, 53)
        Me.gridCopyFiles.Name = "gridCopyFiles"
        Me.gridCopyFiles.Rows.Count = 1
        Me.gridCopyFiles.Rows.DefaultSize = 17
        Me.gridCopyFiles.ShowCellLabels = True
        Me.gridCopyFiles.Size = New System.Drawing.Size(484, 155)
        Me.gridCopyFiles.TabIndex = 0
        '
        'cmsCopyFiles
        '
        Me.cmsCopyFiles.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemDeleteCopyFile})
        Me.cmsCopyFiles.Name = "cmsCopyFiles"
        Me.cmsCopyFiles.Size = New System.Drawing.Size(108, 26)
        '
        'cmsItemDeleteCopyFile
        '
        Me.cmsItemDeleteCopyFile.Image = CType(resources.GetObject("cmsItemDeleteCopyFile.Image"), System.Drawing.Image)
        Me.cmsItemDeleteCopyFile.Name = "cmsItemDeleteCopyFile"
        Me.cmsItemDeleteCopyFile.Size = New System.Drawing.Size(107, 22)
        Me.cmsItemDeleteCopyFile.Text = "Delete"
        '
        'FilesToCopyBindingSource
        '
        Me.FilesToCopyBindingSource.DataMember = "FilesToCopy"
        Me.FilesToCopyBindingSource.DataSource = Me.LSCModelEvaluatorBindingSource
        '
        'gbDetDeps
        '
        Me.gbDetDeps.Controls.Add(Me.gridCopyBackFiles)
        Me.gbDetDeps.Controls.Add(Me.btnAddCopyBackFile)
        Me.gbDetDeps.Controls.Add(Me.txtCopyBackDir)
        Me.gbDetDeps.Controls.Add(Me.labCopyBackDir)
        Me.gbDetDeps.Controls.Add(Me.btnBrowseCopyBackDir)
        Me.gbDetDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDetDeps.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDetDeps.ForeColor = System.Drawing.SystemColors.ControlText
        Me.gbDetDeps.Location = New System.Drawing.Point(0, 0)
        Me.gbDetDeps.Name = "gbDetDeps"
        Me.gbDetDeps.Size = New System.Drawing.Size(483, 244)
        Me.gbDetDeps.TabIndex = 2
        Me.gbDetDeps.TabStop = False
        Me.gbDetDeps.Text = "Files to Copy Back From Working Directory"
        '
        'gridCopyBackFiles
        '
        Me.gridCopyBackFiles.AllowDelete = True
        Me.gridCopyBackFiles.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridCopyBackFiles.AllowFiltering = True
        Me.gridCopyBackFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridCopyBackFiles.AutoClipboard = True
        Me.gridCopyBackFiles.AutoGenerateColumns = False
        Me.gridCopyBackFiles.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:20;Style:""Font:Microsoft Sans Serif, 8.25pt;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""File"";Caption:""File Name or Pattern"";Style:""DataType:System.String;Te" & _
            "xtAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridCopyBackFiles.DataSource = Me.FilesToCopyBackBindingSource
        Me.gridCopyBackFiles.ExtendLastCol = True
        Me.gridCopyBackFiles.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridCopyBackFiles.Location = New System.Drawing.Point(6, 53)
        Me.gridCopyBackFiles.Name = "gridCopyBackFiles"
        Me.gridCopyBackFiles.Rows.Count = 1
        Me.gridCopyBackFiles.Rows.DefaultSize = 19
        Me.gridCopyBackFiles.ShowCellLabels = True
        Me.gridCopyBackFiles.Size = New System.Drawing.Size(471, 155)
        Me.gridCopyBackFiles.TabIndex = 0
        '
        'FilesToCopyBackBindingSource
        '
        Me.FilesToCopyBackBindingSource.DataMember = "FilesToCopyback"
        Me.FilesToCopyBackBindingSource.DataSource = Me.LSCModelEvaluatorBindingSource
        '
        'btnAddCopyBackFile
        '
        Me.btnAddCopyBackFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCopyBackFile.Location = New System.Drawing.Point(425, 214)
        Me.btnAddCopyBackFile.Name = "btnAddCopyBackFile"
        Me.btnAddCopyBackFile.Size = New System.Drawing.Size(52, 23)
        Me.btnAddCopyBackFile.TabIndex = 1
        Me.btnAddCopyBackFile.Text = "Add"
        Me.btnAddCopyBackFile.UseVisualStyleBackColor = True
        '
        'txtCopyBackDir
        '
        Me.txtCopyBackDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCopyBackDir.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LSCModelEvaluatorBindingSource, "CopyBackFolder", True))
        Me.txtCopyBackDir.Location = New System.Drawing.Point(86, 27)
        Me.txtCopyBackDir.Name = "txtCopyBackDir"
        Me.txtCopyBackDir.Size = New System.Drawing.Size(345, 20)
        Me.txtCopyBackDir.TabIndex = 1
        '
        'labCopyBackDir
        '
        Me.labCopyBackDir.AutoSize = True
        Me.labCopyBackDir.Location = New System.Drawing.Point(10, 31)
        Me.labCopyBackDir.Name = "labCopyBackDir"
        Me.labCopyBackDir.Size = New System.Drawing.Size(70, 13)
        Me.labCopyBackDir.TabIndex = 0
        Me.labCopyBackDir.Text = "Into Directory"
        '
        'btnBrowseCopyBackDir
        '
        Me.btnBrowseCopyBackDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseCopyBackDir.Location = New System.Drawing.Point(434, 25)
        Me.btnBrowseCopyBackDir.Name = "btnBrowseCopyBackDir"
        Me.btnBrowseCopyBackDir.Size = New System.Drawing.Size(24, 23)
        Me.btnBrowseCopyBackDir.TabIndex = 2
        Me.btnBrowseCopyBackDir.Text = "..."
        Me.btnBrowseCopyBackDir.UseVisualStyleBackColor = True
        '
        'frmConfigureLSCModelEvaluator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1005, 522)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureLSCModelEvaluator"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        CType(Me.EvaluatorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcEvalConfig.ResumeLayout(False)
        Me.tpIndirect.ResumeLayout(False)
        Me.tpIndirect.PerformLayout()
        Me.tpDirect.ResumeLayout(False)
        CType(Me.gridAssemblies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRespFuncs.ResumeLayout(False)
        Me.gbAssemblies.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DirectAssembliesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCmdLine.ResumeLayout(False)
        Me.gbCmdLine.PerformLayout()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tpLSC.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.LSCModelEvaluatorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitFiles.Panel1.ResumeLayout(False)
        Me.splitFiles.Panel2.ResumeLayout(False)
        Me.splitFiles.ResumeLayout(False)
        Me.gbCopyFiles.ResumeLayout(False)
        Me.gbCopyFiles.PerformLayout()
        CType(Me.gridCopyFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCopyFiles.ResumeLayout(False)
        CType(Me.FilesToCopyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDetDeps.ResumeLayout(False)
        Me.gbDetDeps.PerformLayout()
        CType(Me.gridCopyBackFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilesToCopyBackBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents tpLSC As System.Windows.Forms.TabPage
    Protected Friend WithEvents txtDesFName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labDesFName As System.Windows.Forms.Label
    Protected Friend WithEvents LSCModelEvaluatorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtAltFName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labAltFName As System.Windows.Forms.Label
    Protected Friend WithEvents gbDetDeps As System.Windows.Forms.GroupBox
    Protected Friend WithEvents splitFiles As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbCopyFiles As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridCopyFiles As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents FilesToCopyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtLSCJobFolder As System.Windows.Forms.TextBox
    Protected Friend WithEvents labLSCJobFolder As System.Windows.Forms.Label
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnBrowseJobFolder As System.Windows.Forms.Button
    Protected Friend WithEvents ckbAutoDetDeps As System.Windows.Forms.CheckBox
    Protected Friend WithEvents btnAddCopyFile As System.Windows.Forms.Button
    Protected Friend WithEvents Label1 As System.Windows.Forms.Label
    Protected Friend WithEvents cmsCopyFiles As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemDeleteCopyFile As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents labServerConn As System.Windows.Forms.Label
    Protected Friend WithEvents btnConnServer As System.Windows.Forms.Button
    Protected Friend WithEvents ilServerConn As System.Windows.Forms.ImageList
    Protected Friend WithEvents labConnStr As System.Windows.Forms.Label
    Protected Friend WithEvents txtConnStr As System.Windows.Forms.TextBox
    Protected Friend WithEvents gridCopyBackFiles As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtCopyBackDir As System.Windows.Forms.TextBox
    Protected Friend WithEvents labCopyBackDir As System.Windows.Forms.Label
    Protected Friend WithEvents btnBrowseCopyBackDir As System.Windows.Forms.Button
    Protected Friend WithEvents FilesToCopyBackBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddCopyBackFile As System.Windows.Forms.Button
End Class
