Imports System.Linq.Expressions
Imports System.Security
Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports DRANONO

Partial Public Class Microgrid
    Inherits DRANONO.Model

#Region "Fields"

#End Region

#Region "Simple Derivables"

#Region "Member Verifiers"

    ''' <summary>
    ''' Checks to see if there are any loads on the busses of the microgrid or of its design options.
    ''' If not, then an error message is logged.
    ''' </summary>
    ''' <param name="errLog">Log used to track verification progress and issues.
    ''' If null, a new one is created.</param>
    ''' <returns>The log used.</returns>
    ''' <remarks></remarks>
    ''' <seealso cref="LoadSection"></seealso>
    Public Overridable Function CheckHasLoads(
        Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        'Check for loads on busses.
        For Each bs In myBusses
            If bs.HasLoads Then Return errLog 'Return since we just need a single load at any point in time and any bus.
        Next

        'Check for loads on busses in design options.
        For Each opt In myDesOpts
            For Each bOpt In opt.BusOptions
                If bOpt.HasLoads Then Return errLog
            Next
        Next

        'Log error
        LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_LOADS, errLog, Me, Driver.LogEntryRegistry,
                                  FirstCharUpper(Me.GetTypeAndIDString()))
        Return errLog

    End Function

    ''' <summary>
    ''' Checks to see if a microgrid has a cost constraint.
    ''' </summary>
    ''' <param name="errLog">Log used to track verification progress and issues.
    ''' If null, a new one is created.</param>
    ''' <returns>The log used.</returns>
    ''' <remarks></remarks>
    ''' <seealso cref="MicrogridCostConstraint">MicrogridCostConstraint</seealso>
    Public Overrides Function CheckHasCostConstraint(
        Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)
        ' The base check runs, and may log, only when no cost constraint is set. Otherwise the log
        ' is returned untouched.
        If CostConstraint Is Nothing Then MyBase.CheckHasCostConstraint(errLog)
        Return errLog

    End Function

    ''' <summary>
    ''' Checks if the microgrid's available dependencies are fit for assignment.
    ''' </summary>
    ''' <param name="errLog">Log where potential issues are to be recorded. Can be Nothing
    ''' in which case, microgrid issues will not be logged.</param>
    ''' <returns>Entity error log object containing potential issues.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckDependencies(Optional errLog As Log = Nothing) As Log

        ' This passes the log through as given, without ValidateLog. When errLog is Nothing, no
        ' log is created here.
        Return Common.Entities.UtilFuncs.VerifyEntities(myNecDeps, errLog, Nothing)

    End Function

    ''' <summary>
    ''' Checks if the microgrid's available node groups are fit for assignment.
    ''' </summary>
    ''' <param name="errLog">Log where potential issues are to be recorded. Can be Nothing
    ''' in which case, microgrid issues will not be logged.</param>
    ''' <returns>Entity error log object containing potential issues.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckNodeGroups(Optional errLog As Log = Nothing) As Log

        Return Common.Entities.UtilFuncs.VerifyEntities(myGroups, errLog, Nothing)

    End Function

    Public Overridable Function CheckSwitches(Optional errLog As Log = Nothing) As Log

        Return Common.Entities.UtilFuncs.VerifyEntities(mySwitches, errLog, Nothing)

    End Function

    Public Overridable Function CheckTransformers(Optional errLog As Log = Nothing) As Log

        Return Common.Entities.UtilFuncs.VerifyEntities(myTransformers, errLog, Nothing)

    End Function

    ''' <summary>
    ''' Checks the microgrid for dangling paths.
    ''' Detected dangling paths will be logged in the supplied log object.
    ''' </summary>
    ''' <param name="errLog">Log to collect issues.</param>
    ''' <returns>Supplied error log.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckForDanglingPaths(
        Optional errLog As Log = Nothing) As Log

        Dim g As Graph
        Dim pths As IEnumerable(Of Path)
        Dim pathCacheMade As Boolean
        Dim pathEntities As List(Of IEntity)
        Dim dangInfo As Dictionary(Of IMicrogridNode, IList(Of ERRS))
        Dim allBadNodes As ICollection(Of IEntity)
        Dim bs As Bus

        ValidateLog(errLog)

        'Build a graph, collect all paths based on that graph and find all dangling nodes/nulls.
        g = BuildGraph()
        With ResetDefaultPathCache(g, True)
            pths = .Second
            pathCacheMade = .First
        End With
        dangInfo = FindDanglingNodes(g) 'Check for dangling nodes in the graph.
        allBadNodes = FindNodesNotInPaths(pths)

        'Get all the entities that belong to a path.
        pathEntities = New List(Of IEntity)(pths.Count * 4)
        ' The list is only pre-sized at four entities per path. AddRange grows it as needed.
        For Each pth In pths : pathEntities.AddRange(pth.AllAssets) : Next

        'Check for nodes with too few line specifications. 
        For Each bdPair In dangInfo
            'Skip nodes that do not need to be reported. bdPair.Key is a Node.
            ' Skip nodes that are part of any path here. Line with a valid spec is connected to both sides,
            '   therefore will always be part of (non-null-node) path.
            Dim bdNde As IEntity = TryCast(bdPair.Key, IEntity)
            ' Nodes found in no path are reported with their reasons in the loop further down.
            ' Nodes that lie on a path are connected well enough, so both are skipped here to
            ' avoid reporting them twice.
            If allBadNodes.Contains(bdNde) OrElse pathEntities.Contains(bdNde) Then Continue For

            'Get the bus of the node that is reported, if any.
            Dim nodeBus As Bus = TryCast(bdNde, IBusEntity)?.Bus

            'Check for bad lines.
            For Each issueType In bdPair.Value
                LOGENTMGR.AddEntryIf(Of String)(CInt(issueType), errLog, Me, Driver.LogEntryRegistry,
                                      FirstCharUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(bdNde)),
                                      Me.GetTypeAndIDString(),
                                      If(nodeBus IsNot Nothing, "/" & nodeBus.GetTypeAndIDString(), ""),
                                      Pluralize(FirstCharUpper(bdNde.TypeName), False, True), bdPair.Key.MinConnections)
            Next

        Next

        'Check for busses and nulls (not finding all/any paths that contain them).
        For Each badNd In allBadNodes

            'Get an object to use for polymorphic purposes in sentence structuring below.
            Dim rsnObj As Object = badNd
            Dim rsnStr2 As String = ""
            If TypeOf badNd Is IMicrogridNode Then
                'Adjust announcement based on dangling reason.
                Dim nd As IMicrogridNode = DirectCast(badNd, IMicrogridNode)
                ' Nodes with no recorded dangling reason are still reported, with an empty reason.
                If dangInfo.Keys.Contains(nd) Then
                    'The code below organizes all the reasons specified for the node.
                    Dim rsnPtrn As New List(Of String)(8)
                    Dim reasons As IList(Of ERRS) = dangInfo(nd)
                    For Each dexp As ERRS In reasons
                        Select Case dexp
                            Case ERRS.NODE_NO_EDGES
                                rsnPtrn.Add("It is not connected to any lines that have non-null " &
                                            "specifications assigned.")
                            Case ERRS.NODE_TOO_FEW_EDGES
                                ' When the null-node reason is also present, the null
                                ' specification already explains the node, so the sentence about
                                ' possibly not reaching a starting bus is left out.
                                If Not reasons.Contains(ERRS.NULL_NODE) Then
                                    rsnPtrn.Add("It is only connected to one line that has a non-null " &
                                                "specification assigned and therefore may not be " &
                                                "directly/indirectly connected to any path's starting " &
                                                "bus/node. " & Pluralize(FirstCharUpper(badNd.TypeName), False, True) & " " &
                                                "usually have at least 2 connections.")
                                Else
                                    rsnPtrn.Add("It is only connected to one line that has a non-null " &
                                                "specification assigned. " & Pluralize(FirstCharUpper(badNd.TypeName), False, True) & " " &
                                                "usually have at least 2 connections.")
                                End If

                            Case ERRS.NULL_NODE
                                rsnPtrn.Add("It has only the null specification assigned.")
                        End Select
                    Next
                    rsnStr2 = "Possible " & PluralizeIf("reason", rsnPtrn.Count, False, True) &
                              ": " & String.Join(" ", rsnPtrn)
                End If
            ElseIf TypeOf badNd Is Line Then
                '  A dangling issue is never reported in the dangInfo object.
                If DirectCast(badNd, Line).IsNull Then
                    rsnStr2 = "Possible reason: It has only the null specification assigned."
                Else
                    rsnStr2 = "Possible reason: It may not be directly/indirectly connected to any path's starting " &
                              "bus/node. "
                End If
            Else
                rsnStr2 = ""
            End If

            bs = TryCast(badNd, IBusEntity)?.Bus
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NODE_NOT_IN_PATH, errLog, Me, Driver.LogEntryRegistry,
                                    FirstCharUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(DirectCast(rsnObj, IEntity))),
                                    Me.GetTypeAndIDString(),
                                    If(bs Is Nothing, "", "/" & bs.GetTypeAndIDString()),
                                    rsnStr2)
        Next

        'Check for loose generators/loads
        For Each pth In pths
            CheckBusEntityConnectivityInPath(pth, errLog)
        Next

        'Check for duplicate lines for the autogen function to work properly
        FindDuplicateLines(errLog)

        ' Duplicate-line and connectivity checks above use the same paths, so the cache is cleared
        ' only after all of them.
        If pathCacheMade Then ClearDefaultPathCache()

        Return errLog

    End Function

    ''' <summary>
    ''' Checks for paths on the microgrid that can accomodate potential loads have a capacity issue.<para></para>
    ''' Capacity issues will be logged in the supplied log object.
    ''' </summary>
    ''' <param name="errLog">Log to collect issues.</param>
    ''' <returns>Supplied error log.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckForPathCapacityIssues(
        Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)
        Dim pths As IList(Of Path) = UtilFuncs.FilterPaths(Of Bus, IBusEntity)(Me.BuildAllPaths(False), True, True)
        For Each pth In pths

            'Only check problematic paths
            If pth.Lines.Count = 0 AndAlso pth.Transformers.Count = 0 Then Continue For

            'Skip paths that are not over single line/transformers
            If UtilFuncs.FindPaths(pth.Node1, pth.Node2, pths, Nothing).Count > 1 Then Continue For

            'Assign the bus that at least one of the nodes belongs to as the issue attribution.
            Dim bs As Bus = TryCast(pth.Node1, Bus)
            Dim bs1 As Bus = TryCast(pth.Node2, Bus)
            ' If Node1 is not a bus, the issue is attributed to Node2's bus instead.
            If bs Is Nothing Then bs = bs1

            Dim bse1 As IBusEntity = TryCast(pth.Node1, IBusEntity)
            Dim bse2 As IBusEntity = TryCast(pth.Node2, IBusEntity)

            'If nodes don't have only dispatchable generations, then don't have a definite load.
            Dim startEnt As IBusEntity = If(bse1, bse2)

            Dim defLoad As Double = Double.MinValue

            'Check for the bus entities default load.
            Dim ls As LoadSection = TryCast(startEnt, LoadSection)
            If ls IsNot Nothing Then
                ' For a load section, the third load value is the load the path must carry.
                defLoad = ls.LoadValues.Third
            Else
                Dim spbsEnt As ISpecifiedBase = TryCast(startEnt, ISpecifiedBase)
                If spbsEnt Is Nothing Then Continue For

                'Get the maximum only specification capacity.
                For Each spcx In spbsEnt.AllSpecifications

                    Dim gspcx As GeneratorSpec = TryCast(spcx, GeneratorSpec)
                    ' The scan stops at the first specification that is not a GeneratorSpec. Only
                    ' the generator specifications that come before it count towards the maximum.
                    If gspcx Is Nothing Then Exit For

                    defLoad = Math.Max(defLoad, gspcx.Capacity)

                Next

            End If

            'If there is no definite non-spinning reserve load, then there is nothing we can do
            'about potential capacity issues on the path.
            If defLoad < 0 Then Continue For

            'Check for definite rolling reserve issues.
            For Each pthLine In pth.Lines
                'Skip target lines that are connected to more than one path.
                If UtilFuncs.FindAllPaths(pthLine, pths).Count > 1 Then Continue For

                'Only report potential line capacity issues.
                For Each lsp In pthLine.Specifications
                    ' Each under-sized specification logs its own entry. For example, with a load
                    ' of 500 and specifications of 300 and 800, only the 300 specification is
                    ' logged.
                    If lsp.Capacity < defLoad Then _
                        LOGENTMGR.AddEntryIf(Of String)(ERRS.UNDERSIZE_LINE, errLog, Me, Driver.LogEntryRegistry,
                                              FirstCharUpper(pthLine.GetTypeAndIDString()),
                                              "bus " & FirstCharUpper(bs.StringID))
                Next
            Next
            For Each pthTrans In pth.Transformers
                If UtilFuncs.FindAllPaths(pthTrans, pths).Count > 1 Then Continue For
                'Only report potential transformer capacity issues.
                For Each tspc In pthTrans.Specifications
                    If tspc.Capacity < defLoad Then _
                        LOGENTMGR.AddEntryIf(Of String)(ERRS.UNDERSIZE_TRANSFORMER, errLog, Me, Driver.LogEntryRegistry,
                                              FirstCharUpper(pthTrans.GetTypeAndIDString()),
                                              "bus " & FirstCharUpper(bs.StringID))
                Next
            Next

        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Checks for response functions only if the microgrid offers more than a single design to search.
    ''' </summary>
    ''' <param name="errLog">Log to collect issues.</param>
    ''' <returns>Supplied error log.</returns>
    Public Overrides Function CheckHasResponseFunctions(Optional errLog As Log = Nothing) As Log

        ' With a search space of fewer than two designs there is nothing to choose between, so the
        ' base check for response functions is skipped.
        If Not (ComputeSizeOfSearchSpace() < 2L) Then Return MyBase.CheckHasResponseFunctions(errLog)
        Return errLog

    End Function

    ''' <summary>
    ''' Verifies the completeness/usability of the microgrid by checking its components.
    ''' Returns the supplied/created log object with any issues found.
    ''' </summary>
    ''' <param name="errLog">Log to collect issues. If Nothing, add one.</param>
    ''' <returns>The provided/created log object at the end of the operation.</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

        ' The three caches are built before the checks so that each check reuses them instead of
        ' rebuilding paths. The Finally block clears only the caches created here, even if a check
        ' throws.
        Dim pathCacheMade As Boolean = ResetPathCacheWithOptions(True).First
        Dim stdPathCacheMade As Boolean = ResetDefaultPathCache(True).First
        Dim stdAssetPathCacheMade = ResetDefaultAssetPathCache(True).First

        Try
            'Run all checks.
            errLog = MyBase.VerifyUsability(errLog)

            CheckLines(errLog)
            CheckNodes(errLog)
            CheckBusses(errLog)
            CheckHasLoads(errLog)
            CheckSwitches(errLog)
            CheckPaths(errLog)
            CheckVoltageAreas(errLog)
            CheckTransformers(errLog)
            CheckDesignOptions(errLog)
            CheckDieselTanks(errLog)
            CheckPropaneTanks(errLog)
            CheckDependencies(errLog)
            CheckSpinningReserve(errLog)
            CheckThermalLoads(errLog)
            CheckMinRunningFossilGenerators(errLog)
        Finally
            If pathCacheMade Then _
                ClearPathCacheWithOptions()
            If stdPathCacheMade Then _
                ClearDefaultPathCache()
            If stdAssetPathCacheMade Then _
                ClearDefaultAssetPathCache()
        End Try

        Return errLog
    End Function
