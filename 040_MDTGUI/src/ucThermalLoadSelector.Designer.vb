<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucThermalLoadSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucThermalLoadSelector))
        Me.gridThermalLoads = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ThermalLoadBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridThermalLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ThermalLoadBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridThermalLoads
        '
        Me.gridThermalLoads.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridThermalLoads.AllowEditing = False
        Me.gridThermalLoads.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridThermalLoads.AutoGenerateColumns = False
        Me.gridThermalLoads.ColumnInfo = resources.GetString("gridThermalLoads.ColumnInfo")
        Me.gridThermalLoads.DataSource = Me.ThermalLoadBindingSource
        Me.gridThermalLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridThermalLoads.ExtendLastCol = True
        Me.gridThermalLoads.Location = New System.Drawing.Point(0, 0)
        Me.gridThermalLoads.Name = "gridThermalLoads"
        Me.gridThermalLoads.Rows.Count = 1
        Me.gridThermalLoads.Rows.DefaultSize = 19
        Me.gridThermalLoads.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridThermalLoads.Size = New System.Drawing.Size(580, 324)
        Me.gridThermalLoads.TabIndex = 1
        '
        'ThermalLoadBindingSource
        '
        Me.ThermalLoadBindingSource.DataSource = GetType(ThermalLoad)
        '
        'ucThermalLoadSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 324)
        Me.Controls.Add(Me.gridThermalLoads)
        Me.Name = "ucThermalLoadSelector"
        CType(Me.gridThermalLoads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ThermalLoadBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridThermalLoads As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ThermalLoadBindingSource As System.Windows.Forms.BindingSource
End Class
