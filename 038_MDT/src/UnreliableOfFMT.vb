Imports Common
Imports Common.Collections
Imports Common.Util
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Serialization
Imports Common.DataManagement
Imports Common.Tuples

''' <summary>
''' An unreliable type.
''' </summary>
''' <typeparam name="FMT">The specific failure mode type to use.</typeparam>
<TypeName("unreliable")> _
Public MustInherit Class Unreliable(Of FMT As {FailureMode, New})
  Inherits Entity
  Implements IUnreliable(Of FMT)

#Region "Events"

  Public Event AddingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AddingFailureMode
  Public Event AfterAddingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AfterAddingFailureMode
  Public Event AddedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifiedListWithUndoEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AddedFailureMode
  Public Event AddFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyListCanceledEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AddFailureModeCanceled

  Public Event RemovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT)) Implements IUnreliable(Of FMT).RemovingFailureMode
  Public Event AfterRemovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AfterRemovingFailureMode
  Public Event RemovedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifiedListWithUndoEventArgs(Of FMT)) Implements IUnreliable(Of FMT).RemovedFailureMode
  Public Event RemoveFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyListCanceledEventArgs(Of FMT)) Implements IUnreliable(Of FMT).RemoveFailureModeCanceled

  Public Event MovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovingListItemEventArgs(Of FMT)) Implements IUnreliable(Of FMT).MovingFailureMode
  Public Event AfterMovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovingListItemEventArgs(Of FMT)) Implements IUnreliable(Of FMT).AfterMovingFailureMode
  Public Event MovedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovedListItemWithUndoEventArgs(Of FMT)) Implements IUnreliable(Of FMT).MovedFailureMode
  Public Event MoveFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MoveListItemCanceledEventArgs(Of FMT)) Implements IUnreliable(Of FMT).MoveFailureModeCanceled

#End Region

