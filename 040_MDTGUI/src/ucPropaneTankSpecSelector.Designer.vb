<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPropaneTankSpecSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPropaneTankSpecSelector))
        Me.gridSpecs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PropaneTankSpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropaneTankSpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSpecs
        '
        Me.gridSpecs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridSpecs.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.gridSpecs.AutoGenerateColumns = False
        Me.gridSpecs.ColumnInfo = resources.GetString("gridSpecs.ColumnInfo")
        Me.gridSpecs.DataSource = Me.PropaneTankSpecBindingSource
        Me.gridSpecs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSpecs.ExtendLastCol = True
        Me.gridSpecs.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridSpecs.Location = New System.Drawing.Point(0, 0)
        Me.gridSpecs.Name = "gridSpecs"
        Me.gridSpecs.Rows.Count = 1
        Me.gridSpecs.Rows.DefaultSize = 19
        Me.gridSpecs.ShowCellLabels = True
        Me.gridSpecs.Size = New System.Drawing.Size(553, 322)
        Me.gridSpecs.TabIndex = 1
        '
        'PropaneTankSpecBindingSource
        '
        Me.PropaneTankSpecBindingSource.DataSource = GetType(PropaneTankSpec)
        '
        'ucPropaneTankSpecSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 322)
        Me.Controls.Add(Me.gridSpecs)
        Me.Name = "ucPropaneTankSpecSelector"
        CType(Me.gridSpecs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropaneTankSpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents gridSpecs As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PropaneTankSpecBindingSource As System.Windows.Forms.BindingSource
End Class
