Imports MDT
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

Namespace Global.MDT

   ''' <summary>An abstract class for entities that can experience outages.</summary>
   Public MustInherit Class Unreliable
      Inherits Common.Entities.Entity
      Implements IUnreliable

#Region "Events"

      ''' <summary>Fired immediately before a new failure mode instance is added to the existing collection.</summary>
      ''' <remarks>See implementation note.  The event args contains references to the event publisher, to the existing collection, and
      ''' the item to be added.  It also has a settable "cancel" property to prevent the new item from being added to the collection.</remarks>
      Public Event AddingFailureMode(sender As IUnreliable, args As ModifyingListEventArgs(Of FailureMode)) Implements IUnreliable.AddingFailureMode

      ''' <summary>Fired immediately after .AddingFailureMode if .AddingFailureMode was not canceled.</summary>
      Public Event AfterAddingFailureMode(sender As IUnreliable, args As ModifyingListEventArgs(Of FailureMode)) Implements IUnreliable.AfterAddingFailureMode

      ''' <summary>Fired after a new failure was successfully added to myFailModes.</summary>
      ''' <remarks>See implementation note.  The event args contains a reference to the event publisher, a reference 
      ''' to myFailModes, a reference to the added item, and an UndoPack to undo this operation.</remarks>
      Public Event AddedFailureMode(sender As IUnreliable, args As ModifiedListWithUndoEventArgs(Of FailureMode)) Implements IUnreliable.AddedFailureMode

      ''' <summary>Fired if a request to add a player to myFailModes was canceled.</summary>
      ''' <remarks>See implementation note.  The event args simply contains the item that was to be added.</remarks>
      Public Event AddFailureModeCanceled(sender As IUnreliable, args As ModifyListCanceledEventArgs(Of FailureMode)) Implements IUnreliable.AddFailureModeCanceled

      ''' <summary>Fired immediately before a failure mode instance is removed from the existing collection.</summary>
      ''' <remarks>See implementation note.  The event args contains references to the event publisher, to the existing collection, and
      ''' the item to be removed.  It also has a settable "cancel" property to prevent the new item from being removed from the collection.</remarks>
      Public Event RemovingFailureMode(sender As IUnreliable, args As ModifyingListEventArgs(Of FailureMode)) Implements IUnreliable.RemovingFailureMode

      ''' <summary>Fired immediately after .RemovingFailureMode if .RemovingFailureMode was not canceled.</summary>
      Public Event AfterRemovingFailureMode(sender As IUnreliable, args As ModifyingListEventArgs(Of FailureMode)) Implements IUnreliable.AfterRemovingFailureMode

      ''' <summary>Fired after a failure mode was successfully removed from myFailModes.</summary>
      ''' <remarks>See implementation note.  The event args contains a reference to the event publisher, a
      ''' reference to myFailModes, a reference to the removed item, and an UndoPack to undo this operation.</remarks>
      Public Event RemovedFailureMode(sender As IUnreliable, args As ModifiedListWithUndoEventArgs(Of FailureMode)) Implements IUnreliable.RemovedFailureMode

      ''' <summary>Fired if a request to remove a player to myFailModes was canceled.</summary>
      ''' <remarks>See implementation note.  The event args simply contains the item that was to be removed.</remarks>
      Public Event RemoveFailureModeCanceled(sender As IUnreliable, args As ModifyListCanceledEventArgs(Of FailureMode)) Implements IUnreliable.RemoveFailureModeCanceled

      ''' <summary>
      ''' Moves follow the same pattern as add and remove: Moving, then AfterMoving, then Moved with
      ''' an undo pack, or MoveCanceled.
      ''' </summary>
      Public Event MovingFailureMode(sender As IUnreliable, args As MovingListItemEventArgs(Of FailureMode)) Implements IUnreliable.MovingFailureMode
      Public Event AfterMovingFailureMode(sender As IUnreliable, args As MovingListItemEventArgs(Of FailureMode)) Implements IUnreliable.AfterMovingFailureMode
      Public Event MovedFailureMode(sender As IUnreliable, args As MovedListItemWithUndoEventArgs(Of FailureMode)) Implements IUnreliable.MovedFailureMode
      Public Event MoveFailureModeCanceled(sender As IUnreliable, args As MoveListItemCanceledEventArgs(Of FailureMode)) Implements IUnreliable.MoveFailureModeCanceled

#End Region 'Events

#Region "Fields"

      ''' <summary>The log entry manager for this class.</summary>
      Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Unreliable), False)

      Private Const TYPE_NAME As String = "unreliable"

      ''' <summary>A collection of potential failure modes for this piece of equipment.</summary>
      ''' <remarks>See implementation note.</remarks>
      Private WithEvents myFailModes As New UIDObservableKeyedBindingListWithUndo(Of FailureMode)(8, SortType.Unsorted)

