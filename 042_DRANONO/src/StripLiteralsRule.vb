''' <summary>
''' Edits And and Or nodes in place by removing children that cannot change the result: False
''' children of an Or and True children of an And, so Or(a, False, b) becomes Or(a, b). It scans
''' backwards so RemoveAt shifts no child still to visit, and it always returns the node it was
''' given.
''' </summary>
Public Class StripLiteralsRule : Inherits ExpressionRule
#Region "Public Methods"

    Public Overrides Function Apply(toNode As ExpressionNode) As ExpressionNode
        If TypeOf (toNode) Is OrNode Then
            For i As Integer = toNode.Count - 1 To 0 Step -1
                Dim curr As ExpressionLiteral = TryCast(toNode(i), ExpressionLiteral)
                If curr Is Nothing Then Continue For
                If Not curr.Value Then toNode.RemoveAt(i)
            Next
        End If

        If TypeOf (toNode) Is AndNode Then
            For i As Integer = toNode.Count - 1 To 0 Step -1
                Dim curr As ExpressionLiteral = TryCast(toNode(i), ExpressionLiteral)
                If curr Is Nothing Then Continue For
                If curr.Value Then toNode.RemoveAt(i)
            Next
        End If

        Return toNode
    End Function


#End Region

#Region "Constructors"

    Public Sub New()
    End Sub


#End Region
End Class
