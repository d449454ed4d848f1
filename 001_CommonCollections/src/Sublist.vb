' Presents a contiguous window of another IList(Of T) as a list of its own, starting at _loIndex
' in the wrapped list and spanning _count items. Every caller index is relative to the window:
' VerifyIndex checks it against _count, then _loIndex shifts it before the wrapped list is
' touched, so reads, writes, inserts and removals act directly on the shared list. The window
' adjusts its own count on each insert or removal it performs. The non-generic IList members check
' the element type and forward to the generic ones, and a nested Enumerator walks the window by
' index.
Imports System.Runtime.Serialization

<Serializable()> Public Class Sublist(Of T)
    Implements IList(Of T), System.Collections.IList


#Region "Privates"

    ''' <summary>
    ''' The wrapped list, held by reference: every change made through this window lands in it.
    ''' </summary>
    Private _guts As IList(Of T)
    ''' <summary>
    ''' Position in the wrapped list of the window's index 0.
    ''' </summary>
    Private _loIndex As Integer
    ''' <summary>
    ''' Number of wrapped items the window covers; the window ends just before wrapped position
    ''' _loIndex + _count.
    ''' </summary>
    Private _count As Integer

#End Region

#Region "Public Interface Methods"

    Public Function GetEnumerator() As IEnumerator(Of T) Implements _
        System.Collections.Generic.IEnumerable(Of T).GetEnumerator

        ' The enumerator reads through this sublist's indexer, so it sees the window's current
        ' contents and count rather than a snapshot.
        Return New Sublist(Of T).Enumerator(Me)

    End Function

    Public Sub Add(ByVal item As T) Implements _
        System.Collections.Generic.ICollection(Of T).Add

        ' Inserting at _count places the item just past the window's last item, at wrapped
        ' position _loIndex + _count and before any items that follow the window; with _loIndex 2
        ' and _count 3 that is wrapped position 5.
        Me.Insert(_count, item)

    End Sub

    Public ReadOnly Property Count As Integer Implements _
        System.Collections.Generic.ICollection(Of T).Count, _
        System.Collections.ICollection.Count, _
        IReadOnlyCollection(Of T).Count, _
        ICollection(Of T).Count

        Get

            Return _count

        End Get

    End Property

    Default Public Property Item(ByVal index As Integer) As T Implements _
        System.Collections.Generic.IList(Of T).Item, _
        IList(Of T).Item

        Get

            VerifyIndex(index, "Item")
            ' With _loIndex 2, window index 0 reads wrapped item 2 and window index 1 reads
            ' wrapped item 3.
            Return _guts(index + _loIndex)

        End Get

        Set(ByVal value As T)

            VerifyIndex(index, "Item")
            _guts(index + _loIndex) = value

        End Set

    End Property

    Public Sub Insert( _
        ByVal index As Integer, _
        ByVal item As T _
    ) Implements System.Collections.Generic.IList(Of T).Insert

        ' An index equal to _count skips the check so Add can append. Any other index must fall in
        ' 0 to _count - 1, so inserting further past the end throws.
        If index <> _count Then VerifyIndex(index, "Insert")
        _guts.Insert(index + _loIndex, item)
        ' The wrapped list's later items shift right, and the window grows by one to keep covering
        ' its old items plus the new one.
        _count += 1

    End Sub

    Public Sub RemoveAt(ByVal index As Integer) _
        Implements System.Collections.Generic.IList(Of T).RemoveAt, _
                   System.Collections.IList.RemoveAt

        VerifyIndex(index, "RemoveAt")

        _guts.RemoveAt(index + _loIndex)
        _count -= 1

    End Sub

    Public Overloads Sub Clear() _
        Implements System.Collections.IList.Clear, _
                   System.Collections.Generic.ICollection(Of T).Clear

        ' Clear removes the window's items from the wrapped list by sliding every item that
        ' follows the window down over it, then trimming _count items off the end.
        Dim _from As Integer = _loIndex + _count
        Dim _to As Integer = _loIndex
        Dim _gap As Integer = 0
        Dim _start As Integer

        For _start = _from To _guts.Count - 1

            ' _from advances with the loop, so this stops once every trailing item has been moved.
            If _from >= _guts.Count Then Exit For

            ' For example, wrapped [a,b,c,d,e] with _loIndex 1 and _count 2 becomes [a,d,e,d,e]
            ' after the moves.
            _guts(_to) = _guts(_from)
            _to += 1
            _from += 1
            _gap += 1

        Next

        ' Removing _count items from the end drops the leftover duplicates, so the example above
        ' ends as [a,d,e].
        For _gap = 1 To _count

            _guts.RemoveAt(_guts.Count - 1)

        Next

        ' The window now covers nothing but still starts at _loIndex.
        _count = 0

    End Sub

    Public Function IndexOf(ByVal item As T) As Integer _
        Implements IList(Of T).IndexOf, _
                   IReadOnlyList(Of T).IndexOf, _
                   System.Collections.Generic.IList(Of T).IndexOf

        Return Me.IndexOf(item, Nothing)

    End Function

    Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IList.IsFixedSize

        Get

            ' Forwards to the wrapped list's non-generic IList view when it has one; otherwise the
            ' window reports itself as growable.
            Dim _ilst As System.Collections.IList = TryCast(_guts, System.Collections.IList)

            If Not _ilst Is Nothing Then

                Return _ilst.IsFixedSize

            Else

                Return False

            End If

        End Get

    End Property