#End Region 'Fields

#Region "Constructors"

      Shared Sub New()
         ' The prototype is stored once per class in the shared manager. It is then exposed
         ' through GetEntryPrototypes and RegisterAllLogEntries.
         LOGENTMGR.Prototype(ERRS.NO_FAIL_MODES) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
            "{0} does not have any assigned failure modes.",
            "An unreliable entity that has no failure modes is effectively perfectly reliable." & vbCrLf & vbCrLf &
            "If this is your intent for this entity, then you can safely ignore this message.",
            New String() {"The type and name of this unreliable entity."})
      End Sub

      Public Sub New(Optional name As String = "")
         MyBase.New(name)
      End Sub

      Public Sub New(copy As Unreliable, Optional copyUID As Boolean = False)
         MyBase.New(copy, copyUID)
         ' Failure modes are cloned, not shared with the copy source. Each clone goes through
         ' myFailModes.Add, so the AddedItem handler attaches the rename and property-change
         ' handlers to it.
         DuplicateAll(Of FailureMode)(copy.FailureModes, myFailModes, copyUID)
      End Sub

#End Region 'Constructors

#Region "Properties"

      ''' <summary>The tyupe of entity this is.</summary>
      ''' <remarks>See implementation note in Entity.vb.  This should be overridden by every class that inherits directly or indirectly from Entity.</remarks>
      Public Overrides ReadOnly Property TypeName As String
         Get
            Return TYPE_NAME
         End Get
      End Property

      ''' <summary>The mean time between outages for this entity.</summary>
      Public Overridable ReadOnly Property MTBF As Double
         Get
            ' Each read recomputes over the whole failure-mode list. Reading MTBF and MTTR
            ' separately runs the computation twice.
            Return UtilFuncs.ComputeReliability(myFailModes).First
         End Get
      End Property

      ''' <summary>The mean time to restore service after an outage of this enity.</summary>
      Public Overridable ReadOnly Property MTTR As Double
         Get
            Return UtilFuncs.ComputeReliability(myFailModes).Second
         End Get
      End Property

      ''' <summary>Useful for overestimation of outage rates of a set of unreliable entities.</summary>
      Public ReadOnly Property ApproximateOutagesPerYear As Double
         Get
            ' One computation supplies both values here, rather than reading MTBF and MTTR
            ' separately.
            Dim rel As Pair(Of Double, Double) = UtilFuncs.ComputeReliability(FailureModes)
            ' 8760 is the number of hours in a 365-day year, so this assumes MTBF and MTTR are in
            ' hours. Each outage cycle lasts MTBF + MTTR, so MTBF 1000 and MTTR 95 give 8760 /
            ' 1095 = 8 outages a year. A zero sum gives positive infinity, not an exception.
            Return 8760.0 / (rel.First + rel.Second)
         End Get
      End Property

      ''' <summary>The failure modes for this piece of equipment.</summary>
      ''' <remarks>See implementation note.</remarks>
      Public ReadOnly Property FailureModes As IKeyedCollectionWithUndo(Of System.Guid, FailureMode) Implements IUnreliable.FailureModes
         Get
            Return myFailModes
         End Get
      End Property

#End Region 'Properties

#Region "Methods"

      ''' <summary>Gets all entry prototypes that could be logged by this entity.</summary>
      ''' <param name="into">The collection to add the entry prototypes to.</param>
      Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
         ' Base prototypes are added first, then this class's prototypes.
         MyBase.GetEntryPrototypes(into)
         into.AddRange(LOGENTMGR.AllPrototypes)
      End Sub

      ''' <summary>Registers the log entries from this entity into a log entry registry.</summary>
      Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
         ' Shared methods are not overridden, so each level registers its parent's entries
         ' explicitly before its own.
         Common.Entities.Entity.RegisterAllLogEntries(reg)
         LOGENTMGR.RegisterAllEntries(reg)
      End Sub

      ''' <summary>Appends an error log with each failure mode that has a todo in its description.</summary>
      Public Overridable Function CheckUnreliableNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
         Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
      End Function

      Public Overridable Function CheckFailureModeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
         Return Common.Entities.UtilFuncs.CheckNotesForToDos(myFailModes, toDoLog, ignoreCase)
      End Function

      ''' <summary>See implementation note.</summary>
      Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
         ' Failure-mode to-dos are checked first, then the base entity. The returned log is passed
         ' on, so both sets of entries land in one log.
         toDoLog = CheckFailureModeNotesForToDos(toDoLog, ignoreCase)
         toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
         Return toDoLog
      End Function

      Private Enum ERRS
         NO_FAIL_MODES
      End Enum

      ''' <summary>Appends an error log if there are no FailureModes.</summary>
      Public Overridable Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
         ValidateLog(errLog)
         If myFailModes.Count = 0 Then
            ' The {0} placeholder of the NO_FAIL_MODES prototype gets the type-and-ID string, with
            ' its first letter upper-cased.
            LOGENTMGR.AddEntryIf(ERRS.NO_FAIL_MODES, errLog, Me, Driver.LogEntryRegistry,
                                 Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
         End If

         Return errLog
      End Function
      ''' <summary>Appends an error log entry in errLog for each failure mode that cannot be used in the simulator.</summary>
      Public Overridable Function CheckFailureModes(Optional errLog As Log = Nothing) As Log
         ValidateLog(errLog)

         For Each fm As FailureMode In myFailModes
            fm.VerifyUsability(GetTypeAndIDString, errLog)
         Next

         Return errLog
      End Function

