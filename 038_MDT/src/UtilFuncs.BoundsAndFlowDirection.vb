' Helper routines for a water network and microgrid model: splitting a pipe around a dropped node,
' merging bounding rectangles of located items, finding items that carry fragility curves or
' failure modes, prefixing distribution log messages, and keeping pipe directions consistent at
' nodes. The bounds overloads chain into one another: the sequence overload builds a rectangle,
' the two-rectangle overload merges, and EMPTY_RECT acts as the neutral start. The flow-direction
' routines start from FindAllPipes and reverse pipes with SwitchNodes, recording into an undo pack
' that NormalizePipes and SwitchFlowDirection create when the caller passes none. The
' specification-usage functions walk every microgrid of Driver.INSTANCE.Site, with caller-supplied
' getters choosing which items to inspect.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common
Imports Common.Collections
Imports System.Linq
Imports Common.Asset
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Undoing
Imports Common.Extensions
Imports DM = Common.DataManagement
Imports MDT.TableStyles
Imports Common.Logging
Imports Common.Entities
Imports System.Drawing.Drawing2D
Imports Common.Exceptions
Imports System.ComponentModel.DataAnnotations
Imports Common.Distributions
Imports DRANONO

Partial Public Module UtilFuncs

#Region "Fields"

#End Region

#Region "Functions"

