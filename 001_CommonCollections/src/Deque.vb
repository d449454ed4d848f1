' A double-ended queue stored as a circular buffer: _guts holds the slots, _head is the slot of
' logical index 0 and _size is the element count, so index i sits at slot (_head + i) Mod length.
' Pushes and pops at either end adjust _head or the implied tail in O(1), while Insert and
' RemoveAt in the middle shift elements. Growing doubles the array and re-packs it from slot 0. A
' clear routine chosen once per element type wipes vacated storage.
Imports System.Collections.Generic

Imports Common.Util.UtilFuncs

<Serializable>
Public Class Deque(Of T)
	Implements IList(Of T)
	Implements IReadOnlyDeque(Of T)

#Region "Fields"

	''' <summary>
	''' Chosen in the shared constructor: Array.Clear for reference and interface types, a no-op
	''' otherwise.
	''' </summary>
	Private Shared ReadOnly CLEAR_FUNC As NArySub(Of T(), Integer, Integer) = Nothing

	Private _guts As T()
	Private _head As Integer
	Private _size As Integer

#End Region 'Fields

#Region "Methods"

	Public Overloads Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, System.Collections.Generic.ICollection(Of T).Contains
		Return Me.Contains(item, Nothing)
	End Function 'Contains

	Public Overloads Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
		Return Me.IndexOf(item, comparer) <> -1
	End Function 'Contains

	Public Overloads Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf
		Return Me.IndexOf(item, Nothing)
	End Function 'IndexOf

	''' <summary>
	''' A Nothing comparer falls back to EqualityComparer(Of T).Default. The scan goes through the
	''' indexer, so each index is bounds-checked and mapped into the ring.
	''' </summary>
	Public Overloads Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf
		If (comparer Is Nothing) Then comparer = EqualityComparer(Of T).Default
		For i As Integer = 0 To Me.Count - 1
			If comparer.Equals(Me(i), item) Then Return i
		Next
		Return -1
	End Function 'IndexOf

	Public Sub Reserve(cap As Integer)
		If (_guts.Length < cap) Then Me.Capacity = cap
	End Sub 'Reserve

	''' <summary>
	''' Copies front to back through the enumerator, so a wrapped ring comes out in logical order.
	''' </summary>
	Public Sub CopyTo(ary() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo, System.Collections.Generic.ICollection(Of T).CopyTo
		For Each el As T In Me
			ary(arrayIndex) = el
			arrayIndex += 1
		Next
	End Sub 'CopyTo

	Public Sub Add(item As T) Implements System.Collections.Generic.ICollection(Of T).Add
		Me.Insert(_size, item)
	End Sub 'Add

	''' <summary>
	''' Resets the indices, then wipes every slot (nothing happens for value types); the capacity
	''' stays as it was.
	''' </summary>
	Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
		_head = 0
		_size = 0
		CLEAR_FUNC(_guts, 0, _guts.Length)
	End Sub 'Clear

	Public Function Remove(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
		Dim index As Integer = Me.IndexOf(item)
		If (index = -1) Then
			Return False
		Else
			Me.RemoveAt(index)
			Return True
		End If
	End Function 'Remove

	Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
		Return New Enumerator(Me)
	End Function 'GetEnumerator

	Public Sub Insert(index As Integer, item As T) Implements System.Collections.Generic.IList(Of T).Insert
		' Growth comes before the slot is computed, because growing re-packs the buffer and resets
		' _head.
		If (_size >= _guts.Length) Then Me.Grow()
		Dim gutIndex As Integer = Me.ToGutIndex(Me.CheckedIndex(index, True))
		Dim tail As Integer = Me.Tail
		' An empty deque always lands here, since index 0 equals _size 0, so the next branch never
		' sees Tail's -1.
		If (index = 0) Then
			_head = Me.DecrementIndex(_head)
			_guts(_head) = item
		ElseIf (index = _size) Then
			_guts(Me.IncrementIndex(tail)) = item
		Else
			' Shifts the back part one slot toward the tail, starting from the new last position
			' and moving down so nothing is overwritten before it moves. For example, inserting x
			' at 1 in [a,b,c] moves c to index 3, then b to 2, then writes x.
			For i As Integer = _size To index + 1 Step -1
				_guts(Me.ToGutIndex(i)) = _guts(Me.ToGutIndex(i - 1))
			Next
			_guts(gutIndex) = item
		End If
		_size += 1
	End Sub 'Insert

	Public Sub PushFront(item As T)
		If (_size >= _guts.Length) Then Me.Grow()
		' With no elements, front and back are the same slot, so PushBack is reused.
		If (_size = 0) Then
			Me.PushBack(item)
		Else
			_head = Me.DecrementIndex(_head)
			_guts(_head) = item
			_size += 1
		End If
	End Sub 'PushFront

	Public Sub PushBack(item As T)
		If (_size >= _guts.Length) Then Me.Grow()
		_guts(Me.ToGutIndex(_size)) = item
		_size += 1
	End Sub 'PushBack

	Public Function PopFront() As T
		If (_size = 0) Then
			Throw New InvalidOperationException("Cannot pop front from an empty deque.")
		Else
			Dim retVal As T = _guts(_head)
			' Vacated slots are reset so the array does not keep removed items alive.
			_guts(_head) = Nothing
			_head = Me.IncrementIndex(_head)
			_size -= 1
			Return retVal
		End If
	End Function 'PopFront

	Public Function PopBack() As T
		If (_size = 0) Then
			Throw New InvalidOperationException("Cannot pop back from an empty deque.")
		Else
			Dim tail As Integer = Me.Tail
			Dim retVal As T = _guts(tail)
			_guts(tail) = Nothing
			_size -= 1
			Return retVal
		End If
	End Function 'PopBack

	Public Function PeekFront() As T Implements IReadOnlyDeque(Of T).PeekFront
		If (_size = 0) Then
			Throw New InvalidOperationException("Cannot peek front in an empty deque.")
		Else
			Return _guts(_head)
		End If
	End Function 'PeekFront

	Public Function PeekBack() As T Implements IReadOnlyDeque(Of T).PeekBack
		If (_size = 0) Then
			Throw New InvalidOperationException("Cannot peek back in an empty deque.")
		Else
			Return _guts(Me.Tail)
		End If
	End Function 'PeekBack

	Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
		Dim gutIndex As Integer = Me.ToGutIndex(Me.CheckedIndex(index))
		Dim tail As Integer = Me.Tail
		' Removing the front only advances _head. Otherwise the slot is compared with the tail
		' slot. Below it, later elements shift down one. Above it (the ring wraps between them),
		' earlier elements from _head shift up one and _head advances. Equal to it, this is the
		' last element and is just cleared.
		If (index = 0) Then
			_guts(_head) = Nothing
			_head = Me.IncrementIndex(_head)
		ElseIf (gutIndex < tail) Then
			' Example: length 8, _head 2, _size 4, index 1 gives slot 3 and tail 5, so slots 4-5
			' move to 3-4 and slot 5 is cleared.
			Array.Copy(_guts, gutIndex + 1, _guts, gutIndex, tail - gutIndex)
			_guts(tail) = Nothing
		ElseIf (gutIndex > tail) Then
			' Example: length 4, _head 2, _size 4 (slots 2,3,0,1, tail 1), removing index 1 at
			' slot 3 copies slot 2 into 3, clears slot 2 and moves _head to 3.
			Array.Copy(_guts, _head, _guts, _head + 1, gutIndex - _head)
			_guts(_head) = Nothing
			_head = Me.IncrementIndex(_head)
		Else
			_guts(tail) = Nothing
		End If
		_size -= 1
	End Sub 'RemoveAt

	Private Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function 'NonGenericGetEnumerator

	''' <summary>
	''' Example: _head 3, length 4 and index 2 give (3 + 2) Mod 4 = 1. A zero-length array would
	''' make Mod divide by zero, so callers grow or bounds-check first.
	''' </summary>
	Private ReadOnly Property ToGutIndex(userIndex As Integer) As Integer
		Get
			Return (_head + userIndex) Mod _guts.Length
		End Get
	End Property 'ToGutIndex

	''' <summary>
	''' allowCount admits _size itself, which Insert needs in order to append; anything out of range
	''' throws ArgumentException.
	''' </summary>
	Private ReadOnly Property CheckedIndex(index As Integer, Optional allowCount As Boolean = False) As Integer
		Get
			If (Not allowCount AndAlso (index >= _size OrElse index < 0)) Then
				Throw New ArgumentException("index must be greater than or equal to 0 and less than the size of the deque.")
			ElseIf (allowCount AndAlso (index > _size OrElse index < 0)) Then
				Throw New ArgumentException("index must be greater than or equal to 0 and less than or equal to the size of the deque.")
			End If
			Return index
		End Get
	End Property 'CheckedIndex

	Private Function IncrementIndex(gutIndex As Integer) As Integer
		Return (gutIndex + 1) Mod _guts.Length
	End Function 'IncrementIndex

	Private Function DecrementIndex(gutIndex As Integer) As Integer
		' Adds the length before subtracting so slot 0 wraps to the last slot: with length 4, slot
		' 0 gives 3.
		Return (gutIndex + _guts.Length - 1) Mod _guts.Length
	End Function 'DecrementIndex

	Private ReadOnly Property Tail As Integer
		Get
			' -1 marks an empty deque.
			If (_size = 0) Then
				Return -1
			Else
				Return (_head + _size - 1) Mod _guts.Length
			End If
		End Get
	End Property 'Tail

	Private Function Grow() As Integer
		' Capacity runs 0, 1, 2, 4, 8 and so on.
		If (_guts.Length = 0) Then
			Me.Capacity = 1
		Else
			Me.Capacity *= 2
		End If
	End Function 'Grow

	Private Shared Sub ClearValueArray(ar() As T, Optional index As Integer = 0, Optional length As Integer = 2147483647)
		'array is of value type, no need to perform reference clearing
	End Sub 'ClearValueArray

	Private Shared Sub ClearReferenceArray(ar() As T, Optional index As Integer = 0, Optional length As Integer = 2147483647)
		' Integer.MaxValue is the default meaning the whole array, and is replaced by the array's
		' real length.
		If (length = 2147483647) Then length = ar.Length
		Array.Clear(ar, index, length)
	End Sub 'ClearReferenceArray

#End Region 'Methods

#Region "Properties"

	Public Property Capacity As Integer
		Get
			Return _guts.Length
		End Get
		Set(value As Integer)
			' Re-packs the elements in logical order from slot 0, so the ring unwraps and _head
			' becomes 0. For example, length 4, _head 3 and _size 3 copy slots 3, 0, 1 into 0, 1,
			' 2. A smaller value keeps only the front elements and shrinks _size.
			If (value = _guts.Length) Then Return
			Dim temp(value - 1) As T
			For i As Integer = 0 To Math.Min(_size - 1, value - 1)
				temp(i) = _guts(Me.ToGutIndex(i))
			Next
			_head = 0
			CLEAR_FUNC(_guts, 0, _guts.Length)
			_guts = temp
			_size = Math.Min(_size, _guts.Length)
		End Set
	End Property 'Capacity

	Default Public Property Item(index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item, IReadOnlyList(Of T).Item, IList(Of T).Item
		Get
			Return _guts(Me.ToGutIndex(Me.CheckedIndex(index)))
		End Get
		Set(value As T)
			_guts(Me.ToGutIndex(Me.CheckedIndex(index))) = value
		End Set
	End Property 'Item

	Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of T).Count, IReadOnlyCollection(Of T).Count, ICollection(Of T).Count
		Get
			Return _size
		End Get
	End Property 'Count

	Private ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
		Get
			Return False
		End Get
	End Property 'IsReadOnly

#End Region 'Properties

#Region "Constructors"

	Shared Sub New()
		Dim ty As Type = GetType(T)
		' Classes and interfaces hold references, so only those get a real clear; every other T
		' uses the no-op.
		Deque(Of T).CLEAR_FUNC = If(ty.IsClass OrElse ty.IsInterface, New NArySub(Of T(), Integer, Integer)(AddressOf Deque(Of T).ClearReferenceArray), New NArySub(Of T(), Integer, Integer)(AddressOf Deque(Of T).ClearValueArray))
	End Sub 'New

	Public Sub New()
		Me.New(0)
	End Sub 'New

	Public Sub New(initCap As Integer)
		If (initCap < 0) Then Throw New ArgumentException("Capacity argument for a Deque must be >= 0.")
		_head = 0
		_size = 0
		ReDim _guts(initCap - 1)
	End Sub 'New(initCap as Integer)

	''' <summary>
	''' Copies in the source's enumeration order into an array exactly as long as the count, so the
	''' next push grows it.
	''' </summary>
	Public Sub New(copy As IReadOnlyCollection(Of T))
		_head = 0
		_size = copy.Count
		ReDim _guts(copy.Count - 1)
		Dim i As Integer = 0
		For Each el As T In copy
			_guts(i) = el
			i += 1
		Next
	End Sub 'New(IReadOnlyCollection(Of T))

	Public Sub New(copy As System.Collections.Generic.ICollection(Of T))
		_head = 0
		_size = copy.Count
		ReDim _guts(copy.Count - 1)
		Dim i As Integer = 0
		For Each el As T In copy
			_guts(i) = el
			i += 1
		Next
	End Sub 'New(ICollection(Of T))

#End Region 'Constructors

#Region "Private Classes"

	''' <summary>
	''' Reads through the deque's indexer at each step, so changes made during enumeration are seen
	''' rather than detected. Current outside 0..Count-1 throws ArgumentException.
	''' </summary>
	Private Class Enumerator
		Implements IEnumerator(Of T)

#Region "Fields"

		Private _curr As Integer
		Private ReadOnly _myDeque As Deque(Of T)
		Private _disposedValue As Boolean

#End Region 'Fields

#Region "Methods"

		Private ReadOnly Property NonGenericCurrent As Object Implements System.Collections.IEnumerator.Current
			Get
				Return _myDeque(_curr)
			End Get
		End Property 'NonGenericCurrent

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			_curr += 1
			Return _curr < _myDeque.Count
		End Function 'MoveNext

		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			_curr = -1
		End Sub 'Reset

		Protected Overridable Sub Dispose(disposing As Boolean)
			If (Not _disposedValue) Then

			End If
			_disposedValue = True
		End Sub 'Dispose

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub 'Dispose

#End Region 'Methods

#Region "Properties"

		Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
			Get
				Return _myDeque(_curr)
			End Get
		End Property 'Current

#End Region 'Properties

#Region "Constructors"

		Public Sub New(d As Deque(Of T))
			_curr = -1
			_disposedValue = False
			_myDeque = d
		End Sub 'New

#End Region 'Constructors

	End Class 'Enumerator

#End Region 'Private Classes

End Class 'Deque(Of T)
