<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBatteries
    Inherits MDTBusForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBatteries))
        Me.gridBats = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsBats = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.BatteryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridBats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsBats.SuspendLayout()
        CType(Me.BatteryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridBats
        '
        Me.gridBats.AllowAddNew = True
        Me.gridBats.AllowDelete = True
        Me.gridBats.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridBats.AllowFiltering = True
        Me.gridBats.AutoClipboard = True
        Me.gridBats.AutoGenerateColumns = False
        Me.gridBats.ColumnInfo = resources.GetString("gridBats.ColumnInfo")
        Me.gridBats.ContextMenuStrip = Me.cmsBats
        Me.gridBats.DataSource = Me.BatteryBindingSource
        Me.gridBats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBats.ExtendLastCol = True
        Me.gridBats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridBats.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBats.Location = New System.Drawing.Point(0, 66)
        Me.gridBats.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridBats.Name = "gridBats"
        Me.gridBats.NewRowWatermark = "double-click or type to add new"
        Me.gridBats.Rows.Count = 1
        Me.gridBats.Rows.DefaultSize = 19
        Me.gridBats.Size = New System.Drawing.Size(1436, 1100)
        Me.gridBats.StyleInfo = resources.GetString("gridBats.StyleInfo")
        Me.gridBats.TabIndex = 4
        '
        'cmsBats
        '
        Me.cmsBats.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsBats.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsBats.Name = "cmsLines"
        Me.cmsBats.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'BatteryBindingSource
        '
        Me.BatteryBindingSource.DataSource = GetType(Battery)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(843, 151)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(188, 24)
        Me.cddcFailModes.TabIndex = 10
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(513, 168)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(186, 24)
        Me.cddcSpecs.TabIndex = 9
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(1092, 223)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 11
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmBatteries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridBats)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(48, 66, 48, 66)
        Me.Name = "frmBatteries"
        Me.Text = "Edit Batteries"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridBats, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridBats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsBats.ResumeLayout(False)
        CType(Me.BatteryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridBats As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents BatteryBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsBats As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
