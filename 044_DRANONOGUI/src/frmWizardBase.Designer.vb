<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardBase
    Inherits Common.Application.GUI.frmNavSubforms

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizardBase))
        Me.btnPrevForm = New System.Windows.Forms.Button()
        Me.panControls = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.btnNextForm = New System.Windows.Forms.Button()
        Me.splitGridFromArea = New System.Windows.Forms.Splitter()
        Me.legTasks = New Common.Logging.GUI.LogEntryGrid()
        Me.cmsTasks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemRemoveTask = New System.Windows.Forms.ToolStripMenuItem()
        Me.labToDo = New System.Windows.Forms.Label()
        Me.cdtpTasks = New C1.Win.C1Command.C1DockingTabPage()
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
        Me.panControls.SuspendLayout()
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
        Me.nbpInput.Size = New System.Drawing.Size(295, 468)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Size = New System.Drawing.Size(295, 468)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Size = New System.Drawing.Size(295, 468)
        '
        'legMain
        '
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(731, 152)
        '
        'labErrRep
        '
        Me.labErrRep.Size = New System.Drawing.Size(731, 24)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.ShowCellLabels = True
        Me.wgInput.Size = New System.Drawing.Size(295, 443)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType((C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf Or C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar), C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'nbMain
        '
        Me.nbMain.Size = New System.Drawing.Size(297, 606)
        '
        'ccdMain
        '
        Me.ccdMain.Location = New System.Drawing.Point(3, 49)
        Me.ccdMain.Size = New System.Drawing.Size(300, 627)
        '
        'cdtMain
        '
        Me.cdtMain.Size = New System.Drawing.Size(300, 627)
        '
        'cdtpMain
        '
        Me.cdtpMain.Size = New System.Drawing.Size(297, 626)
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(303, 476)
        Me.ccdBottom.Size = New System.Drawing.Size(731, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.Size = New System.Drawing.Size(731, 200)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(731, 196)
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(3, 0)
        Me.tspLeft.Size = New System.Drawing.Size(0, 676)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(3, 676)
        Me.tspBottom.Size = New System.Drawing.Size(1031, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1034, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 676)
        '
        'tspTop
        '
        Me.tspTop.Location = New System.Drawing.Point(3, 0)
        Me.tspTop.Size = New System.Drawing.Size(1031, 49)
        '
        'btnPrevForm
        '
        Me.btnPrevForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrevForm.Location = New System.Drawing.Point(851, 7)
        Me.btnPrevForm.Name = "btnPrevForm"
        Me.btnPrevForm.Size = New System.Drawing.Size(91, 23)
        Me.btnPrevForm.TabIndex = 0
        Me.btnPrevForm.Text = "Previous Form"
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        Me.btnPrevForm.UseVisualStyleBackColor = True
        '
        'panControls
        '
        Me.panControls.BackColor = System.Drawing.SystemColors.Control
        Me.panControls.Controls.Add(Me.btnCancel)
        Me.panControls.Controls.Add(Me.btnFinish)
        Me.panControls.Controls.Add(Me.btnNextForm)
        Me.panControls.Controls.Add(Me.btnPrevForm)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 698)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(1034, 35)
        Me.panControls.TabIndex = 14
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(487, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnFinish.Location = New System.Drawing.Point(406, 7)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(75, 23)
        Me.btnFinish.TabIndex = 2
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'btnNextForm
        '
        Me.btnNextForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNextForm.Location = New System.Drawing.Point(948, 7)
        Me.btnNextForm.Name = "btnNextForm"
        Me.btnNextForm.Size = New System.Drawing.Size(75, 23)
        Me.btnNextForm.TabIndex = 1
        Me.btnNextForm.Text = "Next Form"
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        Me.btnNextForm.UseVisualStyleBackColor = True
        '
        'splitGridFromArea
        '
        Me.splitGridFromArea.BackColor = System.Drawing.SystemColors.Control
        Me.splitGridFromArea.Location = New System.Drawing.Point(0, 0)
        Me.splitGridFromArea.Name = "splitGridFromArea"
        Me.splitGridFromArea.Size = New System.Drawing.Size(3, 698)
        Me.splitGridFromArea.TabIndex = 16
        Me.splitGridFromArea.TabStop = False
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
        Me.legTasks.Location = New System.Drawing.Point(0, 24)
        Me.legTasks.Log = Nothing
        Me.legTasks.MaxEntries = -1
        Me.legTasks.Name = "legTasks"
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.legTasks.ShowCellLabels = True
        Me.legTasks.ShowTagColumn = False
        Me.legTasks.Size = New System.Drawing.Size(731, 149)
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
        Me.labToDo.Location = New System.Drawing.Point(0, 0)
        Me.labToDo.Name = "labToDo"
        Me.labToDo.Size = New System.Drawing.Size(731, 24)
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
        Me.cdtpTasks.Size = New System.Drawing.Size(731, 173)
        Me.cdtpTasks.TabIndex = 0
        Me.cdtpTasks.Text = "Tasks"
        '
        'frmWizardBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1034, 733)
        Me.Controls.Add(Me.splitGridFromArea)
        Me.Controls.Add(Me.panControls)
        Me.Name = "frmWizardBase"
        Me.Text = "Wizard Form"
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.splitGridFromArea, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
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
        Me.panControls.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTasks.ResumeLayout(False)
        Me.cdtpTasks.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnPrevForm As Button
    Protected Friend WithEvents panControls As Panel
    Protected Friend WithEvents btnNextForm As Button
    Protected Friend WithEvents splitGridFromArea As Splitter
    Protected Friend WithEvents btnCancel As Button
    Protected Friend WithEvents btnFinish As Button
    Protected Friend WithEvents legTasks As Common.Logging.GUI.LogEntryGrid
    Protected Friend WithEvents labToDo As Label
    Protected Friend WithEvents cdtpTasks As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cmsTasks As ContextMenuStrip
    Protected Friend WithEvents cmsItemRemoveTask As ToolStripMenuItem
End Class
