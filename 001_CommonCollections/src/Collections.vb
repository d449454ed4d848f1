' Provides two list-shaped collections. Sublist(Of T) is a live window onto a contiguous range of
' another IList(Of T): indexes are shifted by _loIndex into the wrapped list, inserts and removals
' happen in that list, and _count grows or shrinks so the window keeps covering the same items.
' TreeNode(Of T) is a tree node that is also the list of its own children. It keeps each child's
' ParentNode in step with that list on add, insert, replace and remove, shares one empty child
' list until the first write, and compares nodes by value and ordered children. Tree(Of T) is a
' node whose value constructor makes a root and whose Clone keeps the Tree type, and
' TreeNodeEnumerator(Of T) is a small enumerator over nodes.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations

Imports System.Linq
Imports System.Runtime.Serialization

Imports Common.Util

'
'   Don't have to do serialization stuff for most of these classes.
'   I've just bypassed it for the moment, to save my sanity.
'
'
<Serializable()>
Public Class Sublist(Of T)
    Implements IList(Of T)
    Implements IList


    ''' <summary>
    ''' Walks the sublist by position: _index starts at -1, MoveNext steps it and compares with the
    ''' sublist's Count, and Current reads through the sublist indexer, so slice offsets and bounds
    ''' checks apply on every read.
    ''' </summary>
    Private Class Enumerator
        Implements IEnumerator(Of T)
        Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
            Get
                ' Before the first MoveNext or after the last one, _index is -1 or equal to Count,
                ' so VerifyIndex in the indexer throws ArgumentOutOfRangeException instead of
                ' returning a default value.
                Return _sl(_index)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _index += 1
            ' Count is read on each call, so items added or removed through the sublist during a
            ' walk change where it stops; there is no version check.
            Return _index < _sl.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _index = -1
        End Sub


        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
            End If
            ' The enumerator holds no resources, so disposing only records the flag.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private _sl As Sublist(Of T)
        Private _index As Integer

        Public Sub New(sl As Sublist(Of T))
            _sl = sl
            _index = -1
        End Sub
    End Class

    ''' <summary>
    ''' Each call returns a fresh enumerator, so separate walks over the same sublist do not share a
    ''' position.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return New Enumerator(Me)
    End Function


    ''' <summary>
    ''' Adding means inserting at position _count, which lands directly after the slice in the
    ''' wrapped list and shifts any later items of that list up by one.
    ''' </summary>
    Public Sub Add(item As T) Implements ICollection(Of T).Add
        Insert(_count, item)
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count, ICollection.Count
        Get
            Return _count
        End Get
    End Property

    ''' <summary>
    ''' Indexes are relative to the slice: with _loIndex = 2, Item(0) reads _guts(2) and Item(_count
    ''' - 1) is the slice's last element; anything outside 0 to _count - 1 throws, even if the
    ''' wrapped list has an item there.
    ''' </summary>
    Default Public Property Item(index As Integer) As T Implements IList(Of T).Item
        Get
            VerifyIndex(index, "Item")
            Return _guts(index + _loIndex)
        End Get
        Set(value As T)
            VerifyIndex(index, "Item")
            _guts(index + _loIndex) = value
        End Set
    End Property

    Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
        ' Inserting at _count is allowed so the slice can grow at its end; any other index must
        ' already be inside the slice. Example: _loIndex = 2, _count = 3, Insert(3, x) puts x at
        ' _guts(5).
        If index <> _count Then
            VerifyIndex(index, "Insert")
        End If
        _guts.Insert(index + _loIndex, item)
        ' The wrapped list grew by one inside the slice, so the slice widens to keep covering its
        ' old items plus the new one.
        _count += 1
    End Sub

    Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        VerifyIndex(index, "RemoveAt")
        _guts.RemoveAt(index + _loIndex)
        ' The wrapped list shrank by one inside the slice, so the slice narrows and still ends
        ' just before the same following item.
        _count -= 1
    End Sub

    Private Sub RemoveAt0(index As Integer) Implements IList.RemoveAt
        Me.RemoveAt(index)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear

        '
        '   Put items from the end of guts
        '   into the subrange
        Dim eoIdx = _loIndex + _count
        ' Example: guts [a, b, c, d, e, f], _loIndex 1, _count 2 (b and c). The loop copies d, e,
        ' f down to positions 1 to 3, giving [a, d, e, f, e, f], and the next loop drops the last
        ' two entries, leaving [a, d, e, f]. Items after the slice keep their order, and the
        ' wrapped list shrinks by exactly _count.
        Dim subIdx = _loIndex
        While eoIdx < _guts.Count
            _guts(subIdx) = _guts(eoIdx)
            subIdx += 1
            eoIdx += 1
        End While

        '
        '   Then remove the rest of the subrange
        '   themselves
        For n = 1 To _count
            _guts.RemoveAt(_guts.Count - 1)
        Next

        ' The slice still starts at _loIndex but is now empty, so a later Add inserts at
        ' _guts(_loIndex).
        _count = 0
    End Sub

    Private Sub Clear0() Implements IList.Clear
        Me.Clear()
    End Sub

    '
    '   All justified because this is standard
    '   *method duplication*, lol
    Public Function IndexOf(item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf

        '
        '   Only the slice is searched, so the index counts from _loIndex
        '   and is -1 for an item that is not inside the slice
        Return IndexOf(item, Nothing)
    End Function

    Private Function IndexOf2(item As T) As Integer Implements IReadOnlyList(Of T).IndexOf
        Return Me.IndexOf(item)
    End Function

    Private Function IndexOf1(item As T) As Integer Implements IList(Of T).IndexOf
        Return Me.IndexOf(item)
    End Function

    '
    '   Interface IList
    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            ' Fixed size is reported only when the wrapped list also implements the non-generic
            ' IList and says so; any other wrapped list counts as resizable.
            Dim gL = TryCast(_guts, IList)
            Return gL IsNot Nothing AndAlso gL.IsFixedSize
        End Get
    End Property


    '
    '   COMPARE WITH EQUALITY COMPARER
    '

    Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer
        ' A Nothing comparer falls back to EqualityComparer(Of T).Default, which the one-argument
        ' IndexOf, Contains and Remove rely on by passing Nothing.
        If comparer Is Nothing Then
            comparer = EqualityComparer(Of T).Default
        End If
        Dim idx = 0
        ' The first match wins, and the position it returns is the one RemoveAt and the indexer
        ' take directly.
        For Each e As T In Me
            If comparer.Equals(e, item) Then
                Return idx
            End If
            idx += 1
        Next
        Return -1
    End Function

    Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Return Contains(item, Nothing)
    End Function

    Private Function Contains2(item As T) As Boolean Implements IReadOnlyCollection(Of T).Contains
        Return Me.Contains(item)
    End Function


    Private Function Contains1(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return Me.Contains(item)
    End Function

    Public Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean
        If comparer Is Nothing Then
            comparer = EqualityComparer(Of T).Default
        End If
        ' Same walk as IndexOf, but it stops with True on the first match; an empty slice gives
        ' False.
        For Each e As T In Me
            If comparer.Equals(e, item) Then
                Return True
            End If
        Next
        Return False
    End Function


    '
    '  Interface doesn't define a CopyTo! :(
    '  Good to define one as a perf opportunity
    '  - should be able to pre-compute the end of the created sublist
    Public Sub CopyTo(array() As T, arrayIndex As Integer)
        ' Copies exactly _count items through the indexer, starting at arrayIndex; an array with
        ' fewer than arrayIndex + _count slots throws IndexOutOfRangeException partway, after
        ' earlier slots have been written.
        For n = 0 To _count - 1
            array(arrayIndex) = Me(n)
            arrayIndex += 1
        Next
    End Sub

    Private Sub CopyTo1(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo
        Me.CopyTo(array, arrayIndex)
    End Sub

    Private Sub CopyTo2(array() As T, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        Me.CopyTo(array, arrayIndex)
    End Sub

    '
    '   IList Interstitial Crap
    Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
        ' CType requires an array that converts to T(); any other array type raises
        ' InvalidCastException before anything is copied.
        Me.CopyTo(CType(array, T()), index)
    End Sub
    '
    '   End IList
    '

    Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
        ' Only an item inside the slice is removed; RemoveAt also shrinks _count.
        Dim idx = IndexOf(item, Nothing)
        If idx < 0 Then Return False
        RemoveAt(idx)
        Return True
    End Function

    Private Property IFItem(index As Integer) As Object Implements IList.Item
        Get
            Return Item(index)
        End Get
        Set(value As Object)
            ' The non-generic members accept only a T, or Nothing when T is a reference type;
            ' Nothing for a value-type T is rejected here instead of quietly becoming that type's
            ' default value.
            If Not (TypeOf (value) Is T OrElse (value Is Nothing AndAlso Not GetType(T).IsValueType)) Then
                Throw New ArgumentException(
                    "An attempt was made to assign an item of type """ &
                    If(value Is Nothing, "Nothing", value.GetType.Name) & """ to a location in a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
            End If
            Item(index) = CType(value, T)
        End Set
    End Property

    Private Function IFContains(item As Object) As Boolean Implements IList.Contains
        If Not (TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType)) Then
            Throw New ArgumentException(
                    "An attempt was made to determine containment an item of " &
                    """type " & If(item Is Nothing, "Nothing", item.GetType.Name) & """ in a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
        End If
        Return Me.Contains(CType(item, T))
    End Function

    Private Sub IFRemove(item As Object) Implements IList.Remove
        If Not (TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType)) Then
            Throw New ArgumentException(
                    "An attempt was made to remove an item of type """ &
                    If(item Is Nothing, "Nothing", item.GetType.Name) & """ from a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
        End If
        Me.Remove(CType(item, T))
    End Sub

    Private Function IFAdd(item As Object) As Integer Implements IList.Add
        If Not (TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType)) Then
            Throw New ArgumentException(
                    "An attempt was made to add an item of type """ &
                    If(item Is Nothing, "Nothing", item.GetType.Name) & """ to a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
        End If
        Me.Add(CType(item, T))
        ' Add appends at the end of the slice, so after the increment the new item's slice index
        ' is _count - 1.
        Return _count - 1
    End Function

    Private Sub IFInsert(index As Integer, item As Object) Implements IList.Insert
        If Not (TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType)) Then
            Throw New ArgumentException(
                    "An attempt was made to add an item of type """ &
                    If(item Is Nothing, "Nothing", item.GetType.Name) & """ to a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
        End If
        Me.Insert(index, CType(item, T))
    End Sub

    Private Function IFIndexOf(item As Object) As Integer Implements IList.IndexOf
        If Not (TypeOf (item) Is T OrElse (item Is Nothing AndAlso Not GetType(T).IsValueType)) Then
            Throw New ArgumentException(
                    "An attempt was made to determine the index of an item of " &
                    """type " & If(item Is Nothing, "Nothing", item.GetType.Name) & """ in a list that " &
                    "holds items of type """ & GetType(T).Name & """.")
        End If
        Return Me.IndexOf(CType(item, T))
    End Function

    Private ReadOnly Property ROItem(index As Integer) As T Implements IReadOnlyList(Of T).Item
        Get
            Return Me(index)
        End Get
    End Property

    Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly, IList.IsReadOnly
        Get
            ' Read-only status comes straight from the wrapped list, since every change goes
            ' through it.
            Return _guts.IsReadOnly
        End Get
    End Property

    Private ReadOnly Property IFIsSynchronized As Boolean Implements ICollection.IsSynchronized
        Get
            ' Synchronization details come from the wrapped list when it implements the
            ' non-generic ICollection; otherwise IsSynchronized is False and SyncRoot is Nothing.
            Dim gC = TryCast(_guts, ICollection)
            Return gC IsNot Nothing AndAlso gC.IsSynchronized
        End Get
    End Property

    Private ReadOnly Property IFSyncRoot As Object Implements ICollection.SyncRoot
        Get
            Dim gC = TryCast(_guts, ICollection)
            Return If(gC Is Nothing, Nothing, gC.SyncRoot)
        End Get
    End Property

    Private Function FIGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    ''' <summary>
    ''' Valid indexes are 0 to _count - 1; with _count = 0 every index fails, which is why Insert
    ''' skips this check when index equals _count.
    ''' </summary>
    Private Sub VerifyIndex(index As Integer, paramName As String)
        If index < 0 Then
            Throw New ArgumentOutOfRangeException(paramName, index,
                                                  "Supplied index is less than 0.")
        End If

        If index >= _count Then
            Throw New ArgumentOutOfRangeException(paramName, index,
                                                  "Supplied index is beyond the end of the collection.")
        End If
    End Sub


    ''' <summary>
    ''' Holds a reference to the caller's list, so changes made to it directly show through this
    ''' view, but they do not update _loIndex or _count.
    ''' </summary>
    Private _guts As System.Collections.Generic.IList(Of T)
    ''' <summary>
    ''' Offset of slice element 0 within _guts; only the constructor sets it.
    ''' </summary>
    Private _loIndex As Integer
    ''' <summary>
    ''' Number of slice items, kept in step by Insert, RemoveAt and Clear.
    ''' </summary>
    Private _count As Integer

    Public Sub New(guts As System.Collections.Generic.IList(Of T), loIndex As Integer, count As Integer)
        ' Example: for a wrapped list of 10 items, loIndex 8 with count 2 is accepted, but count 3
        ' is rejected because 8 + 3 exceeds 10. A count of 0 is allowed and gives an empty slice
        ' positioned at loIndex.
        If loIndex < 0 Then
            Throw New ArgumentOutOfRangeException(
                "Sublist Constructor", loIndex,
                "Lo index supplied must be greater than or equal to 0")
        End If
        If count < 0 Then
            Throw New ArgumentOutOfRangeException(
                "Sublist Constructor", loIndex,
                "Count supplied must be greater than or equal to 0")
        End If
        If loIndex + count > guts.Count Then
            Throw New ArgumentOutOfRangeException(
                "Sublist Constructor", loIndex,
                "Subrange supplied must exist within the range of the wrapped list.")
        End If
        _guts = guts
        _loIndex = loIndex
        _count = count
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
    End Sub
End Class

'
'   Don't really care about comparing trees or tree nodes for equality,
'   even though it should work.
<Serializable()>
Public Class Tree(Of T)
    Inherits TreeNode(Of T)


    ''' <summary>
    ''' Overriding Clone keeps the Tree type in a copy, and because the TreeNode copy constructor
    ''' clones children through Clone, each node in a deep copy keeps its own runtime type.
    ''' </summary>
    Public Overrides Function Clone() As ITreeNode(Of T)
        Return New Tree(Of T)(Me)
    End Function

    Public Sub New()
    End Sub

    Public Sub New(topValue As T)
        ' A tree built from a value has no parent, so it is its own TopNode.
        MyBase.New(topValue, Nothing)
    End Sub

    Public Sub New(copy As Tree(Of T))
        MyBase.New(copy)
    End Sub


End Class


''' <summary>
''' Actually more of a node than a tree. I like the term clone better.
''' </summary>
''' 
<Serializable()>
Public Class TreeNode(Of T)
    Implements ITreeNode(Of T)

    Private _item As T
    ''' <summary>
    ''' Nothing marks a root; the add and remove members below reset this link so that it matches
    ''' the parent's child list.
    ''' </summary>
    Private _parent As ITreeNode(Of T)

    Public Property Value As T Implements ITreeNode(Of T).Value
        Get
            Return _item
        End Get
        Set(value As T)
            _item = value
        End Set
    End Property

    '
    '   Please use this one only locally. Most of the library
    '   client guts of the library should operate against the interface, not
    '   this particular type.
    Public Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode
        Get
            Return _parent
        End Get
        Set(value As ITreeNode(Of T))
            _parent = value
        End Set
    End Property

    Public ReadOnly Property TopNode As ITreeNode(Of T) Implements ITreeNode(Of T).TopNode
        Get
            ' Recurses up the parent links: for root R, child C and grandchild G, G.TopNode calls
            ' C.TopNode, which calls R.TopNode, which returns R. A cycle in the parent links would
            ' recurse without end.
            Return If(ParentNode Is Nothing, Me, ParentNode.TopNode)
        End Get
    End Property

    '
    '   This one we'll share
    Public ReadOnly Property ChildNodes As IReadOnlyList(Of ITreeNode(Of T)) Implements ITreeNode(Of T).ChildNodes
        Get
            ' The live list is returned, so callers see later changes; for a node without children
            ' it is the shared EMPTY_CHILDREN list.
            Return _children
        End Get
    End Property

    '
    '   Need to provide mem efficiency because I expect 
    '   lists of siblings to persist, and this can save a ridiculous 4-8
    '   allocations per child.
    '
    Private Shared ReadOnly EMPTY_CHILDREN As List(Of ITreeNode(Of T)) = New List(Of ITreeNode(Of T))()
    ''' <summary>
    ''' Every node of a given T starts on the same shared empty list; MutableChildren swaps in a
    ''' private list before the first write, so that shared instance is never changed.
    ''' </summary>
    Private _children As List(Of ITreeNode(Of T)) = EMPTY_CHILDREN
    ''' <summary>
    ''' Value matching in Remove(T), IndexOf(T) and Equals(Object) goes through this one shared
    ''' comparer.
    ''' </summary>
    Private Shared ReadOnly VALUE_COMPARER As IEqualityComparer(Of T) = Util.ReferenceEqualityComparer(Of T).INSTANCE

    Public Function AddChild(child As T) As ITreeNode(Of T) Implements ITree(Of T).AddChild
        ' The new node is created already pointing at this node, so no further ParentNode
        ' assignment is needed.
        Dim cdN = New TreeNode(Of T)(child, Me)
        MutableChildren.Add(cdN)
        Return cdN
    End Function

    Public Sub AddChild(child As ITreeNode(Of T)) Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Add, ITreeNode(Of T).AddChild
        ' The node's previous parent is not told; its old list still holds the node unless it was
        ' detached first, for example with RemoveSelf.
        child.ParentNode = Me
        MutableChildren.Add(child)
    End Sub

    Public Overridable Function Clone() As ITreeNode(Of T) Implements ITreeNode(Of T).Clone
        ' Delegates to the copy constructor, which deep-copies the children.
        Return New TreeNode(Of T)(Me)
    End Function

    Public Sub AddChildren(ParamArray children() As T) Implements ITree(Of T).AddChildren
        ' A Nothing array adds nothing; otherwise each value becomes a new child, in argument
        ' order.
        If children IsNot Nothing Then
            For Each c In children
                AddChild(c)
            Next
        End If
    End Sub

    Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of ITreeNode(Of T)).RemoveAt
        ' Removal goes through the child's RemoveSelf, which clears its parent link and asks this
        ' node to RemoveChild it; an index outside the list throws from the list indexer before
        ' anything changes.
        _children(index).RemoveSelf()
    End Sub

    '
    '   Default: Removes first occurrence of value
    Public Function Remove(value As T) As Boolean Implements ITree(Of T).Remove
        ' A node that never had children still points at the shared empty list, so there is
        ' nothing to search and no list gets allocated.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then
            Return False
        Else
            Dim target As ITreeNode(Of T) = Nothing
            Dim tgtIdx = -1
            For n = 0 To _children.Count - 1
                Dim curr = _children(n)
                ' Only the first child whose Value matches is removed, and the scan stops there;
                ' the child's subtree goes with it, and clearing its ParentNode turns it into a
                ' root.
                If VALUE_COMPARER.Equals(curr.Value, value) Then
                    target = curr
                    tgtIdx = n
                    Exit For
                End If
            Next

            If tgtIdx >= 0 Then
                _children.RemoveAt(tgtIdx)
                target.ParentNode = Nothing
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Function RemoveChild(child As ITreeNode(Of T)) As Boolean Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Remove, ITreeNode(Of T).RemoveChild
        ' As in Remove(T), the removed child's ParentNode is cleared so it no longer points here.
        Dim removed = _children.Remove(child)
        If removed Then child.ParentNode = Nothing
        Return removed
    End Function

    Public Function RemoveChildren(ParamArray children() As ITreeNode(Of T)) As Boolean Implements ITree(Of T).RemoveChildren
        Dim allIn = True
        For Each c In children
            ' RemoveChild is evaluated before AndAlso, so every child is tried even after a
            ' failure. For (x, y) with x absent, y is still removed and the result is False.
            allIn = RemoveChild(c) AndAlso allIn
        Next

        Return allIn
    End Function

    '
    '   Just applies remove along the input
    Public Function Remove(ParamArray children() As T) As Boolean
        Dim allIn = True
        For Each c In children
            ' Same evaluation order as RemoveChildren: each value removes at most one matching
            ' child, and the result is True only if every value found one.
            allIn = Remove(c) AndAlso allIn
        Next

        Return allIn
    End Function

    Public Function RemoveSelf() As Boolean Implements ITree(Of T).RemoveSelf
        If _parent Is Nothing Then
            Return False
        Else
            ' The link is cleared before the old parent is asked to drop this node; a root returns
            ' False and changes nothing.
            Dim prev = _parent
            _parent = Nothing
            Return prev IsNot Nothing AndAlso prev.RemoveChild(Me)
        End If
    End Function

    Public Function AddSelf(toPrnt As ITreeNode(Of T)) As Boolean Implements ITree(Of T).AddSelf
        ' _parent is set before AddChild, which sets it again through ParentNode. Passing Nothing
        ' clears the link, adds nowhere and returns False, without taking this node out of an
        ' earlier parent's list.
        _parent = toPrnt
        toPrnt?.AddChild(Me)
        Return toPrnt IsNot Nothing AndAlso _parent Is toPrnt
    End Function


    '
    '   I expect everybody always uses the iterator interface,
    '   so why spend the mem?
    '   The net should manage memory 
    '   pretty well @ this point if you only allocate what you have to.



    '
    '   To Actually implement the interface, lol:
    '   all icollection<nodes> are sibs

    Public Function IndexOf(val As T) As Integer
        ' Matches child values with VALUE_COMPARER and returns the first position, or -1; this
        ' overload takes a value, while IndexOf(ITreeNode) compares node instances.
        For n = 0 To _children.Count - 1
            If VALUE_COMPARER.Equals(_children(n).Value, val) Then
                Return n
            End If
        Next
        Return -1
    End Function

    Public Function Contains(item As ITreeNode(Of T)) As Boolean Implements ICollection(Of ITreeNode(Of T)).Contains,
        IReadOnlyCollection(Of ITreeNode(Of T)).Contains,
        System.Collections.Generic.ICollection(Of ITreeNode(Of T)).Contains
        ' Scans the child list by identity, so a child taken out through RemoveChild is no
        ' longer reported.
        Return IndexOf(item) >= 0
    End Function

    Public Function Contains(item As ITreeNode(Of T), comparer As IEqualityComparer(Of ITreeNode(Of T))) As Boolean
        ' Walks the children through this node's enumerator; the comparer is used as given, with
        ' no fallback for Nothing.
        For Each e In Me
            If comparer.Equals(e, item) Then
                Return True
            End If
        Next
        Return False
    End Function

    '
    '   Our list is in a weird state wrt parents.
    Public ReadOnly Property Count As Integer Implements ICollection(Of ITreeNode(Of T)).Count,
        IReadOnlyCollection(Of ITreeNode(Of T)).Count
        Get
            ' Counts direct children only, not the whole subtree.
            Return _children.Count
        End Get
    End Property

    Public Sub Clear() Implements ICollection(Of ITreeNode(Of T)).Clear
        While _children.Count > 0
            ' Works from the last child back: each child's subtree is cleared first, then
            ' RemoveSelf takes the child out of _children, so the loop ends when the list is empty
            ' and each removed node is left without a parent.
            Dim e = _children.Last
            e.Clear()
            e.RemoveSelf()
        End While
        _children.Clear()
    End Sub

    '
    '   Just use the parent's iterator, lol. Could be problematic if you start
    '   monkeying around with parents and siblings while iterating them but
    '   hopefully you're not that crazy.
    '
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ITreeNode(Of T)) Implements IEnumerable(Of ITreeNode(Of T)).GetEnumerator
        ' This is List's own enumerator, which throws InvalidOperationException if children are
        ' added or removed while it is in use.
        Return _children.GetEnumerator()
    End Function

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of ITreeNode(Of T)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub CopyTo(array() As ITreeNode(Of T), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of ITreeNode(Of T)).CopyTo,
        IReadOnlyCollection(Of ITreeNode(Of T)).CopyTo

        ' Copies the direct children only; the node instances are shared, not cloned.
        _children.CopyTo(array, arrayIndex)
    End Sub

    Public Function IndexOf(item As ITreeNode(Of T)) As Integer Implements IList(Of ITreeNode(Of T)).IndexOf,
        IReadOnlyList(Of ITreeNode(Of T)).IndexOf,
        System.Collections.Generic.IList(Of ITreeNode(Of T)).IndexOf
        For n = 0 To _children.Count - 1
            ' Uses Is, so only the same node instance matches, even if another child is equal by
            ' value.
            If item Is _children(n) Then
                Return n
            End If
        Next
        Return -1
    End Function

    '
    '   This is slow. Why would one ever want to classify equality of parent
    '   or ordering siblings within a tree? It makes no sense or justification. 
    '   This method would enum the children twice, plus the comparisons. 
    '   It only exists for API conformity.
    '
    Public Function IndexOf(item As ITreeNode(Of T), comparer As IEqualityComparer(Of ITreeNode(Of T))) As Integer
        Return _children.IndexOf(item, comparer)
    End Function

    Default Public Property Item(index As Integer) As ITreeNode(Of T) Implements IList(Of ITreeNode(Of T)).Item
        Get
            Return _children(index)
        End Get

        ''
        ''    Is this correct? I dunno!
        Set(value As ITreeNode(Of T))
            ' The outgoing child is detached before being replaced, and an out-of-range index
            ' throws here before anything changes; the incoming node's previous parent is not
            ' updated.
            _children(index).ParentNode = Nothing
            _children(index) = value
            value.ParentNode = Me
        End Set
    End Property

    Public Sub Insert(index As Integer, item As ITreeNode(Of T)) Implements System.Collections.Generic.IList(Of ITreeNode(Of T)).Insert, ITreeNode(Of T).Insert
        ' MutableChildren first makes sure this node has a private list; index may equal Count to
        ' append.
        MutableChildren.Insert(index, item)
        item.ParentNode = Me
    End Sub

    Public Function Insert(index As Integer, child As T) As ITreeNode(Of T)
        ' The node is created already parented here, and the node overload then sets the same
        ' parent again.
        Dim cdN = New TreeNode(Of T)(child, Me)
        Insert(index, cdN)
        Return cdN
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Anything that is not an ITreeNode(Of T) becomes Nothing after TryCast and compares
        ' unequal. Parents are not compared, so equal subtrees in different places are Equal.
        Return Equals(TryCast(obj, ITreeNode(Of T)), VALUE_COMPARER)
    End Function

    '
    '   Order sensitive, so child order/index matters.
    '   I'd think this's what you'd want for most usages
    '   of a generic tree. If you want a non-order-sensitive  
    '   equality comp, we can try something else out.
    Public Overridable Function Equals(obj As ITreeNode(Of T), valueComp As IEqualityComparer(Of T)) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        ' Values are compared first, then children pair by pair in order, each pair going through
        ' the child's own Equals with the same comparer. Example: children [1, 2] against [2, 1]
        ' differ at the first pair, so the result is False.
        Return valueComp.Equals(obj.Value, _item) AndAlso
                ChildListEquality(_children, obj.ChildNodes, valueComp)
    End Function


    Private Function FIGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    ''
    '' Allows us to just handle 1 type of internal rep for all children
    '' lists, regardless of wth was initially done
    Private Function MutableChildren() As List(Of ITreeNode(Of T))
        ' Allocates a private list with capacity 4 on the first write, so nodes that never get
        ' children cost no list of their own.
        If _children Is Nothing OrElse _children Is EMPTY_CHILDREN Then
            _children = New List(Of ITreeNode(Of T))(4)
        End If

        Return _children
    End Function

    Private ReadOnly Property IFItem(index As Integer) As ITreeNode(Of T) Implements IReadOnlyList(Of ITreeNode(Of T)).Item
        Get
            Return Me(index)
        End Get
    End Property

    Private Shared Function ChildListEquality(d1 As IEnumerable(Of ITreeNode(Of T)),
                                              d2 As IEnumerable(Of ITreeNode(Of T)),
                                              Optional valueComp As IEqualityComparer(Of T) = Nothing) As Boolean
        If (d1 Is d2) Then
            Return True
        End If

        If d1 Is Nothing Then
            If d2 Is Nothing Then
                Return True
            Else
                Return False
            End If
        End If
        If d2 Is Nothing Then
            Return False
        End If

        ' Sequences of different lengths are unequal, and two empty ones are equal, before any
        ' element is compared.
        If d1.Count <> d2.Count Then
            Return False
        End If
        If d1.Count = 0 Then
            Return True
        End If

        '
        '   Quick optimization
        Dim e1 = d1.GetEnumerator()
        ' e1 is advanced once before the loop and once after each match, so it always sits at the
        ' same position as e in d2; equal counts keep it from running past the end.
        e1.MoveNext()

        If valueComp Is Nothing Then
            ' Nothing falls back to the default comparer for T.
            valueComp = EqualityComparer(Of T).Default
        End If
        For Each e In d2
            If Not e.Equals(e1.Current, valueComp) Then
                Return False
            End If
            e1.MoveNext()
        Next

        Return True
    End Function

    Public Sub New()
    End Sub

    Public Sub New(value As T, parent As ITreeNode(Of T))
        _item = value
        ' The parent is stored as given, and this node is not added to the parent's children here,
        ' which is why AddChild and Insert add it themselves.
        _parent = parent
    End Sub

    '
    '   CREATE DEEP COPY
    Public Sub New(copy As TreeNode(Of T))
        _item = copy._item
        ' The copy keeps the source's parent reference but is not placed among that parent's
        ' children, so its TopNode is the source's root.
        _parent = copy._parent
        If copy._children Is Nothing OrElse copy._children Is EMPTY_CHILDREN Then
            ' A childless source leaves the copy on the shared empty list too, so copying a leaf
            ' allocates no list.
            _children = EMPTY_CHILDREN
            Exit Sub
        End If

        _children = New List(Of ITreeNode(Of T))(copy._children.Count)
        For Each child In copy._children
            ' Each child is copied through its overridable Clone, so the copy is deep and Tree
            ' nodes stay Tree nodes. The list is presized to the source's count. Each copied
            ' child points at this copy as its parent.
            Dim childCopy = child.Clone
            childCopy.ParentNode = Me
            _children.Add(childCopy)
        Next
    End Sub
End Class

''' <summary>
''' Enumerator over TreeNode(Of T) values that reports _currNode as Current through both the generic
''' and the non-generic interface.
''' </summary>
Friend Class TreeNodeEnumerator(Of T)
    Implements IEnumerator(Of TreeNode(Of T))

    Private _currNode As TreeNode(Of T)

    Public Sub New()
    End Sub

    Public ReadOnly Property Current As TreeNode(Of T) Implements IEnumerator(Of TreeNode(Of T)).Current
        Get
            Return _currNode
        End Get
    End Property

    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext

    End Function

    Public Sub Reset() Implements IEnumerator.Reset

    End Sub

    ''' <summary>
    ''' Follows the standard Dispose pattern, routing through Dispose(Boolean) and suppressing
    ''' finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)

    End Sub

End Class
