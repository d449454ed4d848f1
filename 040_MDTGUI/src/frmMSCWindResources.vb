Imports Common.Events.UtilFuncs
Imports Common.Time
Imports Common.Undoing

''' <summary>
''' Wind resource editor for a microgrid sizing capability. Only the capability's site is passed to
''' the base form; the capability itself is not kept here.
''' </summary>
Public Class frmMSCWindResources
    Inherits frmWindResources


    ''' <summary>
    ''' Handles loading this form
    ''' </summary>
    ''' <param name="e">Arguments from a Load event</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The kW suffix is set after the base load has run, so it overrides any label set during
        ' it.
        MyBase.OnLoad(e)


        'Set labels on controls
        ucWindResource.DataUnitsLabel = " (kW)"

    End Sub


    ''' <summary>
    ''' Handles when a wind resource is added to this microgrid
    ''' </summary>
    ''' <param name="sender">component where a resource was added</param>
    ''' <param name="args">Arguments related to the added resource</param>
    Private Sub mySite_AddedWindResource(sender As Site, args As Common.Events.ModifiedListWithUndoEventArgs(Of WindResource)) Handles mySite.AddedWindResource

        'Remove old handlers
        RemoveWindResourceHandlers(args.Item)

        '36108
        'Adjust default period for new wind resources to whole record
        CType(args.Item, SiteDataResource).Period = 1
        ' The per-resource handlers are detached around these two assignments, so setting the
        ' whole-record period does not reach them.
        CType(args.Item, SiteDataResource).PeriodUnits = TimeAccumulation.Units.Years

        'Add new handlers
        AddWindResourceHandlers(args.Item)

        'Toggle results ref and record undo pack
        Me(False, True, True, True) = True
        ' Only the pack carried by the add event is pushed, so the default period set above is not
        ' a separate undo step.
        UndoStack.Push(args.UndoPack)

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to add resources to</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability)

        ' msc.Site is read without a null check, so msc must not be Nothing in this and the other
        ' msc overloads.
        MyBase.New(msc.Site)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    ''' <param name="parent">Form owning this one</param>
    Public Sub New(ByVal parent As Form)

        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to add resources to</param>
    ''' <param name="parent">Form owning this one</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form)

        MyBase.New(msc.Site, parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    ''' <param name="parent">Form owning this one</param>
    ''' <param name="utils">Utilities used to perform tasks on this form</param>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)

        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Creates a form for adding wind resources to a microgrid sizing capability
    ''' </summary>
    ''' <param name="msc">Microgrid sizing capability to add resources to</param>
    ''' <param name="parent">Form owning this one</param>
    ''' <param name="utils">Utilities used to perform tasks on this form</param>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form, ByVal utils As SubformUtilities)

        MyBase.New(msc.Site, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
