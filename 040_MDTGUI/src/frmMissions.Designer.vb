<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMissions
    Inherits MDT.GUI.MDTSiteForm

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
        Me.ucMissionEdit = New MDT.GUI.ucMissionDiagram()
        Me.SuspendLayout()
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1436, 69)
        '
        'UcMissionEditor1
        '
        Me.ucMissionEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucMissionEdit.Location = New System.Drawing.Point(0, 69)
        Me.ucMissionEdit.Name = "UcMissionEditor1"
        Me.ucMissionEdit.Size = New System.Drawing.Size(1436, 1097)
        Me.ucMissionEdit.TabIndex = 4
        '
        'frmMissions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1436, 1188)
        Me.Controls.Add(Me.ucMissionEdit)
        Me.Name = "frmMissions"
        Me.Text = "Edit Missions"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ucMissionEdit, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ucMissionEdit As ucMissionDiagram

End Class
