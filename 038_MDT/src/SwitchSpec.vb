Partial Public Class SwitchSpec
  Implements IImpedes

  ''' <summary>
  ''' Keys for this class's log entries; each gets a prototype below.
  ''' </summary>
  Private Enum ERRS
    ''' <summary>
    ''' {0} has an impedance value of zero.
    ''' </summary>
    ZERO_IMPEDANCE
    ''' <summary>
    ''' {0} has a negative impedance value.
    ''' </summary>
    NEGATIVE_IMPEDANCE
  End Enum

End Class
