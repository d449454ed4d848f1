Imports C1.Win.C1Command
Public Class frmMainDock
    Inherits frmMain
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Each call brings a control to the front, and WinForms docks from back to front. This
        ' order makes the status strip claim its edge first, then the bottom, left and right
        ' panels.
        Me.ssMain.Parent.Controls.SetChildIndex(Me.ssMain, 0)

        Me.ccdBottom.Parent.Controls.SetChildIndex(Me.ccdBottom, 0)

        Me.ccdLeft.Parent.Controls.SetChildIndex(Me.ccdLeft, 0)

        Me.ccdRight.Parent.Controls.SetChildIndex(Me.ccdRight, 0)
    End Sub

    Private Sub cdt_AutoHidingChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles cdtBottom.AutoHidingChanged, cdtLeft.AutoHidingChanged, cdtRight.AutoHidingChanged
        CycleMainImage()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.


    End Sub
End Class
