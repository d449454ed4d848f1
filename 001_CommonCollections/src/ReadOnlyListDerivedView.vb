''' <summary>
''' This class provides a wrapper around lists of one given base type which exposes them as lists
''' of a given derived type.  Because the elemnets of these collections are not variant
''' (due to their read-write nature) the base list can not be properly and safely accessed in
''' the derived manner, so this wrapper simply performs cast.
''' </summary>
<Serializable()>
Public Class ReadOnlyListDerivedView(Of BaseT, DerivedT As BaseT)
	Inherits ReadOnlyCollectionDerivedView(Of BaseT, DerivedT)
	Implements IReadOnlyList(Of DerivedT)


	Sub New(wrapped As IReadOnlyList(Of BaseT))
		MyBase.new(wrapped)
		' The same list is kept here typed as a list for index access. The base holds it as a
		' collection.
		_guts = wrapped
	End Sub

	Private ReadOnly _guts As IReadOnlyList(Of BaseT)

	Public Shadows Function IndexOf(item As DerivedT) As Integer Implements IReadOnlyList(Of DerivedT).IndexOf
		' Searches with the item as BaseT, using the wrapped list's own equality.
		Return _guts.IndexOf(item)
	End Function

	Public Shadows Function IndexOf(item As DerivedT, comparer As IEqualityComparer(Of DerivedT)) As Integer Implements IReadOnlyList(Of DerivedT).IndexOf

		For i As Integer = 0 To _guts.Count - 1
			' Each element is cast through Item before comparing, so an element that is not a
			' DerivedT throws instead of being skipped.
			If comparer.Equals(Me.Item(i), item) Then Return i
		Next

		Return -1
	End Function

	Public Shadows ReadOnly Property Item(index As Integer) As DerivedT Implements IReadOnlyList(Of DerivedT).Item
		Get
			' Throws InvalidCastException if the element is not a DerivedT.
			Return CType(_guts.Item(index), DerivedT)
		End Get
	End Property


End Class
