Imports Common.Progress
Imports System.Numerics
Imports System.IO
Imports Common.Util
Imports System.ComponentModel.DataAnnotations
Imports Common.Logging
Imports System.Runtime.Serialization
Imports System.Text.Json

''' <summary>
''' Contract for a serializer bound to one file. Load, Save and ConvertToArchive report problems
''' in the Log they return. Because it inherits IProgressMonitorable, a wrapper can relay its
''' progress, as VersionDispatchSerializer does. typeTag is handed through to the ISerializable
''' and archive calls so they can pick the right factory for the data.
''' </summary>
Public Interface ISerializer : Inherits IProgressMonitorable
    ''' <summary>Gets or sets the filename to save to / load from</summary>
    Property Filename As String
    ''' <summary>Gets or sets whether or not backups are made when doing saves.</summary>
    Property MakeBackups As Boolean
    ''' <summary>Loads this serializer's file into the passed object.</summary>
    ''' <param name="into">The serializable to hold the new data loaded from the file's contents</param>
    ''' <param name="errLog">An existing log (possibly null) that new events (and errors) can be appended to.  Note that, if passed as null, a new log will be created.  Either way, the log used in this function is returned.</param>
    ''' <remarks>Serializers may attempt to recover some amount of information even if an error happened.</remarks>
    Function Load(ByVal typeTag As Object, ByVal into As ISerializable, Optional ByVal errLog As Log = Nothing) As Log
    ''' <summary>Serializes the passed object to this serializer's file</summary>
    ''' <param name="from">An existing serializable to get data from</param>
    ''' <param name="asAppVersion">The version of the Application to save as.  If null (default) then the most recent version of the application available is used</param>
    ''' <remarks>If the file exists it should be overwritten.  If it does not, it should be created</remarks>
    Function Save(ByVal typeTag As Object, ByVal from As ISerializable, Optional asAppVersion As Version = Nothing) As Log
    ''' <summary>Converts the passed native data into an archive.</summary>
    ''' <param name="errLog">An existing log (possibly null) that new events (and errors) can be appended to.  Note that, if passed as null, a new log will be created.  Either way, the log used in this function is returned.</param>
    ''' <remarks><paramref name="native"/> will be cast to the type expected by the specific implementation's <see cref="NativeType"/></remarks>
    Function ConvertToArchive(ByVal typeTag As Object, ByVal native As Object, ByVal appVer As Version, Optional ByVal errLog As Log = Nothing) As Pair(Of Archive, Log)
End Interface

''' <summary>
''' Stored as a Byte, so the enum can hold at most 256 members. Values are implicit and follow
''' declaration order (Load = 0 through Backup = 4), so inserting or reordering members
''' renumbers the existing ones; add new members at the end. Each Display name is read through
''' DataAnnotations and can change without touching the identifier.
''' </summary>
Public Enum FileOperation As Byte
    <Display(Name:="Load")> Load
    <Display(Name:="Save")> Save
    <Display(Name:="Import")> Import
    <Display(Name:="Export")> Export
    <Display(Name:="Backup")> Backup
End Enum

''' <summary>
''' Brings data in from a foreign file format. OnNeedUserInput may be raised while Import is
''' still running, so handlers have to be attached before the call; a handler attached
''' afterwards never sees that request. Problems are reported in the returned Log.
''' </summary>
Public Interface IImporter : Inherits IProgressMonitorable
    ''' <summary>Raised when the importer needs some additional input from the user.</summary>
    Event OnNeedUserInput(ByVal sender As IImporter, ByVal evt As ImporterExporterInputArgs)
    ''' <summary>Gets the specific file format that this imports from.</summary>
    ReadOnly Property FileFormatGroup As FileFormatGroup
    ''' <summary>Imports in the the passed file, converting its data to the format loaded into memory</summary>
    Function Import(ByVal fromFile As String) As Log
End Interface
''' <summary>
''' The write-side mirror of IImporter. The same rule applies: handle OnNeedUserInput before
''' calling Export, or requests raised during the export go unanswered.
''' </summary>
Public Interface IExporter : Inherits IProgressMonitorable
    ''' <summary>Raised when the exporter needs some additional input from the user.</summary>
    Event OnNeedUserInput(ByVal sender As IExporter, ByVal evt As ImporterExporterInputArgs)
    ''' <summary>Gets the specific file format that this exports to.</summary>
    ReadOnly Property FileFormatGroup As FileFormatGroup
    ''' <summary>Exports to the passed file, converting its data to the format loaded into memory</summary>
    Function Export(ByVal toFile As String) As Log
