' Serves as the drag-and-drop template for creating a grid Node from a user-supplied name. When
' the drop lands on empty diagram space, a node is created at the drop point and inserted into the
' microgrid under an undo pack. When it lands on an existing object, the action is passed to
' DispatchDropAction, which uses the target's ExecuteDrop handling. MakeItem is shared with those
' targets, so nodes created either way get a name checked against the microgrid's existing nodes.
Imports Common
Imports Common.Util
Imports Common.Identified
Imports Northwoods.Go

Imports MDT.UtilFuncs

<Serializable()>
Public Class NodeDropRep : Inherits DroppableDiagramItemRep
    Public ReadOnly Property NodeName As String
        Get
            Return MyBase.StringID 'The provided name by the user at the beginning of the drop operation.
        End Get
    End Property
    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        ' The drop position is read in document coordinates from the view's last input rather than
        ' from the drag event.
        Dim docPt As System.Drawing.PointF = onto.gvDiagram.LastInput.DocPoint
        Dim targetNode As GoObject = onto.GetObjectAtPoint(docPt, True, True, True, False)

        If targetNode Is Nothing Then
            Dim m As Microgrid = onto.Microgrid
            Dim n As Node = Me.MakeItem(m)
            n.Location = docPt
            ' The undo pack is built for the node before insertion, so the insert is recorded and
            ' a single undo removes the dropped node.
            Dim undos As Undoing.UndoPack = MakeDropOnMicrogridUndoPack(n)
            m.Nodes.Insert(0, n, undos) 'For some reason, adding to the beginning of the collection is like 30 times+ faster.
        Else
            DispatchDropAction(Of NodeDropRep)(onto, Me, targetNode, evt)
        End If
    End Sub

    Public Function MakeItem(ByVal mg As Microgrid) As Node
        Dim nodeName As String = Me.NodeName
        Dim namenum As Integer = 1
        ' The counter starts at 1, and candidate names are checked against the microgrid's
        ' existing nodes.
        Dim tempName As String = GenerateTempName(Of Node)(nodeName, namenum, mg.Nodes, True, False)

        Return New Node(mg, tempName)
    End Function

    Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Logging.Log)
        ' Permission is delegated to the object under the cursor through the shared dispatcher,
        ' for example NodeDiagramNode's overloads.
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.Node
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return GetTypeName(GetType(Node), "Name")
        End Get
    End Property

    Public Sub New(ByVal newNodeName As String)
        MyBase.New(newNodeName)

    End Sub

End Class
