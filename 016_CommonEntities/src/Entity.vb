Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices

Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified
Imports Common.Serialization
Imports Common.DataManagement

''' <summary>Base class for most entities to inherit from.</summary>
<Serializable()>
Public MustInherit Class Entity : Inherits BasicStringAndUniquelyIdentified : Implements IEntity

#Region "Internal Types"

#Region "Constants"

  ''' <summary>
  ''' This enum lists all of the log entry IDs used by this class.  These values distinguish the kinds of log entries this class creates.
  ''' </summary>
  Private Enum ERRS
    EMPTY_NAME_ERR_ID
    INVALID_NAME_CHAR_ERR_ID
  End Enum

#End Region

#End Region

#Region "Events"

  ''' <summary>
  ''' Event raised as the Notes are changing (this is a side effect free event - it should be used when absolutely necessary,
  ''' and carefully).
  ''' </summary>
  <NonSerialized()> _
  Public Event ChangingNotes As Common.Events.UtilFuncs.EventHandler(Of IEntity, ModifyingValueEventArgs(Of [String])) Implements IEntity.ChangingNotes

  ''' <summary>
  ''' Event raised right after the Notes are changed
  ''' (client handlers should ensure they do not rely on the ordering of handler responses).
  ''' </summary>
  <NonSerialized()> _
  Public Event AfterChangingNotes As Common.Events.UtilFuncs.EventHandler(Of IEntity, ModifyingValueEventArgs(Of [String])) Implements IEntity.AfterChangingNotes

  ''' <summary>
  ''' Event raised after the Notes have been changed.
  ''' </summary>
  <NonSerialized()> _
  Public Event ChangedNotes As Common.Events.UtilFuncs.EventHandler(Of IEntity, ModifiedValueWithUndoEventArgs(Of [String])) Implements IEntity.ChangedNotes

  ''' <summary>Event raised after the Notes are found not to be modified.</summary>
  <NonSerialized()> _
  Public Event ChangeNotesCanceled As Common.Events.UtilFuncs.EventHandler(Of IEntity, ModifyValueCanceledEventArgs(Of [String])) Implements IEntity.ChangeNotesCanceled

  ''' <summary>Event raised as this entity is being deserialized.</summary>
  <NonSerialized()> _
  Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing

  ''' <summary>Event raised as this entity is being serialized.</summary>
  <NonSerialized()> _
  Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

#End Region

#Region "Fields"

  ''' <summary>Holds the property info for the Notes property.</summary>
  <NonSerialized()> _
  Protected Shared ReadOnly NOTES_PROP As PropertyInfo = GetType([Entity]).GetProperty("Notes", Type.EmptyTypes) ' have to fully qualify this to prevent a lookup error at runtime.

  ''' <summary>Holds the property info for the string ID property of the BasicStringIdentified.</summary>
  <NonSerialized()> _
  Protected Shared ReadOnly STRING_ID_PROP As PropertyInfo = GetType(BasicStringIdentified).GetProperty("StringID", Type.EmptyTypes)

  ''' <summary>This character array contains all characters that cannot be used in string IDs.</summary>
  <NonSerialized()> _
  Protected Shared ReadOnly DEF_FORBIDDEN_STRINGID_CHARS As Char() = New [Char]() {}

  ''' <summary>Manages the log entries created by this class.</summary>
  <NonSerialized()> _
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Entity), False)

  ''' <summary>The regular expression used to split the notes at each TODO marker.</summary>
  <NonSerialized()> _
  Private Const TODO_RX As String = "\bTODO\W"

#Region "Type and String ID"

  ''' <summary>The default format string for the type and ID representation.</summary>
  <NonSerialized()> _
  Public Const DEF_TID_FORMAT As String = "{0} ""{1}"""

#End Region

#End Region

#Region "Static Constructor"

  ''' <summary>Handles static initialization of this class.</summary>
  Shared Sub New()
    ' Keyed by ERRS. For this entry {0} is the pluralized type name.
    LOGENTMGR.Prototype(ERRS.EMPTY_NAME_ERR_ID) = Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} must be given non-empty names.", _
                    "Entities must have non-empty names.  The names must be comprised of at least 1 usable character.", _
                    "The type of the entity.")
    ' For this entry {0} is the type name, {1} the forbidden set and {2} the forbidden
    ' characters found in the name.
    LOGENTMGR.Prototype(ERRS.INVALID_NAME_CHAR_ERR_ID) = Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Names for entities of type {0} cannot contain any of the following characters: {1}.  This one contains {2}.", _
                    "Entity names must not contain any forbidden characters.  By default, there are no forbidden characters.  However, specific types of entities can impose specific character restrictions.", _
                    "The type of the entity.", "The list of characters that are not allowed.", "The list of characters that are not allowed that appear in the string ID.")
  End Sub

#End Region

#Region "Notes"

  ''' <summary>Holds the notes placed by the user on this entity.</summary>
  Private _notes As [String]

