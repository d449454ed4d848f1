<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDieselGens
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDieselGens))
		Me.gridGens = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.cmsGens = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
		Me.DieselGeneratorBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
		Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
		Me.cddcTanks = New C1.Win.C1Input.C1DropDownControl()
		Me.cddcThermalLoad = New C1.Win.C1Input.C1DropDownControl()
		Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
		CType(Me.gridGens, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.cmsGens.SuspendLayout()
		CType(Me.DieselGeneratorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cddcTanks, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cddcThermalLoad, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'tspLeft
		'
		Me.tspLeft.Size = New System.Drawing.Size(0, 431)
		'
		'tspBottom
		'
		Me.tspBottom.Location = New System.Drawing.Point(0, 431)
		Me.tspBottom.Size = New System.Drawing.Size(1044, 0)
		'
		'tspRight
		'
		Me.tspRight.Location = New System.Drawing.Point(1044, 0)
		Me.tspRight.Size = New System.Drawing.Size(0, 431)
		'
		'tspTop
		'
		Me.tspTop.Size = New System.Drawing.Size(1044, 49)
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
		Me.gridGens.DataSource = Me.DieselGeneratorBindingSource
		Me.gridGens.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridGens.ExtendLastCol = True
		Me.gridGens.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me.gridGens.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
		Me.gridGens.Location = New System.Drawing.Point(0, 49)
		Me.gridGens.Name = "gridGens"
		Me.gridGens.NewRowWatermark = "double-click or type to add new"
		Me.gridGens.Rows.Count = 1
		Me.gridGens.Rows.DefaultSize = 19
		Me.gridGens.Size = New System.Drawing.Size(1044, 382)
		Me.gridGens.StyleInfo = resources.GetString("gridGens.StyleInfo")
		Me.gridGens.TabIndex = 4
		'
		'cmsGens
		'
		Me.cmsGens.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.cmsGens.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
		Me.cmsGens.Name = "cmsLines"
		Me.cmsGens.Size = New System.Drawing.Size(181, 48)
		'
		'cmsItemCopyDown
		'
		Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
		Me.cmsItemCopyDown.Size = New System.Drawing.Size(180, 22)
		Me.cmsItemCopyDown.Text = "Copy Down"
		'
		'DieselGeneratorBindingSource
		'
		Me.DieselGeneratorBindingSource.DataSource = GetType(DieselGenerator)
		'
		'cddcSpecs
		'
		Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
		Me.cddcSpecs.Location = New System.Drawing.Point(290, 117)
		Me.cddcSpecs.Name = "cddcSpecs"
		Me.cddcSpecs.Size = New System.Drawing.Size(131, 18)
		Me.cddcSpecs.TabIndex = 5
		Me.cddcSpecs.Tag = Nothing
		Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
		'
		'cddcFailModes
		'
		Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
		Me.cddcFailModes.Location = New System.Drawing.Point(552, 117)
		Me.cddcFailModes.Name = "cddcFailModes"
		Me.cddcFailModes.Size = New System.Drawing.Size(88, 18)
		Me.cddcFailModes.TabIndex = 8
		Me.cddcFailModes.Tag = Nothing
		Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
		'
		'cddcTanks
		'
		Me.cddcTanks.ImagePadding = New System.Windows.Forms.Padding(0)
		Me.cddcTanks.Location = New System.Drawing.Point(673, 107)
		Me.cddcTanks.Name = "cddcTanks"
		Me.cddcTanks.Size = New System.Drawing.Size(92, 18)
		Me.cddcTanks.TabIndex = 9
		Me.cddcTanks.Tag = Nothing
		Me.cddcTanks.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
		'
		'cddcThermalLoad
		'
		Me.cddcThermalLoad.ImagePadding = New System.Windows.Forms.Padding(0)
		Me.cddcThermalLoad.Location = New System.Drawing.Point(771, 107)
		Me.cddcThermalLoad.Name = "cddcThermalLoad"
		Me.cddcThermalLoad.Size = New System.Drawing.Size(91, 18)
		Me.cddcThermalLoad.TabIndex = 10
		Me.cddcThermalLoad.Tag = Nothing
		Me.cddcThermalLoad.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
		'
		'cddcFragCurves
		'
		Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
		Me.cddcFragCurves.Location = New System.Drawing.Point(478, 218)
		Me.cddcFragCurves.Name = "cddcFragCurves"
		Me.cddcFragCurves.Size = New System.Drawing.Size(88, 18)
		Me.cddcFragCurves.TabIndex = 11
		Me.cddcFragCurves.Tag = Nothing
		Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
		'
		'frmDieselGens
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1044, 453)
		Me.Controls.Add(Me.cddcFragCurves)
		Me.Controls.Add(Me.cddcThermalLoad)
		Me.Controls.Add(Me.cddcTanks)
		Me.Controls.Add(Me.cddcFailModes)
		Me.Controls.Add(Me.cddcSpecs)
		Me.Controls.Add(Me.gridGens)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
		Me.Name = "frmDieselGens"
		Me.Text = "Edit Diesel Generators"
		Me.Controls.SetChildIndex(Me.tspLeft, 0)
		Me.Controls.SetChildIndex(Me.tspBottom, 0)
		Me.Controls.SetChildIndex(Me.tspRight, 0)
		Me.Controls.SetChildIndex(Me.tspTop, 0)
		Me.Controls.SetChildIndex(Me.gridGens, 0)
		Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
		Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
		Me.Controls.SetChildIndex(Me.cddcTanks, 0)
		Me.Controls.SetChildIndex(Me.cddcThermalLoad, 0)
		Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
		CType(Me.gridGens, System.ComponentModel.ISupportInitialize).EndInit()
		Me.cmsGens.ResumeLayout(False)
		CType(Me.DieselGeneratorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cddcTanks, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cddcThermalLoad, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

    Protected Friend WithEvents gridGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DieselGeneratorBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcTanks As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcThermalLoad As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
