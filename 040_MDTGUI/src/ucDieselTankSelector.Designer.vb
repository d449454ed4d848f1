<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDieselTankSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDieselTankSelector))
        Me.gridTanks = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.DieselTankBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridTanks
        '
        Me.gridTanks.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTanks.AutoGenerateColumns = False
        Me.gridTanks.ColumnInfo = resources.GetString("gridTanks.ColumnInfo")
        Me.gridTanks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTanks.ExtendLastCol = True
        Me.gridTanks.Location = New System.Drawing.Point(0, 0)
        Me.gridTanks.Name = "gridTanks"
        Me.gridTanks.Rows.Count = 1
        Me.gridTanks.Rows.DefaultSize = 19
        Me.gridTanks.Size = New System.Drawing.Size(556, 311)
        Me.gridTanks.TabIndex = 0
        Me.gridTanks.Tree.Column = 2
        '
        'DieselTankBindingSource
        '
        Me.DieselTankBindingSource.DataSource = GetType(DieselTank)
        '
        'ucDieselTankSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 311)
        Me.Controls.Add(Me.gridTanks)
        Me.Name = "ucDieselTankSelector"
        CType(Me.gridTanks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DieselTankBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gridTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents DieselTankBindingSource As System.Windows.Forms.BindingSource
End Class