#Region "Asset Functions"

    ''' <summary>
    ''' Splits onPipe at asset into two pipes of half the original length each. For example, a
    ''' 100-long pipe N1→N2 becomes N1→asset (50) and asset→N2 (50). The original pipe keeps its
    ''' identity and specifications, and the new pipe receives copies of them.
    ''' </summary>
    Public Sub DropAssetOnPipe(ByVal asset As IWaterNode, ByVal onPipe As WaterPipe, ByVal undos As IUndoPack)
        Dim network As WaterNetwork = onPipe.WaterNetwork
        ' HasDefaultName and SecondNode are read before any change, so the naming choice and the
        ' far end reflect the pipe as it was before the split.
        Dim rename As Boolean = onPipe.HasDefaultName
        Dim node2 As IWaterNode = onPipe.SecondNode
        Dim newLen As Double = onPipe.Length / 2.0R

        ' Every change to the existing pipe goes through undos, so a single undo restores its
        ' length, end node and name.
        onPipe.Length(undos) = newLen
        onPipe.SecondNode(undos) = asset
        If (rename) Then
            onPipe.ResetToDefaultName(undos)
        Else
            onPipe.StringID(undos) = Identified.UtilFuncs.GenerateTempName(Of WaterPipe)(onPipe.StringID & " A", 1, network.Pipes, True, False)
        End If

        ' The With initializer sets pipe2's fields without undos. Only its naming and its addition
        ' to network.Pipes are recorded.
        Dim pipe2 As New WaterPipe(network) With {.Length = newLen, .FirstNode = asset, .SecondNode = node2, .BaselineSpecification = onPipe.BaselineSpecification}

        ' Copies every specification of the original pipe, so both halves share the same
        ' specification set.
        Collections.UtilFuncs.CopyTo(Of WaterPipeSpec, IKeyedCollectionWithUndo(Of Guid, WaterPipeSpec))(onPipe.Specifications, pipe2.Specifications)
        If (rename) Then
            pipe2.ResetToDefaultName(undos)
        Else
            pipe2.StringID(undos) = Identified.UtilFuncs.GenerateTempName(Of WaterPipe)(onPipe.StringID & " B", 1, network.Pipes, True, False)
        End If
        ' pipe2 joins the network only after it is fully built and named, so it never appears
        ' there half-initialised.
        network.Pipes.Add(pipe2, undos)
    End Sub

#End Region

#Region "Bounds Functions"

    ''' <summary>
    ''' The result is the axis-aligned box around every node's Location. For example, points (1,2)
    ''' and (4,6) give X=1, Y=2, width 3, height 4. A single node gives a zero-size rectangle at its
    ''' location.
    ''' </summary>
    Public Function ComputeBounds(ByVal ofNodes As IEnumerable(Of ILocated)) As RectangleF
        ' An empty sequence returns EMPTY_RECT, which the other overloads treat as "nothing to
        ' merge". Count() and the loop below each enumerate ofNodes.
        If (ofNodes.Count() = 0) Then Return EMPTY_RECT
        ' Start at the opposite extremes so the first location replaces every bound.
        Dim minX As Single = Single.MaxValue
        Dim maxX As Single = Single.MinValue
        Dim minY As Single = Single.MaxValue
        Dim maxY As Single = Single.MinValue

        Dim location As PointF
        For Each node As ILocated In ofNodes
            location = node.Location
            minX = Math.Min(location.X, minX)
            maxX = Math.Max(location.X, maxX)
            minY = Math.Min(location.Y, minY)
            maxY = Math.Max(location.Y, maxY)
        Next
        Return New RectangleF(minX, minY, maxX - minX, maxY - minY)
    End Function

    ''' <summary>
    ''' Returns the union of two rectangles, with EMPTY_RECT acting as the identity on either side.
    ''' For example, (0,0,2,2) and (1,1,3,1) give right edge max(2,4)=4 and bottom edge max(2,2)=2,
    ''' so the result is (0,0,4,2).
    ''' </summary>
    Public Function ComputeBounds(ByVal rect1 As RectangleF, ByVal rect2 As RectangleF) As RectangleF
        If (rect1 = EMPTY_RECT) Then
            Return rect2
        ElseIf (rect2 = EMPTY_RECT) Then
            Return rect1
        Else
            Dim minX As Single = Math.Min(rect1.X, rect2.X)
            Dim minY As Single = Math.Min(rect1.Y, rect2.Y)
            Dim maxX As Single = Math.Max(rect1.Right, rect2.Right)
            Dim maxY As Single = Math.Max(rect1.Bottom, rect2.Bottom)
            Dim width As Single = maxX - minX
            Dim height As Single = maxY - minY
            Dim sz As New SizeF(width, height)
            Dim pt As New PointF(minX, minY)
            Return New RectangleF(pt, sz)
        End If
    End Function

    ''' <summary>
    ''' Merges the bounds of a sequence into rect2. When rect2 is EMPTY_RECT, the sequence bounds
    ''' are returned unchanged, and the two-rectangle overload handles an empty sequence.
    ''' </summary>
    Public Function ComputeBounds(ByVal ofNodes As IEnumerable(Of ILocated), ByVal rect2 As RectangleF) As RectangleF
        Dim rect1 As RectangleF = ComputeBounds(ofNodes)
        Return If(rect2 = EMPTY_RECT, rect1, ComputeBounds(rect1, rect2))
    End Function

    ''' <summary>
    ''' Folds each sequence into a running rectangle seeded with initRect. When no sequences are
    ''' passed, the result is RectangleF.Empty rather than initRect or EMPTY_RECT.
    ''' </summary>
    Public Function ComputeBounds(ByVal initRect As RectangleF, ByVal ParamArray ofNodes() As IEnumerable(Of ILocated)) As RectangleF
        If (ofNodes.Count() = 0) Then Return RectangleF.Empty
        ' Resolves to the (sequence, rectangle) overload, so initRect is merged with the first set
        ' before the loop continues from index 1.
        Dim bounds As RectangleF = ComputeBounds(ofNodes(0), initRect)
        For index As Integer = 1 To ofNodes.Count() - 1
            bounds = ComputeBounds(ofNodes(index), bounds)
        Next
        Return bounds
    End Function

    ''' <summary>
    ''' Same fold as above with no seed rectangle. The first set's own bounds start the
    ''' accumulation.
    ''' </summary>
    Public Function ComputeBounds(ByVal ParamArray ofNodes() As IEnumerable(Of ILocated)) As RectangleF
        If (ofNodes.Count() = 0) Then Return RectangleF.Empty
        Dim bounds As RectangleF = ComputeBounds(ofNodes(0))
        For index As Integer = 1 To ofNodes.Count() - 1
            bounds = ComputeBounds(ofNodes(index), bounds)
        Next
        Return bounds
    End Function

#End Region

#Region "Fragility Functions"

    ''' <summary>
    ''' Stops at the first element that has at least one fragility curve, across all sets in order.
    ''' No sets, or only empty sets, gives False.
    ''' </summary>
    Public Function HasAnyFragility(ByVal ParamArray fragSets() As IEnumerable(Of IFragile)) As Boolean
        For Each fragSet As IEnumerable(Of IFragile) In fragSets
            For Each frag As IFragile In fragSet
                If (frag.FragilityCurves.Count > 0) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Appends every element with fragility curves and returns how many were added, measured as the
    ''' growth of into. An element that appears in more than one set is added each time, subject to
    ''' the collection's own duplicate handling. A Nothing target returns 0 and adds nothing.
    ''' </summary>
    Public Function GatherAllFragileElements(ByVal into As ICollection(Of IFragile), ByVal ParamArray fragSets() As IEnumerable(Of IFragile)) As Integer
        If (into Is Nothing) Then Return 0
        Dim inputCount As Integer = into.Count
        For Each fragSet As IEnumerable(Of IFragile) In fragSets
            For Each frag As IFragile In fragSet
                If (frag.FragilityCurves.Count > 0) Then
                    into.Add(frag)
                End If
            Next
        Next
        Return into.Count - inputCount
    End Function

