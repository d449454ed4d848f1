' Specializes the solar-resource form for sizing work: resource data is labelled as a percentage
' of capacity, and each added solar resource gets a one-hour period before the addition is
' recorded for undo. Constructors taking a sizing capability pass only its site to the base form.
Imports Common
Imports Common.Events
Imports Common.Time
Imports Microgrid_ECSim
Imports MTAC
Public Class frmMSCSolarResources
    Inherits frmSolarResources

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ucSolarResource.DataUnitsLabel = " (% of capacity)"
    End Sub

    Private Sub mySite_AddedSolarResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of SolarResource)) Handles mySite.AddedSolarResource
        ' Handlers are detached while period and units are set, so these edits are not handled as
        ' changes to the resource, then reattached.
        RemoveSolarResourceHandlers(args.Item)
        DirectCast(args.Item, SiteDataResource).Period = 1
        DirectCast(args.Item, SiteDataResource).PeriodUnits = TimeAccumulation.Units.Hours
        AddSolarResourceHandlers(args.Item)
        Me(False, True, True, True) = True
        ' Pushing the addition's undo pack lets it be undone.
        UndoStack.Push(args.UndoPack)
    End Sub

#Region "Constructors"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal msc As MicrogridSizingCapability)
        MyBase.New(msc.Site)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form)
        MyBase.New(msc.Site, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(msc.Site, parent, utils)
        InitializeComponent()
    End Sub

#End Region

End Class
