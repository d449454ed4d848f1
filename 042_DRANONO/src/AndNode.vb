' Models a logical AND over the children of an expression tree node. Probability is the product of
' the children's probabilities, the configured check collapses to 0 or 1 at the first child that
' fails, and the truth value follows three-valued logic. SelectHealSuboptions walks the children
' in random order. From each child that is false under a configuration it gathers the suboptions
' that child proposes, leaving out taboo ones, ones already named under a 'not' child, and
' duplicates.
Imports Common
Imports Common.Collections
Imports Common.Util

<Serializable, TypeName("and node")>
Public Class AndNode
    Inherits OperatorNode

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of AndNode)(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property EquationString As String
        Get
            Return "*"
        End Get
    End Property

    ''' <summary>
    ''' Children that are not ExpressionNode are skipped, and with none left the result stays 1; for
    ''' children giving 0.5 and 0.8 the result is 0.4.
    ''' </summary>
    Public Overrides Function ComputeProbabilityOfTrue(dr As DateRange) As Double
        Dim res As Double = 1

        For Each eachChild In Me
            Dim eachBoolNode As ExpressionNode = TryCast(eachChild, ExpressionNode)
            If eachBoolNode Is Nothing Then Continue For
            res *= eachBoolNode.ComputeProbabilityOfTrue(dr)
        Next

        Return res
    End Function

    ''' <summary>
    ''' Gives a verdict, not a product: the first child scoring 0 or less returns 0 at once,
    ''' otherwise the result is 1, so children scoring 0.3 and 0.9 yield 1.
    ''' </summary>
    Public Overrides Function ComputeProbabilityOfTrueWithConfig(dr As DateRange, config As SOSUpgradeConfiguration) As Double
        For Each eachChild In Me
            Dim eachBoolNode As ExpressionNode = TryCast(eachChild, ExpressionNode)
            If eachBoolNode Is Nothing Then Continue For
            Dim tmpres As Double = eachBoolNode.ComputeProbabilityOfTrueWithConfig(dr, config)
            If tmpres <= 0 Then Return 0
        Next

        Return 1
    End Function

    Public Overrides Function SelectHealSuboptions(config As SOSUpgradeConfiguration, taboos As ICollection(Of TechnologySuboption), inDr As DateRange, Optional soCol As ICollection(Of TechnologySuboption) = Nothing) As ICollection(Of TechnologySuboption)
        Dim rndGen As New Random
        Dim inLowDate As Date = inDr.Lower
        Dim numKids = Me.ChildNodes.Count
        soCol = ExpressionNode.ValidateSuboptCollection(soCol, numKids)

        ' Check the 'not' ones
        Dim existingSubopts As New Common.Databinding.UIDHashSet(Of TechnologySuboption)(numKids)
        ' The first child of each 'not' child is cast straight to OperandNode, so any other shape
        ' throws here; the suboptions gathered this way are kept out of the selection below.
        For Each child In Me.ChildNodes
            Dim cNode = TryCast(child, NotNode)
            If cNode Is Nothing Then Continue For
            existingSubopts.Add(DirectCast(cNode.ChildNodes(0), OperandNode).Suboption)
        Next

        ' Go over kids and collect suboptions that heal the false ones
        ' - Randomized order of traversal
        ' - Skip operands whose suboption is in the taboo list
        ' - Do not select a subopt if it is already selected through a 'not' operand
        For Each child In Me.ChildNodes.OrderBy(Function(x) rndGen.Next)
            ' Unlike the other loops, every child must be an ExpressionNode here or the cast
            ' throws.
            Dim bn = DirectCast(child, ExpressionNode)
            Dim prob As Double = bn.ComputeProbabilityOfTrueWithConfig(inDr, config)
            If prob <> 0 Then Continue For ' node is true, move on

            Dim abs = TryCast(bn, OperandNode)
            ' Don't add to selection when it is in the taboo list
            If abs IsNot Nothing AndAlso taboos.Contains(abs.Suboption) Then Continue For
            ' The child is asked without soCol, so removing duplicates against what has been
            ' gathered so far happens only in this loop.
            For Each sb In bn.SelectHealSuboptions(config, taboos, inDr)
                ' do not add if we already 'not' included this suboption
                If existingSubopts.Contains(sb) Then Continue For
                If soCol.Contains(sb) Then Continue For
                soCol.Add(sb)
            Next
        Next

        Return soCol
    End Function

#End Region

#Region "Logic Functions"

    ''' <summary>
    ''' A False child decides the result at once; otherwise any unknown child makes it Nothing, and
    ''' only all-true children, or no expression children at all, give True.
    ''' </summary>
    Public Overrides ReadOnly Property TruthValue As Boolean?
        Get
            Dim containsnulls As Boolean = False
            For Each child In Me
                Dim bn = TryCast(child, ExpressionNode)
                If bn Is Nothing Then Continue For
                Dim res = bn.TruthValue
                If Not res.HasValue Then
                    containsnulls = True
                ElseIf Not res.Value Then
                    Return False
                End If
            Next

            Return If(containsnulls, CType(Nothing, Boolean?), True)
        End Get
    End Property

#End Region

#Region "Methods"

    Public Overrides Function Clone() As ITreeNode(Of Object)
        Return New AndNode(Me)
    End Function

#End Region

#Region "Constructors"

    Public Sub New(copy As AndNode)
        MyBase.New(CType(copy, OperatorNode))
    End Sub

    Public Sub New(Optional prnt As ExpressionNode = Nothing)
        MyBase.New("and", prnt)
    End Sub

#End Region

End Class
