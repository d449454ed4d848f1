' Keeps this design option's child collections and its disallowed-realization list connected to
' change reporting and undo, and supplies helpers for building and summarising realizations. Each
' Added handler for a child list first attaches the item's own handlers and then reports a
' structure change. Each Removed handler detaches those handlers, reports the change, and then
' calls OnDeleted with the list event's undo pack, so the item's deletion is recorded in the same
' pack as its removal. The taboo-list handlers turn raw list events into this class's own events,
' record an undoable insert or remove, and keep the cached non-taboo realizations in step before
' invalidating earlier realizations. TieAllCollections binds each child list to its property name
' and item factory, and the generation helpers scan EnumerateFull(False).
Imports MDT, Common
Imports Common.Events
Imports Common.Undoing
Imports Common.Exceptions

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

    ''' <summary>
    ''' Must detach the same delegates that were attached when the transformer was added, including
    ''' the same closed generic OnStructureChanged. RemoveHandler with a non-matching delegate does
    ''' nothing, so any mismatch would leave a removed transformer still feeding ID and structure
    ''' changes into this option.
    ''' </summary>
    Protected Overridable Sub RemoveTransformerHandlers(ByVal t As Transformer)
        RemoveHandler CType(t, Identified.BasicStringIdentified).ChangingStringID, AddressOf trans_ChangingStringID
        RemoveHandler t.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of TransformerSpec))
        RemoveHandler t.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of TransformerSpec))
    End Sub

    ''' <summary>
    ''' Listens for ID changes and for specifications being added to or removed from the tank. A
    ''' change in spec count is reported through OnStructureChanged, closed over ISpecified(Of
    ''' DieselTankSpec).
    ''' </summary>
    Protected Overridable Sub AddDieselTankHandlers(ByVal dt As DieselTank)
        AddHandler CType(dt, Identified.BasicStringIdentified).ChangingStringID, AddressOf dTank_ChangingStringID
        AddHandler dt.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of DieselTankSpec))
        AddHandler dt.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of DieselTankSpec))
    End Sub

    ''' <summary>
    ''' Mirrors AddDieselTankHandlers delegate for delegate, so that a removed tank stops notifying
    ''' this option.
    ''' </summary>
    Protected Overridable Sub RemoveDieselTankHandlers(ByVal dt As DieselTank)
        RemoveHandler CType(dt, Identified.BasicStringIdentified).ChangingStringID, AddressOf dTank_ChangingStringID
        RemoveHandler dt.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of DieselTankSpec))
        RemoveHandler dt.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of DieselTankSpec))
    End Sub

    ''' <summary>
    ''' Same wiring as for diesel tanks, with the propane rename handler and OnStructureChanged
    ''' closed over PropaneTankSpec.
    ''' </summary>
    Protected Overridable Sub AddPropaneTankHandlers(ByVal dt As PropaneTank)
        AddHandler CType(dt, Identified.BasicStringIdentified).ChangingStringID, AddressOf pTank_ChangingStringID
        AddHandler dt.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of PropaneTankSpec))
        AddHandler dt.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of PropaneTankSpec))
    End Sub

    ''' <summary>
    ''' Must stay an exact mirror of AddPropaneTankHandlers, or the detach silently misses.
    ''' </summary>
    Protected Overridable Sub RemovePropaneTankHandlers(ByVal dt As PropaneTank)
        RemoveHandler CType(dt, Identified.BasicStringIdentified).ChangingStringID, AddressOf pTank_ChangingStringID
        RemoveHandler dt.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of PropaneTankSpec))
        RemoveHandler dt.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of PropaneTankSpec))
    End Sub

