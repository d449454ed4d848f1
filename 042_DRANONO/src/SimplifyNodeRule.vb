''' <summary>
''' Replaces a non-literal node whose TruthValue is known with a new literal of that value;
''' otherwise it returns the same node, which RuleSet reads as no change.
''' </summary>
Public Class SimplifyNodeRule : Inherits ExpressionRule
#Region "Public Methods"

    Public Overrides Function Apply(toNode As ExpressionNode) As ExpressionNode
        If TypeOf (toNode) Is ExpressionLiteral Then Return toNode

        Dim truthVal As Boolean? = toNode.TruthValue

        If Not truthVal.HasValue Then Return toNode

        Return New ExpressionLiteral(truthVal.Value, Nothing)
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub


#End Region
End Class
