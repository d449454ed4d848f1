Imports DRANONO

Public Class TMOSOSForm
    Inherits TMOForm

    Protected WithEvents mySOS As SystemOfSystems

    Public Overridable Property SystemOfSystems As SystemOfSystems
        Set(value As SystemOfSystems)
            ' Setting this does not call RemoveSOSListeners or AddSOSListeners.
            mySOS = value
        End Set
        Get
            Return mySOS
        End Get
    End Property

    Public Overridable Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        ' Returns Nothing unless overridden; callers must handle that.
        Return Nothing
    End Function

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        AddSOSListeners()
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Listeners are detached while mySOS is still set, so overrides can reach the model; it is
        ' cleared only afterwards.
        RemoveSOSListeners()
        MyBase.OnFormClosed(e)
        mySOS = Nothing
    End Sub
    Protected Overridable Sub AddSOSListeners()

    End Sub

    Protected Overridable Sub RemoveSOSListeners()

    End Sub
    Protected Sub New()
        MyBase.new()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Protected Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As Utilities)
        MyBase.new(parent, utils)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mySOS = sos

    End Sub
End Class