#Region "VerifyUsability"

      ''' <summary>Appends an error log entry in errLog for everything in this object that can not be used in the simulator.
      '''    Does not guarantee that this object is usable, since it does not check any descendents.</summary>
      Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
         ' The base checks run first, and their returned log is used for the failure-mode checks.
         errLog = MyBase.VerifyUsability(errLog) 'Throw the exception if we're doing that.

         'Check that I've at least one failure mode (any entity can have an arbitrarily large number of failure modes)
         CheckFailureModes(errLog)
         ' An empty failure-mode list is reported with the NO_FAIL_MODES prototype, which is a
         ' Warning. The entity is still usable, just treated as perfectly reliable.
         CheckHasFailureModes(errLog)

         Return errLog
      End Function

#End Region 'VerifyUsability

#Region "Equals"

      ''' <summary>Returns true iff other is the same object, data-wise, as me.
      ''' 2 items are the same object, data-wise, iff
      ''' all of their properties are the same EXCEPT:
      ''' a. if they have ICloneable data, that data may be different objects (different pointers) as long as the data they point to
      '''    has the same values.
      ''' b. if they have IIDedData data, the data may be different as long as they refer to objects in the same way - i.e. they
      ''' refer to the same objects in their respective parents if the parents are LISTMEMBERs or the referenced objects themselves
      ''' are LISTMEMBERS.</summary>
      Public Overrides Overloads Function Equals(obj As Object) As Boolean
         If obj Is Me Then Return True
         Dim other As Unreliable = TryCast(obj, Unreliable)
         If other Is Nothing Then Return False 'This also catches if other is nothing.

         ' This compares the base Entity data and the failure modes with the default equality
         ' comparer. It does no GUID mapping.
         Return Me = other 'This uses Unreliable's = operator.
      End Function
      ''' <summary>Returns true iff this Equals other for all serialized fields.
      ''' <para>This method should _not_ care about User-id fields.</para></summary>
      ''' <param name="other">The object to compare with me.</param>
      ''' <param name="idMap">An guid map mapper to map other's guid fields to my (intended) equivalent guid fields.
      ''' If null, the guid fields are treated as normal serializable fields.</param>
      Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
         If other Is Me Then Return True
         If Not MyBase.Equals(other, idMap) Then Return False
         Dim o As Unreliable = TryCast(other, Unreliable)
         If o Is Nothing Then Return False

         If Not Common.Entities.UtilFuncs.ItemListEquality(Of FailureMode, FailureMode)(Me.myFailModes, o.myFailModes, idMap, True) Then Return False

         Return True
      End Function
      ''' <summary>Returns true iff this is the same as other for all serialized, non-GUID, fields.
      ''' Used as an optional efficiency to skip checking GUIDs (Use when sure that the GUIDs will be 
      ''' equal or checking equality of GUID fields is handled separately).
      ''' <para>This method should _not_ care about User-id fields.</para></summary>
      ''' <param name="other">The object to compare with me.</param>
      Public Overrides Overloads Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
         If other Is Me Then Return True
         If Not MyBase.NonGUIDEquals(other) Then Return False
         Dim o As Unreliable = TryCast(other, Unreliable)
         If o Is Nothing Then Return False

         ' Failure modes are compared with NonGUIDComparer, so differing GUIDs alone do not make
         ' them unequal.
         If Not Common.Collections.UtilFuncs.ItemListEquality(Of FailureMode, FailureMode)(Me.myFailModes, o.myFailModes, IUniquelyIdentified.NonGUIDComparer(Of FailureMode).INSTANCE) Then Return False

         Return True
      End Function

      Public Overloads Shared Operator =(o1 As Unreliable, o2 As Unreliable) As Boolean
         'Same object?
         If o1 Is o2 Then Return True

         'Same base data?
         If Not (DirectCast(o1, Common.Entities.Entity) = DirectCast(o2, Common.Entities.Entity)) Then Return False

         'Same failure modes?
         If Not Common.Collections.UtilFuncs.ItemListEquality(Of FailureMode, FailureMode)(o1.myFailModes, o2.myFailModes) Then Return False 'This is the default equality comparer.

         Return True
      End Operator
      Public Overloads Shared Operator <>(o1 As Unreliable, o2 As Unreliable) As Boolean
         ' This is always the exact negation of the = operator.
         Return Not o1 = o2
      End Operator

