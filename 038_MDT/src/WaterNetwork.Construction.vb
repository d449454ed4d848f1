' Builds a WaterNetwork model, either empty or as a deep copy of another network, and defines
' helper types for its diagram and graph. Both constructors create keyed, undo-capable collections
' for pipes, pumps, tanks, valves, reservoirs, junctions and design options, plus a system entity
' and a cost constraint. They then tie the collections and adjust the base model's constraint
' list. BlankNode is a placeholder node for empty diagram spots. GNode and GEdge wrap water nodes
' and pipes as graph vertices and edges. Graph keys GNodes by water node, returns empty nodes for
' unknown keys, and splits itself into connected components.
Imports System.Drawing

Imports MDT.ExtensionMethods

Partial Public Class WaterNetwork : Inherits DRANONO.Model : Implements ISiteEntity

#Region "Fields"

#End Region ' Fields

#Region "Constructors"

    ''' <summary>
    ''' Constructor. Initializes a new, empty, model configuration for a WaterNetwork.
    ''' </summary>
    Public Sub New(s As Site, name As String)
        ' The base constructor runs first and may fill Constraints with a probability and a cost
        ' constraint, which the checks below remove or replace.
        MyBase.New(s, name)
        ' Each collection starts with capacity 8 and sorts its items newest-created first.
        myPipes = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterPipe)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myPumps = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterPump)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myTanks = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterStorageTank)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myValves = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterValve)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myReservoirs = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterReservoir)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myJunctions = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterJunction)(8, Common.Collections.SortType.ByDateCreatedDescending)
        _systemEnt = New WaterSystemEntity(Me) ' Some containers use this, so initialize before auto-adding containers and constraint, which have default send to containers.
        _lStatCache = Nothing
        _TemporaryJunctions = New Common.Collections.List(Of TemporaryWaterJunction)(8)
        ' The default unit system is WNTR; the copy constructor sets this default too, then
        ' overwrites it with the source's system.
        _unitSys = Driver.Units.WNTR
        myDesOpts = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterNetworkDesignOption)(8, Common.Collections.SortType.ByDateCreatedDescending)
        FreezePipeNames = False
        ' The cost constraint is created after _systemEnt and before TieAllCollections runs.
        myCostConstraint = New MDTWaterNetworkCostConstraint(Me)

        ' Runs only once every collection field and the cost constraint have been assigned.
        Call TieAllCollections()
        ' The probability constraint is dropped from the constraint list, so a new network does
        ' not carry it there.
        If MyBase.ProbabilityConstraint IsNot Nothing Then
            MyBase.Constraints.Remove(MyBase.ProbabilityConstraint)
        End If
        ' The base cost constraint is swapped for this class's CostConstraint. The swap happens
        ' only when the base created one; if it did not, no cost constraint is added.
        If MyBase.CostConstraint IsNot Nothing Then
            MyBase.Constraints.Remove(MyBase.CostConstraint)
            MyBase.Constraints.Add(CostConstraint)
        End If
        ' Called last, after the constraint list has been settled.
        Call LoadDummyOption()
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">The object to be copied.</param>
    ''' <param name="copyUID">If set to <c>true</c> [copy uid].</param>
    Public Sub New(copy As WaterNetwork, Optional copyUID As Boolean = False)
        ' Uses the source's site; copy must not be Nothing, since copy.Site is read here.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">The object to be copied.</param>
    ''' <param name="forSite">Specifies the site for which the new object should associate (default same as reference object).</param>
    ''' <param name="copyUID">If set to <c>true</c> [copy uid].</param>
    Public Sub New(copy As WaterNetwork, forSite As Site, Optional copyUID As Boolean = False)
        ' Repeats the empty-network setup so that every collection exists before being filled from
        ' the source.
        MyBase.New(copy, forSite, copyUID)
        myPipes = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterPipe)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myPumps = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterPump)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myTanks = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterStorageTank)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myValves = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterValve)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myReservoirs = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterReservoir)(8, Common.Collections.SortType.ByDateCreatedDescending)
        myJunctions = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterJunction)(8, Common.Collections.SortType.ByDateCreatedDescending)
        _systemEnt = New WaterSystemEntity(Me) ' Some containers use this, so initialize before auto-adding containers and constraint, which have default send to containers.
        _lStatCache = Nothing
        _TemporaryJunctions = New Common.Collections.List(Of TemporaryWaterJunction)(8)
        _unitSys = Driver.Units.WNTR
        myDesOpts = New Common.Databinding.UIDObservableKeyedBindingListWithUndo(Of WaterNetworkDesignOption)(8, Common.Collections.SortType.ByDateCreatedDescending)
        FreezePipeNames = False
        ' The cost constraint is cloned with this network as its owner, passing copyUID through.
        myCostConstraint = DirectCast(If(copy?.myCostConstraint.Clone(Me, copyUID), Nothing), MDTWaterNetworkCostConstraint)
        ' Collections are tied before duplication, so items copied into them go into already-tied
        ' collections.
        Call TieAllCollections()

        ' Each source collection's items are duplicated into the matching new collection, passing
        ' copyUID through.
        Call Me.DuplicateAll(copy.myPipes, myPipes, copyUID)
        Call Me.DuplicateAll(copy.myPumps, myPumps, copyUID)
        Call Me.DuplicateAll(copy.myTanks, myTanks, copyUID)
        Call Me.DuplicateAll(copy.myValves, myValves, copyUID)
        Call Me.DuplicateAll(copy.myReservoirs, myReservoirs, copyUID)
        Call Me.DuplicateAll(copy.myJunctions, myJunctions, copyUID)
        Call Me.DuplicateAll(copy.myDesOpts, myDesOpts, copyUID)
        ' Replaces the temporary system entity created above with a clone of the source's. The
        ' temporary one serves only the steps between its creation and this line.
        _systemEnt = DirectCast(copy._systemEnt.Clone(Me, copyUID), WaterSystemEntity)
        ' Copies the ID mappings gathered while cloning the system entity into this network's map.
        Call Me.IDMapManager.AbsorbFrom(_systemEnt)
        ' When UIDs are not copied, the source's system entity is mapped to the clone's new GUID.
        ' This lets references to the old entity be resolved to the new one.
        If Not copyUID Then Me.IDMapManager(copy._systemEnt) = _systemEnt.GUID

        If MyBase.ProbabilityConstraint IsNot Nothing Then
            MyBase.Constraints.Remove(MyBase.ProbabilityConstraint)
        End If
        If MyBase.CostConstraint IsNot Nothing Then
            MyBase.Constraints.Remove(MyBase.CostConstraint)
            MyBase.Constraints.Add(CostConstraint)
        End If

        ' Overrides the WNTR default with the source network's unit system.
        _unitSys = copy._unitSys

        Call LoadDummyOption()
    End Sub

