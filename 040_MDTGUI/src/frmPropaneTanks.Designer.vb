<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropaneTanks
    Inherits MDT.GUI.MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropaneTanks))
        Me.cmsTanks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.gridTanks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PropaneTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmsTanks.SuspendLayout()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 326)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 326)
        Me.tspBottom.Size = New System.Drawing.Size(969, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(969, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 326)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(969, 49)
        '
        'cmsTanks
        '
        Me.cmsTanks.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsTanks.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsTanks.Name = "cmsLines"
        Me.cmsTanks.Size = New System.Drawing.Size(137, 26)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(136, 22)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(451, 74)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(132, 18)
        Me.cddcSpecs.TabIndex = 8
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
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
        Me.gridTanks.DataSource = Me.PropaneTankBindingSource
        Me.gridTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTanks.ExtendLastCol = True
        Me.gridTanks.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridTanks.Location = New System.Drawing.Point(0, 49)
        Me.gridTanks.Name = "gridTanks"
        Me.gridTanks.NewRowWatermark = "double-click or type to add new"
        Me.gridTanks.Rows.Count = 1
        Me.gridTanks.Rows.DefaultSize = 19
        Me.gridTanks.Size = New System.Drawing.Size(969, 277)
        Me.gridTanks.TabIndex = 7
        '
        'PropaneTankBindingSource
        '
        Me.PropaneTankBindingSource.DataSource = GetType(PropaneTank)
        '
        'frmPropaneTanks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(969, 348)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridTanks)
        Me.Name = "frmPropaneTanks"
        Me.Text = "Edit Propane Tanks"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridTanks, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.cmsTanks.ResumeLayout(False)
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropaneTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents cmsTanks As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PropaneTankBindingSource As System.Windows.Forms.BindingSource
End Class
