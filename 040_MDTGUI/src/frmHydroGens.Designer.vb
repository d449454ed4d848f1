<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHydroGens
    Inherits MDTBusForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHydroGens))
        Me.gridGens = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.HydroGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcHydroResources = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridGens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsGens.SuspendLayout()
        CType(Me.HydroGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcHydroResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 675)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 675)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 675)
        '
        'gridGens
        '
        Me.gridGens.AllowAddNew = True
        Me.gridGens.AllowDelete = True
        Me.gridGens.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridGens.AllowFiltering = True
        Me.gridGens.AutoClipboard = True
        Me.gridGens.AutoGenerateColumns = False
        Me.gridGens.ColumnInfo = resources.GetString("gridGens.ColumnInfo")
        Me.gridGens.ContextMenuStrip = Me.cmsGens
        Me.gridGens.DataSource = Me.HydroGeneratorBindingSource
        Me.gridGens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridGens.ExtendLastCol = True
        Me.gridGens.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridGens.Location = New System.Drawing.Point(0, 66)
        Me.gridGens.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridGens.Name = "gridGens"
        Me.gridGens.NewRowWatermark = "double-click or type to add new"
        Me.gridGens.Rows.Count = 1
        Me.gridGens.Rows.DefaultSize = 19
        Me.gridGens.Size = New System.Drawing.Size(1436, 609)
        Me.gridGens.StyleInfo = resources.GetString("gridGens.StyleInfo")
        Me.gridGens.TabIndex = 4
        '
        'cmsGens
        '
        Me.cmsGens.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsGens.Name = "cmsLines"
        Me.cmsGens.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'HydroGeneratorBindingSource
        '
        Me.HydroGeneratorBindingSource.DataSource = GetType(HydroGenerator)
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(466, 180)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(194, 24)
        Me.cddcSpecs.TabIndex = 5
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(892, 180)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(132, 24)
        Me.cddcFailModes.TabIndex = 8
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcHydroResources
        '
        Me.cddcHydroResources.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHydroResources.Location = New System.Drawing.Point(1118, 202)
        Me.cddcHydroResources.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcHydroResources.Name = "cddcHydroResources"
        Me.cddcHydroResources.Size = New System.Drawing.Size(158, 24)
        Me.cddcHydroResources.TabIndex = 9
        Me.cddcHydroResources.Tag = Nothing
        Me.cddcHydroResources.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(652, 335)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 11
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmHydroGens
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 697)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcHydroResources)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridGens)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(48, 66, 48, 66)
        Me.Name = "frmHydroGens"
        Me.Text = "Edit Hydro Generators"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridGens, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcHydroResources, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridGens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsGens.ResumeLayout(False)
        CType(Me.HydroGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcHydroResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout

End Sub

    Protected Friend WithEvents gridGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents HydroGeneratorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcHydroResources As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsGens As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
