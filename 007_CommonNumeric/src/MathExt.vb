''' <summary>
''' Small numeric helpers that 038, 042, 043 and 044 call: extremes of two values or of a sequence, a
''' sum, a factorial, rounding, greatest common factor and least common multiple. The private
''' constructor prevents instances.
''' </summary>
Public NotInheritable Class MathExt
    Private Sub New()
    End Sub

    ''' <summary>The lesser of <paramref name="a"/> and <paramref name="b"/> (<paramref name="a"/> when equal).</summary>
    Public Shared Function Min(Of T As IComparable(Of T))(a As T, b As T) As T
        Return If(b.CompareTo(a) < 0, b, a)
    End Function

    ''' <summary>The greater of <paramref name="a"/> and <paramref name="b"/> (<paramref name="a"/> when equal).</summary>
    Public Shared Function Max(Of T As IComparable(Of T))(a As T, b As T) As T
        Return If(b.CompareTo(a) > 0, b, a)
    End Function

    ''' <summary>The greatest of <paramref name="values"/>.</summary>
    Public Shared Function Max(values As IEnumerable(Of Integer)) As Integer
        Return values.Max()
    End Function

    ''' <summary>
    ''' The item of <paramref name="items"/> that <paramref name="compare"/> ranks highest (the first
    ''' such item on ties); Nothing for an empty sequence.
    ''' </summary>
    Public Shared Function Max(Of T)(items As IEnumerable(Of T), compare As Func(Of T, T, Integer)) As T
        Dim first As Boolean = True
        Dim best As T = Nothing
        For Each item In items
            If first OrElse compare(item, best) > 0 Then best = item : first = False
        Next
        Return best
    End Function

    ''' <summary>
    ''' The item of <paramref name="items"/> that <paramref name="compare"/> ranks lowest (the first
    ''' such item on ties); Nothing for an empty sequence.
    ''' </summary>
    Public Shared Function Min(Of T)(items As IEnumerable(Of T), compare As Func(Of T, T, Integer)) As T
        Dim first As Boolean = True
        Dim best As T = Nothing
        For Each item In items
            If first OrElse compare(item, best) < 0 Then best = item : first = False
        Next
        Return best
    End Function

    ''' <summary>The sum of <paramref name="values"/>, added to <paramref name="seed"/>.</summary>
    Public Shared Function Sum(values As IEnumerable(Of Integer), seed As Long) As Long
        Dim total As Long = seed
        For Each v In values
            total += v
        Next
        Return total
    End Function

    ''' <summary>n! as a Double (1 for n of 0 or less; it overflows to infinity past 170).</summary>
    Public Shared Function Factorial(n As Integer) As Double
        Dim f As Double = 1.0
        For i As Integer = 2 To n
            f *= i
        Next
        Return f
    End Function

    ''' <summary><paramref name="value"/> rounded to <paramref name="digits"/> decimals (halves away from zero).</summary>
    Public Shared Function Round(value As Double, digits As Integer) As Double
        Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>Greatest common factor of <paramref name="a"/> and <paramref name="b"/> (900 and 1800 give 900).</summary>
    Public Shared Function GCF(a As Long, b As Long) As Long
        a = Math.Abs(a) : b = Math.Abs(b)
        While b <> 0
            Dim r As Long = a Mod b
            a = b : b = r
        End While
        Return a
    End Function

    ''' <summary>Least common multiple of <paramref name="a"/> and <paramref name="b"/> (600 and 900 give 1800; 0 if either is 0).</summary>
    Public Shared Function LCM(a As Long, b As Long) As Long
        If a = 0 OrElse b = 0 Then Return 0
        Return Math.Abs((a \ GCF(a, b)) * b)
    End Function
End Class
