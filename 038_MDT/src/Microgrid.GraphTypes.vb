Option Strict On
Option Explicit On

Imports System.Drawing

Imports C = Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Models
Imports Common.Random
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.Assertions
Imports Common.Util.Formats
Imports Common.Validating

Partial Public Class Microgrid
    Inherits DRANONO.Model

#Region "Fields"

    Public Property FreezeLineNames As Boolean = False

#End Region 'Fields

#Region "Constructors"

    Public Sub New(copy As Microgrid, forSite As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID) 'this will happen after creating these pieces
        'with regards to adding MG-specific constraints, etc. But adding subobjects triggers
        'functions, so their constraints would be missing names etc.
        myCostConstraint = DirectCast(copy?.myCostConstraint.Clone(Me, copyUID), MDTModelCostConstraint)

        ' This runs before any DuplicateAll call, so the collections are set up before copies
        ' are added.
        TieAllCollections()

        ' Name checking stays off while the sub-collections are copied in bulk. The Finally
        ' turns it back on even if a copy throws. copy must not be Nothing here, because
        ' copy.myNodes and the later fields are read directly.
        SuspendNameChecking()
        Try
            'the other root level entities should always get added fine...
            Me.DuplicateAll(copy.myBusses, myBusses, copyUID)
            Me.DuplicateAll(copy.myNodes, myNodes, copyUID)
            Me.DuplicateAll(copy.myLines, myLines, copyUID)
            Me.DuplicateAll(copy.mySwitches, mySwitches, copyUID)
            Me.DuplicateAll(copy.myTransformers, myTransformers, copyUID)
            Me.DuplicateAll(copy.myDieselTanks, myDieselTanks, copyUID)
            Me.DuplicateAll(copy.myPropaneTanks, myPropaneTanks, copyUID)
            Me.DuplicateAll(copy.myDesOpts, myDesOpts, copyUID)
            Me.DuplicateAll(copy.myNecDeps, myNecDeps, copyUID)
            Me.DuplicateAll(copy.myGroups, myGroups, copyUID)
            Me.DuplicateAll(copy.myThermLoads, myThermLoads, copyUID)
        Finally
            ResumeNameChecking()
        End Try

        'remove the probability constraint...not used in microgrid
        If Me.ProbabilityConstraint IsNot Nothing Then _
            Constraints.Remove(ProbabilityConstraint)

        ' These two settings are copied after the sub-collections and the base model have been
        ' set up.
        _spinReserve = copy._spinReserve
        _minRunningFossilGens = copy._minRunningFossilGens
        LoadDummyOption()
    End Sub

#End Region 'Constructors

