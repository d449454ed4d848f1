Namespace Global.DRANONO

    ''' <summary>
    ''' Codes by which a value refers to its source. Only named by an import alias
    ''' (frmEditSOSFunctionEquations); nothing reads a member yet.
    ''' </summary>
    Public Enum RefCode
        Unspecified
    End Enum

    ''' <summary>
    ''' Exposes the values of the enumeration <typeparamref name="EnumT"/>; named by an import
    ''' alias (frmEditSOSFunctionEquations) only.
    ''' </summary>
    Public Class EnumGettable(Of EnumT As Structure)
    End Class

End Namespace