#End Region

#Region "Failure Mode Functions"

    ''' <summary>
    ''' An asset counts when it has failure modes itself or when any of its base specifications
    ''' does. Returns True at the first such asset.
    ''' </summary>
    Public Function HasAnyFailureModes(Of AssetT As {IUnreliable(Of FailureMode), ISpecifiedBase})(ByVal assets As IEnumerable(Of AssetT)) As Boolean
        For Each asset As AssetT In assets
            If (asset.FailureModes.Count > 0) Then Return True

            For Each spec As Specification In asset.BaseSpecifications
                If (spec.FailureModes.Count > 0) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the growth of into. An asset with its own failure modes is added once. Otherwise it
    ''' is added once for each base specification that has failure modes, so the returned count can
    ''' exceed the number of assets.
    ''' </summary>
    Public Function GatherAllFailureElements(Of AssetT As {IUnreliable(Of FailureMode), ISpecifiedBase})(ByVal into As ICollection(Of IUnreliable(Of FailureMode)), ByVal assets As IEnumerable(Of AssetT)) As Integer
        If (into Is Nothing) Then Return 0

        Dim inputCount As Integer = into.Count
        For Each asset As AssetT In assets
            If (asset.FailureModes.Count > 0) Then
                into.Add(asset)
            Else
                For Each spec As Specification In asset.BaseSpecifications
                    If (spec.FailureModes.Count > 0) Then
                        into.Add(asset)
                    End If
                Next
            End If
        Next
        Return into.Count - inputCount
    End Function

#End Region

#Region "Other Functions"

    ''' <summary>
    ''' Builds an error Log carrying a fixed message and prefixes it with the entity, owner and
    ''' context through ProcessDistributionMessages before returning it.
    ''' </summary>
    Public Function CreateCustomDistributionWarning(ByVal ent As IEntity, ByVal owner As String, ByVal context As String) As Log
        Dim inLog As Log = New Log(LogCategories.Error, "The distribution is a custom type and this is not an invocation of MDT's Python interface.  Therefore, the distribution will not function.  Therefore, only viewing of inputs and outputs for this model is supported.")
        ProcessDistributionMessages(ent, owner, context, inLog)
        Return inLog
    End Function

    Public Function CreateCustomTimeGeneratorWarning(ByVal ent As IEntity, ByVal owner As String, ByVal context As String) As Log
        Dim inLog As Log = New Log(LogCategories.Error, "The time generator is a custom type and this is not an invocation of MDT's Python interface.  Therefore, the distribution will not function.  Therefore, only viewing of inputs and outputs for this model is supported.")
        ProcessDistributionMessages(ent, owner, context, inLog)
        Return inLog
    End Function

    ''' <summary>
    ''' Prefixes every entry's message in place. For example, owner "Grid1" and context "Input" give
    ''' "&lt;Type and ID&gt; of Grid1, Input check: " followed by the original text. The " of owner"
    ''' part is omitted when owner is null or empty. An empty log is left untouched.
    ''' </summary>
    Public Sub ProcessDistributionMessages(ByVal ent As IEntity, ByVal owner As String, ByVal context As String, ByVal inLog As Log)
        If (inLog.Count = 0) Then Return
        Dim p1 As String = Util.UtilFuncs.FirstCharUpper(ent.GetTypeAndIDString()) & If(String.IsNullOrEmpty(owner), String.Empty, " of " & owner) & ", " & context & " check: "
        For Each le As LogEntry In inLog
            le.Message = p1 & le.Message
        Next
    End Sub

    ''' <summary>
    ''' TryCast yields Nothing for a non-matching argument, so when throwIfFail is False the caller
    ''' receives Nothing and must check for it.
    ''' </summary>
    Public Function CastToModelOption(ByVal techOpt As TechnologyOption, Optional ByVal throwIfFail As Boolean = True) As ModelTechnologyOption
        Dim modelOpt As ModelTechnologyOption = TryCast(techOpt, ModelTechnologyOption)
        If (Not TypeOf techOpt Is ModelTechnologyOption) Then
            If (throwIfFail) Then
                Throw New ApplicationError("The TechnologyOption argument to the Clone(TechnologyOption, Boolean) method for a ModelTechnologySuboption must be a ModelTechnologyOption.  Received " & Util.UtilFuncs.MakeAorAnPhrase(techOpt.GetType().Name, False) & ".")
            End If
        End If
        Return modelOpt
    End Function

