''' <summary>
'''   Extracts the cumulative constraint violation of a <see cref="ResponseSet" /> as a response value, optionally
'''   negated.
''' </summary>
Public Class CumulativeViolationExtractor : Implements IResponseValueExtractor

   ''' <summary>
   '''   The cumulative violation of <paramref name="respSet" />, multiplied by -1 if negated.
   ''' </summary>
   ''' <param name="respSet">The response set whose cumulative violation is extracted.</param>
   Public ReadOnly Property ResponseValue(respSet As ResponseSet) As Double Implements IResponseValueExtractor.ResponseValue
      Get
         ' With negation the sign flips, so a larger violation gives a lower value. For example, a
         ' violation of 2.5 yields -2.5, and no violation yields 0 either way.
         Return _mult * respSet.CumulativeViolation(_hardness, _checkRelImp, True)
      End Get
   End Property

   ''' <summary>Which kinds of constraints (by hardness) are included in the violation.</summary>
   Private ReadOnly _hardness As ResponseFunction.HardnessCalcEnum

   ''' <summary>Whether the relative importance is taken into account.</summary>
   Private ReadOnly _checkRelImp As Boolean

   ''' <summary>The multiplier applied to the violation (-1 when negated, 1 otherwise).</summary>
   Private ReadOnly _mult As Double

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="hardness">Which kinds of constraints (by hardness) are included in the violation.</param>
   ''' <param name="checkRelImp">Whether the relative importance is taken into account.</param>
   ''' <param name="negate">Whether the violation is negated.</param>
   Public Sub New(Optional hardness As ResponseFunction.HardnessCalcEnum = ResponseFunction.HardnessCalcEnum.Both,
                  Optional checkRelImp As Boolean = True, Optional negate As Boolean = True)
      ' The defaults include both hardness kinds, weigh by relative importance and negate.
      _hardness = hardness
      _checkRelImp = checkRelImp
      ' The choice is stored as a factor so the getter needs only one multiplication.
      _mult = If(negate, -1.0, 1.0)
   End Sub

End Class 'CumulativeViolationExtractor
