<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChooseReNCATSolution
    Inherits System.Windows.Forms.UserControl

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
        Me.gridSols = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridSols, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridSols
        '
        Me.gridSols.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSols.ExtendLastCol = True
        Me.gridSols.Location = New System.Drawing.Point(0, 0)
        Me.gridSols.Name = "gridSols"
        Me.gridSols.Rows.Count = 1
        Me.gridSols.Rows.Fixed = 0
        Me.gridSols.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridSols.Size = New System.Drawing.Size(289, 263)
        Me.gridSols.TabIndex = 0
        '
        'ucChooseReNCATSolution
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridSols)
        Me.Name = "ucChooseReNCATSolution"
        Me.Size = New System.Drawing.Size(289, 263)
        CType(Me.gridSols, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridSols As C1.Win.C1FlexGrid.C1FlexGrid

End Class
