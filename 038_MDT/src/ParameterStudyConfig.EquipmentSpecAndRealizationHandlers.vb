' Relays change notifications from the equipment-spec lists and the design-option realization list
' to this class's own events, so outside code subscribes here and not to each inner list. Before a
' change, the Adding and Removing handlers attach an addition or removal context labelled
' "Parameter Study" to the args, but only when the matching event has subscribers, and then
' re-raise it. After a change, the Added and Removed handlers cast the sender to the undo-capable
' keyed list and ask ResolveUndoPack for a pack. They record an undoable insert or a checked
' remove in that pack and raise a with-undo event that carries the pack. The After and Canceled
' handlers forward their args unchanged, with this instance as the sender.
Imports System.Drawing.Design
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Databinding
Imports Common.ManagedUnits
Imports Common.DataManagement.Versioning
Imports Common.Progress
Imports Common.Reflection
Imports Common.Logging
Imports Common.Undoing
Imports Common.Serialization

Partial Public Class ParameterStudyConfig

#Region "Summary Information Assembly"

#Region "UPS Specs"

    ''' <summary>
    ''' Re-raises the list's after-removal args as they are, with Me as sender, so handlers
    ''' subscribed here never receive the inner list as sender.
    ''' </summary>
    Private Sub myUPSSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of UPSSpec))
        RaiseEvent AfterRemovingUPSSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Handles a removal the list has already completed. DirectCast throws InvalidCastException if
    ''' this handler is wired to any other list type, so it must only be attached to the UPS spec
    ''' list.
    ''' </summary>
    Private Sub myUPSSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of UPSSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of UPSSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of UPSSpec))
        ' RemovedUPSSpecEvent is the event's backing delegate and is Nothing while no one
        ' subscribes. ResolveUndoPack receives it together with the list. When no pack comes back,
        ' no undo entry is recorded and RemovedUPSSpec is not raised at all.
        Dim aPack As IUndoPack = ResolveUndoPack(Of UPSSpec)(aList, RemovedUPSSpecEvent)
        If aPack IsNot Nothing Then
            ' The entry stores the removed item and the index it held. Removing the third spec,
            ' for example, gives args.Index 2, so the entry keeps position 2. The removal context
            ' is built here again from args, apart from any context the Removing stage set.
            aPack.Add(New CheckedUndoableListRemove(Of UPSSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of UPSSpec)("Parameter Study", args)))
            ' Subscribers get the original change data together with the pack that now holds this
            ' removal entry.
            RaiseEvent RemovedUPSSpec(Me, New ModifiedListWithUndoEventArgs(Of UPSSpec)(args, aPack))
        End If
    End Sub

    ''' <summary>
    ''' A canceled removal is forwarded without building a context or touching any undo pack,
    ''' because nothing changed in the list.
    ''' </summary>
    Private Sub myUPSSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of UPSSpec))
        RaiseEvent RemoveUPSSpecCanceled(Me, args)
    End Sub
#End Region

#Region "Inverter Specs"

    ''' <summary>
    ''' The check on the backing delegate skips building the addition context when no one listens.
    ''' In that case args keeps its existing Context and nothing is raised.
    ''' </summary>
    Private Sub myInverterSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of InverterSpec))
        If AddingInverterSpecEvent IsNot Nothing Then
            ' Context is written into args before RaiseEvent, so every AddingInverterSpec
            ' subscriber sees the same context on the shared args.
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of InverterSpec)("Parameter Study", args)
            RaiseEvent AddingInverterSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Straight pass-through. Unlike the Adding stage, it is raised whether or not a context was
    ''' ever set.
    ''' </summary>
    Private Sub myInverterSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of InverterSpec))
        RaiseEvent AfterAddingInverterSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Mirrors the removal path, but records an UndoableListInsert where removals use a
    ''' CheckedUndoableListRemove.
    ''' </summary>
    Private Sub myInverterSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of InverterSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of InverterSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of InverterSpec))
        ' When ResolveUndoPack returns Nothing, the insert leaves no undo entry and
        ' AddedInverterSpec stays silent, so listeners that only watch AddedInverterSpec will not
        ' see that addition.
        Dim aPack As IUndoPack = ResolveUndoPack(Of InverterSpec)(aList, AddedInverterSpecEvent)
        If aPack IsNot Nothing Then
            ' Inserting the first spec into an empty list reports args.Index 0. The entry stores
            ' that index and the item, with an addition context built here from args.
            aPack.Add(New UndoableListInsert(Of InverterSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of InverterSpec)("Parameter Study", args)))
            RaiseEvent AddedInverterSpec(Me, New ModifiedListWithUndoEventArgs(Of InverterSpec)(args, aPack))
        End If
    End Sub

    ''' <summary>
    ''' Cancellations carry no undo data. Their args are passed on as the list supplied them.
    ''' </summary>
    Private Sub myInverterSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of InverterSpec))
        RaiseEvent AddInverterSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Same gate as the Adding stage. The removal context is only built while RemovingInverterSpec
    ''' has at least one subscriber.
    ''' </summary>
    Private Sub myInverterSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of InverterSpec))
        If RemovingInverterSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of InverterSpec)("Parameter Study", args)
            RaiseEvent RemovingInverterSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Forwarded unconditionally with the list's args.
    ''' </summary>
    Private Sub myInverterSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of InverterSpec))
        RaiseEvent AfterRemovingInverterSpec(Me, args)
    End Sub

    Private Sub myInverterSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of InverterSpec))
        ' The cast relies on this handler being attached only to the inverter spec list. Any other
        ' sender type throws.
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of InverterSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of InverterSpec))
        Dim aPack As IUndoPack = ResolveUndoPack(Of InverterSpec)(aList, RemovedInverterSpecEvent)
        If aPack IsNot Nothing Then
            ' Records the removed item and its former index. A spec removed from the end of a
            ' two-item list, for example, is recorded with index 1.
            aPack.Add(New CheckedUndoableListRemove(Of InverterSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of InverterSpec)("Parameter Study", args)))
            RaiseEvent RemovedInverterSpec(Me, New ModifiedListWithUndoEventArgs(Of InverterSpec)(args, aPack))
        End If
    End Sub

    ''' <summary>
    ''' Forwarded unchanged, since no removal happened.
    ''' </summary>
    Private Sub myInverterSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of InverterSpec))
        RaiseEvent RemoveInverterSpecCanceled(Me, args)
    End Sub
