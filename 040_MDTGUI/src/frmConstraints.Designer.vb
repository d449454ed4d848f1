<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConstraints
    Inherits MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConstraints))
        Me.ucEditMGCons = New MDT.GUI.ucEditMGConstraints()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 941)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 941)
        Me.tspBottom.Size = New System.Drawing.Size(1452, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1452, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 941)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1452, 66)
        '
        'ucEditMGCons
        '
        Me.ucEditMGCons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucEditMGCons.Location = New System.Drawing.Point(0, 66)
        Me.ucEditMGCons.Margin = New System.Windows.Forms.Padding(9, 12, 9, 12)
        Me.ucEditMGCons.Microgrid = Nothing
        Me.ucEditMGCons.Name = "ucEditMGCons"
        Me.ucEditMGCons.NeedsErrorCheck = True
        Me.ucEditMGCons.Size = New System.Drawing.Size(1452, 875)
        Me.ucEditMGCons.TabIndex = 5
        '
        'frmConstraints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1452, 963)
        Me.Controls.Add(Me.ucEditMGCons)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(32, 43, 32, 43)
        Me.Name = "frmConstraints"
        Me.Text = "Edit Metrics & Goals"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ucEditMGCons, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ucEditMGCons As ucEditMGConstraints
End Class
