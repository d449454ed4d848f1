<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSwitches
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSwitches))
        Me.gridSwitches = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSwitches = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.SwitchBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridSwitches, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSwitches.SuspendLayout()
        CType(Me.SwitchBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 870)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 870)
        Me.tspBottom.Size = New System.Drawing.Size(1293, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1293, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 870)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1293, 66)
        '
        'gridSwitches
        '
        Me.gridSwitches.AllowAddNew = True
        Me.gridSwitches.AllowDelete = True
        Me.gridSwitches.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridSwitches.AllowFiltering = True
        Me.gridSwitches.AutoClipboard = True
        Me.gridSwitches.AutoGenerateColumns = False
        Me.gridSwitches.ColumnInfo = resources.GetString("gridSwitches.ColumnInfo")
        Me.gridSwitches.ContextMenuStrip = Me.cmsSwitches
        Me.gridSwitches.DataSource = Me.SwitchBindingSource
        Me.gridSwitches.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSwitches.ExtendLastCol = True
        Me.gridSwitches.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSwitches.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSwitches.Location = New System.Drawing.Point(0, 66)
        Me.gridSwitches.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridSwitches.Name = "gridSwitches"
        Me.gridSwitches.NewRowWatermark = "double-click or type to add new"
        Me.gridSwitches.Rows.Count = 1
        Me.gridSwitches.Rows.DefaultSize = 19
        Me.gridSwitches.Size = New System.Drawing.Size(1293, 804)
        Me.gridSwitches.StyleInfo = resources.GetString("gridSwitches.StyleInfo")
        Me.gridSwitches.TabIndex = 4
        '
        'cmsSwitches
        '
        Me.cmsSwitches.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSwitches.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsSwitches.Name = "cmsLines"
        Me.cmsSwitches.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'SwitchBindingSource
        '
        Me.SwitchBindingSource.DataSource = GetType(Switch)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(524, 102)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(132, 24)
        Me.cddcFailModes.TabIndex = 7
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(270, 102)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(198, 24)
        Me.cddcSpecs.TabIndex = 8
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(686, 102)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 10
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmSwitches
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1293, 892)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridSwitches)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmSwitches"
        Me.Text = "Edit Switches"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridSwitches, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridSwitches, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSwitches.ResumeLayout(False)
        CType(Me.SwitchBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridSwitches As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SwitchBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsSwitches As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
