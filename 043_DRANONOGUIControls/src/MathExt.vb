' Common.Numeric (007) has no MathExt, which this part (and 038, 042, 044) call. These are the
' members this part calls, kept Friend so that one written in 007 later takes over without a clash.
Namespace Global.Common.Numeric

    ''' <summary>Small numeric helpers: the least and greatest of two values.</summary>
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

    End Class

End Namespace
