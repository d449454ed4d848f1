' Manages this bus's component collections and keeps their names and cached load statistics
' consistent. For each component type, the Adding handler can veto an item whose StringID is
' already used in that collection. The Added handler subscribes to the item's rename event, and
' for solar, wind and hydro it also links the site's resource when the site has exactly one. The
' Removed handler undoes that subscription and calls OnDeleted with the removal's undo pack.
' TieAllCollections wires each collection to a factory that builds a temp-named item owned by this
' bus. Load-section events all lead to ClearLoadStatCache, and static helpers sum generator
' capacities.
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.DataStructures
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Tuples
Imports Common.Util
Imports MDT.DataSerialization

Partial Public Class Bus
    Inherits Node

    'Light caching of stats on the load side of the connection:

    'Flag for validating name changes.

#Region "Needs And Availibilities Collections Tied To Data Structures"

    ''' <summary>
    ''' Vetoes a propane generator whose StringID already appears in myPGens, unless _validateNames
    ''' is False, in which case every add passes. For example, adding a second "PG1" cancels the add
    ''' and logs an error-category message that quotes the name. Uniqueness is checked against this
    ''' one collection only.
    ''' </summary>
    Private Sub me_AddingPropaneGenerator(sender As Bus, args As ModifyingListEventArgs(Of PropaneGenerator)) Handles Me.AddingPropaneGenerator
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myPGens) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedPropaneGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles Me.AddedPropaneGenerator
        ' The cast to BasicStringIdentified throws InvalidCastException if the item is not of that
        ' type. The subscription means that renaming the item later goes through
        ' propaneGen_ChangingStringID, which applies the same per-collection name rule after the
        ' item has been added.
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf propaneGen_ChangingStringID
    End Sub

    Private Sub me_RemovedPropaneGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles Me.RemovedPropaneGenerator
        ' This must name the same method as the AddHandler above. A RemoveHandler with a different
        ' delegate silently does nothing, and the removed item would keep routing its renames
        ' through this bus's collection check.
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf propaneGen_ChangingStringID
        ' Passes the removal's own undo pack to the item's OnDeleted.
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Follows the same veto pattern as the propane handler, with uniqueness checked only against
    ''' mySGens.
    ''' </summary>
    Private Sub me_AddingSolarGenerator(sender As Bus, args As ModifyingListEventArgs(Of SolarGenerator)) Handles Me.AddingSolarGenerator
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, mySGens) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedSolarGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles Me.AddedSolarGenerator
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf solarGen_ChangingStringID

        ' The generator is only auto-linked when the site has exactly one solar resource. With
        ' zero or several, the link is left as it was, because there is no single obvious choice.
        ' The add's undo pack goes to the SolarResource setter, so the link belongs to the same
        ' undo step as the add.
        If mySite.SolarResources.Count = 1 Then
            args.Item.SolarResource(args.UndoPack) = mySite.SolarResources(0)
        End If
    End Sub

    Private Sub me_RemovedSolarGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles Me.RemovedSolarGenerator
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf solarGen_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Applies the same name veto against myWGens. A wind generator may therefore share a name with
    ''' a solar or hydro generator on this bus.
    ''' </summary>
    Private Sub me_AddingWindGenerator(sender As Bus, args As ModifyingListEventArgs(Of WindGenerator)) Handles Me.AddingWindGenerator
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myWGens) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedWindGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles Me.AddedWindGenerator
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf windGen_ChangingStringID

        ' Links the new wind generator only when the site has a single wind resource, using the
        ' add's undo pack. Any other count leaves WindResource as it was.
        If mySite.WindResources.Count = 1 Then
            args.Item.WindResource(args.UndoPack) = mySite.WindResources(0)
        End If
    End Sub

    Private Sub me_RemovedWindGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles Me.RemovedWindGenerator
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf windGen_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Applies the same name veto, checked against myHGens.
    ''' </summary>
    Private Sub me_AddingHydroGenerator(sender As Bus, args As ModifyingListEventArgs(Of HydroGenerator)) Handles Me.AddingHydroGenerator
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myHGens) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedHydroGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles Me.AddedHydroGenerator
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf hydroGen_ChangingStringID

        ' The single-resource rule also applies to hydro: the site's only hydro resource is
        ' assigned, under the add's undo pack, and nothing is assigned when the count is not
        ' exactly 1.
        If mySite.HydroResources.Count = 1 Then
            args.Item.HydroResource(args.UndoPack) = mySite.HydroResources(0)
        End If
    End Sub

    Private Sub me_RemovedHydroGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroGenerator)) Handles Me.RemovedHydroGenerator
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf hydroGen_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Applies the same name veto, checked against myBats only, so a battery may share a name with
    ''' an inverter or a generator on this bus.
    ''' </summary>
    Private Sub me_AddingBattery(sender As Bus, args As ModifyingListEventArgs(Of Battery)) Handles Me.AddingBattery
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myBats) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    ''' <summary>
    ''' No resource linking happens here. Batteries, inverters and UPS units only get the rename
    ''' subscription when they are added.
    ''' </summary>
    Private Sub me_AddedBattery(sender As Object, args As ModifiedListWithUndoEventArgs(Of Battery)) Handles Me.AddedBattery
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf battery_ChangingStringID
    End Sub

    Private Sub me_RemovedBattery(sender As Object, args As ModifiedListWithUndoEventArgs(Of Battery)) Handles Me.RemovedBattery
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf battery_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Applies the same name veto, checked against myInverters.
    ''' </summary>
    Private Sub me_AddingInverter(sender As Bus, args As ModifyingListEventArgs(Of Inverter)) Handles Me.AddingInverter
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myInverters) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedInverter(sender As Object, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles Me.AddedInverter
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf inverter_ChangingStringID
    End Sub

    Private Sub me_RemovedInverter(sender As Object, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles Me.RemovedInverter
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf inverter_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Applies the same name veto, checked against myUPSs.
    ''' </summary>
    Private Sub me_AddingUninterruptiblePowerSupply(sender As Bus, args As ModifyingListEventArgs(Of UninterruptiblePowerSupply)) Handles Me.AddingUninterruptiblePowerSupply
        If Not _validateNames OrElse Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myUPSs) Then
            'VALID
        Else
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddedUninterruptiblePowerSupply(sender As Object,
                                                   args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.AddedUninterruptiblePowerSupply
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf ups_ChangingStringID
    End Sub

    Private Sub me_RemovedUninterruptiblePowerSupply(sender As Object,
                                                     args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.RemovedUninterruptiblePowerSupply
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf ups_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' This function ties all the collections, initializing them when necessary.
    ''' </summary>
    Private Sub TieAllCollections()
        'Handle system components that can be transferred from one bus to another:
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, ILoadSection)(Me, myLoadSects, "LoadSections", "LoadSection", Function() New LoadSection(Me, Common.Identified.UtilFuncs.GenerateTempName(Of ILoadSection)("Load Section", 1, myLoadSects, False, False)))

        'Handle system components that cannot be transferred between busses:
        'dispatchable generators:
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, DieselGenerator)(Me, myDGens, "DieselGenerators", "DieselGenerator", Function() New DieselGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of DieselGenerator)("Diesel Generator", 1, myDGens, False, False)))
        ' Each call passes this bus, the backing collection, the plural and singular type names,
        ' and a factory lambda. The factory builds a new item owned by Me and names it with
        ' GenerateTempName, using the base text, a starting number of 1 and the same collection.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, NaturalGasGenerator)(Me, myNGGens, "NaturalGasGenerators", "NaturalGasGenerator", Function() New NaturalGasGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of NaturalGasGenerator)("Natural Gas Generator", 1, myNGGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, PropaneGenerator)(Me, myPGens, "PropaneGenerators", "PropaneGenerator", Function() New PropaneGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of PropaneGenerator)("Propane Generator", 1, myPGens, False, False)))
        'Nondispatchable generators:
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, SolarGenerator)(Me, mySGens, "SolarGenerators", "SolarGenerator", Function() New SolarGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of SolarGenerator)("Solar Generator", 1, mySGens, False, False)))
        ' Nondispatchable generators are tied the same way. These are the types whose Added
        ' handlers also auto-link a single site resource.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, WindGenerator)(Me, myWGens, "WindGenerators", "WindGenerator", Function() New WindGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of WindGenerator)("Wind Generator", 1, myWGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, HydroGenerator)(Me, myHGens, "HydroGenerators", "HydroGenerator", Function() New HydroGenerator(Me, Common.Identified.UtilFuncs.GenerateTempName(Of HydroGenerator)("Hydro Generator", 1, myHGens, False, False)))
        'Storage:
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, Battery)(Me, myBats, "Batteries", "Battery", Function() New Battery(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Battery)("Battery", 1, myBats, False, False)))
        'Conversion (and uninteruptable power supply):
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, Inverter)(Me, myInverters, "Inverters", "Inverter", Function() New Inverter(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Inverter)("Inverter", 1, myInverters, False, False)))
        ' Follows the same pattern as the lines above. The factory lambda continues on the next
        ' line only because of its length.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Bus, UninterruptiblePowerSupply)(Me, myUPSs, "UninterruptiblePowerSupplies", "UninterruptiblePowerSupply",
                                                                                         Function() New UninterruptiblePowerSupply(Me, Common.Identified.UtilFuncs.GenerateTempName(Of UninterruptiblePowerSupply)("Uninterruptible Power Supply", 1, myUPSs, False, False)))
    End Sub

