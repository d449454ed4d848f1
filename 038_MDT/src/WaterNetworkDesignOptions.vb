' Part of a water network design option that owns six keyed, undoable lists of network components
' (pipes, pumps, tanks, valves, reservoirs, junctions) and a list of disallowed realization tags.
' "Adding" handlers reject a component whose StringID is already used in its own list. "Added" and
' "removed" handlers keep each component's StringID-change subscription and its per-type handlers
' in step with list membership, and report a structural change. Removals also pass the undo pack
' to the component's OnDeleted. Tag-list events are relayed as the option's own events with undo
' records, and they keep the cached non-disallowed realizations current. The remaining helpers
' snapshot and restore pump and valve source nodes, suspend and resume source-node management, and
' freeze and restore microgrid line-name flags around bulk changes.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.UtilFuncs.ReflectionFuncs
Imports Common.Util
Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity

    Implements IComplexOption

#Region "IComplexOption Implementations"

#Region "Taboo Realizations"
#End Region 'Taboo Realizations

#End Region 'IComplexOption Implementations

#Region "Member Variables"

#Region "Members"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can bind to the list's events;
    ''' TieAllCollections ties it to the Pipes property with Guid keys and an undo-aware factory.
    ''' </summary>
    Private WithEvents myPipes As UIDObservableKeyedBindingListWithUndo(Of WaterPipe)
    Private WithEvents myPumps As UIDObservableKeyedBindingListWithUndo(Of WaterPump)
    Private WithEvents myTanks As UIDObservableKeyedBindingListWithUndo(Of WaterStorageTank)
    Private WithEvents myValves As UIDObservableKeyedBindingListWithUndo(Of WaterValve)
    Private WithEvents myReservoirs As UIDObservableKeyedBindingListWithUndo(Of WaterReservoir)
    Private WithEvents myJunctions As UIDObservableKeyedBindingListWithUndo(Of WaterJunction)
    ''' <summary>
    ''' Holds realization tag strings, not realization objects; each of its list events is forwarded
    ''' through the myTabooReals_* handlers below.
    ''' </summary>
    Private WithEvents myTabooReals As TabooList

#End Region 'Members

#End Region 'Member Variables

#Region "Constructors"

#End Region 'Constructors

#Region "Properties"


