''' <summary>
''' This is a holder of shared helpers; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class UtilFuncs
    Private Sub New()
    End Sub
    '''<summary>Determines if the parameter txt represents a Double which also has no fractional component.</summary>
    Public Shared Function IsWholeNumber(ByVal txt As String) As Boolean
        Return IsIntegral(txt)
    End Function

    '''<summary>Determines if the parameter txt represents a Double.</summary>
    Public Shared Function IsNumeric(ByVal txt As String) As Boolean
        Dim d As Double
        ' Double.TryParse uses the current culture, and Nothing or empty text returns False.
        Return Double.TryParse(txt, d)
    End Function

    '''<summary>Determines if the parameter number has no fractional component.</summary>
    Public Shared Function IsWhole(ByVal number As Double) As Boolean
        ' NaN is never whole because NaN = NaN is False. For example, 3.0 is whole, while 3.5
        ' floors to 3 and -2.5 floors to -3.
        Return Math.Floor(number) = number
    End Function

    '''<summary>Determines if the parameter text represents a Double which also has no fractional component.</summary>
    Public Shared Function IsIntegral(ByVal txt As String) As Boolean
        Dim d As Double
        ' "1e20" counts as whole even though it is beyond the Integer and Long range.
        Return Double.TryParse(txt, d) AndAlso IsWhole(d)
    End Function
End Class
