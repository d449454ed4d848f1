<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLines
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLines))
        Me.gridLines = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsLines = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.LineBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcNodes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLines.SuspendLayout()
        CType(Me.LineBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 869)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 869)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 869)
        '
        'gridLines
        '
        Me.gridLines.AllowAddNew = True
        Me.gridLines.AllowDelete = True
        Me.gridLines.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridLines.AllowFiltering = True
        Me.gridLines.AutoGenerateColumns = False
        Me.gridLines.ColumnInfo = resources.GetString("gridLines.ColumnInfo")
        Me.gridLines.ContextMenuStrip = Me.cmsLines
        Me.gridLines.DataSource = Me.LineBindingSource
        Me.gridLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLines.ExtendLastCol = True
        Me.gridLines.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLines.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLines.Location = New System.Drawing.Point(0, 66)
        Me.gridLines.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridLines.Name = "gridLines"
        Me.gridLines.NewRowWatermark = "double-click or type to add new"
        Me.gridLines.Rows.Count = 1
        Me.gridLines.Rows.DefaultSize = 19
        Me.gridLines.Size = New System.Drawing.Size(1436, 803)
        Me.gridLines.StyleInfo = resources.GetString("gridLines.StyleInfo")
        Me.gridLines.TabIndex = 4
        '
        'cmsLines
        '
        Me.cmsLines.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsLines.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsLines.Name = "cmsLines"
        Me.cmsLines.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'LineBindingSource
        '
        Me.LineBindingSource.DataSource = GetType(MDT.Line)
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(464, 114)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(202, 24)
        Me.cddcSpecs.TabIndex = 5
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(700, 114)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(132, 24)
        Me.cddcFailModes.TabIndex = 6
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcNodes
        '
        Me.cddcNodes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcNodes.Location = New System.Drawing.Point(292, 114)
        Me.cddcNodes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcNodes.Name = "cddcNodes"
        Me.cddcNodes.Size = New System.Drawing.Size(132, 24)
        Me.cddcNodes.TabIndex = 7
        Me.cddcNodes.Tag = Nothing
        Me.cddcNodes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(856, 114)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 10
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmLines
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 891)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcNodes)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridLines)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmLines"
        Me.Text = "Edit Lines"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridLines, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcNodes, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLines.ResumeLayout(False)
        CType(Me.LineBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcNodes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridLines As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LineBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcNodes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsLines As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
