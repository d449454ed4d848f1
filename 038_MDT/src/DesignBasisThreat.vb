Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Represents the specification of a design basis threat against a power system element or the power system as a whole.
''' </summary>
<TypeName("design basis threat")>
Public Class DesignBasisThreat : Inherits FailureMode

#Region "States, Events, Properties, & Indexers"

#Region "Event Modifying Accessors"

#Region "Hazards"

  ''' <summary>
  ''' Event fired before a hazard is added to this DBT.
  ''' </summary>
  Public Event AddingHazard As EventHandler(Of DesignBasisThreat, ModifyingListEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is succesfully added to this DBT.
  ''' </summary>
  Public Event AfterAddingHazard As EventHandler(Of DesignBasisThreat, ModifyingListEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is added to this DBT.
  ''' </summary>
  Public Event AddedHazard As EventHandler(Of DesignBasisThreat, ModifiedListWithUndoEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired if adding a hazard to this DBT is canceled.
  ''' </summary>
  Public Event AddHazardCanceled As EventHandler(Of DesignBasisThreat, ModifyListCanceledEventArgs(Of Hazard))

  ''' <summary>
  ''' Event fired before a hazard is removed from this DBT.
  ''' </summary>
  Public Event RemovingHazard As EventHandler(Of DesignBasisThreat, ModifyingListEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is succesfully removed from this DBT.
  ''' </summary>
  Public Event AfterRemovingHazard As EventHandler(Of DesignBasisThreat, ModifyingListEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is removed from this DBT.
  ''' </summary>
  Public Event RemovedHazard As EventHandler(Of DesignBasisThreat, ModifiedListWithUndoEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired if removing a hazard from this DBT is canceled.
  ''' </summary>
  Public Event RemoveHazardCanceled As EventHandler(Of DesignBasisThreat, ModifyListCanceledEventArgs(Of Hazard))

  ''' <summary>
  ''' Event fired before a hazard is moved in this DBT.
  ''' </summary>
  Public Event MovingHazard As EventHandler(Of DesignBasisThreat, MovingListItemEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is succesfully moved in this DBT.
  ''' </summary>
  Public Event AfterMovingHazard As EventHandler(Of DesignBasisThreat, MovingListItemEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired after a hazard is moved in this DBT.
  ''' </summary>
  Public Event MovedHazard As EventHandler(Of DesignBasisThreat, MovedListItemWithUndoEventArgs(Of Hazard))
  ''' <summary>
  ''' Event fired if moving a hazard in this DBT is canceled.
  ''' </summary>
  Public Event MoveHazardCanceled As EventHandler(Of DesignBasisThreat, MoveListItemCanceledEventArgs(Of Hazard))

#End Region 'Hazards

#End Region 'Event Modifying Accessors

  ''' <summary>
  ''' The log entry manager for all <see cref="DesignBasisThreat">DBT</see>-owned <see cref="LogEntry">log entries</see>.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DesignBasisThreat), False)

  ''' <summary>
  ''' Error codes for all <see cref="LogEntry">log entries</see> owned by <see cref="DesignBasisThreat">DBTs</see>.
  ''' </summary>
  Private Enum ERRS As Integer
    ''' <summary>
    ''' A DBT has no hazard types assigned.
    ''' </summary>
    NO_HAZARDS
  End Enum

  ''' <summary>
  ''' A list of <see cref="hazards">hazards</see> associated with this <see cref="DesignBasisThreat">threat</see>.
  ''' </summary>
  Private WithEvents myHazards As UIDObservableKeyedBindingListWithUndo(Of Hazard)

#Region "Properties"

  ''' <summary>
  ''' Gets the name of what kind of <see cref="IIdentified">IIdentified</see> this is.
  ''' </summary>
  ''' <value>The name of what kibnd of <see cref="IIdentified">IIdentified</see> this is.</value>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of DesignBasisThreat)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' A list of <see cref="hazards">hazards</see> associated with this <see cref="DesignBasisThreat">threat</see>.
  ''' </summary>
  ''' <value>A list of <see cref="hazards">hazards</see> associated with this <see cref="DesignBasisThreat">threat</see>.</value>
  Public ReadOnly Property Hazards() As IKeyedCollectionWithUndo(Of Guid, Hazard)
    Get
      ' Returns the live list, not a copy, so edits made through this property raise the same
      ' list events and handlers.
      Return myHazards
    End Get
  End Property

#End Region 'Properties

#End Region

#Region "Methods"

  ''' <summary>
  ''' Gets the <see cref="LogEntryPrototype">prototypes</see> for all <see cref="LogEntry">log entries</see>
  ''' that this DBT can have.
  ''' </summary>
  ''' <param name="into">The <see cref="List(Of LogEntryPrototype)">list</see> into which to store the <see cref="LogEntryPrototype">prototypes</see> for all
  ''' <see cref="LogEntry">log entries</see> that this <see cref="DesignBasisThreat">DBT</see> can have.</param>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    ' Base-class prototypes come first, followed by the ones owned by this class. Callers get
    ' the whole set in one list.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all <see cref="LogEntry">log entries</see> owned by <see cref="DesignBasisThreat">DBTs</see> into the given <paramref name="reg">registry</paramref>.
  ''' </summary>
  ''' <param name="reg">The <see cref="LogEntryRegistry(Of Integer, String)">registry</see> into which to register.</param>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Shared methods cannot be overridden, so this Shadows version calls the FailureMode
    ' registration itself before adding this class's entries.
    FailureMode.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  ''' Check that this DBT has at least one <see cref="Hazard"/>.
  ''' </summary>
  ''' <param name="owner">The <see cref="PowerUtility"/> that is considered the "owner" of the <see cref="Hazard"/>s that might be in error.</param>
  ''' <param name="errLog">The <see cref="Log"/> into which to put appropriate errors; if <c>Nothing</c> then no validation info will be recorded (though <see cref="VerifyUsability(Log)">more severe errors</see> might be).</param>
  ''' <returns>The <paramref name="errLog"/> into which appropriate errors were put, or, if <paramref name="errLog"/> is <c>Nothing</c>, a new <see cref="Log"/> containing the errors.</returns>
  Public Overridable Function CheckHasHazards(owner As PowerUtility, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Return errLog
  End Function
  ''' <summary>
  ''' Check all <see cref="myHazards"/>.
  ''' </summary>
  ''' <param name="owner">The <see cref="PowerUtility"/> that is considered the "owner" of the <see cref="Hazard"/>s that might be in error.</param>
  ''' <param name="errLog">The <see cref="Log"/> into which to put appropriate errors; if <c>Nothing</c> then no validation info will be recorded (though <see cref="VerifyUsability(Log)">more severe errors</see> might be).</param>
  ''' <returns>The <paramref name="errLog"/> into which appropriate errors were put, or, if <paramref name="errLog"/> is <c>Nothing</c>, a new <see cref="Log"/> containing the errors.</returns>
  Public Overridable Function CheckAllHazards(owner As PowerUtility, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    For Each haz In myHazards
      ' Each hazard is checked under the owning utility's StringID, so owner must not be Nothing
      ' here. All messages go into one shared log.
      haz.VerifyUsability(owner.StringID, errLog)
    Next
    Return errLog
  End Function

  ''' <summary>
  ''' Checks all of the <see cref="Note"/>s of all <see cref="myHazards"/> for 'TODO: ' marks, indicating
  ''' there is still work to be done to complete this <see cref="Hazard"/>/
  ''' </summary>
  ''' <param name="toDoLog">The <see cref="Log"/> to record the 'TODO's in (or <c>Nothing</c> to just check existence).</param>
  ''' <param name="ignoreCase">Whether or not to ignore the case of letters when looking for matches.</param>
  ''' <returns>The <paramref name="toDoLog"/> if it is not Nothing; otherwise Nothing.</returns>
  Public Overridable Function CheckHazardNotesForToDos(Optional toDoLog As Log = Nothing,
                                                       Optional ignoreCase As Boolean = True) As Log
    ' Scans the notes of every hazard in the list. An empty list adds nothing to the log.
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myHazards, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the fundamental <see cref="Note"/>s for 'TODO: ' marks, indicating there is still work to be done.
  ''' </summary>
  ''' <param name="toDoLog">The <see cref="Log"/> to record the 'TODO's in (or <c>Nothing</c> to just check existence).</param>
  ''' <param name="ignoreCase">Whether or not to ignore the case of letters when looking for matches.</param>
  ''' <returns>The <paramref name="toDoLog"/> if it is not Nothing; otherwise Nothing.</returns>
  Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing,
                                               Optional ignoreCase As Boolean = True) As Log
    toDoLog = CheckHazardNotesForToDos(toDoLog, ignoreCase)
    Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks the usability (recursively) of this <see cref="DesignBasisThreat"/> within the given <paramref name="owner">owning</paramref> <see cref="PowerUtility"/>.
  ''' </summary>
  ''' <param name="owner">The <see cref="PowerUtility"/> that currently owns this <see cref="DesignBasisThreat"/>.</param>
  ''' <param name="errLog">The <see cref="Log"/> into which to put appropriate errors; if <c>Nothing</c> then no validation info will be recorded (though <see cref="VerifyUsability(Log)">more severe errors</see> might be).</param>
  ''' <returns>The <paramref name="errLog"/> given, or, if <c>Nothing</c>, a newly constructed <see cref="Log"/> containing all recorded messages.</returns>
  Public Overridable Overloads Function VerifyUsability(owner As PowerUtility, Optional errLog As Log = Nothing) As Log
    ' The base call may return a new Log when errLog is Nothing. Reassigning it means both
    ' hazard checks write into that same log.
    errLog = MyBase.VerifyUsability(owner.StringID, errLog)
    CheckHasHazards(owner, errLog)
    CheckAllHazards(owner, errLog)
    Return errLog
  End Function
  ''' <summary>
  ''' Checks the usability (recursively) of this <see cref="DesignBasisThreat"/>.
  ''' </summary>
  ''' <param name="errLog">The <see cref="Log"/> into which to put appropriate errors; if <c>Nothing</c> then no validation info will be recorded (though <see cref="VerifyUsability(String, Log)">more severe errors</see> might be).</param>
  ''' <returns>The <paramref name="errLog"/> given, or, if <c>Nothing</c>, a newly constructed <see cref="Log"/> containing all recorded messages.</returns>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' When no owner is known, "unspecified" is used as the owner ID in the messages.
    Return VerifyUsability("unspecified", errLog)
  End Function
  Public Overrides Function VerifyUsability(owner As String,
                                            Optional errLog As Log = Nothing) As Log
    ' This overload runs only the base checks. The hazard checks run only through the
    ' PowerUtility overload.
    Return MyBase.VerifyUsability(owner, errLog)
  End Function

  ''' <summary>
  ''' Clones this <see cref="DesignBasisThreat"/> into a new one.
  ''' </summary>
  ''' <returns>The clone.</returns>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' Cloning goes through the copy constructor, so the hazards are cloned one by one as well.
    ' copyUID decides whether GUIDs are kept or new ones are made.
    Return New DesignBasisThreat(Me, copyUID)
  End Function
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim otherDBT = TryCast(obj, DesignBasisThreat)
    ' Value equality goes through the = operator, so Equals(Object) and = give the same answer
    ' for two threats.
    Return otherDBT IsNot Nothing AndAlso Me = otherDBT
  End Function
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim otherDBT = TryCast(other, DesignBasisThreat)
    If otherDBT Is Nothing Then Return False
    ' GUIDs are compared through idMap, so a copy with regenerated UIDs can still count as equal
    ' to its source.
    Return Common.Entities.UtilFuncs.ItemListEquality(myHazards, otherDBT.myHazards, idMap, True)
  End Function
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim otherDBT = TryCast(other, DesignBasisThreat)
    If otherDBT Is Nothing Then Return False
    ' This compares hazards while ignoring their GUIDs, so a clone made with copyUID False still
    ' matches.
    Return Common.Collections.UtilFuncs.ItemListEquality(myHazards, otherDBT.myHazards, IUniquelyIdentified.NonGUIDComparer(Of Hazard).INSTANCE)
  End Function
  ''' <summary>
  ''' Two references to the same object are equal without comparing any fields.
  ''' </summary>
  Public Shared Operator =(o1 As DesignBasisThreat, o2 As DesignBasisThreat) As Boolean
    If o1 Is o2 Then Return True
    ' The casts make this call the FailureMode operator. Without them, the call would bind to
    ' this operator again and recurse forever.
    If Not DirectCast(o1, FailureMode) = DirectCast(o2, FailureMode) Then Return False
    ' Hazards are compared in list order with no custom comparer. This runs only after the base
    ' parts are already equal.
    Return Common.Collections.UtilFuncs.ItemListEquality(o1.myHazards, o2.myHazards, Nothing)
  End Operator
  ''' <summary>
  ''' Defined as the exact negation of =, so the two operators can never disagree.
  ''' </summary>
  Public Shared Operator <>(o1 As DesignBasisThreat, o2 As DesignBasisThreat) As Boolean
    Return Not (o1 = o2)
  End Operator

  ''' <summary>
  ''' Serializes this <see cref="DesignBasisThreat"/> to the given <see cref="IOutputArchiveNode"/>.
  ''' </summary>
  ''' <param name="into">The <see cref="IOutputArchiveNode"/> to serialize this <see cref="DesignBasisThreat"/> to.</param>
  ''' <param name="errLog">The <see cref="Log"/> to put all errors into if there are any errors; if <c>Nothing</c>, a new <see cref="Log"/> will be created and handed off to the caller if necessary.</param>
  ''' <returns>The <paramref name="errLog">Log</paramref> if it is not Nothing, otherwise any generated errors (or Nothing if there were no errors).</returns>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    ' The base fields are written first and the hazards after them. Deserialize reads back in
    ' the same order, so the two must change together.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myHazards, typeTag, errLog)
    Return errLog
  End Function
  ''' <summary>
  ''' Deserializes this <see cref="DesignBasisThreat"/> from the given <see cref="IOutputArchiveNode"/>.
  ''' </summary>
  ''' <param name="from">The <see cref="IInputArchiveNode"/> to deserialize this <see cref="DesignBasisThreat"/> from.</param>
  ''' <param name="errLog">The <see cref="Log"/> to put all errors into if there are any errors; if <c>Nothing</c>, a new <see cref="Log"/> will be created and handed off to the caller if necessary.</param>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Mirrors Serialize: base fields first, then the hazards, read into the list this threat
    ' already owns.
    Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myHazards, False)
    Return errLog
  End Function

#Region "Hazards"

  ''' <summary>
  ''' Handles the event indicating a hazard is being added to this DBT.
  ''' <para>Vetoes the add if there is an existing hazard with the same ID.</para>
  ''' </summary>
  ''' <param name="sender">The owner.</param>
  ''' <param name="args">The event data.</param>
  Private Sub me_AddingHazard(sender As DesignBasisThreat, args As ModifyingListEventArgs(Of Hazard)) Handles Me.AddingHazard
    ' Hazard StringIDs must be unique within one threat. A duplicate is rejected with a
    ' semantic-category reason, and the list is left unchanged.
    If Not CheckIDUniqueness(args.Item.StringID, myHazards) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the DBT.", LogCategories.Error)
    End If
  End Sub
  ''' <summary>
  ''' Handles the event indicating a hazard was added to this DBT.
  ''' <para>Starts watching the hazard's ID for changes.</para>
  ''' </summary>
  ''' <param name="sender">The owner.</param>
  ''' <param name="args">The event data.</param>
  Private Sub myHazards_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Hazard)) Handles myHazards.AddedItem
    ' This pairs with the RemoveHandler below. Every hazard in the list reports its renames to
    ' this threat.
    AddHandler args.Item.ChangingStringID, AddressOf hazard_ChangingStringID
  End Sub
  ''' <summary>
  ''' Handles the event indicating a hazard was removed from this DBT.
  ''' <para>Stops watching the hazard's ID for changes.</para>
  ''' </summary>
  ''' <param name="sender">The owner.</param>
  ''' <param name="args">The event data.</param>
  Private Sub myHazards_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Hazard)) Handles myHazards.RemovedItem
    ' Detaching here stops a removed hazard's later renames from being handled by this threat,
    ' and stops the threat's handler from being kept alive by that hazard.
    RemoveHandler args.Item.ChangingStringID, AddressOf hazard_ChangingStringID
  End Sub

