' Draws a grid Node as a diagram shape and routes diagram actions back to that node. A direct
' reference to the node lets the shape keep working after the node leaves its microgrid. The
' node's ChangedLocation event moves the shape, and label edits write back to the node's StringID.
' The CanBeConnectedTo overloads decide per partner type whether a link is allowed. The
' IsDropEffectAllowed and ExecuteDrop overloads handle bus, node, switch and transformer templates
' dropped onto the node. Optional NodeStatistics decide which result indicators are drawn.
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Util

Imports MDT.UtilFuncs

Public Class NodeDiagramNode : Inherits MDTElectricNode
    Public Sub New(ByVal forNode As Node, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional stats As NodeStatistics = Nothing)
        MyBase.New(forNode, onView, [readOnly])
        Me.myNode = forNode
        ' Statistics may be Nothing, and CreateResultIndicators then draws either a question mark
        ' in read-only mode or nothing at all.
        Me.Statistics = stats

        Initialize()
    End Sub

    'Need to hard-reference myNode because Me.Node will return nothing if it has been removed from the grid.
    Private WithEvents myNode As Node
    Public Property Statistics As NodeStatistics
    Public ReadOnly Property Node() As Node
        Get
            Return myNode
        End Get
    End Property

    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        ' An empty root entry is created, and the node then fills it with its property rows for
        ' the given site realization.
        Dim typeData As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)

        Node.LoadPropertyEntries(typeData, sr)

        Return typeData
    End Function

    Public Overrides Function LoadParameterStudyContextMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        ' Nodes contribute no parameter-study entries, so none are added and the count returned is
        ' zero.
        Return 0
    End Function

    Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        Return 0
    End Function


    Public Overrides Sub CreateResultIndicators(ByVal forSol As SiteUpgradeConfiguration)
        ' Base indicators come first, and ComputeNextIndicatorLocation places each added indicator
        ' after the ones already present. With no statistics and an editable view, nothing extra
        ' is drawn. Statistics without voltage results also add nothing.
        MyBase.CreateResultIndicators(forSol)

        If Statistics Is Nothing Then
            If IsReadOnly Then
                'Draw question mark if we have no statistics and we are read only.
                Me.AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If
        Else
            If Statistics.HasVoltageResults Then
                Me.AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation()))
            End If
        End If
    End Sub


    Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As System.Windows.Forms.Form
        ' This returns no editor when there is no node. Otherwise it opens the nodes form for the
        ' node's microgrid with this node preselected.
        Return If(myNode Is Nothing, Nothing, New frmNodes(myNode.Microgrid, Nothing, sfUtils) With {.InitialSelection = myNode})
    End Function

    Public Overrides Function GetImageString() As String
        Return "Node"
    End Function

    Public Overrides Function GetTooltipText(ByVal dgPt As System.Drawing.PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
        Dim text As String = HTML.Newline(inHtml, 1)
        Dim tab As String = HTML.Tab(inHtml, 1)

        Dim s As String = HTML.Bold(FirstCharUpper(myNode.GetTypeAndIDString), inHtml)
        ' The voltage line is only added when the settings say powerflow will be computed, so the
        ' tooltip otherwise shows just the bold type-and-ID header.
        If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then
            s &= text & tab & HTML.Bold("Voltage: ", inHtml) & VoltageString(myNode.Voltage, "No", "No", Nothing)
        End If

        Return s
    End Function

    Public Overrides Sub DeleteEntity(ByVal undos As Undoing.IUndoPack)
        If myNode IsNot Nothing Then
            ' Removal goes through the node's own microgrid collection and is recorded in undos,
            ' so deleting the shape can be undone.
            myNode.Microgrid.Nodes.Remove(myNode, undos)
        End If
    End Sub

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' The complex-options test runs before the base rules, and any error it reports is
        ' returned without consulting the base class.
        Dim test As Log = MDTGoNode.TestConnectionForComplexOptions(Me, other, Nothing)
        If test.HasErrors Then Return test Else Return MyBase.CanBeConnectedTo(other)
    End Function
    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        ' A node may always be linked to a bus, so an empty log is returned.
        Return MDTGoNode.EMPTY_LOG
    End Function
    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        If other Is Me Then Return MDTGoNode.GetRejectSelfConnectLog(Me) Else Return MyBase.CanBeConnectedTo(other)
    End Function
    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        ' A link is allowed only when the switch reaches zero terminal assets. One or more
        ' connected terminal assets yields an error log instead.
        If FindConnectedTerminalAssets(Of Switch)(other.Switch, False, Nothing).Count() = 0 Then
            Return MDTGoNode.EMPTY_LOG
        Else
            Return MakeErrorLog("A node cannot be connected to a switch that " &
                                "is connected to a terminal asset (not a bus or node).")
        End If
    End Function
    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        ' This applies the same rule as for switches, using the transformer's connected terminal
        ' assets.
        If FindConnectedTerminalAssets(Of Transformer)(other.Transformer, False, Nothing).Count() = 0 Then
            Return MDTGoNode.EMPTY_LOG
        Else
            Return MakeErrorLog("A node cannot be connected to a transformer that " &
                                "is connected to a terminal asset (not a bus or node).")
        End If
    End Function

    Public Overloads Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Logging.Log)
        ' A bus dropped on a node is checked only against the shape's general drop-enabled state.
        Return Me.DropEnabledOnlyTest
    End Function

    Public Overloads Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Logging.Log)
        Return Me.CanCopyOrReplaceOnSameTest(evt)
    End Function

    Public Overloads Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, Undoing.IUndoPack)
        ' The new bus copies the node's voltage before it copies or replaces the node. Both the
        ' node and bus collections are passed so the entity can be moved between them.
        Return Me.ExecuteDropOrReplaceMG(Of Bus, Node)(evt, onto, Me.myNode,
                                                      Function(mg)
                                                          Dim newBus As Bus = droppable.MakeItem(mg)
                                                          newBus.Voltage = myNode.Voltage
                                                          Return newBus
                                                      End Function, onto.Microgrid.Nodes, onto.Microgrid.Busses, Nothing)
    End Function

    Public Overloads Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, Undoing.IUndoPack)
        ' A dropped node is built for the target microgrid and added to its node collection next
        ' to this node.
        Return Me.DoDropOnOtherMG(Of Node, Node)(onto, Me.myNode, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Nodes, Nothing)
    End Function

    Public Overloads Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, Undoing.IUndoPack)
        Return Me.DoDropOnOtherMG(Of Switch, Node)(onto, Me.myNode, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
    End Function

    Public Overloads Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, Undoing.IUndoPack)
        Return Me.DoDropOnOtherMG(Of Transformer, Node)(onto, Me.myNode, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
    End Function


    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Logging.Log)
        Get
            ' A node no longer found in its microgrid's node collection refuses drops. The hard
            ' reference in myNode is what allows this check after removal.
            If Not myNode.Microgrid.Nodes.Contains(myNode) Then Return MakeNoDropOnOptionNode(myNode)
            Return MyBase.IsDropEnabled
        End Get
    End Property

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' The edited label text becomes the node's StringID, keeping model and diagram names in
        ' step.
        myNode.StringID = MyBase.Label.Text
    End Sub

    Private Sub myNode_ChangedLocation(sender As ILocated, args As Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myNode.ChangedLocation
        ' Location is only assigned when it differs, so a change the shape already shows does not
        ' set it again.
        If args.NewValue <> MyBase.Location Then
            MyBase.Location = args.NewValue
        End If
    End Sub

End Class
