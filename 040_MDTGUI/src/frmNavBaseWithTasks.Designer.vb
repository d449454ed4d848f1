<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNavBaseWithTasks
    Inherits Common.Application.GUI.frmNavSubforms

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNavBaseWithTasks))
        Me.cdtpTasks = New C1.Win.C1Command.C1DockingTabPage()
        Me.legTasks = New Common.Logging.GUI.LogEntryGrid()
        Me.labTasks = New System.Windows.Forms.Label()
        Me.cmsTasks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemoveTask = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsLogGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemHideMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemHideMsgEntity = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssMsgTags = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowTags = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssSep = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowEntryDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.nbpInput.SuspendLayout()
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
        Me.cdtpTasks.SuspendLayout()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTasks.SuspendLayout()
        Me.cmsLogGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input"
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        '
        'legMain
        '
        Me.legMain.ContextMenuStrip = Me.cmsLogGrid
        Me.legMain.Location = New System.Drawing.Point(0, 48)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(837, 125)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType((((C1.Win.C1FlexGrid.TreeStyleFlags.Lines Or C1.Win.C1FlexGrid.TreeStyleFlags.Symbols) _
            Or C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar) _
            Or C1.Win.C1FlexGrid.TreeStyleFlags.Leaf), C1.Win.C1FlexGrid.TreeStyleFlags)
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
        Me.cdtpMain.Text = "Input"
        '
        'cdtBottom
        '
        Me.cdtBottom.Controls.Add(Me.cdtpTasks)
        Me.cdtBottom.Controls.SetChildIndex(Me.cdtpTasks, 0)
        Me.cdtBottom.Controls.SetChildIndex(Me.cdtpErrors, 0)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(837, 173)
        '
        'cdtpTasks
        '
        Me.cdtpTasks.CaptionVisible = True
        Me.cdtpTasks.Controls.Add(Me.legTasks)
        Me.cdtpTasks.Controls.Add(Me.labTasks)
        Me.cdtpTasks.Location = New System.Drawing.Point(0, 3)
        Me.cdtpTasks.Name = "cdtpTasks"
        Me.cdtpTasks.Size = New System.Drawing.Size(837, 173)
        Me.cdtpTasks.TabIndex = 1
        Me.cdtpTasks.Text = "Tasks"
        '
        'legTasks
        '
        Me.legTasks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.legTasks.AllowEditing = False
        Me.legTasks.AllowFiltering = True
        Me.legTasks.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.legTasks.AutoClipboard = True
        Me.legTasks.AutoGenerateColumns = False
        Me.legTasks.AutoSizeColumns = True
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.legTasks.ExtendLastCol = True
        Me.legTasks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.legTasks.Location = New System.Drawing.Point(0, 0)
        Me.legTasks.Log = Nothing
        Me.legTasks.MaxEntries = -1
        Me.legTasks.Name = "legTasks"
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 17
        Me.legTasks.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.legTasks.ShowTagColumn = False
        Me.legTasks.Size = New System.Drawing.Size(780, 186)
        Me.legTasks.StyleInfo = resources.GetString("legTasks.StyleInfo")
        Me.legTasks.TabIndex = 0
        '
        'labTasks
        '
        Me.labTasks.BackColor = System.Drawing.SystemColors.Info
        Me.labTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.labTasks.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labTasks.Location = New System.Drawing.Point(0, 24)
        Me.labTasks.Name = "labTasks"
        Me.labTasks.Size = New System.Drawing.Size(837, 24)
        Me.labTasks.TabIndex = 4
        Me.labTasks.Text = "Task Report"
        Me.labTasks.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolTip.SetToolTip(Me.labTasks, "To create Tasks, add ""TODO"" messages to the notes of any item (ex. ""TODO: Compl" &
        "ete this entry."").")
        '
        'cmsTasks
        '
        Me.cmsTasks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemRemoveTask})
        Me.cmsTasks.Name = "cmdTasks"
        Me.cmsTasks.Size = New System.Drawing.Size(143, 26)
        '
        'cmsItemRemoveTask
        '
        Me.cmsItemRemoveTask.Image = CType(resources.GetObject("cmsItemRemoveTask.Image"), System.Drawing.Image)
        Me.cmsItemRemoveTask.Name = "cmsItemRemoveTask"
        Me.cmsItemRemoveTask.Size = New System.Drawing.Size(142, 22)
        Me.cmsItemRemoveTask.Text = "Remove Task"
        '
        'cmsLogGrid
        '
        Me.cmsLogGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemHideMsg, Me.cmsItemHideMsgEntity, Me.tssMsgTags, Me.cmsItemShowTags, Me.tssSep, Me.cmsItemShowEntryDetails})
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
        'tssSep
        '
        Me.tssSep.Name = "tssSep"
        Me.tssSep.Size = New System.Drawing.Size(182, 6)
        '
        'cmsItemShowEntryDetails
        '
        Me.cmsItemShowEntryDetails.Name = "cmsItemShowEntryDetails"
        Me.cmsItemShowEntryDetails.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemShowEntryDetails.Text = "Show Entry Details"
        '
        'frmNavBaseWithTasks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 772)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmNavBaseWithTasks"
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.nbpInput.ResumeLayout(False)
        Me.nbpInput.PerformLayout()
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
        Me.cdtpTasks.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTasks.ResumeLayout(False)
        Me.cmsLogGrid.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cdtpTasks As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents labTasks As Label
    Protected Friend WithEvents cmsTasks As ContextMenuStrip
    Protected Friend WithEvents cmsItemRemoveTask As ToolStripMenuItem
    Protected Friend WithEvents cmsLogGrid As ContextMenuStrip
    Protected Friend WithEvents cmsItemHideMsg As ToolStripMenuItem
    Protected Friend WithEvents cmsItemHideMsgEntity As ToolStripMenuItem
    Protected Friend WithEvents tssMsgTags As ToolStripSeparator
    Protected Friend WithEvents cmsItemShowTags As ToolStripMenuItem
    Protected Friend WithEvents tssSep As ToolStripSeparator
    Protected Friend WithEvents cmsItemShowEntryDetails As ToolStripMenuItem
    Protected Friend WithEvents legTasks As Common.Logging.GUI.LogEntryGrid
End Class
