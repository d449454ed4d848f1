<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChooseReNCATGeneratorTypes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChooseReNCATGeneratorTypes))
        Me.gridGenTypes = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.gridGenTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridGenTypes
        '
        Me.gridGenTypes.ColumnInfo = resources.GetString("gridGenTypes.ColumnInfo")
        Me.gridGenTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridGenTypes.ExtendLastCol = True
        Me.gridGenTypes.Location = New System.Drawing.Point(0, 0)
        Me.gridGenTypes.Name = "gridGenTypes"
        Me.gridGenTypes.Size = New System.Drawing.Size(488, 248)
        Me.gridGenTypes.TabIndex = 0
        '
        'ucChooseReNCATGeneratorTypes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridGenTypes)
        Me.Name = "ucChooseReNCATGeneratorTypes"
        Me.Size = New System.Drawing.Size(488, 248)
        CType(Me.gridGenTypes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridGenTypes As C1.Win.C1FlexGrid.C1FlexGrid
End Class
