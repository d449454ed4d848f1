' Forwards every generic and non-generic collection operation to one wrapped ICollection(Of T), so
' a single object can be handed out as ICollection(Of T), IReadOnlyCollection(Of T) and the
' non-generic ICollection. Mutating calls, counts, enumeration and copying go straight to the
' wrapped collection, so changes made through any other reference to it show up here at once. Its
' only state of its own is a lock object, made when the wrapped collection has no non-generic
' SyncRoot.
#Region "Imports"
Imports System
Imports System.Array
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Runtime.Serialization
#End Region


''' <summary>
''' A convenience class that can wrap any ICollection. Useful for situations where you want to use a ReadOnlyCollection but, for some reason, can't convert some already existing ICollection implementation into a ReadOnlyCollection. To avoid the guts being deleted out from underneath you, be sure to store a reference to the CollectionWrapper itself and never the internal ICollection
''' </summary>
<Serializable>
Public Class CollectionWrapper(Of T)
  Implements ICollection(Of T)
  Implements IReadOnlyCollection(Of T)
  Implements System.Collections.ICollection
  ''' <summary>
  ''' Stores the given collection itself, not a copy. When it does not implement the non-generic
  ''' ICollection, a private object is made here so that SyncRoot still has a stable object to
  ''' return.
  ''' </summary>
  Public Sub New(guts As System.Collections.Generic.ICollection(Of T))
    _guts = guts
    If TypeOf (_guts) IsNot System.Collections.ICollection Then
      _lockObj = New Object
    End If
  End Sub

  Public Sub New(info As SerializationInfo, context As StreamingContext)
    If TypeOf (_guts) IsNot System.Collections.ICollection Then
      _lockObj = New Object
    End If
  End Sub

  Public Sub Add(item As T) Implements ICollection(Of T).Add
    _guts.Add(item)
  End Sub

  Public Sub Clear() Implements ICollection(Of T).Clear
    _guts.Clear()
  End Sub

  Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
    Return _guts.Remove(item)
  End Function

  Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, System.Collections.Generic.ICollection(Of T).Contains
    Return _guts.Contains(item)
  End Function

  ''' <summary>
  ''' Linear scan using the caller's comparer instead of the wrapped collection's own equality,
  ''' stopping at the first match. The comparer must not be Nothing, since Equals is called on it
  ''' directly.
  ''' </summary>
  Public Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
    For Each i As T In _guts
      If comparer.Equals(i, item) Then
        Return True
      End If
    Next i
    Return False
  End Function
  Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
    _guts.CopyTo(array, arrayIndex)
  End Sub

  Public Sub CopyTo(array As System.Array, index As Integer) Implements System.Collections.ICollection.CopyTo
    _guts.CopyTo(array, index)
  End Sub

  Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of T).Count, System.Collections.ICollection.Count, IReadOnlyCollection(Of T).Count
    Get
      Return _guts.Count
    End Get
  End Property

  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
    Return _guts.GetEnumerator
  End Function


  Protected Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return _guts.GetEnumerator
  End Function

  '//properties
  Private ReadOnly Property IsReadOnly() As System.Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
    Get
      Return _guts.IsReadOnly
    End Get
  End Property

  ''' <summary>
  ''' Reports the wrapped collection's own flag when it implements the non-generic ICollection;
  ''' otherwise False, because the private lock object synchronises nothing by itself.
  ''' </summary>
  Private ReadOnly Property IISyncCollection_IsSychronized() As System.Boolean Implements System.Collections.ICollection.IsSynchronized
    Get
      Dim asICollection As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)
      If asICollection IsNot Nothing Then
        Return asICollection.IsSynchronized
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Callers that lock on SyncRoot share the wrapped collection's root when it has one, so they
  ''' coordinate with other code locking that same collection; otherwise they share the wrapper's
  ''' private object.
  ''' </summary>
  Private ReadOnly Property IISyncCollection_SyncRoot() As System.Object Implements System.Collections.ICollection.SyncRoot
    Get
      Dim asICollection As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)
      If asICollection IsNot Nothing Then
        Return (asICollection.SyncRoot)
      Else
        Return _lockObj
      End If
    End Get
  End Property

  '//data members
  Private _guts As System.Collections.Generic.ICollection(Of T)
  Private _lockObj As Object = Nothing


End Class
