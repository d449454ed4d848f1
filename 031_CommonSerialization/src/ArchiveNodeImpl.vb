Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.Util
Imports Complex = System.Numerics.Complex

'Simple implementation of IArchiveNode
<Serializable()>
Partial Public Class ArchiveNodeImpl
    Implements IInputArchiveNode, IOutputArchiveNode, IDeserializationCallback
    'Constructors
#Region "Constructors"
    ''' <summary>
    ''' Builds a node whose type is taken from the runtime type of the given item. A null item is
    ''' rejected because there would be no type to record, and VerifyType runs before name and
    ''' version are stored, so an unsuitable type fails before anything is assigned.
    ''' </summary>
    Public Sub New(forItem As Object, name As String, forVersion As Version)
        If forItem Is Nothing Then
            Throw New ApplicationError("An attempt was made to archive a null item with tag """ & name & """.  The required " &
                                       "information for an archive node cannot be deduced from a null item.  Either supply a " &
                                       "valid item or use the overload taking a System.Type.")
        End If
        _type = forItem.GetType()
        VerifyType(_type)
        _name = name
        _version = forVersion
    End Sub
    ''' <summary>
    ''' Builds a node from an explicit type, which lets a caller record a base type or create a node
    ''' for an item it does not have yet. It applies the same null check and VerifyType check as the
    ''' item overload.
    ''' </summary>
    Public Sub New(forItemType As Type, name As String, forVersion As Version)
        If forItemType Is Nothing Then
            Throw New ApplicationError("An attempt was made to create an archive node with tag """ & name & """ and a null " &
                                       "type.  The required information for an archive node cannot be deduced from a null " &
                                       "Type.  Either supply a valid type or use the overload taking a System.Object.")
        End If
        _type = forItemType
        VerifyType(_type)
        _name = name
        _version = forVersion
    End Sub
    ''' <summary>
    ''' Leaves type, name, version, data and child lists all Nothing. ReadFormatted or the formatter
    ''' must fill them before the node is usable.
    ''' </summary>
    Protected Friend Sub New()
        'Constructor for deserialization.  Properties will be set via formatter.
    End Sub
#End Region

    'State
#Region "State"
    ''' <summary>
    ''' Counts every descendant, not only direct children, and does not count this node itself. For
    ''' example, with two children where the first has three children of its own and none deeper,
    ''' the result is 2 + 3 + 0 + 0 = 5.
    ''' </summary>
    <JsonIgnore>
    Public ReadOnly Property ChildCount As Integer Implements IArchiveNode.ChildCount
        Get
            If _allChildren Is Nothing Then
                Return 0
            End If
            ' Starts from the number of direct children, then adds each child's own recursive
            ' count.
            Dim ttl As Integer = _allChildren.Count
            For Each x As ArchiveNodeImpl In _allChildren
                ttl += x.ChildCount
            Next
            Return ttl
        End Get
    End Property
    ''' <summary>
    ''' Creates the store on first use, so the Add methods and some Get methods never see Nothing.
    ''' Calling it from a read path also allocates an empty store as a side effect.
    ''' </summary>
    Protected Function VerifyDataStore() As DataStore(Of String)
        If (_data Is Nothing) Then
            _data = New DataStore(Of String)()
        End If
        Return _data
    End Function
    ''' <summary>
    ''' Returns a shared empty store instead of allocating one, for read-only uses such as writing
    ''' output. Because that store is shared by all nodes, nothing may be added to what this
    ''' returns.
    ''' </summary>
    Protected Function ValidDataStore() As DataStore(Of String)
        Return If(_data Is Nothing, EMPTY_STORE, _data)
    End Function
    ''' <summary>
    ''' Throws instead of creating a store, so the Get methods that use it fail on a node that never
    ''' received any data.
    ''' </summary>
    Protected Function AssertDataStore() As DataStore(Of String)
        If _data Is Nothing Then
            Throw New Exception("An attempt was made to perform an operation that requires a valid DataStore on an " &
                                "ArchiveNodeImpl object.")
        End If
        Return _data
    End Function
#End Region

    'State - Child nodes
#Region "State - Child Nodes"
    ''' <summary>
    ''' Holds the children in insertion order and is the only child collection that is persisted.
    ''' The two maps below are indexes rebuilt from it.
    ''' </summary>
    Private _allChildren As LinkedList(Of IInputArchiveNode) = Nothing
    ''' <summary>
    ''' Groups children by their exact EntityType. It is not persisted, so it is Nothing after
    ''' formatter deserialization until OnDeserialization or ReadFormatted rebuilds it.
    ''' </summary>
    <NonSerialized()>
    Private _typedChildren As Dictionary(Of Type, LinkedList(Of IInputArchiveNode))
    ''' <summary>
    ''' Maps each child's Name to the child, so names must be unique among siblings. Like the type
    ''' map, it is not persisted.
    ''' </summary>
    <NonSerialized()>
    Private _namedChildren As Dictionary(Of String, IInputArchiveNode)
    ''' <summary>
    ''' Registers a child in all three collections and subscribes to its change events so the maps
    ''' stay keyed correctly. A duplicate sibling name makes Dictionary.Add throw at the first
    ''' insert, before the list or the type map is touched.
    ''' </summary>
    Protected Sub AddChildNode(node As ArchiveNodeImpl)
        If _allChildren Is Nothing Then
            _allChildren = New LinkedList(Of IInputArchiveNode)()
        End If
        If _typedChildren Is Nothing Then
            _typedChildren = New Dictionary(Of Type, LinkedList(Of IInputArchiveNode))()
        End If
        If _namedChildren Is Nothing Then
            _namedChildren = New Dictionary(Of String, IInputArchiveNode)()
        End If
        _namedChildren.Add(node.Name, node)
        _allChildren.AddLast(node)
        Dim l As LinkedList(Of IInputArchiveNode) = Nothing
        If Not _typedChildren.TryGetValue(node._type, l) Then
            l = New LinkedList(Of IInputArchiveNode)()
            _typedChildren.Add(node._type, l)
        End If
        l.AddLast(node)
        ' Without these handlers, renaming a child or changing its type after it was added would
        ' leave it filed under its old key.
        AddHandler node.ChangedType, AddressOf child_ChangedType
        AddHandler node.ChangedName, AddressOf child_ChangedName
    End Sub
    ''' <summary>
    ''' Moves a child from its old type bucket to its new one, using OldValue to locate it. The old
    ''' bucket is left in the map even if it becomes empty, so a strict lookup of that type can
    ''' return an empty list.
    ''' </summary>
    Private Sub child_ChangedType(who As IArchiveNode, args As ModifiedValueEventArgs(Of Type))
        If _typedChildren Is Nothing Then
            Throw New ApplicationError("A changed type event was received by archive node """ & Name & """ for a child node " &
                                       "named """ & who.Name & """ but the list of nodes by type is null.")
        End If
        Dim fromChild As IInputArchiveNode = TryCast(who, IInputArchiveNode)
        If fromChild Is Nothing Then
            Throw New ApplicationError("A changed type event was received by archive node """ & Name & """ of type " &
                                       "ArchiveNodeImpl for a child node named """ & who.Name & """ that is not an " &
                                       "IInputArchiveNode.")
        End If
        Dim l As LinkedList(Of IInputArchiveNode) = Nothing
        ' An OldValue with no bucket, or a bucket that does not contain the child, means the maps
        ' are out of step with the children, and both cases throw.
        If Not _typedChildren.TryGetValue(args.OldValue, l) Then
            Throw New ApplicationError("A changed type event was received by archive node """ & Name & """ for a child node " &
                                       "named """ & who.Name & """ that was of type """ & args.OldValue.Name & """ that is " &
                                       "not a type known to this node.")
        Else
            If Not l.Remove(fromChild) Then
                Throw New ApplicationError("A changed type event was received by archive node """ & Name & """ for a child node " &
                                           "named """ & who.Name & """ that is not a child of this node.")
            End If
        End If
        ' The new bucket is created on demand. The child is appended at its end, so its order
        ' within that type can differ from its order in _allChildren.
        Dim l2 As LinkedList(Of IInputArchiveNode) = Nothing
        If Not _typedChildren.TryGetValue(who.EntityType, l2) Then
            l2 = New LinkedList(Of IInputArchiveNode)()
            _typedChildren.Add(who.EntityType, l2)
        End If
        l2.AddLast(fromChild)
    End Sub
    ''' <summary>
    ''' Re-keys a renamed child. Removing by the old name and then adding by the new one means
    ''' renaming to a name a sibling already uses throws from Dictionary.Add, after the old entry is
    ''' already gone.
    ''' </summary>
    Private Sub child_ChangedName(who As IArchiveNode, args As ModifiedValueEventArgs(Of String))
        If _namedChildren Is Nothing Then
            Throw New ApplicationError("A changed name event was received by archive node """ & Name & """ for a child node " &
                                       "named """ & who.Name & """ but the list of nodes by name is null.")
        End If
        Dim fromChild As IInputArchiveNode = TryCast(who, IInputArchiveNode)
        If fromChild Is Nothing Then
            Throw New ApplicationError("A changed name event was received by archive node """ & Name & """ of type " &
                                       "ArchiveNodeImpl for a child node named """ & who.Name & """ that is not an " &
                                       "IInputArchiveNode.")
        End If
        ' Fails when the old name was not registered here, which signals an event from a node this
        ' parent does not index.
        If Not _namedChildren.Remove(args.OldValue) Then
            Throw New ApplicationError("A changed name event was received by archive node """ & Name & """ for a child node " &
                                       "named """ & who.Name & """ that is not a child of this node.")
        Else
            _namedChildren.Add(who.Name, fromChild)
        End If
    End Sub
    ''' <summary>
    ''' Used by both constructors and the EntityType setter, so every stored type has passed the IsA
    ''' check against ISerializable.
    ''' </summary>
    Private Sub VerifyType(t As Type)
        If Not IsA(t, GetType(ISerializable), False) Then
            Throw New ApplicationError("An attempt was made to create or use an archive node to store an item of type """ & t.Name & """ which is not " &
                                       "an implementer of ISerializable.")
        End If
    End Sub
    ''' <summary>
    ''' Recreates both indexes from _allChildren, reusing the dictionaries if they already exist. It
    ''' does nothing when there are no children.
    ''' </summary>
    Private Sub RebuildSubMaps()
        If _allChildren Is Nothing Then
            Exit Sub
        End If
        If _typedChildren Is Nothing Then
            _typedChildren = New Dictionary(Of Type, LinkedList(Of IInputArchiveNode))(4)
        End If
        If _namedChildren Is Nothing Then
            _namedChildren = New Dictionary(Of String, IInputArchiveNode)(4)
        End If
        ' Clearing first is needed because ReadFormatted calls this after AddChildNode has already
        ' filled the maps. Without the clear, re-adding the same names would throw on duplicates.
        _typedChildren.Clear()
        _namedChildren.Clear()
        For Each c As ArchiveNodeImpl In _allChildren
            Dim l As LinkedList(Of IInputArchiveNode) = Nothing
            If Not _typedChildren.TryGetValue(c.EntityType, l) Then
                l = New LinkedList(Of IInputArchiveNode)()
                _typedChildren.Add(c.EntityType, l)
            End If
            l.AddLast(c)
            _namedChildren.Add(c.Name, c)
        Next
    End Sub
#End Region

    'IArchiveNodeInfo
#Region "IArchiveNodeInfo"
    ''' <summary>
    ''' Marked NonSerialized so that subscribers, such as a parent's handlers, are not persisted.
    ''' OnDeserialization re-subscribes parents to their children.
    ''' </summary>
    <NonSerialized()>
    Public Event ChangedName As Events.UtilFuncs.EventHandler(Of IArchiveNode, ModifiedValueEventArgs(Of String)) Implements IArchiveNode.ChangedName
    <NonSerialized()>
    Public Event ChangedType As Events.UtilFuncs.EventHandler(Of IArchiveNode, ModifiedValueEventArgs(Of Type)) Implements IArchiveNode.ChangedType
    Public ReadOnly Property Version As Version
        Get
            Return _version
        End Get
    End Property
    Private _version As Version
    Public ReadOnly Property Data As DataStore(Of String)
        Get
            Return _data
        End Get
    End Property
    Private _data As DataStore(Of String)
    ''' <summary>
    ''' Shared by every instance and returned by ValidDataStore when a node has no data.
    ''' </summary>
    <NonSerialized()>
    Private Shared ReadOnly EMPTY_STORE As New DataStore(Of String)()
    ''' <summary>
    ''' The setter verifies the new type before comparing or assigning, so an invalid type throws
    ''' and leaves the node unchanged. Assigning the current type raises no event.
    ''' </summary>
    Public Property EntityType As Type Implements IArchiveNode.EntityType
        Get
            Return _type
        End Get
        Set(value As Type)
            VerifyType(value)
            If value Is _type Then
                Exit Property
            End If
            Dim old As Type = _type
            _type = value
            RaiseEvent ChangedType(Me, New ModifiedValueEventArgs(Of Type)(old, _type))
        End Set
    End Property
    Private _type As Type
    Public Property Name As String Implements IArchiveNode.Name
        Get
            Return _name
        End Get
        Set(value As String)
            ' Uses VB string equality, under which Nothing equals an empty string. Changing
            ' Nothing to "" therefore raises no ChangedName event and leaves the parent's map
            ' keyed as before.
            If value = _name Then
                Exit Property
            End If
            Dim old As String = _name
            _name = value
            RaiseEvent ChangedName(Me, New ModifiedValueEventArgs(Of String)(old, _name))
        End Set
    End Property
    Private _name As String

#End Region

    'IInputArchiveNode
#Region "IInputArchiveNode"
    ''' <summary>
    ''' These overloads funnel into the generic overload that takes a Log. The log-less forms supply
    ''' a fresh Log, and the non-generic forms use ISerializable as the type argument.
    ''' </summary>
    Public Function Deserialize(typeTag As Object, ParamArray conArgs() As Object) As Pair(Of ISerializable, Log) _
    Implements IInputArchiveNode.Deserialize
        Return Deserialize(Of ISerializable)(typeTag, conArgs)
    End Function
    Public Function Deserialize(Of T As ISerializable)(typeTag As Object, ParamArray conArgs() As Object) As Pair(Of T, Log) _
    Implements IInputArchiveNode.Deserialize
        Return Deserialize(Of T)(typeTag, New Log(), conArgs)
    End Function
    Public Function Deserialize(typeTag As Object, errLog As Log, ParamArray conArgs() As Object) As Pair(Of ISerializable, Log) _
    Implements IInputArchiveNode.Deserialize
        Return Deserialize(Of ISerializable)(typeTag, errLog, conArgs)
    End Function
    ''' <summary>
    ''' Each Add method creates the data store lazily and forwards the value under the given key.
    ''' How duplicate keys are handled is up to DataStore.
    ''' </summary>
    Public Sub AddBoolean(ByVal name As String, ByVal value As Boolean) Implements IOutputArchiveNode.AddBoolean
        VerifyDataStore().AddBoolean(name, value)
    End Sub
    Public Sub AddByte(ByVal name As String, ByVal value As Byte) Implements IOutputArchiveNode.AddByte
        VerifyDataStore().AddByte(name, value)
    End Sub
    Public Sub AddChar(ByVal name As String, ByVal value As Char) Implements IOutputArchiveNode.AddChar
        VerifyDataStore().AddChar(name, value)
    End Sub
    Public Sub AddDate(ByVal name As String, ByVal value As Date) Implements IOutputArchiveNode.AddDate
        VerifyDataStore().AddDate(name, value)
    End Sub
    Public Sub AddTimeSpan(ByVal name As String, ByVal value As TimeSpan) Implements IOutputArchiveNode.AddTimeSpan
        VerifyDataStore().AddTimeSpan(name, value)
    End Sub
    Public Sub AddDecimal(ByVal name As String, ByVal value As Decimal) Implements IOutputArchiveNode.AddDecimal
        VerifyDataStore().AddDecimal(name, value)
    End Sub
    Public Sub AddDouble(ByVal name As String, ByVal value As Double) Implements IOutputArchiveNode.AddDouble
        VerifyDataStore().AddDouble(name, value)
    End Sub
    Public Sub AddInt16(ByVal name As String, ByVal value As Short) Implements IOutputArchiveNode.AddInt16
        VerifyDataStore().AddInt16(name, value)
    End Sub
    Public Sub AddInt32(ByVal name As String, ByVal value As Integer) Implements IOutputArchiveNode.AddInt32
        VerifyDataStore().AddInt32(name, value)
    End Sub
    Public Sub AddInt64(ByVal name As String, ByVal value As Long) Implements IOutputArchiveNode.AddInt64
        VerifyDataStore().AddInt64(name, value)
    End Sub
    Public Sub AddGuid(ByVal name As String, ByVal value As Guid) Implements IOutputArchiveNode.AddGuid
        VerifyDataStore().AddGuid(name, value)
    End Sub
    Public Sub AddObject(ByVal name As String, ByVal value As Object) Implements IOutputArchiveNode.AddObject
        VerifyDataStore().AddObject(name, value)
    End Sub
    Public Sub AddSByte(ByVal name As String, ByVal value As SByte) Implements IOutputArchiveNode.AddSByte
        VerifyDataStore().AddSByte(name, value)
    End Sub
    Public Sub AddSingle(ByVal name As String, ByVal value As Single) Implements IOutputArchiveNode.AddSingle
        VerifyDataStore().AddSingle(name, value)
    End Sub
    Public Sub AddString(ByVal name As String, ByVal value As String) Implements IOutputArchiveNode.AddString
        VerifyDataStore().AddString(name, value)
    End Sub
    Public Sub AddComplex(ByVal name As String, ByVal value As Complex) Implements IOutputArchiveNode.AddComplex
        VerifyDataStore().AddComplex(name, value)
    End Sub
    Public Sub AddUInt16(ByVal name As String, ByVal value As UShort) Implements IOutputArchiveNode.AddUInt16
        VerifyDataStore().AddUInt16(name, value)
    End Sub
    Public Sub AddUInt32(ByVal name As String, ByVal value As UInteger) Implements IOutputArchiveNode.AddUInt32
        VerifyDataStore().AddUInt32(name, value)
    End Sub
    Public Sub AddUInt64(ByVal name As String, ByVal value As ULong) Implements IOutputArchiveNode.AddUInt64
        VerifyDataStore().AddUInt64(name, value)
    End Sub
    ''' <summary>
    ''' Shared empty list returned by the child lookups when there is nothing to return, so callers
    ''' never receive Nothing from them.
    ''' </summary>
    <NonSerialized()>
    Private Shared ReadOnly EMPTY_INPUT_NODE_LIST As New LinkedList(Of IInputArchiveNode)()
    ''' <summary>
    ''' Returns the live internal list, so children added later show up in a reference obtained
    ''' earlier.
    ''' </summary>
    Public ReadOnly Property AllChildren As IReadOnlyCollection(Of IInputArchiveNode) _
    Implements IInputArchiveNode.AllChildren
        Get
            Return If(_allChildren Is Nothing, EMPTY_INPUT_NODE_LIST, _allChildren)
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing-free results for any node, using the empty list when no child was ever
    ''' added.
    ''' </summary>
    Public ReadOnly Property ChildrenOfType(ofType As Type, Optional strict As Boolean = False) As IReadOnlyCollection(Of IInputArchiveNode) _
    Implements IInputArchiveNode.ChildrenOfType
        Get
            If _typedChildren Is Nothing Then
                Return EMPTY_INPUT_NODE_LIST
            End If
            Dim l As LinkedList(Of IInputArchiveNode) = Nothing
            ' In strict mode the result is the exact-type bucket itself, not a copy, and only
            ' children whose EntityType is exactly ofType are in it.
            If strict Then
                If _typedChildren.TryGetValue(ofType, l) Then
                    Return l
                Else
                    Return EMPTY_INPUT_NODE_LIST
                End If
            Else
                ' In non-strict mode, every child is tested with IsA against ofType, and a new
                ' list is built on each call in insertion order. A list is only allocated when at
                ' least one child matches.
                For Each c As ArchiveNodeImpl In _allChildren
                    If IsA(c.EntityType, ofType, False) Then
                        If l Is Nothing Then
                            l = New LinkedList(Of IInputArchiveNode)()
                        End If
                        l.AddLast(c)
                    End If
                Next
                Return If(l Is Nothing, EMPTY_INPUT_NODE_LIST, l)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Strict mode takes the first entry of the exact-type bucket. Non-strict mode scans children
    ''' in insertion order and returns the first whose EntityType passes IsA, or Nothing if none
    ''' does.
    ''' </summary>
    Public ReadOnly Property FirstChildOfType(ofType As Type, Optional strict As Boolean = False) As IInputArchiveNode _
    Implements IInputArchiveNode.FirstChildOfType
        Get
            If _typedChildren Is Nothing Then
                Return Nothing
            End If
            If strict Then
                Dim l As LinkedList(Of IInputArchiveNode) = Nothing
                If _typedChildren.TryGetValue(ofType, l) Then
                    Return Collections.UtilFuncs.First(l)
                Else
                    Return Nothing
                End If
            Else
                For Each c As IInputArchiveNode In _allChildren
                    If IsA(c.EntityType, ofType, False) Then
                        Return c
                    End If
                Next
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The guard tests the type map, but the lookup uses the name map. Both are created together in
    ''' AddChildNode and RebuildSubMaps, so they are either both present or both Nothing. An unknown
    ''' name yields Nothing rather than an exception.
    ''' </summary>
    Public ReadOnly Property Child(byName As String) As IInputArchiveNode Implements IInputArchiveNode.Child
        Get
            If _typedChildren Is Nothing Then
                Return Nothing
            End If
            Dim c As IInputArchiveNode = Nothing
            _namedChildren.TryGetValue(byName, c)
            Return c
        End Get
    End Property
    ''' <summary>
    ''' Creates an empty store when none exists, so enumerating a node with no data yields nothing
    ''' instead of failing.
    ''' </summary>
    Public Function GetDataEnumerator() As DataStoreEnumerator(Of String) Implements IInputArchiveNode.GetDataEnumerator
        Return VerifyDataStore.GetEnumerator()
    End Function
    ''' <summary>
    ''' These Get methods go through VerifyDataStore, so on a node with no data they reach an empty
    ''' store, and DataStore decides what a missing key does.
    ''' </summary>
    Public Function GetBoolean(ByVal name As String) As Boolean Implements IInputArchiveNode.GetBoolean
        Return VerifyDataStore().GetBoolean(name)
    End Function
    Public Function GetByte(ByVal name As String) As Byte Implements IInputArchiveNode.GetByte
        Return VerifyDataStore().GetByte(name)
    End Function
    Public Function GetChar(ByVal name As String) As Char Implements IInputArchiveNode.GetChar
        Return VerifyDataStore().GetChar(name)
    End Function
    Public Function GetDate(ByVal name As String) As Date Implements IInputArchiveNode.GetDate
        Return VerifyDataStore().GetDate(name)
    End Function
    Public Function GetTimeSpan(ByVal name As String) As TimeSpan Implements IInputArchiveNode.GetTimeSpan
        Return VerifyDataStore().GetTimeSpan(name)
    End Function
    Public Function GetDecimal(ByVal name As String) As Decimal Implements IInputArchiveNode.GetDecimal
        Return VerifyDataStore().GetDecimal(name)
    End Function
    Public Function GetDouble(ByVal name As String) As Double Implements IInputArchiveNode.GetDouble
        Return VerifyDataStore().GetDouble(name)
    End Function
    ''' <summary>
    ''' From here on, the Get methods go through AssertDataStore and throw when the node holds no
    ''' data store at all.
    ''' </summary>
    Public Function GetInt16(ByVal name As String) As Short Implements IInputArchiveNode.GetInt16
        Return AssertDataStore().GetInt16(name)
    End Function

    Public Function GetInt32(ByVal name As String) As Integer Implements IInputArchiveNode.GetInt32
        Return AssertDataStore().GetInt32(name)
    End Function
    Public Function GetInt64(ByVal name As String) As Long Implements IInputArchiveNode.GetInt64
        Return AssertDataStore().GetInt64(name)
    End Function
    Public Function GetGuid(ByVal name As String) As Guid Implements IInputArchiveNode.GetGuid
        Return AssertDataStore().GetGuid(name)
    End Function
    Public Function GetSByte(ByVal name As String) As SByte Implements IInputArchiveNode.GetSByte
        Return AssertDataStore().GetSByte(name)
    End Function
    Public Function GetSingle(ByVal name As String) As Single Implements IInputArchiveNode.GetSingle
        Return AssertDataStore().GetSingle(name)
    End Function
    Public Function GetString(ByVal name As String) As String Implements IInputArchiveNode.GetString
        Return AssertDataStore().GetString(name)
    End Function
    Public Function GetComplex(ByVal name As String) As Complex Implements IInputArchiveNode.GetComplex
        Return AssertDataStore().GetComplex(name)
    End Function
    Public Function GetUInt16(ByVal name As String) As UShort Implements IInputArchiveNode.GetUInt16
        Return AssertDataStore().GetUInt16(name)
    End Function
    Public Function GetUInt32(ByVal name As String) As UInteger Implements IInputArchiveNode.GetUInt32
        Return AssertDataStore().GetUInt32(name)
    End Function
    Public Function GetUInt64(ByVal name As String) As ULong Implements IInputArchiveNode.GetUInt64
        Return AssertDataStore().GetUInt64(name)
    End Function
    Public Function GetObject(ByVal name As String) As Object Implements IInputArchiveNode.GetObject
        Return AssertDataStore().GetObject(name)
    End Function
    ''' <summary>
    ''' Each TryGet method returns False without allocating when the node has no data store.
    ''' Otherwise the result and the output value come from DataStore.
    ''' </summary>
    Public Function TryGetInt16(ByVal key As String, ByRef res As Short) As Boolean Implements IInputArchiveNode.TryGetInt16
        Return _data IsNot Nothing AndAlso _data.TryGetInt16(key, res)
    End Function
    ''' <summary>
    ''' The TryGetValue overloads differ only in the ByRef type, so the compiler picks one from the
    ''' caller's variable. For example, passing a Long variable calls TryGetInt64.
    ''' </summary>
    Public Function TryGetValue(ByVal key As String, ByRef res As Short) As Boolean
        Return TryGetInt16(key, res)
    End Function
    Public Function TryGetInt32(ByVal key As String, ByRef res As Integer) As Boolean Implements IInputArchiveNode.TryGetInt32
        Return _data IsNot Nothing AndAlso _data.TryGetInt32(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Integer) As Boolean
        Return TryGetInt32(key, res)
    End Function
    Public Function TryGetInt64(ByVal key As String, ByRef res As Long) As Boolean Implements IInputArchiveNode.TryGetInt64
        Return _data IsNot Nothing AndAlso _data.TryGetInt64(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Long) As Boolean
        Return TryGetInt64(key, res)
    End Function
    Public Function TryGetGuid(ByVal key As String, ByRef res As Guid) As Boolean Implements IInputArchiveNode.TryGetGuid
        Return _data IsNot Nothing AndAlso _data.TryGetGuid(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Guid) As Boolean
        Return TryGetGuid(key, res)
    End Function
    Public Function TryGetUInt16(ByVal key As String, ByRef res As UShort) As Boolean Implements IInputArchiveNode.TryGetUInt16
        Return _data IsNot Nothing AndAlso _data.TryGetUInt16(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As UShort) As Boolean
        Return TryGetUInt16(key, res)
    End Function
    Public Function TryGetUInt32(ByVal key As String, ByRef res As UInteger) As Boolean Implements IInputArchiveNode.TryGetUInt32
        Return _data IsNot Nothing AndAlso _data.TryGetUInt32(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As UInteger) As Boolean
        Return TryGetUInt32(key, res)
    End Function
    Public Function TryGetUInt64(ByVal key As String, ByRef res As ULong) As Boolean Implements IInputArchiveNode.TryGetUInt64
        Return _data IsNot Nothing AndAlso _data.TryGetUInt64(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As ULong) As Boolean
        Return TryGetUInt64(key, res)
    End Function
    Public Function TryGetSingle(ByVal key As String, ByRef res As Single) As Boolean Implements IInputArchiveNode.TryGetSingle
        Return _data IsNot Nothing AndAlso _data.TryGetSingle(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Single) As Boolean
        Return TryGetSingle(key, res)
    End Function
    Public Function TryGetDouble(ByVal key As String, ByRef res As Double) As Boolean Implements IInputArchiveNode.TryGetDouble
        Return _data IsNot Nothing AndAlso _data.TryGetDouble(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Double) As Boolean
        Return TryGetDouble(key, res)
    End Function
    Public Function TryGetDecimal(ByVal key As String, ByRef res As Decimal) As Boolean Implements IInputArchiveNode.TryGetDecimal
        Return _data IsNot Nothing AndAlso _data.TryGetDecimal(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Decimal) As Boolean
        Return TryGetDecimal(key, res)
    End Function
    Public Function TryGetBoolean(ByVal key As String, ByRef res As Boolean) As Boolean Implements IInputArchiveNode.TryGetBoolean
        Return _data IsNot Nothing AndAlso _data.TryGetBoolean(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Boolean) As Boolean
        Return TryGetBoolean(key, res)
    End Function
    Public Function TryGetByte(ByVal key As String, ByRef res As Byte) As Boolean Implements IInputArchiveNode.TryGetByte
        Return _data IsNot Nothing AndAlso _data.TryGetByte(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Byte) As Boolean
        Return TryGetByte(key, res)
    End Function
    Public Function TryGetSByte(ByVal key As String, ByRef res As SByte) As Boolean Implements IInputArchiveNode.TryGetSByte
        Return _data IsNot Nothing AndAlso _data.TryGetSByte(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As SByte) As Boolean
        Return TryGetSByte(key, res)
    End Function
    Public Function TryGetChar(ByVal key As String, ByRef res As Char) As Boolean Implements IInputArchiveNode.TryGetChar
        Return _data IsNot Nothing AndAlso _data.TryGetChar(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Char) As Boolean
        Return TryGetChar(key, res)
    End Function
    Public Function TryGetDate(ByVal key As String, ByRef res As Date) As Boolean Implements IInputArchiveNode.TryGetDate
        Return _data IsNot Nothing AndAlso _data.TryGetDate(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Date) As Boolean
        Return TryGetDate(key, res)
    End Function
    Public Function TryGetTimeSpan(ByVal key As String, ByRef res As TimeSpan) As Boolean Implements IInputArchiveNode.TryGetTimeSpan
        Return _data IsNot Nothing AndAlso _data.TryGetTimeSpan(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As TimeSpan) As Boolean
        Return TryGetTimeSpan(key, res)
    End Function
    Public Function TryGetString(ByVal key As String, ByRef res As String) As Boolean Implements IInputArchiveNode.TryGetString
        Return _data IsNot Nothing AndAlso _data.TryGetString(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As String) As Boolean
        Return TryGetString(key, res)
    End Function
    Public Function TryGetComplex(ByVal key As String, ByRef res As Complex) As Boolean Implements IInputArchiveNode.TryGetComplex
        Return _data IsNot Nothing AndAlso _data.TryGetComplex(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Complex) As Boolean
        Return TryGetComplex(key, res)
    End Function
    Public Function TryGetObject(ByVal key As String, ByRef res As Object) As Boolean Implements IInputArchiveNode.TryGetObject
        Return _data IsNot Nothing AndAlso _data.TryGetObject(key, res)
    End Function
    Public Function TryGetValue(ByVal key As String, ByRef res As Object) As Boolean
        Return TryGetObject(key, res)
    End Function
#End Region

    'IOutputArchiveNode
#Region "IOutputArchiveNode"

    ''' <summary>
    ''' Creates the child node, using asType when it is given and otherwise the child's runtime
    ''' type, and gives it this node's version. The node is registered before the child serializes
    ''' into it.
    ''' </summary>
    Public Function AddChild(child As ISerializable, typeTag As Object, name As String,
                             asType As Type, Optional errLog As Log = Nothing) As Log _
    Implements IOutputArchiveNode.AddChild
        Dim n As ArchiveNodeImpl
        If asType Is Nothing Then
            n = New ArchiveNodeImpl(child, name, _version)
        Else
            n = New ArchiveNodeImpl(asType, name, _version)
        End If
        ' Registration comes first, so a duplicate name throws before the child writes anything.
        AddChildNode(n)
        ' The child writes its own data and grandchildren into n, and the Log returned by the
        ' child's Serialize is passed back to the caller.
        Return child.Serialize(typeTag, n, _version, errLog)
    End Function
    ''' <summary>
    ''' Same as the overload above with asType omitted, so the node always records the child's
    ''' runtime type.
    ''' </summary>
    Public Function AddChild(child As ISerializable, typeTag As Object, name As String,
                              Optional errLog As Log = Nothing) As Log _
    Implements IOutputArchiveNode.AddChild
        Dim n As New ArchiveNodeImpl(child, name, _version)
        AddChildNode(n)
        Return child.Serialize(typeTag, n, _version, errLog)
    End Function
    ''' <summary>
    ''' An empty or missing name is replaced by a new GUID string, which keeps unnamed siblings from
    ''' colliding in the name map. The returned node is already attached, so the caller fills it in
    ''' place.
    ''' </summary>
    Public Function AddEmptyChildNode(forType As Type, Optional name As String = "") As IOutputArchiveNode _
    Implements IOutputArchiveNode.AddEmptyChildNode
        If String.IsNullOrEmpty(name) Then
            name = Guid.NewGuid.ToString()
        End If
        Dim n As New ArchiveNodeImpl(forType, name, _version)
        AddChildNode(n)
        Return n
    End Function
    ''' <summary>
    ''' Writes the node depth-first in a fixed order: data store, version, type, name, child count,
    ''' then each child recursively. ReadFormatted reads in exactly this order, so the two must
    ''' change together.
    ''' </summary>
    Public Sub WriteFormatted(formatter As IFormatter, stream As IO.Stream) Implements IOutputArchiveNode.WriteFormatted
        ' A node with no data writes the shared empty store, so a read always produces a
        ' non-Nothing store.
        formatter.Serialize(stream, ValidDataStore())
        formatter.Serialize(stream, _version)
        formatter.Serialize(stream, _type)
        formatter.Serialize(stream, _name)
        ' A zero count is still written when there are no children, so the reader always finds an
        ' Integer at this position.
        If _allChildren Is Nothing Then
            formatter.Serialize(stream, 0)
            Exit Sub
        End If
        formatter.Serialize(stream, _allChildren.Count)
        For Each n As ArchiveNodeImpl In _allChildren
            n.WriteFormatted(formatter, stream)
        Next
    End Sub
    ''' <summary>
    ''' Emits the node as a JSON object property keyed by its name, with a Type member holding the
    ''' type's full name, then the data store's members, then one nested object per child. Sibling
    ''' names become property names in the same object, which AddChildNode keeps unique.
    ''' </summary>
    Public Sub WriteJSON(writer As Utf8JsonWriter, options As JsonSerializerOptions,
                         Optional errLog As Log = Nothing) Implements IOutputArchiveNode.WriteJSON
        Call writer.WriteStartObject(_name)
        Call writer.WriteString("Type", _type.FullName)
        Call ValidDataStore().WriteJSON(writer, options, errLog)
        If _allChildren IsNot Nothing Then
            ' Recursion here produces the nested structure, and the same errLog is passed to every
            ' level.
            For Each child As IArchiveNode In _allChildren
                child.WriteJSON(writer, options, errLog)
            Next child
        End If
        Call writer.WriteEndObject()
    End Sub
#End Region

    'Serialization
#Region "Serialization"
    ''' <summary>
    ''' Reads one node and its subtree in the order WriteFormatted uses. It assigns fields directly,
    ''' so no ChangedType or ChangedName events fire while loading.
    ''' </summary>
    Public Sub ReadFormatted(formatter As IFormatter, stream As IO.Stream) Implements IInputArchiveNode.ReadFormatted
        _data = DirectCast(formatter.Deserialize(stream), DataStore(Of String))
        _version = DirectCast(formatter.Deserialize(stream), Version)
        ' If the stored type cannot be loaded and the formatter has a Binder, the type is resolved
        ' by passing the exception's TypeName and the entry assembly's full name to BindToType.
        ' Without a Binder, the TypeLoadException propagates.
        Try
            _type = DirectCast(formatter.Deserialize(stream), Type)
        Catch exT As TypeLoadException
            If formatter.Binder Is Nothing Then
                Throw
            Else
                ' The bound type is assigned directly, without going through VerifyType.
                _type = formatter.Binder.BindToType(System.Reflection.Assembly.GetEntryAssembly.FullName, exT.TypeName)
            End If
        End Try
        _name = DirectCast(formatter.Deserialize(stream), String)
        ' The child count written by WriteFormatted determines how many nested nodes follow. A
        ' count of zero skips the loop.
        Dim nch As Integer = DirectCast(formatter.Deserialize(stream), Integer)
        For i As Integer = 1 To nch
            Dim n As New ArchiveNodeImpl()
            n.ReadFormatted(formatter, stream)
            ' Each child is read fully, including its own subtree, before it is registered, so its
            ' name and type are known when the maps are filled.
            AddChildNode(n)
        Next
        ' Rebuilds the maps from the list that has just been filled. Handlers added by
        ' AddChildNode stay in place.
        RebuildSubMaps()
    End Sub
    ''' <summary>
    ''' Restores what the formatter does not persist, namely the two indexes and the parent's
    ''' subscriptions to its children's change events. A node with no children has nothing to
    ''' restore.
    ''' </summary>
    Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        If _allChildren Is Nothing Then
            Exit Sub
        End If
        ' The linked list must finish its own deserialization first, or it would not yet hold its
        ' elements when it is enumerated below.
        _allChildren.OnDeserialization(sender)
        ' Both maps are NonSerialized, so they are Nothing after formatter deserialization.
        ' Handlers are only re-added in that case, which avoids subscribing twice on a node whose
        ' maps already exist.
        If _typedChildren Is Nothing OrElse _namedChildren Is Nothing Then
            RebuildSubMaps()
            For Each c As ArchiveNodeImpl In _allChildren
                AddHandler c.ChangedType, AddressOf child_ChangedType
                AddHandler c.ChangedName, AddressOf child_ChangedName
            Next
        End If
    End Sub
#End Region



End Class
