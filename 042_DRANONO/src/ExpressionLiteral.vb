' A constant true/false leaf of an expression tree, keeping its Boolean in the base node's Value.
' Probability is 1 or 0 whatever the date range or configuration, it reports using no option, and
' heal selection just passes the caller's collection to ValidateSuboptCollection. Two literals are
' equal only when their Booleans match, and a literal is the negation of another node only when
' that node is a NotNode whose first child equals it.
Imports Common.Util

<Serializable>
<TypeNameAttribute("expression node")>
Public Class ExpressionLiteral : Inherits ExpressionNode

#Region " Properties "
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of ExpressionLiteral)(Me, "Name")
        End Get
    End Property

    Public Property Value As Boolean
        Get
            ' The base stores the value untyped, so the getter converts it with CBool.
            Return CBool(MyBase.Value)
        End Get
        Set(val As Boolean)
            MyBase.Value = val
        End Set
    End Property
#End Region 'Properties

    Public Overrides Function ComputeProbabilityOfTrue(dr As DateRange) As Double
        Return If(Me.Value, 1.0, 0.0)
    End Function

    Public Overrides Function ComputeProbabilityOfTrueWithConfig(dr As DateRange, config As SOSUpgradeConfiguration) As Double
        Return Me.ComputeProbabilityOfTrue(dr)
    End Function

    Public Overrides Function SelectHealSuboptions(config As SOSUpgradeConfiguration,
                                          taboos As Common.Collections.ICollection(Of TechnologySuboption),
                                          inDr As DateRange,
                                          Optional soCol As Common.Collections.ICollection(Of TechnologySuboption) = Nothing) _
                                      As Common.Collections.ICollection(Of TechnologySuboption)
        ' A literal adds no suboptions of its own; soCol, which may be Nothing, goes straight to
        ' the validator.
        Return ValidateSuboptCollection(soCol, 8)
    End Function

    Public Overrides Function UsesOption(opt As TechnologyOption) As Boolean
        Return False
    End Function

    Protected Sub VerifyNoChildren()
        ' Enforces the leaf rule by throwing when any child is attached.
        If (Me.Count <> 0) Then Throw New ApplicationException("Literal node with sub-nodes not allowed.")
    End Sub

    Public Overrides Function Equals(other As ExpressionNode) As Boolean
        Dim otherLit = TryCast(other, ExpressionLiteral)
        If (otherLit Is Nothing) Then Return False
        ' Only type and Boolean are compared, so a True literal differs from NOT False even though
        ' they evaluate alike.
        Return (otherLit.Value = Me.Value)
    End Function

    Public Overrides ReadOnly Property EquationString As String
        Get
            Return Value.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property IsNegationOf(other As ExpressionNode, Optional valueComp As IEqualityComparer(Of Object) = Nothing) As Boolean
        Get
            Dim otherNot = TryCast(other, NotNode)
            If (otherNot Is Nothing) Then Return False
            If (valueComp Is Nothing) Then valueComp = EqualityComparer(Of Object).Default
            ' Assumes the NotNode has a child at index 0; a False literal is not treated as the
            ' negation of a True literal, only NOT True is.
            Return otherNot.ChildNodes(0).Equals(Me, valueComp)
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresParens As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property WriteEquation(Optional into As System.Text.StringBuilder = Nothing) As System.Text.StringBuilder
        Get
            ' Eight characters already hold either "True" or "False".
            If (into Is Nothing) Then into = New System.Text.StringBuilder(8)
            Return into.Append(Me.EquationString)
        End Get
    End Property

    Public Overrides ReadOnly Property TruthValue As Boolean?
        Get
            ' Always has a value, so a literal is already decided for any caller reading
            ' TruthValue.
            Return New Boolean?(Me.Value)
        End Get
    End Property

    Public Overrides Function Clone() As Common.Collections.ITreeNode(Of Object)
        Return New ExpressionLiteral(Me)
    End Function

    Public Sub New(copy As ExpressionLiteral)
        MyBase.New(copy)
    End Sub

    Public Sub New(val As Boolean, Optional prnt As ExpressionNode = Nothing)
        MyBase.New(val, prnt)
    End Sub

End Class 'ExpressionLiteral
