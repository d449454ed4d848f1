<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucEditStartProbs
    Inherits C1.Win.C1Input.DropDownForm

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
        Me.gridProbs = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridProbs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridProbs
        '
        Me.gridProbs.AllowAddNew = True
        Me.gridProbs.AllowDelete = True
        Me.gridProbs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridProbs.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridProbs.AutoClipboard = True
        Me.gridProbs.AutoGenerateColumns = False
        Me.gridProbs.ColumnInfo = "2,1,0,0,0,95,Columns:0{Width:136;Caption:""Start Attempt"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""Probability"";Caption:""Probability"";Style:""Format:""""#0.0" &
    "0%"""";DataType:System.Double;TextAlign:GeneralCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridProbs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridProbs.ExtendLastCol = True
        Me.gridProbs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridProbs.Location = New System.Drawing.Point(0, 0)
        Me.gridProbs.Name = "gridProbs"
        Me.gridProbs.NewRowWatermark = "double-click or type to add new"
        Me.gridProbs.Rows.DefaultSize = 19
        Me.gridProbs.Size = New System.Drawing.Size(300, 300)
        Me.gridProbs.TabIndex = 0
        '
        'ucEditStartProbs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 300)
        Me.Controls.Add(Me.gridProbs)
        Me.Name = "ucEditStartProbs"
        CType(Me.gridProbs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridProbs As C1.Win.C1FlexGrid.C1FlexGrid
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucFuelTypeSelector
    Inherits C1.Win.C1Input.DropDownForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFuelTypeSelector))
        Me.gridFuelTypes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.FuelTypeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridFuelTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FuelTypeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridFuelTypes
        '
        Me.gridFuelTypes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridFuelTypes.AllowEditing = False
        Me.gridFuelTypes.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridFuelTypes.AutoGenerateColumns = False
        Me.gridFuelTypes.ColumnInfo = resources.GetString("gridFuelTypes.ColumnInfo")
        Me.gridFuelTypes.DataSource = Me.FuelTypeBindingSource
        Me.gridFuelTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFuelTypes.ExtendLastCol = True
        Me.gridFuelTypes.Location = New System.Drawing.Point(0, 0)
        Me.gridFuelTypes.Name = "gridFuelTypes"
        Me.gridFuelTypes.Rows.Count = 1
        Me.gridFuelTypes.Rows.DefaultSize = 19
        Me.gridFuelTypes.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridFuelTypes.Size = New System.Drawing.Size(572, 300)
        Me.gridFuelTypes.TabIndex = 1
        '
        'FuelTypeBindingSource
        '
        Me.FuelTypeBindingSource.AllowNew = False
        Me.FuelTypeBindingSource.DataSource = GetType(FuelType)
        '
        'ucFuelTypeSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 300)
        Me.Controls.Add(Me.gridFuelTypes)
        Me.Name = "ucFuelTypeSelector"
        Me.Text = "ucFuelTypeSelector"
        CType(Me.gridFuelTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FuelTypeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridFuelTypes As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents FuelTypeBindingSource As Global.System.Windows.Forms.BindingSource
End Class
