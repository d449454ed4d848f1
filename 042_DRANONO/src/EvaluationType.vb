''' <summary>
''' Byte-backed enum of three evaluation modes, numbered 0 to 2 in declaration order.
''' </summary>
Public Enum EvaluationType As Byte
    FINAL_VALUE_ONLY
    EACH_TIME_VALUE
    EACH_TIME_AND_FINAL_VALUE
End Enum