#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Makes adding or removing a pump specification count as a structural change of the option;
    ''' RemovePumpHandlers must detach the same two delegates, or a removed pump would keep
    ''' reporting changes here.
    ''' </summary>
    Protected Overridable Sub AddPumpHandlers(ByVal p As WaterPump)
        AddHandler p.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of WaterPumpSpec))
        AddHandler p.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of WaterPumpSpec))
    End Sub

    ''' <summary>
    ''' Undoes exactly what AddPumpHandlers attached; the AddressOf targets must match for
    ''' RemoveHandler to find the delegates.
    ''' </summary>
    Protected Overridable Sub RemovePumpHandlers(ByVal p As WaterPump)
        RemoveHandler p.AddedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of WaterPumpSpec))
        RemoveHandler p.RemovedSpecification, AddressOf OnStructureChanged(Of ISpecified(Of WaterPumpSpec))
    End Sub

    ''' <summary>
    ''' Empty overridable hook, kept paired with RemoveReservoirHandlers so a subclass can attach
    ''' and detach reservoir handlers symmetrically.
    ''' </summary>
    Protected Overridable Sub AddReservoirHandlers(ByVal wr As WaterReservoir)
    End Sub

    Protected Overridable Sub RemoveReservoirHandlers(ByVal wr As WaterReservoir)
    End Sub

#Region "Event-Handlers"

#Region "Pipes"
    ''' <summary>
    ''' Uniqueness is checked only against myPipes, so a pipe name is compared with other pipes and
    ''' not with valves or pumps. Example: adding a second pipe "P1" while one named "P1" exists
    ''' cancels the add with an error-category reason, and the item never enters the list.
    ''' </summary>
    Private Sub me_AddingWaterPipe(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifyingListEventArgs(Of WaterPipe))
        'Makes sure that another pipe with this name doesn't already exist in myPipes.
        If Not CheckIDUniqueness(args.Item.StringID, myPipes) Then _
            args.CancelWithReason(args.Item.TypeName + " names must be unique and one with the name """ + args.Item.StringID + """ already exists in the design option.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Runs once a pipe is in the list, with args that carry an undo pack. Subscriptions come first
    ''' so later steps see a fully wired pipe. After the structural change is reported, every pump
    ''' and then every valve is told about the new pipe through the same args, so their reactions
    ''' can join the same undo step.
    ''' </summary>
    Private Sub me_AddedWaterPipe(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
        AddHandler args.Item.ChangingStringID, AddressOf pipe_ChangingStringID
        AddPipeHandlers(args.Item)
        OnStructureChanged(args)

        For Each v As WaterPump In Pumps
            v.OnWaterPipeAddedToOwner(args)
        Next
        For Each v As WaterValve In Valves
            v.OnWaterPipeAddedToOwner(args)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the add handler: it detaches the same handlers and reports the structural change. It
    ''' then calls OnDeleted with the removal's undo pack so deletion side effects are undone with
    ''' the removal, and finally lets each pump and valve react to the lost pipe.
    ''' </summary>
    Private Sub me_RemovedWaterPipe(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
        RemoveHandler args.Item.ChangingStringID, AddressOf pipe_ChangingStringID
        RemovePipeHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)

        For Each v As WaterPump In Me.Pumps
            v.OnWaterPipeRemovedFromOwner(args)
        Next
        For Each v As WaterValve In Me.Valves
            v.OnWaterPipeRemovedFromOwner(args)
        Next
    End Sub
#End Region 'Pipes

#Region "Reservoirs"
    ''' <summary>
    ''' Same per-list name check as for pipes, applied only to myReservoirs.
    ''' </summary>
    Private Sub me_AddingWaterReservoir(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifyingListEventArgs(Of WaterReservoir))
        'Makes sure that another reservoir with this name doesn't already exist in myReservoirs.  
        'WaterNetwork names must be unique.
        If Not CheckIDUniqueness(args.Item.StringID, myReservoirs) Then _
            args.CancelWithReason(args.Item.TypeName + " names must be unique and one with the name """ + args.Item.StringID + """ already exists in the design option.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Bound directly to the raw list event (no undo pack); it only subscribes to the reservoir's
    ''' StringID changes.
    ''' </summary>
    Private Sub myReservoirs_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterReservoir)) Handles myReservoirs.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
    End Sub

    Private Sub myReservoirs_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterReservoir)) Handles myReservoirs.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
    End Sub

    ''' <summary>
    ''' Wires the reservoir after an undo-aware add and reports the structural change; the per-type
    ''' hook is overridable and empty here.
    ''' </summary>
    Private Sub me_AddedWaterReservoir(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
        AddHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
        AddReservoirHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Tear-down order matches the pipe case: detach, report the structure change, then OnDeleted
    ''' with the same undo pack.
    ''' </summary>
    Private Sub me_RemovedWaterReservoir(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir))
        RemoveHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
        RemoveReservoirHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region 'Reservoirs

#Region "Valves"
    ''' <summary>
    ''' Name check limited to myValves; a duplicate StringID cancels with an error-category reason.
    ''' </summary>
    Private Sub me_AddingWaterValve(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifyingListEventArgs(Of WaterValve))
        'Makes sure that another valve with this name doesn't already exist in myValves.
        'WaterNetwork names must be unique.
        If Not CheckIDUniqueness(args.Item.StringID, myValves) Then _
            args.CancelWithReason(args.Item.TypeName + " names must be unique and one with the name """ + args.Item.StringID + """ already exists in the design option.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Raw list event for valves: it only keeps the StringID-change subscription in step with
    ''' membership.
    ''' </summary>
    Private Sub myValves_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterValve)) Handles myValves.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
    End Sub

    Private Sub myValves_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterValve)) Handles myValves.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
    End Sub

    ''' <summary>
    ''' Undo-aware add for valves: attaches the ID-change handler and the valve handlers, then
    ''' reports the structural change.
    ''' </summary>
    Private Sub me_AddedWaterValve(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve))
        AddHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
        AddValveHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Undo-aware removal for valves: detaches in the same pattern and passes the undo pack to
    ''' OnDeleted.
    ''' </summary>
    Private Sub me_RemovedWaterValve(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve))
        RemoveHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
        RemoveValveHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region 'Valves

#Region "Storage Tanks"
    ''' <summary>
    ''' Name check limited to myTanks; on a duplicate, the cancel reason names the item's TypeName
    ''' and the clashing StringID.
    ''' </summary>
    Private Sub me_AddingWaterTank(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifyingListEventArgs(Of WaterStorageTank))
        'Makes sure that another tank with this name doesn't already exist in myTanks.  
        'WaterNetwork names must be unique.
        If Not CheckIDUniqueness(args.Item.StringID, myTanks) Then _
            args.CancelWithReason(args.Item.TypeName + " names must be unique and one with the name """ + args.Item.StringID + """ already exists in the design option.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Keeps the tank's StringID-change subscription tied to membership in myTanks.
    ''' </summary>
    Private Sub myTanks_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterStorageTank)) Handles myTanks.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf tank_ChangingStringID
    End Sub

    Private Sub myTanks_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterStorageTank)) Handles myTanks.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf tank_ChangingStringID
    End Sub
#End Region ' Storage Tanks

#Region "Pumps"
    ''' <summary>
    ''' Name check limited to myPumps; a duplicate StringID cancels the add before it happens.
    ''' </summary>
    Private Sub me_AddingWaterPump(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifyingListEventArgs(Of WaterPump))
        'Makes sure that another pump with this name doesn't already exist in myPumps.
        'WaterNetwork names must be unique.
        If Not CheckIDUniqueness(args.Item.StringID, myPumps) Then _
            args.CancelWithReason(args.Item.TypeName + " names must be unique and one with the name """ + args.Item.StringID + """ already exists in the design option.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Raw list event for pumps: it attaches only the StringID-change handler.
    ''' </summary>
    Private Sub myPumps_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterPump)) Handles myPumps.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
    End Sub

    Private Sub myPumps_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of WaterPump)) Handles myPumps.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
    End Sub

    ''' <summary>
    ''' Undo-aware add for pumps: AddPumpHandlers makes pump specification changes count as
    ''' structural changes.
    ''' </summary>
    Private Sub me_AddedWaterPump(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
        AddHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
        AddPumpHandlers(args.Item)
        OnStructureChanged(args)
    End Sub

    ''' <summary>
    ''' Undo-aware removal for pumps: detaches the specification handlers before OnDeleted receives
    ''' the undo pack.
    ''' </summary>
    Private Sub me_RemovedWaterPump(ByVal sender As WaterNetworkDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump))
        RemoveHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
        RemovePumpHandlers(args.Item)
        OnStructureChanged(args)
        args.Item.OnDeleted(args.UndoPack)
    End Sub
#End Region 'Pumps

#Region "IComplexOption Implementations"

#Region "Taboo Realizations"

    ''' <summary>
    ''' AddingTabooRealizationEvent is the event's hidden backing delegate, so the context is built
    ''' and the event raised only when a handler is attached. With no subscribers, the add goes
    ''' ahead without a context.
    ''' </summary>
    Private Sub myTabooReals_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AddingItem
        If AddingTabooRealizationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of WaterNetworkDesignOption)(Me, "disallowed realization " + args.Item)
            RaiseEvent AddingTabooRealization(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the list's post-add notification unchanged, with Me as sender.
    ''' </summary>
    Private Sub myTabooReals_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AfterAddingItem
        RaiseEvent AfterAddingTabooRealization(Me, args)
    End Sub

    ''' <summary>
    ''' The property-change notice fires before the undo check, so bindings refresh even when no
    ''' undo pack is resolved. When ResolveUndoPack returns Nothing, no undo record is made and
    ''' AddedTabooRealization is not raised, so me_AddedTabooRealization's cache update does not run
    ''' for that add.
    ''' </summary>
    Private Sub myTabooReals_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of String)) Handles myTabooReals.AddedItem
        RaisePropertyChanged("TabooRealizationTags")
        Dim up As IUndoPack = myTabooReals.ResolveUndoPack(Me.AddedTabooRealizationEvent)
        If up Is Nothing Then Return
        ' Records the item and its index, so undoing removes the tag from the exact position it
        ' was inserted at.
        up.Add(New UndoableListInsert(Of String)(myTabooReals, args.Item, args.Index, "Add disallowed realization " + args.Item + " to " + GetTypeAndIDString() + "."))

        RaiseEvent AddedTabooRealization(Me, New ModifiedListWithUndoEventArgs(Of String)(args, up))
    End Sub

    ''' <summary>
    ''' Forwards a cancelled add so listeners of the option learn why the tag was refused.
    ''' </summary>
    Private Sub myTabooReals_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myTabooReals.AddItemCanceled
        RaiseEvent AddTabooRealizationCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Like the adding handler, it builds a removal context only when a RemovingTabooRealization
    ''' handler exists.
    ''' </summary>
    Private Sub myTabooReals_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myTabooReals.RemovingItem
        If RemovingTabooRealizationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WaterNetworkDesignOption)(Me, "disallowed realization " + args.Item)
            RaiseEvent RemovingTabooRealization(Me, args)
        End If
    End Sub

    Private Sub myTabooReals_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myTabooReals.AfterRemovingItem
        RaiseEvent AfterRemovingTabooRealization(Me, args)
    End Sub

    ''' <summary>
    ''' Same order as the add case: the property change always fires, then the undo record and the
    ''' RemovedTabooRealization event are skipped when no undo pack resolves.
    ''' </summary>
    Private Sub myTabooReals_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of String)) Handles myTabooReals.RemovedItem
        RaisePropertyChanged("TabooRealizationTags")
        Dim up As IUndoPack = myTabooReals.ResolveUndoPack(Me.RemovedTabooRealizationEvent)
        If up Is Nothing Then Return
        ' The removed item and its former index are kept so undo can reinsert the tag where it
        ' was.
        up.Add(New CheckedUndoableListRemove(Of String)(myTabooReals, args.Item, args.Index, "Remove disallowed realization " + args.Item + " from " + GetTypeAndIDString() + "."))

        RaiseEvent RemovedTabooRealization(Me, New ModifiedListWithUndoEventArgs(Of String)(args, up))
    End Sub

    Private Sub myTabooReals_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myTabooReals.RemoveItemCanceled
        RaiseEvent RemoveTabooRealizationCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Creating a blank entry through the list is refused with an ApplicationError; tags can only
    ''' be added from existing values.
    ''' </summary>
    Private Sub myTabooReals_CreateNewItem(ByVal forList As Object, ByRef item As String) Handles myTabooReals.CreateNewItem
        Throw New ApplicationError("The WaterNetworkDesignOption class cannot create disallowed realization strings.  It can only reference those already created during an enumeration.")
    End Sub

    ''' <summary>
    ''' If the cache of allowed realizations has been built, the realization matching the new tag
    ''' leaves it. Example: adding tag "R3" removes FindRealization("R3") from the cache, and then
    ''' earlier realizations are invalidated with reason TabooAdded. If the cache is Nothing, only
    ''' the invalidation happens.
    ''' </summary>
    Private Sub me_AddedTabooRealization(ByVal sender As IComplexOption, ByVal args As ModifiedListWithUndoEventArgs(Of String))
        If _cachedNonTabooReals IsNot Nothing Then _cachedNonTabooReals.Remove(FindRealization(args.Item))
        InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.TabooAdded)
    End Sub

    ''' <summary>
    ''' Reverse of the add case: the realization matching the tag returns to the built cache, and
    ''' invalidation uses reason TabooRemoved.
    ''' </summary>
    Private Sub me_RemovedTabooRealization(ByVal sender As IComplexOption, ByVal args As ModifiedListWithUndoEventArgs(Of String))
        If _cachedNonTabooReals IsNot Nothing Then _cachedNonTabooReals.Add(FindRealization(args.Item))
        InvalidatePreviousRealizations(args, InvalidateRealizationsEventArgs.ReasonEnum.TabooRemoved)
    End Sub

#End Region 'Taboo Realizations

#End Region 'IComplexOption Implementations

#End Region 'Event-Handlers
#End Region 'Methods

#Region "Methods"

    ''' <summary>
    ''' Binds each of the six lists to its public property name (via NameOf), a type label and a
    ''' factory. Each factory builds a new component in Me.WaterNetwork, named by GenerateTempName
    ''' from a type prefix and the current contents of that component's own list.
    ''' </summary>
    Private Sub TieAllCollections()
        'Sets up the collection packagings for myPipes.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterPipe)(Me, Me.myPipes, NameOf(Pipes), "WaterPipe",
                                                                             Function()

                                                                                 ' The name is generated against myPipes only,
                                                                                 ' matching the per-list uniqueness check in
                                                                                 ' me_AddingWaterPipe.
                                                                                 Return New WaterPipe(Me.WaterNetwork,
                                                                                                       GenerateTempName(Of WaterPipe)("Pipe", 1, Me.myPipes, False, False))

                                                                             End Function)

        'Sets up the collection packagings for myReservoirs.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterReservoir)(Me, Me.myReservoirs, NameOf(Reservoirs), "WaterReservoir",
                                                                                      Function()

                                                                                          Return New WaterReservoir(Me.WaterNetwork,
                                                                          GenerateTempName(Of WaterReservoir)("Reservoir", 1, Me.myReservoirs, False, False))

                                                                                      End Function)

        'Sets up the collection packagings for myValves.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterValve)(Me, Me.myValves, NameOf(Valves), "WaterValve",
                                                                           Function()

                                                                               Return New WaterValve(Me.WaterNetwork,
                                                                 GenerateTempName(Of WaterValve)("Valve", 1, Me.myValves, False, False))

                                                                           End Function)

        'Sets up the collection packagings for myTanks.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterStorageTank)(Me, Me.myTanks, NameOf(Tanks), "WaterStorageTank",
                                                                           Function()

                                                                               Return New WaterStorageTank(Me.WaterNetwork,
                                                                 GenerateTempName(Of WaterStorageTank)("Tank", 1, Me.myTanks, False, False))

                                                                           End Function)

        'Sets up the collection packagings for myJunctions.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterJunction)(Me, Me.myJunctions, NameOf(Junctions), "WaterJunction",
                                                                                      Function()

                                                                                          Return New WaterJunction(Me.WaterNetwork,
                                                                 GenerateTempName(Of WaterJunction)("Junction", 1, Me.myJunctions, False, False))

                                                                                      End Function)

        ' Pumps are tied last with the same pattern; their generated names are checked against
        ' myPumps.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetworkDesignOption, WaterPump)(Me, Me.myPumps, NameOf(Pumps), "WaterPump",
                                                                            Function()

                                                                                Return New WaterPump(Me.WaterNetwork,
                                                                 GenerateTempName(Of WaterPump)("Pump", 1, Me.myPumps, False, False))

                                                                            End Function)
    End Sub

    ''' <summary>
    ''' Suspends source-node management on every pump and then every valve currently in the lists;
    ''' ResumeAllSourceNodeManagement must follow over the same members to restore it.
    ''' </summary>
    Private Sub SuspendAllSourceNodeManagement()
        For Each p As WaterPump In Me.Pumps
            p.SuspendSourceNodeManagement()
        Next

        For Each v As WaterValve In Me.Valves
            v.SuspendSourceNodeManagement()
        Next
    End Sub

    ''' <summary>
    ''' Resumes in the same pump-then-valve order; an item added between suspend and resume was
    ''' never suspended but is still resumed here.
    ''' </summary>
    Private Sub ResumeAllSourceNodeManagement()
        For Each p As WaterPump In Me.Pumps
            p.ResumeSourceNodeManagement()
        Next

        For Each v As WaterValve In Me.Valves
            v.ResumeSourceNodeManagement()
        Next
    End Sub

    ''' <summary>
    ''' Returns each distinct microgrid's flag as it was before this call, then forces every pump's
    ''' microgrid to frozen. Capacity Pumps.Count is an upper bound, since several pumps may share
    ''' one microgrid.
    ''' </summary>
    Private Function FreezeNecessaryMicrogridLineNames() As Common.Collections.IReadOnlyDictionary(Of Microgrid, Boolean)
        Dim freezeMap As New Common.Collections.Dictionary(Of Microgrid, Boolean)(Me.Pumps.Count)

        'Freeze all Microgrid LineNames to prevent corruption
        For Each p As WaterPump In Me.Pumps
            ' Only the first pump on a microgrid records its flag. Example: pumps A and B on
            ' microgrid M with FreezeLineNames False: A records False and sets True, and B finds M
            ' already present. The map keeps M to False instead of the True A just set.
            If Not freezeMap.ContainsKey(p.Microgrid) Then freezeMap.Add(p.Microgrid, p.Microgrid.FreezeLineNames)
            p.Microgrid.FreezeLineNames = True
        Next

        Return freezeMap
    End Function

    ''' <summary>
    ''' Restores each microgrid's recorded flag; it must receive the map from
    ''' FreezeNecessaryMicrogridLineNames so microgrids that were already frozen stay frozen.
    ''' </summary>
    Private Sub UnfreezeAllMicrogridLineNames(ByVal freezeMap As Common.Collections.IReadOnlyDictionary(Of Microgrid, Boolean))
        For Each kvp As KeyValuePair(Of Microgrid, Boolean) In freezeMap
            kvp.Key.FreezeLineNames = kvp.Value
        Next
    End Sub

    ''' <summary>
    ''' Snapshot of each pump's current WaterSourceNode keyed by pump; 8 is only an initial
    ''' capacity, and Add would reject the same pump twice.
    ''' </summary>
    Private Function MakePumpSourceMap() As Common.Databinding.UIDDictionary(Of WaterPump, IWaterNode)
        Dim srcMap As Common.Databinding.UIDDictionary(Of WaterPump, IWaterNode) = New Common.Databinding.UIDDictionary(Of WaterPump, IWaterNode)(8)

        'Make maps of the pump and valve source nodes:
        For Each p As WaterPump In Me.Pumps
            srcMap.Add(p, p.WaterSourceNode)
        Next

        Return srcMap
    End Function

    ''' <summary>
    ''' Valve counterpart of MakePumpSourceMap, capturing OperationSourceNode instead.
    ''' </summary>
    Private Function MakeValveSourceMap() As Common.Databinding.UIDDictionary(Of WaterValve, IWaterNode)
        Dim srcMap As Common.Databinding.UIDDictionary(Of WaterValve, IWaterNode) = New Common.Databinding.UIDDictionary(Of WaterValve, IWaterNode)(8)

        For Each v As WaterValve In Me.Valves
            srcMap.Add(v, v.OperationSourceNode)
        Next

        Return srcMap
    End Function

    ''' <summary>
    ''' Writes each recorded node back through the undo-aware indexed setter, so the restoration is
    ''' recorded in the given undo pack.
    ''' </summary>
    Private Sub ReApplyPumpSourceNodes(ByVal pumpSrcMap As Common.Collections.IDictionary(Of WaterPump, IWaterNode), ByVal undos As IUndoPack)
        For Each kvp As KeyValuePair(Of WaterPump, IWaterNode) In pumpSrcMap
            kvp.Key.WaterSourceNode(undos) = kvp.Value
        Next
    End Sub

    ''' <summary>
    ''' Valve counterpart: it restores OperationSourceNode values through the same undo-aware setter
    ''' pattern.
    ''' </summary>
    Private Sub ReApplyValveSourceNodes(ByVal valveSrcMap As Common.Collections.IDictionary(Of WaterValve, IWaterNode), ByVal undos As IUndoPack)
        For Each kvp As KeyValuePair(Of WaterValve, IWaterNode) In valveSrcMap
            kvp.Key.OperationSourceNode(undos) = kvp.Value
        Next
    End Sub

    ''' <summary>
    ''' Linear search over any number of collections that matches by GUIDEquals rather than
    ''' reference. It returns True at the first match and False when no collection is passed, all
    ''' are empty, or nothing matches.
    ''' </summary>
    Private Shared Function FindAsset(ByVal asset As IUniquelyIdentified, ByVal ParamArray inCols() As IEnumerable(Of IUniquelyIdentified)) As Boolean
        For Each d As IEnumerable(Of IUniquelyIdentified) In inCols
            For Each b As IUniquelyIdentified In d
                If b.GUIDEquals(asset) Then Return True
            Next
        Next
        Return False
    End Function

#End Region 'Methods

End Class
