<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainNav
    Inherits frmMain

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
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainNav))
    Me.nbMain = New C1Common.NavBar.ExtendedNavBar
    Me.nbpInput = New C1.Win.C1Command.C1NavBarPanel
    Me.wgInput = New Common.Wizard.GUI.WizardGrid
    Me.tsInput = New System.Windows.Forms.ToolStrip
    Me.tsbExpandInput = New System.Windows.Forms.ToolStripButton
    Me.tsbCollapseInput = New System.Windows.Forms.ToolStripButton
    Me.tsbNextInput = New System.Windows.Forms.ToolStripButton
    Me.tsbPrevInput = New System.Windows.Forms.ToolStripButton
    Me.nbpProgMon = New C1.Win.C1Command.C1NavBarPanel
    Me.nbpResults = New C1.Win.C1Command.C1NavBarPanel
    Me.legMain = New Common.Logging.GUI.LogEntryGrid
    Me.labErrRep = New System.Windows.Forms.Label
    Me.ccdMain = New C1.Win.C1Command.C1CommandDock
    Me.cdtMain = New C1.Win.C1Command.C1DockingTab
    Me.cdtpMain = New C1.Win.C1Command.C1DockingTabPage
    Me.ccdBottom = New C1.Win.C1Command.C1CommandDock
    Me.cdtBottom = New C1.Win.C1Command.C1DockingTab
    Me.cdtpErrors = New C1.Win.C1Command.C1DockingTabPage
    CType(Me.nbMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.nbMain.SuspendLayout()
    Me.nbpInput.SuspendLayout()
    CType(Me.wgInput, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tsInput.SuspendLayout()
    CType(Me.legMain, System.ComponentModel.ISupportInitialize).BeginInit()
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
    Me.SuspendLayout()
    '
    'tspLeft
    '
    Me.tspLeft.Location = New System.Drawing.Point(300, 49)
    Me.tspLeft.Size = New System.Drawing.Size(0, 501)
    '
    'tspBottom
    '
    Me.tspBottom.Size = New System.Drawing.Size(1137, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(1137, 0)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(1137, 49)
    '
    'nbMain
    '
    Me.nbMain.Collapsed = False
    Me.nbMain.Controls.Add(Me.nbpInput)
    Me.nbMain.Controls.Add(Me.nbpProgMon)
    Me.nbMain.Controls.Add(Me.nbpResults)
    Me.nbMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.nbMain.Location = New System.Drawing.Point(0, 24)
    Me.nbMain.Name = "nbMain"
    Me.nbMain.ShowVerticalTextOnCollapse = True
    Me.nbMain.Size = New System.Drawing.Size(297, 676)
    Me.nbMain.StackButtonCount = 4
    Me.nbMain.VisualStyle = C1.Win.C1Command.VisualStyle.System
    Me.nbMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.System
    '
    'nbpInput
    '
    Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
    Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.nbpInput.Button.PanelHeader = "Input Editor"
    Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
    Me.nbpInput.Button.Text = "Input Editor"
    Me.nbpInput.Controls.Add(Me.wgInput)
    Me.nbpInput.Controls.Add(Me.tsInput)
    Me.nbpInput.ID = 1
    Me.nbpInput.Name = "nbpInput"
    Me.nbpInput.Size = New System.Drawing.Size(295, 514)
    '
    'wgInput
    '
    Me.wgInput.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.wgInput.AllowEditing = False
    Me.wgInput.AllowFiltering = True
    Me.wgInput.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
    Me.wgInput.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.wgInput.AutoGenerateColumns = False
    Me.wgInput.CausesValidation = False
    Me.wgInput.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Style:""DataType:Common.Wizard.GUI.WizardTreeEntry;TextAlign:GeneralCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
    Me.wgInput.CurrentEntry = Nothing
    Me.wgInput.Dock = System.Windows.Forms.DockStyle.Fill
    Me.wgInput.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
    Me.wgInput.ExtendLastCol = True
    Me.wgInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.wgInput.ImeMode = System.Windows.Forms.ImeMode.Disable
    Me.wgInput.Location = New System.Drawing.Point(0, 25)
    Me.wgInput.Name = "wgInput"
    Me.wgInput.RetainFocusOnChange = False
    Me.wgInput.Rows.Count = 0
    Me.wgInput.Rows.DefaultSize = 17
    Me.wgInput.Rows.Fixed = 0
    Me.wgInput.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
    Me.wgInput.ShowErrors = True
    Me.wgInput.Size = New System.Drawing.Size(295, 489)
    Me.wgInput.StyleInfo = resources.GetString("wgInput.StyleInfo")
    Me.wgInput.TabIndex = 2
    Me.wgInput.Tree.Column = 1
    Me.wgInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf
    '
    'tsInput
    '
    Me.tsInput.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandInput, Me.tsbCollapseInput, Me.tsbNextInput, Me.tsbPrevInput})
    Me.tsInput.Location = New System.Drawing.Point(0, 0)
    Me.tsInput.Name = "tsInput"
    Me.tsInput.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tsInput.Size = New System.Drawing.Size(295, 25)
    Me.tsInput.TabIndex = 1
    Me.tsInput.Text = "ToolStrip1"
    '
    'tsbExpandInput
    '
    Me.tsbExpandInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbExpandInput.Image = My.Resources.Resources.TreeExpandAll
    Me.tsbExpandInput.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbExpandInput.Name = "tsbExpandInput"
    Me.tsbExpandInput.Size = New System.Drawing.Size(23, 22)
    '
    'tsbCollapseInput
    '
    Me.tsbCollapseInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbCollapseInput.Image = My.Resources.Resources.TreeCollapseAll
    Me.tsbCollapseInput.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbCollapseInput.Name = "tsbCollapseInput"
    Me.tsbCollapseInput.Size = New System.Drawing.Size(23, 22)
    '
    'tsbNextInput
    '
    Me.tsbNextInput.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
    Me.tsbNextInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbNextInput.Image = CType(resources.GetObject("tsbNextInput.Image"), System.Drawing.Image)
    Me.tsbNextInput.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbNextInput.Name = "tsbNextInput"
    Me.tsbNextInput.Size = New System.Drawing.Size(23, 22)
    '
    'tsbPrevInput
    '
    Me.tsbPrevInput.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
    Me.tsbPrevInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbPrevInput.Image = CType(resources.GetObject("tsbPrevInput.Image"), System.Drawing.Image)
    Me.tsbPrevInput.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbPrevInput.Name = "tsbPrevInput"
    Me.tsbPrevInput.Size = New System.Drawing.Size(23, 22)
    '
    'nbpProgMon
    '
    Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
    Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
    Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
    Me.nbpProgMon.Button.Text = "Progress Monitor"
    Me.nbpProgMon.ID = 2
    Me.nbpProgMon.Name = "nbpProgMon"
    Me.nbpProgMon.Size = New System.Drawing.Size(295, 514)
    '
    'nbpResults
    '
    Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
    Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.nbpResults.Button.PanelHeader = "Results Viewer"
    Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
    Me.nbpResults.Button.Text = "Results Viewer"
    Me.nbpResults.ID = 3
    Me.nbpResults.Name = "nbpResults"
    Me.nbpResults.Size = New System.Drawing.Size(295, 514)
    '
    'legMain
    '
    Me.legMain.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.legMain.AllowEditing = False
    Me.legMain.AllowFiltering = True
    Me.legMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.legMain.AutoClipboard = True
    Me.legMain.AutoGenerateColumns = False
    Me.legMain.ColumnInfo = resources.GetString("legMain.ColumnInfo")
    Me.legMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.legMain.ExtendLastCol = True
    Me.legMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.legMain.Location = New System.Drawing.Point(0, 48)
    Me.legMain.Log = Nothing
    Me.legMain.MaxEntries = -1
    Me.legMain.Name = "legMain"
    Me.legMain.Rows.Count = 1
    Me.legMain.Rows.DefaultSize = 17
    Me.legMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
    Me.legMain.ShowTagColumn = False
    Me.legMain.Size = New System.Drawing.Size(837, 148)
    Me.legMain.StyleInfo = resources.GetString("legMain.StyleInfo")
    Me.legMain.TabIndex = 0
    '
    'labErrRep
    '
    Me.labErrRep.BackColor = System.Drawing.SystemColors.Info
    Me.labErrRep.Dock = System.Windows.Forms.DockStyle.Top
    Me.labErrRep.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.labErrRep.Location = New System.Drawing.Point(0, 24)
    Me.labErrRep.Name = "labErrRep"
    Me.labErrRep.Size = New System.Drawing.Size(837, 24)
    Me.labErrRep.TabIndex = 1
    Me.labErrRep.Text = "Error Report"
    Me.labErrRep.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'ccdMain
    '
    Me.ccdMain.AllowFloat = False
    Me.ccdMain.AutoDockBottom = False
    Me.ccdMain.AutoDockTop = False
    Me.ccdMain.Controls.Add(Me.cdtMain)
    Me.ccdMain.Dock = System.Windows.Forms.DockStyle.Left
    Me.ccdMain.Id = 1
    Me.ccdMain.Location = New System.Drawing.Point(0, 49)
    Me.ccdMain.Name = "ccdMain"
    Me.ccdMain.Size = New System.Drawing.Size(300, 701)
    '
    'cdtMain
    '
    Me.cdtMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
    Me.cdtMain.BackColor = System.Drawing.SystemColors.Control
    Me.cdtMain.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.cdtMain.CanAutoHide = True
    Me.cdtMain.CanMoveTabs = True
    Me.cdtMain.Controls.Add(Me.cdtpMain)
    Me.cdtMain.Location = New System.Drawing.Point(0, 0)
    Me.cdtMain.Name = "cdtMain"
    Me.cdtMain.ShowCaption = True
    Me.cdtMain.ShowSingleTab = False
    Me.cdtMain.Size = New System.Drawing.Size(300, 701)
    Me.cdtMain.TabIndex = 0
    Me.cdtMain.TabSizeMode = CType(2, C1.Win.C1Command.TabSizeModeEnum)
    Me.cdtMain.TabsSpacing = 0
    '
    'cdtpMain
    '
    Me.cdtpMain.CaptionVisible = True
    Me.cdtpMain.Controls.Add(Me.nbMain)
    Me.cdtpMain.Location = New System.Drawing.Point(0, 0)
    Me.cdtpMain.Name = "cdtpMain"
    Me.cdtpMain.Size = New System.Drawing.Size(297, 700)
    Me.cdtpMain.TabIndex = 0
    '
    'ccdBottom
    '
    Me.ccdBottom.Controls.Add(Me.cdtBottom)
    Me.ccdBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.ccdBottom.Id = 2
    Me.ccdBottom.Location = New System.Drawing.Point(300, 550)
    Me.ccdBottom.Name = "ccdBottom"
    Me.ccdBottom.Size = New System.Drawing.Size(837, 200)
    '
    'cdtBottom
    '
    Me.cdtBottom.Alignment = System.Windows.Forms.TabAlignment.Bottom
    Me.cdtBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.cdtBottom.CanAutoHide = True
    Me.cdtBottom.CanMoveTabs = True
    Me.cdtBottom.Controls.Add(Me.cdtpErrors)
    Me.cdtBottom.Location = New System.Drawing.Point(0, 0)
    Me.cdtBottom.Name = "cdtBottom"
    Me.cdtBottom.ShowCaption = True
    Me.cdtBottom.ShowSingleTab = False
    Me.cdtBottom.Size = New System.Drawing.Size(837, 200)
    Me.cdtBottom.TabIndex = 0
    Me.cdtBottom.TabSizeMode = CType(2, C1.Win.C1Command.TabSizeModeEnum)
    Me.cdtBottom.TabsSpacing = 0
    '
    'cdtpErrors
    '
    Me.cdtpErrors.CaptionVisible = True
    Me.cdtpErrors.Controls.Add(Me.legMain)
    Me.cdtpErrors.Controls.Add(Me.labErrRep)
    Me.cdtpErrors.Location = New System.Drawing.Point(0, 3)
    Me.cdtpErrors.Name = "cdtpErrors"
    Me.cdtpErrors.Size = New System.Drawing.Size(837, 196)
    Me.cdtpErrors.TabIndex = 0
    Me.cdtpErrors.Text = "Errors, Warnings, and Messages"
    '
    'frmMainNav
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1137, 772)
    Me.Controls.Add(Me.ccdBottom)
    Me.Controls.Add(Me.ccdMain)
    Me.IsMdiContainer = True
    Me.Name = "frmMainNav"
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.ccdMain, 0)
    Me.Controls.SetChildIndex(Me.ccdBottom, 0)
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    CType(Me.nbMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.nbMain.ResumeLayout(False)
    Me.nbpInput.ResumeLayout(False)
    Me.nbpInput.PerformLayout()
    CType(Me.wgInput, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tsInput.ResumeLayout(False)
    Me.tsInput.PerformLayout()
    CType(Me.legMain, System.ComponentModel.ISupportInitialize).EndInit()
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
    Me.ResumeLayout(False)
    Me.PerformLayout()

    End Sub

    Protected Friend WithEvents nbpInput As C1.Win.C1Command.C1NavBarPanel
    Protected Friend WithEvents nbpProgMon As C1.Win.C1Command.C1NavBarPanel
    Protected Friend WithEvents nbpResults As C1.Win.C1Command.C1NavBarPanel
    Protected Friend WithEvents legMain As Common.Logging.GUI.LogEntryGrid
    Protected Friend WithEvents labErrRep As System.Windows.Forms.Label
    Protected Friend WithEvents tsInput As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents wgInput As Common.Wizard.GUI.WizardGrid
    Protected Friend WithEvents tsbExpandInput As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseInput As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbNextInput As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbPrevInput As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents nbMain As C1Common.NavBar.ExtendedNavBar
    Protected Friend WithEvents ccdMain As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpMain As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ccdBottom As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtBottom As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpErrors As C1.Win.C1Command.C1DockingTabPage
End Class
