<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInverters
    Inherits MDT.GUI.MDTBusForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInverters))
        Me.gridInverters = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsInverters = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.InverterBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridInverters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsInverters.SuspendLayout()
        CType(Me.InverterBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 676)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 676)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 676)
        '
        'gridInverters
        '
        Me.gridInverters.AllowAddNew = True
        Me.gridInverters.AllowDelete = True
        Me.gridInverters.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridInverters.AllowFiltering = True
        Me.gridInverters.AutoClipboard = True
        Me.gridInverters.AutoGenerateColumns = False
        Me.gridInverters.ColumnInfo = resources.GetString("gridInverters.ColumnInfo")
        Me.gridInverters.ContextMenuStrip = Me.cmsInverters
        Me.gridInverters.DataSource = Me.InverterBindingSource
        Me.gridInverters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridInverters.ExtendLastCol = True
        Me.gridInverters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridInverters.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridInverters.Location = New System.Drawing.Point(0, 66)
        Me.gridInverters.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridInverters.Name = "gridInverters"
        Me.gridInverters.NewRowWatermark = "double-click or type to add new"
        Me.gridInverters.Rows.Count = 1
        Me.gridInverters.Rows.DefaultSize = 19
        Me.gridInverters.Size = New System.Drawing.Size(1436, 610)
        Me.gridInverters.StyleInfo = resources.GetString("gridInverters.StyleInfo")
        Me.gridInverters.TabIndex = 4
        '
        'cmsInverters
        '
        Me.cmsInverters.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsInverters.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsInverters.Name = "cmsLines"
        Me.cmsInverters.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'InverterBindingSource
        '
        Me.InverterBindingSource.DataSource = GetType(Inverter)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(928, 194)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(184, 24)
        Me.cddcFailModes.TabIndex = 12
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(470, 194)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(198, 24)
        Me.cddcSpecs.TabIndex = 11
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(652, 337)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 13
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmInverters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 698)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridInverters)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(48, 66, 48, 66)
        Me.Name = "frmInverters"
        Me.Text = "Edit Inverters"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridInverters, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridInverters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsInverters.ResumeLayout(False)
        CType(Me.InverterBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridInverters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents InverterBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsInverters As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
