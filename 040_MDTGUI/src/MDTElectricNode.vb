''' <summary>
''' Abstract diagram node for electric entities that can total served load from a realization's grid
''' statistics.
''' </summary>
Public MustInherit Class MDTElectricNode
  Inherits MDTGoNode

  ''' <summary>
  ''' Sums tiers MinNonZeroTier through MaxLoadTier inclusive, and returns 0 when the minimum is
  ''' negative; min 2 and max 3 add tiers 2 and 3.
  ''' </summary>
  Private Shared ReadOnly Property TotalLoadServed(mgr As MicrogridRealization) As Double
    Get
      Dim stats As GridStatistics = mgr.GridStatistics
      Dim minTier As Integer = stats.MinNonZeroTier
      If minTier < 0 Then
        Return 0
      Else
        Dim total As Double = 0
        For tier As Integer = minTier To stats.MaxLoadTier
          total += stats.TotalLoadServed(tier).Sum
        Next
        Return total
      End If
    End Get
  End Property

  Public Sub New(forEnt As Common.Entities.Entity, onView As MDTGoView, [readOnly] As Boolean)
    MyBase.New(forEnt, onView, [readOnly])
  End Sub
End Class
