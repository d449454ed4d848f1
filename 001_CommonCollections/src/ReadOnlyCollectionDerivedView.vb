''' <summary>
''' Exposes a read-only collection of a base type as a collection of a derived type, casting
''' elements as they are read, so every element must really be of the derived type. Count and
''' single-argument Contains go straight to the wrapped collection.
''' </summary>
Public Class ReadOnlyCollectionDerivedView(Of BaseT, DerivedT As BaseT)
	Inherits EnumerableDerivedView(Of BaseT, DerivedT)
	Implements IReadOnlyCollection(Of DerivedT)

	Sub New(toWrap As IReadOnlyCollection(Of BaseT))
		MyBase.New(toWrap)
		_guts = toWrap
	End Sub

	Private _guts As IReadOnlyCollection(Of BaseT)


#Region "IReadOnlyCollection Logic"

	Public Shadows Function Contains(item As DerivedT) As Boolean Implements IReadOnlyCollection(Of DerivedT).Contains
		Return _guts.Contains(item)
	End Function

	Public Shadows Function Contains(item As DerivedT, comparer As IEqualityComparer(Of DerivedT)) As Boolean Implements IReadOnlyCollection(Of DerivedT).Contains

		' Enumerating this view yields elements already cast, which the caller's comparer then
		' tests.
		For Each i In Me
			If comparer.Equals(i, item) Then Return True
		Next

		Return False
	End Function

	Public Shadows Sub CopyTo(array() As DerivedT, arrayIndex As Integer) Implements IReadOnlyCollection(Of DerivedT).CopyTo
		' Writes one slot per wrapped element from arrayIndex on, so the array needs room for
		' Count elements there.
		For Each i In _guts
			array(arrayIndex) = CType(i, DerivedT)
			arrayIndex += 1
		Next
	End Sub

	Public Shadows ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of DerivedT).Count
		Get
			Return _guts.Count
		End Get
	End Property

#End Region

End Class
