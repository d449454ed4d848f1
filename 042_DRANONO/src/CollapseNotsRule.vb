''' <summary>
''' Rewrites an OR whose AND child contains an operand that is the negation of one of the OR's
''' children, or the mirror case of an AND holding such an OR. Apply tries the OR form first, then
''' the AND form, and returns the input instance unchanged when neither matches. Each matching step
''' only searches; building the new tree is left to ExpressionTreeUtils. For example, OR(AND(a,b),
''' NOT a) matches with a and becomes AND(OR(NOT a, b)).
''' </summary>
Public Class CollapseNotsRule : Inherits ExpressionRule
    Public Sub New()
        MyBase.New
    End Sub

    Public Overrides Function Apply(toNode As ExpressionNode) As ExpressionNode
        Dim firstRes = Me.TryApplyOr(toNode) : If (firstRes IsNot Nothing) Then Return firstRes
        Dim secondRes = Me.TryApplyAnd(toNode) : If (secondRes IsNot Nothing) Then Return secondRes
        Return toNode
    End Function

    Protected Function TryApplyOr(toNode As ExpressionNode) As ExpressionNode
        Dim rootOr = TryCast(toNode, OrNode) : If (rootOr Is Nothing) Then Return Nothing

        ' The inner loop over rootOr also visits node1 itself, and children that are not
        ' ExpressionNode are skipped; the first matching pair ends the search.
        For Each c1 In rootOr
            Dim node1 = TryCast(c1, AndNode) : If (node1 Is Nothing) Then Continue For

            For Each c2 In rootOr
                For Each n2 In node1
                    Dim exp1 = TryCast(c2, ExpressionNode)
                    Dim exp2 = TryCast(n2, ExpressionNode)
                    If (exp1 Is Nothing OrElse exp2 Is Nothing) Then Continue For
                    ' IsNegationOf is asked of the inner operand about the outer sibling, so for
                    ' literal a and sibling NOT a the call a.IsNegationOf(NOT a) is true.
                    If (exp2.IsNegationOf(exp1)) Then Return ExpressionTreeUtils.CollapseToPOS(rootOr, node1, exp2)
                Next n2
            Next c2
        Next c1

        Return Nothing
    End Function

    Protected Function TryApplyAnd(toNode As ExpressionNode) As ExpressionNode
        Dim rootAnd = TryCast(toNode, AndNode) : If (rootAnd Is Nothing) Then Return Nothing

        For Each c1 In rootAnd
            Dim node1 = TryCast(c1, OrNode) : If (node1 Is Nothing) Then Continue For

            For Each c2 In rootAnd
                For Each n2 In node1
                    Dim exp1 = TryCast(c2, ExpressionNode)
                    Dim exp2 = TryCast(n2, ExpressionNode)
                    If (exp1 Is Nothing OrElse exp2 Is Nothing) Then Continue For
                    ' Mirror of the OR case: AND(OR(a,b), NOT a) becomes OR(AND(NOT a, b)).
                    If (exp2.IsNegationOf(exp1)) Then Return ExpressionTreeUtils.CollapseToSOP(rootAnd, node1, exp2)
                Next n2
            Next c2
        Next c1

        Return Nothing
    End Function
End Class 'CollapseNotsRule
