' A root wrapper that must hold exactly one expression child and passes every query to it.
' Probability, heal selection, option use, truth value and WriteEquation first call
' VerifySingleChild, which throws unless the count is exactly one, then delegate to the child. The
' tree itself renders no text, never counts as a negation and needs no parentheses. Equality
' compares the children of two trees rather than the wrappers.
Imports Common.Collections
Imports Common.Util

<Serializable>
<TypeNameAttribute("expression tree")>
Public Class ExpressionTree : Inherits ExpressionNode
    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(copy As ExpressionTree)
        MyBase.New(copy)
    End Sub

#Region " Properties "
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of ExpressionTree)(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property EquationString As String
        Get
            ' The wrapper contributes no text itself; the child's text is reached through
            ' WriteEquation.
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property WriteEquation(Optional into As System.Text.StringBuilder = Nothing) As System.Text.StringBuilder
        Get
            Me.VerifySingleChild()
            If (into Is Nothing) Then into = New System.Text.StringBuilder(128)
            Dim exp = TryCast(Me.First, ExpressionNode)
            ' Appends the child's EquationString in one step rather than asking the child to write
            ' into the builder.
            Return into.Append(exp.EquationString)
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresParens As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function ComputeProbabilityOfTrue(dr As DateRange) As Double
        Me.VerifySingleChild()
        ' Each delegating member repeats the single-child check before casting child 0, so an
        ' empty or overfull tree fails here with an ApplicationException.
        Return DirectCast(Me.ChildNodes(0), ExpressionNode).ComputeProbabilityOfTrue(dr)
    End Function

    Public Overrides Function ComputeProbabilityOfTrueWithConfig(dr As DateRange, config As SOSUpgradeConfiguration) As Double
        Me.VerifySingleChild()
        Return DirectCast(Me.ChildNodes(0), ExpressionNode).ComputeProbabilityOfTrueWithConfig(dr, config)
    End Function

    Public Overrides Function SelectHealSuboptions(config As SOSUpgradeConfiguration,
                                          taboos As Common.Collections.ICollection(Of TechnologySuboption),
                                          inDr As DateRange,
                                          Optional soCol As Common.Collections.ICollection(Of TechnologySuboption) = Nothing) _
                                      As Common.Collections.ICollection(Of TechnologySuboption)
        Me.VerifySingleChild()
        Return DirectCast(Me.ChildNodes(0), ExpressionNode).SelectHealSuboptions(config, taboos, inDr, soCol)
    End Function

    Public Overrides Function UsesOption(opt As TechnologyOption) As Boolean
        Me.VerifySingleChild()
        Return DirectCast(Me.ChildNodes(0), ExpressionNode).UsesOption(opt)
    End Function

    Public Overrides ReadOnly Property IsNegationOf(other As ExpressionNode, Optional valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean
        Get
            ' A wrapper is never a negation of anything, so CollapseNotsRule cannot match on it.
            Return False
        End Get
    End Property

    Public Overrides Function Equals(other As ExpressionNode) As Boolean
        ' Same instance short-circuits; otherwise only child 0 of each tree is compared, and this
        ' member does not run VerifySingleChild.
        If (other Is Me) Then Return True
        Dim otherTree = TryCast(other, ExpressionTree) : If (otherTree Is Nothing) Then Return False
        Dim opOne = DirectCast(Me.ChildNodes(0), ExpressionNode)
        Dim opTwo = DirectCast(otherTree.ChildNodes(0), ExpressionNode)
        Return opOne.Equals(opTwo)
    End Function

    Public Overrides ReadOnly Property TruthValue As Boolean?
        Get
            Me.VerifySingleChild()
            Return DirectCast(Me.First, ExpressionNode).TruthValue
        End Get
    End Property

    Public Overrides Function Clone() As ITreeNode(Of Object)
        ' Copies through the copy constructor, so the clone is an ExpressionTree again.
        Return New ExpressionTree(Me)
    End Function

    Protected Sub VerifySingleChild()
        ' Throws on zero children as well as on more than one.
        If (Me.Count <> 1) Then Throw New ApplicationException("Expression tree with multiple sub-nodes not allowed.")
    End Sub
#End Region 'Properties

End Class 'ExpressionTree
