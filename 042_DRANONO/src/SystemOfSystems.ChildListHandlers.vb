' Relays events from the class's child collections (technology options, models, technology areas,
' compound options, constraints and suboption dependencies) as the class's own events, attaching
' undo packs and keeping derived state current. Each list fires events in order: Adding (with a
' context string), AfterAdding, then Added or a Canceled event. Move and remove events follow the
' same order. Selection handlers keep _selOpts and _selMods in step with each child's IsSelected
' value. Items added to a child list get a ChangingStringID handler, which is taken off again on
' removal. The four categorized constraint lists send any add or remove of a constraint that is
' not yet in sync to the master myCons list, so myCons owns the undo and notification path.
Imports Common.Entities
Imports Common.Events
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Exceptions

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable


#Region "Coordinating Childred"

#Region "Technology Options"

    ''' <summary>
    ''' A property change for TechnologyOptions is raised on every move. The undo pack is built only
    ''' when MovedTechnologyOptionEvent, the backing delegate of the event, is not Nothing, so no
    ''' undo objects are made when nothing subscribes.
    ''' </summary>
    Private Sub myTecOpts_MovedItem(sender As Object, args As MovedListItemEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.MovedItem
        MyBase.RaisePropertyChanged("TechnologyOptions")

        If MovedTechnologyOptionEvent IsNot Nothing Then
            ' The undo pack is built from this object, the list and the move arguments, then
            ' wrapped with the original args for subscribers.
            Dim complementaryUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of SOSTechnologyOption)(Me, Me.myTecOpts, args)
            RaiseEvent MovedTechnologyOption(Me, New MovedListItemWithUndoEventArgs(Of SOSTechnologyOption)(args, complementaryUndoPack))
        End If
    End Sub


    ''' <summary>
    ''' The cancellation args are passed on unchanged, so subscribers see the same item and reason
    ''' the list reported.
    ''' </summary>
    Private Sub myTecOpts_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.MoveItemCanceled
        RaiseEvent MoveTechnologyOptionCanceled(Me, args)
    End Sub


    ''' <summary>
    ''' CreateNewItem works as a factory: the list uses whatever is assigned to the ByRef item. The
    ''' temporary name uses the prefix "Option", numbering from 1, and is checked against the names
    ''' already in myTecOpts.
    ''' </summary>
    Private Sub myTecOpts_CreateNewItem(forList As Object, ByRef item As SOSTechnologyOption) Handles myTecOpts.CreateNewItem
        item = New SOSTechnologyOption(Me, Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyOption)("Option", 1, myTecOpts, False, False))
    End Sub


    ''' <summary>
    ''' This method has no Handles clause, so it runs only for options it has been attached to with
    ''' AddHandler. Deselection removes the option by GUID and selection adds the option object, so
    ''' _selOpts is looked up by GUID. ResetSharedSharedUpgrades runs after either branch, so any
    ''' change in selection recomputes the shared upgrades.
    ''' </summary>
    Private Sub tecOpt_IsSelectedChanged(sender As TechnologyOption, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not args.NewValue Then
            ' Option is no longer selected, remove from _selOpts list.
            _selOpts.Remove(sender.GUID)
        Else
            ' Option is now selected, add to _selOpts list.
            _selOpts.Add(sender)
        End If
        ' Reset Shared Shared Upgrades
        ResetSharedSharedUpgrades()
    End Sub


#End Region

#Region "Models"

    ''' <summary>
    ''' Mirrors the technology option selection handler for _selMods (remove by GUID, add by
    ''' object), but nothing is recomputed afterwards.
    ''' </summary>
    Private Sub model_IsSelectedChanged(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not args.NewValue Then
            ' Model is no longer selected, remove from _selMod list.
            _selMods.Remove(sender.GUID)
        Else
            ' Model is now selected, add to _selMods list.
            _selMods.Add(sender)
        End If
    End Sub


#End Region

#Region "Technology Areas"

    ''' <summary>
    ''' The class handles its own AddingTechnologyArea event and hands the item, the target list
    ''' myTecAreas and the cancellable args to me_AddingEntity. The shared add checks live there,
    ''' and they can cancel the add through args.
    ''' </summary>
    Private Sub me_AddingTechnologyArea(who As SystemOfSystems, args As ModifyingListEventArgs(Of SOSTechnologyArea)) Handles Me.AddingTechnologyArea
        Me.me_AddingEntity(args.Item, Me.myTecAreas, args)
    End Sub


    ''' <summary>
    ''' Subscribes the new area's ChangingStringID to tecArea_ChangingStringID so that ID changes on
    ''' the area reach this object. This must stay paired with the RemoveHandler below, or the
    ''' handler runs once for each extra subscription.
    ''' </summary>
    Private Sub me_AddedTechnologyArea(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyArea)) Handles Me.AddedTechnologyArea
        AddHandler args.Item.ChangingStringID, AddressOf tecArea_ChangingStringID
    End Sub


    ''' <summary>
    ''' Detaches the handler added in me_AddedTechnologyArea, so a removed area no longer calls back
    ''' into this object when its ID changes.
    ''' </summary>
    Private Sub me_RemovedTechnologyArea(sender As Object, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyArea)) Handles Me.RemovedTechnologyArea
        RemoveHandler args.Item.ChangingStringID, AddressOf tecArea_ChangingStringID
    End Sub

#End Region

#Region "Compound Options"
    ''' <summary>
    ''' Same pattern as technology areas. me_AddingEntity checks the compound option against
    ''' myCompOpts and can cancel the add.
    ''' </summary>
    Private Sub me_AddingCompoundOption(who As SystemOfSystems, args As ModifyingListEventArgs(Of SOSCompoundOption)) Handles Me.AddingCompoundOption
        Me.me_AddingEntity(args.Item, Me.myCompOpts, args)
    End Sub


    ''' <summary>
    ''' Hooks ID changes of the added compound option to compOpt_ChangingStringID. It is undone in
    ''' me_RemovedCompoundOption.
    ''' </summary>
    Private Sub me_AddedCompoundOption(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSCompoundOption)) Handles Me.AddedCompoundOption
        AddHandler args.Item.ChangingStringID, AddressOf compOpt_ChangingStringID
    End Sub


    ''' <summary>
    ''' Unhooks the compound option's ID-change handler, mirroring me_AddedCompoundOption.
    ''' </summary>
    Private Sub me_RemovedCompoundOption(sender As Object, args As ModifiedListWithUndoEventArgs(Of SOSCompoundOption)) Handles Me.RemovedCompoundOption
        RemoveHandler args.Item.ChangingStringID, AddressOf compOpt_ChangingStringID
    End Sub

#End Region

#Region "Constraints"


    ''' <summary>
    ''' The context text is built only when AddingConstraint has subscribers. For a constraint C
    ''' added here it reads "Addition of &lt;C type and ID&gt; to &lt;this type and ID&gt;."
    ''' </summary>
    Private Sub myCons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myCons.AddingItem
        If AddingConstraintEvent IsNot Nothing Then
            args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."
            RaiseEvent AddingConstraint(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Raised on every add, whether or not anything subscribes to the Adding event.
    ''' </summary>
    Private Sub myCons_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myCons.AfterAddingItem
        RaiseEvent AfterAddingConstraint(Me, args)
    End Sub


    ''' <summary>
    ''' Runs after the constraint is really in myCons. It attaches the ID-change handler, notifies
    ''' bindings of Constraints, and then asks CreateUndoableListInsert for an insert undo, passing
    ''' the AddedConstraint backing delegate.
    ''' </summary>
    Private Sub myCons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myCons.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf con_ChangingStringID
        MyBase.RaisePropertyChanged("Constraints")
        Dim undoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Me.myCons, AddedConstraintEvent, args, Me, "")

        ' AddedConstraint is raised only when the helper returned a pack, so subscribers always
        ' receive a non-null undo pack.
        If undoPack IsNot Nothing Then RaiseEvent AddedConstraint(Me, New ModifiedListWithUndoEventArgs(Of SOSConstraint)(args, undoPack))
    End Sub


    ''' <summary>
    ''' Passes on a cancelled add unchanged.
    ''' </summary>
    Private Sub myCons_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles myCons.AddItemCanceled
        RaiseEvent AddConstraintCanceled(Me, args)
    End Sub


    ''' <summary>
    ''' Builds the context "Removal of &lt;item&gt; from &lt;this&gt;." only when RemovingConstraint
    ''' has subscribers, and then raises it.
    ''' </summary>
    Private Sub myCons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myCons.RemovingItem
        If RemovingConstraintEvent IsNot Nothing Then
            args.Context = "Removal of " + args.Item.GetTypeAndIDString() + " from " + Me.GetTypeAndIDString() + "."
            RaiseEvent RemovingConstraint(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Raised on every removal, whatever the Removing subscribers did.
    ''' </summary>
    Private Sub myCons_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myCons.AfterRemovingItem
        RaiseEvent AfterRemovingConstraint(Me, args)
    End Sub


    ''' <summary>
    ''' Detaches the ID handler first, so a removed constraint can no longer call
    ''' con_ChangingStringID, and then notifies Constraints bindings.
    ''' </summary>
    Private Sub myCons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myCons.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf con_ChangingStringID
        MyBase.RaisePropertyChanged("Constraints")

        ' ResolveUndoPack receives myCons and the RemovedConstraint delegate. The rest of the
        ' handler runs only when it returns a pack.
        Dim undoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myCons, RemovedConstraintEvent)

        If undoPack IsNot Nothing Then
            ' The GUID is read once and used to look up the constraint's position in each
            ' categorized list.
            Dim itemGUID = args.Item.GUID

            ' ConReAddUndo receives the removed item, its former index in myCons, a description,
            ' and the constraint's IndexOf positions in the effected, non-effected, pre-defined
            ' and user-defined lists, in that order.
            undoPack.Add(New ConReAddUndo(Me, args.Item, args.Index, "Remove " + args.Item.GetTypeAndIDString() + " from " + Me.GetTypeAndIDString() + ".", Me.myEffCons.IndexOf(itemGUID), Me.myNonEffCons.IndexOf(itemGUID), Me.myPreDefCons.IndexOf(itemGUID), Me.myUserDefCons.IndexOf(itemGUID), -1, -1))


            RaiseEvent RemovedConstraint(Me, New ModifiedListWithUndoEventArgs(Of SOSConstraint)(args, undoPack))
        End If
    End Sub


    Private Sub myCons_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles myCons.RemoveItemCanceled
        RaiseEvent RemoveConstraintCanceled(Me, args)
    End Sub


    ''' <summary>
    ''' Unlike the categorized lists, the master list gets its move context from the shared
    ''' MakeMovingItemContext helper. The text is built only when someone subscribes.
    ''' </summary>
    Private Sub myCons_MovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myCons.MovingItem
        If MovingConstraintEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)
            RaiseEvent MovingConstraint(Me, args)
        End If
    End Sub


    ''' <summary>
    ''' Raised on every move, with the same args the Moving subscribers saw.
    ''' </summary>
    Private Sub myCons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myCons.AfterMovingItem
        RaiseEvent AfterMovingConstraint(Me, args)
    End Sub


    ''' <summary>
    ''' Same flow as the technology option move: a property change always, and a complementary undo
    ''' only when MovedConstraint has subscribers.
    ''' </summary>
    Private Sub myCons_MovedItem(sender As Object, args As MovedListItemEventArgs(Of SOSConstraint)) Handles myCons.MovedItem
        MyBase.RaisePropertyChanged("Constraints")

        If MovedConstraintEvent IsNot Nothing Then

            ' The undo pack is built against myCons, the list the move happened in.
            Dim complementaryUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of SOSConstraint)(Me, Me.myCons, args)

            RaiseEvent MovedConstraint(Me, New MovedListItemWithUndoEventArgs(Of SOSConstraint)(args, complementaryUndoPack))

        End If

    End Sub


    ''' <summary>
    ''' Passes on a cancelled move unchanged.
    ''' </summary>
    Private Sub myCons_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of SOSConstraint)) Handles myCons.MoveItemCanceled
        RaiseEvent MoveConstraintCanceled(Me, args)
    End Sub


    ''' <summary>
    ''' New constraints come only from myCons. Each gets a temporary name "Constraint" numbered from
    ''' 1, unique within myCons, an empty second string, ImprovementType.MAXIMIZE, the flags True,
    ''' True, False, and the Internal evaluation mode.
    ''' </summary>
    Private Sub myCons_CreateNewItem(forList As Object, ByRef item As SOSConstraint) Handles myCons.CreateNewItem
        item = New SOSConstraint(Me, Common.Identified.UtilFuncs.GenerateTempName(Of SOSConstraint)("Constraint", 1, myCons, False, False), "", ImprovementType.MAXIMIZE, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub


#Region "Handle Effected List Changes"

    ''' <summary>
    ''' Handles adding constraint to myCons
    ''' </summary>
    Private Sub myEffCons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myEffCons.AddingItem
        ' When adding an Constraint to myEffCons, automatically add it to myCons as well
        If Not myCons.ContainsKey(args.Item.GUID) Then
            ' If the constraint is not yet in the master list, the add to myEffCons is cancelled
            ' and the constraint goes into myCons instead. If it is already in myCons, the add
            ' proceeds normally.
            args.Cancel = True
            ' Passing myEffCons.LastUndoPack keeps the undo steps for this user action together in
            ' one pack rather than splitting them across lists.
            myCons.Add(args.Item, Me.myEffCons.LastUndoPack)    ' Pass along Undopack
        End If
    End Sub


    Private Sub myEffCons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myEffCons.AddedItem
        ' Wraps args in a new ModifiedListEventArgs before re-raising, so subscribers do not share
        ' the list's own args object.
        RaiseEvent AddedEffectedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myEffCons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myEffCons.RemovingItem
        ' When removing an Constraint from the effected constraints, automatically remove it to myCons as well.  This has nothing to do with undoing, but rather truely deleting the constraint (potentially from a constraint editor).
        If myCons.ContainsKey(args.Item.GUID) Then
            ' If the constraint is still in myCons, removing it from the effected list is
            ' cancelled and it is removed from myCons instead. If myCons no longer has it, the
            ' removal here proceeds.
            args.Cancel = True
            myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myEffCons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myEffCons.RemovedItem
        RaiseEvent RemovedEffectedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myEffCons_CreateNewItem(forList As Object, ByRef item As SOSConstraint) Handles myEffCons.CreateNewItem
        ' This throws whenever the effected list asks for a new item, so new constraints can be
        ' created only through myCons.CreateNewItem.
        Throw New ApplicationError("The system of systems class does not allow creation of new constraints via the effected constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub


    Private Sub myNonEffCons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myNonEffCons.AddingItem
        ' When adding an Constraint to myNonEffCons, automatically add it to myCons as well
        If Not myCons.ContainsKey(args.Item.GUID) Then
            ' Same redirect as myEffCons_AddingItem: a constraint missing from myCons is added
            ' there instead, and the add to myNonEffCons is cancelled.
            args.Cancel = True
            ' Forwards the non-effected list's LastUndoPack so myCons records into the same pack.
            myCons.Add(args.Item, Me.myNonEffCons.LastUndoPack)    ' Pass along Undopack
        End If
    End Sub
    Private Sub myNonEffCons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myNonEffCons.AddedItem
        ' Re-raises the add with a fresh copy of the args.
        RaiseEvent AddedNonEffectedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myNonEffCons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myNonEffCons.RemovingItem
        ' When removing an Constraint from the effected constraints, automatically remove it to myCons as well.  This has nothing to do with undoing, but rather truely deleting the constraint (potentially from a constraint editor).
        If myCons.ContainsKey(args.Item.GUID) Then
            ' Removing from the non-effected list deletes the constraint from myCons while it is
            ' still there, and the direct removal is cancelled.
            args.Cancel = True
            myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myNonEffCons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myNonEffCons.RemovedItem
        ' Re-raises the removal with copied args.
        RaiseEvent RemovedNonEffectedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myNonEffCons_CreateNewItem(forList As Object, ByRef item As SOSConstraint) Handles myNonEffCons.CreateNewItem
        ' This list never creates constraints, and any request to do so throws ApplicationError.
        Throw New ApplicationError("The system of systems class does not allow creation of new constraints via the non-effected constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub



    Private Sub myUserDefCons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myUserDefCons.AddingItem
        ' When adding an Constraint to myEffCons, automatically add it to myCons as well
        If Not myCons.ContainsKey(args.Item.GUID) Then
            ' The user-defined list applies the same rule: a constraint missing from myCons is
            ' added there instead, and this add is cancelled.
            args.Cancel = True
            ' The undo pack comes from myUserDefCons, the list the caller used.
            myCons.Add(args.Item, Me.myUserDefCons.LastUndoPack)    ' Pass along Undopack
        End If
    End Sub
    Private Sub myUserDefCons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myUserDefCons.AddedItem
        ' Re-raises the add with copied args.
        RaiseEvent AddedUserDefinedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myUserDefCons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myUserDefCons.RemovingItem
        ' When removing an Constraint from the effected constraints, automatically remove it to myCons as well.  This has nothing to do with undoing, but rather truely deleting the constraint (potentially from a constraint editor).
        If myCons.ContainsKey(args.Item.GUID) Then
            ' Removing a constraint through the user-defined list deletes it from myCons while it
            ' is still there, and this removal is cancelled.
            args.Cancel = True
            myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myUserDefCons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myUserDefCons.RemovedItem
        ' Re-raises the removal with copied args.
        RaiseEvent RemovedUserDefinedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub


    ''' <summary>
    ''' The move context is built inline. For example, moving constraint C from index 2 to 0 gives
    ''' "Move of user defined &lt;C&gt; in &lt;this&gt; from index 2 to 0."
    ''' </summary>
    Private Sub myUserDefCons_MovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myUserDefCons.MovingItem
        If MovingUserDefinedConstraintEvent IsNot Nothing Then
            args.Context = "Move of user defined " & args.Item.GetTypeAndIDString() & " in " & GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."
            RaiseEvent MovingUserDefinedConstraint(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Raised on every move within the user-defined list.
    ''' </summary>
    Private Sub myUserDefCons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myUserDefCons.AfterMovingItem
        RaiseEvent AfterMovingUserDefinedConstraint(Me, args)
    End Sub

    Private Sub myUserDefCons_MovedItem(sender As Object, args As MovedListItemEventArgs(Of SOSConstraint)) Handles myUserDefCons.MovedItem
        ' A reorder inside this list still raises the Constraints property change, so bindings
        ' that display constraints refresh.
        MyBase.RaisePropertyChanged("Constraints")

        If MovedUserDefinedConstraintEvent IsNot Nothing Then

            ' The complementary undo is built against myUserDefCons, not myCons, because the move
            ' happened in this list.
            Dim complementaryUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of SOSConstraint)(Me, Me.myUserDefCons, args)

            RaiseEvent MovedUserDefinedConstraint(Me, New MovedListItemWithUndoEventArgs(Of SOSConstraint)(args, complementaryUndoPack))

        End If
    End Sub

    ''' <summary>
    ''' Passes on a cancelled user-defined move unchanged.
    ''' </summary>
    Private Sub myUserDefCons_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of SOSConstraint)) Handles myUserDefCons.MoveItemCanceled
        RaiseEvent MoveUserDefinedConstraintCanceled(Me, args)
    End Sub

    Private Sub myUserDefCons_CreateNewItem(forList As Object, ByRef item As SOSConstraint) Handles myUserDefCons.CreateNewItem
        ' Throws whenever this list asks for a new item, so constraints are created only through
        ' myCons.
        Throw New ApplicationError("The system of systems class does not allow creation of new constraints via the user defined constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub


    Private Sub myPreDefCons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myPreDefCons.AddingItem
        ' When adding an Constraint to myPreDefCons, automatically add it to myCons as well
        If Not myCons.ContainsKey(args.Item.GUID) Then
            ' A constraint missing from myCons is added there instead, and the add to myPreDefCons
            ' is cancelled.
            args.Cancel = True
            ' Forwards the pre-defined list's LastUndoPack so the whole action shares one undo
            ' pack.
            myCons.Add(args.Item, Me.myPreDefCons.LastUndoPack)    ' Pass along Undopack
        End If
    End Sub

    Private Sub myPreDefCons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myPreDefCons.AddedItem
        ' Re-raises the add with copied args.
        RaiseEvent AddedPreDefinedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    Private Sub myPreDefCons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSConstraint)) Handles myPreDefCons.RemovingItem
        ' When removing an Constraint from the effected constraints, automatically remove it to myCons as well.  This has nothing to do with undoing, but rather truely deleting the constraint (potentially from a constraint editor).
        If myCons.ContainsKey(args.Item.GUID) Then
            ' Removing a constraint through the pre-defined list deletes it from myCons while it
            ' is still there, and this removal is cancelled.
            args.Cancel = True
            myCons.Remove(args.Item)
        End If
    End Sub
    Private Sub myPreDefCons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSConstraint)) Handles myPreDefCons.RemovedItem
        ' Re-raises the removal with copied args.
        RaiseEvent RemovedPreDefinedConstraint(Me, New ModifiedListEventArgs(Of SOSConstraint)(args))
    End Sub

    ''' <summary>
    ''' The context has the same shape as for user-defined moves but uses the wording "pre-defined".
    ''' It is built only when someone subscribes.
    ''' </summary>
    Private Sub myPreDefCons_MovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myPreDefCons.MovingItem
        If MovingPreDefinedConstraintEvent IsNot Nothing Then
            args.Context = "Move of pre-defined " & args.Item.GetTypeAndIDString() & " in " & GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."
            RaiseEvent MovingPreDefinedConstraint(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Raised on every move within the pre-defined list.
    ''' </summary>
    Private Sub myPreDefCons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of SOSConstraint)) Handles myPreDefCons.AfterMovingItem
        RaiseEvent AfterMovingPreDefinedConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' As with user-defined moves, the Constraints property change is raised, and the undo is built
    ''' only when someone subscribes.
    ''' </summary>
    Private Sub myPreDefCons_MovedItem(sender As Object, args As MovedListItemEventArgs(Of SOSConstraint)) Handles myPreDefCons.MovedItem
        MyBase.RaisePropertyChanged("Constraints")

        If MovedPreDefinedConstraintEvent IsNot Nothing Then

            ' The undo pack is built against myPreDefCons, where the move took place.
            Dim complementaryUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of SOSConstraint)(Me, Me.myPreDefCons, args)

            RaiseEvent MovedPreDefinedConstraint(Me, New MovedListItemWithUndoEventArgs(Of SOSConstraint)(args, complementaryUndoPack))

        End If
    End Sub

    ''' <summary>
    ''' Passes on a cancelled pre-defined move unchanged.
    ''' </summary>
    Private Sub myPreDefCons_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of SOSConstraint)) Handles myPreDefCons.MoveItemCanceled
        RaiseEvent MovePreDefinedConstraintCanceled(Me, args)
    End Sub

    Private Sub myPreDefCons_CreateNewItem(forList As Object, ByRef item As SOSConstraint) Handles myPreDefCons.CreateNewItem
        ' Throws whenever the pre-defined list asks for a new item.
        Throw New ApplicationError("The system of systems class does not allow creation of new constraints via the pre-defined constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub


#End Region

#End Region

#Region "Necessitation Suboption Dependencies"

    ''' <summary>
    ''' me_AddingEntity checks the necessitation dependency against myNecSuboptDeps and can cancel
    ''' the add through args.
    ''' </summary>
    Private Sub me_AddingNecessitationSuboptionDependency(who As SystemOfSystems, args As ModifyingListEventArgs(Of NecessitationSOSSuboptionDependency)) Handles Me.AddingNecessitationSuboptionDependency
        Me.me_AddingEntity(args.Item, Me.myNecSuboptDeps, args)
    End Sub

    Private Sub me_AddedNecessitationSuboptionDependency(sender As Object, args As ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency)) Handles Me.AddedNecessitationSuboptionDependency
        ' Hooks the dependency's ID changes to necSubOptDep_ChangingStringID. It is paired with
        ' the RemoveHandler below.
        AddHandler args.Item.ChangingStringID, AddressOf necSubOptDep_ChangingStringID
    End Sub

    Private Sub me_RemovedNecessitationSuboptionDependency(sender As Object, args As ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency)) Handles Me.RemovedNecessitationSuboptionDependency
        ' Detaches the ID handler from the removed necessitation dependency.
        RemoveHandler args.Item.ChangingStringID, AddressOf necSubOptDep_ChangingStringID
    End Sub

#End Region

#Region "Obviation Suboption Dependencies"

    ''' <summary>
    ''' The same checks through me_AddingEntity, this time against myObvSuboptDeps.
    ''' </summary>
    Private Sub me_AddingObviationSuboptionDependency(who As SystemOfSystems, args As ModifyingListEventArgs(Of ObviationSOSSuboptionDependency)) Handles Me.AddingObviationSuboptionDependency
        Me.me_AddingEntity(args.Item, Me.myObvSuboptDeps, args)
    End Sub

    Private Sub me_AddedObviationSuboptionDependency(sender As Object, args As ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency)) Handles Me.AddedObviationSuboptionDependency
        ' Hooks the obviation dependency's ID changes to obvSubOptDep_ChangingStringID.
        AddHandler args.Item.ChangingStringID, AddressOf obvSubOptDep_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaches the handler added in me_AddedObviationSuboptionDependency, so a removed dependency
    ''' stops calling back.
    ''' </summary>
    Private Sub me_RemovedObviationSuboptionDependency(ByVal sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency)) Handles Me.RemovedObviationSuboptionDependency
        RemoveHandler args.Item.ChangingStringID, AddressOf obvSubOptDep_ChangingStringID
    End Sub

#End Region

#End Region

End Class
