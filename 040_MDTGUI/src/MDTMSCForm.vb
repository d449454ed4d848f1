''' <summary>
''' Base for forms bound to one microgrid sizing capability. Subclasses attach and detach their
''' handlers in AddMSCHandlers and RemoveMSCHandlers, and this class calls them on load, on close
''' and when the capability is replaced.
''' </summary>
Public Class MDTMSCForm
    Inherits MDTSiteForm

    ''' <summary>
    ''' Microgrid sizing capability this form represents
    ''' </summary>
    Protected WithEvents myMSC As MicrogridSizingCapability

    ''' <summary>
    ''' True while the form is loaded and handlers for myMSC are attached
    ''' </summary>
    Private myHandlersActive As Boolean = False


    ''' <summary>
    ''' Microgrid sizing capability this form represents
    ''' </summary>
    Public Overridable Property MicrogridSizingCapability As MicrogridSizingCapability
        Get
            ' The setter removes handlers before swapping the field, so RemoveMSCHandlers still
            ' sees the old capability, and adds them afterwards, so AddMSCHandlers sees the new
            ' one. The value may be Nothing, so overrides must allow an empty myMSC.
            Return myMSC
        End Get
        Set(value As MicrogridSizingCapability)

            ' Remove old MSC handlers
            RemoveMSCHandlers()

            ' Set new Message
            myMSC = value

            ' Add handlers
            If myHandlersActive Then AddMSCHandlers()

        End Set
    End Property


    ''' <summary>
    ''' Handles loading the form
    ''' </summary>
    ''' <param name="e">Arguments from a Load event</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Handlers are attached here rather than in the constructors, which set myMSC directly. On
        ' close they are removed again and the field is cleared.
        MyBase.OnLoad(e)

        'Add handlers
        myHandlersActive = True
        AddMSCHandlers()

    End Sub


    ''' <summary>
    ''' Handles when the form is closed
    ''' </summary>
    ''' <param name="e">Arguments related to a FormClosed event</param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        ' Call base event
        MyBase.OnFormClosed(e)

        ' Remove handlers
        myHandlersActive = False
        RemoveMSCHandlers()

        ' Remove *ALL* references to the MSC or add a pesky memory leak
        myMSC = Nothing

    End Sub


    ''' <summary>
    ''' Adds event handlers for the active microgrid sizing capability
    ''' </summary>
    Protected Overridable Sub AddMSCHandlers()

        ' Do nothing in base


    End Sub


    ''' <summary>
    ''' Removes event handlers for the active microgrid sizing capability
    ''' </summary>
    Protected Overridable Sub RemoveMSCHandlers()

        ' Do nothing in base

    End Sub


    ''' <summary>
    ''' Creates a form for adding a microgrid sizing capability with no specified microgrid sizing capability
    ''' </summary>
    Public Sub New()

        ' Constructors without msc leave myMSC Nothing. The msc overloads pass msc?.Site, so a
        ' Nothing msc gives the base a Nothing site instead of throwing.
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = Nothing

    End Sub


    ''' <summary>
    ''' Creates a form for adding a microgrid sizing capability to the specified msc
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to view</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability)

        'Call base constructor
        MyBase.New(msc?.Site)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = msc

    End Sub


    ''' <summary>
    '''  Creates a form for adding a microgrid sizing capability to the specified site
    ''' </summary>
    ''' <param name="parent">Form owning this one</param>
    Public Sub New(ByVal parent As Form)

        'Call base constructor
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = Nothing

    End Sub


    ''' <summary>
    '''  Creates a form for adding a microgrid sizing capability to the specified site
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to view</param>
    ''' <param name="parent">Form owning this one</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form)

        'Call base constructor
        MyBase.New(msc?.Site, parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = msc

    End Sub


    ''' <summary>
    ''' Creates a form for adding a microgrid sizing capability to the specified site
    ''' </summary>
    ''' <param name="parent">Form owning this one</param>
    ''' <param name="utils">Utilities used to perform tasks on this form</param>
    Public Sub New(ByVal parent As Form, utils As SubformUtilities)

        'Call base constructor
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = Nothing

    End Sub


    ''' <summary>
    ''' Creates a form for adding a microgrid sizing capability to the specified site
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to view</param>
    ''' <param name="parent">Form owning this one</param>
    ''' <param name="utils">Utilities used to perform tasks on this form</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form, utils As SubformUtilities)

        'Call base constructor
        MyBase.New(msc?.Site, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMSC = msc

    End Sub

End Class
