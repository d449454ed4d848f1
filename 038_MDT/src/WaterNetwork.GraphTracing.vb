Imports MDT
Namespace Global.MDT
Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity

    Partial Public Class Graph
        Inherits Common.Collections.KeyedCollection(Of IWaterNode, GNode)

        '''<summary>Traces a set of nodes with depth-first search from a given node, using a given graph.</summary>
        '''<param name="fromNode">The node to start from.</param>
        '''<param name="into">The graph that the traced nodes are added to.</param>
        '''<param name="accounted">The nodes accounted for.</param>
        Private Shared Sub TraceNodesDFS(fromNode As GNode, into As Graph, accounted As Common.Collections.ICollection(Of IWaterNode))
            For Each edge In fromNode.OutEdges
                AccountAndTraceNode(fromNode, into, accounted, edge)
            Next
            ' In-edges are followed too, so connectivity ignores pipe direction.
            For Each edge In fromNode.InEdges
                AccountAndTraceNode(fromNode, into, accounted, edge)
            Next
        End Sub

        ''' <summary>Traces a node from fromNode in the given edge, adds it to the graph into and to accounted, and performs a new TraceNodesDFS from that node if it is a "node".</summary>
        ''' <param name="fromNode">The node to start trace from.</param>
        ''' <param name="into">The graph being traced (already accounted).</param>
        ''' <param name="accounted">The nodes accounted for in the trace.</param>
        ''' <param name="edge">The edge to trace.</param>
        Private Shared Sub AccountAndTraceNode(fromNode As GNode, into As Graph, accounted As Common.Collections.ICollection(Of IWaterNode), edge As GEdge)
            Dim node1 = edge.Node1
            Dim node2 = edge.Node2
            Dim otherNode = If(node1 Is fromNode, node2, node1)
            ' Nodes without a network element are neither added nor traced through, so they also
            ' cut the path beyond them.
            If otherNode.WNNode Is Nothing Then Return
            ' This check is what stops the search. Without it, a pipe cycle or the return path
            ' along an edge would recurse forever.
            If accounted.Contains(otherNode.WNNode) Then Return
            into.Add(otherNode)
            ' This must come before the recursive call so deeper calls see the node as already
            ' accounted.
            accounted.Add(otherNode.WNNode)
            TraceNodesDFS(otherNode, into, accounted)
        End Sub

        ''' <summary>
        ''' Items are keyed by network element, so two graph nodes sharing one element share a key.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As GNode) As IWaterNode
            Return item.WNNode
        End Function

        Public Sub New()
            MyBase.New(Common.Identified.UniquelyIdentifiedComparer(Of IWaterNode).INSTANCE, 16)
        End Sub
    End Class

    Public Enum ERRS As Integer
        NO_DEMANDS = 0
        INCOMPATIBLE_PERIOD_UNITS = 1
    End Enum

End Class
End Namespace
