Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucResponseViewPlot
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'UserControl overrides dispose to clean up the component list.
    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New Container()
        AutoScaleMode = Windows.Forms.AutoScaleMode.Inherit
    End Sub
End Class
