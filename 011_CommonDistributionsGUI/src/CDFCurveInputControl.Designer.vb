Imports Common.Curves.GUI


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CDFCurveInputControl
    Inherits CurveInputControl

    '''<inheritdoc/>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    '''<summary>The control that lets the user choose which distribution they want</summary>
    Protected Friend WithEvents dcMain As DistributionChooserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        dcMain = New DistributionChooserControl()
        SuspendLayout()
        '
        'dcMain
        '
        dcMain.Dock = DockStyle.Fill
        '
        'CDFCurveInputControl
        '
        AutoScaleDimensions = New SizeF(9.0!, 20.0!)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(dcMain)
        Name = "CDFCurveInputControl"
        Size = New Size(458, 496)
        ResumeLayout(False)

    End Sub

End Class
