<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmWaterValves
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterValves))
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.gridValves = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsValves = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterValveBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridValves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsValves.SuspendLayout()
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 614)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 614)
        Me.tspBottom.Size = New System.Drawing.Size(1118, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1118, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 614)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1118, 66)
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(1001, 149)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 17
        CType(Me.cddcFragCurves, C1.Win.C1Input.C1TextBox).Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(351, 149)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(196, 24)
        Me.cddcSpecs.TabIndex = 16
        CType(Me.cddcSpecs, C1.Win.C1Input.C1TextBox).Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(833, 149)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(159, 24)
        Me.cddcFailModes.TabIndex = 15
        CType(Me.cddcFailModes, C1.Win.C1Input.C1TextBox).Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'gridValves
        '
        Me.gridValves.AllowAddNew = True
        Me.gridValves.AllowDelete = True
        Me.gridValves.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridValves.AllowFiltering = True
        Me.gridValves.AutoClipboard = True
        Me.gridValves.AutoGenerateColumns = False
        Me.gridValves.ColumnInfo = resources.GetString("gridValves.ColumnInfo")
        Me.gridValves.ContextMenuStrip = Me.cmsValves
        Me.gridValves.DataSource = Me.WaterValveBindingSource
        Me.gridValves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridValves.ExtendLastCol = True
        Me.gridValves.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridValves.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridValves.Location = New System.Drawing.Point(0, 66)
        Me.gridValves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridValves.Name = "gridValves"
        Me.gridValves.NewRowWatermark = "double-click or type to add new"
        Me.gridValves.Rows.Count = 1
        Me.gridValves.Rows.DefaultSize = 19
        Me.gridValves.Size = New System.Drawing.Size(1118, 548)
        Me.gridValves.StyleInfo = resources.GetString("gridValves.StyleInfo")
        Me.gridValves.TabIndex = 14
        '
        'cmsValves
        '
        Me.cmsValves.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsValves.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsValves.Name = "cmsLines"
        Me.cmsValves.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterValveBindingSource
        '
        Me.WaterValveBindingSource.DataSource = GetType(MDT.WaterValve)
        '
        'frmWaterValves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1118, 636)
        Me.Controls.Add(Me.gridValves)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Name = "frmWaterValves"
        Me.Text = "Edit Water Valves"
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridValves, 0)
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridValves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsValves.ResumeLayout(False)
        CType(Me.WaterValveBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridValves As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterValveBindingSource As BindingSource
    Protected Friend WithEvents cmsValves As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
