' Builds and caches bus design option realizations, collects unresolved specifications, and keeps
' the component lists consistent through list events. Each component list raises three kinds of
' events that are handled here. Adding events reject an item whose StringID is already in the same
' list. Added events subscribe to the item's specification and StringID events and report a
' structure change. Removed events detach those subscriptions, report the change, and then call
' the item's OnDeleted with the undo pack. Realizations are memoised in _realCache by their index
' list until InvalidatePreviousRealizations clears it.
Option Compare Binary
Option Strict On
Option Explicit On
Imports MDT.ProgressCalculator

Imports Common
Imports Common.Databinding
Imports Common.Reflection.ReflectionTools
Imports p3f = Common.Tuples.Flatten3.Of(Of String)

Imports rSpecDicts = Common.Collections.Dictionary(Of Common.Tuples.Tuple(Of String, String, String), System.Guid)
Imports Common.DataManagement
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Undoing
Imports Common.Serialization

Partial Public Class BusDesignOption
    Inherits BusEntity

    ' Dictionary for better efficiency at run time in RealizeAll and other running code.


    Public Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing) As IReadOnlyList(Of UnresolvedSpecInfo)
        ' When the caller passes a list, results are appended to it, so several sources can
        ' accumulate into one list; the initial capacity of 24 only applies to a list made here.
        If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)

        ' The nine component collections are scanned, but load sections are not, so unresolved
        ' specifications on load sections are not reported by this call.
        UtilFuncs.GatherUnresolvedSpecifications(specList,
            myDGens, myNGGens, mySGens, myWGens, myHGens, myBats, myInverters, myUPSs, myPGens)

        ' The bus contributes only when it is set and still belongs to the microgrid's bus
        ' collection. A bus that has been detached from the microgrid is skipped even if it is
        ' still referenced here.
        If (Not Bus Is Nothing) AndAlso myMicrogrid.Busses.Contains(Bus) Then Bus.GatherUnresolvedSpecifications(specList)

        ' The returned object is the same list that was filled, so a caller who supplied specList
        ' receives its own instance back.
        Return specList
    End Function

    ''' <summary>
    ''' Produces the realization for a choice of component indices, either from the cache or by
    ''' building one from each component list in turn.
    ''' </summary>
    Protected Friend Function MakeRealization(ByVal indices As IList(Of Integer), ByVal name As String) As BusDesignOptionRealization
        Dim rslt As BusDesignOptionRealization = Nothing

        ' A cache hit returns the earlier realization as is, so the name argument is ignored and
        ' the cached result keeps the name given when it was first built.
        If _realCache.TryGetValue(indices, rslt) Then Return rslt
        ' numPieces starts at zero, and the same local is passed to every load call below.
        Dim numPieces As Integer = 0

        ' The realization starts from the fixed parts, and the selected components are then added
        ' to it by type.
        rslt = New BusDesignOptionRealization(Me, Me.FixedParts, name)

        ' Each call receives the same indices list and numPieces in this fixed order, from diesel
        ' through to UPS, and hands each chosen item to the matching Add method on rslt. A new
        ' component type would need its own call here.
        LoadRealizationElements(Of DieselGeneratorSpec, DieselGenerator)(myDGens, indices, numPieces, AddressOf rslt.AddDieselGenerator)
        LoadRealizationElements(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(myNGGens, indices, numPieces, AddressOf rslt.AddNaturalGasGenerator)
        LoadRealizationElements(Of PropaneGeneratorSpec, PropaneGenerator)(myPGens, indices, numPieces, AddressOf rslt.AddPropaneGenerator)
        LoadRealizationElements(Of WindGeneratorSpec, WindGenerator)(myWGens, indices, numPieces, AddressOf rslt.AddWindGenerator)
        LoadRealizationElements(Of HydroGeneratorSpec, HydroGenerator)(myHGens, indices, numPieces, AddressOf rslt.AddHydroGenerator)
        LoadRealizationElements(Of SolarGeneratorSpec, SolarGenerator)(mySGens, indices, numPieces, AddressOf rslt.AddSolarGenerator)
        LoadRealizationElements(Of BatterySpec, Battery)(myBats, indices, numPieces, AddressOf rslt.AddBattery)
        LoadRealizationElements(Of InverterSpec, Inverter)(myInverters, indices, numPieces, AddressOf rslt.AddInverter)
        LoadRealizationElements(Of UPSSpec, UninterruptiblePowerSupply)(myUPSs, indices, numPieces, AddressOf rslt.AddUPS)

        ' The entry is stored only after all nine lists have been loaded, so an exception part way
        ' through leaves nothing cached for these indices.
        _realCache.Add(indices, rslt)
        Return rslt
    End Function

    ''' <summary>
    ''' Discards every cached realization and tells listeners that realizations built earlier no
    ''' longer hold.
    ''' </summary>
    Protected Sub InvalidatePreviousRealizations(ByVal args As UndoPackEventArgs)
        ' The cache is cleared before the event is raised, so a subscriber that calls
        ' MakeRealization during the event builds a fresh realization instead of receiving a stale
        ' cached one.
        ClearRealizationCache()
        RaiseEvent PreviousRealizationsInvalidated(Me, args)
    End Sub

    ''' <summary>
    ''' Each component type has an Overridable Add/Remove pair that ties the item's
    ''' AddedSpecification and RemovedSpecification events to OnStructureChanged. Both halves of a
    ''' pair must list the same events, because RemoveHandler with AddressOf only detaches a
    ''' matching delegate. An override of one half without the other would leave the item still
    ''' feeding this option, or would try to drop handlers that were never added.
    ''' </summary>
    Protected Overridable Sub AddDieselGeneratorHandlers(ByVal gen As DieselGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveDieselGeneratorHandlers(ByVal gen As DieselGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddPropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemovePropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddSolarGeneratorHandlers(ByVal gen As SolarGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveSolarGeneratorHandlers(ByVal gen As SolarGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddWindGeneratorHandlers(ByVal gen As WindGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveWindGeneratorHandlers(ByVal gen As WindGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddHydroGeneratorHandlers(ByVal gen As HydroGenerator)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveHydroGeneratorHandlers(ByVal gen As HydroGenerator)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    ''' <summary>
    ''' The parameter is named gen here as well, although it holds a Battery; the pattern is the
    ''' same as for the generator types.
    ''' </summary>
    Protected Overridable Sub AddBatteryHandlers(ByVal gen As Battery)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveBatteryHandlers(ByVal gen As Battery)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddInverterHandlers(ByVal gen As Inverter)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveInverterHandlers(ByVal gen As Inverter)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub AddUPSHandlers(ByVal gen As UninterruptiblePowerSupply)
        AddHandler gen.AddedSpecification, AddressOf OnStructureChanged
        AddHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
    Protected Overridable Sub RemoveUPSHandlers(ByVal gen As UninterruptiblePowerSupply)
        RemoveHandler gen.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler gen.RemovedSpecification, AddressOf OnStructureChanged
    End Sub

    ''' <summary>
    ''' Load section names must be unique only among myLoadSects. Unlike the component checks below,
    ''' the cancel reason is logged under the Error category.
    ''' </summary>
    Private Sub me_AddingLoadSection(sender As BusDesignOption, args As ModifyingListEventArgs(Of ILoadSection)) Handles Me.AddingLoadSection
        If Not CheckIDUniqueness(args.Item.StringID, myLoadSects) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.", Common.Logging.LogCategories.Error)
    End Sub
    ''' <summary>
    ''' Load sections subscribe only to ChangingStringID. They get no specification handlers, and
    ''' adding one does not call OnStructureChanged here.
    ''' </summary>
    Private Sub me_AddedLoadSection(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of ILoadSection)) Handles Me.AddedLoadSection
        AddHandler args.Item.ChangingStringID, AddressOf loadSection_ChangingStringID
    End Sub
    ''' <summary>
    ''' The StringID handler is detached before OnDeleted, so the removed section no longer reaches
    ''' loadSection_ChangingStringID. The undo pack is passed so that the deletion is recorded
    ''' together with the list removal.
    ''' </summary>
    Private Sub me_RemovedLoadSection(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of ILoadSection)) Handles Me.RemovedLoadSection
        RemoveHandler args.Item.ChangingStringID, AddressOf loadSection_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Uniqueness is checked only within myDGens, so a diesel generator can share a StringID with a
    ''' component of another type.
    ''' </summary>
    Private Sub me_AddingDieselGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of DieselGenerator)) Handles Me.AddingDieselGenerator
        If Not CheckIDUniqueness(args.Item.StringID, myDGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Wiring comes first, and the structure change is reported last with the list event args. Any
    ''' specification change on the new generator then reaches OnStructureChanged from this point
    ''' on.
    ''' </summary>
    Private Sub me_AddedDieselGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles Me.AddedDieselGenerator
        AddDieselGeneratorHandlers(args.Item)
        ' Renames are routed to dieselGen_ChangingStringID so that the uniqueness rule can also be
        ' applied when the ID changes.
        AddHandler args.Item.ChangingStringID, AddressOf dieselGen_ChangingStringID

        OnStructureChanged(args)
    End Sub
    ''' <summary>
    ''' Removal reverses the Added handler. Handlers are detached first, the change is reported, and
    ''' OnDeleted runs last, so nothing the deleted item does afterwards reaches this option's
    ''' handlers.
    ''' </summary>
    Private Sub me_RemovedDieselGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles Me.RemovedDieselGenerator
        RemoveDieselGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf dieselGen_ChangingStringID
        OnStructureChanged(args)

        ' OnDeleted receives the same undo pack as the list removal, so undoing the removal can
        ' restore the item's deleted state as well.
        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' The natural gas generator name is checked only against myNGGens, and a duplicate cancels the
    ''' add with a reason message.
    ''' </summary>
    Private Sub me_AddingNaturalGasGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of NaturalGasGenerator)) Handles Me.AddingNaturalGasGenerator
        If Not CheckIDUniqueness(args.Item.StringID, myNGGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' The same sequence is used as for diesel generators: specification handlers, a rename
    ''' handler, and then a structure change notification.
    ''' </summary>
    Private Sub me_AddedNaturalGasGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) Handles Me.AddedNaturalGasGenerator

        AddNaturalGasGeneratorHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf natGasGen_ChangingStringID

        OnStructureChanged(args)

    End Sub
    ''' <summary>
    ''' Handlers are detached before OnStructureChanged and OnDeleted, which mirrors the Added
    ''' handler for natural gas generators.
    ''' </summary>
    Private Sub me_RemovedNaturalGasGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) Handles Me.RemovedNaturalGasGenerator
        RemoveNaturalGasGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf natGasGen_ChangingStringID

        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Propane generator names need to be unique only within myPGens.
    ''' </summary>
    Private Sub me_AddingPropaneGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of PropaneGenerator)) Handles Me.AddingPropaneGenerator
        If Not CheckIDUniqueness(args.Item.StringID, myPGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Propane generators are wired to pGen_ChangingStringID, and the structure change is reported
    ''' after the handlers are attached.
    ''' </summary>
    Private Sub me_AddedPropaneGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles Me.AddedPropaneGenerator
        AddPropaneGeneratorHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf pGen_ChangingStringID

        OnStructureChanged(args)

    End Sub
    ''' <summary>
    ''' The propane handlers are removed in the same order as for the other types: detach, report
    ''' the change, then call OnDeleted with the undo pack.
    ''' </summary>
    Private Sub me_RemovedPropaneGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles Me.RemovedPropaneGenerator
        RemovePropaneGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf pGen_ChangingStringID
        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' A solar generator whose StringID already exists in mySGens is cancelled before it is added.
    ''' </summary>
    Private Sub me_AddingSolarGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of SolarGenerator)) Handles Me.AddingSolarGenerator
        If Not CheckIDUniqueness(args.Item.StringID, mySGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Solar generators get the usual specification handlers and solarGen_ChangingStringID before
    ''' the structure change is raised.
    ''' </summary>
    Private Sub me_AddedSolarGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles Me.AddedSolarGenerator
        AddSolarGeneratorHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf solarGen_ChangingStringID

        OnStructureChanged(args)
    End Sub
    ''' <summary>
    ''' The solar handlers are detached before the change is reported, and the deletion is recorded
    ''' in the same undo pack.
    ''' </summary>
    Private Sub me_RemovedSolarGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles Me.RemovedSolarGenerator
        RemoveSolarGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf solarGen_ChangingStringID
        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Wind generator uniqueness is checked against myWGens only.
    ''' </summary>
    Private Sub me_AddingWindGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of WindGenerator)) Handles Me.AddingWindGenerator
        If Not CheckIDUniqueness(args.Item.StringID, myWGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Wind generators are wired to windGen_ChangingStringID, then OnStructureChanged is called
    ''' with the list event args.
    ''' </summary>
    Private Sub me_AddedWindGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles Me.AddedWindGenerator
        AddWindGeneratorHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf windGen_ChangingStringID

        OnStructureChanged(args)
    End Sub
    ''' <summary>
    ''' The wind generator handlers are unwired first, so the removed item stops reporting
    ''' specification changes before OnDeleted runs.
    ''' </summary>
    Private Sub me_RemovedWindGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles Me.RemovedWindGenerator
        RemoveWindGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf windGen_ChangingStringID

        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' A duplicate StringID within myHGens cancels the hydro generator add.
    ''' </summary>
    Private Sub me_AddingHydroGenerator(sender As BusDesignOption, args As ModifyingListEventArgs(Of HydroGenerator)) Handles Me.AddingHydroGenerator
        If Not CheckIDUniqueness(args.Item.StringID, myHGens) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Hydro generators are wired to hydroGen_ChangingStringID and their specification events, and
    ''' then the structure change is reported.
    ''' </summary>
    Private Sub me_AddedHydroGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles Me.AddedHydroGenerator
        AddHydroGeneratorHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf hydroGen_ChangingStringID
        OnStructureChanged(args)
    End Sub
    ''' <summary>
    ''' The hydro handlers are removed in the same detach, notify, delete order as the other
    ''' component types.
    ''' </summary>
    Private Sub me_RemovedHydroGenerator(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles Me.RemovedHydroGenerator
        RemoveHydroGeneratorHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf hydroGen_ChangingStringID

        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Battery names are checked only among myBats, and the reason text uses the item's TypeName.
    ''' </summary>
    Private Sub me_AddingBattery(sender As BusDesignOption, args As ModifyingListEventArgs(Of Battery)) Handles Me.AddingBattery
        If Not CheckIDUniqueness(args.Item.StringID, myBats) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Batteries are wired to battery_ChangingStringID and their specification events, then the
    ''' structure change is raised.
    ''' </summary>
    Private Sub me_AddedBattery(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of Battery)) Handles Me.AddedBattery
        AddBatteryHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf battery_ChangingStringID

        OnStructureChanged(args)

    End Sub
    ''' <summary>
    ''' The battery handlers are detached before the change is reported and the battery's OnDeleted
    ''' runs with the undo pack.
    ''' </summary>
    Private Sub me_RemovedBattery(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of Battery)) Handles Me.RemovedBattery
        RemoveBatteryHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf battery_ChangingStringID

        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Inverter StringIDs must be unique within myInverters, or the add is cancelled with a reason.
    ''' </summary>
    Private Sub me_AddingInverter(sender As BusDesignOption, args As ModifyingListEventArgs(Of Inverter)) Handles Me.AddingInverter
        If Not CheckIDUniqueness(args.Item.StringID, myInverters) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub
    ''' <summary>
    ''' Inverters are wired to inverter_ChangingStringID and their specification events, and the
    ''' structure change is reported after that.
    ''' </summary>
    Private Sub me_AddedInverter(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles Me.AddedInverter
        AddInverterHandlers(args.Item)
        AddHandler args.Item.ChangingStringID, AddressOf inverter_ChangingStringID

        OnStructureChanged(args)
    End Sub
    ''' <summary>
    ''' The inverter handlers are unwired, the change is reported, and then OnDeleted records the
    ''' deletion in the undo pack.
    ''' </summary>
    Private Sub me_RemovedInverter(sender As BusDesignOption, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles Me.RemovedInverter
        RemoveInverterHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf inverter_ChangingStringID

        OnStructureChanged(args)

        args.Item.OnDeleted(args.UndoPack)
    End Sub
    ''' <summary>
    ''' UPS names are checked against myUPSs. As with every component check here, the cancel reason
    ''' includes the conflicting StringID in quotes.
    ''' </summary>
    Private Sub me_AddingUninterruptiblePowerSupply(sender As BusDesignOption, args As ModifyingListEventArgs(Of UninterruptiblePowerSupply)) Handles Me.AddingUninterruptiblePowerSupply
        If Not CheckIDUniqueness(args.Item.StringID, myUPSs) Then _
        args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus design option.")
    End Sub

End Class
