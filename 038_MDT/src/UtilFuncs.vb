Option Strict On

Imports System.IO
Imports System.Math
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports DRANONO
Imports System.Drawing.Drawing2D
Imports C = Common.Util.Constants
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.DotMath
Imports Common.Util
Imports Common.Drawing
Imports System.Drawing
Imports Common.Entities
Imports Common.IO.Reading
Imports Common.Logging
Imports Common.Numerics
Imports Common.Numerics.DotMath
Imports Common.Undoing
Imports Common.Math
Imports MDT.MDTUtil
Imports MDT.ShapeFiles
Imports MDT.OtherDataRecordTypes
Imports Common.Windows
Imports System.Runtime.InteropServices
Imports System.Text.Json
Imports Common.Units
Imports Common.Units.Color
Imports Common.Units.Managed
Imports Common.Units.Conversions
Imports System.Windows.Interop
Imports MDT.MDTUtil.ShapeFiles.LoadMap
Imports Common.Math.Algebra
Imports JSON = System.Text.Json

Partial Public Module UtilFuncs

    Public ReadOnly MIXED_VOLTAGE As New System.Numerics.Complex(-1, 0)
    Public ReadOnly NO_VOLTAGE As New System.Numerics.Complex(-2, 0)

    Private ReadOnly EMPTY_RECT As New RectangleF(New PointF(Single.MinValue, Single.MinValue), New SizeF(0, 0))

    ''' <summary>
    ''' Sorts ascending by LoadTier.Priority. Equal priorities compare as 0, so their relative order
    ''' depends on the sort that uses this.
    ''' </summary>
    Public ReadOnly LTP_COMP_FUNC As Func(Of LoadDataWithTier, LoadDataWithTier, Integer) =
        Function(v1 As LoadDataWithTier, v2 As LoadDataWithTier) As Integer
            Return v1.LoadTier.Priority.CompareTo(v2.LoadTier.Priority)
        End Function

    Public ReadOnly EMPTY_LOG As New Log


    ''' <summary>
    ''' Returns the string value of <paramref name="value"/>.
    ''' If <paramref name="value"/> is NaN, then
    ''' <paramref name="alt"/> is returned instead.
    ''' If <paramref name="trans"/> is given, then it is used to convert
    ''' <paramref name="value"/> to a string.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Function NaNValueStr(value As Double, Optional trans As Func(Of Double, String) = Nothing, Optional alt As String = "----") As String
        ' NaN is tested first, so trans is never called with NaN.
        If Double.IsNaN(value) Then
            Return alt
        ElseIf trans Is Nothing Then
            Return value.ToString()
        Else
            Return trans(value)
        End If
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="entity"/> can immediately be isolated via
    ''' switches or interconnnection switches.  This function returns False if:
    ''' <see cref="IBusEntity.Bus">entity</see> is not
    ''' in any bus; 
    ''' any path from <see cref="IBusEntity.Bus">entity</see>
    ''' to the bus containing the root node in the microgrid does not have a switch.
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <returns></returns>
    Public Function IsDisconnectable(entity As IBusEntity) As Boolean

        ' A missing entity, microgrid or bus gives False rather than an exception.
        If entity Is Nothing Then Return False
        Dim node = TryCast(entity, IMicrogridNode)
        If node Is Nothing Then Return False
        Dim mg = node.Microgrid
        If mg Is Nothing Then Return False
        Dim selBus = entity.Bus
        If selBus Is Nothing Then Return False

        Dim allPaths = mg.BuildAllPaths(False)
        Dim pathsFromSel = FindAllPaths(entity, selBus, allPaths)
        ' A bus with no paths at all passes this loop, so the result is True.
        For Each pth In pathsFromSel
            If pth.Switches.Count = 0 Then
                Return False
            End If
        Next

        Return True

    End Function


    ''' <summary>
    ''' If <paramref name="undos"/> is Nothing, then a new <see cref="UndoPack"/> 
    ''' is created to encompass all undoables.
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <param name="undos"></param>
    ''' <returns></returns>
    Public Function MakeDisconnectable(entity As IBusEntity,
                                              Optional undos As IUndoPack = Nothing) As IReadOnlyList(Of Switch)

        Dim res As New List(Of Switch)
        If entity Is Nothing Then Return res
        Dim node = TryCast(entity, IMicrogridNode)
        If node Is Nothing Then Return res
        Dim mg = node.Microgrid
        If mg Is Nothing Then Return res
        Dim selBus = entity.Bus
        If selBus Is Nothing Then Return res

        Dim allPaths = mg.BuildAllPaths(False)
        Dim pathsFromSel = FindAllPaths(entity, selBus, allPaths)
        ' With no paths the returned list is empty and no UndoPack is created.
        If pathsFromSel.Count = 0 Then Return res
        Dim pathsToFix As New List(Of Path)(pathsFromSel.Count)
        For Each pth In pathsFromSel
            If pth.Switches.Count = 0 Then pathsToFix.Add(pth)
        Next

        ' The pack is created only after the early exits, so calls that change nothing never make
        ' one.
        If undos Is Nothing Then undos = New UndoPack($"Make {entity.GetTypeAndIDString()} disconnectable.", CType(1, ICompoundUndoable.BehaviorType))

        'First install switches and interconnnection switches in paths with none
        While pathsToFix.Count > 0
            ' A Nothing result, meaning no line on the path touches node, adds nothing to res.
            Dim sw = InstallNearestSwitch(pathsToFix(0), node, undos)
            If sw IsNot Nothing Then res.Add(sw)
            ' All paths are recomputed rather than removing only the fixed one, because one new
            ' switch can lie on several paths.
            pathsToFix.Clear()
            allPaths = mg.BuildAllPaths(True)
            pathsFromSel = FindAllPaths(entity, selBus, allPaths)
            For Each pth In pathsFromSel
                If pth.Switches.Count = 0 Then pathsToFix.Add(pth)
            Next
        End While

        Return res

    End Function

    ''' <summary>
    ''' Installs a new <see cref="Switch"/> on <paramref name="onPth"/>
    ''' at a <see cref="Line"/> that is connected directly to <paramref name="nearestTo"/>.
    ''' If no such line exists, then Nothing is returned.
    ''' </summary>
    ''' <param name="onPth"></param>
    ''' <param name="nearestTo"></param>
    ''' <param name="undos"></param>
    ''' <returns></returns>
    Public Function InstallNearestSwitch(onPth As Path,
                                                nearestTo As IMicrogridNode,
                                                Optional undos As IUndoPack = Nothing) As Switch

        If undos Is Nothing Then undos = New UndoPack($"Install new switch to make {onPth.GetTypeAndIDString()} disconnectable.", CType(1, ICompoundUndoable.BehaviorType))

        Dim mg = nearestTo.Microgrid
        ' The switch goes on the first line, in the path's order, that touches nearestTo. Later
        ' candidates are ignored.
        For Each ln In onPth.Lines
            If ln.ConnectsTo(nearestTo) Then
                'Install a new switch on ln near nearestTo.
                Dim p1 = ln.FirstNode.Location
                Dim p2 = ln.SecondNode.Location
                ' This is the midpoint of the line: ends at (0,0) and (10,4) give (5,2).
                Dim midPt = New PointF((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
                Dim sw As New Switch(mg, Global.Common.Identified.UtilFuncs.GenerateTempName("Switch ", 1, mg.Switches, False, False)) With {.Location = midPt}
                ' The switch joins the microgrid before it is dropped on the line, and both steps
                ' are recorded in undos.
                mg.Switches.Add(sw, undos)
                ' This updates onPth itself, so the caller's path object reports the new switch.
                onPth.AddSwitch(sw)
                DropAssetOnLine(sw, ln, undos)
                Return sw
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Computes the location to drop a <see cref="INode"/> <paramref name="toDrop">
    ''' </paramref> onto <paramref name="droppedOn"/>.  Returns the 
    ''' location in the space of the map of the grid connected to 
    ''' <paramref name="droppedOn"/>.
    ''' The computed location is the first point, on rings spiralling outward from
    ''' <paramref name="droppedOn"/>'s <see cref="INode.Location"/>, for which
    ''' <paramref name="collisionTest"/> returns False.
    ''' </summary>
    ''' <param name="toDrop"></param>
    ''' <param name="droppedOn"></param>
    ''' <returns></returns>
    Public Function ComputeDropLocation(toDrop As INode,
                                               droppedOn As INode,
                                               collisionTest As Func(Of PointF, Boolean)) As PointF

        Dim dlLoc = droppedOn.Location 'Location of node on which toDrop is being dropped

        'Perpetual spiral algorithm adapted from 
        'https://stackoverflow.com/questions/3276288/how-do-i-create-a-perfect-spiral-algorithm

        Const radiusInc = 90.0R 'For real.
        ' The first ring has radius 90 and 8 candidates 45° apart, starting at 0°, which is
        ' directly along +X from droppedOn.
        Dim radius = radiusInc
        Dim angleInc = PI / 4
        Dim angle = 0.0R
        Dim numItemsPerRing = 2 * PI / angleInc
        Dim numItemsInRing = 0

        ' The only exit is collisionTest returning False. If every point collides, this loop never
        ' ends.
        While True

            Dim offSize = New SizeF(CSng(radius * Cos(angle)), CSng(radius * Sin(angle)))
            Dim candidate = droppedOn.Location + offSize
            If collisionTest(candidate) Then
                angle += angleInc
                numItemsInRing += 1

                ' numItemsPerRing is a Double. 2π/(π/4) gives 8, and each halving of angleInc
                ' doubles it, so rings hold 8, 16 and 32 candidates at radius 90, 180 and 270.
                If numItemsInRing >= numItemsPerRing Then
                    'Beginning new ring
                    radius += radiusInc
                    angleInc /= 2
                    numItemsPerRing = 2 * PI / angleInc
                    numItemsInRing = 0
                    ' A new ring starts at the halved angle. For example, ring two tries 22.5°
                    ' first, which offsets it from the first ring's 0° spoke.
                    angle = angleInc
                End If

            Else
                Return candidate
            End If
        End While

    End Function

    ''' <summary>
    ''' Rearranges all objects in <paramref name="toArrange"/> in a star
    ''' configuration centered at <paramref name="aboutNode"/>.  By default, 
    ''' each star is centered at <paramref name="aboutNode"/> and has 8 rays.
    ''' If <paramref name="undos"/> is Nothing, then a new <see cref="UndoPack"/> is created
    ''' to encapsulate all changes.
    ''' </summary>
    ''' <param name="aboutNode"></param>
    ''' <param name="toArrange"></param>
    ''' <param name="undos"></param>
    ''' <param name="radiusInc">The radial distance between nodes to be arranged.</param>
    ''' <param name="numItemsPerRing">Nodes arranged in a star will consist of rings,
    ''' each of which have <paramref name="numItemsPerRing"/> nodes arranged in a regular 
    ''' polygon with <paramref name="numItemsPerRing"/> sides.</param>
    Public Sub ArrangeInStar(aboutNode As INode,
                                    toArrange As IEnumerable(Of INode),
                                    Optional undos As IUndoPack = Nothing,
                                    Optional radiusInc As Double = 90,
                                    Optional numItemsPerRing As Integer = 8)

        'Code adapted from . . .
        'https://stackoverflow.com/questions/3276288/how-do-i-create-a-perfect-spiral-algorithm

        If undos Is Nothing Then undos = New UndoPack($"Arrange items in a star around {aboutNode.ToString()}")

        ' The center is captured once. If aboutNode is itself in toArrange, moving it does not
        ' shift the center for the remaining nodes.
        Dim nodeLoc = aboutNode.Location

        Dim radius = radiusInc
        Dim angle = 0.0R
        ' This uses floating division, so the result equals 2π/numItemsPerRing even for odd
        ' counts: 8 gives π/4 and 8 items, and 7 gives 2π/7 and 7 items. numItemsPerRing must be
        ' greater than zero.
        Dim angleInc = PI / (numItemsPerRing / 2)
        Dim itemsPerRing = 2 * PI / angleInc
        Dim numItemsInRing = 0

        For Each nd In toArrange

            Dim offSize = New SizeF(CSng(radius * Cos(angle)), CSng(radius * Sin(angle)))
            ' Every move is recorded in the same undos pack.
            nd.Location(undos) = nodeLoc + offSize
            angle += angleInc
            numItemsInRing += 1

            ' Each new ring is one radiusInc wider and holds twice as many nodes. With the
            ' defaults that is 8 at radius 90, 16 at 180 and 32 at 270.
            If numItemsInRing >= itemsPerRing Then
                'Beginning new ring
                radius += radiusInc
                angleInc /= 2
                itemsPerRing = 2 * PI / angleInc
                numItemsInRing = 0
                ' A new ring starts at angleInc rather than at 0, so its first node sits between
                ' the spokes of the previous ring.
                angle = angleInc
            End If
        Next

    End Sub

    ''' <summary>
    ''' Attempts to trace a single empty <see cref="Route"/> in <paramref name="graph"/>
    ''' starting from <paramref name="fromNode"/>.  Returns the empty <see cref="Route"/>.
    ''' If such an empty route is not possible, then Nothing is returned.
    ''' </summary>
    ''' <param name="fromNode">The node from which to begin tracing.</param>
    ''' <param name="graph">If Nothing, then a graph on <paramref name="fromNode"/>'s
    ''' <see cref="Microgrid"/> is generated and stored in <paramref name="graph"/>.</param>
    Public Function TraceSingleEmptyRoute(fromNode As IMicrogridNode,
                                                 Optional ByRef graph As Microgrid.Graph = Nothing) As Route
        ' Passing Nothing for toNode means the trace has no fixed end node.
        Return TraceSingleEmptyRoute(fromNode, Nothing, graph)
    End Function

    ''' <summary>
    ''' Attempts to trace a single empty <see cref="Route"/> in <paramref name="graph"/>
    ''' starting from <paramref name="fromNode"/> and ending at <paramref name="toNode"/>.
    ''' Returns the empty <see cref="Route"/>.
    ''' If such an empty route is not possible, then Nothing is returned.
    ''' </summary>
    ''' <param name="fromNode">The node from which to begin tracing.</param>
    ''' <param name="toNode">The node at which the trace ends.</param>
    ''' <param name="graph">If Nothing, then a graph on <paramref name="fromNode"/>'s
    ''' <see cref="Microgrid"/> is generated and stored in <paramref name="graph"/>.</param>
    Public Function TraceSingleEmptyRoute(fromNode As IMicrogridNode,
                                                 toNode As IMicrogridNode,
                                                 Optional ByRef graph As Microgrid.Graph = Nothing) As Route

        If fromNode Is Nothing Then Return Nothing
        Dim mg = fromNode.Microgrid
        ' Nodes in different microgrids never share a route.
        If toNode IsNot Nothing AndAlso toNode.Microgrid IsNot mg Then Return Nothing
        ' The built graph goes back to the caller through the ByRef parameter, so it can be reused
        ' on later calls.
        If graph Is Nothing Then graph = mg.BuildGraph()

        Dim gNode = graph(fromNode)
        If gNode.IsEmpty Then Return Nothing
        ' endNode stays Nothing when no toNode is given.
        Dim endNode = If(toNode Is Nothing, Nothing, graph(toNode))
        If endNode IsNot Nothing AndAlso endNode.IsEmpty Then Return Nothing

        Dim selNodes As New UIDHashSet(Of IMicrogridNode)(8) From {fromNode}
        Dim newRoute As New Route
        newRoute.Items.Add(fromNode)

        TraceToNextSelNodes(gNode, endNode, graph, selNodes, newRoute)

        ' Only this overload calls ArrangeRouteNodes. TraceBetweenNodes returns the route as
        ' traced.
        ArrangeRouteNodes(newRoute, graph)

        Return newRoute

    End Function

    ''' <summary>
    ''' Attempts to trace a single <see cref="Route"/> in <paramref name="graph"/>
    ''' starting from <paramref name="fromNode"/> and ending at <paramref name="toNode"/>.
    ''' Returns the empty <see cref="Route"/>.
    ''' If such a route is not possible, then Nothing is returned.
    ''' </summary>
    ''' <param name="fromNode"></param>
    ''' <param name="toNode"></param>
    ''' <param name="graph"></param>
    ''' <returns></returns>
    Public Function TraceBetweenNodes(fromNode As IMicrogridNode,
                                             toNode As IMicrogridNode,
                                             graph As Microgrid.Graph) As Route

        ' Unlike TraceSingleEmptyRoute, this method does not check for Nothing arguments or that
        ' both nodes share a microgrid, and graph must be supplied.
        Dim gNode = graph(fromNode)
        If gNode.IsEmpty Then Return Nothing
        Dim endNode = graph(toNode)
        If endNode.IsEmpty Then Return Nothing

        Dim selNodes As New UIDHashSet(Of IMicrogridNode)(8) From {fromNode}
        Dim newRoute As New Route
        newRoute.Items.Add(fromNode)

        TraceToNextSelNodes(gNode, endNode, graph, selNodes, newRoute)

        Return newRoute

    End Function


    ''' <summary>
    ''' Trace the bus topology from <paramref name="fromNode"/> along <paramref name="alongEdge"/>.  
    ''' Returns the node at which a <see cref="GEdge"/> that is not in <paramref name="allLines"/>
    ''' is encountered.
    ''' </summary>
    ''' <param name="fromNode"></param>
    ''' <param name="allLines"></param>
    ''' <returns></returns>
    Public Function TraceFrom(fromNode As Microgrid.GNode,
                                     alongEdge As Microgrid.GEdge,
                                     g As Microgrid.Graph,
                                     allNodes As ICollection(Of IMicrogridNode),
                                     allLines As ICollection(Of Line),
                                     Optional blackLines As ICollection(Of Line) = Nothing) As Microgrid.GNode

        Dim curNode = alongEdge(fromNode)
        ' alongEdge(fromNode) gives the node at the far end of the edge. When that node is not in
        ' allNodes, the trace does not advance.
        If Not allNodes.Contains(curNode.MGNode) Then Return fromNode
        ' One blackLines set is shared by every recursive call, so each line is walked at most
        ' once over the whole trace. The set is created here only on the outermost call.
        If blackLines Is Nothing Then blackLines = New UIDHashSet(Of Line)(16)
        ' Marking the line before recursing keeps the trace from walking straight back over the
        ' edge it arrived on.
        blackLines.Add(alongEdge.Line)

        For Each ge In curNode.AllEdges
            If Not blackLines.Contains(ge.Line) Then
                Dim farNode = TraceFrom(curNode, ge, g, allNodes, allLines, blackLines)
                ' If any branch runs outside allNodes, the whole trace stops and reports fromNode,
                ' not the farthest node reached.
                If Not allNodes.Contains(farNode.MGNode) Then Return fromNode
                ' The For Each list is taken from curNode.AllEdges once, when the loop starts.
                ' Later passes still walk the original node's edges, but they hand the reassigned
                ' curNode to the recursive call as its origin.
                curNode = farNode
            End If
        Next

        Return curNode
    End Function

    Public ReadOnly Property IsACustomDistribution(dist As IDistribution) As Boolean
        Get
            ' Returns True both for a raw custom distribution and for one that is already wrapped.
            Return dist IsNot Nothing AndAlso (TypeOf dist Is CustomDistributionBase OrElse TypeOf dist Is CustomDistributionWrapper)
        End Get
    End Property

    Public Function WrapCustomDistributionIfNeeded(dist As IDistribution) As IDistribution
        Dim cDist = TryCast(dist, CustomDistributionBase)
        ' Only a CustomDistributionBase is wrapped. Any other value, including Nothing, comes back
        ' unchanged.
        If cDist IsNot Nothing Then Return New CustomDistributionWrapper(cDist)

        Return dist
    End Function


    Public ReadOnly Property IsACustomTimeGenerator(dist As FragilityCurve.ITimeGenerator) As Boolean
        Get
            Return dist IsNot Nothing AndAlso (TypeOf dist Is CustomTimeGeneratorBase OrElse TypeOf dist Is CustomTimeGeneratorWrapper)
        End Get
    End Property

    Public Function WrapCustomTimeGeneratorIfNeeded(dist As FragilityCurve.ITimeGenerator) As FragilityCurve.ITimeGenerator
        Dim cDist = TryCast(dist, CustomTimeGeneratorBase)
        ' Only a CustomTimeGeneratorBase is wrapped. Any other value, including Nothing, comes
        ' back unchanged.
        If cDist IsNot Nothing Then Return New CustomTimeGeneratorWrapper(cDist)

        Return dist
    End Function


    Public Function MakeErrorLog(msg As String) As Log
        Return New Log(CType(9, LogCategories), msg)
    End Function

    Public Function GetRejectSelfConnectLog(node As IEntity) As Log
        Return MakeErrorLog(node.TypeName.MakeAorAnPhrase(node.TypeNameIsAcronym()).FirstCharUpper() &
                            " cannot be connected directly to itself.")
    End Function

    Public Function GetRejectSameTypeConnectLog(Of NodeT As IEntity)(node As NodeT) As Log
        Return MakeErrorLog(node.TypeName.MakeAorAnPhrase(node.TypeNameIsAcronym()).FirstCharUpper() &
                                   " cannot be connected directly to another of its kind.")
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="n"/> is an <see cref="TMO.AndNode"/> whose
    ''' value is not a <see cref="MissionFunction"/>, or if <paramref name="n"/> 
    ''' is not a top-level node in a mission and has a descendant with the 
    ''' aforementioned property.
    ''' </summary>
    ''' <param name="n"></param>
    ''' <returns></returns>
    Public Function IsMissionLevelOperatorNode(n As ITreeNode(Of Object)) As Boolean
        If n Is Nothing Then Return False
        ' When walking upward, reaching a mission function top first means the node belongs to a
        ' mission function, so it is not mission level.
        If IsMissionFunctionTopNode(n) Then Return False
        If IsMissionTopNode(n) Then Return True
        ' Reaching the root, where the parent is Nothing, without finding a mission top gives
        ' False.
        Return IsMissionLevelOperatorNode(n.ParentNode)
    End Function


    ''' <summary>
    ''' If <paramref name="node"/> is a mission top node,
    ''' then the <see cref="Mission"/> instance that <paramref name="node"/>
    ''' belongs to is returned.  Otherwise, Nothing is returned.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function FindMissionOfTopNode(node As ITreeNode(Of Object)) As Mission
        Dim m = TryCast(node, DRANONO.AndNode)
        If m Is Nothing Then Return Nothing

        ' Matches by reference against each mission's MissionFunctions node in
        ' Driver.INSTANCE.Site.
        For Each mis In Driver.INSTANCE.Site.Missions
            If mis.MissionFunctions Is m Then Return mis
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="node"/> is a mission top node.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function IsMissionTopNode(node As ITreeNode(Of Object)) As Boolean
        Return FindMissionOfTopNode(node) IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="n"/> is a <see cref="TMO.AndNode"/> whose
    ''' value is a <see cref="MissionFunction"/> instance, or if <paramref name="n"/> 
    ''' has a descendant with the aforementioned property.
    ''' </summary>
    ''' <param name="n"></param>
    ''' <returns></returns>
    Public Function IsMissionFunctionLevelOperatorNode(n As ITreeNode(Of Object)) As Boolean
        If n Is Nothing Then Return False
        If IsMissionFunctionTopNode(n) Then Return True
        Return IsMissionFunctionLevelOperatorNode(n.ParentNode)
    End Function

    ''' <summary>
    ''' If <paramref name="node"/> is a mission function top node,
    ''' then the <see cref="MissionFunction"/> instance that <paramref name="node"/>
    ''' belongs to is returned.  Otherwise, Nothing is returned.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function FindMissionFunctionOfTopNode(node As ITreeNode(Of Object)) As MissionFunction
        ' node must not be Nothing. Any node whose Value is not a MissionFunction yields Nothing.
        Return TryCast(node.Value, MissionFunction)
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="node"/> is the top node
    ''' of a mission function tree.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function IsMissionFunctionTopNode(node As ITreeNode(Of Object)) As Boolean
        ' An AndNode with no Value counts only when it is the TopNode of one of the site's mission
        ' functions. This check scans every mission function by reference.
        If TypeOf node Is DRANONO.AndNode AndAlso node.Value Is Nothing Then
            For Each mf In Driver.INSTANCE.Site.MissionFunctions
                If mf.TopNode Is node Then Return True
            Next
        End If

        ' Otherwise, any node whose Value is a MissionFunction counts. node must not be Nothing.
        Return TypeOf node.Value Is MissionFunction
    End Function


    ''' <summary>
    ''' Returns True if <paramref name="node"/> is a <see cref="TMO.OperatorNode"/> 
    ''' whose children are <see cref="MissionFunctionTopNode"/>s or 
    ''' if <paramref name="node"/> is a <see cref="TMO.OperatorNode"/> whose
    ''' children are <see cref="TMO.OperatorNode"/>s containing only
    ''' <see cref="MissionFunctionTopNode"/>s as children.
    ''' This is intended to determine whether or not a node is restricted
    ''' to containing only mission functions.
    ''' Returns False if <paramref name="node"/> is not a 
    ''' <see cref="TMO.OperatorNode"/>.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function IsOperatorNodeContainingOnlyMissionFunctions(node As ITreeNode(Of Object)) As Boolean
        Dim n = TryCast(node, DRANONO.OperatorNode)
        If n Is Nothing Then Return False

        ' Each child must be a mission function top or, recursively, an operator node that meets
        ' the same rule, at any depth. An operator with no children returns True.
        For Each ch In n.ChildNodes
            If Not IsMissionFunctionTopNode(ch) Then
                If Not IsOperatorNodeContainingOnlyMissionFunctions(ch) Then Return False
            End If
        Next

        Return True
    End Function


    ''' <summary>
    ''' Returns Nothing if <paramref name="node"/> is not a descendant
    ''' of a top-level mission nor a mission function.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Public Function FindTopLevelMissionNode(node As ITreeNode(Of Object)) As ITreeNode(Of Object)
        ' Mission function tops are tested before mission tops, and the first match on the way up
        ' is returned.
        If IsMissionFunctionTopNode(node) Then Return node
        If IsMissionTopNode(node) Then Return node

        Return FindTopLevelMissionNode(node.ParentNode)

    End Function

    Public Function TryGetJSONProperty(fromElem As JSON.JsonElement,
                                              propName As String,
                                              Optional throwIfNotFound As Boolean = False) As (Boolean, JSON.JsonElement)
        ' elem is left at its default JsonElement when the property is absent.
        Dim elem As JsonElement
        Dim found = TryGetJSONProperty(fromElem, propName, elem, throwIfNotFound)
        Return (found, elem)
    End Function

    ''' <summary>
    ''' Intended for use in getting JSON properties for deserilaztion.
    ''' </summary>
    ''' <param name="fromElem"></param>
    ''' <param name="propName"></param>
    ''' <param name="throwIfNotFound"></param>
    ''' <returns></returns>
    Public Function TryGetJSONProperty(fromElem As JSON.JsonElement,
                                              propName As String,
                                              ByRef elem As JSON.JsonElement,
                                              Optional throwIfNotFound As Boolean = False) As Boolean

        ' TryGetProperty requires fromElem to be a JSON object. Other value kinds throw
        ' InvalidOperationException.
        If Not fromElem.TryGetProperty(propName, elem) Then
            If throwIfNotFound Then
                Dim nodeStr = fromElem.ToString.Trim
                ' The message quotes at most the first 128 characters of the element's text.
                Throw New KeyNotFoundException($"Key ""{propName}"" not found in node ""{nodeStr.Substring(0, Min(128, nodeStr.Count - 1))}")
            End If
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Returns a scaled representation of <paramref name="powerInKW"/> and its
    ''' appropriate units.
    ''' </summary>
    ''' <param name="powerInKW"></param>
    ''' <returns></returns>
    Public Function ScalePowerValue(powerInKW As Double) As DoubleQuantity

        ' Any value below 1 kW, including zero and negatives, is shown in watts: 0.25 kW gives 250
        ' W, and -5000 kW gives -5,000,000 W. NaN fails every test and ends in the terawatt
        ' branch.
        If powerInKW < 1 Then
            Return New DoubleQuantity(powerInKW * 1000, UnitManager.Watt)
        Else
            ' Each step divides by 1000 until the value is below 1 in the next unit: 2500 kW gives
            ' 2.5 MW, and 3,000,000 kW gives 3 GW.
            Dim pwrInMW = powerInKW / 1000

            If pwrInMW < 1 Then
                Return New DoubleQuantity(powerInKW, UnitManager.Kilowatt)
            Else
                Dim pwrInGW = pwrInMW / 1000
                If pwrInGW < 1 Then
                    Return New DoubleQuantity(pwrInMW, Driver.Units.MegaWatt)
                Else
                    Dim pwrInTW = pwrInGW / 1000
                    If pwrInTW < 1 Then
                        Return New DoubleQuantity(pwrInGW, Driver.Units.GigaWatt)
                    Else
                        Return New DoubleQuantity(pwrInTW, Driver.Units.TeraWatt)
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns a scaled representation of <paramref name="powerInKWh"/> and its
    ''' appropriate units.
    ''' </summary>
    ''' <param name="powerInKWh"></param>
    ''' <returns></returns>
    Public Function ScaleEnergyValue(powerInKWh As Double) As DoubleQuantity

        ' This uses the same thresholds as ScalePowerValue, in watt-hours: 0.5 kWh gives 500 Wh,
        ' and 2500 kWh gives 2.5 MWh. Negatives stay in Wh and NaN lands in TWh.
        If powerInKWh < 1 Then
            Return New DoubleQuantity(powerInKWh * 1000, Driver.Units.WattHour)
        Else
            Dim pwrInMW = powerInKWh / 1000

            If pwrInMW < 1 Then
                Return New DoubleQuantity(powerInKWh, Driver.Units.KilowattHour)
            Else
                Dim pwrInGW = pwrInMW / 1000
                If pwrInGW < 1 Then
                    Return New DoubleQuantity(pwrInMW, Driver.Units.MegawattHour)
                Else
                    Dim pwrInTW = pwrInGW / 1000
                    If pwrInTW < 1 Then
                        Return New DoubleQuantity(pwrInGW, Driver.Units.GigawattHour)
                    Else
                        Return New DoubleQuantity(pwrInTW, Driver.Units.TerawattHour)
                    End If
                End If
            End If
        End If

    End Function
    Public Sub LoadMicrogridUpgradeConfigurationPropertyEntries(modConfig As ModelUpgradeConfiguration,
                                                                       pe As PropertyEntry,
                                                                       siteConfig As SiteUpgradeConfiguration)
        Dim mg = TryCast(modConfig.Model, Microgrid)
        ' Only Microgrid models get entries. Other model types add nothing.
        If mg Is Nothing Then Return

        Dim siteSol = siteConfig.RealizedSite

        'Add metric values, .
        Dim mgPE = pe.AddSubProperty(mg.StringID & " Results")
        For Each tup In modConfig.Upgrades
            ' Only the first value in each upgrade's list is shown, with its notes rendered as
            ' HTML.
            mgPE.AddSubProperty(tup.Key.StringID, tup.Value.First().Value,
                                "Variable Selections", "", Nothing, HTMLify(tup.Value.First.Value.Notes, True))
        Next

        For Each cons In modConfig.Constraints
            DirectCast(cons, IMDTConstraint).LoadPropertyEntries(modConfig, mgPE, "Metric Values", True,
                                                                 System.Drawing.KnownColor.LightGreen, System.Drawing.KnownColor.MistyRose)
        Next

        For Each sd In modConfig.SuboptionDependencies
            Dim rf = modConfig.Response(sd)

            Dim newAmt = rf.PeriodValues.First.Value


            ' feas decides the row colour, the Satisfied or Unsatisfied label, and which
            ' description is shown.
            Dim feas = sd.IsFullyFeasible(rf, True)

            Dim s = New PropertyStyle("", sd.PreferredFormat,
                If(feas, System.Drawing.Color.LightGreen, System.Drawing.Color.MistyRose), sd.Units)

            Dim setVal = If(feas, "Satisfied", "Unsatisfied")

            Dim vAnalysis = sd.Analyze(siteConfig)
            ' Satisfied dependencies show their own description. Unsatisfied ones show the
            ' analysis of siteConfig as HTML.
            Dim descr = If(feas, sd.Describe(True), vAnalysis.ToHTMLString(False))

            ' Dependency rows are added under pe, beside the microgrid results entry rather than
            ' inside it.
            pe.AddSubProperty(sd.StringID, setVal, "Dependencies", "", s, descr)
        Next

        ' The realized site's entry for mg adds its own rows under mgPE.
        siteSol(mg).LoadPropertyEntries(mgPE, siteSol)

    End Sub

    Public Sub LoadWaterNetworkUpgradeConfigurationPropertyEntries(modConfig As ModelUpgradeConfiguration,
                                                                          pe As PropertyEntry,
                                                                          siteConfig As SiteUpgradeConfiguration)
    End Sub


End Module
