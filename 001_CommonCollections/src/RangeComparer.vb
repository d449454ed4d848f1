''' <summary>
''' Orders ranges by their place on the line, treating two ranges as equal when one lies within the
''' other and flipping the sign for descending order. Ranges that partly overlap cannot be ordered
''' and raise an exception, so it fits only sets of disjoint or nested ranges. The second class
''' exposes the same comparison for a derived range type.
''' </summary>
<Serializable()> _
Public Class RangeComparer(Of T As IComparable(Of T))
	Implements IComparer(Of Common.Util.Range(Of T))
	Implements IDirectionAwareComparer(Of Common.Util.Range(Of T))

	''' <summary>
	''' Shared ascending instance that uses the element type's default comparer.
	''' </summary>
	<NonSerialized()> Public Shared ReadOnly INSTANCE As New RangeComparer(Of T)(sortDir:=ComponentModel.ListSortDirection.Ascending, customComparer:=Nothing)

	Sub New(Optional sortDir As System.ComponentModel.ListSortDirection = Nothing,
			Optional customComparer As IComparer(Of T) = Nothing)

		_sortDir = sortDir

		' Nothing falls back to the element type's default comparer, as the InternalComparer
		' setter also does.
		_comparer = If(customComparer Is Nothing, Comparer(Of T).Default, customComparer)

	End Sub

	Private _sortDir As System.ComponentModel.ListSortDirection
	Private _comparer As IComparer(Of T)

	Public ReadOnly Property Direction As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of Util.Range(Of T)).Direction
		Get
			Return _sortDir
		End Get
	End Property

	Public Property InternalComparer As IComparer(Of T)
		Get
			Return _comparer
		End Get
		Set(value As IComparer(Of T))
			_comparer = If(value Is Nothing, Comparer(Of T).Default, value)
		End Set
	End Property


	Public Function Compare(x As Common.Util.Range(Of T), y As Common.Util.Range(Of T)) As Integer Implements IComparer(Of Common.Util.Range(Of T)).Compare

		Dim yL As T = y.Lower
		Dim xU As T = x.Upper

		' x ends below where y starts; e.g. [1,2] against [5,6] gives -1 ascending and 1
		' descending. The test is strict, so ranges sharing an endpoint fall through to the
		' containment check below.
		If _comparer.Compare(xU, yL) < 0 Then ' Strictly disjoint up the number line
			Return 0 - SortDirModifier
		End If

		Dim xL As T = x.Lower
		Dim yU As T = y.Upper

		If _comparer.Compare(yU, xL) < 0 Then ' Strictly disjoint down the number line
			Return SortDirModifier
		End If

		' Reached only when the ranges touch or overlap. They count as equal when one contains the
		' other, e.g. [2,8] against [3,5] gives lowerCmp < 0 and upperCmp > 0. [1,5] against [3,8]
		' throws, and so do touching ranges such as [1,3] against [3,5], because both bounds of x
		' are lower.
		Dim lowerCmp As Integer = _comparer.Compare(xL, yL)
		Dim upperCmp As Integer = _comparer.Compare(xU, yU)

		If (lowerCmp <= 0 AndAlso upperCmp >= 0) OrElse (lowerCmp >= 0 AndAlso upperCmp <= 0) Then
			Return 0
		Else
			Throw New Exception("Overlapping ranges detected in range comparer x=" & x.ToString & ", y=" & y.ToString & ".")
		End If

	End Function

	Private ReadOnly Property SortDirModifier As Integer
		Get
			' Ascending (0) gives 1 and Descending (1) gives -1.
			Return -2 * _sortDir + 1
		End Get
	End Property


End Class

<Serializable()> _
Public Class RangeComparer(Of T As IComparable(Of T), RT As Common.Util.Range(Of T))
	Inherits RangeComparer(Of T)
	Implements IComparer(Of RT)
	Implements IDirectionAwareComparer(Of RT)

	<NonSerialized()> Public Shared ReadOnly INSTANCE As New RangeComparer(Of T, RT)(sortDir:=ComponentModel.ListSortDirection.Ascending, customComparer:=Nothing)

	Sub New(Optional sortDir As System.ComponentModel.ListSortDirection = Nothing, Optional customComparer As IComparer(Of T) = Nothing)
		MyBase.New(sortDir, customComparer)

	End Sub

	''' <summary>
	''' RT is constrained to the range type, so the arguments pass directly to the base comparison.
	''' </summary>
	Public Shadows Function Compare(x As RT, y As RT) As Integer Implements IComparer(Of RT).Compare
		Return MyBase.Compare(x, y)
	End Function

	Public Shadows ReadOnly Property Direction As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of RT).Direction
		Get
			Return MyBase.Direction
		End Get
	End Property
End Class
