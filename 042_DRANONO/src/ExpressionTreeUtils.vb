' Shared helpers that build and reshape AND/OR/NOT trees. The two collapse functions take an outer
' node, one inner child of the opposite kind and a member to drop, gather the outer node's other
' children with Difference, and distribute them over each remaining member of the inner node. The
' factory functions make empty nodes or fill them with operands in order, skipping Nothing
' entries, either from existing nodes or by wrapping suboptions in OperandNodes. The private
' constructor prevents instances.
Imports Common.Collections

Public NotInheritable Class ExpressionTreeUtils

#Region "Collapse Rules"
    ''' <summary>
    ''' AND(OR(a,b), NOT a) with omit a: otherAnds is [NOT a], a is dropped, b gives AND(NOT a, b),
    ''' result OR(AND(NOT a, b)).
    ''' </summary>
    Public Shared Function CollapseToSOP(andNode As AndNode, internalOr As OrNode, omitFromOr As ExpressionNode) As ExpressionNode
        Dim otherAnds = Difference(andNode, internalOr)
        Dim orChildren = New List(Of ExpressionNode)(internalOr.Count)

        For Each orc In internalOr
            Dim asExp = DirectCast(orc, ExpressionNode)
            ' The check uses Equals rather than reference identity, so every member equal to the
            ' omitted one is dropped.
            If (asExp.Equals(omitFromOr)) Then Continue For
            ' The list is copied per branch, but the node objects in otherAnds are the same
            ' references in each new branch.
            Dim newAndChildren = New List(Of ExpressionNode)(otherAnds)
            newAndChildren.Add(asExp)
            orChildren.Add([And](newAndChildren))
        Next orc

        ' If every inner member was dropped, the result is an OR with no children.
        Return [Or](orChildren)
    End Function

    Public Shared Function CollapseToPOS(orNode As OrNode, internalAnd As AndNode, omitFromAnd As ExpressionNode) As ExpressionNode
        Dim otherOrs = Difference(orNode, internalAnd)
        Dim andChildren = New List(Of ExpressionNode)(internalAnd.Count)

        For Each andc In internalAnd
            Dim asExp = DirectCast(andc, ExpressionNode)
            ' Mirror of CollapseToSOP: OR(AND(a,b), NOT a) with omit a yields AND(OR(NOT a, b)).
            If (asExp.Equals(omitFromAnd)) Then Continue For
            Dim newOrChildren = New List(Of ExpressionNode)(otherOrs)
            newOrChildren.Add(asExp)
            andChildren.Add([Or](newOrChildren))
        Next andc

        Return [And](andChildren)
    End Function
#End Region 'Collapse Rules

#Region "Finding Differences between expressions"
    ''' <summary>
    ''' Removes every child equal to omit, duplicates included; with omit being the inner node, any
    ''' sibling structurally equal to it also disappears.
    ''' </summary>
    Public Shared Function Difference(withinNode As ExpressionNode, omit As ExpressionNode) As List(Of ExpressionNode)
        Dim result As New List(Of ExpressionNode)(withinNode.Count)
        For Each wc In withinNode
            Dim opt = DirectCast(wc, ExpressionNode)
            If (opt.Equals(omit)) Then Continue For
            result.Add(opt)
        Next wc
        Return result
    End Function
#End Region 'Finding Differences between expressions

#Region " Node Creation Functions "
    Public Shared Function [And]() As AndNode
        Return New AndNode()
    End Function

    Public Shared Function [Or]() As OrNode
        Return New OrNode()
    End Function

    Public Shared Function [Not]() As NotNode
        Return New NotNode()
    End Function

    Public Shared Function [Not](operand As ExpressionNode) As NotNode
        Dim newNot = [Not]()
        ' A Nothing operand yields a NotNode with no child.
        If (operand IsNot Nothing) Then newNot.AddChild(operand)
        Return newNot
    End Function

    Public Shared Function [And](operands As IEnumerable(Of ExpressionNode)) As AndNode
        Dim newAnd = [And]()
        ' Operands keep their order; Nothing entries are skipped instead of raising an error.
        For Each op In operands
            If (op Is Nothing) Then Continue For
            newAnd.AddChild(op)
        Next op
        Return newAnd
    End Function

    Public Shared Function [Or](operands As IEnumerable(Of ExpressionNode)) As OrNode
        Dim newOr = [Or]()
        For Each op In operands
            If (op Is Nothing) Then Continue For
            newOr.AddChild(op)
        Next op
        Return newOr
    End Function

    Public Shared Function [Not](operand As TechnologySuboption, dsMap As DesignSpaceMap) As NotNode
        ' The OperandNode is built with Nothing as its third argument, unlike the And and Or
        ' overloads, which pass the new parent node.
        Return [Not](New OperandNode(operand, dsMap, Nothing))
    End Function

    Public Shared Function [And](operands As IEnumerable(Of TechnologySuboption), dsMap As DesignSpaceMap) As AndNode
        Dim newAnd = [And]()
        For Each op In operands
            If (op Is Nothing) Then Continue For
            ' Each suboption is wrapped in a fresh OperandNode that receives newAnd as its third
            ' argument before being added as a child.
            newAnd.AddChild(New OperandNode(op, dsMap, newAnd))
        Next op
        Return newAnd
    End Function

    Public Shared Function [Or](operands As IEnumerable(Of TechnologySuboption), dsMap As DesignSpaceMap) As OrNode
        Dim newOr = [Or]()
        For Each op In operands
            If (op Is Nothing) Then Continue For
            newOr.AddChild(New OperandNode(op, dsMap, newOr))
        Next op
        Return newOr
    End Function
#End Region 'Node Creation Functions

    Private Sub New()
    End Sub
End Class
