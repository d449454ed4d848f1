' Stores a double-ended queue in a circular array: _head is the slot of the first item, _size the
' item count, and logical index i lives in slot (_head + i) Mod the array length. Work at either
' end touches one slot, while Insert and RemoveAt in the middle shift neighbouring slots with
' Array.Copy. Each adding path grows the array before computing slots, because growing repacks
' items from slot 0 and resets _head. Vacated slots are overwritten with Nothing.
Imports System
Imports System.Collections
Imports System.Linq
Imports System.Collections.Generic

Imports Common.Util
Imports Common.Util.UtilFuncs

<Serializable>
Public Class Deque(Of T)
  Implements IList(Of T)
  Implements IReadOnlyDeque(Of T)

  Public Sub New()
    Me.New(0)
  End Sub

  Public Sub New(initCap As Integer)
    ' Zero is allowed: New T(-1) {} makes an empty array, and the first push grows it to one slot.
    If (initCap < 0) Then Throw New ArgumentException("Capacity argument for a Deque must be >= 0.")
    _head = 0
    _size = 0
    _guts = New T(initCap - 1) {}
  End Sub

  '//copy constructors
  Public Sub New(copy As IReadOnlyCollection(Of T))
    ' The copy is packed from slot 0 with capacity exactly equal to its count, so the next push
    ' forces a doubling.
    _head = 0
    _size = copy.Count
    _guts = New T(copy.Count - 1) {}
    Dim idx As Integer = 0
    For Each item As T In copy
      _guts(idx) = item
      idx += 1
    Next item
  End Sub

  Public Sub New(copy As ICollection(Of T))
    _head = 0
    _size = copy.Count
    _guts = New T(copy.Count - 1) {}
    Dim idx As Integer = 0
    For Each item As T In copy
      _guts(idx) = item
      idx += 1
    Next item
  End Sub

#Region "Contains, IndexOf"
  Public Overloads Function Contains(item As T) As Boolean Implements IList(Of T).Contains, IReadOnlyList(Of T).Contains, System.Collections.Generic.ICollection(Of T).Contains
    Return Contains(item, Nothing)
  End Function

  Public Overloads Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyDeque(Of T).Contains
    Return (Not (IndexOf(item, comparer) = -1))
  End Function

  Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
    Get
      Return _size
    End Get
  End Property

  Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf
    Return IndexOf(item, Nothing)
  End Function

  Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer Implements IReadOnlyDeque(Of T).IndexOf
    ' Nothing falls back to the default comparer for T. The scan walks logical order through the
    ' indexer, so the result is a position from the front, not an array slot.
    If (comparer Is Nothing) Then comparer = EqualityComparer(Of T).Default
    For i As Integer = 0 To Count - 1
      If (comparer.Equals(Me(i), item)) Then Return i
    Next i
    Return -1
  End Function
