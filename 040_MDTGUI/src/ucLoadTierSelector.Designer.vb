<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLoadTierSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLoadTierSelector))
        Me.gridTiers = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LoadTierBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridTiers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoadTierBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridTiers
        '
        Me.gridTiers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTiers.AllowEditing = False
        Me.gridTiers.AllowFiltering = True
        Me.gridTiers.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridTiers.AutoGenerateColumns = False
        Me.gridTiers.ColumnInfo = resources.GetString("gridTiers.ColumnInfo")
        Me.gridTiers.DataSource = Me.LoadTierBindingSource
        Me.gridTiers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTiers.ExtendLastCol = True
        Me.gridTiers.Location = New System.Drawing.Point(0, 0)
        Me.gridTiers.Name = "gridTiers"
        Me.gridTiers.Rows.Count = 1
        Me.gridTiers.Rows.DefaultSize = 19
        Me.gridTiers.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridTiers.Size = New System.Drawing.Size(593, 317)
        Me.gridTiers.TabIndex = 0
        '
        'LoadTierBindingSource
        '
        Me.LoadTierBindingSource.DataSource = GetType(MDT.LoadTier)
        '
        'ucLoadTierSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(593, 317)
        Me.Controls.Add(Me.gridTiers)
        Me.Name = "ucLoadTierSelector"
        CType(Me.gridTiers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoadTierBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridTiers As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LoadTierBindingSource As BindingSource
End Class
