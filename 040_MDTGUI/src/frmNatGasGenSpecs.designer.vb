Imports C1.Win.C1Input

Partial Class frmNatGasGenSpecs
    Inherits MDTForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNatGasGenSpecs))
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSpecs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.NaturalGasGeneratorSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcPerfVals = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcStartProbs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
        Me.tsGenerator = New System.Windows.Forms.ToolStrip()
        Me.tsbGenerateSpecs = New System.Windows.Forms.ToolStripButton()
        Me.tsbResetPerf = New System.Windows.Forms.ToolStripButton()
        Me.tsMenuSepCopyReset = New System.Windows.Forms.ToolStripSeparator()
        Me.tsMenuItemResetPerf = New System.Windows.Forms.ToolStripMenuItem()
        Me.tspTop.SuspendLayout()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSpecs.SuspendLayout()
        CType(Me.NaturalGasGeneratorSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcPerfVals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcStartProbs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsGenerator.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 512)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 512)
        Me.tspBottom.Size = New System.Drawing.Size(1283, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1283, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 512)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsGenerator)
        Me.tspTop.Size = New System.Drawing.Size(1283, 55)
        Me.tspTop.Controls.SetChildIndex(Me.tsGenerator, 0)
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowAddNew = True
        Me.gridSpecs.AllowDelete = True
        Me.gridSpecs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSpecs.AllowFiltering = True
        Me.gridSpecs.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridSpecs.AutoClipboard = True
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.ContextMenuStrip = Me.cmsSpecs
        Me.gridSpecs.DataSource = Me.NaturalGasGeneratorSpecBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSpecs.Location = New System.Drawing.Point(0, 55)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.NewRowWatermark = "double-click or type to add new"
        Me.gridSpecs.Rows.Count = 2
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Rows.Fixed = 2
        Me.gridSpecs.Size = New System.Drawing.Size(1283, 457)
        Me.gridSpecs.StyleInfo = resources.GetString("gridSpecs.StyleInfo")
        Me.gridSpecs.TabIndex = 5
        '
        'cmsSpecs
        '
        Me.cmsSpecs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSpecs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown, Me.tsMenuSepCopyReset, Me.tsMenuItemResetPerf})
        Me.cmsSpecs.Name = "cmsLines"
        Me.cmsSpecs.Size = New System.Drawing.Size(202, 58)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'NaturalGasGeneratorSpecBindingSource
        '
        Me.NaturalGasGeneratorSpecBindingSource.DataSource = GetType(NaturalGasGeneratorSpec)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(444, 73)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(94, 20)
        Me.cddcFailModes.TabIndex = 7
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcPerfVals
        '
        Me.cddcPerfVals.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcPerfVals.Location = New System.Drawing.Point(318, 74)
        Me.cddcPerfVals.Name = "cddcPerfVals"
        Me.cddcPerfVals.Size = New System.Drawing.Size(123, 20)
        Me.cddcPerfVals.TabIndex = 9
        Me.cddcPerfVals.Tag = Nothing
        Me.cddcPerfVals.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcStartProbs
        '
        Me.cddcStartProbs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcStartProbs.Location = New System.Drawing.Point(612, 73)
        Me.cddcStartProbs.Name = "cddcStartProbs"
        Me.cddcStartProbs.Size = New System.Drawing.Size(95, 20)
        Me.cddcStartProbs.TabIndex = 12
        Me.cddcStartProbs.Tag = Nothing
        Me.cddcStartProbs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcDistEdit
        '
        Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcDistEdit.Location = New System.Drawing.Point(710, 73)
        Me.cddcDistEdit.Name = "cddcDistEdit"
        Me.cddcDistEdit.Size = New System.Drawing.Size(124, 20)
        Me.cddcDistEdit.TabIndex = 11
        Me.cddcDistEdit.Tag = Nothing
        Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'tsGenerator
        '
        Me.tsGenerator.Dock = System.Windows.Forms.DockStyle.None
        Me.tsGenerator.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsGenerator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbGenerateSpecs, Me.tsbResetPerf})
        Me.tsGenerator.Location = New System.Drawing.Point(351, 0)
        Me.tsGenerator.Name = "tsGenerator"
        Me.tsGenerator.Size = New System.Drawing.Size(222, 27)
        Me.tsGenerator.TabIndex = 13
        '
        'tsbGenerateSpecs
        '
        Me.tsbGenerateSpecs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbGenerateSpecs.Image = CType(resources.GetObject("tsbGenerateSpecs.Image"), System.Drawing.Image)
        Me.tsbGenerateSpecs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGenerateSpecs.Name = "tsbGenerateSpecs"
        Me.tsbGenerateSpecs.Size = New System.Drawing.Size(73, 24)
        Me.tsbGenerateSpecs.Text = "Generate"
        Me.tsbGenerateSpecs.ToolTipText = "Generate a range of natural gas generator specifications"
        '
        'tsbResetPerf
        '
        Me.tsbResetPerf.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbResetPerf.Image = CType(resources.GetObject("tsbResetPerf.Image"), System.Drawing.Image)
        Me.tsbResetPerf.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetPerf.Name = "tsbResetPerf"
        Me.tsbResetPerf.Size = New System.Drawing.Size(136, 24)
        Me.tsbResetPerf.Text = "Reset Performance"
        Me.tsbResetPerf.ToolTipText = "Reset all Fuel Use and Efficiency Values to Defaults"
        '
        'tsMenuSepCopyReset
        '
        Me.tsMenuSepCopyReset.Name = "tsMenuSepCopyReset"
        Me.tsMenuSepCopyReset.Size = New System.Drawing.Size(198, 6)
        '
        'tsMenuItemResetPerf
        '
        Me.tsMenuItemResetPerf.Name = "tsMenuItemResetPerf"
        Me.tsMenuItemResetPerf.Size = New System.Drawing.Size(201, 24)
        Me.tsMenuItemResetPerf.Text = "Reset Performance"
        '
        'frmNatGasGenSpecs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1283, 534)
        Me.Controls.Add(Me.cddcStartProbs)
        Me.Controls.Add(Me.cddcDistEdit)
        Me.Controls.Add(Me.cddcPerfVals)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridSpecs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.Name = "frmNatGasGenSpecs"
        Me.Text = "Manage Available Natural Gas Generator Specifications"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcPerfVals, 0)
        Me.Controls.SetChildIndex(Me.cddcDistEdit, 0)
        Me.Controls.SetChildIndex(Me.cddcStartProbs, 0)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSpecs.ResumeLayout(False)
        CType(Me.NaturalGasGeneratorSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcPerfVals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcStartProbs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsGenerator.ResumeLayout(False)
        Me.tsGenerator.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents NaturalGasGeneratorSpecBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1DropDownControl
    Protected Friend WithEvents cddcPerfVals As C1DropDownControl
    Protected Friend WithEvents cddcStartProbs As C1DropDownControl
    Protected Friend WithEvents cddcDistEdit As C1DropDownControl
    Protected Friend WithEvents cmsSpecs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsGenerator As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbGenerateSpecs As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbResetPerf As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsMenuSepCopyReset As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsMenuItemResetPerf As System.Windows.Forms.ToolStripMenuItem
End Class