#End Region  ' Constructors

#Region "Unit System"

    ''' <summary>
    ''' Holds a unit system name that still needs resolving.
    ''' </summary>
    Private Class ResolveData
        Public Sub New()
            ' Do nothing.
        End Sub

        Public Property UnitSystemName As String

        Public ReadOnly Property IsFullyResolved() As Boolean
            Get
                ' An empty or Nothing name means nothing is left to resolve, so a new instance
                ' starts out fully resolved.
                Return String.IsNullOrEmpty(UnitSystemName)
            End Get
        End Property
    End Class

#End Region ' Unit System

#Region "Water Node Entities"

#Region "Blank Node"

    ''' <summary>
    ''' A node that serves as a place-holder in the water network diagram that is not used in the water network.
    ''' </summary>
    Public Class BlankNode : Inherits WaterNodeEntity : Implements IGridComponent

        Public Overrides ReadOnly Property TypeName As String
            Get
                Return _TypeName
            End Get
        End Property
        ''' <summary>
        ''' Shadows the base field so that TypeName reports the blank-node text.
        ''' </summary>
        Private Shadows _TypeName As String = "blank water diagram node"

        ''' <summary>
        ''' Ignores copyUID and returns a fresh blank node on the same network. Location, notes and
        ''' complex option are not carried over.
        ''' </summary>
        Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
            Return New BlankNode(Me.WaterNetwork)
        End Function
        ''' <summary>
        ''' Same as the other Clone, but the new blank node belongs to forWN.
        ''' </summary>
        Public Overrides Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity
            Return New BlankNode(forWN)
        End Function

        ''' <summary>
        ''' Zero minimum connections lets a blank node stand with no pipes attached.
        ''' </summary>
        Public Overrides ReadOnly Property MinConnections As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
            Get
                ' Returns an empty array, so callers can enumerate it without a Nothing check.
                Return New WaterControlAttribute() {}
            End Get
        End Property

        ''' <summary>
        ''' A blank node has no quantities, so there is nothing to convert.
        ''' </summary>
        Public Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As Common.Undoing.IUndoPack = Nothing)
            ' do nothing
        End Sub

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
        ''' Always reports no problem, since blank nodes are routinely created with an empty string
        ''' ID.
        ''' </summary>
        Public Overrides Function CheckStringID() As Common.Logging.LogEntry
            Return Common.Logging.LogEntry.NULL_ENTRY
        End Function

        ''' <summary>
        ''' True only for blank nodes built from an IGridComponent node whose ComplexOption was not
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
            Get
                Return _complexOpt IsNot Nothing
            End Get
        End Property


        ''' <summary>
        ''' The complex option that this component belogs to and is used to create.
        ''' </summary>
        Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
            Get
                Return _complexOpt
            End Get
        End Property
        Private _complexOpt As IComplexOption = Nothing

        Public Overrides Sub Install(into As WaterNetwork, Optional undos As Common.Undoing.IUndoPack = Nothing)
            ' Blank nodes live only in diagrams and graphs; both Install overloads always throw.
            Throw New Common.Exceptions.ApplicationError("Cannot install a blank node into a water network.")
        End Sub
        Public Overrides Sub Install(into As Site, Optional undos As Common.Undoing.IUndoPack = Nothing)
            Throw New Common.Exceptions.ApplicationError("Cannot install a blank node into a site.")
        End Sub

        Public Overrides ReadOnly Property WNTRTypeName As String
            Get
                Return "Blank"
            End Get
        End Property

        Public Sub New(forWN As WaterNetwork)
            ' Blank nodes made from a network get an empty StringID.
            MyBase.New(forWN, "")
        End Sub
        Public Sub New(forWN As WaterNetwork, loc As PointF)
            MyBase.New(forWN, "")
            Me.Location = loc
        End Sub

        ''' <summary>
        ''' Takes the ID and location of the node it stands in for, so the placeholder occupies the
        ''' same spot.
        ''' </summary>
        Public Sub New(forWNNode As IWaterNode)
            MyBase.New(forWNNode.WaterNetwork, forWNNode.StringID)
            Me.Location = forWNNode.Location

            ' Keeps the complex option only when the source node is a grid component.
            Dim complex = TryCast(forWNNode, IGridComponent)
            If complex IsNot Nothing Then
                _complexOpt = complex.ComplexOption
            End If
        End Sub
    End Class

