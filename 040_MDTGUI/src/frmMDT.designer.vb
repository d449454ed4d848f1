Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Drawing.Design
Imports System.Text
Imports Common
Imports Common.Sorting
Imports Common.Extensions.Form
Imports Common.Extensions.Forms
Imports Common.Extensions.String
Imports Common.Extensions.Strings
Imports GUI
Imports GUI.FileIO
Imports Util
Imports Resources
Imports MicrogridDesignTool

Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMDT))
        Me.bgwFileOperation = New System.ComponentModel.BackgroundWorker
        Me.tsSolver = New System.Windows.Forms.ToolStrip
        Me.tsbRun = New System.Windows.Forms.ToolStripButton
        Me.tsbPause = New System.Windows.Forms.ToolStripButton
        Me.tsbStop = New System.Windows.Forms.ToolStripButton
        Me.bgwSolver = New System.ComponentModel.BackgroundWorker
        Me.sslStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.sspbProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.sslStatusDat = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslElapsed = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslElapsedDat = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslSpaceSize = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslSpaceSizeDat = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsProgMon = New System.Windows.Forms.ToolStrip
        Me.tsbExpandProgPlots = New System.Windows.Forms.ToolStripButton
        Me.tsbCollapseProgPlots = New System.Windows.Forms.ToolStripButton
        Me.gridProgressView = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsProgPlots = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsResultPlots = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsResultViewer = New System.Windows.Forms.ToolStrip
        Me.tsbExpandResultPlots = New System.Windows.Forms.ToolStripButton
        Me.tsbCollapseResultPlots = New System.Windows.Forms.ToolStripButton
        Me.sslEvals = New System.Windows.Forms.ToolStripStatusLabel
        Me.sslEvalsDat = New System.Windows.Forms.ToolStripStatusLabel
        Me.gridResultView = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cmsResultItemViewInput = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsProgressItemViewInput = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemRenameResultSet = New System.Windows.Forms.ToolStripMenuItem
        Me.timerRunTime = New System.Windows.Forms.Timer(Me.components)
        Me.cmsItemAddMicrogrid = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemRemoveMicrogrid = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemCopyMicrogrid = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemPasteMicrogrid = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsItemDuplicateMicrogrid = New System.Windows.Forms.ToolStripMenuItem
        Me.timerBackup = New System.Windows.Forms.Timer(Me.components)
        Me.cdtpTasks.SuspendLayout()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.tsSolver.SuspendLayout()
        Me.tsProgMon.SuspendLayout()
        CType(Me.gridProgressView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsResultViewer.SuspendLayout()
        CType(Me.gridResultView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'legTasks
        '
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.DataSource = resources.GetObject("legTasks.DataSource")
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Common.Logging.Log)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        '
        'labTasks
        '
        Me.labTasks.Image = CType(resources.GetObject("labTasks.Image"), System.Drawing.Image)
        Me.labTasks.Text = "       Task Report"
        Me.toolTip.SetToolTip(Me.labTasks, "To create Tasks, add ""TODO"" messages to the notes of any item (ex. ""TODO: Compl" & _
                "ete this entry."").")
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input Editor"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input Editor"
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
        '
        'legMain
        '
        Me.legMain.Location = New System.Drawing.Point(0, 48)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType((((C1.Win.C1FlexGrid.TreeStyleFlags.Lines Or C1.Win.C1FlexGrid.TreeStyleFlags.Symbols) _
                    Or C1.Win.C1FlexGrid.TreeStyleFlags.Leaf) _
                    Or C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar), C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'nbMain
        '
        Me.nbMain.Style.Panel.Header.Background = System.Drawing.SystemColors.ControlLight
        Me.nbMain.Style.Panel.Header.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Panel.Header.Height = 1
        Me.nbMain.Style.Section.Header.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Section.Header.Height = 24
        Me.nbMain.Style.Separator.LightColor = System.Drawing.SystemColors.InactiveBorder
        Me.nbMain.Style.Separator.NormalColor = System.Drawing.SystemColors.ActiveBorder
        '
        'cdtpMain
        '
        Me.cdtpMain.Text = "Results Viewer"
        '
        'cdtBottom
        '
        Me.cdtBottom.AutoHiding = True
        Me.cdtBottom.SelectedIndex = 1
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsSolver)
        Me.tspTop.Controls.SetChildIndex(Me.tsSolver, 0)
        '
        'bgwFileOperation
        '
        Me.bgwFileOperation.WorkerReportsProgress = True
        Me.bgwFileOperation.WorkerSupportsCancellation = True
        '
        'tsSolver
        '
        Me.tsSolver.Dock = System.Windows.Forms.DockStyle.None
        Me.tsSolver.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRun, Me.tsbPause, Me.tsbStop})
        Me.tsSolver.Location = New System.Drawing.Point(282, 24)
        Me.tsSolver.Name = "tsSolver"
        Me.tsSolver.Size = New System.Drawing.Size(81, 25)
        Me.tsSolver.TabIndex = 2
        '
        'tsbRun
        '
        Me.tsbRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRun.Image = CType(resources.GetObject("tsbRun.Image"), System.Drawing.Image)
        Me.tsbRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRun.Name = "tsbRun"
        Me.tsbRun.Size = New System.Drawing.Size(23, 22)
        Me.tsbRun.Text = "Run the Solver"
        '
        'tsbPause
        '
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = CType(resources.GetObject("tsbPause.Image"), System.Drawing.Image)
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Size = New System.Drawing.Size(23, 22)
        Me.tsbPause.Text = "Pause the Running Solver"
        '
        'tsbStop
        '
        Me.tsbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStop.Image = CType(resources.GetObject("tsbStop.Image"), System.Drawing.Image)
        Me.tsbStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.Size = New System.Drawing.Size(23, 22)
        Me.tsbStop.Text = "Stop the Running Solver"
        '
        'bgwSolver
        '
        Me.bgwSolver.WorkerReportsProgress = True
        Me.bgwSolver.WorkerSupportsCancellation = True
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
        Me.sslSpaceSizeDat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsProgMon
        '
        Me.tsProgMon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandProgPlots, Me.tsbCollapseProgPlots})
        Me.tsProgMon.Location = New System.Drawing.Point(0, 0)
        Me.tsProgMon.Name = "tsProgMon"
        Me.tsProgMon.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsProgMon.Size = New System.Drawing.Size(295, 25)
        Me.tsProgMon.TabIndex = 1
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
        Me.gridProgressView.AutoGenerateColumns = False
        Me.gridProgressView.ColumnInfo = "2,1,0,0,0,95,Columns:1{Caption:""Available Progress Plots"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridProgressView.ContextMenuStrip = Me.cmsProgPlots
        Me.gridProgressView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridProgressView.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor) _
                    Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
                    Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
                    Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
                    Or C1.Win.C1FlexGrid.EditFlags.EditOnRequest), C1.Win.C1FlexGrid.EditFlags)
        Me.gridProgressView.ExtendLastCol = True
        Me.gridProgressView.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridProgressView.Location = New System.Drawing.Point(0, 25)
        Me.gridProgressView.Name = "gridProgressView"
        Me.gridProgressView.Rows.Count = 1
        Me.gridProgressView.Rows.DefaultSize = 19
        Me.gridProgressView.ShowCellLabels = True
        Me.gridProgressView.Size = New System.Drawing.Size(295, 512)
        Me.gridProgressView.TabIndex = 2
        Me.gridProgressView.Tree.Column = 1
        '
        'cmsProgPlots
        '
        Me.cmsProgPlots.Name = "cmsProgressPlots"
        Me.cmsProgPlots.Size = New System.Drawing.Size(61, 4)
        '
        'cmsResultPlots
        '
        Me.cmsResultPlots.Name = "cmsResultPlots"
        Me.cmsResultPlots.Size = New System.Drawing.Size(61, 4)
        '
        'tsResultViewer
        '
        Me.tsResultViewer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandResultPlots, Me.tsbCollapseResultPlots})
        Me.tsResultViewer.Location = New System.Drawing.Point(0, 0)
        Me.tsResultViewer.Name = "tsResultViewer"
        Me.tsResultViewer.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsResultViewer.Size = New System.Drawing.Size(295, 25)
        Me.tsResultViewer.TabIndex = 2
        Me.tsResultViewer.Text = "ToolStrip1"
        '
        'tsbExpandResultPlots
        '
        Me.tsbExpandResultPlots.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandResultPlots.Image = My.Resources.Resources.TreeExpandAll
        Me.tsbExpandResultPlots.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandResultPlots.Name = "tsbExpandResultPlots"
        Me.tsbExpandResultPlots.Size = New System.Drawing.Size(23, 22)
        '
        'tsbCollapseResultPlots
        '
        Me.tsbCollapseResultPlots.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseResultPlots.Image = My.Resources.Resources.TreeCollapseAll
        Me.tsbCollapseResultPlots.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseResultPlots.Name = "tsbCollapseResultPlots"
        Me.tsbCollapseResultPlots.Size = New System.Drawing.Size(23, 22)
        '
        'sslEvals
        '
        Me.sslEvals.BackColor = System.Drawing.SystemColors.Control
        Me.sslEvals.Name = "sslEvals"
        Me.sslEvals.Size = New System.Drawing.Size(65, 17)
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
        Me.gridResultView.ColumnInfo = "2,1,0,0,0,95,Columns:1{Caption:""Available Results Plots"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridResultView.ContextMenuStrip = Me.cmsResultPlots
        Me.gridResultView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridResultView.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridResultView.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.UseNumericEditor) _
                    Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
                    Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
                    Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
                    Or C1.Win.C1FlexGrid.EditFlags.EditOnRequest), C1.Win.C1FlexGrid.EditFlags)
        Me.gridResultView.ExtendLastCol = True
        Me.gridResultView.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridResultView.Location = New System.Drawing.Point(0, 25)
        Me.gridResultView.Name = "gridResultView"
        Me.gridResultView.Rows.Count = 1
        Me.gridResultView.Rows.DefaultSize = 19
        Me.gridResultView.ShowCellLabels = True
        Me.gridResultView.Size = New System.Drawing.Size(295, 512)
        Me.gridResultView.TabIndex = 3
        Me.gridResultView.Tree.Column = 1
        '
        'cmsResultItemViewInput
        '
        Me.cmsResultItemViewInput.Name = "cmsResultItemViewInput"
        Me.cmsResultItemViewInput.Size = New System.Drawing.Size(167, 22)
        Me.cmsResultItemViewInput.Text = "View Input"
        '
        'cmsProgressItemViewInput
        '
        Me.cmsProgressItemViewInput.Name = "cmsProgressItemViewInput"
        Me.cmsProgressItemViewInput.Size = New System.Drawing.Size(167, 22)
        Me.cmsProgressItemViewInput.Text = "View Input"
        '
        'cmsItemRenameResultSet
        '
        Me.cmsItemRenameResultSet.Name = "cmsItemRenameResultSet"
        Me.cmsItemRenameResultSet.Size = New System.Drawing.Size(167, 22)
        Me.cmsItemRenameResultSet.Text = "Rename"
        '
        'timerRunTime
        '
        Me.timerRunTime.Interval = 1000
        '
        'cmsItemAddMicrogrid
        '
        Me.cmsItemAddMicrogrid.Name = "cmsItemAddMicrogrid"
        Me.cmsItemAddMicrogrid.Size = New System.Drawing.Size(179, 22)
        Me.cmsItemAddMicrogrid.Text = "Add Microgrid"
        '
        'cmsItemRemoveMicrogrid
        '
        Me.cmsItemRemoveMicrogrid.Name = "cmsItemRemoveMicrogrid"
        Me.cmsItemRemoveMicrogrid.Size = New System.Drawing.Size(179, 22)
        Me.cmsItemRemoveMicrogrid.Text = "Remove Microgrid"
        '
        'cmsItemCopyMicrogrid
        '
        Me.cmsItemCopyMicrogrid.Name = "cmsItemCopyMicrogrid"
        Me.cmsItemCopyMicrogrid.Size = New System.Drawing.Size(179, 22)
        Me.cmsItemCopyMicrogrid.Text = "Copy Microgrid"
        '
        'cmsItemPasteMicrogrid
        '
        Me.cmsItemPasteMicrogrid.Name = "cmsItemPasteMicrogrid"
        Me.cmsItemPasteMicrogrid.Size = New System.Drawing.Size(179, 22)
        Me.cmsItemPasteMicrogrid.Text = "Paste Microgrid"
        '
        'cmsItemDuplicateMicrogrid
        '
        Me.cmsItemDuplicateMicrogrid.Name = "cmsItemDuplicateMicrogrid"
        Me.cmsItemDuplicateMicrogrid.Size = New System.Drawing.Size(179, 22)
        Me.cmsItemDuplicateMicrogrid.Text = "Duplicate Microgrid"
        '
        'timerBackup
        '
        Me.timerBackup.Interval = 120000
        '
        'frmMDT
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        MyBase.CloseFormsOnChange = False
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMDT"
        Me.NeedsTaskCheck = True
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.cdtpTasks.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.tsSolver.ResumeLayout(False)
        Me.tsSolver.PerformLayout()
        Me.tsProgMon.ResumeLayout(False)
        Me.tsProgMon.PerformLayout()
        CType(Me.gridProgressView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsResultViewer.ResumeLayout(False)
        Me.tsResultViewer.PerformLayout()
        CType(Me.gridResultView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents bgwFileOperation As System.ComponentModel.BackgroundWorker
    Protected Friend WithEvents tsSolver As System.Windows.Forms.ToolStrip
End Class
