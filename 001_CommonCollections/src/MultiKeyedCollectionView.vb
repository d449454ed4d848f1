Option Strict On

Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' Provides a simple viewer for a list of IReadOnlyKeyedCollections.  (Sort of ) Treated as one read-only
''' keyed collection.
''' </summary>
<Serializable()>
Public Class MultiKeyedCollectionView(Of KeyT, T)
	Implements IReadOnlyKeyedCollection(Of KeyT, T)
	Implements System.Collections.IEnumerable


	
	''' <summary>Constructors)</summary>

	Sub New(colOfCols As IEnumerable(Of IReadOnlyKeyedCollection(Of KeyT, T)))
		' The sequence is stored as given, so the view reflects later changes to the source
		' subcollections.
		_colOfCols = colOfCols
	End Sub

	Sub New(ParamArray colOfCols As IReadOnlyKeyedCollection(Of KeyT, T)())
		_colOfCols = colOfCols
	End Sub


	Private _colOfCols As IEnumerable(Of IReadOnlyKeyedCollection(Of KeyT, T))

	Protected ReadOnly Property Subcollections As IEnumerable(Of IReadOnlyKeyedCollection(Of KeyT, T))
		Get
			Return _colOfCols
		End Get
	End Property

	''' <summary>Implements IReadOnlyCollection(Of T)</summary>
	Public Function Contains(item As T) As Boolean Implements IReadOnlyCollection(Of T).Contains
		Return Contains(item, EqualityComparer(Of T).Default)
	End Function

	Public Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains

		For Each col In _colOfCols
			If col.Contains(item, comparer) Then Return True
		Next

		Return False
	End Function

	Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo

		' Each subcollection copies at a running offset. For counts 3 and 2 from index 0, the
		' second starts at 3. The array must have room for the full Count.
		For Each col As IReadOnlyCollection(Of T) In _colOfCols
			col.CopyTo(array, arrayIndex)
			arrayIndex += col.Count
		Next col

	End Sub

	''' <summary>The number of items in this view.</summary>
	Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
		Get
			' Recomputed on every call by summing all subcollections, so it costs one pass over
			' them.
			Dim ct = 0

			For Each col As IReadOnlyCollection(Of T) In _colOfCols
				ct += col.Count
			Next col
			Return ct
		End Get
	End Property

	''' <returns>An enumerator that iterates through the collection.</returns>
	Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
		' Enumeration walks the subcollections in sequence order, so items come out in the same
		' order as the combined indexes.
		Return New MultiCollectionEnumerator(Of T, IReadOnlyCollection(Of T))(_colOfCols)
	End Function

	''' <summary>Implements IReadOnlyKeyedCollection</summary>

	Public Function IndexOf(item As T) As Integer Implements IReadOnlyList(Of T).IndexOf
		Return IndexOf(item, EqualityComparer(Of T).Default)
	End Function

	Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf
		Dim runningIdx As Integer = 0

		' The result is the item's position within the first subcollection that holds it, plus the
		' counts of all earlier ones. With counts 3 and 4 and the item at 1 in the second, the
		' result is 4.
		For Each colAsList As IReadOnlyList(Of T) In _colOfCols
			Dim idx = colAsList.IndexOf(item, comparer)
			If idx >= 0 Then Return runningIdx + idx
			runningIdx += colAsList.Count
		Next

		Return -1
	End Function

	Public Function IndexOf(key As KeyT) As Integer Implements IReadOnlyKeyedCollection(Of KeyT, T).IndexOf
		Dim cmp As IEqualityComparer(Of KeyT) = Comparer
		Dim runningIdx As Integer = 0

		' Key positions are combined the same way. A key held by several subcollections reports
		' its earliest position.
		For Each colAsDict In _colOfCols
			Dim idx = colAsDict.IndexOf(key)
			If idx >= 0 Then Return runningIdx + idx
			runningIdx += colAsDict.Count
		Next

		Return -1
	End Function

	Public ReadOnly Property Item(index As Integer) As T Implements IReadOnlyList(Of T).Item
		Get
			' Counts are subtracted in order until the index falls inside one subcollection. With
			' counts 3 and 4, index 5 maps to index 2 of the second.
			Dim cumulativeCount As Integer = 0

			For Each coll As IReadOnlyList(Of T) In _colOfCols
				If cumulativeCount + coll.Count <= index Then
					cumulativeCount += coll.Count
				Else
					Return coll(index - cumulativeCount)
				End If
			Next

			' Reached only when the index is at or past the total count. Count is summed again for
			' the message.
			Throw New IndexOutOfRangeException("Index " & index & " is beyond the full length of all represented lists in the multi-list view (" & Count & ").")
		End Get
	End Property

	''' <summary>All represented dictionaries must use an <c>IEqualityComparer</c> of te same type.</summary>
	Public ReadOnly Property Comparer As IEqualityComparer(Of KeyT) Implements IReadOnlyKeyedCollection(Of KeyT, T).Comparer
		Get
			' An empty view has no comparer. Otherwise only the first subcollection's comparer is
			' reported.
			If _colOfCols.Count = 0 Then Return Nothing
			Return _colOfCols.First.Comparer ' assumes all have the same
		End Get
	End Property

	Public Function ContainsKey(key As KeyT) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, T).ContainsKey

		For Each d In _colOfCols
			If d.ContainsKey(key) Then Return True
		Next

		Return False
	End Function


	''' <remarks>Use case does not allow to reference a "first" item but something which "contains" a key.
	''' So all collections are checked, but the first instance is returned</remarks>
	Public Function TryGetItem(key As KeyT, ByRef item As T) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, T).TryGetItem

		' The first subcollection holding the key wins, so later items with the same key are
		' hidden.
		For Each d In _colOfCols
			If d.TryGetItem(key, item) Then Return True
		Next

		' Reset so a failed lookup always returns the default, whatever the subcollections wrote
		' to it.
		item = Nothing
		Return False

	End Function

	''' <remarks>Use case does not allow to reference a "first" item but something which "contains" a key. So all collections are checked, but the first instance is returned</remarks>
	Public ReadOnly Property Item(key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).Item
		Get
			Dim found As T = Nothing

			' Shares TryGetItem so both lookups find the same item.
			If TryGetItem(key, found) Then Return found

			Throw New KeyNotFoundException("An item with key """ & key.ToString & """ was not found in any of the represented collections of this multi-keyed collection view.")
		End Get
	End Property

	''' <summary>Same lookup as the key indexer, by name.</summary>
	Public ReadOnly Property ItemByKey(key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByKey
		Get
			Return Item(key)
		End Get
	End Property

	''' <summary>Same lookup as the positional indexer, by name.</summary>
	Public ReadOnly Property ItemByIndex(index As Integer) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByIndex
		Get
			Return Item(index)
		End Get
	End Property

	Public Function GetKeyForItem(item As T) As KeyT Implements IReadOnlyKeyedCollection(Of KeyT, T).GetKeyForItem

		' Only the first subcollection is asked, because the loop returns on its first pass. An
		' empty view returns the default key.
		For Each ikd In _colOfCols
			Return ikd.GetKeyForItem(item)
		Next

		Return Nothing

	End Function

	''' <summary>Implements IEnumerable</summary>
	Private Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		' Delegates so generic and non-generic enumeration yield the same sequence.
		Return GetEnumerator()
	End Function

	
End Class