#End Region

#Region "Data Access Properties"

    'Shorthand properties for accessing non-guid-based key comparisons
    ''' <summary>
    ''' This creates a shorthand for getting the non-guid based comparer of type <typeparamref name="T"/> 
    ''' that performs <see cref="IUniquelyIdentified"/>-related comparisons.
    ''' </summary>
    ''' <typeparam name="T">The component whose non-guid-based <see cref="IUniquelyIdentified"/> 
    ''' key comparer is sought.</typeparam>
    ''' <returns>The non-guid-based <see cref="IUniquelyIdentified"/> key 
    ''' comparer comparer associated with type <typeparamref name="T"/>.</returns>
    Private Shared Function NGC(Of T As IUniquelyIdentified)() As IUniquelyIdentified.NonGUIDComparer(Of T)
        ' Returns the shared INSTANCE of the comparer for T, so callers get the same object on
        ' every call and none is allocated.
        Return IUniquelyIdentified.NonGUIDComparer(Of T).INSTANCE
    End Function

#Region "Link To Structures"

    ''' <summary>
    ''' Returns True at the first generator whose Networked flag is set and stops enumerating there.
    ''' An empty sequence returns False.
    ''' </summary>
    Private Shared Function HasAnyNetworkedGens(Of SpecT As {Specification, IVoltageNode},
                                                      GenT As Generator(Of SpecT))(gens As IEnumerable(Of GenT)) As Boolean
        For Each gen In gens
            If gen.Networked Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs VerifyEntities on the assets, passing errLog through unchanged (possibly Nothing). It
    ''' returns that call's Log, with the microgrid's path cache managed around the call.
    ''' </summary>
    Private Function CheckAssetListWithCacheMgmt(Of T As IEntity)(assets As IEnumerable(Of T), Optional errLog As Log = Nothing) As Log
        ' The first Boolean from ResetPathCacheWithOptions(True) decides whether this call must
        ' clear the path cache when it finishes.
        Dim clearMeAfter = myMicrogrid.ResetPathCacheWithOptions(True).First
        Try
            Return Common.Entities.UtilFuncs.VerifyEntities(assets, errLog)
        Finally
            If clearMeAfter Then
                myMicrogrid.ClearPathCacheWithOptions()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sum of the baseline specification capacities over all generators; an empty list, or a
    ''' generator without a baseline specification, adds 0.
    ''' </summary>
    Private Shared Function FixedGeneration(Of SpecT As GeneratorSpec, T As ISpecified(Of SpecT))(gens As IEnumerable(Of T)) As Double
        ' Worked example: generators with baseline capacities 50 and 30, plus one with no baseline
        ' specification, sum to 80.
        Return gens.Sum(Function(dg) If(dg.BaselineSpecification Is Nothing, 0.0, dg.BaselineSpecification.Capacity))
    End Function

    ''' <summary>
    ''' Lower bound on output: each generator contributes its smallest specification capacity, and
    ''' generators with no specifications contribute nothing. For example, specs {40, 60}, {25} and
    ''' {} give 40 + 25 = 65.
    ''' </summary>
    Private Shared Function MinPossibleGeneration(Of SpecT As GeneratorSpec, T As ISpecified(Of SpecT))(gens As IEnumerable(Of T)) As Double
        'Handle T minimums:
        Dim min As Double = 0
        Dim any As Boolean = False
        For Each ts In gens
            ' The limit starts at Double.MaxValue so that the first specification always lowers
            ' it.
            Dim limit As Double = Double.MaxValue
            Dim wasAny As Boolean = False
            For Each tspec In ts.Specifications
                any = True
                wasAny = True
                limit = Math.Min(limit, tspec.Capacity)
            Next
            ' The wasAny guard keeps Double.MaxValue out of the sum when a generator has no
            ' specifications.
            If wasAny Then min += limit
        Next
        If Not any Then Return 0
        Return min
    End Function

    ''' <summary>
    ''' Upper bound on output: each generator contributes its largest specification capacity, the
    ''' counterpart of <see cref="MinPossibleGeneration"/>; an empty list gives 0.
    ''' </summary>
    Private Shared Function MaxPossibleGeneration(Of SpecT As GeneratorSpec, T As ISpecified(Of SpecT))(gens As IEnumerable(Of T)) As Double
        ' The Count check is needed because Enumerable.Max throws InvalidOperationException on an
        ' empty sequence. For example, specs {40, 60} and {25} give 60 + 25 = 85, and a generator
        ' with no specs adds 0.
        Return gens.Sum(Function(dg) If(dg.Specifications.Count = 0, 0.0, dg.Specifications.Max(Function(s) s.Capacity)))
    End Function

#End Region

#Region "Handling changing stats of objects in load sections"

    ''' <summary>
    ''' Marks the cached load statistics stale by setting _lStatCache to Nothing. Every load-change
    ''' handler below ends up here.
    ''' </summary>
    Private Sub ClearLoadStatCache()
        _lStatCache = Nothing
    End Sub

    ''' <summary>
    ''' Both parameters are typed Object so that, through Visual Basic's relaxed delegate
    ''' conversion, this one method can be attached to load events whose argument types differ.
    ''' </summary>
    Private Sub me_ClearLoadStatCache(sender As Object, args As Object)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Subscribes this bus to a load section's timing events and its data-set list. It then
    ''' subscribes to each data set the section already holds, because sets that existed before this
    ''' call raise no Added event.
    ''' </summary>
    Private Sub AddLoadSectionHandlers(ls As ILoadSection)
        AddHandler ls.ChangedInterval, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedPeriod, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        ' These two handlers keep the per-data-set subscriptions in step as sets are later added
        ' to or removed from the section.
        AddHandler ls.AddedLoadDataSet, AddressOf loadSect_AddedLoadDataWithTier
        AddHandler ls.RemovedLoadDataSet, AddressOf loadSect_RemovedLoadDataWithTier

        For Each ltlc In ls.LoadDataSets
            AddLoadDataWithTierHandlers(ltlc)
        Next
    End Sub

    ''' <summary>
    ''' Must mirror AddLoadSectionHandlers event for event. Any subscription left behind would keep
    ''' clearing this bus's cache for a section that no longer belongs to it.
    ''' </summary>
    Private Sub RemoveLoadSectionHandlers(ls As ILoadSection)
        RemoveHandler ls.ChangedInterval, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedPeriod, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.AddedLoadDataSet, AddressOf loadSect_AddedLoadDataWithTier
        RemoveHandler ls.RemovedLoadDataSet, AddressOf loadSect_RemovedLoadDataWithTier

        ' Unhooks the data sets the section holds now. A set already removed was unhooked earlier
        ' by loadSect_RemovedLoadDataWithTier.
        For Each ltlc In ls.LoadDataSets
            RemoveLoadDataWithTierHandlers(ltlc)
        Next
    End Sub

    ''' <summary>
    ''' Hooks the new data set first and then clears the cache, since the added load data changes
    ''' the statistics.
    ''' </summary>
    Private Sub loadSect_AddedLoadDataWithTier(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        AddLoadDataWithTierHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Unhooks the data set so it stops clearing this bus's cache, then clears the cache, because
    ''' the removed data no longer counts.
    ''' </summary>
    Private Sub loadSect_RemovedLoadDataWithTier(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        RemoveLoadDataWithTierHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Any change to a data set's list, to one of its items or to its stored configuration makes
    ''' the cached statistics stale.
    ''' </summary>
    Private Sub AddLoadDataWithTierHandlers(tlc As LoadDataWithTier)
        AddHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

    ''' <summary>
    ''' Must remove exactly the three handlers that AddLoadDataWithTierHandlers attaches.
    ''' </summary>
    Private Sub RemoveLoadDataWithTierHandlers(tlc As LoadDataWithTier)
        RemoveHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

#End Region

#Region "Generation specific event handling"

    ''' <summary>
    ''' Each rename handler casts the sender to its concrete type and hands it to
    ''' entity_ChangingStringID, along with this bus, the collection the name must be unique in, and
    ''' the display name. The cast throws if a handler is attached to the wrong type.
    ''' </summary>
    Private Sub loadSection_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, ILoadSection), Me, myLoadSects, "Load Section", args)
    End Sub

    ''' <summary>
    ''' Dispatchable generators use the same delegation, each checked against its own collection.
    ''' </summary>
    Private Sub dieselGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, DieselGenerator), Me, myDGens, "Diesel Generator", args)
    End Sub

    Private Sub natGasGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, NaturalGasGenerator), Me, myNGGens, "Natural Gas Generator", args)
    End Sub

    Private Sub propaneGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, PropaneGenerator), Me, myPGens, "Propane Generator", args)
    End Sub

    Private Sub windGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, WindGenerator), Me, myWGens, "Wind Generator", args)
    End Sub

    Private Sub hydroGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, HydroGenerator), Me, myHGens, "Hydro Generator", args)
    End Sub

    ''' <summary>
    ''' The display name passed here is the one used in messages about solar generator renames.
    ''' </summary>
    Private Sub solarGen_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, SolarGenerator), Me, mySGens, "Solar Generator", args)
    End Sub

    Private Sub battery_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Battery), Me, myBats, "Battery", args)
    End Sub

    Private Sub inverter_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Inverter), Me, myInverters, "Inverter", args)
    End Sub

    ''' <summary>
    ''' The UPS rename check is scoped to myUPSs, matching me_AddingUninterruptiblePowerSupply.
    ''' </summary>
    Private Sub ups_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, UninterruptiblePowerSupply), Me, myUPSs, "Uninterruptible Power Supply", args)
    End Sub

    ''' <summary>
    ''' Validates a requested priority before it is applied. TestPriority is called with the
    ''' proposed value and Nothing as its second argument, and CancelIfErrors cancels the change
    ''' when the result holds errors, leaving the old priority in place.
    ''' </summary>
    Private Sub me_ChangingPriority(sender As Bus, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingPriority
        args.CancelIfErrors(TestPriority(args.NewValue, Nothing))
    End Sub

#End Region

End Class
