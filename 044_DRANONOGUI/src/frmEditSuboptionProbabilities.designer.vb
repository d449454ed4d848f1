<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditSuboptionProbabilities
    Inherits TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditSuboptionProbabilities))
        Me.gridAllProbs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSuboptProbs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyWithHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsItemCopyWithoutHead = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsItemShowAllMsgs = New System.Windows.Forms.ToolStripMenuItem()
        Me.TechnologyOptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtParentOpt = New System.Windows.Forms.TextBox()
        Me.labParentOpt = New System.Windows.Forms.Label()
        Me.labUnits = New System.Windows.Forms.Label()
        Me.labBaselineSubopt = New System.Windows.Forms.Label()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.ckbShowOnlySel = New System.Windows.Forms.CheckBox()
        Me.btnNextOpt = New System.Windows.Forms.Button()
        Me.btnPrevOpt = New System.Windows.Forms.Button()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridAllProbs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSuboptProbs.SuspendLayout()
        CType(Me.TechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'hpMain
        '
        Me.hpMain.HelpNamespace = ""
        '
        'panFormBtns
        '
        Me.panFormBtns.Controls.Add(Me.labBaselineSubopt)
        Me.panFormBtns.Location = New System.Drawing.Point(0, 398)
        Me.panFormBtns.Size = New System.Drawing.Size(793, 29)
        Me.panFormBtns.Controls.SetChildIndex(Me.labBaselineSubopt, 0)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnFinish, 0)
        Me.panFormBtns.Controls.SetChildIndex(Me.btnCancel, 0)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 427)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 427)
        Me.tspBottom.Size = New System.Drawing.Size(793, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(793, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 427)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(793, 49)
        '
        'gridAllProbs
        '
        Me.gridAllProbs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridAllProbs.AllowFiltering = True
        Me.gridAllProbs.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictRows
        Me.gridAllProbs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridAllProbs.AutoClipboard = True
        Me.gridAllProbs.AutoGenerateColumns = False
        Me.gridAllProbs.ColumnInfo = resources.GetString("gridAllProbs.ColumnInfo")
        Me.gridAllProbs.ContextMenuStrip = Me.cmsSuboptProbs
        Me.gridAllProbs.DataSource = Me.TechnologyOptionBindingSource
        Me.gridAllProbs.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.gridAllProbs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridAllProbs.Location = New System.Drawing.Point(3, 49)
        Me.gridAllProbs.Name = "gridAllProbs"
        Me.gridAllProbs.Rows.Count = 1
        Me.gridAllProbs.Rows.DefaultSize = 17
        Me.gridAllProbs.ShowCellLabels = True
        Me.gridAllProbs.Size = New System.Drawing.Size(787, 300)
        Me.gridAllProbs.StyleInfo = resources.GetString("gridAllProbs.StyleInfo")
        Me.gridAllProbs.TabIndex = 11
        Me.gridAllProbs.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'cmsSuboptProbs
        '
        Me.cmsSuboptProbs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyWithHead, Me.cmsItemCopyWithoutHead, Me.ToolStripMenuItem1, Me.cmsItemShowAllMsgs})
        Me.cmsSuboptProbs.Name = "cmsSuboptProbs"
        Me.cmsSuboptProbs.Size = New System.Drawing.Size(264, 76)
        '
        'cmsItemCopyWithHead
        '
        Me.cmsItemCopyWithHead.Name = "cmsItemCopyWithHead"
        Me.cmsItemCopyWithHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyWithHead.Text = "Copy Data With Headers"
        '
        'cmsItemCopyWithoutHead
        '
        Me.cmsItemCopyWithoutHead.Name = "cmsItemCopyWithoutHead"
        Me.cmsItemCopyWithoutHead.ShortcutKeyDisplayString = "Ctrl+C"
        Me.cmsItemCopyWithoutHead.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemCopyWithoutHead.Text = "Copy Data Without Headers"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(260, 6)
        '
        'cmsItemShowAllMsgs
        '
        Me.cmsItemShowAllMsgs.Name = "cmsItemShowAllMsgs"
        Me.cmsItemShowAllMsgs.ShortcutKeyDisplayString = ""
        Me.cmsItemShowAllMsgs.Size = New System.Drawing.Size(263, 22)
        Me.cmsItemShowAllMsgs.Text = "Show All Messages"
        '
        'TechnologyOptionBindingSource
        '
        Me.TechnologyOptionBindingSource.DataSource = GetType(TechnologyOption)
        '
        'txtParentOpt
        '
        Me.txtParentOpt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParentOpt.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TechnologyOptionBindingSource, "StringID", True))
        Me.txtParentOpt.Location = New System.Drawing.Point(100, 3)
        Me.txtParentOpt.Name = "txtParentOpt"
        Me.txtParentOpt.Size = New System.Drawing.Size(492, 20)
        Me.txtParentOpt.TabIndex = 13
        Me.toolTip.SetToolTip(Me.txtParentOpt, "The name of the option for which this is a suboption.")
        '
        'labParentOpt
        '
        Me.labParentOpt.AutoEllipsis = True
        Me.labParentOpt.AutoSize = True
        Me.labParentOpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labParentOpt.Location = New System.Drawing.Point(9, 6)
        Me.labParentOpt.Name = "labParentOpt"
        Me.labParentOpt.Size = New System.Drawing.Size(85, 13)
        Me.labParentOpt.TabIndex = 12
        Me.labParentOpt.Text = "Parent Option"
        '
        'labUnits
        '
        Me.labUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labUnits.Location = New System.Drawing.Point(12, 26)
        Me.labUnits.Name = "labUnits"
        Me.labUnits.Size = New System.Drawing.Size(778, 20)
        Me.labUnits.TabIndex = 15
        Me.labUnits.Text = "All units are fractional probabilities in the range [0, 1]."
        Me.labUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labBaselineSubopt
        '
        Me.labBaselineSubopt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labBaselineSubopt.AutoSize = True
        Me.labBaselineSubopt.Location = New System.Drawing.Point(7, 8)
        Me.labBaselineSubopt.Name = "labBaselineSubopt"
        Me.labBaselineSubopt.Size = New System.Drawing.Size(117, 13)
        Me.labBaselineSubopt.TabIndex = 16
        Me.labBaselineSubopt.Text = "* -> Baseline Suboption"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.ckbShowOnlySel)
        Me.panMain.Controls.Add(Me.btnNextOpt)
        Me.panMain.Controls.Add(Me.btnPrevOpt)
        Me.panMain.Controls.Add(Me.gridAllProbs)
        Me.panMain.Controls.Add(Me.txtParentOpt)
        Me.panMain.Controls.Add(Me.labUnits)
        Me.panMain.Controls.Add(Me.labParentOpt)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 49)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(793, 349)
        Me.panMain.TabIndex = 17
        '
        'ckbShowOnlySel
        '
        Me.ckbShowOnlySel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbShowOnlySel.AutoSize = True
        Me.ckbShowOnlySel.Checked = True
        Me.ckbShowOnlySel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbShowOnlySel.Location = New System.Drawing.Point(658, 5)
        Me.ckbShowOnlySel.Name = "ckbShowOnlySel"
        Me.ckbShowOnlySel.Size = New System.Drawing.Size(122, 17)
        Me.ckbShowOnlySel.TabIndex = 17
        Me.ckbShowOnlySel.Text = "Show Only Selected"
        Me.ckbShowOnlySel.UseVisualStyleBackColor = True
        '
        'btnNextOpt
        '
        Me.btnNextOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNextOpt.Location = New System.Drawing.Point(625, 1)
        Me.btnNextOpt.Name = "btnNextOpt"
        Me.btnNextOpt.Size = New System.Drawing.Size(27, 23)
        Me.btnNextOpt.TabIndex = 16
        Me.btnNextOpt.Text = ">>"
        Me.btnNextOpt.UseVisualStyleBackColor = True
        '
        'btnPrevOpt
        '
        Me.btnPrevOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrevOpt.Location = New System.Drawing.Point(596, 1)
        Me.btnPrevOpt.Name = "btnPrevOpt"
        Me.btnPrevOpt.Size = New System.Drawing.Size(27, 23)
        Me.btnPrevOpt.TabIndex = 16
        Me.btnPrevOpt.Text = "<<"
        Me.btnPrevOpt.UseVisualStyleBackColor = True
        '
        'frmEditSuboptionProbabilities
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(793, 449)
        Me.Controls.Add(Me.panMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(700, 350)
        Me.Name = "frmEditSuboptionProbabilities"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Suboption Probabilities"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.panMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.panFormBtns.PerformLayout()
        CType(Me.gridAllProbs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSuboptProbs.ResumeLayout(False)
        CType(Me.TechnologyOptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridAllProbs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents TechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents txtParentOpt As System.Windows.Forms.TextBox
    Protected Friend WithEvents labParentOpt As System.Windows.Forms.Label
    Protected Friend WithEvents labUnits As System.Windows.Forms.Label
    Protected Friend WithEvents cmsSuboptProbs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents labBaselineSubopt As System.Windows.Forms.Label
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents btnPrevOpt As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextOpt As System.Windows.Forms.Button
    Protected Friend WithEvents ckbShowOnlySel As System.Windows.Forms.CheckBox

End Class
