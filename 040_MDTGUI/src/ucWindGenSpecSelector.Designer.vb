<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucWindGenSpecSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucWindGenSpecSelector))
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.WindGeneratorSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WindGeneratorSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSpecs.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.gridSpecs.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.DataSource = Me.WindGeneratorSpecBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridSpecs.Location = New System.Drawing.Point(0, 0)
        Me.gridSpecs.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.Rows.Count = 2
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.Rows.Fixed = 2
        Me.gridSpecs.ShowCellLabels = True
        Me.gridSpecs.Size = New System.Drawing.Size(825, 385)
        Me.gridSpecs.TabIndex = 1
        '
        'WindGeneratorSpecBindingSource
        '
        Me.WindGeneratorSpecBindingSource.DataSource = GetType(MDT.WindGeneratorSpec)
        '
        'ucWindGenSpecSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(825, 385)
        Me.Controls.Add(Me.gridSpecs)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucWindGenSpecSelector"
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WindGeneratorSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents WindGeneratorSpecBindingSource As BindingSource
End Class
