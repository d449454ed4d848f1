' Relays change notifications from the configuration's switch, natural gas, wind, hydro, solar and
' UPS spec lists as events raised by ParameterStudyConfig itself, so listeners can subscribe to
' the configuration rather than to each list. Before an "-ing" notification is forwarded, it gets
' an addition or removal context labelled "Parameter Study", but only when the matching event has
' subscribers. After-notifications and cancellations pass through unchanged. Completed Added and
' Removed notifications also put an undoable insert or remove record into an undo pack, which is
' resolved per call from the sending list and the event's subscriber delegate. The pack is then
' forwarded together with the original arguments.
Imports System.Xml.Serialization
Imports Common
Imports Common.Data
Imports Common.Data.DataFileUtils
Imports Common.Databinding
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Units
Imports System.Text.Json.Serialization
Imports Common.Data.Executive

Imports Common.Collections

Partial Public Class ParameterStudyConfig

#Region "List event handling"

    ''' <summary>
    ''' Runs once a switch spec is in the list. DirectCast expects the sender to be the undo-enabled
    ''' keyed list of SwitchSpec and throws InvalidCastException if the handler is attached to
    ''' anything else.
    ''' </summary>
    Private Sub mySwitchSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SwitchSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of SwitchSpec))
        ' AddedSwitchSpecEvent is the hidden delegate field VB generates for the AddedSwitchSpec
        ' event; it is Nothing while no one has subscribed, and it is handed to ResolveUndoPack
        ' together with the list.
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedSwitchSpecEvent)
        ' If no pack resolves, no undo record is stored and AddedSwitchSpec is not raised, so
        ' subscribers hear only of additions that went into a pack.
        If pack IsNot Nothing Then
            ' The insert record captures the list, the inserted item, the index the list reported
            ' and a fresh addition context built from these args.
            pack.Add(
                    New UndoableListInsert(Of SwitchSpec)(list, args.Item, args.Index,
                                                          Common.Entities.UtilFuncs.MakeAdditionContext(Of SwitchSpec)("Parameter Study", args)))
            ' The record is added before the event fires, so subscribers receive a pack that
            ' already contains this insert. Me is the sender, not the list.
            RaiseEvent AddedSwitchSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of SwitchSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Cancelled additions are forwarded with the list's own args, and no undo record is made here.
    ''' </summary>
    Private Sub mySwitchSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SwitchSpec))
        RaiseEvent AddSwitchSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Testing the delegate field first means the removal context is built only when someone will
    ''' receive it. The same args instance, now carrying the context, goes to subscribers.
    ''' </summary>
    Private Sub mySwitchSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SwitchSpec))
        If RemovingSwitchSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of SwitchSpec)("Parameter Study", args)
            RaiseEvent RemovingSwitchSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the args untouched. Unlike the Removing stage, no context is attached here.
    ''' </summary>
    Private Sub mySwitchSpecs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SwitchSpec))
        RaiseEvent AfterRemovingSwitchSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Mirrors the addition path. It casts the sender, resolves a pack from RemovedSwitchSpecEvent,
    ''' and raises RemovedSwitchSpec only when a pack exists.
    ''' </summary>
    Private Sub mySwitchSpecs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SwitchSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of SwitchSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, RemovedSwitchSpecEvent)
        If pack IsNot Nothing Then
            ' The remove record keeps the removed item and the index reported for it, because the
            ' item can no longer be found in the list afterwards.
            pack.Add(New CheckedUndoableListRemove(Of SwitchSpec)(list, args.Item, args.Index,
                                                                  Common.Entities.UtilFuncs.MakeRemovalContext(Of SwitchSpec)("Parameter Study", args)))
            RaiseEvent RemovedSwitchSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of SwitchSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Cancelled removals are relayed as they are, with no undo work.
    ''' </summary>
    Private Sub mySwitchSpecs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SwitchSpec))
        RaiseEvent RemoveSwitchSpecCanceled(Me, args)
    End Sub

#End Region