#End Region

#Region "Type and String ID"

  ''' <summary>Holds the default type and string ID string for efficient access.</summary>
  <NonSerialized()> _
  Private _defTIDStr As [String]

#End Region

#Region "Properties"

  ''' <summary>Gets a {0} representing the type of this entity.</summary>
  ''' <remarks>Any name is permissible as it is used solely for display purposes.</remarks>
  Public MustOverride ReadOnly Property TypeName() As [String] Implements IEntity.TypeName

  ''' <summary>Creates a copy of this entity.</summary>
  ''' <param name="copyUID">Pass <c>True</c> to give the copy this entity's UID; <c>False</c> to create a new one.</param>
  ''' <returns>The copy.</returns>
  Public MustOverride Function Clone(Optional ByVal copyUID As [Boolean] = False) As IEntity Implements IEntity.Clone

  Public Overrides Property StringID As [String]
    Get
      Return MyBase.StringID
    End Get
    Set(value As [String])
      ' Null or empty becomes the empty string and other values are trimmed. The cached type/ID
      ' string is then rebuilt to match, and ResetStringID keeps the same rule.
      MyBase.StringID = If(String.IsNullOrEmpty(value), String.Empty, value.Trim())
      RebuildDefaultTIDString()
    End Set
  End Property

  ''' <summary>Gets or sets this table's notes.</summary>
  ''' <remarks>This cannot be null.  If a null value is passed to the setter, it will
  ''' be converted into the empty string.</remarks>
  Public Overloads Property Notes As [String] Implements IEntity.Notes
    Get
      Return _notes
    End Get
    Set(value As String)
      ' Goes through the undoable path with a new pack that this entity does not keep, so the
      ' change events still run but the caller gets nothing to undo with.
      Notes(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>Sets the Notes, recording any undo information in the given pack.</summary>
  ''' <param name="value">The new notes - can be null.</param>
  ''' <param name="undos">The undo pack to record the undo within (can be null).</param>
  ''' <remarks>This will throw if the particular derived class will not allow a null value for notes, but that is outside
  ''' the scope of this class.</remarks>
  Public Overloads WriteOnly Property Notes(ByVal undos As IUndoPack) As [String] Implements IEntity.Notes
    Set(value As String)
      ' Null becomes empty so that _notes stays non-null. BuildNotesChangeDescription and the
      ' equality checks depend on that.
      If value Is Nothing Then
        value = String.Empty
      End If
      UndoManager.ExecuteUndoablePropertyChange(Of IEntity, [String])(Me, _
                                                                 "Notes", _
                                                                 _notes, _
                                                                 value, _
                                                                 ChangingNotesEvent, _
                                                                 AfterChangingNotesEvent, _
                                                                 ChangedNotesEvent, _
                                                                 ChangeNotesCanceledEvent, _
                                                                 AddressOf MyBase.RaisePropertyChanged, _
                                                                 NOTES_PROP, _
                                                                 "Notes change", _
                                                                 BuildNotesChangeDescription(value), _
                                                                 undos, _
                                                                 Nothing, _
                                                                 True)
    End Set
  End Property

#End Region

#Region "Methods"

#Region "To Do Checking, Adding, and Removing"

  ''' <summary>Checks this entity's notes for TODO statements, adding log entries for each.</summary>
  ''' <param name="toDoLog">The log to add to (if null, a new log will be created).</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>The log containing any added entries.</returns> 
  Public Function CheckEntityNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As [Boolean] = True) As Log Implements IEntity.CheckEntityNotesForToDos
    ValidateLog(toDoLog)

    If [String].IsNullOrEmpty(_notes) Then
      Return toDoLog
    End If

    Dim flags As System.Text.RegularExpressions.RegexOptions = If(ignoreCase, RegexOptions.IgnoreCase, RegexOptions.None)
    Dim toDos As String() = Regex.Split(_notes, TODO_RX, flags)

    If toDos.Count = 0 Then
      Return toDoLog
    End If

    Dim LAST_INDEX As Integer = toDos.Length - 1
    For i As Integer = 1 To LAST_INDEX
      Dim toDo As String = toDos(i).Trim()
      If [String].IsNullOrEmpty(toDo) Then
        Continue For
      End If

      toDoLog.AddEntry(LogCategories.Information, toDo, Me)
    Next i

    Return toDoLog
  End Function

  ''' <summary>Checks this entity's notes for TODO statements, adding log entries for each.</summary>
  ''' <param name="toDoLog">The log to add to (if null, a new log will be created).</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>The log containing any added entries.</returns> 
  Public Overridable Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As [Boolean] = True) As Log Implements IEntity.CheckNotesForToDos
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>Removes a todo based on the log entry data.</summary>
  ''' <param name="toDoEnt">The log entry for the todo to remove (must have been generated by this entity's CheckNotesForToDos call).</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>True if a todo was found and removed, false if not.</returns>
  Public Overridable Function RemoveToDo(ByVal toDoEnt As LogEntry, Optional ByVal ignoreCase As Boolean = True) As Boolean Implements IEntity.RemoveToDo
    ' The entry's message is the text searched for in the notes.
    Return RemoveToDo(toDoEnt.Message, ignoreCase)
  End Function

  ''' <summary>Removes a todo based on the log entry data.</summary>
  ''' <param name="toDoEnt">The log entry for the todo to remove (must have been generated by this entity's CheckNotesForToDos call).</param>
  ''' <param name="undos">An undo pack in which undo data is to be recorded.</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>True if a todo was found and removed, false if not.</returns>
  Public Overridable Function RemoveToDo(ByVal toDoEnt As LogEntry, ByVal undos As IUndoPack, Optional ByVal ignoreCase As Boolean = True) As Boolean Implements IEntity.RemoveToDo
    Return RemoveToDo(toDoEnt.Message, undos, ignoreCase)
  End Function

  ''' <summary>Removes a todo based on the log entry data.</summary>
  ''' <param name="toDoText">The todo message to remove (must have been generated by this entity's CheckNotesForToDos call and then
  ''' presumably modified).</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>True if a todo was found and removed, false if not.</returns>
  Public Overridable Function RemoveToDo(ByVal toDoText As [String], Optional ByVal ignoreCase As [Boolean] = True) As Boolean Implements IEntity.RemoveToDo
    ' Undo data goes into a new pack that is not returned.
    Return RemoveToDo(toDoText, New UndoPack(""), ignoreCase)
  End Function

  ''' <summary>Removes a todo based on the log entry data.</summary>
  ''' <param name="toDoText">The todo message to remove (must have been generated by this entity's CheckNotesForToDos call and then
  ''' presumably modified).</param>
  ''' <param name="undos">An undo pack in which undo data is to be recorded.</param>
  ''' <param name="ignoreCase">Pass <c>True</c> to ignore case when searching; <c>False</c> to match case.</param>
  ''' <returns>True if a todo was found and removed, false if not.</returns>
  Public Overridable Function RemoveToDo(ByVal toDoText As [String], ByVal undos As IUndoPack, Optional ByVal ignoreCase As [Boolean] = True) As Boolean Implements IEntity.RemoveToDo
    If [String].IsNullOrEmpty(_notes) Then
      Return False
    End If

    Dim options As RegexOptions = If(ignoreCase, RegexOptions.IgnoreCase, RegexOptions.None)
    ' Group 1 spans the whole match: the marker, one non-word character, any whitespace, the
    ' escaped text and any trailing whitespace. Only the first occurrence is removed. The \s*
    ' before the text lets a message trimmed by CheckEntityNotesForToDos still line up with the
    ' notes.
    Dim match As Match = System.Text.RegularExpressions.Regex.Match(_notes, "\b(TODO\W\s*" & Literalize(toDoText) & "\s*)", options)

    If Not match.Success Then
      Return False
    End If

    Dim origNotes As String = _notes
    With match.Groups(1).Captures(0)
      ' Goes through the Notes setter, so the removal records undo data and raises the change
      ' events.
      Notes(undos) = _notes.Remove(.Index, .Length)
    End With

    ' Compares against the stored notes after the setter has run, so a change that did not take
    ' effect reports False even though a match was found.
    Return origNotes <> _notes
  End Function

#End Region

  ''' <summary>Gets a flag which determines whether the string returned by TypeName is an acronym.</summary>
  ''' <value>Too true or False.</value>
  ''' <remarks>This flag is used, in part, by the UtilFuncs.CreateNewName(EnumerableString,Entity,Boolean) to determine how to
  ''' capitalize the name of an entity's type in any logs it creates.  Default value is False.</remarks>
  Public Overridable ReadOnly Property TypeNameIsAcronym As [Boolean] Implements IEntity.TypeNameIsAcronym
    Get
      Return False
    End Get
  End Property

  ''' <summary>Gets the log entry prototypes for this entity.</summary>
  ''' <returns>An array of prototypes for this entity.</returns>
  Public Overridable Function GetEntryPrototypes() As IReadOnlyList(Of LogEntryPrototype) Implements IEntity.GetEntryPrototypes
    ' Capacity 2 matches the two ERRS entries registered by this class.
    Dim toRet As New List(Of LogEntryPrototype)(2)
    GetEntryPrototypes(toRet)
    Return toRet
  End Function

  ''' <summary>Adds the log entry prototypes for this entity to the given list.</summary>
  ''' <param name="into">The list of list entries to modify.</param>
  Public Overridable Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype)) Implements IEntity.GetEntryPrototypes
    ' Adds to the caller's list, so overrides can call this and then append their own
    ' prototypes.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>Registers all log entries for this class into the given log entry register.</summary>
  ''' <typeparam name="TagT">Whatever tag type is being used.</typeparam>
  ''' <param name="into">The registery into which to add the entries.</param>
  Public Overloads Shared Sub RegisterAllLogEntries(Of TagT)(ByVal into As LogEntryRegistry(Of Integer, TagT))
    LOGENTMGR.RegisterAllEntries(into)
  End Sub

  ''' <summary>Gets an array containing all characters that cannot be part of the string ID.</summary>
  ''' <value>An array of chars.</value>
  ''' <remarks>By default, all characters are allowed.</remarks>
  Public Overridable ReadOnly Property ForbiddenStringIDChars As Char()
    Get
      Return DEF_FORBIDDEN_STRINGID_CHARS
    End Get
  End Property

  ''' <summary>Resolves the provided ID "toResolve" in this entity's ID map, returning the entity's GUID.</summary>
  ''' <param name="toResolve">The ID to resolve.</param>
  ''' <returns>The resolved ID, Guid.Empty if not found.</returns>
  Public Function ResolveID(ByVal toResolve As Guid) As Guid Implements IEntity.ResolveID
    ' Requires the ID map, which is absent when the entity was constructed with needMapMgr
    ' False.
    Return _idMap(toResolve)
  End Function

  ''' <summary>Clears all ID maps within this entity.  Default implementation clears the entity's <c>IDMapManager</c> manager only.</summary>
  Public Overridable Sub ClearIDMaps() Implements IEntity.ClearIDMaps
    ' Requires the ID map, the same as ResolveID.
    _idMap.Clear()
  End Sub

  ''' <summary>Checks the notes to see if they are valid and returns the errors (if any) detected.</summary>
  ''' <returns>A collection describing the errors or, if no errors, an empty collection.</returns>
  Public Overridable Function CheckNotes() As LogEntry Implements IEntity.CheckNotes
    ' By default TestNotes accepts any notes, so this returns NULL_ENTRY.
    Return TestNotes(Notes)
  End Function

  ''' <summary>Checks a potential note value to see if it is valid and returns the errors (if any) detected.</summary>
  ''' <param name="potential">The potential notes value to check for validity.</param>
  ''' <returns>A collection describing the errors or, if no errors, an empty collection.</returns>
  Public Overridable Function TestNotes(ByVal potential As [String]) As LogEntry
    Return LogEntry.NULL_ENTRY
  End Function

  ''' <summary>
  ''' Resolves all references in this entity to the corresponding objects, if at all possible.
  ''' This method does not require any external input - rather it is used to resolve any internal links and connections to the
  ''' actual relevant objects.
  ''' The default implementation does nothing, as the default entity does not reference any object.
  ''' </summary>
  Public Overridable Sub ResolveAllReferences() Implements IEntity.ResolveAllReferences
    ' Do nothing by default.
  End Sub

  ''' <summary>Verifies that all references in this entity are resolved (as far as this entity is concerned, since
  ''' it will have no external references by default).</summary>
  ''' <param name="errLog">A log to which to record any problems found.</param>
  ''' <returns>False if any problems were encountered, True if not.</returns>
  Public Overridable Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log Implements IEntity.VerifyAllReferencesResolved
    Return ValidateLog(errLog)
  End Function

  ''' <summary>Clears all data from this entity and resets itself.</summary>
  Public Overridable Sub ClearAllData() Implements IEntity.ClearAllData
    ' Do nothing by default
  End Sub

  ''' <summary>Detaches this object from the system completely.</summary>
  ''' <remarks>The default object has no events to detach.</remarks>
  Public Overridable Sub Detach() Implements IEntity.Detach
    ' Nothing to do here
  End Sub

  ''' <summary>Checks a potential string ID name to see if it is valid.</summary>
  ''' <param name="potential">The potential name to check for validity.</param>
  ''' <returns>A collection describing the errors or, if no errors, an empty
  ''' collection.</returns>
  Public Overridable Function TestStringID(ByVal potential As [String]) As LogEntry Implements IEntity.TestStringID
    If String.IsNullOrEmpty(potential) Then
      ' The empty check comes first. This message takes the pluralized type name, while the
      ' forbidden-character message takes TypeName as it is.
      Return LOGENTMGR.CreateEntry(ERRS.EMPTY_NAME_ERR_ID, Pluralize(FirstCharUpper(Me.TypeName), False, True))
    ElseIf potential.IndexOfAny(ForbiddenStringIDChars) <> -1 Then
      Return LOGENTMGR.CreateEntry(ERRS.INVALID_NAME_CHAR_ERR_ID, TypeName, MakeForbiddenCharacterString(ForbiddenStringIDChars), MakeForbiddenCharacterString(FindBadChars(potential)))
    End If

    Return LogEntry.NULL_ENTRY
  End Function

  ''' <summary>Checks the string ID name to see if it is valid.</summary>
  ''' <returns>A collection describing the errors or, if no errors, an empty collection.</returns>
  Public Overridable Function CheckStringID() As LogEntry Implements IEntity.CheckStringID
    Return TestStringID(StringID)
  End Function

#Region "Type And ID"

  ''' <summary>Gets a string representing the object type and ID as defined by the current default type and ID format.</summary>
  ''' <returns>A [String] corresponding to this object's type and ID.</returns>
  Public Overridable Function GetTypeAndIDString() As String Implements IEntity.GetTypeAndIDString
    ' Returns the cached string, which stays current only while every change to StringID goes
    ' through the setter, ResetStringID or OnDeserialization.
    Return _defTIDStr
  End Function

  ''' <summary>Gets a string representing the object type and ID as defined by the given format.</summary>
  ''' <returns>A [String] corresponding to this object's type and ID.</returns>
  Public Overridable Function GetTypeAndIDString(ByVal format As String) As String Implements IEntity.GetTypeAndIDString
    Return String.Format(format, Me.TypeName, Me.StringID)
  End Function

#End Region

  ''' <summary>Verifies that this entity is usable.</summary>
  ''' <param name="errLog">A log to which to record any problems found.</param>
  ''' <returns>
  ''' If no errLog was passed in, then this is a newly created log containing the problems encountered
  ''' while performing this function; if an errLog was passed in, this is that passed in log.
  ''' </returns>
  ''' <remarks>The default entity checks its name and notes.</remarks>
  Public Overridable Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log Implements IVerifiable.VerifyUsability
    ValidateLog(errLog).AddEntry(CheckStringID())
    errLog.AddEntry(CheckNotes())
    Return errLog
  End Function

  ''' <summary>Copies the contents of the "other" entity into this one.</summary>
  ''' <param name="other">The entity to get all the data from.</param>
  ''' <param name="copyUID">
  ''' Pass <c>True</c> to set this entity's UID to the "other" entity's UID; 
  ''' <c>False</c> to leave it alone.
  ''' </param>
  ''' <param name="undos">An undo pack to use  when recording undos (pass null to not record them).</param>
  ''' <remarks>The default entity copies the notes data only.</remarks>
  Public Overridable Sub CopyFrom(ByVal other As IEntity, Optional ByVal copyUID As [Boolean] = False, Optional ByVal undos As IUndoPack = Nothing) Implements IEntity.CopyFrom
    ' Copying onto itself would only record no-op changes, so it returns early.
    If other Is Me Then
      Return
    End If

    ' A null pack is replaced with one built for this copy, so the copy still records undo data.
    If undos Is Nothing Then
      undos = UtilFuncs.BuildCopyFromUndoPack(other, Me)
    End If

    ' Copy all the data
    Notes(undos) = other.Notes

