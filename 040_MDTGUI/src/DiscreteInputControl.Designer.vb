<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Partial Class DiscreteInputControl
  Inherits Common.Distributions.GUI.DistributionInputControl 'System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DiscreteInputControl))
    Me.gridValues = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.DiscreteEntryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    CType(Me.gridValues, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DiscreteEntryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'gridValues
    '
    Me.gridValues.AllowAddNew = True
    Me.gridValues.AllowDelete = True
    Me.gridValues.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.gridValues.AllowFiltering = True
    Me.gridValues.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.gridValues.AutoGenerateColumns = False
    Me.gridValues.ColumnInfo = resources.GetString("gridValues.ColumnInfo")
    Me.gridValues.DataSource = Me.DiscreteEntryBindingSource
    Me.gridValues.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gridValues.ExtendLastCol = True
    Me.gridValues.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
    Me.gridValues.Location = New System.Drawing.Point(0, 0)
    Me.gridValues.Name = "gridValues"
    Me.gridValues.Rows.Count = 1
    Me.gridValues.Rows.DefaultSize = 19
    Me.gridValues.Size = New System.Drawing.Size(289, 292)
    Me.gridValues.TabIndex = 0
    '
    'DiscreteEntryBindingSource
    '
    Me.DiscreteEntryBindingSource.DataSource = GetType(Global.MDT.DiscreteEntry)
    '
    'DiscreteInputControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.gridValues)
    Me.Name = "DiscreteInputControl"
    Me.Size = New System.Drawing.Size(289, 292)
    CType(Me.gridValues, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DiscreteEntryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Protected Friend WithEvents gridValues As C1.Win.C1FlexGrid.C1FlexGrid
  Protected Friend WithEvents DiscreteEntryBindingSource As System.Windows.Forms.BindingSource
End Class
