' Extends the framework List(Of T) with Contains and IndexOf overloads that take a comparer. It
' maps the collection interfaces onto base members, so the read-only and writable interfaces share
' one backing list. The extra constructors size the list from the source's Count before copying.
Imports System.Runtime.Serialization

''' <summary>Adds some tweaks to a List(Of T):
''' * .Contains(item, comparer)
''' * .IndexOf(item, comparer)
''' * .Count implements IReadOnlyCollection(Of T).Count</summary>
<Serializable()>
Public Class List(Of T)
  Inherits System.Collections.Generic.List(Of T)
  Implements IList(Of T)

#Region " Public Implementations "

  ''' <summary>
  ''' Shadows only to attach the interfaces; the value is the base Count.
  ''' </summary>
  Public Shadows ReadOnly Property Count() As Integer _
  Implements IReadOnlyCollection(Of T).Count, ICollection(Of T).Count
    Get
      Return MyBase.Count
    End Get
  End Property

  Public Overloads Function Contains( _
    ByVal item As T, _
    ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) _
  As Boolean Implements IReadOnlyCollection(Of T).Contains
    ' A Nothing comparer means default equality, so Contains(x, Nothing) agrees with the plain
    ' Contains.
    If comparer Is Nothing Then comparer = System.Collections.Generic.EqualityComparer(Of T).Default
    For Each elem As T In Me
      If comparer.Equals(elem, item) Then Return True
    Next
    Return False
  End Function

#End Region

#Region "Overridden Implementations"

  Public Shadows Function IndexOf( _
    ByVal item As T, _
    ByVal comparer As IEqualityComparer(Of T)) _
  As Integer Implements IReadOnlyList(Of T).IndexOf
    ' Uses the same Nothing fallback. It returns the zero-based position of the first match, for
    ' example 1 for a match at the second element, or -1 when there is none.
    If comparer Is Nothing Then comparer = System.Collections.Generic.EqualityComparer(Of T).Default
    Dim index As Integer = 0
    For Each elem As T In Me
      If comparer.Equals(elem, item) Then Return index
      index += 1
    Next
    Return -1
  End Function

#End Region

#Region "Private Implementations"

  Private Overloads Function ReadOnlyContains( _
    ByVal item As T) As Boolean _
    Implements IReadOnlyCollection(Of T).Contains, ICollection(Of T).Contains
    Return MyBase.Contains(item)
  End Function

  Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) _
  Implements IReadOnlyCollection(Of T).CopyTo
    MyBase.CopyTo(array, arrayIndex)
  End Sub

  Private ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T _
    Implements System.Collections.Generic.IReadOnlyList(Of T).Item
    Get
      Return MyBase.Item(index)
    End Get
  End Property

  Private Function ReadOnlyIndexOf(ByVal item As T) As Integer _
    Implements IReadOnlyList(Of T).IndexOf, IList(Of T).IndexOf
    Return MyBase.IndexOf(item)
  End Function

  Private Property ListItem(ByVal index As Integer) As T _
    Implements IList(Of T).Item
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As T)
      MyBase.Item(index) = value
    End Set
  End Property
#End Region

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal copy As System.Collections.Generic.IEnumerable(Of T))
    MyBase.New(copy)
  End Sub

  Public Sub New(ByVal copy As ICollection(Of T))
    ' Capacity is set from copy.Count so the additions below need no regrowth. Items are copied in
    ' enumeration order.
    MyBase.New(copy.Count)
    For Each item As T In copy
      MyBase.Add(item)
    Next
  End Sub

  Public Sub New(ByVal copy As IList(Of T))
    ' Copies by index rather than through an enumerator, in index order.
    MyBase.New(copy.Count)
    For index As Integer = 0 To copy.Count - 1
      MyBase.Add(copy(index))
    Next
  End Sub

  Public Sub New(ByVal initCap As Integer)
    MyBase.New(initCap)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                    ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New()
  End Sub

End Class 'List(Of T)
