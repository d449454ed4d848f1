' A docked variant of frmSubForm that, after the base load, reorders its status bar and three dock
' panels within their parents' z-order.
Imports C1.Win.C1Command

Public Class frmSubFormDock
    Inherits frmSubForm

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Each SetChildIndex(…, 0) moves a control to the front. In a shared parent, ccdRight ends
        ' frontmost and ssMain furthest back, which sets the order docking claims the edges.
        ssMain.Parent.Controls.SetChildIndex(ssMain, 0)
        ccdBottom.Parent.Controls.SetChildIndex(ccdBottom, 0)
        ccdLeft.Parent.Controls.SetChildIndex(ccdLeft, 0)
        ccdRight.Parent.Controls.SetChildIndex(ccdRight, 0)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(uStack As Undoing.UndoStack)
        MyBase.New(uStack)
        InitializeComponent()
    End Sub

    Public Sub New(prntFrm As Form, uStack As Undoing.UndoStack)
        MyBase.New(prntFrm, uStack)
        InitializeComponent()
    End Sub
End Class
