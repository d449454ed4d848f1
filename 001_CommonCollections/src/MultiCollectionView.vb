Option Strict On

Imports System.Collections.Generic

''' <summary>
''' Provides a simple viewer for a collection of IReadOnlyCollections, treated as one read-only
''' collection. The subcollections are kept by reference, so the view shows their later changes.
''' </summary>
<Serializable()>
Public Class MultiCollectionView(Of T)
	Implements IReadOnlyCollection(Of T)
	Implements System.Collections.IEnumerable


	''' <summary>Constructors</summary>
	Sub New()
		_colOfCols = New List(Of IReadOnlyCollection(Of T))
	End Sub

	Sub New(colOfCols As IEnumerable(Of IReadOnlyCollection(Of T)))
		_colOfCols = colOfCols
	End Sub

	Sub New(ParamArray colOfCols As IReadOnlyCollection(Of T)())
		_colOfCols = colOfCols
	End Sub


	Private _colOfCols As IEnumerable(Of IReadOnlyCollection(Of T))

	Protected ReadOnly Property Sublists As IEnumerable(Of IReadOnlyCollection(Of T))
		Get
			Return _colOfCols
		End Get
	End Property

	''' <summary>
	''' Appends one more subcollection to the view. A view built over a fixed sequence switches to
	''' its own list of that sequence's subcollections first.
	''' </summary>
	Public Sub Add(col As IReadOnlyCollection(Of T))
		Dim asList As List(Of IReadOnlyCollection(Of T)) = TryCast(_colOfCols, List(Of IReadOnlyCollection(Of T)))
		If asList Is Nothing Then
			asList = New List(Of IReadOnlyCollection(Of T))(_colOfCols)
			_colOfCols = asList
		End If
		asList.Add(col)
	End Sub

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
		' Each subcollection copies at a running offset; the array must have room for Count items.
		For Each col In _colOfCols
			col.CopyTo(array, arrayIndex)
			arrayIndex += col.Count
		Next
	End Sub

	''' <summary>The number of items in this view, summed over the subcollections.</summary>
	Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
		Get
			Dim ct = 0
			For Each col In _colOfCols
				ct += col.Count
			Next
			Return ct
		End Get
	End Property

	''' <returns>An enumerator that walks the subcollections in sequence order.</returns>
	Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
		Return New MultiCollectionEnumerator(Of T, IReadOnlyCollection(Of T))(_colOfCols)
	End Function

	''' <summary>Implements IEnumerable</summary>
	Private Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

End Class


''' <summary>
''' Enumerates the items of a sequence of collections, one collection after another.
''' </summary>
Friend Class MultiCollectionEnumerator(Of T, ColT As IEnumerable(Of T))
	Implements IEnumerator(Of T)

	Private ReadOnly _colOfCols As IEnumerable(Of ColT)
	Private _outer As IEnumerator(Of ColT)
	Private _inner As IEnumerator(Of T)

	Sub New(colOfCols As IEnumerable(Of ColT))
		_colOfCols = colOfCols
		_outer = colOfCols.GetEnumerator()
	End Sub

	Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
		Get
			If _inner Is Nothing Then Throw New InvalidOperationException("The enumerator is not positioned on an item.")
			Return _inner.Current
		End Get
	End Property

	Private ReadOnly Property NonGenericCurrent As Object Implements System.Collections.IEnumerator.Current
		Get
			Return Current
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
		Do
			If _inner IsNot Nothing AndAlso _inner.MoveNext() Then Return True
			If _inner IsNot Nothing Then _inner.Dispose()
			_inner = Nothing
			If Not _outer.MoveNext() Then Return False
			If _outer.Current IsNot Nothing Then _inner = _outer.Current.GetEnumerator()
		Loop
	End Function

	Public Sub Reset() Implements System.Collections.IEnumerator.Reset
		If _inner IsNot Nothing Then _inner.Dispose()
		_inner = Nothing
		_outer.Dispose()
		_outer = _colOfCols.GetEnumerator()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		If _inner IsNot Nothing Then _inner.Dispose()
		_inner = Nothing
		_outer.Dispose()
	End Sub

End Class