End Interface

''' <summary>
''' An object which supports being Serialized via this system (Serialization - Deserialization - Load - Save etc).
''' </summary>
''' <remarks>Generally, implementing classes should have a constructor which takes an IReadableArchive as an argument so it can do an 'Unpack'.</remarks>
Public Interface ISerializable
    ''' <summary>
    ''' Places the data contained in this object into the archive (an IWritableArchive).  May throw if the data are malformed.
    ''' </summary>
    ''' <param name="typeTag">The object which should be tagged on the serialized data, to help lookup and create/invoke an appropriate ISerializable object on Deserialization.</param>
    ''' <param name="into">The archive node to populate with the object's data, (it may require its own children - that's OK - it should handle it)</param>
    ''' <param name="forVersion">The version of the Application to save as.</param>
    ''' <param name="errLog">An existing log (possibly null) that errors can be logged into.  If passed as null, a new log is created.  In either case, the error log is returned from the function.  If an error occurs in the function, it should be recorded in the log</param>
    Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                       ByVal forVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    ''' <summary>
    ''' Reconstitutes an object of this type from the archive node located at <paramref name="start"/>.  It should execute relatively quickly as constructors are disallowed (should assert if they don't know how to reconstitute based on the NodeType.Content[0] item)
    ''' </summary>
    ''' <param name="typeTag">The object which should be tagged on the serialized data, to help lookup and create/invoke an appropriate ISerializable object on Deserialization.</param>
    ''' <param name="from">The archive node to get data from, in order to deserialize</param>
    ''' <param name="errLog">An existing log (possibly null) that errors can be logged into.  If passed as null, a new log is created.  In either case, the error log is returned from the function.  If an error occurs in the function, it should be recorded in the log</param>
    ''' <returns>False if no object of this type could be reconstituted from the given archive node + its targets (i.e. a data error occurred)</returns>
    Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                         ByVal forVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Senders are typed as ISerializable, so handlers reach the object being processed without
    ''' a cast.
    ''' </summary>
    Event Serializing(ByVal sender As ISerializable, ByVal args As SerializeEventArgs)
    Event Deserializing(ByVal sender As ISerializable, ByVal args As DeserializeEventArgs)
End Interface

