<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNodes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNodes))
        Me.gridNodes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsNodes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.NodeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.BusBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsNodes.SuspendLayout()
        CType(Me.NodeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridNodes
        '
        Me.gridNodes.AllowAddNew = True
        Me.gridNodes.AllowDelete = True
        Me.gridNodes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNodes.AllowFiltering = True
        Me.gridNodes.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridNodes.AutoClipboard = True
        Me.gridNodes.AutoGenerateColumns = False
        Me.gridNodes.ColumnInfo = resources.GetString("gridNodes.ColumnInfo")
        Me.gridNodes.ContextMenuStrip = Me.cmsNodes
        Me.gridNodes.DataSource = Me.NodeBindingSource
        Me.gridNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNodes.ExtendLastCol = True
        Me.gridNodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridNodes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNodes.Location = New System.Drawing.Point(0, 49)
        Me.gridNodes.Name = "gridNodes"
        Me.gridNodes.NewRowWatermark = "double-click or type to add new"
        Me.gridNodes.Rows.Count = 2
        Me.gridNodes.Rows.DefaultSize = 19
        Me.gridNodes.Rows.Fixed = 2
        Me.gridNodes.Size = New System.Drawing.Size(957, 701)
        Me.gridNodes.StyleInfo = resources.GetString("gridNodes.StyleInfo")
        Me.gridNodes.TabIndex = 0
        '
        'cmsNodes
        '
        Me.cmsNodes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsNodes.Name = "cmsLines"
        Me.cmsNodes.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'NodeBindingSource
        '
        Me.NodeBindingSource.DataSource = GetType(MDT.Node)
        '
        'BusBindingSource
        '
        Me.BusBindingSource.DataSource = GetType(MDT.Bus)
        '
        'frmNodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.gridNodes)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmNodes"
        Me.Text = "Edit Nodes"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridNodes, 0)
        CType(Me.gridNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsNodes.ResumeLayout(False)
        CType(Me.NodeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BusBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridNodes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents NodeBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents BusBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsNodes As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
