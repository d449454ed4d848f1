''' <summary>
''' Orders objects by the value of one property, read through a property descriptor, comparing the
''' two values with a non-generic comparer and flipping the sign for descending order. When no
''' custom comparer is given, the constructor goes through the InternalComparer setter, which picks
''' a case-insensitive or an ordinary default comparer.
''' </summary>
<Serializable()> _
Public Class PropertyComparer(Of T)
	Implements IComparer(Of T)
	Implements IDirectionAwareComparer(Of T)

	Private _propDesc As System.ComponentModel.PropertyDescriptor
	Private _sortDir As System.ComponentModel.ListSortDirection
	Private _comparer As IComparer

    Sub New(propDesc As System.ComponentModel.PropertyDescriptor, _
            Optional sortDir As System.ComponentModel.ListSortDirection = Nothing, _
            Optional customComparer As IComparer = Nothing, _
            Optional caseInsensitive As Boolean = False)

        _propDesc = propDesc
        _sortDir = sortDir
        ' Passing caseInsensitive as the property argument lets the setter choose the default
        ' comparer when customComparer is Nothing.
        InternalComparer(caseInsensitive) = customComparer

    End Sub

	Public ReadOnly Property [Property] As System.ComponentModel.PropertyDescriptor
		Get
			Return _propDesc
		End Get
	End Property

	Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of T).Direction
		Get
			Return _sortDir
		End Get
	End Property

	''' <summary>
	''' The getter ignores caseInsensitive; the argument only matters when Nothing is assigned.
	''' </summary>
	Public Property InternalComparer(Optional caseInsensitive As Boolean = False) As IComparer
		Get
			Return _comparer
		End Get
		Set(value As IComparer)
			If value IsNot Nothing Then
				_comparer = value
			Else
				' If nothing use default comparer
				_comparer = If(caseInsensitive, CType(CaseInsensitiveComparer.Default, IComparer), Comparer.Default)
			End If
		End Set
	End Property

	Public Function Compare(x As T, y As T) As Integer Implements IComparer(Of T).Compare
		' Extract the relevant property values from the items being compared. 
		Dim xPropVal As Object, yPropVal As Object, cmp As Integer
		xPropVal = _propDesc.GetValue(x)
		yPropVal = _propDesc.GetValue(y)

		cmp = _comparer.Compare(xPropVal, yPropVal)

		Return cmp * SortDirModifier
	End Function

	Private ReadOnly Property SortDirModifier As Integer
		Get
			' Ascending is 0 and Descending is 1, so this yields 1 or -1; e.g. descending turns a
			' comparer result of 1 into -1.
			Return -2 * _sortDir + 1
		End Get
	End Property

End Class
