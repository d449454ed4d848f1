' Restores a Model's saved state and keeps its constraint lists consistent with the master
' constraint collection myCons. Deserialize clears existing data and lets the base class read its
' properties. It then reads the timeframe, utilization and an array of flags, loads the child
' entity collections, and reorders the four constraint views to match the saved GUID orderings.
' The protected Reset methods write straight into the same timeframe helper and flag slots. The
' myCons listeners re-raise list events as Model events, hook or unhook each constraint's rename
' event, and attach undo data. The listeners on the effected, non-effected, user-defined and
' pre-defined views send additions and removals through myCons and refuse to create new items.
Imports Common.Serialization.UtilFuncs
Imports TMO.Expressions
Imports TMO.UI

Imports libJEGAFE_vb_r_mt_dl = libJEGAFE_vb_r_mt

Partial Public Class Model
    Inherits Common.Entities.Entity
#If (Not OPTION_LoadTime) Then
#Region "Deserialization"
    ''' <summary>
    ''' The order of steps matters: data is cleared, then base properties, then scalar fields, then
    ''' child collections, and only after that are the saved orderings applied. Applying the
    ''' orderings needs the constraints to already be in myCons. Every extract call logs its
    ''' problems to errLog under this object's StringID.
    ''' </summary>
    Public Overrides Function Deserialize( _
        ByVal typeTag As Object, _
        ByVal from As Common.Serialization.IInputArchiveNode, _
        ByVal forAppVersion As Version, _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Clearing before anything is read keeps entries from an earlier load out of the
        ' collections that the DeserializeEntities calls below fill.
        ClearAllData() ' Quickly reset all relevant data structures and typical data to defaults.
        ' populate persistent properties.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        '
        _timeframeHelper.StartDate = extractDate(from, "StartDate", SystemOfSystems.StartDate, errLog, StringID)
        _timeframeHelper.NumTimeIntervals = extractInt32(from, "NumTimeIntervals", SystemOfSystems.NumTimeIntervals, errLog, StringID)
        ' TimeUnits is stored as a Byte. The default is converted to Byte for extractByte, and the
        ' result is cast back to the Units enum. CType to an enum does not check that the byte
        ' matches a defined member.
        _timeframeHelper.TimeUnits = CType(extractByte(from, "TimeUnits", CType(mySOS.TimeUnits, Byte), errLog, StringID), Common.Time.TimeAccumulation.Units)
        ' A missing Utilization reads as 1.0.
        _utilization = extractDouble(from, "Utilization", 1.0, errLog, StringID)
        ' Slot meanings, as the Reset methods below show: 0 reliability, 1 functions, 2 resources,
        ' 3 suboption dependencies, 4 technology options, 5 technology variables, 6 technology
        ' areas, 7 IsSelected. Slots 0, 1, 2 and 5 are set to False on every load and are not read
        ' from the archive.
        _bools(1) = False
        _bools(0) = False
        _bools(2) = False
        ' The flags that are read default to True when their key is absent.
        _bools(3) = extractBoolean(from, "UseSuboptionDependencies", True, errLog, StringID)
        _bools(4) = extractBoolean(from, "UseTechnologyOptions", True, errLog, StringID)
        _bools(5) = False
        _bools(6) = extractBoolean(from, "UseTechnologyAreas", True, errLog, StringID)
        _bools(7) = extractBoolean(from, "IsSelected", True, errLog, StringID)

        ' The listener gets this model and the same errLog. It is created before the child
        ' collections are read and stays alive for the rest of the call.
        Dim listener As New SerializationListener(Me, errLog)
        '
        ' Deserialize child objects
        '
        ' Deserialize the Constraints
        Common.Entities.UtilFuncs.DeserializeEntities(Of ModelConstraint)(typeTag, from, errLog, myCons, False, Me)
        ' Deserialize the NecessitationSuboptionDependencies
        Common.Entities.UtilFuncs.DeserializeEntities(Of NecessitationModelSuboptionDependency)(typeTag, from, errLog, myNecSuboptDeps, False, Me)
        ' Deserialize the ObviationSuboptionDependencies
        Common.Entities.UtilFuncs.DeserializeEntities(Of ObviationModelSuboptionDependency)(typeTag, from, errLog, myObvSuboptDeps, False, Me)
        ' Deserialize the TechnologyAreas
        Common.Entities.UtilFuncs.DeserializeEntities(Of ModelTechnologyArea)(typeTag, from, errLog, myTecAreas, False, Me)
        ' Deserialize the CompoundOptions
        Common.Entities.UtilFuncs.DeserializeEntities(Of ModelCompoundOption)(typeTag, from, errLog, myCompOpts, False, Me)
        ' Deserialize the TechnologyOptions
        Common.Entities.UtilFuncs.DeserializeEntities(Of ModelTechnologyOption)(typeTag, from, errLog, myLocalTecOpts, New Type() {GetType(SharedModelTechnologyOption)}, Me)
        ' Deserialize the SharedTechnologyOptions
        Common.Entities.UtilFuncs.DeserializeEntities(Of SharedModelTechnologyOption)(typeTag, from, errLog, mySharedTecOpts, False, Me)

        '   Uses the orderings to put everything in order.
        Dim preDefOrdering As Common.Collections.IReadOnlyCollection(Of Guid) = extractObject(Of Common.Collections.IReadOnlyCollection(Of Guid))(from, "PreDefConOrder", Nothing, Nothing, StringID)
        ' The orderings are extracted with Nothing as the log, so a missing or unreadable ordering
        ' adds no entry to errLog. Such an ordering comes back as Nothing.
        Dim userDefOrdering As Common.Collections.IReadOnlyCollection(Of Guid) = extractObject(Of Common.Collections.IReadOnlyCollection(Of Guid))(from, "UserDefConOrder", Nothing, Nothing, StringID)
        Dim effConOrdering As Common.Collections.IReadOnlyCollection(Of Guid) = extractObject(Of Common.Collections.IReadOnlyCollection(Of Guid))(from, "EffConOrder", Nothing, Nothing, StringID)
        Dim nonEffConOrdering As Common.Collections.IReadOnlyCollection(Of Guid) = extractObject(Of Common.Collections.IReadOnlyCollection(Of Guid))(from, "NonEffConOrder", Nothing, Nothing, StringID)
        ' The constraints are all in myCons by this point. Each view is paired with its own
        ' RemovingItem listener from below; that listener sends a removal to myCons whenever the
        ' item is in myCons.
        MatchOrder(userDefOrdering, myUserDefCons, AddressOf myUserDefCons_RemovingItem)
        MatchOrder(preDefOrdering, myPreDefCons, AddressOf myPreDefCons_RemovingItem)
        MatchOrder(nonEffConOrdering, myNonEffCons, AddressOf myNonEffCons_RemovingItem)
        MatchOrder(effConOrdering, myEffCons, AddressOf myEffCons_RemovingItem)

        ' Returns the log that MyBase.Deserialize returned, together with any entries the extract
        ' calls added to it.
        Return errLog
    End Function

#End Region ' DeSerialization
#End If

#Region "Property Resettors"
    ''' <summary>
    ''' Each Reset method writes directly to storage. Nothing in these methods raises
    ''' PropertyChanged or records undo.
    ''' </summary>
    Protected Sub ResetNumTimeIntervals(ByVal toVal As Integer)
        _timeframeHelper.NumTimeIntervals = toVal
    End Sub

    ''' <summary>
    ''' Sets the timeframe start on the shared timeframe helper that Deserialize also fills.
    ''' </summary>
    Protected Sub ResetStartDate(ByVal toVal As Date)
        _timeframeHelper.StartDate = toVal
    End Sub

    ''' <summary>
    ''' Sets the time unit on the same helper. The value is not checked against the defined Units
    ''' members.
    ''' </summary>
    Protected Sub ResetTimeUnits(ByVal toUnits As Common.Time.TimeAccumulation.Units)
        _timeframeHelper.TimeUnits = toUnits
    End Sub

    ''' <summary>
    ''' Slot 7 is the flag Deserialize reads from "IsSelected".
    ''' </summary>
    Protected Sub ResetIsSelected(ByVal toVal As Boolean)
        _bools(7) = toVal
    End Sub

    ''' <summary>
    ''' Slot 0. Deserialize resets it to False on load.
    ''' </summary>
    Protected Sub ResetUseReliability(toVal As Boolean)
        _bools(0) = toVal
    End Sub

    ''' <summary>
    ''' Slot 2. Deserialize resets it to False on load.
    ''' </summary>
    Protected Sub ResetUseResources(toVal As Boolean)
        _bools(2) = toVal
    End Sub

    ''' <summary>
    ''' Slot 1. Deserialize resets it to False on load.
    ''' </summary>
    Protected Sub ResetUseFunctions(toVal As Boolean)
        _bools(1) = toVal
    End Sub

    ''' <summary>
    ''' Slot 3, read from "UseSuboptionDependencies".
    ''' </summary>
    Protected Sub ResetUseSuboptionDependencies(toVal As Boolean)
        _bools(3) = toVal
    End Sub

    ''' <summary>
    ''' Slot 4, read from "UseTechnologyOptions".
    ''' </summary>
    Protected Sub ResetUseTechnologyOptions(toVal As Boolean)
        _bools(4) = toVal
    End Sub

    ''' <summary>
    ''' Slot 6, read from "UseTechnologyAreas".
    ''' </summary>
    Protected Sub ResetUseTechnologyAreas(toVal As Boolean)
        _bools(6) = toVal
    End Sub

    ''' <summary>
    ''' Slot 5. Deserialize resets it to False on load.
    ''' </summary>
    Protected Sub ResetUseTechnologyVariables(toVal As Boolean)
        _bools(5) = toVal
    End Sub

#End Region

#Region "Internal Event Listener Methods"

#Region "Constraint Events' Listeners"

#Region "myCons Event Listeners"

    ''' <summary>
    ''' The same args instance is relayed, so anything a subscriber sets on it is seen by myCons for
    ''' the pending addition.
    ''' </summary>
    Private Sub myCons_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myCons.AddingItem
        ' The context reads like "Addition of <constraint type and ID> to <model type and ID>."
        args.Context = "Addition of " + args.Item.GetTypeAndIDString + " to " + GetTypeAndIDString() + "."
        ' relay event
        RaiseEvent AddingConstraint(Me, args)
    End Sub

    Private Sub myCons_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myCons.AfterAddingItem
        RaiseEvent AfterAddingConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' Subscribing here pairs with the RemoveHandler in myCons_RemovedItem, so con_ChangingStringID
    ''' only follows constraints that are currently in myCons. AddedConstraint is raised only when
    ''' CreateUndoableListInsert returns an undo pack.
    ''' </summary>
    Private Sub myCons_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myCons.AddedItem
        AddHandler args.Item.ChangingStringID, AddressOf con_ChangingStringID
        RaisePropertyChanged("Constraints") ' notify of change of state.
        Dim undoPack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(myCons, AddedConstraintEvent, args, Me)
        If undoPack Is Nothing = False Then RaiseEvent AddedConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
    End Sub

    Private Sub myCons_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myCons.AddItemCanceled
        RaiseEvent AddConstraintCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' The context is built and the event raised only when someone subscribes to
    ''' RemovingConstraint. Unlike the addition context, this text has no closing period.
    ''' </summary>
    Private Sub myCons_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myCons.RemovingItem
        If RemovingConstraintEvent Is Nothing = False Then
            args.Context = "Removal of " + args.Item.GetTypeAndIDString + " from " + GetTypeAndIDString()
            RaiseEvent RemovingConstraint(Me, args)
        End If
    End Sub

    Private Sub myCons_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myCons.AfterRemovingItem
        RaiseEvent AfterRemovingConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' Unhooking the rename handler first stops a removed constraint from reaching
    ''' con_ChangingStringID.
    ''' </summary>
    Private Sub myCons_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myCons.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf con_ChangingStringID
        RaisePropertyChanged("Constraints") ' notify of change of state.

        ' The undo record and the RemovedConstraint event both depend on ResolveUndoPack returning
        ' a pack. When it returns Nothing, the removal is still done but nothing is recorded.
        Dim undoPack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myCons, RemovedConstraintEvent)
        If undoPack Is Nothing = False Then
            ' The GUID is used to read the constraint's index in each of the four views when this
            ' handler runs. ConReAddUndo stores these indices together with args.Index in myCons
            ' and the description text.
            Dim guid As Guid = args.Item.GUID
            undoPack.Add(New ConReAddUndo(Me, args.Item, args.Index, _
                                         "Remove " + args.Item.GetTypeAndIDString + " from " + GetTypeAndIDString, _
                                         myEffCons.IndexOf(guid), _
                                         myNonEffCons.IndexOf(guid), _
                                         myPreDefCons.IndexOf(guid), _
                                         myUserDefCons.IndexOf(guid), -1, -1))
            RaiseEvent RemovedConstraint(Me, New Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
        End If
    End Sub

    Private Sub myCons_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myCons.RemoveItemCanceled
        RaiseEvent RemoveConstraintCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' MakeMovingItemContext builds the context only when MovingConstraint has a subscriber. The
    ''' same args object is passed on.
    ''' </summary>
    Private Sub myCons_MovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myCons.MovingItem
        If MovingConstraintEvent Is Nothing = False Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)
            RaiseEvent MovingConstraint(Me, args)
        End If
    End Sub

    Private Sub myCons_AfterMovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myCons.AfterMovingItem
        RaiseEvent AfterMovingConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' The property name raised here is "ModelConstraints", while add and remove raise
    ''' "Constraints". A listener that filters by name has to watch for both.
    ''' </summary>
    Private Sub myCons_MovedItem(sender As Object, args As Common.Databinding.MovedListItemEventArgs(Of ModelConstraint)) Handles myCons.MovedItem
        RaisePropertyChanged("ModelConstraints") ' minimal indicator
        If MovedConstraintEvent Is Nothing = False Then
            ' A move undo is built only when MovedConstraint has subscribers, so an unobserved
            ' move records no undo.
            Dim undopack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ModelConstraint)(Me, myCons, args)
            RaiseEvent MovedConstraint(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint)(args, undopack))
        End If
    End Sub

    Private Sub myCons_MoveItemCanceled(sender As Object, args As Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint)) Handles myCons.MoveItemCanceled
        RaiseEvent MoveConstraintCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' New constraints get a temporary name built from "Constraint" and checked against myCons. The
    ''' description is empty, the improvement type is MAXIMIZE, the flag arguments are True, True,
    ''' False, and evaluation is Internal.
    ''' </summary>
    Private Sub myCons_CreateNewItem(forList As Object, ByRef item As ModelConstraint) Handles myCons.CreateNewItem
        item = New ModelConstraint(Me, Common.Identified.UtilFuncs.GenerateTempName(Of ModelConstraint)("Constraint", 1, myCons), "", ImprovementType.MAXIMIZE, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
    End Sub

#End Region ' My Code Listening to myCons

#Region "myEffCons Event Listeners"

    ''' <summary>
    ''' If the constraint is already in myCons, the view's own addition goes ahead. If it is not,
    ''' the view's addition is cancelled and the item is added to myCons using this view's
    ''' LastUndoPack. myCons' add events, checks and undo record then apply, all in the same undo
    ''' pack.
    ''' </summary>
    Private Sub myEffCons_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myEffCons.AddingItem
        If myCons.ContainsKey((args.Item.GUID)) = False Then 'Then myCons.AddingItem.... will trigger,
            args.Cancel = True 'So we cancel the addition,
            myCons.Add(args.Item, myEffCons.LastUndoPack) 'add it ourselves first and then let the item event trigger.
        End If
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args, so changes made by subscribers do not
    ''' reach the view's args.
    ''' </summary>
    Private Sub myEffCons_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myEffCons.AddedItem
        RaiseEvent AddedEffectedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' The view's removal runs directly only when the item is not in myCons. Otherwise it is
    ''' cancelled and replaced by a removal from myCons, so myCons' removal events and undo record
    ''' apply.
    ''' </summary>
    Private Sub myEffCons_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myEffCons.RemovingItem
        If myCons.ContainsKey((args.Item.GUID)) Then 'This mamke sure myCons.RemovingItem.... event will trigger
            args.Cancel = True 'And Cancels the If no one cancelled.
            myCons.Remove(args.Item) 'Now the event is triggered and if not canceled... so are we.
        End If
    End Sub

    Private Sub myEffCons_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myEffCons.RemovedItem
        RaiseEvent RemovedEffectedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' Only myCons creates new constraints through its CreateNewItem handler. Asking this view for
    ''' a new item always throws.
    ''' </summary>
    Private Sub myEffCons_CreateNewItem(forList As Object, ByRef item As ModelConstraint) Handles myEffCons.CreateNewItem
        Throw New Common.Exceptions.ApplicationError("The model class does not allow creation of new constraints via the effected constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub

#End Region

#Region "myNonEffCons Event Listeners"

    ''' <summary>
    ''' Same redirect as the effected view: a constraint not yet in myCons is added there first,
    ''' using this view's LastUndoPack.
    ''' </summary>
    Private Sub myNonEffCons_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myNonEffCons.AddingItem
        If myCons.ContainsKey((args.Item.GUID)) = False Then 'Then myCons.AddingItem.... will trigger
            args.Cancel = True 'So cancel the addition
            myCons.Add(args.Item, myNonEffCons.LastUndoPack) 'Add it ourselves and then let the item event trigger.

        End If
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args as AddedNonEffectedConstraint.
    ''' </summary>
    Private Sub myNonEffCons_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myNonEffCons.AddedItem
        RaiseEvent AddedNonEffectedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' Same as the effected view: a constraint held by myCons is removed through myCons instead of
    ''' directly from this view.
    ''' </summary>
    Private Sub myNonEffCons_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myNonEffCons.RemovingItem
        If myCons.ContainsKey((args.Item.GUID)) Then 'This mamke sure myCons.RemovingItem.... event will trigger
            args.Cancel = True 'And Cancels the If no one cancelled.
            myCons.Remove(args.Item) 'Now the event is triggered and if not canceled... so are we.
        End If
    End Sub

    Private Sub myNonEffCons_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myNonEffCons.RemovedItem
        RaiseEvent RemovedNonEffectedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' Always throws; new constraints come only from myCons.
    ''' </summary>
    Private Sub myNonEffCons_CreateNewItem(forList As Object, ByRef item As ModelConstraint) Handles myNonEffCons.CreateNewItem
        Throw New Common.Exceptions.ApplicationError("The model class does not allow creation of new constraints via the non-effected constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub

#End Region

#Region "myUserDefCons Event Listeners"

    ''' <summary>
    ''' Same redirect as the other views: if myCons lacks the constraint, this addition is cancelled
    ''' and the item is added to myCons with this view's LastUndoPack.
    ''' </summary>
    Private Sub myUserDefCons_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myUserDefCons.AddingItem
        If myCons.ContainsKey((args.Item.GUID)) = False Then
            args.Cancel = True
            myCons.Add(args.Item, myUserDefCons.LastUndoPack)
        End If
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args as AddedUserDefinedConstraint.
    ''' </summary>
    Private Sub myUserDefCons_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myUserDefCons.AddedItem
        RaiseEvent AddedUserDefinedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' If myCons holds the constraint, this removal is cancelled and done through myCons, so its
    ''' events and undo apply. Otherwise the view removes it directly.
    ''' </summary>
    Private Sub myUserDefCons_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myUserDefCons.RemovingItem
        If myCons.ContainsKey((args.Item.GUID)) Then
            args.Cancel = True
            myCons.Remove(args.Item)
        End If
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args as RemovedUserDefinedConstraint.
    ''' </summary>
    Private Sub myUserDefCons_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myUserDefCons.RemovedItem
        RaiseEvent RemovedUserDefinedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' Example: moving from Index 2 to NewIndex 5 gives "Move of user defined &lt;constraint&gt; in
    ''' &lt;model&gt; from index 2 to 5." The text is built only when there is a subscriber.
    ''' </summary>
    Private Sub myUserDefCons_MovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myUserDefCons.MovingItem
        If MovingUserDefinedConstraintEvent Is Nothing = False Then
            args.Context = "Move of user defined " + args.Item.GetTypeAndIDString + " in " + GetTypeAndIDString() + " from index " + CStr(args.Index) + " to " + CStr(args.NewIndex) + "."
            RaiseEvent MovingUserDefinedConstraint(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Passes the same args on, so subscribers see the final indices.
    ''' </summary>
    Private Sub myUserDefCons_AfterMovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myUserDefCons.AfterMovingItem
        RaiseEvent AfterMovingUserDefinedConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' "UserDefinedConstraints" is raised on every move. The complementary undo and the
    ''' MovedUserDefinedConstraint event happen only when that event has subscribers.
    ''' </summary>
    Private Sub myUserDefCons_MovedItem(sender As Object, args As Common.Databinding.MovedListItemEventArgs(Of ModelConstraint)) Handles myUserDefCons.MovedItem
        RaisePropertyChanged("UserDefinedConstraints")
        If MovedUserDefinedConstraintEvent Is Nothing = False Then
            Dim undoPack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ModelConstraint)(Me, myUserDefCons, args)
            RaiseEvent MovedUserDefinedConstraint(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' Re-raises the view's cancelled move as MoveUserDefinedConstraintCanceled with the same args.
    ''' </summary>
    Private Sub myUserDefCons_MoveItemCanceled(sender As Object, args As Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint)) Handles myUserDefCons.MoveItemCanceled
        RaiseEvent MoveUserDefinedConstraintCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Always throws; new constraints come only from myCons.
    ''' </summary>
    Private Sub myUserDefCons_CreateNewItem(forList As Object, ByRef item As ModelConstraint) Handles myUserDefCons.CreateNewItem
        Throw New Common.Exceptions.ApplicationError("The model class does not allow creation of new constraints via the user defined constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub

#End Region ' My Code Listening to myUserDefCons.....

#Region "myPreDefCons Event Listeners"

    ''' <summary>
    ''' Same redirect as the other views: if myCons lacks the constraint, this view's addition is
    ''' cancelled and the constraint is added to myCons with this view's LastUndoPack.
    ''' </summary>
    Private Sub myPreDefCons_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myPreDefCons.AddingItem
        If myCons.ContainsKey((args.Item.GUID)) = False Then 'Then myCons.AddingItem.... will trigger
            args.Cancel = True 'So cancel the addition,
            myCons.Add(args.Item, myPreDefCons.LastUndoPack) 'add it ourselves first and then let the item event trigger.
        End If 'All of this will transfer to myCons controller of Model class.
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args as AddedPreDefinedConstraint.
    ''' </summary>
    Private Sub myPreDefCons_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myPreDefCons.AddedItem
        RaiseEvent AddedPreDefinedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' A constraint held by myCons is removed through myCons. One that is not held there is removed
    ''' by the view directly.
    ''' </summary>
    Private Sub myPreDefCons_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelConstraint)) Handles myPreDefCons.RemovingItem
        If myCons.ContainsKey((args.Item.GUID)) Then 'This mamke sure myCons.RemovingItem.... event will trigger
            args.Cancel = True 'And Cancels the If no one cancelled.
            myCons.Remove(args.Item) 'Now the event is triggered and if not canceled... so are we.
        End If
    End Sub

    ''' <summary>
    ''' Relays a new args object built from the view's args as RemovedPreDefinedConstraint.
    ''' </summary>
    Private Sub myPreDefCons_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelConstraint)) Handles myPreDefCons.RemovedItem
        RaiseEvent RemovedPreDefinedConstraint(Me, New Common.Events.ModifiedListEventArgs(Of ModelConstraint)(args))
    End Sub

    ''' <summary>
    ''' Example: moving from Index 0 to NewIndex 3 gives "Move of pre-defined &lt;constraint&gt; in
    ''' &lt;model&gt; from index 0 to 3." The text is built only when MovingPreDefinedConstraint has
    ''' a subscriber.
    ''' </summary>
    Private Sub myPreDefCons_MovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myPreDefCons.MovingItem
        If MovingPreDefinedConstraintEvent Is Nothing = False Then
            args.Context = "Move of pre-defined " + args.Item.GetTypeAndIDString + " in " + GetTypeAndIDString() + " from index " + CStr(args.Index) + " to " + CStr(args.NewIndex) + "."
            RaiseEvent MovingPreDefinedConstraint(Me, args)
        End If
    End Sub

    ''' <summary>
    ''' Passes the same args on to AfterMovingPreDefinedConstraint subscribers.
    ''' </summary>
    Private Sub myPreDefCons_AfterMovingItem(sender As Object, args As Common.Databinding.MovingListItemEventArgs(Of ModelConstraint)) Handles myPreDefCons.AfterMovingItem
        RaiseEvent AfterMovingPreDefinedConstraint(Me, args)
    End Sub

    ''' <summary>
    ''' "PreDefinedConstraints" is always raised. The undo for the move is created only when
    ''' MovedPreDefinedConstraint has subscribers.
    ''' </summary>
    Private Sub myPreDefCons_MovedItem(sender As Object, args As Common.Databinding.MovedListItemEventArgs(Of ModelConstraint)) Handles myPreDefCons.MovedItem
        RaisePropertyChanged("PreDefinedConstraints")
        If MovedPreDefinedConstraintEvent Is Nothing = False Then
            Dim undoPack As Common.Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ModelConstraint)(Me, myPreDefCons, args)
            RaiseEvent MovedPreDefinedConstraint(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' Re-raises the view's cancelled move as MovePreDefinedConstraintCanceled with the same args.
    ''' </summary>
    Private Sub myPreDefCons_MoveItemCanceled(sender As Object, args As Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint)) Handles myPreDefCons.MoveItemCanceled
        RaiseEvent MovePreDefinedConstraintCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Always throws; new constraints come only from myCons.
    ''' </summary>
    Private Sub myPreDefCons_CreateNewItem(forList As Object, ByRef item As ModelConstraint) Handles myPreDefCons.CreateNewItem
        Throw New Common.Exceptions.ApplicationError("The model class does not allow creation of new constraints via the pre-defined constraints list.  This is a restriction imposed due to the inner workings of the class.")
    End Sub

#End Region ' My Code Listening to myPreDefCons.....

#End Region ' Constraints Listeners

#End Region ' Internal Event Listener Methods

End Class
