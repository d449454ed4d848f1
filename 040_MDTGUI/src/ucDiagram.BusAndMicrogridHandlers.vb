' Keeps the diagram control subscribed to change events from the microgrid model it shows, and
' unsubscribes it again. AddMicrogridHandlers walks the microgrid held in myMicrogrid: busses,
' nodes, lines, switches, transformers, thermal loads, tanks, design options and node groups. Each
' bus then hands off to AddBusHandlers, which attaches the bus's own add/remove events and then
' walks its child equipment. Every Add routine has a Remove twin that visits the same collections
' with the matching handler. Both twins read myMicrogrid, so the Remove pass must run while that
' field still refers to the microgrid that was subscribed. OnEntityPropertyChanged refreshes the
' selection view when the single selected diagram object changes.
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports Common.Windows
Imports C1.Win.C1FlexGrid.CellStyleEnum
Imports Common
Imports Common.Events
Imports Common.Collections
Imports Common.Events.UtilFuncs
Imports Common.Threading
Imports Common.Exceptions
Imports System.ComponentModel.DataAnnotations
Imports TMO_AC.Entities
Imports TMO_AC.Entities.Validation
Imports Databinding
Imports Common.Serialization
Imports MDT_AC
Imports Common.Units
Imports Northwoods.Go
Imports C1.Win.C1Chart
Imports C1.Win.C1Input
Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "GoView Handlers"

#Region "Monitoring"