#End Region

#Region "Nav"

#Region "Paths"

#Region "Computed"

    Public Function BuildAllVoltageAreas(withReals As IEnumerable(Of MicrogridDesignOptionRealization)) _
        As IList(Of VoltageArea)

        Return BuildAllVoltageAreas(BuildTransformerBrokenGraph(withReals))

    End Function

    Public Function BuildAllVoltageAreas(withOpts As IEnumerable(Of MicrogridDesignOption)) _
        As IList(Of VoltageArea)

        Return BuildAllVoltageAreas(BuildTransformerBrokenGraph(withOpts))
    End Function

    Public Function BuildAllVoltageAreas(withOpts As IEnumerable(Of MicrogridDesignOption),
                                         withReals As IEnumerable(Of MicrogridDesignOptionRealization)) _
        As IList(Of VoltageArea)

        Return BuildAllVoltageAreas(BuildTransformerBrokenGraph(withOpts, withReals))

    End Function

    Public Function BuildAllVoltageAreas() As IList(Of VoltageArea)
        Return BuildAllVoltageAreas(BuildTransformerBrokenGraph())
    End Function

    Public Function BuildAllVoltageAreas(g As Graph) As IList(Of VoltageArea)

        'Get all connected components in the microgrid graph.
        Dim cmpnts As IList(Of Graph) = g.ConnectedComponents()

        Dim vas As New List(Of VoltageArea)(cmpnts.Count)

        ' The counter starts at 1 only for the area names. Components without paths are skipped
        ' without renumbering, so components 1 and 3 become "Voltage Area 1" and "Voltage Area 3".
        For ctr As Integer = 1 To cmpnts.Count

            Dim cpths As IList(Of Path) = BuildAllPaths(cmpnts(ctr - 1), True)
            If cpths.Count > 0 Then vas.Add(New VoltageArea(Me, "Voltage Area " & ctr, cpths))

        Next

        Return vas

    End Function
    ''' <summary>
    ''' Builds all paths that exist in the microgrid for the sepcified design option realization.
    ''' </summary>
    ''' <param name="withReals"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BuildAllPaths(withReals As IEnumerable(Of MicrogridDesignOptionRealization)) _
        As IList(Of Path)

        Return BuildAllPaths(BuildGraph(withReals))

    End Function
    ''' <summary>
    ''' Builds all paths that exist in the microgrid for the specified design option. 
    ''' </summary>
    ''' <param name="withOpts">A list of specific design options to use in path 
    ''' realization after identification and building.</param>
    ''' <returns>A list of graph paths.</returns>
    ''' <remarks></remarks>
    Public Function BuildAllPaths(withOpts As IEnumerable(Of MicrogridDesignOption)) As IList(Of Path)

        Return BuildAllPaths(BuildGraph(withOpts))

    End Function
    ''' <summary>
    ''' Builds all paths that exist in the microgrid for the specified design options and a chosen
    ''' sample realization for each of the options.
    ''' </summary>
    ''' <param name="withOpts">A selection of design options to be considered while realizing the graph.</param>
    ''' <param name="withReals">A selection of design option realizations to be considered while realizing the graph.
    ''' A realization for the design option containing it is assumed. There should be one realization per design option
    ''' if an
    ''' option
    ''' is included with other options that may require a realization of the same design option.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BuildAllPaths(withOpts As IEnumerable(Of MicrogridDesignOption),
                                  withReals As IEnumerable(Of MicrogridDesignOptionRealization)) As IList(Of Path)

        Return BuildAllPaths(BuildGraph(withOpts, withReals))

    End Function
    ''' <summary>
    ''' Builds all paths that exist in the microgrid. 
    ''' </summary>
    ''' <returns>A list of paths.</returns>
    ''' <remarks>The paths are filtered to contain valid Path objects only.</remarks>
    Public Function BuildAllPaths(Optional forceRebuild As Boolean = False) As IList(Of Path)

        ' The cached list itself is returned, not a copy. This overload only reads the cache and
        ' never fills it.
        If Not forceRebuild AndAlso _defPthCache IsNot Nothing Then Return _defPthCache

        Return BuildAllPaths(BuildGraph())

    End Function

    ''' <summary>
    ''' Builds all paths that exist in specified graph.
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="isTransBroken">Enables to build 
    ''' paths that considers voltage boundaries.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BuildAllPaths(g As Graph, Optional isTransBroken As Boolean = False) As IList(Of Path)

        Dim retList As New List(Of Path)(150)
        ' This set is passed to every FindPaths call in both passes below, so all the calls share
        ' it.
        Dim golbPtrnGrp As New HashSet(Of Integer)(
            150)

        If g Is Nothing Then g = BuildGraph()

        Dim nonPathMGE As New UIDHashSet(Of IUniquelyIdentified)(g.Count)

        'Build all the paths by examining each node.
        For Each nd As GNode In g

            ' Every node is reset to 1 here. Only nodes marked 2 by TagNullPathNodes are then
            ' skipped in the second pass, whatever tag an earlier run left behind.
            nd.Tag = 1

            'Start paths from intermediate nodes (and from voltage nodes when broken at transformers).
            If TypeOf nd.MGNode Is Node OrElse (isTransBroken AndAlso
                                                   TypeOf nd.MGNode Is IVoltageNode) Then

                Dim sz As Integer = retList.Count
                UtilFuncs.FindPaths(nd, retList, golbPtrnGrp)
                ' Only the paths added by this call are scanned, starting from the list size
                ' recorded before it.
                For ctr = sz To retList.Count - 1
                    AddAllItems(retList(ctr), nonPathMGE)
                Next

            ElseIf nd.IsEmpty Then
                nonPathMGE.Add(nd.MGNode)
            End If

        Next

        'Return the list of paths
        If nonPathMGE.Count >= g.Count Then Return retList

        'If there are nodes that are on 'loose ends' that are not touched/part of the 
        '   above paths, then, look for them here and build path sections 
        '   starting from them so that all paths in the microgrid can be collected.
        'Mark all path nodes that are already included in the above paths.
        TagNullPathNodes(retList, g, 2)
        For Each nd As GNode In g
            If CInt(nd.Tag) = 2 OrElse nd.MGNode Is Nothing Then
                Continue For
            End If
            ' Loose-end nodes are not reached from any intermediate node, so their path sections
            ' are built from the node itself.
            If Not nonPathMGE.Contains(nd.MGNode) Then UtilFuncs.FindPathsFromIntermediate(
                nd, retList, golbPtrnGrp)
        Next

        Return retList

    End Function
    ''' <summary>
    ''' Creates a list of those nodes that have fewer than their minimum number 
    ''' of connections as specified by the graph.
    ''' </summary>
    ''' <returns>Dict object containing info about dangling node.</returns>
    ''' <remarks></remarks>
    Public Function FindDanglingNodes() As Dictionary(Of IMicrogridNode, IList(Of ERRS))
        Return FindDanglingNodes(BuildGraph())
    End Function

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Provides a quick reckoning of whether or not there is anything pre-existing 
    ''' or planned within this microgrid.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' This is true only when all ten member collections are empty. A microgrid holding
            ' only a design option or a dependency is not empty.
            Return myBusses.Count = 0 AndAlso
                   mySwitches.Count = 0 AndAlso
                   myLines.Count = 0 AndAlso
                   myTransformers.Count = 0 AndAlso
                   myNodes.Count = 0 AndAlso
                   myDieselTanks.Count = 0 AndAlso
                   myPropaneTanks.Count = 0 AndAlso
                   myThermLoads.Count = 0 AndAlso
                   myDesOpts.Count = 0 AndAlso
                   myNecDeps.Count = 0
        End Get
    End Property