#Region " Plant event handling"

    ''' <summary>
    ''' Unlike switch specs, natural gas generator specs also relay an Adding stage. When
    ''' AddingNaturalGasGeneratorSpec has subscribers, the args get a "Parameter Study" addition
    ''' context typed to NaturalGasGeneratorSpec before forwarding.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
        If AddingNaturalGasGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of NaturalGasGeneratorSpec)("Parameter Study", args)
            RaiseEvent AddingNaturalGasGeneratorSpec(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Pure relay of the after-adding stage, which uses the same ModifyingListEventArgs type as the
    ''' Adding stage.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
        RaiseEvent AfterAddingNaturalGasGeneratorSpec(Me, args)
    End Sub


    ''' <summary>
    ''' Same undo pattern as switch additions, here keyed on AddedNaturalGasGeneratorSpecEvent.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of NaturalGasGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of NaturalGasGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedNaturalGasGeneratorSpecEvent)
        ' With no resolved pack, AddedNaturalGasGeneratorSpec stays silent for this insertion.
        If pack IsNot Nothing Then
            pack.Add(
                    New UndoableListInsert(Of NaturalGasGeneratorSpec)(list, args.Item, args.Index,
                                                                      Common.Entities.UtilFuncs.MakeAdditionContext(Of NaturalGasGeneratorSpec)("Parameter Study", args)))
            ' The wrapper event args pair the list's original args with the pack, so both the item
            ' and the undo record reach subscribers.
            RaiseEvent AddedNaturalGasGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Cancellation passes straight through.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
        RaiseEvent AddNaturalGasGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The context is created only when RemovingNaturalGasGeneratorSpec has subscribers; otherwise
    ''' the args are left untouched.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
        If RemovingNaturalGasGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of NaturalGasGeneratorSpec)("Parameter Study", args)
            RaiseEvent RemovingNaturalGasGeneratorSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Relay only; nothing is recorded for undo at this stage.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
        RaiseEvent AfterRemovingNaturalGasGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Removal undo recording for natural gas generator specs, following the same pack rule as the
    ''' addition path.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of NaturalGasGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of NaturalGasGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, RemovedNaturalGasGeneratorSpecEvent)
        If pack IsNot Nothing Then
            ' The removal context is rebuilt here from the completed-removal args rather than
            ' taken from the Removing stage.
            pack.Add(New CheckedUndoableListRemove(Of NaturalGasGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of NaturalGasGeneratorSpec)("Parameter Study", args)))
            RaiseEvent RemovedNaturalGasGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Relays a cancelled natural gas generator removal.
    ''' </summary>
    Private Sub myNGGeneratorSpecs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
        RaiseEvent RemoveNaturalGasGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Wind generator specs follow the natural gas lifecycle one for one, beginning with a
    ''' context-enriched Adding stage that is skipped when AddingWindGeneratorSpec has no
    ''' subscribers.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of WindGeneratorSpec))
        If AddingWindGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of WindGeneratorSpec)("Parameter Study", args)
            RaiseEvent AddingWindGeneratorSpec(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Relay of the after-adding stage for wind specs.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of WindGeneratorSpec))
        RaiseEvent AfterAddingWindGeneratorSpec(Me, args)
    End Sub


    ''' <summary>
    ''' The cast fixes the item type to WindGeneratorSpec; a list of any other spec type would fail
    ''' here.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of WindGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of WindGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedWindGeneratorSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(
                    New UndoableListInsert(Of WindGeneratorSpec)(list, args.Item, args.Index,
                                                                      Common.Entities.UtilFuncs.MakeAdditionContext(Of WindGeneratorSpec)("Parameter Study", args)))
            ' Raised only after the insert record is already in the pack.
            RaiseEvent AddedWindGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of WindGeneratorSpec)(args, pack))
        End If

    End Sub

    Private Sub myWindGeneratorSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of WindGeneratorSpec))
        RaiseEvent AddWindGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Builds the removal context only for a subscribed RemovingWindGeneratorSpec.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of WindGeneratorSpec))
        If RemovingWindGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WindGeneratorSpec)("Parameter Study", args)
            RaiseEvent RemovingWindGeneratorSpec(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Plain relay.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of WindGeneratorSpec))
        RaiseEvent AfterRemovingWindGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' The pack is resolved against RemovedWindGeneratorSpecEvent, so whether removal undo is
    ''' recorded depends on this event's subscribers.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of WindGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of WindGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, RemovedWindGeneratorSpecEvent)
        If pack IsNot Nothing Then
            ' Stores the removed wind spec and its former index in the pack before notifying.
            pack.Add(New CheckedUndoableListRemove(Of WindGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of WindGeneratorSpec)("Parameter Study", args)))
            RaiseEvent RemovedWindGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of WindGeneratorSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Relays a cancelled wind removal.
    ''' </summary>
    Private Sub myWindGeneratorSpecs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of WindGeneratorSpec))
        RaiseEvent RemoveWindGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Hydro generator specs repeat the same sequence: a context is attached on Adding when
    ''' AddingHydroGeneratorSpec has subscribers.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of HydroGeneratorSpec))
        If AddingHydroGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of HydroGeneratorSpec)("Parameter Study", args)
            RaiseEvent AddingHydroGeneratorSpec(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Relay only.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of HydroGeneratorSpec))
        RaiseEvent AfterAddingHydroGeneratorSpec(Me, args)
    End Sub


    ''' <summary>
    ''' Resolves the pack from the hydro list and AddedHydroGeneratorSpecEvent. If the result is
    ''' Nothing, both the insert record and the event are skipped.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of HydroGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of HydroGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedHydroGeneratorSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(
                    New UndoableListInsert(Of HydroGeneratorSpec)(list, args.Item, args.Index,
                                                                      Common.Entities.UtilFuncs.MakeAdditionContext(Of HydroGeneratorSpec)("Parameter Study", args)))
            RaiseEvent AddedHydroGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec)(args, pack))
        End If
    End Sub

    Private Sub myHydroGeneratorSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
        RaiseEvent AddHydroGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The removal context is typed to HydroGeneratorSpec and labelled "Parameter Study", like the
    ''' other lists.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of HydroGeneratorSpec))
        If RemovingHydroGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of HydroGeneratorSpec)("Parameter Study", args)
            RaiseEvent RemovingHydroGeneratorSpec(Me, args)
        End If
    End Sub

    Private Sub myHydroGeneratorSpecs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of HydroGeneratorSpec))
        RaiseEvent AfterRemovingHydroGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Completed hydro removal. An undo remove is recorded, then RemovedHydroGeneratorSpec is
    ''' raised, but only when a pack is available.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of HydroGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of HydroGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, RemovedHydroGeneratorSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(New CheckedUndoableListRemove(Of HydroGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of HydroGeneratorSpec)("Parameter Study", args)))
            RaiseEvent RemovedHydroGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Cancelled hydro removals are forwarded as they are.
    ''' </summary>
    Private Sub myHydroGeneratorSpecs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
        RaiseEvent RemoveHydroGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Solar generator specs use the same Adding stage, attaching a context when
    ''' AddingSolarGeneratorSpec has subscribers.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolarGeneratorSpec))
        If AddingSolarGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of SolarGeneratorSpec)("Parameter Study", args)
            RaiseEvent AddingSolarGeneratorSpec(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Relay only.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolarGeneratorSpec))
        RaiseEvent AfterAddingSolarGeneratorSpec(Me, args)
    End Sub


    ''' <summary>
    ''' Records an undoable solar insert in the resolved pack, then raises AddedSolarGeneratorSpec;
    ''' neither happens when no pack resolves.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SolarGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of SolarGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedSolarGeneratorSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(
                    New UndoableListInsert(Of SolarGeneratorSpec)(list, args.Item, args.Index,
                                                                      Common.Entities.UtilFuncs.MakeAdditionContext(Of SolarGeneratorSpec)("Parameter Study", args)))
            RaiseEvent AddedSolarGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec)(args, pack))
        End If
    End Sub

    Private Sub mySolarGeneratorSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
        RaiseEvent AddSolarGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Context for a pending solar removal, built only when RemovingSolarGeneratorSpec has
    ''' subscribers.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolarGeneratorSpec))
        If RemovingSolarGeneratorSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of SolarGeneratorSpec)("Parameter Study", args)
            RaiseEvent RemovingSolarGeneratorSpec(Me, args)
        End If
    End Sub

    Private Sub mySolarGeneratorSpecs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolarGeneratorSpec))
        RaiseEvent AfterRemovingSolarGeneratorSpec(Me, args)
    End Sub

    ''' <summary>
    ''' Records the removed solar spec and its index, then notifies with the pack attached.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SolarGeneratorSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of SolarGeneratorSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, RemovedSolarGeneratorSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(New CheckedUndoableListRemove(Of SolarGeneratorSpec)(list, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of SolarGeneratorSpec)("Parameter Study", args)))
            RaiseEvent RemovedSolarGeneratorSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Relays a cancelled solar removal.
    ''' </summary>
    Private Sub mySolarGeneratorSpecs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
        RaiseEvent RemoveSolarGeneratorSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' UPS specs get the same Adding treatment, keyed on AddingUPSSpecEvent.
    ''' </summary>
    Private Sub myUPSSpecs_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of UPSSpec))
        If AddingUPSSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of UPSSpec)("Parameter Study", args)
            RaiseEvent AddingUPSSpec(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Relay only.
    ''' </summary>
    Private Sub myUPSSpecs_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of UPSSpec))
        RaiseEvent AfterAddingUPSSpec(Me, args)
    End Sub


    ''' <summary>
    ''' Undo-recorded UPS addition. Subscribers of AddedUPSSpec are notified only when
    ''' ResolveUndoPack returns a pack.
    ''' </summary>
    Private Sub myUPSSpecs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of UPSSpec))
        Dim list = DirectCast(sender, UIDObservableKeyedBindingListWithUndo(Of UPSSpec))
        Dim pack = Common.Databinding.UtilFuncs.ResolveUndoPack(list, AddedUPSSpecEvent)
        If pack IsNot Nothing Then
            pack.Add(
                    New UndoableListInsert(Of UPSSpec)(list, args.Item, args.Index,
                                                                      Common.Entities.UtilFuncs.MakeAdditionContext(Of UPSSpec)("Parameter Study", args)))
            RaiseEvent AddedUPSSpec(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of UPSSpec)(args, pack))
        End If
    End Sub

    ''' <summary>
    ''' Relays a cancelled UPS addition.
    ''' </summary>
    Private Sub myUPSSpecs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of UPSSpec))
        RaiseEvent AddUPSSpecCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Builds the UPS removal context only when RemovingUPSSpec has subscribers, then forwards the
    ''' same args instance.
    ''' </summary>
    Private Sub myUPSSpecs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of UPSSpec))
        If RemovingUPSSpecEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of UPSSpec)("Parameter Study", args)
            RaiseEvent RemovingUPSSpec(Me, args)
        End If
    End Sub

#End Region

End Class