#Region "Log Entries"

  Private Enum ERRS
    NO_FAIL_MODES
  End Enum

  ''' <summary>
  ''' Shared members of a generic class exist once per FMT, so each closed type has its own
  ''' manager.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Unreliable(Of FMT)), False)

  Private Shared ReadOnly Property NoFailModesPrototype() As LogEntryPrototype = _
    Logging.UtilFuncs.MakePrototypeWithBulk(LogCategories.Error,
                                  "{0} does not have any assigned failure modes.",
                                  "An unreliable entity that has no failure modes is effectively perfectly reliable.  If this is your intent for this entity, then you can safely ignore this message.",
                                  "{0} entities do not have any assigned failure modes.",
                                  "The type and name of this unreliable entity.")
  '--------------
  Shared Sub New()
    ' The prototype is registered in the shared constructor, before any instance can log the
    ' entry.
    LOGENTMGR.Prototype(ERRS.NO_FAIL_MODES) = NoFailModesPrototype
    LOGENTMGR.AssertEntityType(GetType(Unreliable(Of FMT)))
  End Sub

  ''' <summary>
  ''' No-failure-mode messages are collapsed by the prototype's tag once their count reaches the
  ''' threshold, which defaults to 10.
  ''' </summary>
  Public Shared Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "unreliable entities", Optional threshold As Integer = 10)

    CompressMessagesInLogThreshold(errLog, NoFailModesPrototype.Tag.ToString(), threshold, entTypeName)

  End Sub

  ''' <summary>
  ''' Required by the property engine.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of Unreliable(Of FMT))(Me, "Name")
    End Get
  End Property

  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' This type's prototypes are appended after the base entity's.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Base entity entries are registered before this type's.
    Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

#End Region

#Region "Attributes"

  ''' <summary>
  ''' WithEvents binds the AddedItem and RemovedItem handlers to whatever list the constructor
  ''' assigns.
  ''' </summary>
  Private WithEvents myFailModes As UIDObservableKeyedBindingListWithUndo(Of FMT)

  ''' <summary>
  ''' The MTBF for this unreliable type.
  ''' </summary>
  ''' <remarks>This may not be accurate in cases where failure modes overlap.</remarks>
  Public Overridable ReadOnly Property MTBF As Double
    Get
      ' This recomputes from every failure mode on each read. Reading both MTBF and MTTR
      ' computes the pair twice.
      Return ComputeReliability(myFailModes).First
    End Get
  End Property

  ''' <summary>
  ''' The MTTR for this unreliable type.
  ''' </summary>
  Public Overridable ReadOnly Property MTTR As Double
    Get
      Return ComputeReliability(myFailModes).Second
    End Get
  End Property

  Public ReadOnly Property ApproximateOutagesPerYear As Double
    Get
      ' The pair is computed once here and both parts are used. MTBF and MTTR each run the full
      ' computation on their own.
      Dim rParams = ComputeReliability(FailureModes)

      Dim meanUp = rParams.First
      Dim meanDown = rParams.Second

      ' MTBF and MTTR are treated as hours, since 365 * 24 = 8760 hours per year. For example,
      ' MTBF 990 and MTTR 10 give 8760 / 1000 = 8.76 outages. If both are zero, the Double
      ' division gives infinity rather than throwing.
      Return (365 * 24) / (meanUp + meanDown)
    End Get
  End Property

  ''' <summary>
  ''' Gets the failure modes available for this process step.
  ''' </summary>
  Public ReadOnly Property FailureModes As IKeyedCollectionWithUndo(Of Guid, FMT) Implements IUnreliable(Of FMT).FailureModes
    Get
      Return myFailModes
    End Get
  End Property

#End Region

#Region "Construction & Cloning"

  Public Sub New(Optional name As String = "")
    MyBase.New(name, True, True)

    ' Initial capacity is 8, and items are kept sorted by their Guid key.
    myFailModes = New UIDObservableKeyedBindingListWithUndo(Of FMT)(8, SortType.ByKey)

    '--------------
    ' Tie all collections to this object.
    '--------------
    TieAllCollections()

  End Sub

  Public Sub New(copy As Unreliable(Of FMT), Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    ' The list must be created before TieAllCollections, which receives it. It must also be tied
    ' before DuplicateAll adds the copies.
    myFailModes = New UIDObservableKeyedBindingListWithUndo(Of FMT)(8, SortType.ByKey)

    '--------------
    ' Tie all collections to this object.
    '--------------
    TieAllCollections()

    '--------------
    ' Duplicate collections
    '--------------
    DuplicateAll(Of FMT)(copy.FailureModes, myFailModes, copyUID)

  End Sub

#End Region

#Region "Helper Functions"
  ''' <summary>
  ''' Checks the notes of this unreliable entity for to-dos.
  ''' </summary>
  ''' <param name="toDoLog">The log to use if one is not provided.</param>
  Public Overridable Function CheckUnreliableNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    ' Only this entity's own notes are checked here. Failure mode notes are handled by
    ' CheckFailureModeNotesForToDos.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function
  ''' <summary>
  ''' Checks the notes of all failure modes of this unreliable entity for to-dos.
  ''' </summary>
  ''' <param name="toDoLog">The log to use if one is not provided.</param>
  Public Overridable Function CheckFailureModeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    '------------
    ' Check all failure modes
    '------------
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myFailModes, toDoLog, ignoreCase)
  End Function

  Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    '------------
    ' Check all FMs
    '------------
    toDoLog = CheckFailureModeNotesForToDos(toDoLog, ignoreCase)
    '------------
    ' Check the base entity
    '------------
    Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks this unreliable entity for has at lease one failure mode.
  ''' </summary>
  ''' <param name="errLog">The log to use if one is not provided.</param>
  ''' <returns>The log that entries were added to.</returns>
  Public Overridable Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' With reliability turned off, nothing is logged and the log is returned as is.
    If Not Driver.INSTANCE.PRMSettings.UseReliability Then Return errLog

    ' The entry is added only for an empty list. It names this entity by its type and ID, with
    ' the first letter raised.
    If myFailModes.Count = 0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_FAIL_MODES, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

    Return errLog

  End Function

  ''' <summary>
  ''' Checks all failure modes of this unreliable entity for usage/appropriateness.
  ''' </summary>
  ''' <param name="errLog">The log to use if one is not provided.</param>
  Public Overridable Function CheckFailureModes(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    For Each fm In myFailModes
      Dim usedBy = GetTypeAndIDString()

      ' Each mode is told which entity uses it, so its messages can name this entity.
      fm.VerifyUsability(usedBy, errLog)
    Next

    Return errLog

  End Function

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The log returned by the base is handed to both later checks. Their return values are
    ' ignored, so they must add to this same log.
    errLog = MyBase.VerifyUsability(errLog)

    '-------------
    ' Verify all failure modes
    '-------------
    CheckFailureModes(errLog)

    '-------------
    ' Verify that we have at least one FM
    '-------------
    CheckHasFailureModes(errLog)

    Return errLog
  End Function

  Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)
    ' Copying from itself must stop here. Otherwise Clear would empty the very list being
    ' iterated, and all failure modes would be lost.
    If other Is Me Then Return

    '------------
    ' Build the undo pack if we haven't been given one
    '------------
    If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

    MyBase.CopyFrom(other, copyUID, undos)

    ' If other is not an Unreliable(Of FMT), only the base entity properties are copied and the
    ' failure modes are left untouched.
    Dim what = TryCast(other, Unreliable(Of FMT))

    '-----------
    ' Copy this unreliable entity class
    '-----------
    If what IsNot Nothing Then

      '-----------
      ' Copy all Failure Modes
      '-----------
      myFailModes.Clear(undos)
      ' The clear and every add share one undo pack, so the whole copy is undone as a unit.
      For Each fm In what.FailureModes
        ' Clone is always called with True, whatever copyUID is. The copy constructor instead
        ' passes copyUID through.
        myFailModes.Add(DirectCast(fm.Clone(True), FMT), undos)
      Next

    End If

  End Sub

  ''' <summary>
  ''' Loads common unreliable properties of this entity from a property class entry.
  ''' </summary>
  ''' <param name="pe">The property to load from.</param>
  ''' <remarks>This is not performed on CONSTRUCTION.</remarks>
  Public Overridable Sub LoadUnreliablePropertyEntries(pe As PropertyEntry) Implements IUnreliable(Of FMT).LoadUnreliablePropertyEntries

    UtilFuncs.LoadUnreliablePropertyEntries(Of FMT)(Me, pe)

  End Sub

#End Region

#Region "Equality"

  Public Overrides Function Equals(obj As Object) As Boolean
    '----------
    ' Check reference equality
    '----------
    If obj Is Me Then Return True

    Dim uOther = TryCast(obj, Unreliable(Of FMT))
    ' This goes through operator =, which ignores any GUID map. Equals(IEntity, idMap) instead
    ' compares modes through the map.
    Return uOther IsNot Nothing AndAlso Me = uOther
  End Function

  ''' <summary>
  ''' Checks if another unreliable instance is equal to this.
  ''' </summary>
  ''' <param name="other">The other unreliable entity to check for equality with.</param>
  ''' <returns>True if equal, false if not.</returns>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    '-----------
    ' Check reference equality
    '-----------
    If other Is Me Then Return True

    Dim uOther = TryCast(other, Unreliable(Of FMT))

    '----------
    ' Check null
    '----------
    If uOther Is Nothing Then Return False

    '----------
    ' Check base class equality
    '----------
    If Not MyBase.Equals(other, idMap) Then Return False

    '--------------
    ' Check list equality
    '--------------
    If Not Common.Entities.UtilFuncs.ItemListEquality(Of FMT, FMT)(myFailModes, uOther.myFailModes, idMap, True) Then Return False

    Return True
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    '-----------
    ' Check reference equality
    '-----------
    If other Is Me Then Return True

    ' Failure modes are compared with the non-GUID comparer, so modes that differ only in GUID
    ' still count as equal.
    Dim uOther = TryCast(other, Unreliable(Of FMT))

    '----------
    ' Check null
    '----------
    If uOther Is Nothing Then Return False

    '----------
    ' Check base class equality
    '----------
    If Not MyBase.NonGUIDEquals(other) Then Return False

    '--------------
    ' Check list equality
    '--------------
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of FMT, FMT)(myFailModes, uOther.myFailModes, IUniquelyIdentified.NonGUIDComparer(Of FMT).INSTANCE) Then Return False

    Return True
  End Function

  Public Shared Operator =(o1 As Unreliable(Of FMT), o2 As Unreliable(Of FMT)) As Boolean

    ' Two Nothing references compare equal here.
    If o1 Is o2 Then Return True

    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of FMT, FMT)(o1.myFailModes, o2.myFailModes, Nothing) Then Return False

    Return True
  End Operator
  Public Shared Operator <>(o1 As Unreliable(Of FMT), o2 As Unreliable(Of FMT)) As Boolean
    ' This is defined as the negation of =, so the two operators always agree.
    Return Not o1 = o2
  End Operator