''' <summary>
''' An object representing a node that can be retrieved from an Archive
''' </summary>
Public Interface IArchiveNode
    ''' <summary>Raised when the Name of this node is changed</summary>
    Event ChangedName As Common.Events.UtilFuncs.EventHandler(Of IArchiveNode, Common.Events.ModifiedValueEventArgs(Of String))
    ''' <summary>Raised when the EntityType of this node is changed</summary>
    Event ChangedType As Common.Events.UtilFuncs.EventHandler(Of IArchiveNode, Common.Events.ModifiedValueEventArgs(Of Type))

    ''' <summary>
    ''' Changes to this value are announced through ChangedName.
    ''' </summary>
    Property Name As String
    ''' <summary>
    ''' Changes to this value are announced through ChangedType.
    ''' </summary>
    Property EntityType As Type

    ''' <summary>Gets the number of children that this node has</summary>
    ReadOnly Property ChildCount As Integer

    ''' <summary>
    ''' Declared as a Sub, so the log cannot be handed back. Pass a non-null errLog to see what
    ''' went wrong, because a log created inside for a Nothing argument is lost when the call
    ''' returns. The writer is supplied by the caller, who keeps ownership of it.
    ''' </summary>
    Sub WriteJSON(ByVal writer As Utf8JsonWriter,
                  ByVal options As JsonSerializerOptions,
                  Optional errLog As Log = Nothing)

End Interface

''' <summary>
''' A node with Data enclosed in it.
''' </summary>
Public Interface IInputArchiveNode : Inherits IArchiveNode
    ''' <summary>Gets a list of all the direct children of this node.</summary>
    ReadOnly Property AllChildren As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode)
    ''' <summary>Gets the first child of the given type (if any)</summary>
    ''' <param name="ofType">The type of node to search for</param>
    ''' <param name="strict">If true it must be exactly of the type passed, otherwise subclasses are acceptable</param>
    ReadOnly Property FirstChildOfType(ByVal ofType As Type, Optional ByVal strict As Boolean = False) As IInputArchiveNode
    ''' <summary>Gets all the direct children of the given type (if any)</summary>
    ''' <param name="ofType">The type of node to search for</param>
    ''' <param name="strict">If true it must be exactly of the type passed, otherwise subclasses are acceptable</param>
    ReadOnly Property ChildrenOfType(ByVal ofType As Type, Optional ByVal strict As Boolean = False) As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode)
    ''' <summary>Returns the first node which has its ObjKey set to the given value.
    ''' </summary>
    ReadOnly Property Child(ByVal byName As String) As IInputArchiveNode

#Region "Standard data contents"
    ''' <summary>Gets the data-store for this node.</summary>
    Function GetDataEnumerator() As DataStoreEnumerator(Of String)
#Region "Typed accessors"
    'Standard direct-access methods that implementations should also offer.

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetBoolean(ByVal name As String) As Boolean
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetBoolean(ByVal key As String, ByRef res As Boolean) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetByte(ByVal name As String) As Byte
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetByte(ByVal key As String, ByRef res As Byte) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetChar(ByVal name As String) As Char
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetChar(ByVal key As String, ByRef res As Char) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetDate(ByVal name As String) As Date
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetDate(ByVal key As String, ByRef res As Date) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetTimeSpan(ByVal name As String) As TimeSpan
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetTimeSpan(ByVal key As String, ByRef res As TimeSpan) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetDecimal(ByVal name As String) As Decimal
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetDecimal(ByVal key As String, ByRef res As Decimal) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetDouble(ByVal name As String) As Double
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetDouble(ByVal key As String, ByRef res As Double) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetInt16(ByVal name As String) As Int16
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetInt16(ByVal key As String, ByRef res As Int16) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetInt32(ByVal name As String) As Int32
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetInt32(ByVal key As String, ByRef res As Int32) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetInt64(ByVal name As String) As Int64
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetInt64(ByVal key As String, ByRef res As Int64) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetGuid(ByVal name As String) As Guid
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetGuid(ByVal key As String, ByRef res As Guid) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetSByte(ByVal name As String) As SByte
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetSByte(ByVal key As String, ByRef res As SByte) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetSingle(ByVal name As String) As Single
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetSingle(ByVal key As String, ByRef res As Single) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetString(ByVal name As String) As String
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetString(ByVal key As String, ByRef res As String) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetComplex(ByVal name As String) As Complex
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetComplex(ByVal key As String, ByRef res As Complex) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetUInt16(ByVal name As String) As UInt16
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetUInt16(ByVal key As String, ByRef res As UInt16) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetUInt32(ByVal name As String) As UInt32
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetUInt32(ByVal key As String, ByRef res As UInt32) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetUInt64(ByVal name As String) As UInt64
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetUInt64(ByVal key As String, ByRef res As UInt64) As Boolean

    ''' <summary>Retrieves the data that was stored under the given key. </summary>
    ''' <param name="name">The key, or name, for the object to retrieve from this object.</param>
    Function GetObject(ByVal name As String) As Object
    ''' <summary>Attempts to retrieve the data that was stored under the given key.  Only returns it if it's there, otherwise the default value is left in-place. </summary>
    ''' <param name="key">The key, or name, for the object to retrieve from this object.</param>
    ''' <param name="res">Storage for the result, if it's found.  Only modified if the search succeeds (but is included whether or not a search succeeds, to be assigned to a default in case the search fails)</param>
    ''' <returns>True if it's found, false if not.</returns>
    Function TryGetObject(ByVal key As String, ByRef res As Object) As Boolean

