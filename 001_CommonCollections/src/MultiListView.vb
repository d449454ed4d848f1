' Presents several read-only lists end to end as one read-only list, turning a position in the
' combined sequence into a sublist and an offset within it. Positional lookup and search walk the
' sublists in their enumeration order, adding up the counts of the sublists already passed, so
' results stay consistent only while that order and those counts do not change between calls.
' Count is taken from the base view.
Option Strict On

Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' Provides a simple viewer for a list of IReadOnlyLists.  (Sort of ) Treated as one read-only
''' list.
''' </summary>
<Serializable()>
Public Class MultiListView(Of T)
	Inherits MultiCollectionView(Of T)
	Implements IReadOnlyList(Of T)


    ''' <summary>Constructors</summary>
    Sub New(colOfLists As IEnumerable(Of IReadOnlyList(Of T)))
        ' The enumerable of lists is wrapped so the base sees it as an enumerable of collections,
        ' while the same enumerable is kept here for the list-specific members.
        MyBase.New(New EnumerableBaseView(Of IReadOnlyList(Of T), IReadOnlyCollection(Of T))(colOfLists))
        _colOfLists = colOfLists
    End Sub


    Sub New(ParamArray colOfLists As IReadOnlyList(Of T)())
        MyBase.New(colOfLists)
        _colOfLists = colOfLists
    End Sub

    Private _colOfLists As IEnumerable(Of IReadOnlyList(Of T))

	Protected Shadows ReadOnly Property Sublists As IEnumerable(Of IReadOnlyList(Of T))
		Get
			Return _colOfLists
		End Get
	End Property

	''' <summary>Implements IReadOnlyList</summary>
	Public Function IndexOf(item As T) As Integer Implements IReadOnlyList(Of T).IndexOf
		Return IndexOf(item, EqualityComparer(Of T).Default)
	End Function

	''' <summary>
	''' A hit returns its index within its sublist plus the counts of all earlier sublists; e.g.
	''' sublists of 3 and 4 items with the match at index 1 of the second give 3 + 1 = 4. Returns -1
	''' when no sublist holds the item, including when there are no sublists.
	''' </summary>
	Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf
		Dim runningIdx As Integer = 0

		For Each colAsList In _colOfLists
			Dim idx = colAsList.IndexOf(item, comparer)
			If idx >= 0 Then Return runningIdx + idx
			runningIdx += colAsList.Count
		Next

		Return -1
	End Function

	Public ReadOnly Property Item(index As Integer) As T Implements IReadOnlyList(Of T).Item
		Get
			Dim cumulativeCount As Integer = 0

			' Each sublist that ends at or before index is skipped; e.g. with sublists of 3 and 4
			' items, index 5 skips the first (0 + 3 <= 5) and reads element 2 of the second. A
			' negative index fails the first test, so it goes unchanged to the first sublist's
			' indexer.
			For Each coll In _colOfLists
				If cumulativeCount + coll.Count <= index Then
					cumulativeCount += coll.Count
				Else
					Return coll(index - cumulativeCount)
				End If
			Next

			' Reached only when index is at least the total count; the message walks the sublists
			' again to get Count.
			Throw New IndexOutOfRangeException("Index " & index & " is beyond the full length of all represented lists in the multi-list view (" & Count & ").")
		End Get
	End Property

End Class
