<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PDFCurveInputControl
    Inherits Common.Curves.GUI.CurveInputControl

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
        Me.dcMain = New Common.Distributions.GUI.DistributionChooserControl()
        Me.SuspendLayout()
        '
        'dcMain
        '
        Me.dcMain.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'PDFCurveInputControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dcMain)
        Me.Name = "PDFCurveInputControl"
        Me.Size = New System.Drawing.Size(458, 496)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents dcMain As DistributionChooserControl
End Class
