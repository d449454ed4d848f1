Partial Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTMOBase))
        Me.tsRun = New System.Windows.Forms.ToolStrip()
        Me.tsbRun = New System.Windows.Forms.ToolStripButton()
        Me.tsbPause = New System.Windows.Forms.ToolStripButton()
        Me.tsbStop = New System.Windows.Forms.ToolStripButton()
        Me.hpMain = New System.Windows.Forms.HelpProvider()
        Me.tsResultViewer = New System.Windows.Forms.ToolStrip()
        Me.btnResultExpandAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbResultCollapseAll = New System.Windows.Forms.ToolStripButton()
        Me.cmsProgPlots = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsProgMon = New System.Windows.Forms.ToolStrip()
        Me.tsbExpandProgPlots = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseProgPlots = New System.Windows.Forms.ToolStripButton()
        Me.gridProgressView = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.sslStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sspbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.sslStatusDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sslElapsed = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sslElapsedDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sslSpaceSize = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sslSpaceSizeDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bgwExecuteSolve = New System.ComponentModel.BackgroundWorker()
        Me.timerRunTime = New System.Windows.Forms.Timer(Me.components)
        Me.bgwFileOperation = New System.ComponentModel.BackgroundWorker()
        Me.cmsLogGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemHideMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemHideMsgEntity = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssMsgTags = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowTags = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowEntryDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.sslEvals = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sslEvalsDat = New System.Windows.Forms.ToolStripStatusLabel()
        Me.gridResultView = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsResultPlots = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.legTasks = New Common.Logging.GUI.LogEntryGrid()
        Me.cmsTasks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemoveTask = New System.Windows.Forms.ToolStripMenuItem()
        Me.labToDo = New System.Windows.Forms.Label()
        Me.cdtpTasks = New C1.Win.C1Command.C1DockingTabPage()
        Me.nbpInput.SuspendLayout()
        Me.nbpProgMon.SuspendLayout()
        Me.nbpResults.SuspendLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbMain.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.cdtpMain.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpErrors.SuspendLayout()
        Me.tspTop.SuspendLayout()
        Me.tsRun.SuspendLayout()
        Me.tsResultViewer.SuspendLayout()
        Me.tsProgMon.SuspendLayout()
        CType(Me.gridProgressView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLogGrid.SuspendLayout()
        CType(Me.gridResultView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTasks.SuspendLayout()
        Me.cdtpTasks.SuspendLayout()

        Me.SuspendLayout()
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input Editor"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input Editor"
        Me.nbpInput.Size = New System.Drawing.Size(295, 472)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Controls.Add(Me.gridProgressView)
        Me.nbpProgMon.Controls.Add(Me.tsProgMon)
        Me.nbpProgMon.Size = New System.Drawing.Size(295, 472)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Controls.Add(Me.gridResultView)
        Me.nbpResults.Controls.Add(Me.tsResultViewer)
        Me.nbpResults.Size = New System.Drawing.Size(295, 472)
        '
        'legMain
        '
        Me.legMain.ContextMenuStrip = Me.cmsLogGrid
        Me.legMain.MaxEntries = 1000
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(870, 129)
        '
        'labErrRep
        '
        Me.labErrRep.Size = New System.Drawing.Size(870, 24)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.ShowCellLabels = True
        Me.wgInput.Size = New System.Drawing.Size(295, 447)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf
        '
        'nbMain
        '
        Me.nbMain.Size = New System.Drawing.Size(297, 610)
        Me.nbMain.StackButtonCount = 3
        '
        'ccdMain
        '
        Me.ccdMain.AutoDockBottom = True
        Me.ccdMain.Size = New System.Drawing.Size(300, 631)
        '
        'cdtMain
        '
        Me.cdtMain.SelectedIndex = 2
        Me.cdtMain.Size = New System.Drawing.Size(300, 631)
        '
        'cdtpMain
        '
        Me.cdtpMain.Size = New System.Drawing.Size(297, 630)
        Me.cdtpMain.Text = "Results Viewer"
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(300, 480)
        Me.ccdBottom.Size = New System.Drawing.Size(870, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.Controls.Add(Me.cdtpTasks)
        Me.cdtBottom.Size = New System.Drawing.Size(870, 200)
        Me.cdtBottom.Controls.SetChildIndex(Me.cdtpTasks, 0)
        Me.cdtBottom.Controls.SetChildIndex(Me.cdtpErrors, 0)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(870, 173)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 631)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 680)
        Me.tspBottom.Size = New System.Drawing.Size(1170, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1170, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 680)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsRun)
        Me.tspTop.Size = New System.Drawing.Size(1170, 49)
        Me.tspTop.Controls.SetChildIndex(Me.tsRun, 0)
        '
        'tsRun
        '
        Me.tsRun.Dock = System.Windows.Forms.DockStyle.None
        Me.tsRun.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRun, Me.tsbPause, Me.tsbStop})
        Me.tsRun.Location = New System.Drawing.Point(283, 24)
        Me.tsRun.Name = "tsRun"
        Me.tsRun.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsRun.Size = New System.Drawing.Size(81, 25)
        Me.tsRun.TabIndex = 2
        '
        'tsbRun
        '
        Me.tsbRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRun.Image = CType(resources.GetObject("tsbRun.Image"), System.Drawing.Image)
        Me.tsbRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRun.Name = "tsbRun"
        Me.tsbRun.Size = New System.Drawing.Size(23, 22)
        '
        'tsbPause
        '
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = CType(resources.GetObject("tsbPause.Image"), System.Drawing.Image)
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Size = New System.Drawing.Size(23, 22)
        '
        'tsbStop
        '
        Me.tsbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStop.Image = CType(resources.GetObject("tsbStop.Image"), System.Drawing.Image)
        Me.tsbStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.Size = New System.Drawing.Size(23, 22)
        '
        'tsResultViewer
        '
        Me.tsResultViewer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnResultExpandAll, Me.tsbResultCollapseAll})
        Me.tsResultViewer.Location = New System.Drawing.Point(0, 0)
        Me.tsResultViewer.Name = "tsResultViewer"
        Me.tsResultViewer.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsResultViewer.Size = New System.Drawing.Size(295, 25)
        Me.tsResultViewer.TabIndex = 1
        Me.tsResultViewer.Text = "ToolStrip1"
        '
        'btnResultExpandAll
        '
        Me.btnResultExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnResultExpandAll.Image = My.Resources.Resources.TreeExpandAll
        Me.btnResultExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnResultExpandAll.Name = "btnResultExpandAll"
        Me.btnResultExpandAll.Size = New System.Drawing.Size(23, 22)
        '
        'tsbResultCollapseAll
        '
        Me.tsbResultCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbResultCollapseAll.Image = My.Resources.Resources.TreeCollapseAll
        Me.tsbResultCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResultCollapseAll.Name = "tsbResultCollapseAll"
        Me.tsbResultCollapseAll.Size = New System.Drawing.Size(23, 22)
        '
        'cmsProgPlots
        '
        Me.cmsProgPlots.Name = "cmsProgressPlots"
        Me.cmsProgPlots.Size = New System.Drawing.Size(61, 4)
        '
        'tsProgMon
        '
        Me.tsProgMon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandProgPlots, Me.tsbCollapseProgPlots})
        Me.tsProgMon.Location = New System.Drawing.Point(0, 0)
        Me.tsProgMon.Name = "tsProgMon"
        Me.tsProgMon.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsProgMon.Size = New System.Drawing.Size(295, 25)
        Me.tsProgMon.TabIndex = 0
        Me.tsProgMon.Text = "ToolStrip1"
        '
        'tsbExpandProgPlots
        '
        Me.tsbExpandProgPlots.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandProgPlots.Image = My.Resources.Resources.TreeExpandAll
        Me.tsbExpandProgPlots.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandProgPlots.Name = "tsbExpandProgPlots"
        Me.tsbExpandProgPlots.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandProgPlots.Text = "ToolStripButton1"
        '
        'tsbCollapseProgPlots
        '
        Me.tsbCollapseProgPlots.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseProgPlots.Image = My.Resources.Resources.TreeCollapseAll
        Me.tsbCollapseProgPlots.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseProgPlots.Name = "tsbCollapseProgPlots"
        Me.tsbCollapseProgPlots.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseProgPlots.Text = "ToolStripButton2"
        '
        'gridProgressView
        '
        Me.gridProgressView.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridProgressView.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridProgressView.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridProgressView.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Caption:""Available Progr" &
    "ess Plots"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridProgressView.ContextMenuStrip = Me.cmsProgPlots
        Me.gridProgressView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridProgressView.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridProgressView.ExtendLastCol = True
        Me.gridProgressView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridProgressView.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridProgressView.Location = New System.Drawing.Point(0, 25)
        Me.gridProgressView.Name = "gridProgressView"
        Me.gridProgressView.Rows.Count = 1
        Me.gridProgressView.Rows.DefaultSize = 19
        Me.gridProgressView.ShowCellLabels = True
        Me.gridProgressView.Size = New System.Drawing.Size(295, 447)
        Me.gridProgressView.StyleInfo = resources.GetString("gridProgressView.StyleInfo")
        Me.gridProgressView.TabIndex = 13
        Me.gridProgressView.Tree.Column = 1
        Me.gridProgressView.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.SimpleLeaf
        Me.gridProgressView.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'sslStatus
        '
        Me.sslStatus.BackColor = System.Drawing.SystemColors.Control
        Me.sslStatus.Name = "sslStatus"
        Me.sslStatus.Size = New System.Drawing.Size(42, 17)
        Me.sslStatus.Text = "Status:"
        '
        'sspbProgress
        '
        Me.sspbProgress.BackColor = System.Drawing.SystemColors.Control
        Me.sspbProgress.Name = "sspbProgress"
        Me.sspbProgress.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.sspbProgress.Size = New System.Drawing.Size(120, 16)
        '
        'sslStatusDat
        '
        Me.sslStatusDat.AutoSize = False
        Me.sslStatusDat.BackColor = System.Drawing.SystemColors.Control
        Me.sslStatusDat.Name = "sslStatusDat"
        Me.sslStatusDat.Size = New System.Drawing.Size(250, 17)
        Me.sslStatusDat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sslElapsed
        '
        Me.sslElapsed.BackColor = System.Drawing.SystemColors.Control
        Me.sslElapsed.Name = "sslElapsed"
        Me.sslElapsed.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.sslElapsed.Size = New System.Drawing.Size(70, 17)
        Me.sslElapsed.Text = "Elapsed:"
        '
        'sslElapsedDat
        '
        Me.sslElapsedDat.AutoSize = False
        Me.sslElapsedDat.BackColor = System.Drawing.SystemColors.Control
        Me.sslElapsedDat.Name = "sslElapsedDat"
        Me.sslElapsedDat.Size = New System.Drawing.Size(200, 17)
        '
        'sslSpaceSize
        '
        Me.sslSpaceSize.BackColor = System.Drawing.SystemColors.Control
        Me.sslSpaceSize.DoubleClickEnabled = True
        Me.sslSpaceSize.Name = "sslSpaceSize"
        Me.sslSpaceSize.Size = New System.Drawing.Size(111, 17)
        Me.sslSpaceSize.Text = "Solution Space Size:"
        '
        'sslSpaceSizeDat
        '
        Me.sslSpaceSizeDat.AutoSize = False
        Me.sslSpaceSizeDat.BackColor = System.Drawing.SystemColors.Control
        Me.sslSpaceSizeDat.DoubleClickEnabled = True
        Me.sslSpaceSizeDat.Name = "sslSpaceSizeDat"
        Me.sslSpaceSizeDat.Size = New System.Drawing.Size(111, 17)
        '
        'bgwExecuteSolve
        '
        Me.bgwExecuteSolve.WorkerReportsProgress = True
        Me.bgwExecuteSolve.WorkerSupportsCancellation = True
        '
        'timerRunTime
        '
        Me.timerRunTime.Interval = 1000
        '
        'bgwFileOperation
        '
        Me.bgwFileOperation.WorkerReportsProgress = True
        Me.bgwFileOperation.WorkerSupportsCancellation = True
        '
        'cmsLogGrid
        '
        Me.cmsLogGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemHideMsg, Me.cmsItemHideMsgEntity, Me.tssMsgTags, Me.cmsItemShowTags, Me.ToolStripMenuItem1, Me.cmsItemShowEntryDetails})
        Me.cmsLogGrid.Name = "cmsLogGrid"
        Me.cmsLogGrid.Size = New System.Drawing.Size(186, 104)
        '
        'cmsItemHideMsg
        '
        Me.cmsItemHideMsg.Name = "cmsItemHideMsg"
        Me.cmsItemHideMsg.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemHideMsg.Text = "Hide Message For All"
        '
        'cmsItemHideMsgEntity
        '
        Me.cmsItemHideMsgEntity.Name = "cmsItemHideMsgEntity"
        Me.cmsItemHideMsgEntity.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemHideMsgEntity.Text = "Hide Message For {0}"
        '
        'tssMsgTags
        '
        Me.tssMsgTags.Name = "tssMsgTags"
        Me.tssMsgTags.Size = New System.Drawing.Size(182, 6)
        '
        'cmsItemShowTags
        '
        Me.cmsItemShowTags.Name = "cmsItemShowTags"
        Me.cmsItemShowTags.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemShowTags.Text = "Hide Tags"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(182, 6)
        '
        'cmsItemShowEntryDetails
        '
        Me.cmsItemShowEntryDetails.Name = "cmsItemShowEntryDetails"
        Me.cmsItemShowEntryDetails.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemShowEntryDetails.Text = "Show Entry Details"
        '
        'sslEvals
        '
        Me.sslEvals.BackColor = System.Drawing.SystemColors.Control
        Me.sslEvals.Name = "sslEvals"
        Me.sslEvals.Size = New System.Drawing.Size(70, 17)
        Me.sslEvals.Text = "Evaluations:"
        '
        'sslEvalsDat
        '
        Me.sslEvalsDat.AutoSize = False
        Me.sslEvalsDat.BackColor = System.Drawing.SystemColors.Control
        Me.sslEvalsDat.Name = "sslEvalsDat"
        Me.sslEvalsDat.Size = New System.Drawing.Size(250, 17)
        '
        'gridResultView
        '
        Me.gridResultView.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridResultView.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.gridResultView.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridResultView.AutoGenerateColumns = False
        Me.gridResultView.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Caption:""Available Resul" &
    "t Plots"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridResultView.ContextMenuStrip = Me.cmsResultPlots
        Me.gridResultView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridResultView.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridResultView.ExtendLastCol = True
        Me.gridResultView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridResultView.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridResultView.Location = New System.Drawing.Point(0, 25)
        Me.gridResultView.Name = "gridResultView"
        Me.gridResultView.Rows.Count = 1
        Me.gridResultView.Rows.DefaultSize = 19
        Me.gridResultView.ShowCellLabels = True
        Me.gridResultView.Size = New System.Drawing.Size(295, 447)
        Me.gridResultView.StyleInfo = resources.GetString("gridResultView.StyleInfo")
        Me.gridResultView.TabIndex = 2
        Me.gridResultView.Tree.Column = 1
        '
        'cmsResultPlots
        '
        Me.cmsResultPlots.Name = "cmsResultPlots"
        Me.cmsResultPlots.Size = New System.Drawing.Size(61, 4)
        '
        'legTasks
        '
        Me.legTasks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.legTasks.AllowEditing = False
        Me.legTasks.AllowFiltering = True
        Me.legTasks.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.legTasks.AutoClipboard = True
        Me.legTasks.AutoGenerateColumns = False
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.ContextMenuStrip = Me.cmsTasks
        Me.legTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.legTasks.ExtendLastCol = True
        Me.legTasks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.legTasks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.legTasks.Location = New System.Drawing.Point(0, 44)
        Me.legTasks.Log = Nothing
        Me.legTasks.MaxEntries = -1
        Me.legTasks.Name = "legTasks"
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.legTasks.ShowCellLabels = True
        Me.legTasks.ShowTagColumn = False
        Me.legTasks.Size = New System.Drawing.Size(870, 129)
        Me.legTasks.StyleInfo = resources.GetString("legTasks.StyleInfo")
        Me.legTasks.TabIndex = 1
        '
        'cmsTasks
        '
        Me.cmsTasks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRemoveTask})
        Me.cmsTasks.Name = "cmdTasks"
        Me.cmsTasks.Size = New System.Drawing.Size(145, 26)
        '
        'cmsItemRemoveTask
        '
        Me.cmsItemRemoveTask.Image = CType(resources.GetObject("cmsItemRemoveTask.Image"), System.Drawing.Image)
        Me.cmsItemRemoveTask.Name = "cmsItemRemoveTask"
        Me.cmsItemRemoveTask.Size = New System.Drawing.Size(144, 22)
        Me.cmsItemRemoveTask.Text = "Remove Task"
        '
        'labToDo
        '
        Me.labToDo.BackColor = System.Drawing.SystemColors.Info
        Me.labToDo.Dock = System.Windows.Forms.DockStyle.Top
        Me.labToDo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labToDo.Location = New System.Drawing.Point(0, 20)
        Me.labToDo.Name = "labToDo"
        Me.labToDo.Size = New System.Drawing.Size(870, 24)
        Me.labToDo.TabIndex = 0
        Me.labToDo.Text = "Task Report"
        Me.labToDo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cdtpTasks
        '
        Me.cdtpTasks.CaptionVisible = True
        Me.cdtpTasks.Controls.Add(Me.legTasks)
        Me.cdtpTasks.Controls.Add(Me.labToDo)
        Me.cdtpTasks.Location = New System.Drawing.Point(0, 3)
        Me.cdtpTasks.Name = "cdtpTasks"
        Me.cdtpTasks.Size = New System.Drawing.Size(870, 173)
        Me.cdtpTasks.TabIndex = 0
        Me.cdtpTasks.Text = "Tasks"
        '
        'frmTMOBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSize = True
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(1170, 702)
        Me.CloseFormsOnChange = My.MySettings.Default.CloseForms
        Me.DataBindings.Add(New System.Windows.Forms.Binding("CloseFormsOnChange", My.MySettings.Default, "CloseForms", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.DataBindings.Add(New System.Windows.Forms.Binding("ShowLogEntryTags", My.MySettings.Default, "ShowErrorTags", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.DoubleBuffered = True
        Me.KeyPreview = False
        Me.MaxEntriesShown = 1000
        Me.Name = "frmTMOBase"
        Me.ShowLogEntryTags = My.MySettings.Default.ShowErrorTags
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.nbpInput.ResumeLayout(False)
        Me.nbpInput.PerformLayout()
        Me.nbpProgMon.ResumeLayout(False)
        Me.nbpProgMon.PerformLayout()
        Me.nbpResults.ResumeLayout(False)
        Me.nbpResults.PerformLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbMain.ResumeLayout(False)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.cdtpMain.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpErrors.ResumeLayout(False)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        Me.tsRun.ResumeLayout(False)
        Me.tsRun.PerformLayout()
        Me.tsResultViewer.ResumeLayout(False)
        Me.tsResultViewer.PerformLayout()
        Me.tsProgMon.ResumeLayout(False)
        Me.tsProgMon.PerformLayout()
        CType(Me.gridProgressView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLogGrid.ResumeLayout(False)
        CType(Me.gridResultView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTasks.ResumeLayout(False)
        Me.cdtpTasks.ResumeLayout(False)

        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