#End Region

#End Region

    ''' <summary>Deserializes the object found at the given node (using this as the root), via its IArchiveOperator</summary>
    ''' <param name="typeTag">The object which should be tagged on the serialized data, to help lookup and create/invoke an appropriate ISerializable object on Deserialization.</param>
    ''' <param name="conArgs">Optional arguments that can be supplied to the constructor. Only used if the class implementing IOperable has an argument-less constructor.  If it does then it is invoked with zero arguments (Activator.Instance(Of T) -> New T())</param>
    Function Deserialize(ByVal typeTag As Object, ByVal ParamArray conArgs() As Object) As Pair(Of ISerializable, Log)
    ''' <summary>
    ''' Generic form of the overload above. The result is typed as T, so callers skip the cast;
    ''' T must implement ISerializable. An empty conArgs is allowed and means no constructor
    ''' arguments.
    ''' </summary>
    Function Deserialize(Of T As ISerializable)(ByVal typeTag As Object, ByVal ParamArray conArgs() As Object) As Pair(Of T, Log)


    ''' <summary>Deserializes the object found at the given node (using this as the root), via its ArchiveOperator</summary>
    ''' <param name="typeTag">The object which should be tagged on the serialized data, to help lookup and create/invoke an appropriate ISerializable object on Deserialization.</param>
    ''' <param name="errLog">An existing log (possibly null) that errors can be logged into.  If passed as null, a new log is created.  In either case, the error log is returned from the function.  If an error occurs in the function, it should be recorded in the log</param>
    ''' <param name="conArgs">Arguments that can be supplied to a construtor if it exists (takes precedence over the argument-less constructor, if both exist)</param>
    Function Deserialize(ByVal typeTag As Object, ByVal errLog As Log, ByVal ParamArray conArgs() As Object) As Pair(Of ISerializable, Log)
    ''' <summary>
    ''' Generic form of the errLog overload. The log passed in, or a new one when it is Nothing,
    ''' comes back as the second item of the pair. Callers should carry on with that returned
    ''' log rather than with the reference they passed.
    ''' </summary>
    Function Deserialize(Of T As ISerializable)(ByVal typeTag As Object, ByVal errLog As Log, ByVal ParamArray conArgs() As Object) As Pair(Of T, Log)

    ''' <summary>
    ''' Reads the data from <paramref name="stream"/> by Deserializing into the given <paramref name="formatter"/>, leaving any remaining content.
    ''' </summary>
    Sub ReadFormatted(ByVal formatter As IFormatter, ByVal stream As Stream)
End Interface

