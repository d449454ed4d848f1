' Builds the microgrid's adjacency graph in two stages: nodes are added first, and edges then look
' up their endpoints among those nodes, so a node builder must run before an edge builder on the
' same graph. The graph and the paths found on it feed validation: per-node error checks based on
' edge counts, a sweep for entities that no path touches, and checks that bus entities in a path
' sit on the path's end busses. Event handlers are attached and detached in matching pairs down
' from busses to load sections to their load data sets, so that any load timing or data change
' drops the cached load statistics. Other handlers send string-ID changes to a shared checker,
' give new load constraints the single load tier in use, and cancel spinning reserve values that
' fail a test.
Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

    'Root Level Lists and Collections

    Private Function BuildGraphNodesOnly(inclTransformers As Boolean) As Graph
        Dim g As New Graph
        ' Plain nodes, busses and load sections all get this one status, while specified entities
        ' pass their own NullStatus through AddSpecifiedGraphNodes.
        Dim nullStatus As INullable.NullStatusEnum = INullable.NullStatusEnum.CannotBeNull 'get all nodes
        AddGraphNodes(Me.myNodes, g, nullStatus)
        AddSpecifiedGraphNodes(Me.mySwitches, g)
        ' When inclTransformers is False, transformers get no GNode, so edge builders find no
        ' graph node for them to attach edges to.
        If inclTransformers Then AddSpecifiedGraphNodes(Me.myTransformers, g)
        ' Each bus is added before the generators, storage, UPS units, inverters and load sections
        ' attached to it.
        For Each b As Bus In Me.myBusses
            g.Add(New GNode(b, nullStatus))
            AddSpecifiedGraphNodes(b.DieselGenerators, g)
            AddSpecifiedGraphNodes(b.NaturalGasGenerators, g)
            AddSpecifiedGraphNodes(b.PropaneGenerators, g)
            AddSpecifiedGraphNodes(b.SolarGenerators, g)
            AddSpecifiedGraphNodes(b.WindGenerators, g)
            AddSpecifiedGraphNodes(b.HydroGenerators, g)
            AddSpecifiedGraphNodes(b.Batteries, g)
            AddSpecifiedGraphNodes(b.UninterruptiblePowerSupplies, g)
            AddSpecifiedGraphNodes(b.Inverters, g)
            AddGraphNodes(b.LoadSections, g, nullStatus)
        Next
        Return g
    End Function

    'this builds edges...assumes the nodes are already in the graph too.
    ''' <summary>
    ''' Adjacency settings for normal Path search and placement
    ''' Set the edges in this graph up so that any line that has an insertion at the Fraction=0.0 node insertion location is considered
    ''' to have node1 --> Transformer --> node2 instead of node1 --[LINE]-- node2 in adjacency graph.  
    ''' </summary>
    Private Function BuildGraphEdgesOnly(g As Graph, Optional withReals As IEnumerable(Of MicrogridDesignOptionRealization) = Nothing) As Graph
        ' Edges run from FirstNode to SecondNode: the first endpoint records the edge as outgoing
        ' and the second as incoming. An endpoint that resolves to Nothing leaves the edge
        ' attached on one side only. A fixed line passes its first specification to the edge.
        For Each ln As Line In myLines
            ' A line counts as broken only when a non-empty realization in withReals places a node
            ' insertion on it. With withReals left as Nothing, no line is broken and every
            ' non-null line becomes an edge.
            If IsBrokenLine(ln, withReals) OrElse ln.IsNull Then Continue For
            Dim e As New GEdge(ln, If(ln.IsFixed, ln.Specifications(0), Nothing))
            e.Node1 = g(ln.FirstNode)
            e.Node2 = g(ln.SecondNode)
            If e.Node1 IsNot Nothing Then e.Node1.OutEdges.Add(e)
            If e.Node2 IsNot Nothing Then e.Node2.InEdges.Add(e)
        Next
        Return g
    End Function

    ''' <summary>
    ''' Same as BuildGraphEdgesOnly, except that realizations are never consulted, so lines that
    ''' carry node insertions still become ordinary edges.
    ''' </summary>
    Private Function BuildTransformerBrokenGraphEdgesOnly(g As Graph) As Graph
        For Each ln As Line In myLines
            If ln.IsNull Then Continue For
            Dim e As New GEdge(ln, If(ln.IsFixed, ln.Specifications(0), Nothing))
            e.Node1 = g(ln.FirstNode)
            e.Node2 = g(ln.SecondNode)
            If e.Node1 IsNot Nothing Then e.Node1.OutEdges.Add(e)
            If e.Node2 IsNot Nothing Then e.Node2.InEdges.Add(e)
        Next
        Return g
    End Function

    ''' <summary>
    ''' Returns True at the first match. For example, with one empty realization that inserts on l
    ''' and one non-empty realization that does not, the result is False.
    ''' </summary>
    Private Shared Function IsBrokenLine(l As Line, withReals As IEnumerable(Of MicrogridDesignOptionRealization)) As Boolean
        If withReals Is Nothing Then Return False
        For Each r As MicrogridDesignOptionRealization In withReals
            For Each noIns As MicrogridDesignOptionNodeInsertion In r.MicrogridOption.NodeInsertions
                If noIns.Line Is l AndAlso Not r.IsTheEmptyRealization Then Return True 'assumes all node insertions adjoin lines, which is true as of V1.3.0927.06
            Next
        Next
        Return False
    End Function

    'Creates and returns a new UIDKeyedCollection of the specified type of items from the busses of this Microgrid
    Private Function GetBusItems(Of ObjT As IUniquelyIdentified)(getFunc As Func(Of Bus, IKeyedCollectionWithUndo(Of Guid, ObjT))) As UIDKeyedCollection(Of ObjT)
        ' Starts from a fresh collection and delegates to the accumulating overload.
        Return GetBusItems(getFunc, New UIDKeyedCollection(Of ObjT))
    End Function

    'Copies items to a UIDKeyedCollection from the busses of this Microgrid
    Private Function GetBusItems(Of ObjT As IUniquelyIdentified)(getFunc As Func(Of Bus, IKeyedCollectionWithUndo(Of Guid, ObjT)), into As UIDKeyedCollection(Of ObjT)) As UIDKeyedCollection(Of ObjT)
        ' Busses are visited in myBusses order. Each bus's collection from getFunc is copied into
        ' the caller's collection, which is modified in place and returned, so repeated calls can
        ' fill one target.
        For Each b As Bus In myBusses
            Common.Collections.UtilFuncs.CopyTo(getFunc(b), into)
        Next
        Return into
    End Function

    ''' <summary>
    ''' Each node must have a GNode in g, since FindNodeErrors reads its edge count. A node with
    ''' errors that appears twice across the lists is added twice to errLists, and Dictionary.Add
    ''' throws on the repeated key.
    ''' </summary>
    Private Sub FindAllNodeErrors(g As Graph, ByRef errLists As Dictionary(Of IMicrogridNode, IList(Of ERRS)), ParamArray lists() As IEnumerable(Of IMicrogridNode))
        For Each l As IEnumerable(Of IMicrogridNode) In lists
            For Each n As IMicrogridNode In l
                FindNodeErrors(g(n), n, errLists)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The bus itself and every attached entity group are checked against the path elements.
    ''' </summary>
    Private Sub FindAllNodesNotInPaths(ofBus As Bus, pthElmts As UIDHashSet(Of IEntity), nodesNotInPaths As UIDHashSet(Of IEntity))
        If Not pthElmts.Contains(ofBus) Then nodesNotInPaths.Add(ofBus)
        FindAllNodesNotInPaths(pthElmts, nodesNotInPaths, ofBus.DieselGenerators, ofBus.NaturalGasGenerators, ofBus.SolarGenerators, ofBus.PropaneGenerators, ofBus.WindGenerators, ofBus.HydroGenerators, ofBus.Batteries, ofBus.Inverters, ofBus.UninterruptiblePowerSupplies, ofBus.LoadSections)
    End Sub

    ''' <summary>
    ''' Any entity missing from pthElmts goes into nodesNotInPaths. Membership is all that is
    ''' tested, so list order does not matter.
    ''' </summary>
    Private Sub FindAllNodesNotInPaths(pthElmts As UIDHashSet(Of IEntity), nodesNotInPaths As UIDHashSet(Of IEntity), ParamArray lists() As IEnumerable(Of IEntity))
        For Each l As IEnumerable(Of IEntity) In lists
            For Each n As IEntity In l
                If Not pthElmts.Contains(n) Then nodesNotInPaths.Add(n)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every node gets the caller's nullStatus rather than its own.
    ''' </summary>
    Private Shared Sub AddGraphNodes(fromList As IEnumerable(Of IMicrogridNode), intoGraph As Graph, nullStatus As INullable.NullStatusEnum)
        For Each n As IMicrogridNode In fromList
            intoGraph.Add(New GNode(n, nullStatus)) 'just trusting dictionary class to sort this appropriately for me 'sent the nulstatus to ommit the null nodes 'assuming bus connections here are handled elsewhere
        Next
    End Sub

    ''' <summary>
    ''' A Nothing list is skipped. Each node keeps its own NullStatus and, when fixed, carries its
    ''' first base specification into the graph.
    ''' </summary>
    Private Shared Sub AddSpecifiedGraphNodes(Of T As {ISpecifiedBase, IMicrogridNode})(fromList As IEnumerable(Of T), intoGraph As Graph)
        If fromList IsNot Nothing Then
            For Each n As T In fromList
                intoGraph.Add(New GNode(n, n.NullStatus, If(n.IsFixed, n.BaseSpecifications(0), Nothing))) 'just trusting dictionary class to sort this appropriately for me
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every load-related change handler in this class funnels into this reset of _lStatCache.
    ''' </summary>
    Private Sub ClearLoadStatCache()
        _lStatCache = Nothing
    End Sub

    ''' <summary>
    ''' Object-typed parameters let Visual Basic's relaxed delegate conversion attach this one
    ''' method to events with different argument types.
    ''' </summary>
    Private Sub me_ClearLoadStatCache(sender As Object, args As Object)
        ClearLoadStatCache()
    End Sub

#Region " Event Handlers "

    ''' <summary>
    ''' Subscribes to section add/remove on the bus and then to each section already present.
    ''' RemoveBusHandlers must undo exactly this set, or the bus keeps calling into this Microgrid.
    ''' </summary>
    Private Sub AddBusHandlers(b As Bus)
        AddHandler b.AddedLoadSection, AddressOf bus_AddedLoadSection
        AddHandler b.RemovedLoadSection, AddressOf bus_RemovedLoadSection
        For Each ls As ILoadSection In b.LoadSections
            AddLoadSectionHandlers(ls)
        Next
    End Sub

    Private Sub RemoveBusHandlers(b As Bus)
        RemoveHandler b.AddedLoadSection, AddressOf bus_AddedLoadSection
        RemoveHandler b.RemovedLoadSection, AddressOf bus_RemovedLoadSection
        For Each ls As ILoadSection In b.LoadSections
            RemoveLoadSectionHandlers(ls)
        Next
    End Sub

    ''' <summary>
    ''' The new section is hooked before the cache is cleared, so its later changes also reset the
    ''' statistics.
    ''' </summary>
    Private Sub bus_AddedLoadSection(sender As Bus, args As ModifiedListWithUndoEventArgs(Of ILoadSection))
        AddLoadSectionHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Unhooks the removed section so its later changes no longer clear this cache.
    ''' </summary>
    Private Sub bus_RemovedLoadSection(sender As Bus, args As ModifiedListWithUndoEventArgs(Of ILoadSection))
        RemoveLoadSectionHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Interval, period and their unit changes clear the cache directly. Load data set add/remove
    ''' is handled one level deeper, in the same way busses handle sections.
    ''' </summary>
    Private Sub AddLoadSectionHandlers(ls As ILoadSection)
        AddHandler ls.ChangedInterval, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedPeriod, AddressOf me_ClearLoadStatCache
        AddHandler ls.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        AddHandler ls.AddedLoadDataSet, AddressOf loadSect_AddedTierLoadConfiguration
        AddHandler ls.RemovedLoadDataSet, AddressOf loadSect_RemovedTierLoadConfiguration
        For Each tld As LoadDataWithTier In ls.LoadDataSets
            AddTierLoadConfigurationHandlers(tld)
        Next
    End Sub

    Private Sub RemoveLoadSectionHandlers(ls As ILoadSection)
        RemoveHandler ls.ChangedInterval, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedPeriod, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler ls.AddedLoadDataSet, AddressOf loadSect_AddedTierLoadConfiguration
        RemoveHandler ls.RemovedLoadDataSet, AddressOf loadSect_RemovedTierLoadConfiguration
        For Each tld As LoadDataWithTier In ls.LoadDataSets
            RemoveTierLoadConfigurationHandlers(tld)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors bus_AddedLoadSection for load data sets within a section.
    ''' </summary>
    Private Sub loadSect_AddedTierLoadConfiguration(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        AddTierLoadConfigurationHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Mirrors bus_RemovedLoadSection for load data sets.
    ''' </summary>
    Private Sub loadSect_RemovedTierLoadConfiguration(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        RemoveTierLoadConfigurationHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' The list events are reached through the IRegularPeriodData view of tlc. Any list or stored
    ''' configuration change clears the cache.
    ''' </summary>
    Private Sub AddTierLoadConfigurationHandlers(tlc As LoadDataWithTier)
        AddHandler CType(tlc, IRegularPeriodData).ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        AddHandler CType(tlc, IRegularPeriodData).ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

    Private Sub RemoveTierLoadConfigurationHandlers(tlc As LoadDataWithTier)
        RemoveHandler CType(tlc, IRegularPeriodData).ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        RemoveHandler CType(tlc, IRegularPeriodData).ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

    ''' <summary>
    ''' Only a MicrogridLoadConstraint is touched. When exactly one load tier is in use, the
    ''' constraint receives it inside the same undo pack as the addition. With zero tiers, several
    ''' tiers or Nothing, the constraint is left as added.
    ''' </summary>
    Private Sub me_AddedConstraint(sender As DRANONO.Model, args As Common.Events.ModifiedListWithUndoEventArgs(Of DRANONO.ModelConstraint)) Handles Me.AddedConstraint
        Dim c As MicrogridLoadConstraint = TryCast(args.Item, MicrogridLoadConstraint)
        If c IsNot Nothing Then
            Dim tiers As IReadOnlyCollection(Of LoadTier) = UsedLoadTiers(False)
            If tiers IsNot Nothing AndAlso tiers.Count = 1 Then
                c.LoadTier(args.UndoPack) = tiers(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The proposed value is tested before it is applied, and CancelIfErrors cancels the change
    ''' when TestSpinningReserve reports errors.
    ''' </summary>
    Private Sub me_ChangingSpinningReserve(sender As Microgrid, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingSpinningReserve
        args.CancelIfErrors(Me.TestSpinningReserve(args.NewValue, Nothing))
    End Sub

    'Handles changing string IDs for irreversibly ID'ed Entities
    Private Sub desOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' Each handler here casts the sender to its concrete type and passes the owning collection
        ' and a display label to entity_ChangingStringID. Wiring one to a sender of another type
        ' makes the CType throw.
        UtilFuncs.entity_ChangingStringID(CType(who, MicrogridDesignOption), Me, myDesOpts, "Design Option", args)
    End Sub
    Private Sub line_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Line), Me, myLines, "Line", args)
    End Sub
    Private Sub nodeGroup_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, MicrogridNodeGroup), Me, myGroups, "Group", args)
    End Sub
    Private Sub node_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Node), Me, myNodes, "Node", args)
    End Sub
    Private Sub bus_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Bus), Me, myBusses, "Bus", args)
    End Sub
    Private Sub trans_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Transformer), Me, myTransformers, "Transformer", args)
    End Sub
    Private Sub dTank_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, DieselTank), Me, myDieselTanks, "Diesel Tank", args)
    End Sub
    Private Sub pTank_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, PropaneTank), Me, myPropaneTanks, "Propane Tank", args)
    End Sub
    Private Sub thermLoad_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, ThermalLoad), Me, myThermLoads, "Thermal Load", args)
    End Sub
    Private Sub switch_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, Switch), Me, mySwitches, "Switch", args)
    End Sub
    Private Sub necDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(CType(who, MicrogridNecessitationDependency), Me, myNecDeps, "Dependency", args)
    End Sub

#End Region

    ''' <summary>
    ''' Each item is cloned with this Microgrid as owner, added to into and absorbed by
    ''' IDMapManager. When copyUID is False, the clone has its own GUID, and the map records it
    ''' against the original item so lookups of the original yield the clone's GUID.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {IEntity, IMicrogridEntity})(from As IReadOnlyCollection(Of ET), into As IKeyedCollection(Of Guid, ET), copyUID As Boolean)
        For Each item As ET In from
            Dim newItm As ET = CType(CType(item, IMicrogridEntity).Clone(Me, copyUID), ET)
            into.Add(newItm)
            IDMapManager.AbsorbFrom(newItm)
            If Not copyUID Then IDMapManager(item) = newItm.GUID
        Next
    End Sub

    ''' <summary>
    ''' Create an options group that says "do what I tell you to do"
    ''' </summary>
    Private Sub LoadDummyOption()
        ' Acts only when no local technology options exist, so repeated calls add nothing once any
        ' option is present. The created option holds one suboption tied to Site.
        If LocalTechnologyOptions.Count <= 0 Then
            Dim ito As New DRANONO.ModelTechnologyOption(Me, "DUMMY")
            LocalTechnologyOptions.Add(ito)
            ito.ModelSuboptions.Add(New DRANONO.ModelTechnologySuboption(ito, Me.Site, "Dummy Subopt"))
        End If
    End Sub

    ''' <summary>
    ''' At most two errors are recorded, which matches the list capacity. For example, a non-null
    ''' node with MinConnections 2 and one edge gets only NODE_TOO_FEW_EDGES, while a null node with
    ''' zero edges and MinConnections 1 gets both. Nodes without errors get no entry.
    ''' </summary>
    Private Sub FindNodeErrors(gn As GNode, n As IMicrogridNode, ByRef errLists As Dictionary(Of IMicrogridNode, IList(Of ERRS)))
        Dim edgct As Integer = gn.TotalNumEdges
        Dim nodeErrs As New List(Of ERRS)(2)
        If n.IsNull Then nodeErrs.Add(ERRS.NULL_NODE)
        If edgct < n.MinConnections Then nodeErrs.Add(ERRS.NODE_TOO_FEW_EDGES)
        If nodeErrs.Count > 0 Then errLists.Add(n, nodeErrs)
    End Sub

    'Determine anything not within the paths
    Private Function FindNodesNotInPaths(pths As IEnumerable(Of Path)) As ICollection(Of IEntity)
        ' The capacity of 20 only sizes the sets initially and does not limit them.
        Dim nodesNotInPaths As New UIDHashSet(Of IEntity)(20)
        Dim pathElmts As New UIDHashSet(Of IEntity)(20)
        ' Path endpoints that are Nothing are skipped, and every asset along each path counts as a
        ' path element.
        For Each pth As Path In pths
            If pth.Node1 IsNot Nothing Then pathElmts.Add(pth.Node1)
            If pth.Node2 IsNot Nothing Then pathElmts.Add(pth.Node2)
            For Each ae As IEntity In pth.AllAssets
                pathElmts.Add(ae)
            Next
        Next
        ' Transformers are always checked here, unlike in graph building. Lines are checked too,
        ' so the result mixes nodes and lines.
        FindAllNodesNotInPaths(pathElmts, nodesNotInPaths, Me.myNodes, Me.mySwitches, Me.myTransformers)
        For Each b As Bus In Me.myBusses
            FindAllNodesNotInPaths(b, pathElmts, nodesNotInPaths)
        Next
        For Each l As Line In myLines
            If Not pathElmts.Contains(l) Then nodesNotInPaths.Add(l)
        Next
        Return nodesNotInPaths
    End Function

    ''' <summary>
    ''' The check runs only when at least one path end is a Bus. The log passes through ValidateLog
    ''' before any error is added.
    ''' </summary>
    Private Sub CheckBusEntityConnectivityInPath(pth As Path, Optional errLog As Log = Nothing)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim p As Bus = Nothing
        If TypeOf pth.Node1 Is Bus OrElse TypeOf pth.Node2 Is Bus Then

            ' Each bus entity in the path must belong to one of the path's end busses. For
            ' example, a generator on bus C inside a path from bus A to bus B is reported.
            For Each ae As IEntity In pth.AllAssets
                If TypeOf ae Is IBusEntity Then
                    p = CType(ae, IBusEntity).Bus
                    If p IsNot pth.Node1 AndAlso p IsNot pth.Node2 Then
                        AddBusEntityError(CType(ae, IBusEntity), pth, errLog) 'adds entity has to be connected to another entity
                    End If
                End If
            Next

            ' For example, a path from a battery on bus A to bus B is reported, because the
            ' battery's bus is not the path's bus end.
            If TypeOf pth.Node2 Is Bus AndAlso TypeOf pth.Node1 Is IBusEntity Then
                p = CType(pth.Node1, IBusEntity).Bus
                If p IsNot pth.Node2 Then AddBusEntityError(CType(pth.Node1, IBusEntity), pth, errLog) 'adds IBus has to be connected to Ibus
            End If

            ' Mirror of the previous check with the bus as the first end of the path.
            If TypeOf pth.Node1 Is Bus AndAlso TypeOf pth.Node2 Is IBusEntity Then
                p = CType(pth.Node2, IBusEntity).Bus
                If p IsNot pth.Node1 Then AddBusEntityError(CType(pth.Node2, IBusEntity), pth, errLog) 'adds IBus has to be connected to Ibus
            End If
        End If
    End Sub

End Class
