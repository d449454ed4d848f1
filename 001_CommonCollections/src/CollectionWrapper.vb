' Exposes any generic collection through both the generic and the non-generic collection
' interfaces by forwarding each member to the wrapped collection. Callers that need
' System.Collections.ICollection can therefore use a collection that only implements the generic
' form. Locking support comes from the wrapped collection when it is itself non-generic. Otherwise
' it comes from a private lock object made at construction.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Runtime.Serialization

#End Region 'Imports

<Serializable>
Public Class CollectionWrapper(Of T)
    Implements ICollection(Of T)
    Implements System.Collections.ICollection

#Region "Fields"

    Private ReadOnly _guts As System.Collections.Generic.ICollection(Of T)
    ''' <summary>
    ''' Created only when the wrapped collection cannot supply its own SyncRoot; it stays Nothing
    ''' otherwise.
    ''' </summary>
    Private ReadOnly _lockObj As Object = Nothing

#End Region 'Fields

#Region "Methods"

    Public Sub Add(item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        _guts.Add(item)
    End Sub 'Add

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        _guts.Clear()
    End Sub 'Clear

    Public Function Remove(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        Return _guts.Remove(item)
    End Function 'Remove

    Public Overloads Function Contains(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, ICollection(Of T).Contains
        Return _guts.Contains(item)
    End Function 'Contains

    ''' <summary>
    ''' Linear scan that uses the given comparer instead of the wrapped collection's own equality
    ''' and stops at the first match, so each call costs O(n).
    ''' </summary>
    Public Overloads Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
        For Each enclosed In _guts
            If (comparer.Equals(enclosed, item)) Then
                Return True
            End If
        Next
        Return False
    End Function 'Contains

    Public Overloads Sub CopyTo(ary As T(), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
        _guts.CopyTo(ary, arrayIndex)
    End Sub 'CopyTo

    ''' <summary>
    ''' Serves the non-generic CopyTo by treating the target as a T() array; any other array type
    ''' makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Overloads Sub CopyTo(ary As Array, index As Integer) Implements System.Collections.ICollection.CopyTo
        _guts.CopyTo(DirectCast(ary, T()), index)
    End Sub 'CopyTo

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return _guts.GetEnumerator()
    End Function 'GetEnumerator

    Protected Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _guts.GetEnumerator()
    End Function 'NonGenericGetEnumerator

#End Region 'Methods

#Region "Properties"

    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of T).Count, IReadOnlyCollection(Of T).Count, System.Collections.ICollection.Count, ICollection(Of T).Count
        Get
            Return _guts.Count
        End Get
    End Property 'Count

    Private ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            Return _guts.IsReadOnly
        End Get
    End Property 'IsReadOnly

    ''' <summary>
    ''' Reports synchronized only when the wrapped collection is non-generic and says so itself; a
    ''' generic-only collection is always reported as not synchronized.
    ''' </summary>
    Private ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Dim synced As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)
            Return synced IsNot Nothing AndAlso synced.IsSynchronized
        End Get
    End Property 'IsSynchronized

    Private ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Dim synced As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)
            ' Example: wrapping a List(Of T) returns the list's own SyncRoot, while wrapping a
            ' generic-only collection returns _lockObj, which the constructor created for that
            ' case.
            Return If(synced Is Nothing, _lockObj, synced.SyncRoot)
        End Get
    End Property 'SyncRoot

#End Region 'Properties

#Region "Constructors"

    Public Sub New(guts As System.Collections.Generic.ICollection(Of T))
        _guts = guts
        If (TypeOf _guts IsNot System.Collections.ICollection) Then _lockObj = New Object()
    End Sub 'New

    ''' <summary>
    ''' Here _guts has not been assigned, so the type test always passes and a new lock object is
    ''' made.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        If (TypeOf _guts IsNot System.Collections.ICollection) Then _lockObj = New Object()
    End Sub 'New

#End Region 'Constructors

End Class 'CollectionWrapper(Of T)
