Public NotInheritable Class RuleSet
#Region "Public Methods"

    'RETURNS: true if ANY changes were made during THIS application of the rules or sub-node rules; 
    '         and false OTHERWISE.
    Public Shared Function Apply(toNode As ExpressionNode) As Boolean
        Dim res As Boolean = False
        ' Children are simplified first, so the parent's rules see reduced operands.
        For i As Integer = toNode.Count - 1 To 0 Step -1
            res = res Or Apply(DirectCast(toNode(i), ExpressionNode))
        Next

        ' Only the first rule that returns a different node takes effect; the others wait for a
        ' later call. A rule that edits toNode in place and returns it counts as no change here.
        For Each rule As ExpressionRule In ALL_RULES
            Dim result As ExpressionNode = rule.Apply(toNode)
            If result Is toNode Then Continue For

            'this is because many times the item to change is a simple literal; and because 
            'as ExpressionNodes are IReadOnlyObservableTreeNodes, and we don't know if 
            'toNode comes from another tree, we can't call toNode.ReplaceWith() or toNode.ReplaceUsing();
            'so, we do:
            If toNode.ParentNode IsNot Nothing Then
                With toNode.ParentNode
                    .Item(.IndexOf(toNode)) = result
                End With

                Return True
            End If
        Next

        Return res
    End Function

#End Region

#Region "Private Fields"

    Private Shared ReadOnly ALL_RULES As New List(Of ExpressionRule)(15) From {
        New SimplifyNodeRule(),
        New CollapseNotsRule(),
        New StripLiteralsRule(),
        New PromoteAndOrRule()
    }

#End Region

    Private Sub New()
    End Sub
End Class
