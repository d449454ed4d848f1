<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFailureModes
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFailureModes))
    Me.gridModes = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.FailureModeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
    CType(Me.gridModes, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'gridModes
    '
    Me.gridModes.AllowAddNew = True
    Me.gridModes.AllowDelete = True
    Me.gridModes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
    Me.gridModes.AutoClipboard = True
    Me.gridModes.AutoGenerateColumns = False
    Me.gridModes.ColumnInfo = resources.GetString("gridModes.ColumnInfo")
    Me.gridModes.DataSource = Me.FailureModeBindingSource
    Me.gridModes.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridModes.ExtendLastCol = True
    Me.gridModes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.gridModes.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
    Me.gridModes.Location = New System.Drawing.Point(0, 49)
    Me.gridModes.Name = "gridModes"
    Me.gridModes.NewRowWatermark = "double-click or type to add new"
    Me.gridModes.Rows.Count = 1
    Me.gridModes.Rows.DefaultSize = 19
    Me.gridModes.Size = New System.Drawing.Size(957, 701)
    Me.gridModes.StyleInfo = resources.GetString("gridModes.StyleInfo")
    Me.gridModes.TabIndex = 4
    '
    'FailureModeBindingSource
    '
    Me.FailureModeBindingSource.DataSource = GetType(FailureMode)
    '
    'cddcDistEdit
    '
    Me.cddcDistEdit.ImagePadding = New System.Windows.Forms.Padding(0)
    Me.cddcDistEdit.Location = New System.Drawing.Point(203, 70)
    Me.cddcDistEdit.Name = "cddcDistEdit"
    Me.cddcDistEdit.Size = New System.Drawing.Size(136, 18)
    Me.cddcDistEdit.TabIndex = 5
    Me.cddcDistEdit.Tag = Nothing
    Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
    '
    'frmFailureModes
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(957, 772)
    Me.Controls.Add(Me.cddcDistEdit)
    Me.Controls.Add(Me.gridModes)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmFailureModes"
    Me.Text = "Edit Failure Modes"
    Me.Controls.SetChildIndex(Me.tspLeft, 0)
    Me.Controls.SetChildIndex(Me.tspBottom, 0)
    Me.Controls.SetChildIndex(Me.tspRight, 0)
    Me.Controls.SetChildIndex(Me.tspTop, 0)
    Me.Controls.SetChildIndex(Me.gridModes, 0)
    Me.Controls.SetChildIndex(Me.cddcDistEdit, 0)
    CType(Me.gridModes, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Protected Friend WithEvents gridModes As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents FailureModeBindingSource As System.Windows.Forms.BindingSource
  Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
End Class