#End Region

#Region "Transformer Specs"

    ''' <summary>
    ''' The transformer handlers follow the same pattern: context only with subscribers, undo only
    ''' with a resolved pack.
    ''' </summary>
    Private Sub myTransformerSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of TransformerSpec))
        If AddingTransformerSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of TransformerSpec)("Parameter Study", args)
            RaiseEvent AddingTransformerSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Pass-through of the after-adding args, with this instance as sender.
    ''' </summary>
    Private Sub myTransformerSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of TransformerSpec))
        RaiseEvent AfterAddingTransformerSpec(Me, args)
    End Sub

    Private Sub myTransformerSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of TransformerSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of TransformerSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of TransformerSpec))
        ' With no pack, the transformer insertion is neither recorded for undo nor announced
        ' through AddedTransformerSpec.
        Dim aPack As IUndoPack = ResolveUndoPack(Of TransformerSpec)(aList, AddedTransformerSpecEvent)
        If aPack IsNot Nothing Then
            ' The insert entry keeps the list reference, so it stays tied to this specific
            ' transformer spec list.
            aPack.Add(New UndoableListInsert(Of TransformerSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of TransformerSpec)("Parameter Study", args)))
            RaiseEvent AddedTransformerSpec(Me, New ModifiedListWithUndoEventArgs(Of TransformerSpec)(args, aPack))
        End If
    End Sub

    Private Sub myTransformerSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of TransformerSpec))
        RaiseEvent AddTransformerSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The removal context is attached only when RemovingTransformerSpec has listeners. Otherwise
    ''' args.Context keeps whatever value it already had.
    ''' </summary>
    Private Sub myTransformerSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of TransformerSpec))
        If RemovingTransformerSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of TransformerSpec)("Parameter Study", args)
            RaiseEvent RemovingTransformerSpec(Me, args)
        End If
    End Sub

    Private Sub myTransformerSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of TransformerSpec))
        RaiseEvent AfterRemovingTransformerSpec(Me, args)
    End Sub

    Private Sub myTransformerSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of TransformerSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of TransformerSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of TransformerSpec))
        ' Passes RemovedTransformerSpecEvent, so pack resolution can take the subscriber state of
        ' this particular event into account.
        Dim aPack As IUndoPack = ResolveUndoPack(Of TransformerSpec)(aList, RemovedTransformerSpecEvent)
        If aPack IsNot Nothing Then
            ' Removing the only transformer spec, for example, records args.Index 0 and that item.
            aPack.Add(New CheckedUndoableListRemove(Of TransformerSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of TransformerSpec)("Parameter Study", args)))
            RaiseEvent RemovedTransformerSpec(Me, New ModifiedListWithUndoEventArgs(Of TransformerSpec)(args, aPack))
        End If
    End Sub

    Private Sub myTransformerSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of TransformerSpec))
        ' Cancellation is relayed without undo bookkeeping.
        RaiseEvent RemoveTransformerSpecCanceled(Me, args)
    End Sub
#End Region

#Region "DieselTank Specs"

    ''' <summary>
    ''' Diesel tank handlers: the addition context is built only when AddingDieselTankSpec has
    ''' subscribers.
    ''' </summary>
    Private Sub myDieselTankSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of DieselTankSpec))
        If AddingDieselTankSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of DieselTankSpec)("Parameter Study", args)
            RaiseEvent AddingDieselTankSpec(Me, args)
        End If
    End Sub

    Private Sub myDieselTankSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of DieselTankSpec))
        RaiseEvent AfterAddingDieselTankSpec(Me, args)
    End Sub

    ''' <summary>
    ''' The cast to the diesel tank spec list throws if the handler is attached to anything else.
    ''' </summary>
    Private Sub myDieselTankSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of DieselTankSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec))
        ' No pack means no undo entry and no AddedDieselTankSpec event for this insert.
        Dim aPack As IUndoPack = ResolveUndoPack(Of DieselTankSpec)(aList, AddedDieselTankSpecEvent)
        If aPack IsNot Nothing Then
            ' Stores the inserted tank spec with the index reported in args, plus a freshly built
            ' addition context.
            aPack.Add(New UndoableListInsert(Of DieselTankSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of DieselTankSpec)("Parameter Study", args)))
            RaiseEvent AddedDieselTankSpec(Me, New ModifiedListWithUndoEventArgs(Of DieselTankSpec)(args, aPack))
        End If
    End Sub

    Private Sub myDieselTankSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DieselTankSpec))
        RaiseEvent AddDieselTankSpecCanceled(Me, args)
    End Sub

    Private Sub myDieselTankSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of DieselTankSpec))
        ' Removal context is skipped when nothing listens to RemovingDieselTankSpec.
        If RemovingDieselTankSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of DieselTankSpec)("Parameter Study", args)
            RaiseEvent RemovingDieselTankSpec(Me, args)
        End If
    End Sub

    Private Sub myDieselTankSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of DieselTankSpec))
        RaiseEvent AfterRemovingDieselTankSpec(Me, args)
    End Sub

    Private Sub myDieselTankSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of DieselTankSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec))
        ' As on the other lists, a Nothing pack suppresses both the undo entry and the Removed
        ' event.
        Dim aPack As IUndoPack = ResolveUndoPack(Of DieselTankSpec)(aList, RemovedDieselTankSpecEvent)
        If aPack IsNot Nothing Then
            ' The checked remove is given the item and the index it occupied before removal.
            aPack.Add(New CheckedUndoableListRemove(Of DieselTankSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of DieselTankSpec)("Parameter Study", args)))
            RaiseEvent RemovedDieselTankSpec(Me, New ModifiedListWithUndoEventArgs(Of DieselTankSpec)(args, aPack))
        End If
    End Sub

    Private Sub myDieselTankSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DieselTankSpec))
        RaiseEvent RemoveDieselTankSpecCanceled(Me, args)
    End Sub