#End Region ' Blank Node

#End Region ' Water Node Entities

#Region "Graph"

    ''' <summary>
    ''' Graph vertex wrapping a water node, with edges split into outgoing and incoming sets.
    ''' </summary>
    Public Class GNode

        Public Property WNNode As IWaterNode
        Public Property NullStatus As INullable.NullStatusEnum
        Public Property OutEdges As Common.Collections.HashSet(Of GEdge)
        Public Property InEdges As Common.Collections.HashSet(Of GEdge)
        Public Property Tag As Object

        Public Shared ReadOnly Property MakeEmpty As GNode
            Get
                ' A vertex with no water node; IsEmpty is True for it.
                Return New GNode(Nothing, INullable.NullStatusEnum.CannotBeNull, Nothing)
            End Get
        End Property

        Public Shared ReadOnly Property MakeEmpty(forNode As IWaterNode) As GNode
            Get
                ' A non-blank node is replaced by a BlankNode with its ID and location. A node
                ' that is already blank is used as it is.
                If Not forNode.IsBlank Then
                    ' The notes record the type and ID of the node the placeholder replaces.
                    Dim notes As String = If(forNode Is Nothing OrElse forNode.IsBlank, "Blank water node", "Blank node representing empty spot for " & Common.Entities.UtilFuncs.GetTypeAndIDString(forNode))
                    Dim blank As New BlankNode(forNode)
                    blank.Notes = notes
                    forNode = blank
                End If
                Return New GNode(forNode, INullable.NullStatusEnum.CannotBeNull, Nothing)
            End Get
        End Property

        Public Shared ReadOnly Property MakeEmpty(forWN As WaterNetwork) As GNode
            Get
                ' The new BlankNode is already blank, so the overload it calls wraps it without
                ' replacing it.
                Return MakeEmpty(DirectCast(New BlankNode(forWN), IWaterNode))
            End Get
        End Property

        Public Shared ReadOnly Property MakeEmpty(forWN As WaterNetwork, loc As PointF) As GNode
            Get
                Return MakeEmpty(DirectCast(New BlankNode(forWN, loc), IWaterNode))
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' Empty means there is no water node at all, or only a blank placeholder.
                Return WNNode Is Nothing OrElse WNNode.IsBlank
            End Get
        End Property

        Public Overrides Function ToString() As String
            If WNNode IsNot Nothing Then
                Return WNNode.StringID
            End If
            Return MyBase.ToString()
        End Function

        Public ReadOnly Property HasEdges As Boolean
            Get
                Return TotalNumEdges > 0
            End Get
        End Property

        ''' <summary>
        ''' Counts both directions; for example, 2 incoming and 1 outgoing edge give 3.
        ''' </summary>
        Public ReadOnly Property TotalNumEdges As Integer
            Get
                Return InEdges.Count + OutEdges.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the one edge only when exactly one exists, looking in the outgoing set first.
        ''' Zero or several edges give Nothing.
        ''' </summary>
        Public ReadOnly Property SinglyConnectedEdge As GEdge
            Get
                Dim numEdges As Integer = TotalNumEdges
                If numEdges = 0 OrElse numEdges > 1 Then
                    Return Nothing
                Else
                    Return If(OutEdges.Count > 0, OutEdges.First(), InEdges.First())
                End If
            End Get
        End Property

        Public ReadOnly Property AllEdges As IEnumerable(Of GEdge)
            Get
                ' A combined view over both edge sets.
                Return Common.Collections.UtilFuncs.MakeMultiCollectionView(Of GEdge)(New Common.Collections.IReadOnlyCollection(Of GEdge)() {OutEdges, InEdges})
            End Get
        End Property

        ''' <summary>
        ''' True when the node has one edge, or when every edge leads to the same neighbour. For
        ''' example, two parallel pipes to B give True; edges to B and C give False. With no edges
        ''' the loop never runs, and the result is True.
        ''' </summary>
        Public ReadOnly Property ConnectsToOnlyOneOtherNode As Boolean
            Get
                If AllEdges.Count() = 1 Then
                    Return True
                End If
                Dim otherNode As GNode = Nothing
                Dim isFirst As Boolean = True
                For Each edge As GEdge In AllEdges
                    ' The first edge fixes the neighbour; any later edge leading elsewhere ends
                    ' the check with False.
                    Dim nextNode As GNode = GetOtherNode(edge)
                    If isFirst Then
                        otherNode = nextNode
                        isFirst = False
                    ElseIf otherNode IsNot nextNode Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns Node1 unless that is this vertex, otherwise Node2. For an edge looping back to
        ''' this vertex, it returns this vertex.
        ''' </summary>
        Private Function GetOtherNode(ofEdge As GEdge) As GNode
            If ofEdge.Node1 IsNot Me Then
                Return ofEdge.Node1
            End If
            Return ofEdge.Node2
        End Function

        Public Sub New(forWNNode As IWaterNode, nullStat As INullable.NullStatusEnum, Optional tagValue As Object = Nothing)
            ' Both edge sets start small (capacity 3), since a network node usually has few pipes.
            OutEdges = New Common.Collections.HashSet(Of GEdge)(3)
            InEdges = New Common.Collections.HashSet(Of GEdge)(3)
            WNNode = forWNNode
            NullStatus = nullStat
            Tag = tagValue
        End Sub
    End Class

    ''' <summary>
    ''' Graph edge wrapping a pipe; Node1 and Node2 are not set by the constructor and must be
    ''' assigned afterwards.
    ''' </summary>
    Public Class GEdge

        Public Property Pipe As WaterPipe
        Public Property Node1 As GNode
        Public Property Node2 As GNode
        Public Property Tag As Object

        Public Overrides Function ToString() As String
            If Pipe IsNot Nothing Then
                Return Pipe.StringID
            End If
            Return MyBase.ToString()
        End Function

        Public Sub New(forPipe As WaterPipe, Optional tagValue As Object = Nothing)
            Pipe = forPipe
            Tag = tagValue
        End Sub
    End Class

    Partial Public Class Graph : Inherits Common.Collections.KeyedCollection(Of IWaterNode, GNode)

        ''' <summary>
        ''' Never fails on a missing key. Nothing gives an empty vertex, and an unknown node gives a
        ''' new blank-wrapped vertex. Neither result is added to the graph.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(ofNode As IWaterNode) As GNode
            Get
                If ofNode Is Nothing Then
                    Return GNode.MakeEmpty
                Else
                    Dim found As GNode = Nothing
                    If Not TryGetItem(ofNode, found) Then
                        Return GNode.MakeEmpty(ofNode)
                    Else
                        Return found
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Find the connected components of this graph.
        ''' </summary>
        Public Function ConnectedComponents() As Common.Collections.IList(Of Graph)
            Dim ccs As New Common.Collections.List(Of Graph)(5) ' Connected components list
            ' Tracks which water nodes already belong to a component, compared by UID.
            Dim added As New Common.Databinding.UIDHashSet(Of IWaterNode)(20)
            For Each n As GNode In Me
                ' Skips vertices without a water node and those already placed in an earlier
                ' component.
                If n.WNNode IsNot Nothing AndAlso Not added.Contains(n.WNNode) Then
                    ' Each new component is seeded with its first unvisited vertex, which is
                    ' marked as added at once.
                    Dim newCC As New Graph From {n}
                    added.Add(n.WNNode)
                    ccs.Add(newCC)
                    ' The traversal extends newCC from n and receives the same added set that this
                    ' loop checks.
                    TraceNodesDFS(n, newCC, added)
                End If
            Next
            Return ccs
        End Function

    End Class

#End Region ' Graph

End Class
