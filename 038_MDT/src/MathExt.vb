' Common.Numeric (007) has no MathExt, which 038 calls (as 042, 043 and 044 do). These are the members
' 038 calls, kept Friend so that one written in 007 later takes over without a clash (as in 042).
Namespace Global.Common.Numeric

  ''' <summary>Small numeric helpers: extremes of a sequence, rounding, greatest common factor and least common multiple.</summary>
  Friend NotInheritable Class MathExt

    Private Sub New()
    End Sub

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
      Return Math.Abs(a \ GCF(a, b) * b)
    End Function

  End Class

End Namespace
