<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmWaterPipes
    Inherits MDTWaterNetForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterPipes))
        Me.gridPipes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsPipes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterPipeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcNodes = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPipes.SuspendLayout()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 322)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 322)
        Me.tspBottom.Size = New System.Drawing.Size(792, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(792, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 322)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(792, 55)
        '
        'gridPipes
        '
        Me.gridPipes.AllowAddNew = True
        Me.gridPipes.AllowDelete = True
        Me.gridPipes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridPipes.AllowFiltering = True
        Me.gridPipes.AutoGenerateColumns = False
        Me.gridPipes.ColumnInfo = resources.GetString("gridPipes.ColumnInfo")
        Me.gridPipes.ContextMenuStrip = Me.cmsPipes
        Me.gridPipes.DataSource = Me.WaterPipeBindingSource
        Me.gridPipes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPipes.ExtendLastCol = True
        Me.gridPipes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridPipes.Location = New System.Drawing.Point(0, 55)
        Me.gridPipes.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.gridPipes.Name = "gridPipes"
        Me.gridPipes.NewRowWatermark = "double-click or type to add new"
        Me.gridPipes.Rows.Count = 1
        Me.gridPipes.Size = New System.Drawing.Size(792, 267)
        Me.gridPipes.TabIndex = 0
        '
        'cmsPipes
        '
        Me.cmsPipes.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsPipes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsPipes.Name = "cmsLines"
        Me.cmsPipes.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterPipeBindingSource
        '
        Me.WaterPipeBindingSource.DataSource = GetType(MDT.WaterPipe)
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(234, 92)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(135, 20)
        Me.cddcSpecs.TabIndex = 8
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(391, 92)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(88, 20)
        Me.cddcFailModes.TabIndex = 9
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(496, 92)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(88, 20)
        Me.cddcFragCurves.TabIndex = 11
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcNodes
        '
        Me.cddcNodes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcNodes.Location = New System.Drawing.Point(120, 92)
        Me.cddcNodes.Name = "cddcNodes"
        Me.cddcNodes.Size = New System.Drawing.Size(88, 20)
        Me.cddcNodes.TabIndex = 12
        Me.cddcNodes.Tag = Nothing
        Me.cddcNodes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmWaterPipes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 344)
        Me.Controls.Add(Me.cddcNodes)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridPipes)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmWaterPipes"
        Me.Text = "Edit Water Pipes"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridPipes, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        Me.Controls.SetChildIndex(Me.cddcNodes, 0)
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPipes.ResumeLayout(False)
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WaterPipeBindingSource As BindingSource
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsPipes As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents gridPipes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cddcNodes As C1.Win.C1Input.C1DropDownControl
End Class