#Region "Entity Property Changed"
    ''' <summary>
    ''' Attaches a bus's node-level handlers, its collection add/remove events and then the handlers
    ''' of each child already on it. Calling this twice for one bus without RemoveBusHandlers in
    ''' between subscribes every handler twice, because .NET events keep duplicate delegates.
    ''' </summary>
    Protected Overridable Sub AddBusHandlers(ByVal bus As Bus)
        AddNodeHandlers(bus)

        ' Most child kinds share the generic OnAddedItem/OnRemovedItem handlers, typed by owner
        ' and item. Diesel, propane and natural gas generators instead use dedicated OnBus...
        ' handlers. Any new event added here needs an identical RemoveHandler line in
        ' RemoveBusHandlers.
        AddHandler bus.AddedLoadSection, AddressOf OnAddedItem(Of Bus, ILoadSection)
        AddHandler bus.RemovedLoadSection, AddressOf OnRemovedItem(Of Bus, ILoadSection)
        AddHandler bus.AddedDieselGenerator, AddressOf OnBusAddedDieselGenerator
        AddHandler bus.RemovedDieselGenerator, AddressOf OnBusRemovedDieselGenerator
        AddHandler bus.AddedPropaneGenerator, AddressOf OnBusAddedPropaneGenerator
        AddHandler bus.RemovedPropaneGenerator, AddressOf OnBusRemovedPropaneGenerator
        AddHandler bus.AddedNaturalGasGenerator, AddressOf OnBusAddedNaturalGasGenerator
        AddHandler bus.RemovedNaturalGasGenerator, AddressOf OnBusRemovedNaturalGasGenerator
        AddHandler bus.AddedSolarGenerator, AddressOf OnAddedItem(Of Bus, SolarGenerator)
        AddHandler bus.RemovedSolarGenerator, AddressOf OnRemovedItem(Of Bus, SolarGenerator)
        AddHandler bus.AddedWindGenerator, AddressOf OnAddedItem(Of Bus, WindGenerator)
        AddHandler bus.RemovedWindGenerator, AddressOf OnRemovedItem(Of Bus, WindGenerator)
        AddHandler bus.AddedHydroGenerator, AddressOf OnAddedItem(Of Bus, HydroGenerator)
        AddHandler bus.RemovedHydroGenerator, AddressOf OnRemovedItem(Of Bus, HydroGenerator)
        AddHandler bus.AddedBattery, AddressOf OnAddedItem(Of Bus, Battery)
        AddHandler bus.RemovedBattery, AddressOf OnRemovedItem(Of Bus, Battery)
        AddHandler bus.AddedInverter, AddressOf OnAddedItem(Of Bus, Inverter)
        AddHandler bus.RemovedInverter, AddressOf OnRemovedItem(Of Bus, Inverter)
        AddHandler bus.AddedUninterruptiblePowerSupply, AddressOf OnAddedItem(Of Bus, UninterruptiblePowerSupply)
        AddHandler bus.RemovedUninterruptiblePowerSupply, AddressOf OnRemovedItem(Of Bus, UninterruptiblePowerSupply)

        ' Children present before subscription are hooked here, since the Added events above only
        ' fire for later additions. Load sections and the three fuel generator kinds get
        ' type-specific handler sets. Solar, wind, hydro, batteries, inverters and UPS units get
        ' only the node handlers.
        Common.Threading.UtilFuncs.ExecuteForEach(bus.LoadSections, Sub(n As ILoadSection) AddLoadSectionHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.DieselGenerators, Sub(n As DieselGenerator) AddDieselGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.PropaneGenerators, Sub(n As PropaneGenerator) AddPropaneGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.NaturalGasGenerators, Sub(n As NaturalGasGenerator) AddNaturalGasGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.SolarGenerators, Sub(n As SolarGenerator) AddNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.WindGenerators, Sub(n As WindGenerator) AddNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.HydroGenerators, Sub(n As HydroGenerator) AddNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.Batteries, Sub(n As Battery) AddNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.Inverters, Sub(n As Inverter) AddNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.UninterruptiblePowerSupplies, Sub(n As UninterruptiblePowerSupply) AddNodeHandlers(n), 500)
    End Sub

    ''' <summary>
    ''' Mirror of AddBusHandlers. AddressOf on the same method of the same instance yields an equal
    ''' delegate, so each RemoveHandler detaches what AddBusHandlers attached. A pair missing from
    ''' this list leaves the control subscribed to that bus event.
    ''' </summary>
    Protected Overridable Sub RemoveBusHandlers(ByVal bus As Bus)
        RemoveNodeHandlers(bus)
        RemoveHandler bus.AddedLoadSection, AddressOf OnAddedItem(Of Bus, ILoadSection)
        RemoveHandler bus.RemovedLoadSection, AddressOf OnRemovedItem(Of Bus, ILoadSection)
        RemoveHandler bus.AddedDieselGenerator, AddressOf OnBusAddedDieselGenerator
        RemoveHandler bus.RemovedDieselGenerator, AddressOf OnBusRemovedDieselGenerator
        RemoveHandler bus.AddedPropaneGenerator, AddressOf OnBusAddedPropaneGenerator
        RemoveHandler bus.RemovedPropaneGenerator, AddressOf OnBusRemovedPropaneGenerator
        RemoveHandler bus.AddedNaturalGasGenerator, AddressOf OnBusAddedNaturalGasGenerator
        RemoveHandler bus.RemovedNaturalGasGenerator, AddressOf OnBusRemovedNaturalGasGenerator
        RemoveHandler bus.AddedSolarGenerator, AddressOf OnAddedItem(Of Bus, SolarGenerator)
        RemoveHandler bus.RemovedSolarGenerator, AddressOf OnRemovedItem(Of Bus, SolarGenerator)
        RemoveHandler bus.AddedWindGenerator, AddressOf OnAddedItem(Of Bus, WindGenerator)
        RemoveHandler bus.RemovedWindGenerator, AddressOf OnRemovedItem(Of Bus, WindGenerator)
        RemoveHandler bus.AddedHydroGenerator, AddressOf OnAddedItem(Of Bus, HydroGenerator)
        RemoveHandler bus.RemovedHydroGenerator, AddressOf OnRemovedItem(Of Bus, HydroGenerator)
        RemoveHandler bus.AddedBattery, AddressOf OnAddedItem(Of Bus, Battery)
        RemoveHandler bus.RemovedBattery, AddressOf OnRemovedItem(Of Bus, Battery)
        RemoveHandler bus.AddedInverter, AddressOf OnAddedItem(Of Bus, Inverter)
        RemoveHandler bus.RemovedInverter, AddressOf OnRemovedItem(Of Bus, Inverter)
        RemoveHandler bus.AddedUninterruptiblePowerSupply, AddressOf OnAddedItem(Of Bus, UninterruptiblePowerSupply)
        RemoveHandler bus.RemovedUninterruptiblePowerSupply, AddressOf OnRemovedItem(Of Bus, UninterruptiblePowerSupply)

        Common.Threading.UtilFuncs.ExecuteForEach(bus.LoadSections, Sub(n As ILoadSection) RemoveLoadSectionHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.DieselGenerators, Sub(n As DieselGenerator) RemoveDieselGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.PropaneGenerators, Sub(n As PropaneGenerator) RemovePropaneGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.NaturalGasGenerators, Sub(n As NaturalGasGenerator) RemoveNaturalGasGeneratorHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.SolarGenerators, Sub(n As SolarGenerator) RemoveNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.WindGenerators, Sub(n As WindGenerator) RemoveNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.HydroGenerators, Sub(n As HydroGenerator) RemoveNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.Batteries, Sub(n As Battery) RemoveNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.Inverters, Sub(n As Inverter) RemoveNodeHandlers(n), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(bus.UninterruptiblePowerSupplies, Sub(n As UninterruptiblePowerSupply) RemoveNodeHandlers(n), 500)
    End Sub

    ''' <summary>
    ''' Hooks only the child equipment of a bus realization, using plain loops. The realization
    ''' object itself gets no handlers. Unlike AddBusHandlers, load sections here receive
    ''' AddNodeHandlers rather than AddLoadSectionHandlers.
    ''' </summary>
    Protected Overridable Sub AddBusRealizationHandlers(ByVal br As BusRealization)
        For Each n As ILoadSection In br.LoadSections
            AddNodeHandlers(n)
        Next
        For Each n As DieselGenerator In br.DieselGenerators
            AddDieselGeneratorHandlers(n)
        Next
        For Each n As PropaneGenerator In br.PropaneGenerators
            AddPropaneGeneratorHandlers(n)
        Next
        For Each n As NaturalGasGenerator In br.NaturalGasGenerators
            AddNaturalGasGeneratorHandlers(n)
        Next
        For Each n As SolarGenerator In br.SolarGenerators
            AddNodeHandlers(n)
        Next
        For Each n As WindGenerator In br.WindGenerators
            AddNodeHandlers(n)
        Next
        For Each n As HydroGenerator In br.HydroGenerators
            AddNodeHandlers(n)
        Next
        For Each n As Battery In br.Batteries
            AddNodeHandlers(n)
        Next
        For Each n As Inverter In br.Inverters
            AddNodeHandlers(n)
        Next
        For Each n As UninterruptiblePowerSupply In br.UninterruptiblePowerSupplies
            AddNodeHandlers(n)
        Next
    End Sub

    ''' <summary>
    ''' Undoes AddBusRealizationHandlers collection by collection, with the same per-type pairing,
    ''' including RemoveNodeHandlers for load sections.
    ''' </summary>
    Protected Overridable Sub RemoveBusRealizationHandlers(ByVal br As BusRealization)
        For Each n As ILoadSection In br.LoadSections
            RemoveNodeHandlers(n)
        Next
        For Each n As DieselGenerator In br.DieselGenerators
            RemoveDieselGeneratorHandlers(n)
        Next
        For Each n As PropaneGenerator In br.PropaneGenerators
            RemovePropaneGeneratorHandlers(n)
        Next
        For Each n As NaturalGasGenerator In br.NaturalGasGenerators
            RemoveNaturalGasGeneratorHandlers(n)
        Next
        For Each n As SolarGenerator In br.SolarGenerators
            RemoveNodeHandlers(n)
        Next
        For Each n As WindGenerator In br.WindGenerators
            RemoveNodeHandlers(n)
        Next
        For Each n As HydroGenerator In br.HydroGenerators
            RemoveNodeHandlers(n)
        Next
        For Each n As Battery In br.Batteries
            RemoveNodeHandlers(n)
        Next
        For Each n As Inverter In br.Inverters
            RemoveNodeHandlers(n)
        Next
        For Each n As UninterruptiblePowerSupply In br.UninterruptiblePowerSupplies
            RemoveNodeHandlers(n)
        Next
    End Sub

    ''' <summary>
    ''' Re-runs the selection-finished logic when the entity that raised PropertyChanged is the one
    ''' object selected in the diagram, so views built from that selection reflect the new value.
    ''' </summary>
    Protected Overridable Sub OnEntityPropertyChanged(sender As Object, args As System.ComponentModel.PropertyChangedEventArgs)
        Dim c As GoSelection = gvDiagram.Selection
        ' The refresh happens only for a single selection whose user object is the sender itself.
        ' If two parts are selected (Count = 2), or one part for a different entity is selected,
        ' the change is ignored here.
        If c.Count = 1 AndAlso GetUserObject(c.First) Is sender Then
            gvDiagram_SelectionFinished(gvDiagram, EventArgs.Empty)
        End If
    End Sub
#End Region
#End Region

#End Region

    ''' <summary>
    ''' Subscribes the whole microgrid. It does nothing when no microgrid is loaded, so it is
    ''' harmless to call before one is assigned.
    ''' </summary>
    Protected Sub AddMicrogridHandlers()
        If myMicrogrid Is Nothing Then Exit Sub
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Busses, Sub(b As Bus) AddBusHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Nodes, Sub(b As Node) AddNodeHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Lines, Sub(b As Line) AddLineHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Switches, Sub(b As Switch) AddNodeHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Transformers, Sub(b As Transformer) AddNodeHandlers(b), 500)
        ' Thermal loads and diesel and propane tanks are walked with ordinary loops rather than
        ' ExecuteForEach, and only get the generic node handlers.
        For Each n In myMicrogrid.ThermalLoads
            AddNodeHandlers(n)
        Next
        For Each n In myMicrogrid.DieselTanks
            AddNodeHandlers(n)
        Next
        For Each n In myMicrogrid.PropaneTanks
            AddNodeHandlers(n)
        Next
        ' Design options have their own handler set. Node groups subscribe their affiliated-value
        ' events with this control passed as the second argument. RemoveMicrogridHandlers passes
        ' Me as well, so both sides refer to the same control.
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.DesignOptions, Sub(dopt As MicrogridDesignOption) AddMicrogridDesignOptionHandlers(dopt), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.NodeGroups, Sub(ng As MicrogridNodeGroup) AddAllAffiliatedValueEvents(ng, Me), 500)

        ' Dependency handlers for the microgrid are attached last, after every element collection
        ' has been walked.
        AddAllDependencyHandlers(myMicrogrid)
    End Sub

    ''' <summary>
    ''' Mirror of AddMicrogridHandlers over the same collections, with each Add routine replaced by
    ''' its Remove twin.
    ''' </summary>
    Protected Sub RemoveMicrogridHandlers()
        ' Returns at once if no microgrid is loaded. A microgrid that was replaced in myMicrogrid
        ' before this call is not reached here and keeps its handlers.
        If myMicrogrid Is Nothing Then Exit Sub
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Busses, Sub(b As Bus) RemoveBusHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Nodes, Sub(b As Node) RemoveNodeHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Lines, Sub(b As Line) RemoveLineHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Switches, Sub(b As Switch) RemoveNodeHandlers(b), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Transformers, Sub(b As Transformer) RemoveNodeHandlers(b), 500)

        For Each n In myMicrogrid.ThermalLoads
            RemoveNodeHandlers(n)
        Next
        For Each n In myMicrogrid.DieselTanks
            RemoveNodeHandlers(n)
        Next
        For Each n In myMicrogrid.PropaneTanks
            RemoveNodeHandlers(n)
        Next
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.DesignOptions, Sub(dopt As MicrogridDesignOption) RemoveMicrogridDesignOptionHandlers(dopt), 500)
        Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.NodeGroups, Sub(ng As MicrogridNodeGroup) RemoveAllAffiliatedValueEvents(ng, Me), 500)

        ' Dependency handlers are removed last, matching the order in which AddMicrogridHandlers
        ' attached them.
        RemoveAllDependencyHandlers(myMicrogrid)
    End Sub

End Class