#End Region

  Public Property Capacity As Integer
    Get
      Return _guts.Length
    End Get
    Set
      ' Items are copied in logical order into slots 0 onward, unwinding any wrap, which is why
      ' _head resets to 0. ToGutIndex still reads the old array here because _guts is swapped only
      ' afterwards. Shrinking below the count drops items from the back: size 5 set to capacity 3
      ' keeps the first three and sets _size to 3.
      If (Not Value = _guts.Length) Then
        Dim newGuts(Value - 1) As T
        For idx As Integer = 0 To Math.Min((_size - 1), (Value - 1))
          newGuts(idx) = _guts(ToGutIndex(idx))
        Next idx
        _head = 0
        ' The old array is wiped before being dropped, which for reference types removes its item
        ' references; for other types CLEAR_FUNC does nothing.
        CLEAR_FUNC(_guts, 0, _guts.Length)
        _guts = newGuts
        _size = Math.Min(_size, _guts.Length)
      End If
    End Set
  End Property
  Public Sub Reserve(cap As Integer)
    If (_guts.Length < cap) Then Capacity = cap
  End Sub

  Default Public Property Item(index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item, System.Collections.Generic.IReadOnlyList(Of T).Item
    Get
      ' CheckedIndex throws for any index outside 0 to Count - 1, so slots beyond the items are
      ' never exposed.
      Return _guts(ToGutIndex(CheckedIndex(index)))
    End Get
    Set(value As T)
      _guts(ToGutIndex(CheckedIndex(index))) = value
    End Set
  End Property

  Public Overloads Sub CopyTo(array() As T, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
    For Each item As T In Me
      array(arrayIndex) = item
      arrayIndex += 1
    Next item
  End Sub


#Region "Add and Clear"
  Public Sub Add(item As T) Implements ICollection(Of T).Add
    Insert(_size, item)
  End Sub

  Public Sub Clear() Implements ICollection(Of T).Clear
    _head = 0
    _size = 0
    CLEAR_FUNC(_guts, 0, _guts.Length)

  End Sub
#End Region

#Region "Remove"
  Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
    Dim index As Integer = IndexOf(item)
    If index = -1 Then Return False
    RemoveAt(index)
    Return True
  End Function

#End Region

#Region "GetEnumerator"
  Private Class Enumerator
    Implements IEnumerator(Of T)
    Private _myDeque As Deque(Of T)
    Private _curr As Integer = -1
    Public Sub New(d As Deque(Of T))
      MyBase.New()
      _myDeque = d
    End Sub
    Public ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
      Get
        ' Reads through the deque's indexer on each call, so changes made during enumeration are
        ' seen rather than detected, and reading Current before MoveNext, with _curr at -1, throws
        ' from CheckedIndex.
        Return _myDeque(_curr)
      End Get
    End Property
    Private ReadOnly Property _IEnumerator_Current() As Object Implements IEnumerator.Current
      Get
        Return _myDeque(_curr)
      End Get
    End Property
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
      _curr += 1
      Return _curr < _myDeque.Count()
    End Function
    Public Sub Reset() Implements IEnumerator.Reset
      _curr = -1
    End Sub

    '// IDisposible Support 
    Protected Overridable Sub Dispose(disposing As Boolean)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
  End Class

  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return New Enumerator(Me)
  End Function
#End Region

#Region "Insert, RemoveAt"
  Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
    ' Growth must come before the slot is computed, because Capacity repacks items from slot 0 and
    ' changes the length that ToGutIndex uses.
    If (_size >= _guts.Length) Then Grow()
    Dim cIndex As Integer = ToGutIndex(CheckedIndex(index, True))
    Dim tailIndex As Integer = Me.Tail
    '//special cases - inserting at front or back of deque - these are fast (O(1))
    If index = 0 Then  '//inserting at front
      ' A front insert steps _head back one slot with wraparound: with _head 0 and length 4 it
      ' becomes 3.
      _head = DecrementIndex(_head)
      _guts(_head) = item
    ElseIf index = _size Then  '//inserting at back
      _guts(IncrementIndex(tailIndex)) = item
      '//otherwise, re-arrange guts - this is slow (O(N))
    ElseIf cIndex <= tailIndex AndAlso tailIndex < _guts.Length - 1 Then  '//sandwiched between head and tail
      ' The target slot is at or before the tail and the tail is not the last slot, so items from
      ' the target to the tail move up one slot, into space the earlier grow provided.
      System.Array.Copy(_guts, cIndex, _guts, cIndex + 1, tailIndex - cIndex + 1)
      _guts(cIndex) = item
    Else  '//before tail but wrapped
      ' Otherwise the items from the head up to the target slot move down one slot and the head
      ' steps back, opening the slot just before the target.
      System.Array.Copy(_guts, _head, _guts, _head - 1, cIndex - _head)
      _head = DecrementIndex(_head)
      _guts(cIndex - 1) = item
    End If
    _size += 1
  End Sub
#End Region

#Region "Push, Pop, Peek"
  Public Sub PushFront(item As T)
    If (_size >= _guts.Length) Then Grow()
    ' An empty deque pushes at the back, which writes slot _head, so front and back are the same
    ' item.
    If _size = 0 Then PushBack(item) : Return  ' if empty, push at back - makes front == back
    _head = DecrementIndex(_head)
    _guts(_head) = item
    _size += 1
  End Sub

  Public Sub PushBack(item As T)
    If (_size >= _guts.Length) Then Grow()
    ' The slot after the last item is ToGutIndex(_size): with _head 3, _size 2 and length 4 that
    ' is slot 1.
    _guts(ToGutIndex(_size)) = item
    _size += 1
  End Sub

  Public Function PopFront() As T
    If (_size = 0) Then Throw New InvalidOperationException("Cannot pop front from an empty deque.")
    Dim item As T = _guts(_head)
    _guts(_head) = CType(Nothing, T)
    _head = IncrementIndex(_head)
    _size -= 1
    Return item
  End Function

  Public Function PopBack() As T
    If (_size = 0) Then Throw New InvalidOperationException("Cannot pop back from an empty deque.")
    Dim tIndex As Integer = Tail()
    Dim item As T = _guts(tIndex)
    _guts(tIndex) = CType(Nothing, T)
    _size -= 1
    Return item
  End Function

  Public Function PeekFront() As T
    If (_size = 0) Then Throw New InvalidOperationException("Cannot peek front in an empty deque.")
    Return _guts(_head)
  End Function

  Public Function PeekBack() As T
    If (_size = 0) Then Throw New InvalidOperationException("Cannot peek back in an empty deque.")
    Return _guts(Tail)
  End Function
#End Region

#Region "Insert, RemoveAt"
  Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
    Dim cIndex As Integer = ToGutIndex(CheckedIndex(index))
    Dim tailIndex As Integer = Me.Tail
    '//special case - removing the head - this is fast (O(1))
    If index = 0 Then  '//special case - removing head
      _guts(_head) = CType(Nothing, T)
      _head = IncrementIndex(_head)
      '//otherwise, re-arrange guts - this is slow (O(N))
    ElseIf cIndex < tailIndex Then  '//sandwiched between head and tail
      ' The target lies before the tail with no wrap between them, so the later items move down
      ' one slot and the old tail slot is cleared.
      System.Array.Copy(_guts, cIndex + 1, _guts, cIndex, tailIndex - cIndex)
      _guts(tailIndex) = CType(Nothing, T)
    ElseIf cIndex > tailIndex Then  '//before tail but wrapped
      ' The target sits in the upper slots while the tail has wrapped to the low ones, so the
      ' items from the head up to the target move up one slot, the old head slot is cleared and
      ' the head advances.
      System.Array.Copy(_guts, _head, _guts, _head + 1, cIndex - _head)
      _guts(_head) = CType(Nothing, T)
      _head = IncrementIndex(_head)
    Else
      ' The target is the tail itself; clearing its slot and reducing _size is enough.
      _guts(tailIndex) = CType(Nothing, T)
    End If
    _size -= 1
  End Sub
#End Region

  Private Function _IEnumerable_GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function

  Private ReadOnly Property _ICollection_IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
    Get
      Return False  '//always return false here
    End Get
  End Property

#Region "BasicDeque"
  Private ReadOnly Property ToGutIndex(userIndex As Integer) As Integer
    Get
      ' Maps a logical position to an array slot: _head 3, index 1 and length 4 give slot 0. The
      ' array must not be empty here, since Mod by zero throws.
      Return (_head + userIndex) Mod _guts.Length
    End Get
  End Property
  ''' <summary>
  ''' With allowCount True the index may equal Count, the position just after the last item, which
  ''' Insert needs for appending.
  ''' </summary>
  Private ReadOnly Property CheckedIndex(index As Integer, Optional allowCount As Boolean = False) As Integer
    Get
      If Not allowCount Then
        If index >= _size OrElse index < 0 Then Throw New ArgumentException("index must be greater than or equal to 0 and less than the size of the deque.")
      ElseIf index > _size OrElse index < 0 Then
        Throw New ArgumentException("index must be greater than or equal to 0 and less than or equal to the size of the deque.")
      End If
      Return index
    End Get
  End Property

  Private Function IncrementIndex(gutIndex As Integer) As Integer
    Return (gutIndex + 1) Mod _guts.Length
  End Function

  Private Function DecrementIndex(gutIndex As Integer) As Integer
    Return (gutIndex + _guts.Length - 1) Mod _guts.Length
  End Function

  Private ReadOnly Property Tail() As Integer
    Get
      ' An empty deque reports -1 so there is no tail slot; otherwise _head 3, _size 2 and length
      ' 4 give slot 0.
      If _size = 0 Then Return -1
      Return (_head + _size - 1) Mod _guts.Length
    End Get
  End Property

  Private Function Grow() As Integer
    If _guts.Length = 0 Then
      Capacity = 1
    Else
      Capacity = Capacity * 2
    End If
    Grow = Nothing
  End Function

  Private Shared Sub ClearValueArray(ar As T(), Optional index As Integer = 0, Optional length As Integer = Integer.MaxValue)
  End Sub
  Private Shared Sub ClearReferenceArray(ar As T(), Optional index As Integer = 0, Optional length As Integer = Integer.MaxValue)
    If (length = Integer.MaxValue) Then length = ar.Length
    System.Array.Clear(ar, index, length)
  End Sub
  Shared Sub New()
    Dim itemType = GetType(T)
    ' Chosen once per closed generic type: reference and interface item types get a routine that
    ' calls Array.Clear on the range, other types one that does nothing.
    CLEAR_FUNC = If(itemType.IsClass OrElse itemType.IsInterface, New NArySub(Of T(), Integer, Integer)(AddressOf ClearReferenceArray), New NArySub(Of T(), Integer, Integer)(AddressOf ClearValueArray))
  End Sub
#End Region

#Region "Data Members"
  Private Shared ReadOnly CLEAR_FUNC As NArySub(Of T(), Integer, Integer) = Nothing
  Private _size As Integer
  Private _head As Integer
  Private _guts() As T
#End Region

End Class
