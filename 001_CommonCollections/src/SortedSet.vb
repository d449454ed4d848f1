' Keeps a set of distinct values in sorted order by storing each value as a key of a
' SortedDictionary whose values are all Nothing, so the dictionary's comparer supplies both the
' ordering and the uniqueness. Every member forwards to that one dictionary. Adds, removals and
' lookups go to its key operations, while counts, copies and enumeration go through its Keys
' collection, which yields values in comparer order. The comparer is fixed when the set is
' constructed.
Imports System.Runtime.Serialization

<Serializable()> Public Class SortedSet(Of T)
    Implements ICollection(Of T), System.Collections.ICollection

#Region "Privates"

    ''' <summary>
    ''' Keys are the set's members; the Object values are never read, so only the key side carries
    ''' meaning.
    ''' </summary>
    Private _guts As SortedDictionary(Of T, Object)

#End Region

#Region "Public Interface Methods"

    Public Sub Add(ByVal item As T) _
        Implements System.Collections.Generic.ICollection(Of T).Add

        ' SortedDictionary.Add throws ArgumentException when its comparer already finds an equal
        ' key, so adding a duplicate fails rather than being ignored.
        _guts.Add(item, Nothing)

    End Sub

    Public Overloads Sub Clear() _
        Implements System.Collections.Generic.ICollection(Of T).Clear

        _guts.Clear()

    End Sub

    Public Overridable Overloads Function Contains(ByVal item As T) As Boolean _
        Implements System.Collections.Generic.ICollection(Of T).Contains, _
                   IReadOnlyCollection(Of T).Contains, _
                   ICollection(Of T).Contains

        ' The lookup uses the dictionary's ordering comparer, not Equals, so two values the
        ' comparer ranks as equal count as the same member.
        Return _guts.ContainsKey(item)

    End Function

    Public Overloads Function Contains( _
        ByVal item As T, _
        ByVal comparer As IEqualityComparer(Of T) _
    ) As Boolean Implements IReadOnlyCollection(Of T).Contains

        ' Linear scan over the sorted keys with the caller's comparer, because that comparer may
        ' disagree with the ordering comparer and the tree lookup cannot answer for it.
        For Each _o In _guts.Keys
            If comparer.Equals(_o, item) Then Return True
        Next

        Return False

    End Function

    Public Overloads Sub CopyTo( _
        ByVal array() As T, _
        ByVal arrayIndex As Integer _
    ) Implements System.Collections.Generic.ICollection(Of T).CopyTo, _
                 IReadOnlyCollection(Of T).CopyTo

        ' Values land in sorted order, starting at arrayIndex.
        _guts.Keys.CopyTo(array, arrayIndex)

    End Sub

    Public Overloads Sub CopyTo( _
        ByVal array As Array,
        ByVal index As Integer
    ) Implements System.Collections.ICollection.CopyTo

        _guts.Keys.CopyTo(array, index)

    End Sub

    Public ReadOnly Property Count As Integer _
        Implements System.Collections.Generic.ICollection(Of T).Count, _
                   System.Collections.ICollection.Count, _
                   IReadOnlyCollection(Of T).Count, _
                   ICollection(Of T).Count

        Get

            Return _guts.Count

        End Get

    End Property

    Public Overridable Function IsEmpty() As Boolean

        Return Count = 0

    End Function

    Public Overridable Function Remove(ByVal item As T) As Boolean _
        Implements System.Collections.Generic.ICollection(Of T).Remove

        ' Returns False when no equal key exists, leaving the set unchanged.
        Return _guts.Remove(item)

    End Function

    Public Overridable Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) _
        Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator

        Return _guts.Keys.GetEnumerator

    End Function

    Protected Overridable Function NonGenericGetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator

        Return _guts.Keys.GetEnumerator

    End Function

#End Region

#Region "Explicit Interface Implementations"

    Private ReadOnly Property IsSynchronized As Boolean _
        Implements System.Collections.ICollection.IsSynchronized

        Get

            Return DirectCast(_guts, System.Collections.ICollection).IsSynchronized

        End Get

    End Property

    Private ReadOnly Property ICSyncRoot As Object _
        Implements System.Collections.ICollection.SyncRoot

        Get

            Return DirectCast(_guts, System.Collections.ICollection).SyncRoot

        End Get

    End Property

    Private ReadOnly Property IsReadOnly As Boolean _
        Implements System.Collections.Generic.ICollection(Of T).IsReadOnly

        Get

            Return DirectCast(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of T, Object))).IsReadOnly

        End Get

    End Property

#End Region

#Region "Ctors / Dtors"

    Public Sub New()

        _guts = New SortedDictionary(Of T, Object)()

    End Sub

    Public Sub New(ByVal copy As IEnumerable(Of T))

        ' Passes a Nothing comparer, which SortedDictionary replaces with Comparer(Of T).Default.
        Me.New(copy, Nothing)

    End Sub

    Public Sub New(ByVal comparer As IComparer(Of T))

        _guts = New SortedDictionary(Of T, Object)(comparer)

    End Sub

    Public Sub New(
        ByVal copy As IEnumerable(Of T), _
        ByVal comparer As IComparer(Of T) _
    )

        _guts = New SortedDictionary(Of T, Object)(comparer)

        ' Each item goes through Add, so a sequence holding two values the comparer calls equal
        ' makes the constructor throw.
        For Each _t As T In copy
            Me.Add(_t)
        Next

    End Sub

    Protected Sub New(
        ByVal info As SerializationInfo, _
        ByVal context As StreamingContext _
    )

    End Sub

#End Region

End Class
