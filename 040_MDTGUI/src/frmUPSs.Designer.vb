<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUPSs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUPSs))
        Me.gridUPSs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsUPSs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.UninterruptiblePowerSupplyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcFailModes = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcSpecs = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcLoadSect = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcFragCurves = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridUPSs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsUPSs.SuspendLayout()
        CType(Me.UninterruptiblePowerSupplyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcLoadSect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 669)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 669)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 669)
        '
        'gridUPSs
        '
        Me.gridUPSs.AllowAddNew = True
        Me.gridUPSs.AllowDelete = True
        Me.gridUPSs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridUPSs.AllowFiltering = True
        Me.gridUPSs.AutoClipboard = True
        Me.gridUPSs.AutoGenerateColumns = False
        Me.gridUPSs.ColumnInfo = resources.GetString("gridUPSs.ColumnInfo")
        Me.gridUPSs.ContextMenuStrip = Me.cmsUPSs
        Me.gridUPSs.DataSource = Me.UninterruptiblePowerSupplyBindingSource
        Me.gridUPSs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridUPSs.ExtendLastCol = True
        Me.gridUPSs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridUPSs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridUPSs.Location = New System.Drawing.Point(0, 66)
        Me.gridUPSs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridUPSs.Name = "gridUPSs"
        Me.gridUPSs.NewRowWatermark = "double-click or type to add new"
        Me.gridUPSs.Rows.Count = 1
        Me.gridUPSs.Rows.DefaultSize = 19
        Me.gridUPSs.Size = New System.Drawing.Size(1436, 603)
        Me.gridUPSs.StyleInfo = resources.GetString("gridUPSs.StyleInfo")
        Me.gridUPSs.TabIndex = 4
        '
        'cmsUPSs
        '
        Me.cmsUPSs.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsUPSs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemCopyDown})
        Me.cmsUPSs.Name = "cmsLines"
        Me.cmsUPSs.Size = New System.Drawing.Size(179, 36)
        '
        'cmsItemCopyDown
        '
        Me.cmsItemCopyDown.Name = "cmsItemCopyDown"
        Me.cmsItemCopyDown.Size = New System.Drawing.Size(178, 32)
        Me.cmsItemCopyDown.Text = "Copy Down"
        '
        'UninterruptiblePowerSupplyBindingSource
        '
        Me.UninterruptiblePowerSupplyBindingSource.DataSource = GetType(MDT.UninterruptiblePowerSupply)
        '
        'cddcFailModes
        '
        Me.cddcFailModes.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFailModes.Location = New System.Drawing.Point(1088, 169)
        Me.cddcFailModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFailModes.Name = "cddcFailModes"
        Me.cddcFailModes.Size = New System.Drawing.Size(140, 24)
        Me.cddcFailModes.TabIndex = 10
        Me.cddcFailModes.Tag = Nothing
        Me.cddcFailModes.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcSpecs
        '
        Me.cddcSpecs.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcSpecs.Location = New System.Drawing.Point(777, 169)
        Me.cddcSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcSpecs.Name = "cddcSpecs"
        Me.cddcSpecs.Size = New System.Drawing.Size(195, 24)
        Me.cddcSpecs.TabIndex = 9
        Me.cddcSpecs.Tag = Nothing
        Me.cddcSpecs.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcLoadSect
        '
        Me.cddcLoadSect.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcLoadSect.Location = New System.Drawing.Point(316, 169)
        Me.cddcLoadSect.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcLoadSect.Name = "cddcLoadSect"
        Me.cddcLoadSect.Size = New System.Drawing.Size(228, 24)
        Me.cddcLoadSect.TabIndex = 19
        Me.cddcLoadSect.Tag = Nothing
        Me.cddcLoadSect.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcFragCurves
        '
        Me.cddcFragCurves.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcFragCurves.Location = New System.Drawing.Point(579, 169)
        Me.cddcFragCurves.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cddcFragCurves.Name = "cddcFragCurves"
        Me.cddcFragCurves.Size = New System.Drawing.Size(132, 24)
        Me.cddcFragCurves.TabIndex = 20
        Me.cddcFragCurves.Tag = Nothing
        Me.cddcFragCurves.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'frmUPSs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 691)
        Me.Controls.Add(Me.cddcFragCurves)
        Me.Controls.Add(Me.cddcLoadSect)
        Me.Controls.Add(Me.cddcFailModes)
        Me.Controls.Add(Me.cddcSpecs)
        Me.Controls.Add(Me.gridUPSs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(48, 66, 48, 66)
        Me.Name = "frmUPSs"
        Me.Text = "Edit Uninterruptible Power Supplies"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridUPSs, 0)
        Me.Controls.SetChildIndex(Me.cddcSpecs, 0)
        Me.Controls.SetChildIndex(Me.cddcFailModes, 0)
        Me.Controls.SetChildIndex(Me.cddcLoadSect, 0)
        Me.Controls.SetChildIndex(Me.cddcFragCurves, 0)
        CType(Me.gridUPSs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsUPSs.ResumeLayout(False)
        CType(Me.UninterruptiblePowerSupplyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFailModes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcLoadSect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcFragCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents gridUPSs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents UninterruptiblePowerSupplyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcLoadSect As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cmsUPSs As ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDown As ToolStripMenuItem
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
End Class
