<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLoadSectionSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLoadSectionSelector))
        Me.gridLoadSects = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LoadSectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoadSectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridLoadSects
        '
        Me.gridLoadSects.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridLoadSects.AllowEditing = False
        Me.gridLoadSects.AllowFiltering = True
        Me.gridLoadSects.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridLoadSects.AutoGenerateColumns = False
        Me.gridLoadSects.ColumnInfo = resources.GetString("gridLoadSects.ColumnInfo")
        Me.gridLoadSects.DataSource = Me.LoadSectionBindingSource
        Me.gridLoadSects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridLoadSects.ExtendLastCol = True
        Me.gridLoadSects.Location = New System.Drawing.Point(0, 0)
        Me.gridLoadSects.Name = "gridLoadSects"
        Me.gridLoadSects.Rows.Count = 1
        Me.gridLoadSects.Rows.DefaultSize = 19
        Me.gridLoadSects.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridLoadSects.Size = New System.Drawing.Size(618, 317)
        Me.gridLoadSects.TabIndex = 0
        '
        'ucLoadSectionSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(618, 317)
        Me.Controls.Add(Me.gridLoadSects)
        Me.Name = "ucLoadSectionSelector"
        CType(Me.gridLoadSects, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoadSectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridLoadSects As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LoadSectionBindingSource As BindingSource
End Class
