Imports MDT.Identified
Imports C1.Win

Public Class MDTBusForm
    Inherits MDTMicrogridForm


    ''' <summary>
    ''' Reference to the bus being displayed.
    ''' </summary>
    Protected WithEvents myBus As Bus
    Private myHandlersAttached As Boolean

    ''' <summary>
    ''' Bus property. When a new bus is assigned, the event handlers for the old bus are
    ''' removed and event handlers for the new bus are added.
    ''' </summary>
    ''' <returns>The bus being displayed</returns>
    Public Overridable Property Bus As Bus
        Get
            Return myBus
        End Get
        Set(value As Bus)
            ' Handlers must come off while myBus still refers to the old bus, so the old bus stops
            ' notifying this form before the field is replaced. Before the form loads, OnLoad attaches.
            If myHandlersAttached Then RemoveBusHandlers()
            myBus = value
            If myHandlersAttached Then AddBusHandlers()
        End Set
    End Property

    ''' <summary>
    ''' Add event handlers for the bus.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Constructors set myBus directly, without hooking its events, so handlers are first
        ' attached here when the window loads.
        AddBusHandlers()
        myHandlersAttached = True
    End Sub

    ''' <summary>
    ''' Remove event handlers.
    ''' 
    ''' Overriding this method is the best way to reliably do something when 
    ''' the user closes a subform.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        RemoveBusHandlers()
        myHandlersAttached = False
        ' Clearing the WithEvents field also detaches any Handles-clause handlers from the closed
        ' form.
        myBus = Nothing
    End Sub

    ''' <summary>
    ''' Add bus event handlers. 
    ''' 
    ''' To ensure that all handlers are always added, this method must be overridden 
    ''' in derived classes that handle additional events. Also desirable: save the
    ''' handler as a private member variable so that it can be removed.
    ''' </summary>
    Protected Overridable Sub AddBusHandlers()
    End Sub

    ''' <summary>
    ''' Remove bus event handlers.
    ''' 
    ''' To ensure that all handlers are always removed, this method must be overridden
    ''' in derived classes that handle additional events. Also, it is important
    ''' that no event is missed, e.g. when a bus is deleted.
    ''' </summary>
    Protected Overridable Sub RemoveBusHandlers()
    End Sub

    Public Sub New()
        MyBase.new()
        InitializeComponent()
        myBus = Nothing
    End Sub

    Public Sub New(b As Bus)
        ' A null bus passes a null microgrid to the base instead of throwing.
        MyBase.new(b?.Microgrid)
        InitializeComponent()
        ' Assigned to the field, not the Bus property, so handlers wait until OnLoad.
        myBus = b
    End Sub

    Public Sub New(parent As Form)
        MyBase.new(parent)
        InitializeComponent()
        myBus = Nothing
    End Sub

    Public Sub New(b As Bus, parent As Form)
        MyBase.new(b?.Microgrid, parent)
        InitializeComponent()
        myBus = b
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.new(parent, utils)
        InitializeComponent()
        myBus = Nothing
    End Sub

    Public Sub New(b As Bus, parent As Form, utils As SubformUtilities)
        MyBase.new(b?.Microgrid, parent, utils)
        InitializeComponent()
        myBus = b
    End Sub

End Class
