<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPipeSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPipeSelector))
        Me.gridPipes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WaterPipeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridPipes
        '
        Me.gridPipes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridPipes.AllowEditing = False
        Me.gridPipes.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridPipes.AutoGenerateColumns = False
        Me.gridPipes.ColumnInfo = resources.GetString("gridPipes.ColumnInfo")
        Me.gridPipes.DataSource = Me.WaterPipeBindingSource
        Me.gridPipes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPipes.ExtendLastCol = True
        Me.gridPipes.Location = New System.Drawing.Point(0, 0)
        Me.gridPipes.Name = "gridPipes"
        Me.gridPipes.Rows.Count = 1
        Me.gridPipes.Rows.DefaultSize = 19
        Me.gridPipes.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridPipes.Size = New System.Drawing.Size(662, 297)
        Me.gridPipes.TabIndex = 1
        '
        'WaterPipeBindingSource
        '
        Me.WaterPipeBindingSource.DataSource = GetType(MDT.WaterPipe)
        '
        'ucPipeSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(662, 297)
        Me.Controls.Add(Me.gridPipes)
        Me.Name = "ucPipeSelector"
        CType(Me.gridPipes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WaterPipeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridPipes As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents WaterPipeBindingSource As BindingSource
End Class
