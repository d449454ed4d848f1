' Common.Numeric (007) has no MathExt, which this part (and 038, 043, 044) call. These are the
' members this part calls, kept Friend so that one written in 007 later takes over without a clash.
Namespace Global.Common.Numeric

    ''' <summary>Small numeric helpers: the least and greatest of two values, a sum, a factorial.</summary>
    Friend NotInheritable Class MathExt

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

    End Class

End Namespace