#End Region

#Region "PropaneTank Specs"

    ''' <summary>
    ''' Propane tank handlers: the context is attached before raising, so each subscriber sees it on
    ''' args.
    ''' </summary>
    Private Sub myPropaneTankSpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneTankSpec))
        If AddingPropaneTankSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of PropaneTankSpec)("Parameter Study", args)
            RaiseEvent AddingPropaneTankSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Unconditional relay of the after-adding notification.
    ''' </summary>
    Private Sub myPropaneTankSpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneTankSpec))
        RaiseEvent AfterAddingPropaneTankSpec(Me, args)
    End Sub

    Private Sub myPropaneTankSpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of PropaneTankSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec))
        ' Resolves the pack against the propane tank list. Without one, the addition goes
        ' unrecorded.
        Dim aPack As IUndoPack = ResolveUndoPack(Of PropaneTankSpec)(aList, AddedPropaneTankSpecEvent)
        If aPack IsNot Nothing Then
            ' Records position and item. An append to a three-item list, for example, reports
            ' index 3.
            aPack.Add(New UndoableListInsert(Of PropaneTankSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of PropaneTankSpec)("Parameter Study", args)))
            RaiseEvent AddedPropaneTankSpec(Me, New ModifiedListWithUndoEventArgs(Of PropaneTankSpec)(args, aPack))
        End If
    End Sub

    Private Sub myPropaneTankSpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of PropaneTankSpec))
        RaiseEvent AddPropaneTankSpecCanceled(Me, args)
    End Sub

    Private Sub myPropaneTankSpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneTankSpec))
        ' The removal context is built only for subscribers of RemovingPropaneTankSpec.
        If RemovingPropaneTankSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of PropaneTankSpec)("Parameter Study", args)
            RaiseEvent RemovingPropaneTankSpec(Me, args)
        End If
    End Sub

    Private Sub myPropaneTankSpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of PropaneTankSpec))
        RaiseEvent AfterRemovingPropaneTankSpec(Me, args)
    End Sub

    Private Sub myPropaneTankSpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of PropaneTankSpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec))
        Dim aPack As IUndoPack = ResolveUndoPack(Of PropaneTankSpec)(aList, RemovedPropaneTankSpecEvent)
        If aPack IsNot Nothing Then
            ' The entry holds the removed tank spec and its former index, for example index 0 when
            ' the first entry is removed.
            aPack.Add(New CheckedUndoableListRemove(Of PropaneTankSpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of PropaneTankSpec)("Parameter Study", args)))
            RaiseEvent RemovedPropaneTankSpec(Me, New ModifiedListWithUndoEventArgs(Of PropaneTankSpec)(args, aPack))
        End If
    End Sub

    Private Sub myPropaneTankSpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of PropaneTankSpec))
        RaiseEvent RemovePropaneTankSpecCanceled(Me, args)
    End Sub
#End Region

#Region "Battery Specs"

    ''' <summary>
    ''' Battery handlers: the addition context is only built and raised when AddingBatterySpec has
    ''' subscribers.
    ''' </summary>
    Private Sub myBatterySpecs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of BatterySpec))
        If AddingBatterySpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of BatterySpec)("Parameter Study", args)
            RaiseEvent AddingBatterySpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the after-adding args without change.
    ''' </summary>
    Private Sub myBatterySpecs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of BatterySpec))
        RaiseEvent AfterAddingBatterySpec(Me, args)
    End Sub

    Private Sub myBatterySpecs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of BatterySpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of BatterySpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of BatterySpec))
        ' A missing pack skips both the battery insert entry and the AddedBatterySpec event.
        Dim aPack As IUndoPack = ResolveUndoPack(Of BatterySpec)(aList, AddedBatterySpecEvent)
        If aPack IsNot Nothing Then
            ' An insert at index 1 between two existing specs is recorded with index 1 and the new
            ' item.
            aPack.Add(New UndoableListInsert(Of BatterySpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of BatterySpec)("Parameter Study", args)))
            RaiseEvent AddedBatterySpec(Me, New ModifiedListWithUndoEventArgs(Of BatterySpec)(args, aPack))
        End If
    End Sub

    Private Sub myBatterySpecs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of BatterySpec))
        RaiseEvent AddBatterySpecCanceled(Me, args)
    End Sub

    Private Sub myBatterySpecs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of BatterySpec))
        ' Removal context only when RemovingBatterySpec has listeners.
        If RemovingBatterySpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of BatterySpec)("Parameter Study", args)
            RaiseEvent RemovingBatterySpec(Me, args)
        End If
    End Sub

    Private Sub myBatterySpecs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of BatterySpec))
        RaiseEvent AfterRemovingBatterySpec(Me, args)
    End Sub

    Private Sub myBatterySpecs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of BatterySpec))
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of BatterySpec) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of BatterySpec))
        ' Pack resolution uses the battery list and the RemovedBatterySpec delegate.
        Dim aPack As IUndoPack = ResolveUndoPack(Of BatterySpec)(aList, RemovedBatterySpecEvent)
        If aPack IsNot Nothing Then
            ' The checked remove keeps the item and its prior index, paired with a removal context
            ' built from args.
            aPack.Add(New CheckedUndoableListRemove(Of BatterySpec)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of BatterySpec)("Parameter Study", args)))
            RaiseEvent RemovedBatterySpec(Me, New ModifiedListWithUndoEventArgs(Of BatterySpec)(args, aPack))
        End If
    End Sub

    Private Sub myBatterySpecs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of BatterySpec))
        RaiseEvent RemoveBatterySpecCanceled(Me, args)
    End Sub
