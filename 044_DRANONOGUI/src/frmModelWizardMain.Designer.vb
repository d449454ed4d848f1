<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmModelWizardMain
    Inherits frmWizardBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModelWizardMain))
        Me.btnPrevModel = New System.Windows.Forms.Button()
        Me.btnNextModel = New System.Windows.Forms.Button()
        Me.cmsLogGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemHideMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemHideMsgEntity = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssMsgTags = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowTags = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowEntryDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.panControls.SuspendLayout()
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtpTasks.SuspendLayout()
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
        Me.cmsLogGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnPrevForm
        '
        Me.btnPrevForm.Location = New System.Drawing.Point(1315, 7)
        Me.btnPrevForm.Size = New System.Drawing.Size(82, 23)
        '
        'frmWizardBase_ToolTip
        '
        Me.toolTip.SetToolTip(Me.btnPrevForm, "Move to the previous form in the list on the left")
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.btnPrevModel)
        Me.panControls.Controls.Add(Me.btnNextModel)
        Me.panControls.Location = New System.Drawing.Point(0, 573)
        Me.panControls.Size = New System.Drawing.Size(1072, 35)
        Me.panControls.Controls.SetChildIndex(Me.btnNextModel, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevModel, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnPrevForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnNextForm, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnFinish, 0)
        Me.panControls.Controls.SetChildIndex(Me.btnCancel, 0)
        '
        'btnNextForm
        '
        Me.btnNextForm.Location = New System.Drawing.Point(1403, 7)
        Me.toolTip.SetToolTip(Me.btnNextForm, "Move to the next form in the list on the left")
        '
        'splitGridFromArea
        '
        Me.splitGridFromArea.Location = New System.Drawing.Point(0, 49)
        Me.splitGridFromArea.Size = New System.Drawing.Size(3, 524)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(747, 7)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(668, 7)
        '
        'legTasks
        '
        Me.legTasks.ColumnInfo = resources.GetString("legTasks.ColumnInfo")
        Me.legTasks.DataSource = resources.GetObject("legTasks.DataSource")
        Me.legTasks.Log = CType(resources.GetObject("legTasks.Log"), Global.Common.Logging.Log)
        Me.legTasks.Rows.Count = 1
        Me.legTasks.Rows.DefaultSize = 19
        Me.legTasks.Size = New System.Drawing.Size(1072, 148)
        '
        'labToDo
        '
        Me.labToDo.Size = New System.Drawing.Size(1072, 24)
        '
        'cdtpTasks
        '
        Me.cdtpTasks.Image = CType(resources.GetObject("cdtpTasks.Image"), System.Drawing.Image)
        Me.cdtpTasks.Size = New System.Drawing.Size(1072, 172)
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input Editor"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input Editor"
        Me.nbpInput.Size = New System.Drawing.Size(295, 429)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Size = New System.Drawing.Size(290, 457)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Size = New System.Drawing.Size(290, 489)
        '
        'legMain
        '
        Me.legMain.ContextMenuStrip = Me.cmsLogGrid
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(769, 152)
        '
        'labErrRep
        '
        Me.labErrRep.Size = New System.Drawing.Size(769, 24)
        '
        'wgInput
        '
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Size = New System.Drawing.Size(295, 404)
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = CType((((C1.Win.C1FlexGrid.TreeStyleFlags.Lines Or C1.Win.C1FlexGrid.TreeStyleFlags.Symbols) _
            Or C1.Win.C1FlexGrid.TreeStyleFlags.Leaf) _
            Or C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar), C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'nbMain
        '
        Me.nbMain.ShowOptionsMenu = False
        Me.nbMain.Size = New System.Drawing.Size(297, 503)
        '
        'ccdMain
        '
        Me.ccdMain.Size = New System.Drawing.Size(300, 524)
        '
        'cdtMain
        '
        Me.cdtMain.Size = New System.Drawing.Size(300, 524)
        '
        'cdtpMain
        '
        Me.cdtpMain.Image = CType(resources.GetObject("cdtpMain.Image"), System.Drawing.Image)
        Me.cdtpMain.Size = New System.Drawing.Size(297, 523)
        '
        'ccdBottom
        '
        Me.ccdBottom.Location = New System.Drawing.Point(303, 373)
        Me.ccdBottom.Size = New System.Drawing.Size(769, 200)
        '
        'cdtBottom
        '
        Me.cdtBottom.Size = New System.Drawing.Size(769, 200)
        '
        'cdtpErrors
        '
        Me.cdtpErrors.Size = New System.Drawing.Size(769, 196)
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(0, 0)
        Me.tspLeft.Size = New System.Drawing.Size(0, 608)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 608)
        Me.tspBottom.Size = New System.Drawing.Size(1072, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1072, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 608)
        '
        'tspTop
        '
        Me.tspTop.Location = New System.Drawing.Point(0, 0)
        Me.tspTop.Size = New System.Drawing.Size(1072, 49)
        '
        'btnPrevModel
        '
        Me.btnPrevModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrevModel.Location = New System.Drawing.Point(2, 7)
        Me.btnPrevModel.Name = "btnPrevModel"
        Me.btnPrevModel.Size = New System.Drawing.Size(145, 23)
        Me.btnPrevModel.TabIndex = 3
        Me.btnPrevModel.Text = "Previous Model"
        Me.btnPrevModel.UseVisualStyleBackColor = True
        '
        'btnNextModel
        '
        Me.btnNextModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNextModel.Location = New System.Drawing.Point(149, 7)
        Me.btnNextModel.Name = "btnNextModel"
        Me.btnNextModel.Size = New System.Drawing.Size(133, 23)
        Me.btnNextModel.TabIndex = 4
        Me.btnNextModel.Text = "Next Model"
        Me.btnNextModel.UseVisualStyleBackColor = True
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
        'frmModelWizardMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1072, 630)
        Me.CloseFormsOnChange = My.MySettings.Default.CloseForms
        Me.DataBindings.Add(New System.Windows.Forms.Binding("CloseFormsOnChange", My.MySettings.Default, "CloseForms", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.DataBindings.Add(New System.Windows.Forms.Binding("ShowLogEntryTags", My.MySettings.Default, "ShowErrorTags", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Name = "frmModelWizardMain"
        Me.ShowLogEntryTags = My.MySettings.Default.ShowErrorTags
        Me.Text = "Edit Model"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panControls, 0)
        Me.Controls.SetChildIndex(Me.splitGridFromArea, 0)
        Me.Controls.SetChildIndex(Me.ccdMain, 0)
        Me.Controls.SetChildIndex(Me.ccdBottom, 0)
        Me.panControls.ResumeLayout(False)
        CType(Me.legTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtpTasks.ResumeLayout(False)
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
        Me.cmsLogGrid.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents btnPrevModel As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextModel As System.Windows.Forms.Button
    Protected Friend WithEvents cmsLogGrid As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemHideMsg As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemHideMsgEntity As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tssMsgTags As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowTags As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowEntryDetails As System.Windows.Forms.ToolStripMenuItem

End Class
