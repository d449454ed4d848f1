<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditGenPerfVals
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
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucEditGenPerfVals))
    Me.gridPerfVals = New C1.Win.C1FlexGrid.C1FlexGrid
    Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
    CType(Me.gridPerfVals, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'gridPerfVals
    '
    Me.gridPerfVals.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
    Me.gridPerfVals.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.gridPerfVals.AutoClipboard = True
    Me.gridPerfVals.AutoGenerateColumns = False
    Me.gridPerfVals.ColumnInfo = resources.GetString("gridPerfVals.ColumnInfo")
    Me.gridPerfVals.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridPerfVals.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
    Me.gridPerfVals.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
    Me.gridPerfVals.Location = New System.Drawing.Point(0, 0)
    Me.gridPerfVals.Name = "gridPerfVals"
    Me.gridPerfVals.Rows.Count = 3
    Me.gridPerfVals.Rows.DefaultSize = 19
    Me.gridPerfVals.Size = New System.Drawing.Size(562, 85)
    Me.gridPerfVals.StyleInfo = resources.GetString("gridPerfVals.StyleInfo")
    Me.gridPerfVals.TabIndex = 0
    '
    'toolTip
    '
    Me.toolTip.AutoPopDelay = 500000
    Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
    '
    'ucEditGenPerfVals
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(562, 85)
    Me.Controls.Add(Me.gridPerfVals)
    Me.Name = "ucEditGenPerfVals"
    CType(Me.gridPerfVals, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Protected Friend WithEvents gridPerfVals As C1.Win.C1FlexGrid.C1FlexGrid
  Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
End Class