#End Region 'Hazards

#End Region 'Methods

#Region "Construction"

  ''' <summary>
  ''' <see cref="TieObservableCollectionOfEntity(Of EPT, ET)(EPT, ObservableKeyedBindingList(Of Guid, ET), String, String, Func(Of ET))">Ties</see> all <see cref="ObservableCollectionWithUndo(Of ET)">collections</see>
  ''' in this <see cref="DesignBasisThreat">DBT</see> to its <see cref="DesignBasisThreat.Changing">Changing</see> and <see cref="DesignBasisThreat.Changed">Changed</see> events.
  ''' </summary>
  Private Sub TieAllCollections()
    ' Wires the hazard list to this threat's change events. The factory makes new hazards with a
    ' generated name that starts from "Hazard" and 1 and is worked out against the hazards
    ' already in the list.
    Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, myHazards, "Hazards", "Hazard", Function() New Hazard(GenerateTempName("Hazard", 1, myHazards, False, False)))
  End Sub

  ''' <summary>
  ''' This forwards a pending hazard rename, with this threat, its hazard list and the "Hazard"
  ''' label, to the shared rename handler before the ID changes.
  ''' </summary>
  Private Sub hazard_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(DirectCast(who, Hazard), Me, myHazards, "Hazard", args)
  End Sub

  ''' <summary>
  ''' Duplicates all of the <typeparamref name="ET">entites</typeparamref> <paramref name="from"/> a <see cref="IReadOnlyCollection(Of ET)">Collection</see> <paramref name="into"/> another.
  ''' </summary>
  ''' <typeparam name="ET">The type of entities to duplicate.</typeparam>
  ''' <param name="from">The <see cref="IReadOnlyCollection(Of ET)">List</see> of <typeparamref name="ET"/>s to copy.</param>
  ''' <param name="into">The <see cref="ICollection(Of ET)">Collection</see> of <typeparamref name="ET"/>s to copy to.</param>
  ''' <param name="copyUID">Whether or not the UIDs should be copied or regenerated.</param>
  Private Sub DuplicateAll(Of ET As IEntity)( _
      ByVal from As IReadOnlyCollection(Of ET),
      ByVal into As IKeyedCollection(Of Guid, ET),
      ByVal copyUID As Boolean)
    ' Each hazard is cloned, not shared, so later edits to the copy never touch the source
    ' threat.
    For Each entry In from
      Dim copy = DirectCast(entry.Clone(copyUID), ET)
      ' The target list is already assigned to the WithEvents field, so this Add raises
      ' AddedItem and the new hazard's ID changes are watched from the start.
      into.Add(copy)
      ' Pulls the clone's own ID mappings into this threat's map, so references inside the
      ' hazard can still be resolved after copying.
      IDMapManager.AbsorbFrom(copy)
      ' When UIDs are regenerated, the source hazard is mapped to the clone's new GUID, so other
      ' references to the old hazard can be redirected to the copy.
      If Not copyUID Then IDMapManager(entry) = copy.GUID
    Next
  End Sub

  ''' <summary>
  ''' Initializes the log entry manager shared by all <see cref="DesignBasisThreat">DBTs</see>.
  ''' </summary>
  Shared Sub New()
    ' This runs once, before the class is first used, so the shared manager is checked against
    ' this type before any entry is registered.
    LOGENTMGR.AssertEntityType(GetType(DesignBasisThreat))
  End Sub

  ''' <summary>
  ''' Initializes a new blank instance of a <see cref="DesignBasisThreat">DBT</see>.
  ''' </summary>
  Public Sub New()
    ' Every constructor must assign myHazards before TieAllCollections, because the tie and its
    ' new-hazard factory both read that field.
    MyBase.New("")

    'Initialize collection to empty collection.
    Me.myHazards = New UIDObservableKeyedBindingListWithUndo(Of Hazard)(8, SortType.None)

    'Tie all collections to this DBT
    TieAllCollections()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of a <see cref="DesignBasisThreat">DBT</see>.
  ''' </summary>
  ''' <param name="name">The name of the new <see cref="DesignBasisThreat">DBT</see>.</param>
  Public Sub New(name As String)
    ' Same setup as the blank constructor: an empty, unsorted list with room for 8 hazards, then
    ' the tie.
    MyBase.New(name)

    'Initialize collection to empty collection.
    Me.myHazards = New UIDObservableKeyedBindingListWithUndo(Of Hazard)(8, SortType.None)

    'Tie all collections to this DBT
    TieAllCollections()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of a <see cref="DesignBasisThreat">DBT</see> based on a <see cref="FailureMode">failure mode</see>.
  ''' </summary>
  ''' <param name="copy">The <see cref="FailureMode">failure mode</see> to make a copy of.</param>
  ''' <param name="copyUID">Whether or not to copy UIDs.</param>
  Public Sub New(copy As FailureMode, Optional copyUID As Boolean = False)
    ' A plain failure mode carries no hazards, so the new threat starts with an empty hazard
    ' list.
    MyBase.New(copy, copyUID)

    'Initialize collection to empty collection.
    Me.myHazards = New UIDObservableKeyedBindingListWithUndo(Of Hazard)(8, SortType.None)

    'Tie all collections to this DBT
    TieAllCollections()
  End Sub
  ''' <summary>
  ''' Initializes a new instance of a <see cref="DesignBasisThreat">DBT</see> based on another <see cref="DesignBasisThreat">DBT</see>.
  ''' </summary>
  ''' <param name="copy">The <see cref="DesignBasisThreat">DBT</see> to make a copy of.</param>
  ''' <param name="copyUID">Whether or not to copy UIDs.</param>
  Public Sub New(copy As DesignBasisThreat, Optional copyUID As Boolean = False)
    ' The base part is copied first, then a fresh empty list is created and tied, and only then
    ' are the hazards duplicated into it. Adding hazards before the tie would skip the list
    ' handlers.
    MyBase.New(copy, copyUID)

    'Initialize collection to empty collection.
    Me.myHazards = New UIDObservableKeyedBindingListWithUndo(Of Hazard)(8, SortType.None)

    'Tie all collections to this DBT
    TieAllCollections()

    'Copy over the provided copy
    DuplicateAll(Of Hazard)(copy.myHazards, myHazards, copyUID)
  End Sub

#End Region 'Construction

End Class 'DesignBasisThreat