#End Region 'Equals

#Region "Serialization"

      Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
         errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

         ' Failure modes are written after the base data. Deserialize reads them in the same
         ' order.
         Common.Entities.UtilFuncs.SerializeEntities(into, myFailModes, typeTag, errLog)

         Return errLog
      End Function

      Public Overrides Function Deserialize(
         typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

         errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

         ' Keep this read order in step with Serialize: base data first, then failure modes.
         Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myFailModes, False)

         Return errLog
      End Function

#End Region 'Serialization

#End Region 'Methods

#Region "Inherited Functions"

      ''' <summary>Determines if this unreliable has, or inherits failure modes.</summary>
      ''' <returns>True iff this unreliable has or inherits failure modes.</returns>
      Protected Overridable Function HasOrInheritsFailureModes() As Boolean
         ' By default this counts only this entity's own failure modes.
         Return myFailModes.Count > 0
      End Function

      ''' <summary>Determines if the given unreliable in questions has or inherits failure modes.
      ''' Works for an arbitrary unreliable type, given the types of specs it inherits from.</summary>
      Protected Shared Function FindIfHasOrInheritsFailureModes(Of SpecT As {Specification})(ent As IUnreliable, specs As IEnumerable(Of SpecT)) As Boolean
         ' Only the failure modes each spec owns directly are counted, not any it inherits. With
         ' no specs, or only null ones, the loop adds nothing and the result is True.
         If ent.FailureModes.Count > 0 Then Return True 'I have my own failure modes; i am not perfectly reliable.

         'I have no failure modes.
         'If any of my specification parents are itself or inherits & uses at least one failure mode, then true.
         'Else, false.
         For Each spec As SpecT In specs
            If Not spec.IsNull Then
               ' DirectCast throws InvalidCastException if a non-null spec is not an IUnreliable.
               If DirectCast(CObj(spec), IUnreliable).FailureModes.Count = 0 Then Return False
            End If
         Next

         Return True
      End Function

      Private Sub myFailModes_AddingItem(sender As Object, args As ModifyingListEventArgs(Of FailureMode)) Handles myFailModes.AddingItem
         ' The context is built only when something subscribes to AddingFailureMode. With no
         ' subscribers the add goes ahead without a context.
         If AddingFailureModeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext("Parameter Study", args)
            RaiseEvent AddingFailureMode(Me, args)
         End If
      End Sub
      Private Sub myFailModes_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of FailureMode)) Handles myFailModes.AfterAddingItem
         RaiseEvent AfterAddingFailureMode(Me, args)
      End Sub

      Private Sub myFailModes_AddedItem(sender As Object, args As ModifiedListEventArgs(Of FailureMode)) Handles myFailModes.AddedItem
         ' These handlers stay attached while the item is in the list and are detached in
         ' myFailModes_RemovedItem. The two places must stay paired, or a removed failure mode
         ' keeps forwarding to this entity.
         AddHandler args.Item.ChangingStringID, AddressOf failMode_ChangingStringID 'Make sure we see if someone tries to change the name of failure mode.
         AddHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent 'Make sure we bubble up changes to the failuremode's properties.
         RaisePropertyChanged("FailureModes")

         ' AddedFailureMode is raised only when an undo pack comes back. PropertyChanged above is
         ' raised either way.
         Dim undo As IUndoPack = ResolveUndoPack(Of FailureMode)(myFailModes, AddedFailureModeEvent)
         If undo IsNot Nothing Then
            ' The undo step records the index, so undoing and redoing the add puts the item back
            ' at the same position.
            undo.Add(New UndoableListInsert(Of FailureMode)(myFailModes, args.Item, args.Index, "Add " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString & "."))
            RaiseEvent AddedFailureMode(Me, New ModifiedListWithUndoEventArgs(Of FailureMode)(args, undo))
         End If
      End Sub
      Private Sub myFailModes_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of FailureMode)) Handles myFailModes.AddItemCanceled
         RaiseEvent AddFailureModeCanceled(Me, args)
      End Sub
      Private Sub myFailModes_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of FailureMode)) Handles myFailModes.RemovingItem
         ' The removal context is built only when RemovingFailureMode has subscribers.
         If RemovingFailureModeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of Unreliable, FailureMode)(Me, args)
            RaiseEvent RemovingFailureMode(Me, args)
         End If
      End Sub
      Private Sub myFailModes_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of FailureMode)) Handles myFailModes.AfterRemovingItem
         RaiseEvent AfterRemovingFailureMode(Me, args)
      End Sub
      Private Sub myFailModes_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of FailureMode)) Handles myFailModes.RemovedItem
         RemoveHandler args.Item.ChangingStringID, AddressOf failMode_ChangingStringID 'Stop watching the failuremode for name changes.
         ' After removal, property changes on the item are no longer forwarded by this entity.
         RemoveHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent 'Stop watching the failuremode for property changes - they just get ignored.
         RaisePropertyChanged("FailureModes")

         'At this point, we want to setup the undopackage for removing the player from myFailModes.
         Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of FailureMode)(myFailModes, RemovedFailureModeEvent, args, GetTypeAndIDString)

         ' As with adding, RemovedFailureMode is skipped when no undo pack is produced.
         If undo IsNot Nothing Then RaiseEvent RemovedFailureMode(Me, New ModifiedListWithUndoEventArgs(Of FailureMode)(args, undo))
      End Sub
      Private Sub myFailModes_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of FailureMode)) Handles myFailModes.RemoveItemCanceled
         RaiseEvent RemoveFailureModeCanceled(Me, args)
      End Sub

      Private Sub myFailModes_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of FailureMode)) Handles myFailModes.MovingItem
         ' The move context is built only when MovingFailureMode has subscribers.
         If MovingFailureModeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of FailureMode)(GetTypeAndIDString, args)
            RaiseEvent MovingFailureMode(Me, args)
         End If
      End Sub
      Private Sub myFailModes_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of FailureMode)) Handles myFailModes.AfterMovingItem
         RaiseEvent AfterMovingFailureMode(Me, args)
      End Sub
      Private Sub myFailModes_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of FailureMode)) Handles myFailModes.MovedItem
         RaisePropertyChanged("FailureModes")

         ' The move undo is created only when MovedFailureMode has subscribers. FailureModes
         ' property-change listeners are notified on every move.
         If MovedFailureModeEvent IsNot Nothing Then
            Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myFailModes, args)
            RaiseEvent MovedFailureMode(Me, New MovedListItemWithUndoEventArgs(Of FailureMode)(args, undo))
         End If
      End Sub
      Private Sub myFailModes_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of FailureMode)) Handles myFailModes.MoveItemCanceled
         RaiseEvent MoveFailureModeCanceled(Me, args)
      End Sub

      Private Sub myFailModes_CreateNewItem(forList As Object, ByRef item As FailureMode) Handles myFailModes.CreateNewItem
         ' Failure modes created through the list's CreateNewItem hook always get a generated name
         ' rather than none.
         item = New FailureMode(GenerateTempName(Of FailureMode)("Failure Mode", 1, myFailModes)) 'Make sure it gets created with a name
      End Sub

#Region "IO eventing"

      Private Sub failMode_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
         entity_ChangingStringID(DirectCast(who, FailureMode), Me, myFailModes, "Failure Mode", args)
      End Sub

#End Region 'IO eventing

#End Region 'Inherited Functions

#Region "Private functions"

      ''' <summary>Duplicates items from 1 list, into another (usually empty)</summary>
      Private Sub DuplicateAll(Of ET As {Common.Entities.Entity})(from As IReadOnlyCollection(Of ET), into As IKeyedCollection(Of Guid, ET), copyUID As Boolean)
         For Each player As ET In from
            ' Cloning with copyUID False is expected to give the duplicate its own GUID.
            Dim dup As ET = DirectCast(player.Clone(copyUID), ET)
            ' When into is myFailModes, this Add raises the list's AddedItem event like any other
            ' insert.
            into.Add(dup)
            IDMapManager.AbsorbFrom(dup)
            ' This records the source item against the duplicate's GUID, so references to the
            ' source can be mapped to the copy.
            If Not copyUID Then IDMapManager(player) = dup.GUID
         Next
      End Sub

#End Region 'Private functions

   End Class

End Namespace
