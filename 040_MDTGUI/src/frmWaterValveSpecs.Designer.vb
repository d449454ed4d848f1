<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaterValveSpecs
    Inherits MDTForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWaterValveSpecs))
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsSpecs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.WaterValveSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcHeadLoss = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsSpecs.SuspendLayout()
        CType(Me.WaterValveSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcHeadLoss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowAddNew = True
        Me.gridSpecs.AllowDelete = True
        Me.gridSpecs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSpecs.AllowFiltering = True
        Me.gridSpecs.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridSpecs.AutoClipboard = True
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.ContextMenuStrip = Me.cmsSpecs
        Me.gridSpecs.DataSource = Me.WaterValveSpecBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridSpecs.Location = New System.Drawing.Point(0, 49)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.NewRowWatermark = "double-click or type to add new"
        Me.gridSpecs.Rows.Count = 1
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Size = New System.Drawing.Size(957, 701)
        Me.gridSpecs.StyleInfo = resources.GetString("gridSpecs.StyleInfo")
        Me.gridSpecs.TabIndex = 11
        '
        'cmsSpecs
        '
        Me.cmsSpecs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsSpecs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsSpecs.Name = "cmsLines"
        Me.cmsSpecs.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'WaterValveSpecBindingSource
        '
        Me.WaterValveSpecBindingSource.DataSource = GetType(Global.MDT.WaterValveSpec)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(307, 101)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(126, 18)
        Me.cddcFailModes.TabIndex = 12
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcHeadLoss
        '
        Me.cddcHeadLoss.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcHeadLoss.Location = New System.Drawing.Point(595, 101)
        Me.cddcHeadLoss.Name = "cddcHeadLoss"
        Me.cddcHeadLoss.Size = New System.Drawing.Size(126, 18)
        Me.cddcHeadLoss.TabIndex = 19
        Me.cddcHeadLoss.Tag = Nothing
        Me.cddcHeadLoss.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmWaterValveSpecs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.cddcHeadLoss)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.gridSpecs)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWaterValveSpecs"
        Me.Text = "Edit Water Valve Specifications"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcHeadLoss, 0)
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsSpecs.ResumeLayout(False)
        CType(Me.WaterValveSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcHeadLoss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterValveSpecBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsSpecs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcHeadLoss As C1.Win.C1Input.C1DropDownControl
End Class
