Imports MDT

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInverterSpecs
  Inherits MDT.GUI.MDTForm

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInverterSpecs))
    Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.cmsSpecs = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
    Me.InverterSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
    CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cmsSpecs.SuspendLayout()
    CType(Me.InverterSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'tspLeft
    '
    Me.tspLeft.Size = New System.Drawing.Size(0, 804)
    '
    'tspBottom
    '
    Me.tspBottom.Location = New System.Drawing.Point(0, 804)
    Me.tspBottom.Size = New System.Drawing.Size(1095, 0)
    '
    'tspRight
    '
    Me.tspRight.Location = New System.Drawing.Point(1095, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 804)
    '
    'tspTop
    '
    Me.tspTop.Size = New System.Drawing.Size(1095, 66)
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
    Me.gridSpecs.DataSource = Me.InverterSpecBindingSource
    Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridSpecs.ExtendLastCol = True
    Me.gridSpecs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
    Me.gridSpecs.Location = New System.Drawing.Point(0, 66)
    Me.gridSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.gridSpecs.Name = "gridSpecs"
    Me.gridSpecs.NewRowWatermark = "double-click or type to add new"
    Me.gridSpecs.Rows.Count = 2
    Me.gridSpecs.Rows.DefaultSize = 19
    Me.gridSpecs.Rows.Fixed = 2
    Me.gridSpecs.Size = New System.Drawing.Size(1095, 738)
    Me.gridSpecs.StyleInfo = resources.GetString("gridSpecs.StyleInfo")
    Me.gridSpecs.TabIndex = 4
    '
    'cmsSpecs
    '
    Me.cmsSpecs.ImageScalingSize = New System.Drawing.Size(24, 24)
    Me.cmsSpecs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
    Me.cmsSpecs.Name = "cmsLines"
    Me.cmsSpecs.Size = New System.Drawing.Size(179, 36)
    '
    'cmsItemCopyDown
    '
    Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
    Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
    Me.cmsItemCopyDown.Text = "Copy Down"
    '
    'InverterSpecBindingSource
    '
    Me.InverterSpecBindingSource.DataSource = GetType(MDT.InverterSpec)
    '
    'cddcFailModes
    '
    Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
    Me.cddcFailModes.Location = New System.Drawing.Point(348, 115)
    Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.cddcFailModes.Name = "cddcFailModes"
    Me.cddcFailModes.Size = New System.Drawing.Size(189, 24)
    Me.cddcFailModes.TabIndex = 9
    Me.cddcFailModes.Tag = Nothing
    Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
    '
    'frmInverterSpecs
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1095, 826)
    Me.Controls.Add(Me.cddcFailModes)
    Me.Controls.Add(Me.gridSpecs)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
    Me.Name = "frmInverterSpecs"
    Me.Text = "Edit Inverter Specifications"
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.gridSpecs, 0)
    Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
    CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cmsSpecs.ResumeLayout(False)
    CType(Me.InverterSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents InverterSpecBindingSource As BindingSource
  Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
  Protected Friend WithEvents cmsSpecs As System.Windows.Forms.ContextMenuStrip
  Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
End Class
