<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDieselTanks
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDieselTanks))
        Me.gridTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.DieselTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTanks.SuspendLayout()
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 869)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 869)
        Me.tspBottom.Size = New System.Drawing.Size(1284, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1284, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 869)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1284, 66)
        '
        'gridTanks
        '
        Me.gridTanks.AllowAddNew = True
        Me.gridTanks.AllowDelete = True
        Me.gridTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridTanks.AllowFiltering = True
        Me.gridTanks.AutoGenerateColumns = False
        Me.gridTanks.ColumnInfo = resources.GetString("gridTanks.ColumnInfo")
        Me.gridTanks.ContextMenuStrip = Me.cmsTanks
        Me.gridTanks.DataSource = Me.DieselTankBindingSource
        Me.gridTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTanks.ExtendLastCol = True
        Me.gridTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTanks.Location = New System.Drawing.Point(0, 66)
        Me.gridTanks.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridTanks.Name = "gridTanks"
        Me.gridTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridTanks.Rows.Count = 1
        Me.gridTanks.Rows.DefaultSize = 19
        Me.gridTanks.Size = New System.Drawing.Size(1284, 803)
        Me.gridTanks.TabIndex = 4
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
        'DieselTankBindingSource
        '
        Me.DieselTankBindingSource.DataSource = GetType(DieselTank)
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(676, 114)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(198, 24)
        Me.cddcSpecs.TabIndex = 6
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmDieselTanks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1284, 891)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridTanks)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmDieselTanks"
        Me.Text = "Edit Diesel Tanks"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridTanks, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTanks.ResumeLayout(False)
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DieselTankBindingSource As BindingSource
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsTanks As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
End Class
