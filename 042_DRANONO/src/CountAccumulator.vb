Imports Common.Identified

''' <summary>
'''   Used by extractors that compute values based on sets of same objects in different <see cref="SystemOfSystems" /> in
'''   order to hold mutable state on how many objects were used in the calculation, and increment/decrement as objects 
'''   are added/removed from the calculation.
''' </summary>
Public Class CountAccumulator

   ''' <summary>
   '''   The total count of the objects whose values have been used.  Can be incremented/decremented using
   '''   <see cref="Increment" />.
   ''' </summary>
   Public Property Count As Integer = 0

   '''<summary>Increments <see cref="Count" /> by a provided amount (default 1).</summary>
   '''<param name="amount">The amount to increment/decrement <see cref="Count" /> by (default 1).</param>
   Public Sub Increment(Optional amount As Integer = 1)
      ' A negative amount decrements, e.g. Count 3 with Increment(-1) gives 2.
      Count += amount
   End Sub

   ''' <summary>
   '''   Main constructor.  Defaults <see cref="Count" /> to 0 or a provided initial value.
   ''' </summary>
   ''' <param name="initVal">The initial value of <see cref="Count" />.</param>
   Public Sub New(Optional initVal As Integer = 0)
      ' No range check is made, so a negative initial count is accepted.
      Count = initVal
   End Sub

   Public Sub New(copy As CountAccumulator)
      ' Only the current count is copied. Later increments to either instance do not affect the
      ' other.
      Count = copy.Count
   End Sub

End Class 'CountAccumulator