#End Region

#Region "Other Public Methods"

    Public Function IndexOf( _
        ByVal item As T, _
        ByVal comparer As IEqualityComparer(Of T) _
    ) As Integer Implements IReadOnlyList(Of T).IndexOf

        ' A Nothing comparer falls back to the type's default equality.
        If comparer Is Nothing Then comparer = EqualityComparer(Of T).Default

        Dim _i As Integer = 0
        ' Walks the window in order, so the returned index is relative to the window, not the
        ' wrapped list, and -1 means no item matched.
        For Each l1 As T In Me
            If comparer.Equals(l1, item) Then Return _i
            _i += 1
        Next

        Return -1

    End Function

    Public Overloads Function Contains(ByVal item As T) As Boolean _
        Implements ICollection(Of T).Contains, _
                   IReadOnlyCollection(Of T).Contains, _
                   System.Collections.Generic.ICollection(Of T).Contains

        Return Me.Contains(item, Nothing)

    End Function

    Public Overloads Function Contains( _
        ByVal item As T, _
        ByVal comparer As IEqualityComparer(Of T) _
    ) As Boolean Implements IReadOnlyCollection(Of T).Contains

        If comparer Is Nothing Then comparer = EqualityComparer(Of T).Default

        For Each l1 In Me
            If comparer.Equals(l1, item) Then Return True
        Next

        Return False

    End Function

    Public Overloads Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) _
        Implements System.Collections.Generic.ICollection(Of T).CopyTo, _
                   IReadOnlyCollection(Of T).CopyTo

        ' Copies through the indexer, so each item is bounds-checked and read from wrapped
        ' position _loIndex + _i; the target needs room for _count items from arrayIndex.
        For _i = 0 To _count - 1
            array(arrayIndex) = Me.Item(_i)
            arrayIndex += 1
        Next

    End Sub

    Public Overloads Sub CopyTo(ByVal array As Array, ByVal index As Integer) _
        Implements System.Collections.ICollection.CopyTo

        ' DirectCast succeeds only when the array really is a T(); any other array type raises
        ' InvalidCastException.
        Me.CopyTo(DirectCast(array, T()), index)

    End Sub

    Public Overloads Function Remove(ByVal item As T) As Boolean _
        Implements System.Collections.Generic.ICollection(Of T).Remove

        ' Finds the first item equal by default equality, as a window index.
        Dim _i As Integer = Me.IndexOf(item, Nothing)
        Dim _retVal As Boolean = _i >= 0

        ' The window index is shifted by _loIndex before removing from the wrapped list.
        If _retVal Then _guts.RemoveAt(_i + _loIndex)

        If _retVal Then _count -= 1

        Return _retVal

    End Function

#End Region