#End Region

#End Region

#Region "Design Options Assembly"

    ''' <summary>
    ''' The realization list is typed by the interface IComplexOptionRealization. Contexts and undo
    ''' entries are built for that interface type, so items of any implementing class pass through
    ''' the same handlers.
    ''' </summary>
    Private Sub myDesignOptionRealizations_AddingItem(sender As Object, args As ModifyingListEventArgs(Of IComplexOptionRealization))
        If AddingDesignOptionRealizationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of IComplexOptionRealization)("Parameter Study", args)
            RaiseEvent AddingDesignOptionRealization(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Relays the after-adding notification for realizations unchanged, with Me as sender.
    ''' </summary>
    Private Sub myDesignOptionRealizations_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of IComplexOptionRealization))
        RaiseEvent AfterAddingDesignOptionRealization(Me, args)
    End Sub

    Private Sub myDesignOptionRealizations_AddedItem(sender As Object, args As ModifiedListEventArgs(Of IComplexOptionRealization))
        ' The cast must match the interface-typed list exactly. A list typed by a concrete
        ' realization class would make DirectCast throw.
        Dim aList As UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization) = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization))
        ' When no pack resolves, the realization insert is neither recorded nor announced through
        ' AddedDesignOptionRealization.
        Dim aPack As IUndoPack = ResolveUndoPack(Of IComplexOptionRealization)(aList, AddedDesignOptionRealizationEvent)
        If aPack IsNot Nothing Then
            ' Records the realization and its index. Adding a second realization to a one-item
            ' list, for example, reports index 1.
            aPack.Add(New UndoableListInsert(Of IComplexOptionRealization)(aList, args.Item, args.Index, Common.Entities.UtilFuncs.MakeAdditionContext(Of IComplexOptionRealization)("Parameter Study", args)))
            RaiseEvent AddedDesignOptionRealization(Me, New ModifiedListWithUndoEventArgs(Of IComplexOptionRealization)(args, aPack))
        End If
    End Sub

#End Region

End Class
