<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDrawMicrogrid
    Inherits MDTMicrogridForm


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrawMicrogrid))
        Me.ucdDiagram = New MDT.GUI.ucDiagram()
        Me.SuspendLayout()
        '
        'ucdDiagram
        '
        Me.ucdDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucdDiagram.Location = New System.Drawing.Point(0, 49)
        Me.ucdDiagram.Name = "ucdDiagram"
        Me.ucdDiagram.ShowDieselTanks = True
        Me.ucdDiagram.Size = New System.Drawing.Size(957, 701)
        Me.ucdDiagram.TabIndex = 4
        '
        'frmDrawMicrogrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.ucdDiagram)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDrawMicrogrid"
        Me.Text = "View Microgrid Diagram"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.ucdDiagram, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucdDiagram As MDT.GUI.ucDiagram


End Class
