<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBusses
	Inherits MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBusses))
        Me.NodeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gridBusses = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsBusses = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.BusBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.NodeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsBusses.SuspendLayout()
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 382)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 382)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 382)
        '
        'NodeBindingSource
        '
        Me.NodeBindingSource.DataSource = GetType(Global.MDT.Node)
        '
        'gridBusses
        '
        Me.gridBusses.AllowAddNew = True
        Me.gridBusses.AllowDelete = True
        Me.gridBusses.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridBusses.AllowFiltering = True
        Me.gridBusses.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridBusses.AutoClipboard = True
        Me.gridBusses.AutoGenerateColumns = False
        Me.gridBusses.ColumnInfo = resources.GetString("gridBusses.ColumnInfo")
        Me.gridBusses.ContextMenuStrip = Me.cmsBusses
        Me.gridBusses.DataSource = Me.BusBindingSource
        Me.gridBusses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridBusses.ExtendLastCol = True
        Me.gridBusses.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridBusses.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridBusses.Location = New System.Drawing.Point(0, 55)
        Me.gridBusses.Name = "gridBusses"
        Me.gridBusses.NewRowWatermark = "double-click or type to add new"
        Me.gridBusses.Rows.Count = 2
        Me.gridBusses.Rows.DefaultSize = 19
        Me.gridBusses.Rows.Fixed = 2
        Me.gridBusses.Size = New System.Drawing.Size(957, 327)
        Me.gridBusses.StyleInfo = resources.GetString("gridBusses.StyleInfo")
        Me.gridBusses.TabIndex = 0
        '
        'cmsBusses
        '
        Me.cmsBusses.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsBusses.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsBusses.Name = "cmsLines"
        Me.cmsBusses.Size = New System.Drawing.Size(156, 28)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(155, 24)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'BusBindingSource
        '
        Me.BusBindingSource.DataSource = GetType(Global.MDT.Bus)
        '
        'frmBusses
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 404)
        Me.Controls.Add(Me.gridBusses)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBusses"
        Me.Text = "Edit Busses"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridBusses, 0)
        CType(Me.NodeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridBusses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsBusses.ResumeLayout(False)
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridBusses As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents NodeBindingSource As BindingSource
    Protected Friend WithEvents BusBindingSource As BindingSource
    Protected Friend WithEvents cmsBusses As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
