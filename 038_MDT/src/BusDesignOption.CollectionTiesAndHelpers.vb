' Manages the equipment collections of a bus design option: load sections, diesel, natural gas,
' propane, solar, wind and hydro generators, batteries, inverters and UPSs. TieAllCollections
' binds each collection to undo-aware plumbing with a factory for new items. Add and remove
' events, and any other structural change, go through OnStructureChanged, which drops the cached
' fixed pieces and invalidates earlier realizations. Items with exactly one specification are
' gathered as fixed pieces. Items with more than one specification are the choice points:
' AppendToMaxsList records their highest index, LoadRealizationElements consumes chosen indices,
' and Install writes a chosen specification back. Renames of items and of the bus are checked for
' name clashes before they take effect.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Collections
Imports Common.Entities
Imports Common.Structures
Imports Common.Databinding
Imports Common.Logging
Imports Common.Identified
Imports Common
Imports System.Numerics

Imports Common.Numeric

Partial Public Class BusDesignOption
    Inherits BusEntity

    ''' <summary>
    ''' On each UPS added to this option, attach its handlers and the rename check before signalling
    ''' the structural change, so the new unit is validated from the start.
    ''' </summary>
    Private Sub me_AddedUninterruptiblePowerSupply(sender As BusDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.AddedUninterruptiblePowerSupply
        AddUPSHandlers(args.Item)
        ' Route renames of this UPS through ups_ChangingStringID, which checks the new name
        ' against myUPSs.
        AddHandler args.Item.ChangingStringID, AddressOf ups_ChangingStringID
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Mirror of the add handler: detach everything that was attached on add, signal the change,
    ''' then tell the UPS it was deleted.
    ''' </summary>
    Private Sub me_RemovedUninterruptiblePowerSupply(sender As BusDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.RemovedUninterruptiblePowerSupply
        RemoveUPSHandlers(args.Item)
        RemoveHandler args.Item.ChangingStringID, AddressOf ups_ChangingStringID
        OnStructureChanged(args)
        ' OnDeleted runs last and gets the same undo pack, so the deletion is recorded together
        ' with the list removal and can be undone as one step.
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' This is stubbed, to have something to attach handlers to if we want.
    ''' </summary>
    Private Sub me_AddedUPS(sender As BusDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.AddedUninterruptiblePowerSupply
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' This is stubbed, to have something to attach handlers to if we want.
    ''' </summary>
    Private Sub me_RemovedUPS(sender As BusDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles Me.RemovedUninterruptiblePowerSupply
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Hands back the shared INSTANCE of the non-GUID comparer for T instead of building a new
    ''' comparer on each call.
    ''' </summary>
    Private Shared Function NGC(Of T As IUniquelyIdentified)() _
            As IUniquelyIdentified.NonGUIDComparer(Of T)
        Return IUniquelyIdentified.NonGUIDComparer(Of T).INSTANCE
    End Function

    ''' <summary>
    ''' Linear scan over every given collection in order, stopping at the first element whose GUID
    ''' equals the asset's. If no collections are passed, or all of them are empty, the result is
    ''' False.
    ''' </summary>
    Private Shared Function FindAsset(asset As IUniquelyIdentified, _
                                      ParamArray inCols() As IEnumerable(Of IUniquelyIdentified)) As Boolean
        For Each inCol As IEnumerable(Of IUniquelyIdentified) In inCols
            For Each conInCol As IUniquelyIdentified In inCol
                If conInCol.GUIDEquals(asset) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Each call ties one backing collection to undo-aware change tracking under a plural and a
    ''' singular name. It also supplies a factory that builds a new item on Bus, with a temporary
    ''' name generated from a base label and a starting number of 1. The name is checked against
    ''' that same collection, so new items get names not already used there.
    ''' </summary>
    Private Sub TieAllCollections()
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myLoadSects, "LoadSections", "LoadSection",
                                                Function() New LoadSection(Bus, _
                                                                           GenerateTempName(Of ILoadSection)( _
                                                                                "Load Section", 1, myLoadSects, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myDGens, "DieselGenerators", "DieselGenerator",
                                                Function() New DieselGenerator(Bus, _
                                                                               GenerateTempName(Of DieselGenerator)( _
                                                                                    "Diesel Generator", 1, myDGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myNGGens, "NaturalGasGenerators", "NaturalGasGenerator",
                                                Function() New NaturalGasGenerator(Bus, _
                                                            Common.Identified.UtilFuncs.GenerateTempName(Of NaturalGasGenerator)( _
                                                                    "Natural Gas Generator", 1, myNGGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myPGens, "PropaneGenerators", "PropaneGenerator",
                                                Function() New PropaneGenerator(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of PropaneGenerator)( _
                                                                "Propane Generator", 1, myPGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.mySGens, "SolarGenerators", "SolarGenerator",
                                                Function() New SolarGenerator(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of SolarGenerator)( _
                                                                "Solar Generator", 1, mySGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myWGens, "WindGenerators", "WindGenerator",
                                                Function() New WindGenerator(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of WindGenerator)( _
                                                                "Wind Generator", 1, myWGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myHGens, "HydroGenerators", "HydroGenerator",
                                                Function() New HydroGenerator(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of HydroGenerator)( _
                                                                "Hydro Generator", 1, myHGens, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myBats, "Batteries", "Battery",
                                                Function() New Battery(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of Battery)( _
                                                                "Battery", 1, myBats, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myInverters, "Inverters", "Inverter",
                                                Function() New Inverter(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of Inverter)( _
                                                                "Inverter", 1, myInverters, False, False)))
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, Me.myUPSs, "UninterruptiblePowerSupplies", "UninterruptiblePowerSupply",
                                                Function() New UninterruptiblePowerSupply(Bus, _
                                                        Common.Identified.UtilFuncs.GenerateTempName(Of UninterruptiblePowerSupply)( _
                                                                "Uninterruptible Power Supply", 1, myUPSs, False, False)))

    End Sub

    ''' <summary>
    ''' Calls UnloadItemsFromMicrogridOption once per equipment kind, pairing the bus's collection
    ''' with this option's matching collection and recording every change in the one undo pack.
    ''' Generators come first, then storage, inverters and load sections.
    ''' </summary>
    Private Sub Unload(undos As Undoing.IUndoPack)
        UnloadItemsFromMicrogridOption(Of NaturalGasGenerator)(Bus.NaturalGasGenerators, Me.NaturalGasGenerators, undos)
        UnloadItemsFromMicrogridOption(Of PropaneGenerator)(Bus.PropaneGenerators, Me.PropaneGenerators, undos)
        UnloadItemsFromMicrogridOption(Of DieselGenerator)(Bus.DieselGenerators, Me.DieselGenerators, undos)
        UnloadItemsFromMicrogridOption(Of WindGenerator)(Bus.WindGenerators, Me.WindGenerators, undos)
        UnloadItemsFromMicrogridOption(Of HydroGenerator)(Bus.HydroGenerators, Me.HydroGenerators, undos)
        UnloadItemsFromMicrogridOption(Of SolarGenerator)(Bus.SolarGenerators, Me.SolarGenerators, undos)
        With Me.Microgrid.SolarGenerators(False).Count
            With Me.Bus.Microgrid.SolarGenerators(False).Count
            End With
        End With
        UnloadItemsFromMicrogridOption(Of Battery)(Bus.Batteries, Me.Batteries, undos)
        UnloadItemsFromMicrogridOption(Of UninterruptiblePowerSupply)(Bus.UninterruptiblePowerSupplies, Me.UninterruptiblePowerSupplies, undos)
        UnloadItemsFromMicrogridOption(Of Inverter)(Bus.Inverters, Me.Inverters, undos)
        UnloadItemsFromMicrogridOption(Of ILoadSection)(Bus.LoadSections, Me.LoadSections, undos)
    End Sub


    ''' <summary>
    ''' Adds one entry per item that has a real choice: the highest zero-based index into its base
    ''' specifications. An item with 3 specifications adds 2. An item with 0 or 1 specifications
    ''' adds nothing, so fixed items do not count as choices.
    ''' </summary>
    Private Shared Sub AppendToMaxsList(items As IEnumerable(Of ISpecifiedBase), maxs As List(Of Integer))
        For Each item As ISpecifiedBase In items
            With item.BaseSpecifications
                If .Count > 1 Then maxs.Add(.Count - 1)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Processes the lists in the order given, so the order of the arguments sets the order of the
    ''' entries in maxs.
    ''' </summary>
    Private Shared Sub AppendToMaxsList(maxs As List(Of Integer), ParamArray itemLists() As IEnumerable(Of ISpecifiedBase))
        For Each itemList As IEnumerable(Of ISpecifiedBase) In itemLists
            AppendToMaxsList(itemList, maxs)
        Next
    End Sub


    ''' <summary>
    ''' Checks to see if myBus is used at this bus in the micsDO: either because it currently is
    ''' at this bus, or because this bo is disabled but will become enabled when the micsDO goes
    ''' into effect.
    ''' </summary>
    Public ReadOnly Property MyBusIsMine As Boolean
        Get
            ' The bus's complex option must be this option's microgrid design option; any other
            ' owner means the bus is not pending here.
            Dim ico As IComplexOption = myBus.ComplexOption
            If ico IsNot Me.MicrogridDesignOption Then Return False
            ' A bus already among the microgrid's busses is live now, not waiting for this design
            ' option to take effect.
            If myBus.Microgrid.Busses.Contains(myBus) Then Return False
            Dim mdo As MicrogridDesignOption = DirectCast(ico, MicrogridDesignOption)
            ' The first bus option in the design option that refers to myBus owns it. If another
            ' one holding the same bus comes before Me, Me is not the owner.
            For Each bdo As BusDesignOption In mdo.BusOptions
                If bdo Is Me Then Return True
                If bdo.Bus Is myBus Then Return False 'If not me and has my bus, it's not me.
            Next
            Return False

        End Get
    End Property

    ''' <summary>
    ''' Gives each item with more than one specification the specification at indices(index), then
    ''' moves the shared ByRef cursor on. Successive calls over different collections therefore
    ''' continue through one index list. For example, with indices {2, 0} and items A (3 specs), B
    ''' (1 spec) and C (2 specs), A gets spec 2, B is skipped, C gets spec 0, and index ends at 2.
    ''' </summary>
    Private Shared Sub LoadRealizationElements(Of SpecT As Specification, T As ISpecified(Of SpecT))(col As IReadOnlyCollection(Of T),
                                                           indices As IList(Of Integer),
                                                           ByRef index As Integer,
                                                           addMeth As Action(Of T, SpecT))
        For Each item As T In col
            If item.Specifications.Count > 1 Then
                addMeth.Invoke(item, item.Specifications(indices(index)))
                index += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Thin wrapper so the generic and ParamArray overloads can be called by the same short name
    ''' inside this class.
    ''' </summary>
    Private Shared Function IsNullOrEmpty(Of T)(col As IReadOnlyCollection(Of T)) As Boolean
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(Of T)(col)
    End Function

    ''' <summary>True when every one of <paramref name="cols"/> is Nothing or empty.</summary>
    Private Shared Function IsNullOrEmpty(ParamArray cols As IEnumerable()) As Boolean
        Return AllNullOrEmpty(cols)
    End Function


    ''' <summary>
    ''' Replaces the specification collection of each item in the given dictionary with
    ''' only the associated specification, and re-adds each item to intoCol.
    ''' If this given specification is null spec, just removes the into, and
    ''' does not re-add it.
    ''' ItemT must be sure to NOT copy the GUID if copying itself, because then when 
    ''' re-adding, there will be two subentities with the same parentkey and GUID.
    ''' It's keyed. And you can't add the same thing to the same keyed col twice.
    ''' </summary>
    Private Shared Overloads Sub Install(Of ItemT As {ISpecified(Of SpecT)}, SpecT As {Specification})(fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                                                                                intoCol As ICollection(Of ItemT))
        ' A dictionary of Nothing means there is nothing to install, and the call does nothing.
        If fullCol IsNot Nothing Then
            For Each kvp As KeyValuePair(Of ItemT, SpecT) In fullCol
                If kvp.Value.IsNull Then
                    intoCol.Remove(kvp.Key)
                Else
                    ' Clearing before adding leaves the item with exactly one specification, which
                    ' is the Count = 1 test GenerateFixedPieces uses for fixed items.
                    With kvp.Key.Specifications
                        .Clear()
                        .Add(kvp.Value)
                    End With
                    intoCol.Add(kvp.Key)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Same null-specification rule as the overload above, but the caller's delegates do the adding
    ''' and removing. ItemT has no constraint here, so any key type can be used.
    ''' </summary>
    Private Shared Overloads Sub Install(Of ItemT, SpecT As {Specification})(fullCol As IReadOnlyDictionary(Of ItemT, SpecT),
                                                                                addMeth As Action(Of ItemT, SpecT),
                                                                                removeMeth As Action(Of ItemT))
        If fullCol IsNot Nothing Then
            For Each kvp As KeyValuePair(Of ItemT, SpecT) In fullCol
                If kvp.Value.IsNull Then
                    removeMeth.Invoke(kvp.Key)
                Else
                    addMeth.Invoke(kvp.Key, kvp.Value)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps each item that has exactly one specification to that specification, one dictionary per
    ''' kind. Items with zero or several specifications are left out, because they are either
    ''' unspecified or still a choice.
    ''' </summary>
    Private Function GenerateFixedPieces() As FixedPieces
        Dim result As New FixedPieces
        For Each dg As DieselGenerator In myDGens
            If dg.Specifications.Count = 1 Then
                result.DieselGenerators.Add(dg, dg.Specifications(0))
            End If
        Next
        For Each ngg As NaturalGasGenerator In myNGGens
            If ngg.Specifications.Count = 1 Then
                result.NaturalGasGenerators.Add(ngg, ngg.Specifications(0))
            End If
        Next
        For Each pg As PropaneGenerator In myPGens
            If pg.Specifications.Count = 1 Then
                result.PropaneGenerators.Add(pg, pg.Specifications(0))
            End If
        Next
        For Each w As WindGenerator In myWGens
            If w.Specifications.Count = 1 Then
                result.WindGenerators.Add(w, w.Specifications(0))
            End If
        Next
        For Each h As HydroGenerator In myHGens
            If h.Specifications.Count = 1 Then
                result.HydroGenerators.Add(h, h.Specifications(0))
            End If
        Next
        For Each s As SolarGenerator In mySGens
            If s.Specifications.Count = 1 Then
                result.SolarGenerators.Add(s, s.Specifications(0))
            End If
        Next
        For Each b As Battery In myBats
            If b.Specifications.Count = 1 Then
                result.Batteries.Add(b, b.Specifications(0))
            End If
        Next
        For Each i As Inverter In myInverters
            If i.Specifications.Count = 1 Then
                result.Inverters.Add(i, i.Specifications(0))
            End If
        Next
        For Each ups As UninterruptiblePowerSupply In myUPSs
            If ups.Specifications.Count = 1 Then
                result.UPSs.Add(ups, ups.Specifications(0))
            End If
        Next
        ' Load sections are not filtered by specification count; the whole collection is handed
        ' over as it is.
        result.LoadSections = myLoadSects
        Return result
    End Function

    ''' <summary>
    ''' Each rename handler casts the sender to its concrete type and passes the owning collection
    ''' and display label to the shared entity_ChangingStringID check. A sender of another type
    ''' would make the cast throw.
    ''' </summary>
    Private Sub loadSection_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, ILoadSection)(CType(who, LoadSection), Me, myLoadSects, "Load Section", args)
    End Sub

    Private Sub dieselGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, DieselGenerator)(CType(who, DieselGenerator), Me, myDGens, "Diesel Generator", args)
    End Sub

    Private Sub natGasGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, NaturalGasGenerator)(CType(who, NaturalGasGenerator), Me, myNGGens, "Natural Gas Generator", args)
    End Sub

    Private Sub pGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, PropaneGenerator)(CType(who, PropaneGenerator), Me, myPGens, "Propane Generator", args)
    End Sub

    Private Sub windGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, WindGenerator)(CType(who, WindGenerator), Me, myWGens, "Wind Generator", args)
    End Sub


    Private Sub hydroGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, HydroGenerator)(CType(who, HydroGenerator), Me, myHGens, "Hydro Generator", args)
    End Sub

    Private Sub solarGen_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, SolarGenerator)(CType(who, SolarGenerator), Me, mySGens, "Solar Generator", args)
    End Sub

    Private Sub battery_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, Battery)(CType(who, Battery), Me, myBats, "Battery", args)
    End Sub

    Private Sub inverter_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, Inverter)(CType(who, Inverter), Me, myInverters, "Inverter", args)
    End Sub

    ''' <summary>
    ''' Attached per UPS in me_AddedUninterruptiblePowerSupply and detached on removal.
    ''' </summary>
    Private Sub ups_ChangingStringID(who As Common.Identified.IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, UninterruptiblePowerSupply)(CType(who, UninterruptiblePowerSupply), Me, myUPSs, "Uninterruptible Power Supply", args)
    End Sub


    ''' <summary>
    ''' Clones each item onto Bus, adds the clone to the keyed target, and merges the clone's ID
    ''' mappings into IDMapManager.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {Common.Entities.IEntity, IBusEntity})(from As IReadOnlyCollection(Of ET), into As IKeyedCollection(Of Guid, ET), copyUID As Boolean)
        For Each obj As ET In from
            Dim d As ET = DirectCast(DirectCast(obj, IBusEntity).Clone(Bus, copyUID), ET)
            into.Add(d)
            IDMapManager.AbsorbFrom(d)
            ' When the clone gets a new GUID, record original-to-clone so references to the
            ' original can be redirected. When copyUID is True, the GUIDs already match and no
            ' entry is needed.
            If Not copyUID Then IDMapManager(obj) = d.GUID
        Next
    End Sub

    ''' <summary>
    ''' Returns the number of possible configurations of this design option.
    ''' Equal to the product of (Specs.Count)+1 of every Specified item that
    ''' currently can be chosen from.
    ''' </summary>
    ''' <remarks>USE ONLY FOR STATISTICAL PURPOSES</remarks>
    Private Function ComputeEnumeratedSize() As BigInteger
        ' Works from the list of maximum choice indices returned by GetMaxValueList.
        Return ComputeEnumeratedSize(GetMaxValueList)
    End Function

    ''' <summary>
    ''' Each choice with a maximum index i has i + 1 options, so the result is the product of those
    ''' counts. For {2, 1} that is 3 × 2 = 6, and an empty list gives 1. BigInteger keeps the
    ''' product from overflowing as the number of choices grows.
    ''' </summary>
    Private Function ComputeEnumeratedSize(valList As IList(Of Integer)) As BigInteger
        Dim result As BigInteger = 1
        For Each i As Integer In valList
            result *= i + 1
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only a bus that is not yet in the microgrid's live busses is checked here, since it is
    ''' pending on this design option.
    ''' </summary>
    Private Sub myBus_ChangingStringID(sender As IStringIdentified, args As Common.Events.ModifyingValueEventArgs(Of String)) Handles myBus.ChangingStringID
        If Not myMicrogrid.Busses.ContainsKey(myBus.GUID) Then
            ' First the new name must not clash with any live bus; on a clash, a
            ' DUPLICATE_BUS_NAME entry is logged and the rename is cancelled with that reason.
            If Not CheckIDUniqueness(Of Bus)(args.NewValue, myMicrogrid.Busses) Then
                Dim args_reason As New Common.Logging.Log()
                LOGENTMGR.AddEntryIf(Of String)(ERRS.DUPLICATE_BUS_NAME, args_reason, Driver.LogEntryRegistry, args.NewValue, myBus.GetTypeAndIDString(),
                                                myMicrogrid.GetTypeAndIDString())
                args.CancelWithReason(args_reason)
            Else
                'cascade down
                For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
                    ' Then the name is checked against pending busses of other bus options across
                    ' all design options, skipping Me and options with no bus or with a live bus.
                    ' The first clash cancels the rename and stops the search.
                    For Each bdo2 As BusDesignOption In mdo.BusOptions
                        If bdo2 IsNot Me AndAlso bdo2.Bus IsNot Nothing AndAlso _
                                Not myMicrogrid.Busses.ContainsKey(bdo2.Bus.GUID) AndAlso _
                                bdo2.Bus.StringID = args.NewValue Then
                            Dim args_reason As New Common.Logging.Log()
                            LOGENTMGR.AddEntryIf(Of String)(ERRS.DUPLICATE_BUS_NAME, args_reason, Driver.LogEntryRegistry, args.NewValue, myBus.GetTypeAndIDString(),
                                                        bdo2.GetTypeAndIDString & " of " & mdo.GetTypeAndIDString)
                            args.CancelWithReason(args_reason)
                            Return
                        End If
                    Next
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Generic overload whose signature takes an asset; the asset is ignored and only the undo args
    ''' are used.
    ''' </summary>
    Private Sub OnStructureChanged(Of AssetT)(asset As AssetT, args As Common.Events.UndoPackEventArgs)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Dropping _fixedPieces makes the cache stale, so it must be rebuilt after any structural
    ''' change. Earlier realizations are invalidated through the same undo args.
    ''' </summary>
    Private Sub OnStructureChanged(args As Common.Events.UndoPackEventArgs)
        _fixedPieces = Nothing
        InvalidatePreviousRealizations(args)
    End Sub

    ''' <summary>
    ''' When this option is removed, all its equipment is cleared into the removal's undo pack, so
    ''' undoing the removal can bring the items back.
    ''' </summary>
    Private Sub me_OnRemoved(sender As ISiteEntity, args As Common.Events.UndoPackEventArgs) Handles Me.OnRemoved
        ClearAllItems(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Each Clear records into the same undo pack, so all ten collections are emptied and restored
    ''' as one operation.
    ''' </summary>
    Private Sub ClearAllItems(undos As Undoing.IUndoPack)
        myBats.Clear(undos)
        myDGens.Clear(undos)
        myPGens.Clear(undos)
        myNGGens.Clear(undos)
        mySGens.Clear(undos)
        myWGens.Clear(undos)
        myHGens.Clear(undos)
        myInverters.Clear(undos)
        myLoadSects.Clear(undos)
        myUPSs.Clear(undos)
    End Sub

End Class
