Public Class ucSuboptFilterChecks
    Inherits DRANONO.GUI.Controls.ucSuboptFilterChecks

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The view manager is set after InitializeComponent, once child controls exist.
    ''' </summary>
    Public Sub New(viewMgr As DRANONO.ResultViewManager)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ViewManager = viewMgr

    End Sub

End Class
