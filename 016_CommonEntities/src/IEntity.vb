Imports Common.Events
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Logging
Imports Common.Collections

''' <summary>
''' IDeserializationCallback runs only after the whole object graph has been deserialized, so
''' work placed there can see the other deserialized objects.
''' </summary>
Public Interface IEntity
	Inherits IStringAndUniquelyIdentified,
			 ISerializable,
			 System.Runtime.Serialization.IDeserializationCallback,
			 IVerifiable

#Region "Notes"
	Event ChangingNotes As EventHandler(Of IEntity, ModifyingValueEventArgs(Of String))
	Event AfterChangingNotes As EventHandler(Of IEntity, ModifyingValueEventArgs(Of String))
	''' <summary>
	''' Of the four notes events, only this one uses the with-undo argument type, so handlers
	''' that need undo data must subscribe here.
	''' </summary>
	Event ChangedNotes As EventHandler(Of IEntity, ModifiedValueWithUndoEventArgs(Of String))
	Event ChangeNotesCanceled As EventHandler(Of IEntity, ModifyValueCanceledEventArgs(Of String))

	Property Notes As String
	''' <summary>
	''' The parameterized form is write-only, so it can only be assigned, as in Notes(undos) =
	''' value, which routes the change through the given undo pack.
	''' </summary>
	WriteOnly Property Notes(undos As IUndoPack) As String

	''' <summary>
	''' Both to-do checks return a Log; pass an existing one to collect into it. Case is ignored
	''' unless ignoreCase is set to False.
	''' </summary>
	Function CheckNotesForToDos(Optional toDoLog As Log = Nothing,
								Optional ignoreCase As Boolean = True) As Log

	Function CheckEntityNotesForToDos(Optional toDoLog As Log = Nothing,
									  Optional ignoreCase As Boolean = True) As Log

	''' <summary>
	''' The four RemoveToDo overloads take either a log entry or plain text, each with or
	''' without an undo pack, and all report the outcome as a Boolean.
	''' </summary>
	Function RemoveToDo(toDoEnt As LogEntry,
						Optional ignoreCase As Boolean = True) As Boolean

	Function RemoveToDo(toDoEnt As LogEntry,
						undos As IUndoPack,
						Optional ignoreCase As Boolean = True) As Boolean

	Function RemoveToDo(toDoText As String,
						Optional ignoreCase As Boolean = True) As Boolean

	Function RemoveToDo(toDoText As String,
						undos As IUndoPack,
						Optional ignoreCase As Boolean = True) As Boolean
#End Region

	''' <summary>
	''' Each of these checks yields a single LogEntry rather than a whole Log.
	''' </summary>
	Function CheckNotes() As LogEntry
	Function CheckStringID() As LogEntry
	Function TestStringID(potential As String) As LogEntry

	ReadOnly Property TypeName As String
	ReadOnly Property TypeNameIsAcronym As Boolean
	''' <summary>
	''' This form returns a read-only list. The Sub overload appends to a list the caller owns
	''' instead.
	''' </summary>
	Function GetEntryPrototypes() As IReadOnlyList(Of LogEntryPrototype)
	Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))

	''' <summary>
	''' Resolve all of the references from their GUIDs to the actual references (or nothing)
	''' </summary>
	Sub ResolveAllReferences()

	''' <summary>
	''' Verify that all references, if the GUID isn't emtpy, are references and that they exist in the Entity
	''' </summary>
	''' <returns>True if any errors have been found (unresolved references, unreferenced references) that could cause a real error, false otherwise</returns>
	Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log

	''' <summary>
	''' The format overload lets callers choose how the type and ID are combined.
	''' </summary>
	Function GetTypeAndIDString() As String
	Function GetTypeAndIDString(format As String) As String

	''' <summary>
	''' Resolve the given <paramref name="toResolve"/> using the <see cref="IDMapManager">GUIDMapManager</see>, or return <paramref name="toResolve"/>
	''' </summary>
	''' <param name="toResolve">The <see cref="GuidField"/> to resolve based on the <see cref="IDMapManager">GUIDMapManager</see></param>
	''' <returns>The result of resolving <paramref name="toResolve"/></returns>
	Function ResolveID(toResolve As Guid) As Guid

	''' <summary>
	''' Clear out the ID maps from GUIDs to references and vice versa in the <see cref="IDMapManager">GUIDMapManager</see> for this Entity
	''' </summary>
	Sub ClearIDMaps()

	''' <summary>
	''' Clear all data in this Entity (generally for Garbage Collection)
	''' </summary>
	Sub ClearAllData()

	''' <summary>
	''' Utility method that detaches this entity and all referenced Entities and clears their maps so that running Garbage Collection can collect this Entity and all of the Entities it references without any Entities referencing up the hierarchy or through the hierarchy preventing this Entity and it's references from being disposed
	''' </summary>
	''' <remarks>Meant to be called in cleanups, etc.</remarks>
	Sub Detach()

	''' <summary>
	''' Create a copy of this Entity (generally just use CopyData or something similar to copy the data between two entities)
	''' </summary>
	Function Clone(Optional copyUID As Boolean = False) As IEntity

	''' <summary>
	''' The <see cref="GUIDMapManager">GUIDMapManager</see> that converts <see cref="GuidField"/>s to references and references back to
	''' their <see cref="GuidField"/>s
	''' </summary>
	ReadOnly Property IDMapManager As GUIDMapManager

	''' <summary>
	''' Copy the data from <paramref name="other"/> into this Entity, optionally copying it's <see cref="IStringAndUniquelyIdentified">Unique ID</see>
	''' </summary>
	''' <param name="other">The other Entity to copy the data from</param>
	''' <param name="copyUID">Flag used to only copy the UID if it's desired</param>
	''' <param name="undos">The <see cref="IUndoPack">IUndoPack</see> that will be used to make the changes in an <see cref="IUndoStep">IUndoStep</see></param>
	Sub CopyFrom(other As IEntity,
			Optional copyUID As Boolean = False,
			Optional undos As IUndoPack = Nothing)

	''' <summary>
	''' Test whether this Entity is equal to <paramref name="other"/> starting with the references from the given <paramref name="idMap"/> first
	''' </summary>
	''' <param name="other">The <see cref="IEntity">IEntity</see>to test against</param>
	''' <param name="idMap">The initial references to resolve with</param>
	Overloads Function Equals(other As IEntity,
						 idMap As GUIDMapManager) As Boolean

End Interface

Public Interface IVerifiable
	''' <summary>
	''' Verifies that this <see cref="IVerifiable"/> was created in a usable state (i.e. no fields are Nothing when they shouldn't be)
	''' </summary>
	''' <returns>Any LogEntries that need to be logged. Don't add any entries if the object is Verified successfully</returns>
	Function VerifyUsability(Optional errLog As Log = Nothing) As Log
End Interface