#Region "Collection handlers"
    ''' <summary>
    ''' The new line is hooked up before the structure change is reported.
    ''' </summary>
    Private Sub me_AddedLine(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Line))
        AddLineHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Detach, report, then delete. OnDeleted receives args.UndoPack, so whatever the line records
    ''' while being deleted joins the same undo pack as the list removal.
    ''' </summary>
    Private Sub me_RemovedLine(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Line))
        RemoveLineHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Same add pattern for nodes: attach handlers, then report.
    ''' </summary>
    Private Sub me_AddedNode(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Node))
        AddNodeHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Same removal order for nodes, with deletion recorded into the removal's undo pack.
    ''' </summary>
    Private Sub me_RemovedNode(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Node))
        RemoveNodeHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Bus design options follow the same add pattern.
    ''' </summary>
    Private Sub me_AddedBusDesignOption(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        AddBusDesignOptionHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Removing a bus design option detaches its handlers, reports the change, and records its
    ''' deletion in the same pack.
    ''' </summary>
    Private Sub me_RemovedBusDesignOption(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        RemoveBusDesignOptionHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    Private Sub me_AddedSwitch(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Switch))
        AddSwitchHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    Private Sub me_RemovedSwitch(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Switch))
        RemoveSwitchHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Transformers attach ID and spec-list handlers before the structure change is reported.
    ''' </summary>
    Private Sub me_AddedTransformer(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Transformer))
        AddTransformerHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Uses RemoveTransformerHandlers, which must match what was attached on add.
    ''' </summary>
    Private Sub me_RemovedTransformer(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Transformer))
        RemoveTransformerHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    Private Sub me_AddedDieselTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        AddDieselTankHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Besides the usual detach, report and delete steps, a removed diesel tank is also taken out
    ''' of each diesel generator's Tanks list, using the same undo pack so those removals undo
    ''' together.
    ''' </summary>
    Private Sub me_RemovedDieselTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        RemoveDieselTankHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
        ' Walks every bus option and every diesel generator in it, whether or not that generator
        ' references the tank; each Remove gets the pack from the list event.
        For Each bdo As BusDesignOption In BusOptions
            For Each dg As DieselGenerator In bdo.DieselGenerators
                dg.Tanks.Remove(args.Item, args.UndoPack)
            Next
        Next
    End Sub

    Private Sub me_AddedPropaneTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        AddPropaneTankHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Propane counterpart of diesel tank removal: the tank is dropped from each propane
    ''' generator's Tanks list under the same undo pack.
    ''' </summary>
    Private Sub me_RemovedPropaneTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        RemovePropaneTankHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
        For Each bdo As BusDesignOption In BusOptions
            ' The loop variable is typed PropaneGenerator and walks PropaneGenerators.
            For Each dg As PropaneGenerator In bdo.PropaneGenerators
                dg.Tanks.Remove(args.Item, args.UndoPack)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Thermal loads follow the same attach-then-report pattern.
    ''' </summary>
    Private Sub me_AddedThermalLoad(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad))
        AddThermalLoadHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Removal order matches the other lists, with deletion recorded into the removal's pack.
    ''' </summary>
    Private Sub me_RemovedThermalLoad(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad))
        RemoveThermalLoadHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Node insertions are wired like the other child entities.
    ''' </summary>
    Private Sub me_AddedNodeInsertion(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))
        AddNodeInsertionHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Detach, report, then delete into the same undo pack.
    ''' </summary>
    Private Sub me_RemovedNodeInsertion(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))
        RemoveNodeInsertionHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region

#Region "Taboo Realization handling"

    ''' <summary>
    ''' AddingTabooRealizationEvent is the backing field Visual Basic generates for the event. The
    ''' context string is built and the event raised only when someone has subscribed.
    ''' </summary>
    Private Sub myTabooReals_AddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AddingItem
        If Not Me.AddingTabooRealizationEvent Is Nothing Then
            ' The context names the tag as "disallowed realization <tag>" for whoever handles the
            ' adding event.
            args.Context = Entities.UtilFuncs.MakeAdditionContext(Of MicrogridDesignOption)(Me, "disallowed realization " + args.Item)
            RaiseEvent AddingTabooRealization(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Forwarded unconditionally; RaiseEvent with no subscribers does nothing.
    ''' </summary>
    Private Sub myTabooReals_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AfterAddingItem
        RaiseEvent AfterAddingTabooRealization(Me, args)
    End Sub

    ''' <summary>
    ''' PropertyChanged for TabooRealizationTags is raised on every add. The undo step and
    ''' AddedTabooRealization follow only when ResolveUndoPack returns a pack for this list and the
    ''' Added event's backing field; otherwise subscribers of AddedTabooRealization hear nothing.
    ''' </summary>
    Private Sub myTabooReals_AddedItem(sender As Object, args As ModifiedListEventArgs(Of String)) Handles myTabooReals.AddedItem
        MyBase.RaisePropertyChanged("TabooRealizationTags")
        Dim up = Databinding.UtilFuncs.ResolveUndoPack(Of String)(myTabooReals, AddedTabooRealizationEvent)
        If Not up Is Nothing Then
            ' Stores the tag and its index so the insert can be undone at the same position, with
            ' a readable description built from GetTypeAndIDString.
            up.Add(New UndoableListInsert(Of String)(myTabooReals, args.Item, args.Index, "Add disallowed realization " + args.Item + " to " + GetTypeAndIDString() + "."))
            RaiseEvent AddedTabooRealization(Me, New ModifiedListWithUndoEventArgs(Of String)(args, up))
        End If
    End Sub

    ''' <summary>
    ''' Cancellation is passed straight through with the original arguments.
    ''' </summary>
    Private Sub myTabooReals_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of String)) Handles myTabooReals.AddItemCanceled
        RaiseEvent AddTabooRealizationCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Same guard as for adding: a removal context is built and the event raised only when
    ''' RemovingTabooRealization has subscribers.
    ''' </summary>
    Private Sub myTabooReals_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) Handles myTabooReals.RemovingItem
        If Not Me.RemovingTabooRealizationEvent Is Nothing Then
            args.Context = Entities.UtilFuncs.MakeRemovalContext(Of MicrogridDesignOption)(Me, "disallowed realization " + args.Item)
            RaiseEvent RemovingTabooRealization(Me, args)
        End If
    End Sub

    Private Sub myTabooReals_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AfterRemovingItem
        RaiseEvent AfterRemovingTabooRealization(Me, args)
    End Sub

    ''' <summary>
    ''' Removal mirrors the add path: a property change is always raised, while the undo entry (a
    ''' CheckedUndoableListRemove holding tag and index) and RemovedTabooRealization depend on
    ''' resolving an undo pack.
    ''' </summary>
    Private Sub myTabooReals_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of String)) Handles myTabooReals.RemovedItem
        MyBase.RaisePropertyChanged("TabooRealizationTags")
        Dim up = Databinding.UtilFuncs.ResolveUndoPack(Of String)(myTabooReals, RemovedTabooRealizationEvent)
        If Not up Is Nothing Then
            up.Add(New CheckedUndoableListRemove(Of String)(myTabooReals, args.Item, args.Index, "Remove disallowed realization " + args.Item + " from " + GetTypeAndIDString() + "."))
            RaiseEvent RemovedTabooRealization(Me, New ModifiedListWithUndoEventArgs(Of String)(args, up))
        End If
    End Sub

    Private Sub myTabooReals_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of String)) Handles myTabooReals.RemoveItemCanceled
        RaiseEvent RemoveTabooRealizationCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Always throws, so the taboo list cannot create items itself; tags can only be added as
    ''' existing strings.
    ''' </summary>
    Private Sub myTabooReals_CreateNewItem(forList As Object, ByRef item As String) Handles myTabooReals.CreateNewItem
        Throw New ApplicationError("The MicrogridDesignOption class cannot create disallowed realization strings.  It can only reference those already created during an enumeration.")
    End Sub

    ''' <summary>
    ''' If the non-taboo cache exists, the realization matching the tag is removed from it so the
    ''' cache stays usable without a rebuild. Earlier realizations are then invalidated with reason
    ''' TabooAdded. A cache that was never built is left alone.
    ''' </summary>
    Private Sub me_AddedTabooRealization(ByVal sender As IComplexOption, ByVal args As ModifiedListWithUndoEventArgs(Of String))
        If Not _cachedNonTabooReals Is Nothing Then _cachedNonTabooReals.Remove(FindRealization(args.Item))
        InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.TabooAdded)
    End Sub

    ''' <summary>
    ''' The reverse of the taboo-add case: the matching realization is put back into the non-taboo
    ''' cache, if one exists, and invalidation is raised with reason TabooRemoved.
    ''' </summary>
    Private Sub me_RemovedTabooRealization(ByVal sender As IComplexOption, ByVal args As ModifiedListWithUndoEventArgs(Of String))
        If Not _cachedNonTabooReals Is Nothing Then _cachedNonTabooReals.Add(FindRealization(args.Item))
        InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.TabooRemoved)
    End Sub