#End Region

#Region "Flow Direction Functions"

#Region "Pipe Normalization"

    ''' <summary>
    ''' Delegates with no hint, so the first pipe found at the node is the one reoriented.
    ''' </summary>
    Public Sub NormalizePipes(ByVal forNode As IWaterNode, Optional ByVal undos As IUndoPack = Nothing)
        NormalizePipes(forNode, Nothing, undos)
    End Sub

    ''' <summary>
    ''' Reorients one pipe (the hint) so that flow passes through forNode consistently with one
    ''' other attached pipe. If that pipe leaves the node, the hint is made to enter it, and if that
    ''' pipe enters the node, the hint is made to leave it. With fewer than two pipes there is
    ''' nothing to compare, and nothing changes.
    ''' </summary>
    Public Sub NormalizePipes(ByVal forNode As IWaterNode, ByVal newPipeHint As WaterPipe, Optional ByVal undos As IUndoPack = Nothing)
        Dim allPipes As IList(Of WaterPipe) = FindAllPipes(forNode, False)
        If (allPipes.Count >= 2) Then
            If (newPipeHint Is Nothing) Then newPipeHint = allPipes.First()
            If (undos Is Nothing) Then undos = New UndoPack("Normalize the pipes attached to " & Entities.UtilFuncs.GetTypeAndIDString(forNode))
            Dim otherPipe As WaterPipe = Nothing

            ' Picks the first attached pipe that is not the hint as the reference direction. Only
            ' the hint is ever switched.
            For Each pipe As WaterPipe In allPipes
                If (pipe IsNot newPipeHint) Then
                    otherPipe = pipe
                    Exit For
                End If
            Next
            If (otherPipe.FirstNode Is forNode) Then
                If (newPipeHint.SecondNode IsNot forNode) Then
                    newPipeHint.SwitchNodes(undos)
                End If
            ElseIf (otherPipe.SecondNode Is forNode) Then
                If (newPipeHint.FirstNode IsNot forNode) Then
                    newPipeHint.SwitchNodes(undos)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes every pipe between node1 and node2 share the aligner's direction. For example, with
    ''' aligner node1→node2, a parallel pipe node2→node1 is switched and another node1→node2 pipe is
    ''' left alone. A supplied aligner must join both nodes.
    ''' </summary>
    Public Sub AlignFlowDirection(ByVal node1 As IWaterNode, ByVal node2 As IWaterNode, Optional ByVal aligner As WaterPipe = Nothing,
                                         Optional ByVal undos As IUndoPack = Nothing)
        If (aligner IsNot Nothing AndAlso Not aligner.Connects(node1, node2)) Then _
            Throw New ApplicationError("Attempt to align pipes between two nodes that are not connected by the aligning pipe supplied.")
        Dim allPipes As IList(Of WaterPipe) = FindAllPipes(node1, node2)
        ' Without an aligner, the first pipe found becomes the reference. No pipes between the
        ' nodes means there is nothing to do.
        If (aligner Is Nothing) Then aligner = allPipes.FirstOrDefault()
        If (aligner Is Nothing) Then Return
        For Each pipe As WaterPipe In allPipes
            If (pipe IsNot aligner AndAlso pipe.FirstNode IsNot aligner.FirstNode) Then pipe.SwitchNodes(undos)
        Next
    End Sub
#End Region

