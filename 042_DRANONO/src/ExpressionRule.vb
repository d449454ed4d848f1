''' <summary>
''' Abstract base for tree rewrite rules, each mapping one expression node to a replacement through
''' Apply.
''' </summary>
Public MustInherit Class ExpressionRule
#Region "Applying Rules"
    Public MustOverride Function Apply(toNode As ExpressionNode) As ExpressionNode

    Protected Sub New()
    End Sub
#End Region 'Applying Rules
End Class 'ExpressionRule