#End Region

    ''' <summary>
    ''' Linear scan over each collection in turn that compares by GUIDEquals rather than by
    ''' reference. It returns True at the first match, and False when nothing matches or when no
    ''' collections are passed.
    ''' </summary>
    Private Shared Function FindAsset(ByVal asset As Identified.IUniquelyIdentified, ByVal ParamArray inCols As IEnumerable(Of Identified.IUniquelyIdentified)()) As Boolean
        For Each col As IEnumerable(Of Identified.IUniquelyIdentified) In inCols
            For Each item As Identified.IUniquelyIdentified In col
                If item.GUIDEquals(asset) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Factory for the bus option list in TieAllCollections; it always throws, so asking that list
    ''' to create a new item fails.
    ''' </summary>
    Private Function OnCreateBusOption() As BusDesignOption
        Throw New ApplicationError("Bus Design Options cannot be created by the Microgrid Design Option.  They must be created for specific busses.")
    End Function

    ''' <summary>
    ''' Always throws, with the same message as the taboo list's CreateNewItem handler.
    ''' </summary>
    Private Function OnCreateTabooReal() As BusDesignOption
        Throw New ApplicationError("The MicrogridDesignOption class cannot create disallowed realization strings.  It can only reference those already created during an enumeration.")
    End Function

    ''' <summary>
    ''' Ties each of the nine child lists to this option with undo support, giving each one its
    ''' property name, item label and a factory. Every factory except the bus option one builds an
    ''' entity in Me.Microgrid, named by GenerateTempName from a base label, a starting number of 1
    ''' and the target list.
    ''' </summary>
    Private Sub TieAllCollections()
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, Line)(Me, myLines, "Lines", "Line",
            Function() New Line(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of Line)("Line", 1, myLines, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, Node)(Me, myNodes, "Nodes", "Node",
            Function() New Node(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of Node)("Node", 1, myNodes, False, False)))
        ' Bus options are keyed by Bus rather than Guid, and their factory throws, so bus options
        ' enter only from outside.
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Bus, MicrogridDesignOption, BusDesignOption)(Me, myBusOpts, "BusOptions", "BusDesignOption",
            Function() OnCreateBusOption())
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, Transformer)(Me, myTransformers, "Transformers", "Transformer",
            Function() New Transformer(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of Transformer)("Transformer", 1, myTransformers, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, Switch)(Me, mySwitches, "Switches", "Switch",
            Function() New Switch(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of Switch)("Switch", 1, mySwitches, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, ThermalLoad)(Me, myThermalLoads, "ThermalLoads", "ThermalLoad",
            Function() New ThermalLoad(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of ThermalLoad)("Thermal Load", 1, myThermalLoads, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, DieselTank)(Me, myDieselTanks, "DieselTanks", "DieselTank",
            Function() New DieselTank(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of DieselTank)("Diesel Tank", 1, myDieselTanks, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, PropaneTank)(Me, myPropaneTanks, "PropaneTanks", "PropaneTank",
            Function() New PropaneTank(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of PropaneTank)("Propane Tank", 1, myPropaneTanks, False, False)))
        Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, MicrogridDesignOption, MicrogridDesignOptionNodeInsertion)(Me, myInsertions, "Insertions", "NodeInsertion",
            Function() New MicrogridDesignOptionNodeInsertion(Me.Microgrid, Identified.UtilFuncs.GenerateTempName(Of MicrogridDesignOptionNodeInsertion)("Node Insertion", 1, myInsertions, False, False)))
    End Sub

    ''' <summary>
    ''' Builds the realization "&lt;StringID&gt; Realization 0" through MakeRealization unless its
    ''' name's hash is a taboo key. If no empty realization is known yet, it puts the empty
    ''' realization first, again unless that name is taboo, and stores the result in the cache
    ''' chosen by ignoreTaboo. haveEmptyReal is ByRef and only ever OR'd, so True passed in stays
    ''' True and suppresses the empty entry. Example: StringID "A", non-empty realization, nothing
    ''' taboo gives [empty, "A Realization 0"]. If that realization is empty, the result is just ["A
    ''' Realization 0"].
    ''' </summary>
    Private Function LoadRealizationsNoMaxs(ByVal ignoreTaboo As Boolean, ByVal maxs As Common.Collections.IList(Of Integer), ByVal bdoMpa As Common.Collections.IDictionary(Of BusDesignOption, Util.Pair(Of Integer, Integer)), ByRef haveEmptyReal As Boolean) As Common.Collections.IList(Of MicrogridDesignOptionRealization)
        ' A capacity of 2 matches the largest list this method can return.
        Dim reals As New Common.Collections.List(Of MicrogridDesignOptionRealization)(2)
        Dim realName As String = StringID & " Realization " & CStr(0)
        Dim emptyName As String
        If ignoreTaboo OrElse Not myTabooReals.ContainsKey(realName.GetHashCode()) Then
            Dim real As MicrogridDesignOptionRealization = MakeRealization(maxs, bdoMpa, realName)
            reals.Add(real)
            haveEmptyReal = haveEmptyReal OrElse real.IsEmpty
        End If
        emptyName = EmptyRealizationName
        If Not haveEmptyReal Then
            If ignoreTaboo OrElse Not myTabooReals.ContainsKey(emptyName.GetHashCode()) Then
                reals.Insert(0, New MicrogridDesignOptionRealization(Me, emptyName))
            End If
        End If
        Util.UtilFuncs.AssignIf(Of Common.Collections.IList(Of MicrogridDesignOptionRealization))(ignoreTaboo, _cachedReals, _cachedNonTabooReals, reals)
        Return reals
    End Function

    ''' <summary>
    ''' Each item with more than one specification adds its highest zero-based spec index. Example:
    ''' 3 specs add 2, while 0 or 1 spec add nothing, so maxs can be shorter than the item list.
    ''' Entries follow item order.
    ''' </summary>
    Private Shared Sub AppendToMaxsList(Of T As ISpecifiedBase)(ByVal items As IEnumerable(Of T), ByVal maxs As Common.Collections.List(Of Integer))
        For Each item As T In items
            Dim specs As Common.Collections.IReadOnlyKeyedCollection(Of Guid, Specification) = item.BaseSpecifications
            If specs.Count > 1 Then
                maxs.Add(specs.Count - 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Processes the lists in the order given, so the positions in maxs follow argument order, then
    ''' item order.
    ''' </summary>
    Private Shared Sub AppendToMaxsList(ByVal maxs As Common.Collections.List(Of Integer), ByVal ParamArray itemLists As IEnumerable(Of ISpecifiedBase)())
        For Each itemList As IEnumerable(Of ISpecifiedBase) In itemLists
            AppendToMaxsList(Of ISpecifiedBase)(itemList, maxs)
        Next
    End Sub

    ''' <summary>
    ''' Merges the assets extracted from every bus option into one collection keyed by unique ID,
    ''' going through myBusOpts in order.
    ''' </summary>
    Private Function AllBusAssets(Of AssetT As Identified.IUniquelyIdentified)(ByVal realAssetExtractor As Func(Of BusDesignOption, Common.Collections.IReadOnlyCollection(Of AssetT))) As Common.Collections.IReadOnlyKeyedCollection(Of Guid, AssetT)
        Dim assets As New Databinding.UIDKeyedCollection(Of AssetT)()
        For Each bdo As BusDesignOption In myBusOpts
            Common.Collections.UtilFuncs.CopyTo(Of AssetT, Databinding.UIDKeyedCollection(Of AssetT))(realAssetExtractor(bdo), assets)
        Next
        Return assets
    End Function

    ''' <summary>
    ''' Returns the lowest total that realTotGen gives across all realizations. Example: totals 5, 2
    ''' and 8 give 2. The early return gives 0 for no realizations instead of letting
    ''' Double.MaxValue escape.
    ''' </summary>
    Private Function MinPossibleGeneration(ByVal realTotGen As Func(Of MicrogridDesignOptionRealization, Double)) As Double
        Dim reals As Common.Collections.IReadOnlyList(Of MicrogridDesignOptionRealization) = EnumerateFull(False)
        If reals.Count = 0 Then Return 0
        Dim minGen As Double = Double.MaxValue
        For Each real As MicrogridDesignOptionRealization In reals
            minGen = Math.Min(minGen, realTotGen(real))
        Next
        Return minGen
    End Function

    ''' <summary>
    ''' Starting at 0 means no realizations gives 0, and so do totals that are all negative.
    ''' Example: totals 5, 2 and 8 give 8.
    ''' </summary>
    Private Function MaxPossibleGeneration(ByVal realTotGen As Func(Of MicrogridDesignOptionRealization, Double)) As Double
        Dim maxGen As Double = 0
        For Each real As MicrogridDesignOptionRealization In EnumerateFull(False)
            maxGen = Math.Max(maxGen, realTotGen(real))
        Next
        Return maxGen
    End Function

    ''' <summary>
    ''' Returns the total only if every realization has exactly the same value. Example: 4, 4, 4
    ''' gives 4, while 4, 4, 5 gives 0. No realizations also gives 0. The comparison is exact on
    ''' Double, so totals that differ only by rounding count as different.
    ''' </summary>
    Private Function FixedGeneration(ByVal realTotGen As Func(Of MicrogridDesignOptionRealization, Double)) As Double
        Dim fixedGen As Double? = Nothing
        For Each real As MicrogridDesignOptionRealization In EnumerateFull(False)
            Dim gen As Double = realTotGen(real)
            If Not fixedGen.HasValue Then
                fixedGen = gen
            ElseIf fixedGen.Value <> gen Then
                Return 0
            End If
        Next
        Return If(fixedGen.HasValue, fixedGen.Value, 0)
    End Function

    ''' <summary>
    ''' Wraps each node in a GNode that carries the given null status and Nothing as its third
    ''' argument, then adds it to the graph in list order.
    ''' </summary>
    Private Shared Sub AddGraphNodes(Of T As IMicrogridNode)(ByVal fromList As IEnumerable(Of T), ByVal intoGraph As Microgrid.Graph, ByVal nullStatus As INullable.NullStatusEnum)
        For Each node As T In fromList
            intoGraph.Add(New Microgrid.GNode(node, nullStatus, Nothing))
        Next
    End Sub

End Class
