Partial Public Class Microgrid
    Inherits DRANONO.Model

#Region "Error handling/problem lists"
    ''' <summary>
    ''' Members take implicit values counting from 0 in declaration order, so inserting or
    ''' reordering entries renumbers every later member wherever the numbers are stored or compared.
    ''' </summary>
    Public Enum ERRS
        NODE_NO_EDGES
        NODE_TOO_FEW_EDGES
        NULL_NODE
        NODE_NOT_IN_PATH
        BUS_ENTITY_CONNECTIVITY
        DUPLICATE_LINES
        SPIN_RESERVE_LT_0
        SPIN_RESERVE_EQ_1
        SPIN_RESERVE_GT_1
        TOO_FEW_FOSSIL_GENS
        MIN_GENS_NON_ZERO_WITH_FOSSIL_OFF_METRIC
        NO_LOADS
        POWERFLOW_REQUIRED
        UNDERSIZE_TRANSFORMER
        UNDERSIZE_LINE
    End Enum
#End Region

    ''' <summary>
    ''' This gets fired off for every line, switch, and bus in a simplify network request.
    ''' </summary>
    ''' <param name="sender">Microgrid object where the simplification request is taking place.</param>
    ''' <param name="args">Simplification arguments.</param>
    Public Delegate Sub OnNetworkSimplifiedEventHandler(sender As Microgrid, args As SimplifyNetworkEventArgs)

End Class