#Region "Types"

    ''' <summary>
    ''' A temporary "node" used for forming the diagram. These will never be actually added
    ''' to the microgrid and should not be reported by iterators.
    ''' </summary>
    Public Class BlankNode
        Inherits MicrogridNodeEntity
        Implements IGridComponent

        Public Sub New(forMG As Microgrid)
            MyBase.New(forMG, "")
        End Sub

        Public Sub New(forMG As Microgrid, loc As PointF)
            MyBase.New(forMG, "")
            Me.Location = loc
        End Sub

        ''' <summary>
        ''' A blank node for representing an existing, real node.
        ''' </summary>
        ''' <param name="forMGNode"></param>
        Public Sub New(forMGNode As IMicrogridNode)
            ' The StringID is taken from the real node, so the placeholder carries the same ID
            ' in the diagram.
            MyBase.New(forMGNode.Microgrid, forMGNode.StringID)
            Me.Location = forMGNode.Location 'plop onto same location
            Dim hasComplex As IGridComponent = TryCast(forMGNode, IGridComponent)
            ' The complex option is taken only when the real node is an IGridComponent.
            ' Otherwise it stays Nothing and IsInComplexOption is False.
            If hasComplex IsNot Nothing Then _complex = hasComplex.ComplexOption
        End Sub

        Private _complex As IComplexOption

        Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
            Get
                Return _complex
            End Get
        End Property

        Public Overrides ReadOnly Property TypeName As String
            Get
                Return _typeName
            End Get
        End Property

        Private ReadOnly _typeName As String = "blank diagram node"

        ''' <summary>
        ''' The clone is a fresh blank node on this node's microgrid. Location, notes and
        ''' complex option are not carried over.
        ''' </summary>
        Public Overrides Function Clone(Optional copyUID As Boolean = False) As C.Entities.IEntity
            Return New BlankNode(Me.Microgrid)
        End Function

        Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
            Return New BlankNode(forMG)
        End Function

        Public Overrides ReadOnly Property MinConnections As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsTerminal As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsBlank As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Blank nodes skip string ID validation.
        ''' </summary>
        Public Overrides Function CheckStringID() As LogEntry
            Return LogEntry.NULL_ENTRY
        End Function

        Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
            Get
                Return Me.ComplexOption IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The ownership check always passes, because blank nodes are never owned by the
        ''' microgrid.
        ''' </summary>
        Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
            Return C.Logging.UtilFuncs.ValidateLog(errLog)
        End Function

        ''' <summary>
        ''' Throwing here keeps placeholder nodes out of a microgrid's collections.
        ''' </summary>
        Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
            Throw New ApplicationError("Cannot install a blank node into a microgrid.")
        End Sub

        Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
            Throw New ApplicationError("Cannot install a blank node into a site.")
        End Sub

    End Class

    ''' <summary>
    ''' Containers that will be added as nodes to a graph, to overcome the repeated
    ''' getting-in-the-way of ocx/nullable stuff.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GNode

        Public Sub New(forMGNode As IMicrogridNode, nullStat As INullable.NullStatusEnum, Optional tag As Object = Nothing)
            MGNode = forMGNode
            NullStatus = nullStat
            Me.Tag = tag
        End Sub

        ''' <inheritdoc cref="MakeEmpty(IMicrogridNode)"/>
        Public Shared ReadOnly Property MakeEmpty As GNode
            Get
                ' This has no MGNode at all. IsEmpty is True, and ConnectedComponents skips
                ' it.
                Return New GNode(Nothing, INullable.NullStatusEnum.CannotBeNull)
            End Get
        End Property

        ''' <summary>
        ''' Creates a new empty GNode  with no links or data.
        ''' </summary>
        ''' <returns></returns>
        Public Shared ReadOnly Property MakeEmpty(forNode As IMicrogridNode) As GNode
            Get
                ' forNode must not be Nothing. A node that is already blank is wrapped as it
                ' is. A real node is replaced by a BlankNode at its location, so the result's
                ' IsEmpty is True either way.
                If Not forNode.IsBlank Then
                    Dim emptyNote As String = If(forNode Is Nothing OrElse forNode.IsBlank, "Blank microgrid node", "Blank node representing empty spot for " & C.Entities.UtilFuncs.GetTypeAndIDString(forNode))
                    forNode = New BlankNode(forNode) With {.Notes = emptyNote}
                End If
                Return New GNode(forNode, INullable.NullStatusEnum.CannotBeNull)
            End Get
        End Property

        ''' <inheritdoc cref="MakeEmpty(IMicrogridNode)"/>
        Public Shared ReadOnly Property MakeEmpty(forMG As Microgrid) As GNode
            Get
                Return New GNode(New BlankNode(forMG), INullable.NullStatusEnum.CannotBeNull)
            End Get
        End Property

        ''' <inheritdoc cref="MakeEmpty(IMicrogridNode)"/>
        Public Shared ReadOnly Property MakeEmpty(forMG As Microgrid, loc As PointF) As GNode
            Get
                Return New GNode(New BlankNode(forMG, loc), INullable.NullStatusEnum.CannotBeNull)
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return MGNode Is Nothing OrElse MGNode.IsBlank
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return If(MGNode IsNot Nothing, MGNode.StringID, MyBase.ToString)
        End Function

        Public ReadOnly Property HasEdges As Boolean
            Get
                Return TotalNumEdges > 0
            End Get
        End Property


        ''' <summary>
        ''' Both sets are HashSets, so an edge counts once per direction it is stored in.
        ''' </summary>
        Public ReadOnly Property TotalNumEdges As Integer
            Get
                Return InEdges.Count + OutEdges.Count
            End Get
        End Property

        ''' <summary>
        ''' Get the single edge to which this node is attached; otherwise, nothing.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property SinglyConnectedEdge() As GEdge
            Get
                ' With 0 edges or 2 or more edges there is no single edge. For example, a node
                ' with one in edge and one out edge returns Nothing.
                Select Case TotalNumEdges
                    Case 0, Is > 1 : Return Nothing
                    Case Else
                        '1 on one end, or the other
                        Return If(OutEdges.Count > 0, OutEdges.First, InEdges.First)
                End Select
            End Get
        End Property

        Public ReadOnly Property AllEdges As IEnumerable(Of GEdge)
            Get
                Return C.Collections.UtilFuncs.MakeMultiCollectionView(Of GEdge)({OutEdges, InEdges})
            End Get
        End Property

        Public ReadOnly Property ConnectsToOnlyOneOtherNode As Boolean
            Get
                ' A single edge returns True at once. With no edges the loop does not run, so
                ' the result is also True. Parallel edges to one neighbour still count as one
                ' other node, because neighbours are compared by reference.
                If AllEdges.Count = 1 Then
                    Return True
                End If
                Dim otherNode As GNode = Nothing
                Dim first As Boolean = True
                For Each edge In AllEdges
                    Dim oNode As GNode = GetOtherNode(edge)
                    If first Then
                        otherNode = oNode
                        first = False
                    ElseIf otherNode IsNot oNode Then
                        Return False
                    End If
                Next

                Return True
            End Get
        End Property

        ''' <summary>
        ''' For a self-loop, where Node1 and Node2 are both Me, this returns Node2, which is Me.
        ''' </summary>
        Private Function GetOtherNode(ofEdge As GEdge) As GNode
            Return If(ofEdge.Node1 IsNot Me,
                      ofEdge.Node1,
                      ofEdge.Node2)
        End Function

        Public Property MGNode As IMicrogridNode

        Public Property NullStatus As INullable.NullStatusEnum

        Public Property OutEdges As New HashSet(Of GEdge)(3)
        Public Property InEdges As New HashSet(Of GEdge)(3)

        ''' <summary>
        ''' A place for data related to interpretting the diagram that doesn't fit into an
        ''' edge or node construct. This data is specific to each instance of a graph.
        ''' </summary>
        ''' <returns></returns>
        Public Property Tag As Object

    End Class

    ''' <summary>
    ''' Container that will be added as an edge to a graph, to overcome the repeated
    ''' getting-in-the-way of ocx/nullable stuff.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GEdge

        Public Property Line As Line

        Public Property Node1 As GNode

        Public Property Node2 As GNode

        ''' <summary>
        ''' A place for data related to interpretting the diagram that doesn't fit into an
        ''' edge or node construct. This data is specific to each instance of a graph.
        ''' </summary>
        ''' <returns></returns>
        Public Property Tag As Object

        Public Property Color As Color

        Public Overrides Function ToString() As String
            Return If(Line IsNot Nothing, Line.StringID, MyBase.ToString)
        End Function

        ''' <summary>
        ''' From the given node, returns the node attached to the other side of this edge.
        ''' If the node given is not attached to this edge, null is returned.
        ''' </summary>
        ''' <param name="fromNode"></param>
        ''' <returns></returns>
        Default Public ReadOnly Property OtherNode(fromNode As GNode) As GNode
            Get
                ' For a self-loop both ends are fromNode, so Node2 (fromNode itself) is
                ' returned.
                If fromNode Is Node1 Then
                    Return Node2
                ElseIf fromNode Is Node2 Then
                    Return Node1
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Sub New(forLine As Line, Optional tag As Object = Nothing, Optional color As Color = Nothing)
            Me.Line = forLine
            Me.Tag = tag
            Me.Color = color
        End Sub

    End Class

    ''' <summary>
    ''' A set of converted microgrid items to a different entity type, easier to manage
    ''' for graph-type/network algorithms.
    ''' </summary>
    Public Class Graph
        Inherits C.Collections.KeyedCollection(Of IMicrogridNode, GNode)

        Public Sub New()
            ' The comparer matches nodes by unique ID rather than by reference. The initial
            ' capacity is 16.
            MyBase.New(C.Identified.UniquelyIdentifiedComparer(Of IMicrogridNode).INSTANCE, 16)
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Gets the graph node linked to the specific node. If it doesn't exist, a new one
        ''' will be created.
        ''' </summary>
        ''' <param name="ofNode"></param>
        ''' <returns></returns>
        Default Public Overloads ReadOnly Property Item(ofNode As IMicrogridNode) As GNode
            Get
                If ofNode Is Nothing Then Return GNode.MakeEmpty
                Dim retVal As GNode = Nothing
                ' A missing node gets a new empty GNode that is not added to the graph, so two
                ' lookups of the same absent node return different instances. Nothing is
                ' handled here because MakeEmpty(forNode) reads forNode.IsBlank first.
                Return If(TryGetItem(ofNode, retVal), retVal, GNode.MakeEmpty(ofNode))
            End Get
        End Property

        ''' <summary>
        ''' Each component is a new Graph holding the same GNode instances, not copies. Their
        ''' edges are left as they are. Nodes reached through an edge are included even if they
        ''' were never in this graph. GNodes whose MGNode is Nothing start no component.
        ''' </summary>
        Public Function ConnectedComponents() As IList(Of Graph)
            Dim ccs As New List(Of Graph)(5)
            Dim accounted As New UIDHashSet(Of IMicrogridNode)(Count)
            For Each node As GNode In Me 'probably not started at start, but will eventually get there...
                If node.MGNode Is Nothing OrElse accounted.Contains(node.MGNode) Then Continue For 'already handled this one
                'handles an unhandled node, make a new cc and follow it...
                Dim cc As New Graph()
                cc.Add(node)
                accounted.Add(node.MGNode)
                ccs.Add(cc)
                'follow its links
                TraceNodesDFS(node, cc, accounted)
            Next
            Return ccs
        End Function

        ''' <summary>
        ''' The recursion depth grows with the longest chain of nodes followed.
        ''' </summary>
        Private Shared Sub TraceNodesDFS(fromNode As GNode, into As Graph, accounted As ICollection(Of IMicrogridNode))
            'depth first search via links
            For Each edge In fromNode.OutEdges
                AccountAndTraceNode(fromNode, into, accounted, edge)
            Next
            For Each edge In fromNode.InEdges
                AccountAndTraceNode(fromNode, into, accounted, edge)
            Next
        End Sub

        ''' <summary>
        ''' Each neighbour is added at most once, keyed by UID. For a self-loop toNode is
        ''' fromNode, which is already accounted, so it is skipped.
        ''' </summary>
        Private Shared Sub AccountAndTraceNode(fromNode As GNode, into As Graph, accounted As ICollection(Of IMicrogridNode), edge As GEdge)
            Dim toNode = If(edge.Node1 Is fromNode, edge.Node2, edge.Node1)
            If toNode.MGNode IsNot Nothing AndAlso Not accounted.Contains(toNode.MGNode) Then
                into.Add(toNode)
                accounted.Add(toNode.MGNode)
                TraceNodesDFS(toNode, into, accounted)
            End If
        End Sub

        ''' <summary>
        ''' Items are keyed by their MGNode, which the constructor compares by unique ID.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As GNode) As IMicrogridNode
            Return item.MGNode
        End Function

#End Region 'Methods

    End Class

    Public Class SimplifyNetworkEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The parameter order is routes, lines, nodes, busses, which differs from the order
        ''' the properties are declared in.
        ''' </summary>
        Public Sub New(numRoutesRemoved As Integer, numLinesRemoved As Integer, numNodesRemoved As Integer, numBussesRemoved As Integer)
            Me.NumRoutesRemoved = numRoutesRemoved
            Me.NumLinesRemoved = numLinesRemoved
            Me.NumNodesRemoved = numNodesRemoved
            Me.NumBussesRemoved = numBussesRemoved
        End Sub

        Public Property NumLinesRemoved As Integer

        Public Property NumNodesRemoved As Integer

        Public Property NumBussesRemoved As Integer
        Public Property NumRoutesRemoved As Integer
    End Class

#End Region 'Types

End Class
