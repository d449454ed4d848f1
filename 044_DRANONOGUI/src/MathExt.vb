''' <summary>
''' Comparisons the framework's Math lacks for any comparable type (dates among them). The model
''' library holds the same helper for itself, but only within its own assembly.
''' </summary>
Friend NotInheritable Class MathExt

    ''' <summary>The smaller of two values; <paramref name="a"/> when they are equal.</summary>
    Public Shared Function Min(Of T As IComparable(Of T))(a As T, b As T) As T
        Return If(b.CompareTo(a) < 0, b, a)
    End Function

    ''' <summary>The larger of two values; <paramref name="a"/> when they are equal.</summary>
    Public Shared Function Max(Of T As IComparable(Of T))(a As T, b As T) As T
        Return If(b.CompareTo(a) > 0, b, a)
    End Function

End Class