#Region "Copy String ID"

    Me.StringID(undos) = other.StringID

#End Region

#Region "Copy UID"

    If copyUID Then
      ' Captured before ResetUID overwrites it, because undo has to restore it.
      Dim oldUID As Guid = Me.GUID
      ' ResetUID bypasses the undo pack, so the change is recorded by hand just below.
      ResetUID(other.GUID) ' We cannot record undo data for a change in UID.

      If undos IsNot Nothing Then
        ' Looked up by name and a single Guid parameter on the runtime type. Both undo and redo
        ' call ResetUID: undo with the old UID, redo with the copied one.
        Dim resetUIDCall As MethodInfo = Me.GetType().GetMethod("ResetUID", {GetType([Guid])})
        undos.Add(New UndoableComplimentaryMethodCall(Me, resetUIDCall, resetUIDCall, {DirectCast(oldUID, [Object])}, {DirectCast(other.GUID, [Object])}, "Change of GUID for " & Me.GetTypeAndIDString() & " from " & oldUID.ToString() & " to " & other.GUID.ToString() & " (taken from " & DirectCast(other, IEntity).GetTypeAndIDString() & ")."))
      End If
    End If

#End Region

  End Sub

  Public Overrides Function Equals(ByVal obj As [Object]) As [Boolean]
    Dim other As Entity = TryCast(obj, Entity)
    ' Delegates to the = operator, which compares notes, GUID and string ID.
    Return Not (other Is Nothing) AndAlso Me = other
  End Function

  ''' <summary>
  ''' Checks to see if this object is equivalent to the provided one, but does not do any additional GUID checking.
  ''' </summary>
  ''' <param name="other">The object to check.</param>
  ''' <returns>True if the contents (but not necessarily the GUIDs) are equal, false if not.</returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then
      Return True
    End If

    Dim o As IEntity = TryCast(other, IEntity)
    ' The GUID is ignored here, so two entities with different GUIDs but equal notes and string
    ' ID are equal.
    Return o IsNot Nothing AndAlso _notes = o.Notes AndAlso Me.StringID = o.StringID
  End Function

  ''' <summary>
  ''' Checks to see if this object is "functionally" equivalent to the provided one, but does the GUID mapping check.
  ''' This means that the two entities may have different GUID values but if those GUID values are supposed to reference each other,
  ''' then this check will return true.
  ''' </summary>
  ''' <param name="other">The object to check.</param>
  ''' <returns>True if the contents are equivalent as defined above, false if not.</returns>
  ''' <remarks>The reason this is necessary is to support copy-paste and merging operations where the underlying GUIDs are going to differ
  ''' but the "functionality" is essentially the same.</remarks>
  Public Overridable Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean Implements IEntity.Equals
    If other Is Me Then
      Return True
    End If

    ' Other must not be null because its members are read directly. Other's GUID is mapped
    ' through idMap, so a pasted or merged copy with a new GUID can still compare equal.
    Return _notes = other.Notes AndAlso Me.StringID = other.StringID AndAlso Me.GUID = idMap(other.GUID)
  End Function

  ''' <summary>Checks to see if the provided entities are equivalent.</summary>
  ''' <param name="o1">The entity to check on the left.</param>
  ''' <param name="o2">The entity to check on the right.</param>
  ''' <returns>True if the contents are equal, false if not.</returns>
  Public Shared Operator =(ByVal o1 As [Entity], ByVal o2 As [Entity]) As [Boolean]
    ' Also covers the case where both are Nothing.
    If o1 Is o2 Then
      Return True
    End If

    If o1 Is Nothing OrElse o2 Is Nothing Then
      Return False
    End If

    If o1._notes <> o2._notes Then
      Return False
    End If

    ' The casts select the base-class operator. Comparing the two as Entity would call this
    ' operator again and never return.
    Return o1.GUIDEquals(o2) AndAlso DirectCast(o1, BasicStringIdentified) = DirectCast(o2, IStringIdentified)
  End Operator