#End Region

#Region "Serialization"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    '---------------
    ' Serialize Failure Modes
    '---------------
    Common.Entities.UtilFuncs.SerializeEntities(Of FMT)(into, myFailModes, typeTag, errLog)

    Return errLog

  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    ' Base fields are read first, then failure modes, mirroring Serialize.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    '--------------
    ' Deserialize Failure Modes
    '--------------
    Common.Entities.UtilFuncs.DeserializeEntities(Of FMT)(typeTag, from, errLog, myFailModes, False)

    Return errLog

  End Function

#End Region

#Region "Helper Functions"

  ''' <summary>
  ''' Summarizes whether this process step has or inherits failure modes.
  ''' </summary>
  ''' <returns>True if it has at least one failure mode, and False otherwise.</returns>
  Protected Overridable Function HasOrInheritsFailureModes() As Boolean
    '------------
    ' Only check local failure modes.
    '------------
    Return myFailModes.Count > 0
  End Function

  ''' <summary>
  ''' Checks if the provided unreliable entity has or inherits failure modes from currently assigned specifications.
  ''' </summary>
  ''' <param name="ent">The mode entity to check.</param>
  ''' <param name="specs">The collection of specs to check against.</param>
  ''' <returns>True if it has at least one failure mode, and False otherwise.</returns>
  Protected Shared Function FindIfHasOrInheritsFailureModes(Of SpecT As Specification)(ent As IUnreliable(Of FMT),
                                                                                       specs As IEnumerable(Of SpecT)) As Boolean
    '------------
    ' Check for failure modes.  If we have any at all, then we are good to go.
    '------------
    If ent.FailureModes.Count > 0 Then Return True

    '------------
    ' Check for a spec without failure modes.  If we have any, then we pass on the overall condition.
    '------------
    For Each spec In specs
      ' A non-null spec with no failure modes fails the check. Null specs are skipped. With no
      ' local modes and no non-null specs, the result is still True.
      If Not spec.IsNull AndAlso spec.FailureModes.Count = 0 Then Return False
    Next

    '------------
    ' We passed everyting, so return true;
    '------------
    Return True
  End Function

