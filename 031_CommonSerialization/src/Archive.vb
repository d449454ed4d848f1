Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text.Json
Imports Common.Collections
Imports Common.Logging
Imports Common.Reflection

''' <summary>
''' The whole of a set of serialized data: the application version it was written for, the
''' archive-wide values (<see cref="GlobalData"/>, e.g. "FileType" and "ApplicationVersion") and
''' the top-level archive nodes, each of which holds one object and its children. It is the
''' native form of the <see cref="BinarySerializer"/> and can be put on the clipboard.
''' </summary>
<Serializable()>
Public Class Archive

    Private _version As Version
    Private _globalData As New ArchiveGlobalData()
    Private _nodes As New LinkedList(Of ArchiveNodeImpl)()

    ''' <summary>
    ''' Creates an empty archive for the running application's version; <see cref="ReadFormatted"/>
    ''' replaces it with the version read.
    ''' </summary>
    Public Sub New()
        Me.New(My.Application.Info.Version)
    End Sub

    ''' <summary>
    ''' Creates an empty archive whose nodes are written for the given application version.
    ''' </summary>
    Public Sub New(forVersion As Version)
        _version = forVersion
    End Sub

    ''' <summary>The application version the archive's data was written for.</summary>
    Public ReadOnly Property Version As Version
        Get
            Return _version
        End Get
    End Property

    ''' <summary>The archive-wide values. A key that was never added reads as Nothing.</summary>
    Public ReadOnly Property GlobalData As ArchiveGlobalData
        Get
            Return _globalData
        End Get
    End Property

    ''' <summary>All the top-level nodes, in the order they were added.</summary>
    Public ReadOnly Property AllNodes As IReadOnlyCollection(Of ArchiveNodeImpl)
        Get
            Return _nodes
        End Get
    End Property

    ''' <summary>
    ''' Adds an empty top-level node for an object of the given type (which must implement
    ''' <see cref="ISerializable"/>), to be filled by that object's Serialize.
    ''' </summary>
    ''' <param name="name">The node's name; a new GUID string when empty.</param>
    Public Function AddEmptyNode(forType As Type, Optional name As String = "") As ArchiveNodeImpl
        If String.IsNullOrEmpty(name) Then name = Guid.NewGuid.ToString()
        Dim n As New ArchiveNodeImpl(forType, name, _version)
        _nodes.AddLast(n)
        Return n
    End Function

    ''' <summary>
    ''' Returns the top-level nodes holding objects of the given type.
    ''' </summary>
    ''' <param name="strict">If True the node's type must be exactly <paramref name="ofType"/>,
    ''' otherwise subclasses and implementers count too.</param>
    Public ReadOnly Property NodesOfType(ofType As Type, Optional strict As Boolean = False) As IReadOnlyCollection(Of ArchiveNodeImpl)
        Get
            Dim l As New LinkedList(Of ArchiveNodeImpl)()
            For Each n As ArchiveNodeImpl In _nodes
                If IsA(n.EntityType, ofType, strict) Then l.AddLast(n)
            Next
            Return l
        End Get
    End Property

    ''' <summary>
    ''' Returns the first top-level node holding an object of the given type, or Nothing.
    ''' </summary>
    Public ReadOnly Property FirstNodeOfType(ofType As Type, Optional strict As Boolean = False) As ArchiveNodeImpl
        Get
            For Each n As ArchiveNodeImpl In _nodes
                If IsA(n.EntityType, ofType, strict) Then Return n
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Writes the archive to <paramref name="stream"/> through <paramref name="formatter"/>:
    ''' the version, the global data, the number of nodes and then each node in turn.
    ''' </summary>
    Public Sub WriteFormatted(formatter As IFormatter, stream As Stream)
        formatter.Serialize(stream, _version)
        formatter.Serialize(stream, _globalData)
        formatter.Serialize(stream, _nodes.Count)
        For Each n As ArchiveNodeImpl In _nodes
            n.WriteFormatted(formatter, stream)
        Next
    End Sub

    ''' <summary>
    ''' Reads an archive written by <see cref="WriteFormatted"/> from <paramref name="stream"/>,
    ''' replacing this archive's version, global data and nodes.
    ''' </summary>
    Public Sub ReadFormatted(formatter As IFormatter, stream As Stream)
        _version = DirectCast(formatter.Deserialize(stream), Version)
        _globalData = DirectCast(formatter.Deserialize(stream), ArchiveGlobalData)
        _nodes.Clear()
        Dim cnt As Integer = DirectCast(formatter.Deserialize(stream), Integer)
        For i As Integer = 1 To cnt
            Dim n As New ArchiveNodeImpl()
            n.ReadFormatted(formatter, stream)
            _nodes.AddLast(n)
        Next
    End Sub

    ''' <summary>
    ''' Writes the archive as one JSON object holding "Version", "GlobalData" and "Nodes" (one
    ''' member per top-level node, named by the node's name).
    ''' </summary>
    Public Sub WriteJSON(writer As Utf8JsonWriter, options As JsonSerializerOptions, Optional errLog As Log = Nothing)
        writer.WriteStartObject()
        writer.WriteString("Version", If(_version Is Nothing, String.Empty, _version.ToString()))
        writer.WriteStartObject("GlobalData")
        _globalData.WriteJSON(writer, options, errLog)
        writer.WriteEndObject()
        writer.WriteStartObject("Nodes")
        For Each n As ArchiveNodeImpl In _nodes
            n.WriteJSON(writer, options, errLog)
        Next
        writer.WriteEndObject()
        writer.WriteEndObject()
    End Sub

End Class

''' <summary>
''' The archive-wide values of an <see cref="Archive"/>. Unlike a plain data store, reading a
''' key that was never added gives Nothing rather than an exception.
''' </summary>
<Serializable()>
Public Class ArchiveGlobalData
    Inherits DataStore(Of String)

    ''' <summary>Returns the object stored under <paramref name="key"/>, or Nothing.</summary>
    Public Shadows Function GetObject(key As String) As Object
        Dim res As Object = Nothing
        If TryGetObject(key, res) Then Return res
        Return Nothing
    End Function

End Class
