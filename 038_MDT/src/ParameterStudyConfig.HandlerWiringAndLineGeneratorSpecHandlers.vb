' Keeps per-entity specification selections for a parameter study and relays change notifications
' from those selection lists to this object's own events. Each component kind has a dictionary
' that maps an entity to a list of specs. The generic Try helpers cast an untyped entity and spec
' to one kind's types and then read, add, remove or clear that entity's list, returning False when
' the cast fails. TryAddHandlers makes sure an entity has a list and hooks that list's eight
' events to handlers chosen by name, and RemoveHandlers unhooks them again for every list in every
' dictionary. The handlers put an addition or removal context on the arguments, wrap finished
' inserts and removals in undo packs, and re-raise each notification with this object as sender.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util

Partial Public Class ParameterStudyConfig

#Region "Event Handler Addition"

    ''' <summary>
    ''' Walks every selection dictionary and detaches the handlers that AddAllHandlers attached, so
    ''' this object stops receiving list events. Each string must equal the list name used when the
    ''' handlers were added, because it forms the handler names.
    ''' </summary>
    Public Sub RemoveHandlers()
        'Line Spec Sels----------------------------------------------
        RemoveHandlers(Of Line, LineSpec)("myLineSpecs", LineSelections)
        'DieselGens---------------------------------------------------------
        RemoveHandlers(Of DieselGenerator, DieselGeneratorSpec)("myDieselGenSpecs", DieselGeneratorSelections)
        'PropaneGens---------------------------------------------------------
        RemoveHandlers(Of PropaneGenerator, PropaneGeneratorSpec)("myPropaneGenSpecs", PropaneGeneratorSelections)
        'Switch Sels-------------------------------------------------
        RemoveHandlers(Of Switch, SwitchSpec)("mySwitchSpecs", SwitchSelections)
        'NGGens-------------------------------------------------------
        RemoveHandlers(Of NaturalGasGenerator, NaturalGasGeneratorSpec)("myNGGeneratorSpecs", NaturalGasGeneratorSelections)
        'WindGens-------------------------------------------------------
        RemoveHandlers(Of WindGenerator, WindGeneratorSpec)("myWindGeneratorSpecs", WindGeneratorSelections)
        'Hydro Gens---------------------------------------------------
        RemoveHandlers(Of HydroGenerator, HydroGeneratorSpec)("myHydroGeneratorSpecs", HydroGeneratorSelections)
        'SolarGens---------------------------------------------------
        RemoveHandlers(Of SolarGenerator, SolarGeneratorSpec)("mySolarGeneratorSpecs", SolarGeneratorSelections)
        'UPSs---------------------------------------------------------
        RemoveHandlers(Of UninterruptiblePowerSupply, UPSSpec)("myUPSSpecs", UPSSelections)
        'Inverters----------------------------------------------------
        RemoveHandlers(Of Inverter, InverterSpec)("myInverterSpecs", InverterSelections)
        'Transformer Sels-------------------------------------------------
        RemoveHandlers(Of Transformer, TransformerSpec)("myTransformerSpecs", TransformerSelections)
        'Diesel Tanks-------------------------------------------------
        RemoveHandlers(Of DieselTank, DieselTankSpec)("myDieselTankSpecs", DieselTankSelections)
        'Propane Tanks-------------------------------------------------
        RemoveHandlers(Of PropaneTank, PropaneTankSpec)("myPropaneTankSpecs", PropaneTankSelections)
        'Batteries----------------------------------------------------
        RemoveHandlers(Of Battery, BatterySpec)("myBatterySpecs", BatterySelections)
        'Design Options---------------------------------------------------
        RemoveHandlers(Of IComplexOption, IComplexOptionRealization)("myDesignOptionRealizations", DesignOptionSelections)
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when entity is not an EntityT. Otherwise it makes sure the
    ''' entity has an undo-aware list in fromRec, creating and registering an empty one if needed,
    ''' and then attaches this object's handlers to that list.
    ''' </summary>
    Private Function TryAddHandlers(Of EntityT As Class, SpecT As Specification)(
                                    entity As [Object],
                                    listName As String,
                                    fromRec As IDictionary(Of EntityT, IList(Of SpecT))) As Boolean
        Dim ent As EntityT = TryCast(entity, EntityT)
        If ent Is Nothing Then Return False

        ' An entry only counts here if it is the undo-aware binding list; GetListForEntity yields
        ' Nothing both when the key is absent and when the stored list is some other IList type.
        Dim bl As UIDObservableKeyedBindingListWithUndo(Of SpecT) = GetListForEntity(ent, fromRec)
        If bl Is Nothing Then
            bl = New UIDObservableKeyedBindingListWithUndo(Of SpecT)()
            fromRec.Add(ent, bl)
        End If

        ' Wiring happens on every successful call, including when the list already existed.
        AddAllHandlers(listName, bl)

        Return True
    End Function

    ''' <summary>
    ''' Binds the list's eight add and remove events to methods named listName, an underscore and
    ''' the event name; for listName "myLineSpecs" the AddingItem event goes to
    ''' myLineSpecs_AddingItem. The pairing is built from plain strings, so the compiler does not
    ''' check it when a handler or a list name is renamed.
    ''' </summary>
    Private Sub AddAllHandlers(listName As String, list As [Object])
        AddEventHandler(list, Me, "AddingItem", listName + "_AddingItem")
        AddEventHandler(list, Me, "AddedItem", listName + "_AddedItem")
        AddEventHandler(list, Me, "AfterAddingItem", listName + "_AfterAddingItem")
        AddEventHandler(list, Me, "AddItemCanceled", listName + "_AddItemCanceled")
        AddEventHandler(list, Me, "RemovingItem", listName + "_RemovingItem")
        AddEventHandler(list, Me, "RemovedItem", listName + "_RemovedItem")
        AddEventHandler(list, Me, "AfterRemovingItem", listName + "_AfterRemovingItem")
        AddEventHandler(list, Me, "RemoveItemCanceled", listName + "_RemoveItemCanceled")
    End Sub

    ''' <summary>
    ''' Unhooks the same eight name-paired handlers from every entity's list in fromRec. Entries
    ''' whose value is not the undo-aware binding list are skipped, which matches the only kind of
    ''' list that TryAddHandlers wires.
    ''' </summary>
    Private Sub RemoveHandlers(Of EntityT, SpecT As IUniquelyIdentified)(
                                listName As String, fromRec As IDictionary(Of EntityT, IList(Of SpecT)))

        For Each kvp As KeyValuePair(Of EntityT, IList(Of SpecT)) In fromRec
            Dim list As UIDObservableKeyedBindingListWithUndo(Of SpecT) =
                TryCast(kvp.Value, UIDObservableKeyedBindingListWithUndo(Of SpecT))
            If list IsNot Nothing Then
                RemoveEventHandler(list, Me, "AddingItem", listName + "_AddingItem")
                RemoveEventHandler(list, Me, "AddedItem", listName + "_AddedItem")
                RemoveEventHandler(list, Me, "AfterAddingItem", listName + "_AfterAddingItem")
                RemoveEventHandler(list, Me, "AddItemCanceled", listName + "_AddItemCanceled")
                RemoveEventHandler(list, Me, "RemovingItem", listName + "_RemovingItem")
                RemoveEventHandler(list, Me, "RemovedItem", listName + "_RemovedItem")
                RemoveEventHandler(list, Me, "AfterRemovingItem", listName + "_AfterRemovingItem")
                RemoveEventHandler(list, Me, "RemoveItemCanceled", listName + "_RemoveItemCanceled")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a pair whose first value says whether the entity is an EntityT and whose second is
    ''' the entity's first selected spec. A matching entity with no list, or with an empty list,
    ''' still yields True paired with Nothing, so callers must test the spec as well as the flag.
    ''' Only a failed cast gives False.
    ''' </summary>
    Private Shared Function TryGetSpecForEntity(Of EntityT As Class, SpecT As Specification) _
                                   (entity As IEntity,
                                    sels As IDictionary(Of EntityT, IList(Of SpecT))) As Pair(Of Boolean, SpecT)

        Dim ent As EntityT = TryCast(entity, EntityT)
        If ent Is Nothing Then Return MakePair(False, CType(Nothing, SpecT))

        Dim bl As UIDObservableKeyedBindingListWithUndo(Of SpecT) = GetListForEntity(ent, sels)
        If bl IsNot Nothing AndAlso bl.Count() > 0 Then
            Return MakePair(True, bl.Item(0))
        Else
            Return MakePair(True, CType(Nothing, SpecT))
        End If
    End Function

    ''' <summary>
    ''' Empties the entity's selection list but leaves the dictionary entry, and any handlers on it,
    ''' in place. Returns True for any entity of kind EntityT, even one with no list, and False only
    ''' when the cast fails.
    ''' </summary>
    Private Shared Function TryRemoveAllSpecifications(Of EntityT As Class, SpecT As Specification) _
                             (entity As IEntity, sels As IDictionary(Of EntityT, IList(Of SpecT))) As Boolean

        Dim ent As EntityT = TryCast(entity, EntityT)
        If ent Is Nothing Then Return False

        Dim bl As UIDObservableKeyedBindingListWithUndo(Of SpecT) = GetListForEntity(ent, sels)
        If bl IsNot Nothing Then bl.Clear()

        Return True
    End Function

    ''' <summary>
    ''' Both the entity and the spec must cast to this kind's types; a spec of another kind gives
    ''' False rather than an error. When both casts succeed the result is that of RemoveSelection,
    ''' which is always True.
    ''' </summary>
    Private Shared Function TryRemoveSpecification(Of EntityT As Class, SpecT As Specification) _
                                                  (entity As [Object], spec As Specification,
                                                   sels As IDictionary(Of EntityT, IList(Of SpecT))) As Boolean
        Dim ent As EntityT = TryCast(entity, EntityT)
        Dim sp As SpecT = TryCast(spec, SpecT)
        If (ent IsNot Nothing AndAlso sp IsNot Nothing) Then Return RemoveSelection(ent, sp, sels)
        Return False
    End Function

    ''' <summary>
    ''' True only when both casts succeed, the entity has a list, and that list contains the spec.
    ''' </summary>
    Private Shared Function CheckContainsSpec(Of EntityT As Class, SpecT As Specification) _
                                             (entity As [Object], spec As Specification,
                                             sels As IDictionary(Of EntityT, IList(Of SpecT))) As Boolean
        Dim ent As EntityT = TryCast(entity, EntityT)
        Dim sp As SpecT = TryCast(spec, SpecT)
        If (ent Is Nothing OrElse sp Is Nothing) Then Return False
        Return ContainsSelection(ent, sp, sels)
    End Function

    ''' <summary>
    ''' Adds spec to the entity's selections when both casts succeed; a mismatch in either one
    ''' returns False and changes nothing.
    ''' </summary>
    Private Shared Function TryAddSpecification(Of EntityT As Class, SpecT As Specification) _
                                               (entity As [Object], spec As Specification,
                                                sels As IDictionary(Of EntityT, IList(Of SpecT))) As Boolean
        Dim ent As EntityT = TryCast(entity, EntityT)
        Dim sp As SpecT = TryCast(spec, SpecT)
        If (ent Is Nothing OrElse sp Is Nothing) Then Return False
        Return AddSelection(ent, sp, sels)
    End Function

    ''' <summary>
    ''' Appends to the existing list when the entity already has one, so that list's own add events
    ''' fire and reach any wired handlers. For an entity with no entry it builds a new undo-aware
    ''' list with the spec already in it and stores that. No handlers are attached to the new list
    ''' until TryAddHandlers runs for the entity, so this first add is not reported through this
    ''' object's handlers. Always returns True.
    ''' </summary>
    Private Shared Function AddSelection(Of T, SpecT As Specification) _
                                        (entity As T, spec As SpecT,
                                         dic As IDictionary(Of T, IList(Of SpecT))) As Boolean

        Dim selectionsForT As IList(Of SpecT) = Nothing
        If dic.TryGetValue(entity, selectionsForT) Then
            selectionsForT.Add(spec)
        Else
            Dim bl As New UIDObservableKeyedBindingListWithUndo(Of SpecT)
            bl.Add(spec)
            selectionsForT = bl
            dic.Add(entity, selectionsForT)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes spec from the entity's list when one exists. Always returns True, whether or not the
    ''' entity had a list or the spec was in it, so the result does not tell whether anything was
    ''' removed.
    ''' </summary>
    Private Shared Function RemoveSelection(Of T, SpecT As Specification) _
                                           (entity As T, spec As SpecT,
                                            dic As IDictionary(Of T, IList(Of SpecT))) As Boolean

        Dim selectionsForT As IList(Of SpecT) = Nothing
        If dic.TryGetValue(entity, selectionsForT) Then
            selectionsForT.Remove(spec)
        End If

        Return True
    End Function


    Private Shared Function ContainsSelection(Of T, SpecT As Specification) _
                                             (entity As T, spec As SpecT,
                                              dic As IDictionary(Of T, IList(Of SpecT))) As Boolean

        Dim selectionsForT As IList(Of SpecT) = Nothing
        ' The IsNot Nothing test covers a key stored with a Nothing list, and AndAlso
        ' short-circuits so Contains is never called on a missing list.
        Return dic.TryGetValue(entity, selectionsForT) AndAlso selectionsForT IsNot Nothing _
               AndAlso selectionsForT.Contains(spec)
    End Function


    ''' <summary>
    ''' Returns the entity's list only if it is a UIDObservableKeyedBindingListWithUndo. An absent
    ''' key leaves selectionsForT as Nothing, and TryCast of Nothing, or of any other IList type,
    ''' also gives Nothing.
    ''' </summary>
    Private Shared Function GetListForEntity(Of T, SpecT As Specification) _
                                            (entity As T, dic As IDictionary(Of T, IList(Of SpecT))) _
                                            As UIDObservableKeyedBindingListWithUndo(Of SpecT)
        Dim selectionsForT As IList(Of SpecT) = Nothing
        dic.TryGetValue(entity, selectionsForT)

        Return TryCast(selectionsForT, UIDObservableKeyedBindingListWithUndo(Of SpecT))
    End Function

#End Region

#Region "Selection List Event Handlers"

    ''' <summary>
    ''' Runs before a line spec is added. The backing field AddingLineSpecEvent is Nothing when
    ''' there are no subscribers, and then no addition context is built at all. Otherwise the
    ''' context is stored on args before listeners run, so they receive the same args object that
    ''' the list passed in.
    ''' </summary>
    Private Sub myLineSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of LineSpec))
        If AddingLineSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)
        RaiseEvent AddingLineSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Relays the after-adding notification unchanged, with this object as sender instead of the
    ''' list.
    ''' </summary>
    Private Sub myLineSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of LineSpec))
        RaiseEvent AfterAddingLineSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Builds the undo record for the insert through UtilFuncs, passing the list, the current
    ''' AddedLineSpec delegate and the args, and then always raises AddedLineSpec with that pack.
    ''' The diesel and propane handlers below get their pack through ResolveUndoPack instead and
    ''' skip raising when it is Nothing.
    ''' </summary>
    Private Sub myLineSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of LineSpec))
        Dim undoPack As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of LineSpec)), AddedLineSpecEvent, args, "Parameter Study", "")
        RaiseEvent AddedLineSpec(Me, New ModifiedListWithUndoEventArgs(Of LineSpec)(args, undoPack))
    End Sub

    Private Sub myLineSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LineSpec))
        RaiseEvent AddLineSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Same pattern as the adding handler: no removal context is built unless RemovingLineSpec has
    ''' subscribers.
    ''' </summary>
    Private Sub myLineSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of LineSpec))
        If RemovingLineSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)
        RaiseEvent RemovingLineSpec(Me, args)
    End Sub

    Private Sub myLineSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of LineSpec))
        RaiseEvent AfterRemovingLineSpec(Me, args)
    End Sub

    ''' <summary>
    ''' The sender must be the undo-aware list, because CType throws on any other type;
    ''' TryAddHandlers only wires lists of that type.
    ''' </summary>
    Private Sub myLineSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of LineSpec))
        Dim list As UIDObservableKeyedBindingListWithUndo(Of LineSpec) =
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of LineSpec))
        ' ResolveUndoPack receives the RemovedLineSpec delegate. When it returns Nothing, no undo
        ' record is kept and RemovedLineSpec is not raised for this removal.
        Dim undoPack As IUndoPack = ResolveUndoPack(list, RemovedLineSpecEvent)

        If undoPack IsNot Nothing Then
            ' The record holds the list, the removed item, its former index and a removal context.
            undoPack.Add(New CheckedUndoableListRemove(Of LineSpec)(list, args.Item, args.Index,
                                                                    Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)))
            RaiseEvent RemovedLineSpec(Me, New ModifiedListWithUndoEventArgs(Of LineSpec)(args, undoPack))
        End If
    End Sub

    Private Sub myLineSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LineSpec))
        RaiseEvent RemoveLineSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Diesel generator counterpart of the line spec adding handler; the context is only built when
    ''' AddingDieselGenSpec has subscribers.
    ''' </summary>
    Private Sub myDieselGenSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
        If AddingDieselGenSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)
        RaiseEvent AddingDieselGenSpec(Me, args)
    End Sub

    Private Sub myDieselGenSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
        RaiseEvent AfterAddingDieselGenSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Unlike the line spec handler, the insert record is built here. ResolveUndoPack supplies the
    ''' pack, an UndoableListInsert holding the list, item, index and an addition context is
    ''' appended to it, and only then is the event raised. When the pack is Nothing the addition is
    ''' neither recorded nor announced.
    ''' </summary>
    Private Sub myDieselGenSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of DieselGeneratorSpec))
        Dim list As UIDObservableKeyedBindingListWithUndo(Of DieselGeneratorSpec) =
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of DieselGeneratorSpec))
        Dim undoPack As IUndoPack = ResolveUndoPack(list, AddedDieselGeneratorSpecEvent)

        If undoPack IsNot Nothing Then
            undoPack.Add(New UndoableListInsert(Of DieselGeneratorSpec)(list, args.Item, args.Index,
                                                                        Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)))
            RaiseEvent AddedDieselGeneratorSpec(Me, New ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' Cancellation notifications carry no undo data and are passed straight through with this
    ''' object as sender.
    ''' </summary>
    Private Sub myDieselGenSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
        RaiseEvent AddDieselGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Removal context is built only when RemovingDieselGeneratorSpec has subscribers, as for line
    ''' specs.
    ''' </summary>
    Private Sub myDieselGenSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
        If RemovingDieselGeneratorSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)
        RaiseEvent RemovingDieselGeneratorSpec(Me, args)
    End Sub

    Private Sub myDieselGenSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
        RaiseEvent AfterRemovingDieselGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Mirrors the line spec removal handler: a Nothing pack means the removal is neither recorded
    ''' nor raised.
    ''' </summary>
    Private Sub myDieselGenSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of DieselGeneratorSpec))
        Dim list As UIDObservableKeyedBindingListWithUndo(Of DieselGeneratorSpec) =
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of DieselGeneratorSpec))
        Dim undoPack As IUndoPack = ResolveUndoPack(list, RemovedDieselGeneratorSpecEvent)

        If undoPack IsNot Nothing Then
            undoPack.Add(New CheckedUndoableListRemove(Of DieselGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)))
            RaiseEvent RemovedDieselGeneratorSpec(Me, New ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec)(args, undoPack))
        End If
    End Sub

    Private Sub myDieselGenSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
        RaiseEvent RemoveDieselGenSpeceratorCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The propane generator handlers follow the same pattern as the diesel ones. Adding and
    ''' Removing set a context only when someone subscribes, Added and Removed record undo data and
    ''' raise only when a pack is resolved, and the other handlers are plain relays.
    ''' </summary>
    Private Sub myPropaneGenSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
        If AddingPropaneGenSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)
        RaiseEvent AddingPropaneGenSpec(Me, args)
    End Sub

    Private Sub myPropaneGenSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
        RaiseEvent AfterAddingPropaneGenSpec(Me, args)
    End Sub

    ''' <summary>
    ''' A Nothing pack from ResolveUndoPack suppresses both the undo record and
    ''' AddedPropaneGeneratorSpec.
    ''' </summary>
    Private Sub myPropaneGenSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of PropaneGeneratorSpec))
        Dim list As UIDObservableKeyedBindingListWithUndo(Of PropaneGeneratorSpec) =
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of PropaneGeneratorSpec))
        Dim undoPack As IUndoPack = ResolveUndoPack(list, AddedPropaneGeneratorSpecEvent)

        If undoPack IsNot Nothing Then
            undoPack.Add(New UndoableListInsert(Of PropaneGeneratorSpec)(list, args.Item, args.Index,
                                                                        Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)))
            RaiseEvent AddedPropaneGeneratorSpec(Me, New ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec)(args, undoPack))
        End If
    End Sub

    Private Sub myPropaneGenSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
        RaiseEvent AddPropaneGeneratorSpecCanceled(Me, args)
    End Sub

    Private Sub myPropaneGenSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
        If RemovingPropaneGeneratorSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)
        RaiseEvent RemovingPropaneGeneratorSpec(Me, args)
    End Sub

    Private Sub myPropaneGenSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneGeneratorSpec))
        RaiseEvent AfterRemovingPropaneGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Appends a checked remove record to the resolved pack before raising, so listeners get a pack
    ''' that already holds this removal.
    ''' </summary>
    Private Sub myPropaneGenSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of PropaneGeneratorSpec))
        Dim list As UIDObservableKeyedBindingListWithUndo(Of PropaneGeneratorSpec) =
            CType(sender, UIDObservableKeyedBindingListWithUndo(Of PropaneGeneratorSpec))
        Dim undoPack As IUndoPack = ResolveUndoPack(list, RemovedPropaneGeneratorSpecEvent)

        If undoPack IsNot Nothing Then
            undoPack.Add(New CheckedUndoableListRemove(Of PropaneGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext("Parameter Study", args)))
            RaiseEvent RemovedPropaneGeneratorSpec(Me, New ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec)(args, undoPack))
        End If
    End Sub

    Private Sub myPropaneGenSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
        RaiseEvent RemovePropaneGenSpeceratorCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Switch spec handlers use the same adding pattern, with no context built unless
    ''' AddingSwitchSpec has subscribers.
    ''' </summary>
    Private Sub mySwitchSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SwitchSpec))
        If AddingSwitchSpecEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)
        RaiseEvent AddingSwitchSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Relays the after-adding notification for switch specs unchanged, with this object as sender.
    ''' </summary>
    Private Sub mySwitchSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of SwitchSpec))
        RaiseEvent AfterAddingSwitchSpec(Me, args)
    End Sub

#End Region

End Class