#End Region

#Region "Event Functions"

  ''' <summary>
  ''' An add is cancelled under the NAMING category when another mode already has the same
  ''' StringID.
  ''' </summary>
  Private Sub me_AddingFailureMode(sender As IUnreliable(Of FMT), args As ModifyingListEventArgs(Of FMT)) Handles Me.AddingFailureMode
    '---------------
    ' Make sure we have unique failure modes.
    '---------------
    If Not CheckIDUniqueness(Of FMT)(args.Item.StringID, myFailModes) Then args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the " & TypeName & ".", LogCategories.Error)

  End Sub

  Private Sub myFailModes_AddedItem(sender As Object, args As ModifiedListEventArgs(Of FMT)) Handles myFailModes.AddedItem

    ' Handlers are attached on add and detached on remove. This keeps removed modes from
    ' forwarding events to this entity.
    AddHandler args.Item.ChangingStringID, AddressOf failMode_ChangingStringID
    AddHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent

  End Sub

  Private Sub myFailModes_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of FMT)) Handles myFailModes.RemovedItem
    RemoveHandler args.Item.ChangingStringID, AddressOf failMode_ChangingStringID
    RemoveHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent
  End Sub

  Private Sub failMode_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))

    ' A rename is checked against the sibling modes in myFailModes, under the label "Failure
    ' Mode".
    entity_ChangingStringID(Of Guid, FMT)(DirectCast(who, FMT), Me, myFailModes, "Failure Mode", args)

  End Sub

#End Region

#Region "Helper Functions"

  Private Sub TieAllCollections()

    '----------------
    ' Keep all of our failure modes that we tied to keys and added as entities.
    '----------------
    Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Unreliable(Of FMT), FMT)(Me,
                                                                             myFailModes,
                                                                             "FailureModes",
                                                                             "FailureMode",
                                                                             Function()
                                                                               ' This factory creates failure modes added through
                                                                               ' the tied collection.
                                                                               Dim item = New FMT()

                                                                               ' New modes get a temporary name built from the type
                                                                               ' name. Numbering starts at 1 and skips names
                                                                               ' already in myFailModes.
                                                                               item.StringID = GenerateTempName(Of FMT)(EachWordUpper(GetTypeName(Of FMT)("Name")), 1, myFailModes, False, False)

                                                                               Return item
                                                                             End Function)

  End Sub

  Private Sub DuplicateAll(Of ET As IEntity)(from As IReadOnlyCollection(Of ET),
                                             into As IKeyedCollection(Of Guid, ET),
                                             copyUID As Boolean)

    For Each item In from
      Dim clone = DirectCast(item.Clone(copyUID), ET)
      ' The clone is added first, then absorbed. The old-to-new GUID mapping is recorded only
      ' when UIDs are not copied.
      into.Add(clone)
      '------------
      ' Absorb our clone so that it merges any duplicate entities that have been cloned in other collection duplications.
      '------------
      IDMapManager.AbsorbFrom(clone)
      '-----------
      ' Add a GUID mapping from the old entity to the new clone, but only if
      ' we are not copying UIDs.
      '-----------
      If Not copyUID Then IDMapManager(item) = clone.GUID
    Next

  End Sub

#End Region

End Class
