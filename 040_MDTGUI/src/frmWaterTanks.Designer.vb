<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaterTanks
    Inherits MDT.GUI.MDTWaterNetForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterTanks))
        Me.gridTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterStorageTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTanks.SuspendLayout()
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 455)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 455)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 455)
        '
        'gridTanks
        '
        Me.gridTanks.AllowAddNew = True
        Me.gridTanks.AutoGenerateColumns = False
        Me.gridTanks.ColumnInfo = resources.GetString("gridTanks.ColumnInfo")
        Me.gridTanks.ContextMenuStrip = Me.cmsTanks
        Me.gridTanks.DataSource = Me.WaterStorageTankBindingSource
        Me.gridTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTanks.ExtendLastCol = True
        Me.gridTanks.Location = New System.Drawing.Point(0, 66)
        Me.gridTanks.Name = "gridTanks"
        Me.gridTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridTanks.Rows.Count = 1
        Me.gridTanks.Size = New System.Drawing.Size(1436, 389)
        Me.gridTanks.TabIndex = 5
        '
        'cmsTanks
        '
        Me.cmsTanks.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsTanks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsTanks.Name = "cmsLines"
        Me.cmsTanks.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterStorageTankBindingSource
        '
        Me.WaterStorageTankBindingSource.DataSource = GetType(WaterStorageTank)
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(1109, 138)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 16
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(459, 138)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(196, 24)
        Me.cddcSpecs.TabIndex = 15
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(941, 138)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(159, 24)
        Me.cddcFailModes.TabIndex = 14
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmWaterTanks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 477)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridTanks)
        Me.Name = "frmWaterTanks"
        Me.Text = "Edit Water Tanks"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridTanks, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTanks.ResumeLayout(False)
        CType(Me.WaterStorageTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gridTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterStorageTankBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsTanks As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
