Public NotInheritable Class UtilFuncs
	'Counts with hours rather than month days
	Public Shared ReadOnly HOURS_PER_MONTH() As Integer =
			{744, 672, 744, 720, 744, 720, 744, 744, 720, 744, 720, 744}


	''' <summary>
	''' Converts the given decimal hours into year to a month of the year integer
	''' </summary>
	''' <returns>The month of the year (1 to 12), or 13 when the hours go past the end of the year</returns>
	Public Shared Function HrsToMonthOfYear(ByVal hoursIntoYear As Double, ByVal year As Integer) As Integer
		If hoursIntoYear < 0 Then Throw New ArgumentException("The hours into year argument of the HrsToMonthOfYear function must be non-negative.")

		Dim IS_LEAP_YEAR As Boolean = Date.IsLeapYear(year)

		Dim hoursIntoThisYear As Integer = 0
		For i = 0 To HOURS_PER_MONTH.Length - 1
			hoursIntoThisYear += HOURS_PER_MONTH(i)
			' Leap years give February 696 hours, shifting every later boundary by 24.
			If i = 1 AndAlso IS_LEAP_YEAR Then
				hoursIntoThisYear += 24
			End If

			' Boundary hours count toward the earlier month: 744 returns 1, 744.5 returns 2.
			If hoursIntoYear <= hoursIntoThisYear Then
				Return i + 1
			End If
		Next

		' Reached past 8760 hours, or 8784 in leap years.
		Return 13
	End Function

	Private Sub New()
	End Sub
End Class
