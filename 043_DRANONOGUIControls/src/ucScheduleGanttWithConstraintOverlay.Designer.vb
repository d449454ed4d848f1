<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucScheduleGanttWithConstraintOverlay
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucScheduleGanttWithConstraintOverlay))
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbExpandAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseAll = New System.Windows.Forms.ToolStripButton()
        Me.tssExpandCollapse = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbExpandTo1 = New System.Windows.Forms.ToolStripButton()
        Me.tsbExpandTo2 = New System.Windows.Forms.ToolStripButton()
        Me.tssExpColFromFitWidth = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbFit2Width = New System.Windows.Forms.ToolStripButton()
        Me.tssFitWidthFromCopyPrint = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCopySched = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrintSched = New System.Windows.Forms.ToolStripButton()
        Me.labConstraint = New System.Windows.Forms.Label()
        Me.comboConstraint = New System.Windows.Forms.ComboBox()
        Me.ckbIncSalv = New System.Windows.Forms.CheckBox()
        Me.ckbIncSust = New System.Windows.Forms.CheckBox()
        Me.ckbIncImpl = New System.Windows.Forms.CheckBox()
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.gridBreakdown = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspControls = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cspGantt = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.tsLabForcedChoice = New System.Windows.Forms.ToolStripLabel()
        Me.tsMain.SuspendLayout()
        CType(Me.gridBreakdown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspControls.SuspendLayout()
        Me.cspGantt.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandAll, Me.tsbCollapseAll, Me.tssExpandCollapse, Me.tsbExpandTo1, Me.tsbExpandTo2, Me.tssExpColFromFitWidth, Me.tsbFit2Width, Me.tssFitWidthFromCopyPrint, Me.tsbCopySched, Me.tsbPrintSched, Me.tsLabForcedChoice})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(961, 25)
        Me.tsMain.TabIndex = 1
        '
        'tsbExpandAll
        '
        Me.tsbExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandAll.Image = CType(resources.GetObject("tsbExpandAll.Image"), System.Drawing.Image)
        Me.tsbExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandAll.Name = "tsbExpandAll"
        Me.tsbExpandAll.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandAll.Text = "Expand Entire Tree"
        '
        'tsbCollapseAll
        '
        Me.tsbCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseAll.Image = CType(resources.GetObject("tsbCollapseAll.Image"), System.Drawing.Image)
        Me.tsbCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseAll.Name = "tsbCollapseAll"
        Me.tsbCollapseAll.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseAll.Text = "Collapse Entire Tree"
        '
        'tssExpandCollapse
        '
        Me.tssExpandCollapse.Name = "tssExpandCollapse"
        Me.tssExpandCollapse.Size = New System.Drawing.Size(6, 25)
        '
        'tsbExpandTo1
        '
        Me.tsbExpandTo1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandTo1.Image = CType(resources.GetObject("tsbExpandTo1.Image"), System.Drawing.Image)
        Me.tsbExpandTo1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandTo1.Name = "tsbExpandTo1"
        Me.tsbExpandTo1.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandTo1.Text = "Expand to Option Totals"
        '
        'tsbExpandTo2
        '
        Me.tsbExpandTo2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandTo2.Image = CType(resources.GetObject("tsbExpandTo2.Image"), System.Drawing.Image)
        Me.tsbExpandTo2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandTo2.Name = "tsbExpandTo2"
        Me.tsbExpandTo2.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandTo2.Text = "Expand to Suboption Subtotals"
        '
        'tssExpColFromFitWidth
        '
        Me.tssExpColFromFitWidth.Name = "tssExpColFromFitWidth"
        Me.tssExpColFromFitWidth.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFit2Width
        '
        Me.tsbFit2Width.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFit2Width.Image = CType(resources.GetObject("tsbFit2Width.Image"), System.Drawing.Image)
        Me.tsbFit2Width.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFit2Width.Name = "tsbFit2Width"
        Me.tsbFit2Width.Size = New System.Drawing.Size(23, 22)
        Me.tsbFit2Width.Text = "Fit Contents to Width"
        '
        'tssFitWidthFromCopyPrint
        '
        Me.tssFitWidthFromCopyPrint.Name = "tssFitWidthFromCopyPrint"
        Me.tssFitWidthFromCopyPrint.Size = New System.Drawing.Size(6, 25)
        '
        'tsbCopySched
        '
        Me.tsbCopySched.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopySched.Image = CType(resources.GetObject("tsbCopySched.Image"), System.Drawing.Image)
        Me.tsbCopySched.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCopySched.Name = "tsbCopySched"
        Me.tsbCopySched.Size = New System.Drawing.Size(23, 22)
        Me.tsbCopySched.Text = "Copy Grid Image to Clipboard"
        '
        'tsbPrintSched
        '
        Me.tsbPrintSched.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintSched.Image = CType(resources.GetObject("tsbPrintSched.Image"), System.Drawing.Image)
        Me.tsbPrintSched.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrintSched.Name = "tsbPrintSched"
        Me.tsbPrintSched.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrintSched.Text = "Print Grid Image to Printer (With Setup and Preview)"
        '
        'labConstraint
        '
        Me.labConstraint.AutoSize = True
        Me.labConstraint.Location = New System.Drawing.Point(1, 39)
        Me.labConstraint.Name = "labConstraint"
        Me.labConstraint.Size = New System.Drawing.Size(105, 13)
        Me.labConstraint.TabIndex = 2
        Me.labConstraint.Text = "Overlayed Constraint"
        '
        'comboConstraint
        '
        Me.comboConstraint.FormattingEnabled = True
        Me.comboConstraint.Location = New System.Drawing.Point(112, 36)
        Me.comboConstraint.Name = "comboConstraint"
        Me.comboConstraint.Size = New System.Drawing.Size(246, 21)
        Me.comboConstraint.TabIndex = 1
        '
        'ckbIncSalv
        '
        Me.ckbIncSalv.AutoSize = True
        Me.ckbIncSalv.Checked = True
        Me.ckbIncSalv.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbIncSalv.Location = New System.Drawing.Point(716, 38)
        Me.ckbIncSalv.Name = "ckbIncSalv"
        Me.ckbIncSalv.Size = New System.Drawing.Size(139, 17)
        Me.ckbIncSalv.TabIndex = 0
        Me.ckbIncSalv.Text = "Include Salvage Effects"
        Me.ckbIncSalv.UseVisualStyleBackColor = True
        '
        'ckbIncSust
        '
        Me.ckbIncSust.AutoSize = True
        Me.ckbIncSust.Checked = True
        Me.ckbIncSust.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbIncSust.Location = New System.Drawing.Point(552, 38)
        Me.ckbIncSust.Name = "ckbIncSust"
        Me.ckbIncSust.Size = New System.Drawing.Size(158, 17)
        Me.ckbIncSust.TabIndex = 0
        Me.ckbIncSust.Text = "Include Sustainment Effects"
        Me.ckbIncSust.UseVisualStyleBackColor = True
        '
        'ckbIncImpl
        '
        Me.ckbIncImpl.AutoSize = True
        Me.ckbIncImpl.Checked = True
        Me.ckbIncImpl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbIncImpl.Location = New System.Drawing.Point(375, 38)
        Me.ckbIncImpl.Name = "ckbIncImpl"
        Me.ckbIncImpl.Size = New System.Drawing.Size(171, 17)
        Me.ckbIncImpl.TabIndex = 0
        Me.ckbIncImpl.Text = "Include Implementation Effects"
        Me.ckbIncImpl.UseVisualStyleBackColor = True
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'gridBreakdown
        '
        Me.gridBreakdown.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridBreakdown.AllowEditing = False
        Me.gridBreakdown.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.gridBreakdown.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridBreakdown.AutoClipboard = True
        Me.gridBreakdown.ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndRowHeaders
        Me.gridBreakdown.ColumnInfo = "2,2,0,0,0,95,Columns:0{Width:187;StyleFixed:""ImageAlign:RightCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Style:""ImageAlign:LeftCenter;"";StyleFixed:""ImageAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridBreakdown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBreakdown.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.gridBreakdown.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBreakdown.Location = New System.Drawing.Point(0, 0)
        Me.gridBreakdown.Name = "gridBreakdown"
        Me.gridBreakdown.Rows.Count = 1
        Me.gridBreakdown.Rows.DefaultSize = 19
        Me.gridBreakdown.Size = New System.Drawing.Size(961, 370)
        Me.gridBreakdown.StyleInfo = resources.GetString("gridBreakdown.StyleInfo")
        Me.gridBreakdown.TabIndex = 4
        Me.gridBreakdown.Tree.Column = 0
        '
        'cspMain
        '
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 0)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspControls)
        Me.cspMain.Panels.Add(Me.cspGantt)
        Me.cspMain.Size = New System.Drawing.Size(961, 485)
        Me.cspMain.TabIndex = 5
        '
        'cspControls
        '
        Me.cspControls.Collapsible = True
        Me.cspControls.Controls.Add(Me.labConstraint)
        Me.cspControls.Controls.Add(Me.tsMain)
        Me.cspControls.Controls.Add(Me.comboConstraint)
        Me.cspControls.Controls.Add(Me.ckbIncSalv)
        Me.cspControls.Controls.Add(Me.ckbIncImpl)
        Me.cspControls.Controls.Add(Me.ckbIncSust)
        Me.cspControls.Height = 90
        Me.cspControls.KeepRelativeSize = False
        Me.cspControls.Location = New System.Drawing.Point(0, 21)
        Me.cspControls.Name = "cspControls"
        Me.cspControls.Size = New System.Drawing.Size(961, 62)
        Me.cspControls.SizeRatio = 15.789R
        Me.cspControls.TabIndex = 0
        Me.cspControls.Text = "Controls"
        '
        'cspGantt
        '
        Me.cspGantt.Controls.Add(Me.gridBreakdown)
        Me.cspGantt.Height = 100
        Me.cspGantt.Location = New System.Drawing.Point(0, 115)
        Me.cspGantt.Name = "cspGantt"
        Me.cspGantt.Size = New System.Drawing.Size(961, 370)
        Me.cspGantt.TabIndex = 1
        Me.cspGantt.Text = "Schedule"
        '
        'tsLabForcedChoice
        '
        Me.tsLabForcedChoice.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsLabForcedChoice.Image = CType(resources.GetObject("tsLabForcedChoice.Image"), System.Drawing.Image)
        Me.tsLabForcedChoice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsLabForcedChoice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsLabForcedChoice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsLabForcedChoice.Name = "tsLabForcedChoice"
        Me.tsLabForcedChoice.Size = New System.Drawing.Size(132, 22)
        Me.tsLabForcedChoice.Text = " = Forced Choice"
        '
        'ucScheduleGanttWithConstraintOverlay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.cspMain)
        Me.Name = "ucScheduleGanttWithConstraintOverlay"
        Me.Size = New System.Drawing.Size(961, 485)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.gridBreakdown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspControls.ResumeLayout(False)
        Me.cspControls.PerformLayout()
        Me.cspGantt.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbExpandAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tssExpandCollapse As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsbExpandTo1 As ToolStripButton
    Protected Friend WithEvents tsbExpandTo2 As ToolStripButton
    Protected Friend WithEvents ckbIncSust As CheckBox
    Protected Friend WithEvents ckbIncImpl As CheckBox
    Protected Friend WithEvents ckbIncSalv As CheckBox
    Protected Friend WithEvents comboConstraint As ComboBox
    Protected Friend WithEvents labConstraint As Label
    Protected Friend WithEvents tssExpColFromFitWidth As ToolStripSeparator
    Protected Friend WithEvents tsbFit2Width As ToolStripButton
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents tssFitWidthFromCopyPrint As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsbCopySched As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbPrintSched As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents gridBreakdown As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspControls As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspGantt As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents tsLabForcedChoice As System.Windows.Forms.ToolStripLabel
End Class