#Region "Flow Direction Manipulation"

    Public Sub ManageFlowDirection(ByVal ofPipe As WaterPipe, ByVal forNode As IWaterNode, Optional ByVal undos As IUndoPack = Nothing)
        ' Starts the overload with an empty node set, the same kind of set SwitchFlowDirection
        ' seeds to track nodes already handled.
        ManageFlowDirection(ofPipe, forNode, New UIDHashSet(Of IWaterNode)(4), undos)
    End Sub

    ''' <summary>
    ''' Reverses every pipe at forNode, then lets each directional neighbour adjust its other pipes
    ''' around the now-fixed pipe. forNode is placed in the set first so that propagation does not
    ''' come back to reorient it.
    ''' </summary>
    Public Sub SwitchFlowDirection(ByVal forNode As IWaterNode, Optional ByVal undos As IUndoPack = Nothing)
        Dim allPipes As IList(Of WaterPipe) = FindAllPipes(forNode, False)
        If (allPipes.Count = 0) Then Return
        If (undos Is Nothing) Then undos = New UndoPack("Switch the direction of flow through " & Entities.UtilFuncs.GetTypeAndIDString(forNode))
        Dim updatedNodes As UIDHashSet(Of IWaterNode) = New UIDHashSet(Of IWaterNode)(4) From {forNode}
        Dim otherNode As IWaterNode

        For Each pipe As WaterPipe In allPipes
            ' The switch happens before the neighbour is processed, so the neighbour sees the new
            ' direction when it treats this pipe as fixed.
            pipe.SwitchNodes(undos)

            otherNode = pipe.OtherNode(forNode)
            If (IsDirectionalNode(otherNode) AndAlso Not updatedNodes.Contains(otherNode)) Then ManageFlowDirectionFixedPipe(pipe, otherNode, updatedNodes, undos)
        Next
    End Sub

    Public Function TestValidFlowDirection(ByVal forNode As IWaterNode, ByVal errLog As Log, ByVal engMgr As LogEntryManager(Of Integer), _
      ByVal counterflowID As Integer, ByVal oppositeFlowID As Integer) As Log
        'Each WaterPipe is directed, telling which node is at the incoming side and which at the outgoing.  A Spring always flows
        'at the outlet pipes and always flows differently than its inlet pipe (or at least it should.)  All other nodes must be either
        'incremental or transformative.  If incremental, the number of inlets cannot exceed the number of outlets.  If transformative,
        'all flow entering any inlet must flow into any outlet.
        Dim allPipes As IList(Of WaterPipe) = FindAllPipes(forNode, False)
        If (allPipes.Count < 2) Then Return errLog  'The only way to have direction contradiction is if there are
        'at least two pipes connected to the node.
        Dim allDest As UIDHashSet(Of IWaterNode) = New UIDHashSet(Of IWaterNode)(3)
        For Each pipe As WaterPipe In allPipes
            If (pipe.FirstNode IsNot Nothing) Then allDest.Add(pipe.FirstNode)
            If (pipe.SecondNode IsNot Nothing) Then allDest.Add(pipe.SecondNode)
        Next

        Dim allSubsets As List(Of IEnumerable(Of WaterPipe)) = New List(Of IEnumerable(Of WaterPipe))(4)
        Dim foundFail As Boolean = False
        For Each otherNode As IWaterNode In allDest
            If (otherNode IsNot forNode) Then
                ' subset holds the parallel pipes between forNode and one neighbour. Each must
                ' start at the same node as the first. For example, A→B and B→A between the same
                ' pair fails, and the first mismatch is logged with both start nodes.
                Dim subset As IList(Of WaterPipe) = FindAllPipes(forNode, otherNode, allPipes)
                allSubsets.Add(subset)
                If (subset.Count >= 2) Then
                    Dim expected As IWaterNode = subset(0).FirstNode
                    For pipeIndex As Integer = 1 To subset.Count - 1
                        If (subset(pipeIndex).FirstNode IsNot expected) Then
                            foundFail = True
                            engMgr.AddEntryIf(counterflowID, errLog, forNode, Driver.LogEntryRegistry, Entities.UtilFuncs.GetTypeAndIDString(expected), Entities.UtilFuncs.GetTypeAndIDString(subset(pipeIndex).FirstNode))
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        ' Direction conflicts among parallel pipes end the check before the inflow/outflow test.
        If (foundFail) Then Return errLog

        Dim flowToNode As Boolean = False
        Dim flowFromNode As Boolean = False
        ' Each neighbour group is judged by its first pipe only, which is safe once the groups
        ' have passed the uniformity check above.
        For Each subset As IEnumerable(Of WaterPipe) In allSubsets
            If (subset.ElementAtOrDefault(0).FirstNode Is forNode) Then
                flowFromNode = True
            ElseIf (subset.ElementAtOrDefault(0).SecondNode Is forNode) Then
                flowToNode = True
            End If
        Next
        ' Logs when the node has only outgoing or only incoming groups. For example, two pipes
        ' that both start at forNode give flowFromNode True and flowToNode False, which is logged.
        ' A mix of inflow and outflow passes.
        If (flowFromNode <> flowToNode) Then
            engMgr.AddEntryIf(oppositeFlowID, errLog, forNode, Driver.LogEntryRegistry, Entities.UtilFuncs.GetTypeAndIDString(forNode))
        End If
        Return errLog
    End Function

#End Region

#End Region

#Region "MicrogridItem Used Functions"

    ''' <summary>
    ''' Returns True as soon as any item reached through a bus, or through a bus option of a
    ''' microgrid design option, lists spec among its specifications. The two getters decide which
    ''' kind of item is checked.
    ''' </summary>
    Public Function IsBusItemSpecificationUsed(Of SpecT As Specification, GenT As ISpecified(Of SpecT))(ByVal spec As SpecT, _
      ByVal busListGetter As Func(Of Bus, IEnumerable(Of GenT)), ByVal busOptionListGetter As Func(Of BusDesignOption, IEnumerable(Of GenT))) As Boolean

        For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
            For Each bus As Bus In mg.Busses
                For Each gen As GenT In busListGetter(bus)
                    If (gen.Specifications.Contains(spec)) Then Return True
                Next
            Next
            For Each mgDO As MicrogridDesignOption In mg.DesignOptions
                For Each bDO As BusDesignOption In mgDO.BusOptions
                    For Each genDO As GenT In busOptionListGetter(bDO)
                        If (genDO.Specifications.Contains(spec)) Then Return True
                    Next
                Next
            Next
        Next
        Return False
    End Function
    Public Function FindAllUsedBusItemSpecifications(Of SpecT As Specification, GenT As {ISpecified(Of SpecT)})(
      ByVal busListGetter As Func(Of Bus, IEnumerable(Of GenT)), ByVal busOptionListGetter As Func(Of BusDesignOption, IEnumerable(Of GenT))
    ) As IReadOnlyCollection(Of SpecT)

        ' The set collapses a specification shared by several items into one entry, and the
        ' returned collection holds each used specification once.
        Dim result As UIDHashSet(Of SpecT) = New UIDHashSet(Of SpecT)(8 * 2)
        For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
            For Each bus As Bus In mg.Busses
                For Each gen As GenT In busListGetter(bus)
                    For Each spec As SpecT In gen.Specifications
                        result.Add(spec)
                    Next
                Next
            Next
            ' Design options are walked as well, so a specification used only in a design option
            ' still counts as used.
            For Each mgDO As MicrogridDesignOption In mg.DesignOptions
                For Each bDO As BusDesignOption In mgDO.BusOptions
                    For Each genDO As GenT In busOptionListGetter(bDO)
                        For Each spec As SpecT In genDO.Specifications
                            result.Add(spec)
                        Next
                    Next
                Next
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' Same search as IsBusItemSpecificationUsed, but the items are taken directly from each
    ''' microgrid and each microgrid design option rather than from their buses.
    ''' </summary>
    Public Function IsMicrogridItemSpecificationUsed(Of SpecT As Specification, GenT As ISpecified(Of SpecT))(ByVal spec As SpecT, _
      ByVal mgListGetter As Func(Of Microgrid, IEnumerable(Of GenT)), ByVal mgOptionListGetter As Func(Of MicrogridDesignOption, IEnumerable(Of GenT))
    ) As Boolean

        For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
            For Each gen As GenT In mgListGetter(mg)
                If (gen.Specifications.Contains(spec)) Then Return True
            Next
            For Each mgDO As MicrogridDesignOption In mg.DesignOptions
                For Each genDO As GenT In mgOptionListGetter(mgDO)
                    If (genDO.Specifications.Contains(spec)) Then Return True
                Next
            Next
        Next
        Return False
    End Function


#End Region

#End Region


End Module