''' <summary>
''' Write side of an archive node. Each Add call stores one named, typed value and pairs with
''' the Get and TryGet of the same type on IInputArchiveNode. A value written with AddInt32
''' should therefore be read with GetInt32 under the same name. Nested ISerializable objects go
''' through AddChild rather than AddObject, which is limited to flat values.
''' </summary>
Public Interface IOutputArchiveNode : Inherits IArchiveNode
    Sub AddBoolean(ByVal name As String, ByVal value As Boolean)
    Sub AddByte(ByVal name As String, ByVal value As Byte)
    ''' <summary>
    ''' A Char is one UTF-16 code unit. A character outside the Basic Multilingual Plane needs
    ''' two units and must go through AddString.
    ''' </summary>
    Sub AddChar(ByVal name As String, ByVal value As Char)
    Sub AddDate(ByVal name As String, ByVal value As Date)
    Sub AddTimeSpan(ByVal name As String, ByVal value As TimeSpan)
    ''' <summary>
    ''' Decimal keeps base-10 values exactly, which Double cannot (0.1 has no exact binary
    ''' form). Read such values back with GetDecimal so they are not rounded on the way.
    ''' </summary>
    Sub AddDecimal(ByVal name As String, ByVal value As Decimal)
    Sub AddDouble(ByVal name As String, ByVal value As Double)
    Sub AddInt16(ByVal name As String, ByVal value As Int16)
    Sub AddInt32(ByVal name As String, ByVal value As Int32)
    Sub AddInt64(ByVal name As String, ByVal value As Int64)
    Sub AddGuid(ByVal name As String, ByVal value As System.Guid)
    Sub AddObject(ByVal name As String, ByVal value As Object) 'This one can't guarantee future compatibility - only use it for flat concepts
    Sub AddSByte(ByVal name As String, ByVal value As SByte)
    Sub AddSingle(ByVal name As String, ByVal value As Single)
    Sub AddString(ByVal name As String, ByVal value As String)
    ''' <summary>
    ''' System.Numerics.Complex is a pair of Doubles, one for the real part and one for the
    ''' imaginary part.
    ''' </summary>
    Sub AddComplex(ByVal name As String, ByVal value As Complex)
    Sub AddUInt16(ByVal name As String, ByVal value As UInt16)
    Sub AddUInt32(ByVal name As String, ByVal value As UInt32)
    Sub AddUInt64(ByVal name As String, ByVal value As UInt64)

    ''' <summary>Creates a node for the given object (which presumably implements ISerializable), as-typed (optionally for the given 'name'), using the given <paramref name="typeTag"/> in the information to retrieve an appropriate object factory.
    ''' or (if there's no factory) the core object)</summary>
    ''' <param name="child">The object to archive (it's type will be appended to it's parent's name to generate its name, if a name is not supplied)</param>
    ''' <param name="typeTag">The object which should be tagged on the serialized data, to help lookup and create/invoke an appropriate ISerializable object on Deserialization.</param>
    ''' <param name="asType">The type to store it as, (useful for specifying an interface the object implements in order to store it generically)</param>
    ''' <param name="name">The name to give the node.</param>
    ''' <param name="errLog">An existing log (possibly null) that errors can be logged into.  If passed as null, a new log is created.  In either case, the error log is returned from the function.  If an error occurs in the function, it should be recorded in the log</param>
    Function AddChild(ByVal child As ISerializable, ByVal typeTag As Object, ByVal name As String, ByVal asType As Type, Optional ByVal errLog As Log = Nothing) As Log
    ''' <summary>
    ''' Overload without asType. Use the other overload when readers should know the object only
    ''' by an interface or base class it implements, since asType is the type the node is stored
    ''' as.
    ''' </summary>
    Function AddChild(ByVal child As ISerializable, ByVal typeTag As Object, ByVal name As String, Optional ByVal errLog As Log = Nothing) As Log

    ''' <summary>Creates a node for the given type (forType) as-typed.  Name defaults to the given type's name, but can be overridden</summary>
    ''' <param name="forType">The type to define (must be ISerializable unless it's a System Type, which has special exceptions)</param>
    ''' <param name="name">The name to give the node.</param>
    ''' <remarks>Allows you to create a node without holding a reference</remarks>
    Function AddEmptyChildNode(ByVal forType As Type, Optional ByVal name As String = "") As IOutputArchiveNode
    ''' <summary>
    ''' Reads the data from <paramref name="stream"/> by writing it in Serialized form into the given <paramref name="formatter"/>, then leaves the Archive in a state ready to receive children or be written.
    ''' </summary>
    ''' <remarks>An exception is thrown if the case the user intends to write to here, after this node, but this node has written or concluded.  Once called here, data may not be written directly in this node.</remarks>
    Sub WriteFormatted(ByVal formatter As IFormatter, ByVal stream As Stream)

End Interface