#Region "Explicit Interface Implementations"

    Private Property IList_this(ByVal index As Integer) As Object _
        Implements System.Collections.IList.Item

        Get

            Return Me.Item(index)

        End Get

        Set(ByVal value As Object)

            ' Accepts a T, or Nothing only when T is a reference type, so Nothing is never turned
            ' into a value type's default.
            If TypeOf (value) Is T OrElse (value Is Nothing AndAlso Not GetType(T).IsValueType) Then

                Me.Item(index) = DirectCast(value, T)

            Else

                Throw New ArgumentException( _
                    "An attempt was made to assign an item " & _
                    "of type """ & _
                    If(value Is Nothing, "Nothing", value.GetType.Name) & _
                    """ to a location in a list that holds" & _
                    " items of type """ & _
                    GetType(T).Name & _
                    """." _
                )

            End If

        End Set

    End Property

    Private Function IList_Contains(ByVal item As Object) As Boolean _
        Implements System.Collections.IList.Contains

        If TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType) Then

            Return Me.Contains(DirectCast(item, T))

        Else

            Throw New ArgumentException( _
                "An attempt was made to determine containment an item of " & _
                """type " & _
                If(item Is Nothing, "Nothing", item.GetType.Name) & _
                """ in a list that holds items of type """ & _
                GetType(T).Name & _
                """." _
            )

        End If

    End Function

    Private Sub IList_Remove(ByVal item As Object) _
        Implements System.Collections.IList.Remove

        If TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType) Then

            Me.Remove(DirectCast(item, T))

        Else

            Throw New ArgumentException( _
                "An attempt was made to remove an item of type """ & _
                If(item Is Nothing, "Nothing", item.GetType.Name) & _
                """ from a list that holds items of type """ & _
                GetType(T).Name & _
                """." _
            )

        End If

    End Sub

    Private Function IList_Add(ByVal item As Object) As Integer _
        Implements System.Collections.IList.Add

        If TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType) Then

            Me.Add(DirectCast(item, T))
            ' Add always appends at the window's end, so the new item's index is the count minus
            ' one; a window holding 3 items before the call returns 3.
            Return _count - 1

        Else

            Throw New ArgumentException( _
                "An attempt was made to add an item of type """ & _
                If(item Is Nothing, "Nothing", item.GetType.Name) & _
                """ to a list that holds items of type """ & _
                GetType(T).Name & _
                """." _
            )

        End If

    End Function

    Private Sub IList_Insert(ByVal index As Integer, ByVal item As Object) _
        Implements System.Collections.IList.Insert

        If TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType) Then

            Me.Insert(index, DirectCast(item, T))

        Else

            Throw New ArgumentException( _
                "An attempt was made to add an item of type """ & _
                If(item Is Nothing, "Nothing", item.GetType.Name) & _
                """ to a list that holds items of type """ & _
                GetType(T).Name & _
                """." _
            )

        End If

    End Sub

    Private Function IList_IndexOf(ByVal item As Object) As Integer _
        Implements System.Collections.IList.IndexOf

        If TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType) Then

            Return Me.IndexOf(DirectCast(item, T))

        Else

            Throw New ArgumentException( _
                "An attempt was made to determine the index of an item" & _
                " of ""type " & _
                If(item Is Nothing, "Nothing", item.GetType.Name) & _
                """ in a list that holds items of type """ & _
                GetType(T).Name & _
                """." _
            )

        End If

    End Function

    Private ReadOnly Property IReadOnlyList_this(ByVal index As Integer) As T _
        Implements IReadOnlyList(Of T).Item
        Get
            Return Me(index)
        End Get
    End Property


    Private ReadOnly Property IsReadOnly As Boolean _
        Implements System.Collections.Generic.ICollection(Of T).IsReadOnly, _
                   System.Collections.IList.IsReadOnly

        Get

            ' Read-only status comes straight from the wrapped list.
            Return _guts.IsReadOnly

        End Get

    End Property

    Private ReadOnly Property IsSynchronized As Boolean _
        Implements System.Collections.ICollection.IsSynchronized

        Get

            ' Only a wrapped list that implements the non-generic ICollection can report
            ' synchronization; any other reports False.
            Dim _iColl As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)

            If Not _iColl Is Nothing Then

                Return _iColl.IsSynchronized

            End If

            Return False

        End Get

    End Property

    Private ReadOnly Property ICSyncRoot As Object _
        Implements System.Collections.ICollection.SyncRoot

        Get

            Dim _icoll As System.Collections.ICollection = TryCast(_guts, System.Collections.ICollection)

            If Not _icoll Is Nothing Then

                Return _icoll.SyncRoot

            End If

            ' No sync root is available when the wrapped list is not a non-generic ICollection.
            Return Nothing

        End Get

    End Property

    Private Function IEnumerable_GetEnumerator() As IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator

        Return Me.GetEnumerator()

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Surface the validation logic in one place.
    ''' </summary>
    ''' <param name="index">Index to verify.</param>
    ''' <param name="paramName">Name of the calling param, to show in any exception.</param>
    Private Sub VerifyIndex( _
        ByVal index As Integer, _
        ByVal paramName As String
    )

        ' Valid indexes run from 0 to _count - 1, measured within the window, not the wrapped
        ' list.
        If index < 0 Then

            Throw New ArgumentOutOfRangeException( _
                paramName, _
                index, _
                "Supplied index is less than 0." _
            )

        ElseIf index >= _count Then

            Throw New ArgumentOutOfRangeException( _
                paramName, _
                index, _
                "Supplied index is beyond the end of the collection." _
            )


        End If

    End Sub

#End Region

#Region "Ctors / Dtors"

    Public Sub New( _
        ByVal guts As IList(Of T), _
        ByVal loIndex As Integer, _
        ByVal count As Integer _
    )

        If loIndex < 0 Then
            Throw New ArgumentOutOfRangeException( _
                "Sublist Constructor", _
                loIndex, _
                "Lo index supplied must be greater than or equal to 0" _
            )
        End If

        If count < 0 Then
            Throw New ArgumentOutOfRangeException( _
                "Sublist Constructor", _
                count, _
                "Count supplied must be greater than or equal to 0" _
            )
        End If

        ' The window must lie inside the wrapped list. With guts.Count 5, _loIndex 3 and count 2
        ' covers items 3 and 4, while count 3 would reach position 6 and throws.
        If loIndex + count > guts.Count Then
            Throw New ArgumentOutOfRangeException( _
                "Sublist Constructor", _
                loIndex, _
                "Subrange supplied must exist within the range of the wrapped list." _
            )
        End If

        ' Only the reference is stored, so later changes to guts show through this window.
        _guts = guts
        _loIndex = loIndex
        _count = count

    End Sub


    Public Sub New( _
        ByVal info As SerializationInfo, _
        ByVal context As StreamingContext _
    )

    End Sub


    ''' <summary>
    ''' Walks a Sublist by index from -1 upward, reading each item through the sublist's checked
    ''' indexer.
    ''' </summary>
    Private Class Enumerator
        Implements IEnumerator(Of T)


        Private _sl As Sublist(Of T)
        Private _index As Integer

        Public ReadOnly Property Current As T _
            Implements IEnumerator(Of T).Current

            Get

                ' Reading Current before the first MoveNext or after the last one goes through
                ' VerifyIndex and throws ArgumentOutOfRangeException.
                Return _sl(_index)

            End Get

        End Property

        Private ReadOnly Property IEnumerator_Current As Object _
            Implements System.Collections.IEnumerator.Current

            Get

                Return Me.Current

            End Get

        End Property

        Public Function MoveNext() As Boolean _
            Implements System.Collections.IEnumerator.MoveNext

            _index += 1

            ' Count is read fresh on each step, so items added or removed through the sublist
            ' during enumeration move the point where it stops.
            Return _index < _sl.Count

        End Function

        Public Sub Reset() _
            Implements System.Collections.IEnumerator.Reset
            ' Returning to -1 makes the next MoveNext land on index 0.
            _index = -1
        End Sub

#Region "IDisposable Interface"

        Private disposedValue As Boolean = False        ' To detect redundant calls


        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            ' The enumerator holds no resources, so disposing only records that it happened.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region


        Public Sub New(ByVal sl As Sublist(Of T))
            _sl = sl
            ' Starts before the first item, so the first MoveNext moves to index 0.
            _index = -1
        End Sub



    End Class


#End Region

End Class
