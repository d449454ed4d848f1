#Region "Imports"


Imports Common.Collections
Imports Common.Serialization
Imports Common.Util

#End Region ' Imports

#Region "PromoteAndOrRule"

''' <summary>
''' Simplifies mix and dup <c>AND</c> and <c>OR</c> expression node dependencies.  For example, <c>(A Or B) Or (C Or D)</c> would become <c>A Or B Or C Or D</c>.
''' </summary>
Public Class PromoteAndOrRule : Inherits ExpressionRule

   Public Sub New()
      ' Nothing to do.
   End Sub

   ''' <summary>
   ''' Applies the rule to the <paramref name="toNode"/> to simplify mix mixed and child <c>And</c>
   ''' and <c>Or</c> nodes if possible.  This is done non-deeply replacing
   ''' the nested child <c>And</c> or <c>Or</c> with the grand children.
   ''' </summary>
   ''' <param name="toNode">The <see cref="ExpressionNode"/> to which to apply
   ''' this rule.</param>
   ''' <returns>The updates <paramref name="toNode"/> after the rules applied
   ''' if necessary.</returns>
   ''' <remarks>Promotion of the children's childrens is not cascaded to the
   ''' bottom of the tree, but instead, only single-level promotions are
   ''' made to avoid unintentional relationship reversals that may result from
   ''' drastic tree rewriting schemes.</remarks>
   Public Overrides Function Apply(toNode As ExpressionNode) As ExpressionNode
      ' Children are flattened first, so a same-type child no longer holds same-type children,
      ' and one level of promotion here is enough.
      For Each etn As ExpressionNode In toNode
         Apply(etn)
      Next

      If TypeOf toNode Is AndNode OrElse TypeOf toNode Is OrNode Then
         ' Counts down because grandchildren are appended at the end and the child at n1 is
         ' then removed. Indices below n1 stay valid, and appended nodes are not revisited. (A
         ' Or B) Or C becomes C, B, A.
         For n1 As Int32 = toNode.Count - 1 To 0 Step -1
            Dim cn As ITreeNode(Of Object) = toNode(n1)

            If cn.GetType IsNot toNode.GetType Then Continue For

            For n2 As Int32 = cn.Count - 1 To 0 Step -1
               Dim pro As ITreeNode(Of Object) = cn(n2)

               ' Detached from cn before being added, so the node never sits in two child lists
               ' at once.
               cn.RemoveAt(n2)
               toNode.AddChild(pro)
            Next
            toNode.RemoveAt(n1)
         Next
      End If

      Return toNode
   End Function

End Class ' PromoteAndOrRule

#End Region ' PromoteAndOrRule
