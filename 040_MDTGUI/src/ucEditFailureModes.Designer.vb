<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditFailureModes
    Inherits C1.Win.C1Input.DropDownForm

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditFailureModes))
    Me.gridModes = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.FailureModeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.cddcDistEdit = New C1.Win.C1Input.C1DropDownControl()
    Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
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
    Me.gridModes.Location = New System.Drawing.Point(0, 0)
    Me.gridModes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.gridModes.Name = "gridModes"
    Me.gridModes.NewRowWatermark = "double-click or type to add new"
    Me.gridModes.Rows.Count = 1
    Me.gridModes.Rows.DefaultSize = 19
    Me.gridModes.Size = New System.Drawing.Size(1077, 255)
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
    Me.cddcDistEdit.Location = New System.Drawing.Point(362, 40)
    Me.cddcDistEdit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.cddcDistEdit.Name = "cddcDistEdit"
    Me.cddcDistEdit.Size = New System.Drawing.Size(204, 18)
    Me.cddcDistEdit.TabIndex = 5
    Me.cddcDistEdit.Tag = Nothing
    Me.cddcDistEdit.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
    '
    'toolTip
    '
    Me.toolTip.AutoPopDelay = 500000
    Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
    Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
    '
    'ucEditFailureModes
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1077, 255)
    Me.Controls.Add(Me.cddcDistEdit)
    Me.Controls.Add(Me.gridModes)
    Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.Name = "ucEditFailureModes"
    Me.Text = "Edit Failure Modes"
    CType(Me.gridModes, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FailureModeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cddcDistEdit, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Protected Friend WithEvents gridModes As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents FailureModeBindingSource As System.Windows.Forms.BindingSource
  Protected Friend WithEvents cddcDistEdit As C1.Win.C1Input.C1DropDownControl
  Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip

End Class
