<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTransformers
    Inherits MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTransformers))
        Me.gridTransformers = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsTransformers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransformerBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridTransformers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTransformers.SuspendLayout()
        CType(Me.TransformerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 420)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 420)
        Me.tspBottom.Size = New System.Drawing.Size(1462, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1462, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 420)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1462, 66)
        '
        'gridTransformers
        '
        Me.gridTransformers.AllowAddNew = True
        Me.gridTransformers.AllowDelete = True
        Me.gridTransformers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTransformers.AllowFiltering = True
        Me.gridTransformers.AutoClipboard = True
        Me.gridTransformers.AutoGenerateColumns = False
        Me.gridTransformers.ColumnInfo = resources.GetString("gridTransformers.ColumnInfo")
        Me.gridTransformers.ContextMenuStrip = Me.cmsTransformers
        Me.gridTransformers.DataSource = Me.TransformerBindingSource
        Me.gridTransformers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTransformers.ExtendLastCol = True
        Me.gridTransformers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridTransformers.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTransformers.Location = New System.Drawing.Point(0, 66)
        Me.gridTransformers.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridTransformers.Name = "gridTransformers"
        Me.gridTransformers.NewRowWatermark = "double-click or type to add new"
        Me.gridTransformers.Rows.Count = 1
        Me.gridTransformers.Rows.DefaultSize = 19
        Me.gridTransformers.Size = New System.Drawing.Size(1462, 354)
        Me.gridTransformers.StyleInfo = resources.GetString("gridTransformers.StyleInfo")
        Me.gridTransformers.TabIndex = 4
        '
        'cmsTransformers
        '
        Me.cmsTransformers.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsTransformers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsTransformers.Name = "cmsLines"
        Me.cmsTransformers.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'TransformerBindingSource
        '
        Me.TransformerBindingSource.DataSource = GetType(MDT.Transformer)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(848, 149)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(159, 24)
        Me.cddcFailModes.TabIndex = 7
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(366, 149)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(196, 24)
        Me.cddcSpecs.TabIndex = 8
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(1016, 149)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 9
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmTransformers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1462, 442)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridTransformers)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmTransformers"
        Me.Text = "Edit Transformers"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridTransformers, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridTransformers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTransformers.ResumeLayout(False)
        CType(Me.TransformerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridTransformers As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents TransformerBindingSource As BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsTransformers As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl

End Class