#End Region

#Region "Simplification"

    ''' <summary>
    ''' Removes empty nodes and lines that are at the ends of each path 
    ''' and connects the busses directly.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SimplifyNetwork()

        ' The graph is built once, before any line or node is removed, so every route is traced
        ' against the network as it stood at the start.
        Dim g As Graph = BuildGraph()
        ' The set is sized for every bus and node, since either kind can be marked as handled.
        Dim proc As New UIDHashSet(Of Node)(Busses.Count + Nodes.Count)
        Dim undos As New UndoPack(
            "Simplify all paths by removing lines and intermediate empty nodes.", ICompoundUndoable.BehaviorType.Sequential)
        Dim targets As New List(Of UtilFuncs.Route)(512)
        Dim nonEmptyRtes As Integer
        Dim totLinesConsolidated As Integer


        'Gather pathlets from busses that are not already considered.
        Dim ctr As Integer = 0
        'Don't go beyond the original bus count.
        While ctr < Busses.Count
            Dim bs As Bus = Busses(ctr)
            ctr += 1
            'Skip this bus if it was already included as a route-part in 
            '    previously collected route.
            If proc.Contains(bs) Then Continue While

            Dim rte = UtilFuncs.TraceSingleEmptyRoute(bs, g)

            'Either the bus will be collapsed, or the path would
            '     already be optimized (contains at most one line).
            If rte Is Nothing OrElse rte.Items.Count <= 3 Then
                ' Short or missing routes are marked as handled so they are not traced again.
                proc.Add(bs)
            Else : targets.Add(rte)
            End If
        End While

        'Gather pathlets from nodes that are not already considered.
        ctr = 0
        'Don't go beyond the original node count.
        While ctr < Nodes.Count
            Dim nd As Node = Nodes(ctr)
            ctr += 1
            'Skip this node if it was already included as a route-part in 
            '    previously collected route.
            If proc.Contains(nd) Then Continue While

            Dim rte = UtilFuncs.TraceSingleEmptyRoute(nd, g)

            'Either the node will be collapsed, or the path would
            '     already be optimized (contains at most one line).
            If rte Is Nothing OrElse rte.Items.Count <= 3 Then
                proc.Add(nd)
            Else : targets.Add(rte)
            End If
        End While

        nonEmptyRtes = 0
        totLinesConsolidated = 0
        Dim totIntermNds As Integer = 0
        Dim totINmGLines As Integer = 0

        'Simplify each route to remove duplicate lines and intermediate
        '    nodes and transformers.
        For Each rte In targets
            ' Every route records into the same sequential undo pack, so a single undo can revert
            ' the whole simplification in order.
            Dim t_ = SimplifyRoute(rte, undos)
            ' Only routes that actually removed something count towards the totals reported in the
            ' event.
            If t_.Item1 > 0 OrElse t_.Item2 > 0 OrElse t_.Item3 > 0 Then

                nonEmptyRtes += 1
                totLinesConsolidated += t_.Item1
                totINmGLines += t_.Item3
                totIntermNds += t_.Item2

            End If
        Next

        'Raise event to let whoever is listening to catch and do whatever.
        RaiseEvent OnNetworkSimplified(Me, New SimplifyNetworkEventArgs(
                                      nonEmptyRtes, totLinesConsolidated,
                                      totINmGLines, totIntermNds))

    End Sub

    ''' <summary>
    ''' Simplifies the specified route assuming it belongs to a microgrid. <para></para>
    ''' If the route contains more than two nodes, then, for contained lines
    ''' the following steps are taken:<br></br>
    ''' 1) removes all lines except the first line and increase the first line length
    ''' to be the sum of all removed lines, then; <br></br>
    ''' 2) maps the start and end nodes of the first line to the start and end nodes
    ''' of the route; <br></br>
    ''' 3) Finally, removes all intermediate nodes or busses<para></para>
    ''' </summary>
    ''' <param name="rte">The route to simplify.</param><param name="undos">The optional undo pack
    ''' to be used in tracking the changes.</param>
    ''' <returns>The numbers of lines, busses and nodes that were 
    ''' removed in the above process.
    ''' </returns>
    Public Function SimplifyRoute(rte As UtilFuncs.Route,
                      Optional undos As IUndoPack = Nothing _
                      ) As (Integer, Integer, Integer)

        If rte Is Nothing Then Return (0, 0, 0)
        ' Fewer than four items means there is at most one line, so there is nothing to merge.
        If rte.Items.Count <= 3 Then Return (0, 0, 0)

        Dim totlen As Double = 0
        Dim firstLine As Line = Nothing
        Dim Nd1 As IMicrogridNode = TryCast(rte.Items.FirstOrDefault, IMicrogridNode)
        Dim Nd2 As IMicrogridNode = TryCast(rte.Items.LastOrDefault, IMicrogridNode)
        ' Both ends of the route must be microgrid nodes. Otherwise nothing is changed and all
        ' counts are zero.
        If Nd1 Is Nothing OrElse Nd2 Is Nothing Then Return (0, 0, 0)
        Dim mg As Microgrid = Nd1.Microgrid
        ' Removal goes through the first end's microgrid, so both ends must belong to that same
        ' microgrid.
        If mg IsNot Nd2.Microgrid Then Throw New ApplicationError(
            "An attempt was made to simplify a route between two nodes that belong to " &
                     "different microgrids.")

        ' Without a supplied pack, changes are still recorded in a local pack, but it is not
        ' returned to the caller.
        If undos Is Nothing Then undos = New UndoPack(
            "Simplify all paths by removing lines and intermediate empty nodes.", ICompoundUndoable.BehaviorType.Sequential)

        Dim consLines As Integer = 0, nmgLines As Integer = 0,
            impNodes As Integer = 0, totRemove As Integer = 0

        For Each itm In rte.Items

            Dim ln As Line = TryCast(itm, Line)
            If ln IsNot Nothing Then

                ' If a line is no longer in this microgrid, processing stops and returns the
                ' counts so far. The first line's length and end nodes are then left unchanged.
                If Not mg.Lines.Contains(ln) Then Return (consLines, nmgLines, impNodes)

                ' The total includes the first line, so it takes the combined length. For example,
                ' lines of 100, 250 and 50 leave one line of length 400.
                totlen += ln.Length
                If firstLine Is Nothing Then
                    firstLine = ln
                Else
                    'Remove the line from the microgrid directly, since it won't be closing any
                    '   loops.
                    ln.Microgrid.Lines.Remove(ln, undos)
                    totRemove += 1 : consLines += 1
                End If

            Else

                Dim ndd As IMicrogridNode = TryCast(itm, IMicrogridNode)
                ' The route's two end nodes are kept. Intermediate busses count towards the second
                ' tuple value and intermediate nodes towards the third.
                If ndd IsNot Nothing AndAlso ndd IsNot Nd1 AndAlso ndd IsNot Nd2 Then

                    Dim bs As Bus = TryCast(ndd, Bus)
                    If bs IsNot Nothing Then
                        If Not mg.Busses.Contains(bs) Then _
                            Return (consLines, nmgLines, impNodes)
                        mg.Busses.Remove(bs, undos) : totRemove += 1 : nmgLines += 1
                    Else
                        Dim nd As Node = TryCast(ndd, Node)
                        If nd IsNot Nothing Then
                            If Not mg.Nodes.Contains(nd) Then _
                                Return (consLines, nmgLines, impNodes)
                            mg.Nodes.Remove(nd, undos) : totRemove += 1 : impNodes += 1
                        End If
                    End If

                End If

            End If

        Next

        firstLine.Length(undos) = totlen

        'If the remaining line already connects both ends of the route, then nothing else to do.
        If firstLine.Connects(Nd1, Nd2) Then Return (consLines, nmgLines, impNodes)
        'Can't simply connect two ends. Choose none violating directions of two.
        If firstLine.ConnectsTo(Nd1) Then
            firstLine.OtherNode(Nd1, undos) = Nd2
        ElseIf firstLine.ConnectsTo(Nd2) Then
            firstLine.OtherNode(Nd2, undos) = Nd1
        Else
            ' FirstNode(undos) sets the line's first node. Its second node is set
            ' next.
            firstLine.FirstNode(undos) = Nd1 : firstLine.SecondNode(undos) = Nd2
        End If
        'Get Rid of the name on the line (if it was not added to specified group).
        firstLine.ResetToDefaultName(undos)

        Return (consLines, nmgLines, impNodes)

    End Function

#End Region

End Class
