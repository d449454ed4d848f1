<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLineSpecs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLineSpecs))
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSpecs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.LineSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.tsGenerator = New System.Windows.Forms.ToolStrip()
        Me.tsbGenerateSpecs = New System.Windows.Forms.ToolStripButton()
        Me.tspTop.SuspendLayout()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSpecs.SuspendLayout()
        CType(Me.LineSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsGenerator.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 449)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 449)
        Me.tspBottom.Size = New System.Drawing.Size(773, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(773, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 449)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsGenerator)
        Me.tspTop.Size = New System.Drawing.Size(773, 49)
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
        Me.gridSpecs.DataSource = Me.LineSpecBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSpecs.Location = New System.Drawing.Point(0, 49)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.NewRowWatermark = "double-click or type to add new"
        Me.gridSpecs.Rows.Count = 2
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Rows.Fixed = 2
        Me.gridSpecs.Size = New System.Drawing.Size(773, 400)
        Me.gridSpecs.StyleInfo = resources.GetString("gridSpecs.StyleInfo")
        Me.gridSpecs.TabIndex = 6
        '
        'cmsSpecs
        '
        Me.cmsSpecs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSpecs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsSpecs.Name = "cmsLines"
        Me.cmsSpecs.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'LineSpecBindingSource
        '
        Me.LineSpecBindingSource.DataSource = GetType(MDT.LineSpec)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(264, 72)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(94, 18)
        Me.cddcFailModes.TabIndex = 7
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'tsGenerator
        '
        Me.tsGenerator.Dock = System.Windows.Forms.DockStyle.None
        Me.tsGenerator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbGenerateSpecs})
        Me.tsGenerator.Location = New System.Drawing.Point(284, 24)
        Me.tsGenerator.Name = "tsGenerator"
        Me.tsGenerator.Size = New System.Drawing.Size(70, 25)
        Me.tsGenerator.TabIndex = 3
        '
        'tsbGenerateSpecs
        '
        Me.tsbGenerateSpecs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbGenerateSpecs.Image = CType(resources.GetObject("tsbGenerateSpecs.Image"), System.Drawing.Image)
        Me.tsbGenerateSpecs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGenerateSpecs.Name = "tsbGenerateSpecs"
        Me.tsbGenerateSpecs.Size = New System.Drawing.Size(58, 22)
        Me.tsbGenerateSpecs.Text = "Generate"
        Me.tsbGenerateSpecs.ToolTipText = "Generate a range of line specifications"
        '
        'frmLineSpecs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 471)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridSpecs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.Name = "frmLineSpecs"
        Me.Text = "Manage Available Line Specifications"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSpecs.ResumeLayout(False)
        CType(Me.LineSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsGenerator.ResumeLayout(False)
        Me.tsGenerator.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LineSpecBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsSpecs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsGenerator As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbGenerateSpecs As System.Windows.Forms.ToolStripButton
End Class
