<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSolutionDiagram
    Inherits DRANONO.GUI.Controls.ucViewManaged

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
        Me.currentDiagram = New MDT.GUI.ucDiagram()
        Me.SuspendLayout()
        '
        'ucdDiagram
        '
        Me.currentDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.currentDiagram.Location = New System.Drawing.Point(0, 49)
        Me.currentDiagram.Name = "ucdDiagram"
        Me.currentDiagram.Size = New System.Drawing.Size(957, 701)
        Me.currentDiagram.TabIndex = 0
        '
        'ucSolutionDiagram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.currentDiagram)
        Me.Name = "ucSolutionDiagram"
        Me.Size = New System.Drawing.Size(896, 881)
        Me.ResumeLayout(False)

    End Sub

	Protected Friend WithEvents currentDiagram As ucDiagram

End Class
