<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSolutionMissionDiagram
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
        Me.ucMissDiagram = New MDT.GUI.ucMissionDiagram()
        Me.SuspendLayout()
        '
        'ucMissDiagram
        '
        Me.ucMissDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucMissDiagram.Location = New System.Drawing.Point(0, 0)
        Me.ucMissDiagram.Margin = New System.Windows.Forms.Padding(2)
        Me.ucMissDiagram.Name = "ucMissDiagram"
        Me.ucMissDiagram.NeedsErrorCheck = True
        Me.ucMissDiagram.NeedsGraphRebuild = False
        Me.ucMissDiagram.NeedsSaveCheck = True
        Me.ucMissDiagram.NeedsTaskCheck = True
        Me.ucMissDiagram.Site = Nothing
        Me.ucMissDiagram.SiteRealization = Nothing
        Me.ucMissDiagram.Size = New System.Drawing.Size(524, 273)
        Me.ucMissDiagram.TabIndex = 0
        '
        'ucSolutionMissionDiagram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucMissDiagram)
        Me.Name = "ucSolutionMissionDiagram"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ucMissDiagram As ucMissionDiagram
End Class
