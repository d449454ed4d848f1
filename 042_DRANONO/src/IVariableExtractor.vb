''' <summary>
''' Supplies the value of each design variable of a solver's numeric vector by its index, so that
''' configuration formulators can turn a vector into a system of systems configuration.
''' </summary>
Public Interface IVariableExtractor

    ''' <summary>The value of the design variable at index <paramref name="var"/>.</summary>
    Default ReadOnly Property Value(ByVal var As Integer) As Double

End Interface