#Region "Serialization"

#Region "Basic Serialization"

  ''' <summary>Checks to see if the provided entities are not equivalent.</summary>
  ''' <param name="o1">The entity to check on the left.</param>
  ''' <param name="o2">The entity to check on the right.</param>
  ''' <returns>False if the contents are equal, true if not.</returns>
  Public Shared Operator <>(ByVal o1 As Entity, ByVal o2 As Entity) As Boolean
    Return Not (o1 = o2)
  End Operator

  Public Overrides Sub OnDeserialization(sender As [Object])
    MyBase.OnDeserialization(sender)
    RebuildDefaultTIDString()
    ' The undo manager, the ID map and the cached type/ID string are NonSerialized, so they are
    ' rebuilt after deserialization. An entity built with needUndoMgr or needMapMgr False comes
    ' back with both managers.
    If _undoManager Is Nothing Then
      _undoManager = New UndoManager()
    End If
    If _idMap Is Nothing Then
      _idMap = New GUIDMapManager()
    End If
  End Sub

#End Region

  ''' <summary>Gets the ID map manager for this entity, providing access to its underlying ID map.</summary>
  Public ReadOnly Property IDMapManager As GUIDMapManager Implements IEntity.IDMapManager
    Get
      Return _idMap
    End Get
  End Property

  ''' <summary>Serializes this entity's notes into the given archive placemark.</summary>
  ''' <param name="typeTag">The tag to use to identify this object.</param>
  ''' <param name="into">The node to store the data into.</param>
  ''' <param name="forAppVersion">Specifies the version of the application for which the serialization is being written.</param>
  ''' <param name="errLog">The log to which errors will go.</param>
  ''' <returns>The log dictating any problems that have occurred.</returns>
  ''' <remarks>This saves the type, ID, and notes.</remarks>
  Public Overridable Function Serialize(ByVal typeTag As [Object], ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Serialize
    ValidateLog(errLog)

    ' Handlers run before any of this entity's fields are written.
    RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

    into.AddGuid("GUID", GUID)
    into.AddString("StringID", StringID)
    ' Empty notes are not written. Deserialize restores them as the empty string.
    If Not [String].IsNullOrEmpty(Notes) Then
      into.AddString("Notes", Notes)
    End If

    Return errLog
  End Function

  ''' <summary>Deserializes this entity's notes from the given archive placemark.</summary>
  ''' <param name="typeTag">The tag to use to dig into the archive.</param>
  ''' <param name="from">The node to get the data from.</param>
  ''' <param name="forAppVersion">Specifies the version of the application for which the deserialization is being read.</param>
  ''' <param name="errLog">The log to which errors will go.</param>
  ''' <returns>The log dictating any problems that have occurred.</returns>
  Public Overridable Function Deserialize(ByVal typeTag As [Object], ByVal from As IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
    ValidateLog(errLog)

    RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

    ' StringID is restored first because it is passed to the GUID extraction. A missing StringID
    ' falls back to the node's name.
    ResetStringID(ExtractString(from, "StringID", from.Name))
    ResetUID(ExtractGuid(from, "GUID", StringID))

    ' Written directly, so no undo data is recorded and no change events are raised. A missing
    ' Notes value gives the empty string, which pairs with Serialize leaving out empty notes.
    _notes = ExtractString(from, "Notes", String.Empty, Nothing, "", "")

    Return errLog
  End Function

#End Region

#End Region

#Region "Constructors"

#Region "Core"

  ''' <summary>Initializes a new instance of an entity with the given name.</summary>
  ''' <param name="name">The string ID name.</param>
  ''' <param name="needUndoMgr">Pass false to disable undo.</param>
  ''' <param name="needMapMgr">Pass false to disable the ID mapping.</param>
  Protected Sub New(Optional ByVal name As String = "", Optional ByVal needUndoMgr As Boolean = True, Optional ByVal needMapMgr As Boolean = True)
    MyBase.New(name)

    _notes = String.Empty
    ' TypeName is called here from the base constructor, so overrides must not depend on fields
    ' that a derived constructor has not set yet.
    RebuildDefaultTIDString()
    If needUndoMgr Then
      _undoManager = New UndoManager()
    End If
    If needMapMgr Then
      _idMap = New GUIDMapManager()
    End If
  End Sub

#End Region

  ''' <summary>Initializes a new instance of an entity based on an existing one.</summary>
  ''' <param name="copy">The entity to copy.</param>
  ''' <param name="copyUID">Pass True to set this object's UID to the copied object's UID, false to create a new UID.  If True is passed in, but the GUIDs are equal,
  ''' false will be passed in instead.</param>
  Protected Sub New(ByVal copy As [Entity], Optional ByVal copyUID As [Boolean] = True)
    MyBase.New(copy, copyUID)
    _notes = copy._notes
    _defTIDStr = copy._defTIDStr

    ' The copy gets fresh managers of its own and is never given the source's. Undo and mapping
    ' stay off when they were off in the source.
    _undoManager = If(copy._undoManager Is Nothing, Nothing, New UndoManager())
    _idMap = If(copy._idMap Is Nothing, Nothing, New GUIDMapManager())
  End Sub

#End Region

#Region "Undo Management"

  ''' <summary>Holds the undo manager for this entity (if any).</summary>
  <NonSerialized()>
  Private _undoManager As UndoManager

  ''' <summary>Gets or sets the undo manager used by this entity.</summary>
  Protected Property UndoManager As UndoManager
    Get
      Return _undoManager
    End Get
    Set(value As UndoManager)
      _undoManager = value
    End Set
  End Property

#End Region

#Region "ID Map"

  ''' <summary>Holds the ID map that converts between ID representations.</summary>
  <NonSerialized()>
  Private _idMap As GUIDMapManager

#End Region

#Region "Methods"

#Region "Resets"

  ''' <summary>Resets the notes of this entity.</summary>
  ''' <param name="notes">The new notes.</param>
  ''' <remarks>Note - this completely devoids this method of any Changing/Changed events and of validation.</remarks>
  Protected Overridable Sub ResetNotes(ByVal notes As [String])
    ' Bypasses the setter: no undo data, no events and no null-to-empty conversion.
    _notes = notes
  End Sub

  Protected Overrides Sub ResetStringID(ByVal toSID As [String])
    Dim trimmed As [String] = If(toSID Is Nothing, String.Empty, toSID.Trim())
    ' The cache is rebuilt from the trimmed argument rather than from StringID, so it does not
    ' depend on when the base class stores the new value.
    RebuildDefaultTIDString(trimmed)
    MyBase.ResetStringID(trimmed)
  End Sub

#End Region

#Region "Property Change Forwarding"

  ''' <summary>Forwards a captured property change to the changed property event.</summary>
  ''' <param name="sender">The captured sender.</param>
  ''' <param name="args">The captured args.</param>
  Protected Sub ForwardPropertyChangedEvent(ByVal sender As [Object], ByVal args As System.ComponentModel.PropertyChangedEventArgs)
    ' Only the property name is forwarded, so listeners see this entity as the sender rather
    ' than the captured one.
    MyBase.RaisePropertyChanged(args.PropertyName)
  End Sub

#End Region

#Region "Notes Parsing and Building"

  ''' <summary>Builds a notes change description for the specified change.</summary>
  ''' <param name="newNotes">The new notes to test.</param>
  ''' <returns>The description.</returns>
  Private Function BuildNotesChangeDescription(ByVal newNotes As String) As String
    ' Relies on _notes never being null. The constructor and the Notes setter both keep it
    ' non-null.
    Dim origNotes As String = _notes
    Dim notesText As [String] = newNotes

    If origNotes.Length > 55 Then
      ' Text over 55 characters is cut to its first 25 and last 25 around "...". Example: 100
      ' characters become 53.
      origNotes = origNotes.Substring(0, 25) & "..." & origNotes.Substring(origNotes.Length - 25)
    End If
    If notesText.Length > 55 Then
      notesText = notesText.Substring(0, 25) & "..." & notesText.Substring(notesText.Length - 25)
    End If

    Return BuildChangeDescription("Notes", Me, origNotes, notesText)
  End Function

  ''' <summary>Finds all the characters in the given string that are illegal for use in a name.</summary>
  ''' <param name="instr">The string to study.</param>
  ''' <returns>A list containing all the forbidden chars in the order in which they appear in the string.</returns>
  Private Function FindBadChars(ByVal instr As String) As Char()
    ' The length is an upper bound on how many distinct forbidden characters there can be.
    Dim toRet As New List(Of Char)(instr.Count)
    For Each ch As Char In instr
      ' Each forbidden character is kept once, in order of first appearance. Example: "a\tb\t"
      ' with Tab forbidden gives {Tab}.
      If IsForbidden(ch) AndAlso Not toRet.Contains(ch) Then
        toRet.Add(ch)
      End If
    Next ch

    Return toRet.ToArray()
  End Function

  Private Function IsForbidden(ByVal c As Char) As Boolean
    Return ForbiddenStringIDChars.Contains(c)
  End Function

  ''' <summary>Turns the given chars into a string for display purposes.</summary>
  ''' <param name="fromChars">The chars to convert.</param>
  ''' <returns>A string containing the character data, properly represented.</returns>
  Private Function MakeForbiddenCharacterString(ByVal fromChars As Char()) As [String]
    ' No special chars? just use string constructor
    Dim hasInvisible As Boolean = False
    ' If every character is visible they are joined as they are.
    For Each ch As Char In fromChars
      If IsInvisible(ch) Then
        hasInvisible = True
        Exit For
      End If
    Next ch

    If Not hasInvisible Then
      Return New String(fromChars)
    End If

    ' Ok, use more flexible string
    Dim toRet As String = [String].Empty

    ' Add a string of all the visible chars first.
    For Each ch As Char In fromChars
      If Not IsInvisible(ch) Then
        toRet &= ch
      End If
    Next ch

    ' Then add all the whitespace ones...
    For Each ch As Char In fromChars
      If IsInvisible(ch) Then
        ' Visible characters are joined without separators, then each invisible one is named
        ' after a comma. Example: {"/", ":", Tab, Line Feed} gives "/:, Tab, Line Feed".
        toRet &= If(toRet.Count = 0, "", ",")
        Select Case ch
          Case Chr(8)
            toRet &= " Backspace"

          Case ControlChars.Cr
            toRet &= " Carriage Return"

          Case ControlChars.FormFeed
            toRet &= " Form Feed"

          Case ControlChars.Lf
            toRet &= " Line Feed"

          Case ControlChars.NullChar
            toRet &= " Null"

          Case ControlChars.Tab
            toRet &= " Tab"

          Case ControlChars.VerticalTab
            toRet &= " Vertical Tab"

        End Select
      End If
    Next ch
    Return toRet
  End Function

  ''' <summary>Holds whether the given char is invisible or not.</summary>
  ''' <param name="ch">The char to check.</param>
  ''' <returns>True if invisible, false if not.</returns>
  Private Shared ReadOnly Property IsInvisible(ByVal ch As Char) As Boolean
    Get
      ' Backspace and Null count as invisible even though Char.IsWhiteSpace rejects them.
      Return Char.IsWhiteSpace(ch) OrElse ch = Chr(8) OrElse ch = ControlChars.NullChar
    End Get
  End Property

  ''' <summary>Makes the provided string literal so it may be safely used in a regular expression match.</summary>
  ''' <param name="str">The string to makeliteral.</param>
  ''' <returns>The literal string.</returns>
  Private Shared Function Literalize(ByVal str As [String]) As [String]
    ' Doubled because each character can gain one backslash.
    Dim sb As New StringBuilder(str.Length * 2)
    For Each ch As Char In str
      ' Every character that is not a letter, digit, underscore or whitespace is escaped. Example: "a.b(c)"
      ' becomes "a\.b\(c\)". Whitespace stays literal because the pattern is built without
      ' IgnorePatternWhitespace.
      If Not (Char.IsLetterOrDigit(ch) OrElse Char.IsWhiteSpace(ch) OrElse ch = "_"c) Then
        sb.Append("\"c)
      End If
      sb.Append(ch)
    Next ch
    Return sb.ToString()
  End Function

#End Region

#Region "Type And ID"

  Private Sub RebuildDefaultTIDString()
    RebuildDefaultTIDString(StringID)
  End Sub

  ''' <summary>Rebuilds the default type and id string based on the given string ID.</summary>
  ''' <param name="newSID">The string ID.</param>
  Private Sub RebuildDefaultTIDString(ByVal newSID As String)
    ' Example: TypeName Table and ID Orders give: Table "Orders".
    _defTIDStr = [String].Format(DEF_TID_FORMAT, TypeName, newSID)
  End Sub

#End Region

#End Region

End Class
