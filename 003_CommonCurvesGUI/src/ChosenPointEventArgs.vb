' Carries the X and Y coordinates of a chosen point as event data, built from a pair or from two
' doubles.
Imports Common.Util

Public Class ChosenPointEventArgs
  Inherits EventArgs

  Public ReadOnly Property X As Double
  Public ReadOnly Property Y As Double

  Public Sub New(ByVal pt As Pair(Of Double, Double))
    ' The pair's First becomes X and its Second becomes Y.
    Me.New(pt.First, pt.Second)
  End Sub

  Public Sub New(ByVal x As Double, ByVal y As Double)
    Me.X = x
    Me.Y = y
  End Sub

End Class
