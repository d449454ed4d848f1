<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucConfigureNormalizer
    Inherits System.Windows.Forms.UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucConfigureNormalizer))
        Me.tcParams = New System.Windows.Forms.TabControl()
        Me.tpByType = New System.Windows.Forms.TabPage()
        Me.gridByType = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbExpandAllByType = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseAllByType = New System.Windows.Forms.ToolStripButton()
        Me.tpByInstance = New System.Windows.Forms.TabPage()
        Me.gridByInst = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.tsbExpandAllByInst = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapseAllByInst = New System.Windows.Forms.ToolStripButton()
        Me.ilErrors = New System.Windows.Forms.ImageList(Me.components)
        Me.labName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.NormalizerBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnNotes = New System.Windows.Forms.Button()
        Me.stepGeneral = New C1Common.SuperTooltip.ErrorProvider(Me.components)
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.tcParams.SuspendLayout()
        Me.tpByType.SuspendLayout()
        CType(Me.gridByType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.tpByInstance.SuspendLayout()
        CType(Me.gridByInst, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.NormalizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcParams
        '
        Me.tcParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcParams.Controls.Add(Me.tpByType)
        Me.tcParams.Controls.Add(Me.tpByInstance)
        Me.tcParams.ImageList = Me.ilErrors
        Me.tcParams.Location = New System.Drawing.Point(0, 34)
        Me.tcParams.Name = "tcParams"
        Me.tcParams.SelectedIndex = 0
        Me.tcParams.Size = New System.Drawing.Size(950, 384)
        Me.tcParams.TabIndex = 1
        '
        'tpByType
        '
        Me.tpByType.Controls.Add(Me.gridByType)
        Me.tpByType.Controls.Add(Me.ToolStrip1)
        Me.tpByType.Location = New System.Drawing.Point(4, 22)
        Me.tpByType.Name = "tpByType"
        Me.tpByType.Padding = New System.Windows.Forms.Padding(3)
        Me.tpByType.Size = New System.Drawing.Size(942, 358)
        Me.tpByType.TabIndex = 0
        Me.tpByType.Text = "By Type"
        Me.tpByType.UseVisualStyleBackColor = True
        '
        'gridByType
        '
        Me.gridByType.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridByType.AllowFiltering = True
        Me.gridByType.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.gridByType.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridByType.AutoClipboard = True
        Me.gridByType.AutoGenerateColumns = False
        Me.gridByType.ColumnInfo = "5,1,1,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:200;AllowEditing:False;Style:""ImageAlign:RightCe" & _
            "nter;"";StyleFixed:""ImageAlign:RightCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width" & _
            ":50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridByType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridByType.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridByType.Location = New System.Drawing.Point(3, 28)
        Me.gridByType.Name = "gridByType"
        Me.gridByType.Rows.Count = 3
        Me.gridByType.Rows.DefaultSize = 17
        Me.gridByType.ShowCellLabels = True
        Me.gridByType.Rows.Fixed = 3
        Me.gridByType.Size = New System.Drawing.Size(936, 327)
        Me.gridByType.TabIndex = 2
        Me.gridByType.Tree.Column = 1
        Me.gridByType.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandAllByType, Me.tsbCollapseAllByType})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(936, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbExpandAllByType
        '
        Me.tsbExpandAllByType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandAllByType.Image = My.Resources.TreeExpandAll
        Me.tsbExpandAllByType.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandAllByType.Name = "tsbExpandAllByType"
        Me.tsbExpandAllByType.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandAllByType.Text = "ToolStripButton3"
        '
        'tsbCollapseAllByType
        '
        Me.tsbCollapseAllByType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseAllByType.Image = My.Resources.TreeCollapseAll
        Me.tsbCollapseAllByType.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseAllByType.Name = "tsbCollapseAllByType"
        Me.tsbCollapseAllByType.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseAllByType.Text = "ToolStripButton4"
        '
        'tpByInstance
        '
        Me.tpByInstance.Controls.Add(Me.gridByInst)
        Me.tpByInstance.Controls.Add(Me.ToolStrip2)
        Me.tpByInstance.Location = New System.Drawing.Point(4, 22)
        Me.tpByInstance.Name = "tpByInstance"
        Me.tpByInstance.Padding = New System.Windows.Forms.Padding(3)
        Me.tpByInstance.Size = New System.Drawing.Size(942, 358)
        Me.tpByInstance.TabIndex = 1
        Me.tpByInstance.Text = "By Instance"
        Me.tpByInstance.UseVisualStyleBackColor = True
        '
        'gridByInst
        '
        Me.gridByInst.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridByInst.AllowFiltering = True
        Me.gridByInst.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.gridByInst.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridByInst.AutoClipboard = True
        Me.gridByInst.AutoGenerateColumns = False
        Me.gridByInst.ColumnInfo = "5,1,1,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:200;AllowEditing:False;Style:""ImageAlign:RightCe" & _
            "nter;"";StyleFixed:""ImageAlign:RightCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width" & _
            ":50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.gridByInst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridByInst.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridByInst.Location = New System.Drawing.Point(3, 28)
        Me.gridByInst.Name = "gridByInst"
        Me.gridByInst.Rows.Count = 3
        Me.gridByInst.Rows.DefaultSize = 17
        Me.gridByInst.ShowCellLabels = True
        Me.gridByInst.Rows.Fixed = 3
        Me.gridByInst.Size = New System.Drawing.Size(936, 327)
        Me.gridByInst.TabIndex = 3
        Me.gridByInst.Tree.Column = 1
        Me.gridByInst.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExpandAllByInst, Me.tsbCollapseAllByInst})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(936, 25)
        Me.ToolStrip2.TabIndex = 2
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'tsbExpandAllByInst
        '
        Me.tsbExpandAllByInst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExpandAllByInst.Image = My.Resources.TreeExpandAll
        Me.tsbExpandAllByInst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExpandAllByInst.Name = "tsbExpandAllByInst"
        Me.tsbExpandAllByInst.Size = New System.Drawing.Size(23, 22)
        Me.tsbExpandAllByInst.Text = "ToolStripButton3"
        '
        'tsbCollapseAllByInst
        '
        Me.tsbCollapseAllByInst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseAllByInst.Image = My.Resources.TreeCollapseAll
        Me.tsbCollapseAllByInst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseAllByInst.Name = "tsbCollapseAllByInst"
        Me.tsbCollapseAllByInst.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseAllByInst.Text = "ToolStripButton4"
        '
        'ilErrors
        '
        Me.ilErrors.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilErrors.ImageSize = New System.Drawing.Size(13, 13)
        Me.ilErrors.TransparentColor = System.Drawing.Color.Transparent
        '
        'labName
        '
        Me.labName.AutoSize = True
        Me.labName.Location = New System.Drawing.Point(4, 9)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(35, 13)
        Me.labName.TabIndex = 2
        Me.labName.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.NormalizerBindingSource, "StringID", True))
        Me.txtName.Location = New System.Drawing.Point(56, 6)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(760, 20)
        Me.txtName.TabIndex = 3
        '
        'NormalizerBindingSource
        '
        Me.NormalizerBindingSource.DataSource = GetType(Normalizer)
        '
        'btnNotes
        '
        Me.btnNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotes.Location = New System.Drawing.Point(841, 4)
        Me.btnNotes.Name = "btnNotes"
        Me.btnNotes.Size = New System.Drawing.Size(80, 23)
        Me.btnNotes.TabIndex = 4
        Me.btnNotes.Text = "Edit Notes"
        Me.btnNotes.UseVisualStyleBackColor = True
        '
        'stepGeneral
        '
        Me.stepGeneral.BlinkRate = 250
        Me.stepGeneral.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
        Me.stepGeneral.DefaultIcon = CType(resources.GetObject("stepGeneral.DefaultIcon"), System.Drawing.Icon)
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        '
        'ucConfigureNormalizer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnNotes)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.labName)
        Me.Controls.Add(Me.tcParams)
        Me.Name = "ucConfigureNormalizer"
        Me.Size = New System.Drawing.Size(950, 418)
        Me.tcParams.ResumeLayout(False)
        Me.tpByType.ResumeLayout(False)
        Me.tpByType.PerformLayout()
        CType(Me.gridByType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tpByInstance.ResumeLayout(False)
        Me.tpByInstance.PerformLayout()
        CType(Me.gridByInst, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        CType(Me.NormalizerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents tcParams As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpByType As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpByInstance As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridByType As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents gridByInst As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbExpandAllByType As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseAllByType As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbExpandAllByInst As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseAllByInst As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents NormalizerBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents stepGeneral As C1Common.SuperTooltip.ErrorProvider
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList

End Class
