<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucSolarResourceSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSolarResourceSelector))
        Me.gridSolarResources = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SolarResourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridSolarResources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SolarResourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSolarResources
        '
        Me.gridSolarResources.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSolarResources.AllowEditing = False
        Me.gridSolarResources.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridSolarResources.AutoGenerateColumns = False
        Me.gridSolarResources.ColumnInfo = resources.GetString("gridSolarResources.ColumnInfo")
        Me.gridSolarResources.DataSource = Me.SolarResourceBindingSource
        Me.gridSolarResources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSolarResources.ExtendLastCol = True
        Me.gridSolarResources.Location = New System.Drawing.Point(0, 0)
        Me.gridSolarResources.Name = "gridSolarResources"
        Me.gridSolarResources.Rows.Count = 1
        Me.gridSolarResources.Rows.DefaultSize = 19
        Me.gridSolarResources.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridSolarResources.Size = New System.Drawing.Size(593, 317)
        Me.gridSolarResources.TabIndex = 0
        '
        'SolarResourceBindingSource
        '
        Me.SolarResourceBindingSource.DataSource = GetType(SiteDataResource)
        '
        'ucSolarResourceSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(593, 317)
        Me.Controls.Add(Me.gridSolarResources)
        Me.Name = "ucSolarResourceSelector"
        CType(Me.gridSolarResources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SolarResourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridSolarResources As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SolarResourceBindingSource As System.Windows.Forms.BindingSource

End Class
