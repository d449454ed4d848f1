' Private helpers for the UtilFuncs module that keep water-pipe flow directions consistent, walk
' the microgrid graph, and gather loads, reliability figures, distributions and technology options
' for a model. Flow-direction work starts in ManageFlowDirection when a pipe is added. On reaching
' a pump or valve it hands off to ManageFlowDirectionFixedPipe, which walks on through nodes with
' exactly two neighbours. Both share one taboo collection so no node is walked twice, and both
' pass the optional undo pack to every change they make. Graph searches go depth first, over out
' edges before in edges, marking visited nodes in a shared collection, while load sums turn a time
' into a data index through GetIndex before reading each load list.
Imports System.Runtime.CompilerServices
Imports Common
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Numerics
Imports Common.Structures
Imports Common.Time
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports Common.WPFCommon.StructureLocations
Imports Common.WPFCommon.MapApp
Imports Microgrid
Imports Microgrid.DataManagement
Imports Microgrid.Optimization
Imports tmo
Imports tmo.Modifiers
Imports tmo.Outcomes
Imports tmo.TechSpecification

Partial Public Module UtilFuncs
#Region "Private Functionality"

#Region "Private Section Class"
#Region "TimeSeries Basis"

#Region "From JegLogging"
        ''' <summary>
        ''' Starting from a node on a pipe whose direction is fixed, aligns every pipe at forNode.
        ''' If forNode joins exactly two neighbours, it flips the pipes toward the far neighbour
        ''' when they point head to head or tail to tail with the fixed pipe, so flow passes
        ''' straight through. It then repeats from the far neighbour while that neighbour is
        ''' directional and not yet in tabooRecurse.
        ''' </summary>
        Private Sub ManageFlowDirectionFixedPipe(fixedPipe As WaterPipe, forNode As IWaterNode, tabooRecurse As Common.Collections.ICollection(Of IWaterNode), Optional undos As IUndoPack = Nothing)
            'This is called to recurse from a pump or valve along a line to be set to flow away from that pump/valve.

            If Not fixedPipe.ConnectsTo(forNode) Then Exit Sub

            ' mine is the node the flow comes from; on a recursive call it is the previous
            ' forNode.
            Dim mine = fixedPipe.OtherNode(forNode)
            ' Only the first of these pipes is compared later, and the emptiness check further
            ' down guards that use.
            Dim fixedPipes = FindAllPipes(forNode, mine) 'Should be one only, but hey.

            AlignFlowDirection(forNode, mine, fixedPipe, undos)

            ' Every pipe at the node, not just the fixed one, goes through AlignFlowDirection in
            ' its own first-to-second order before the neighbours are counted.
            Dim nodeAllPipes = FindAllPipes(forNode, False)
            For Each pipe In nodeAllPipes
                AlignFlowDirection(pipe.FirstNode, pipe.SecondNode, pipe, undos)
            Next

            'Now take the next step to see if we should fix that node.
            'Find the next level of hops:
            Dim thoseNodes As New UIDHashSet(Of IWaterNode)(4)
            ' Being a set, it counts each node once, so forNode, which every pipe touches, and
            ' parallel pipes to one neighbour add nothing extra. Example: two pipes to mine and
            ' one to C give {forNode, mine, C}, count 3.
            For Each pipe In nodeAllPipes
                thoseNodes.Add(pipe.FirstNode)
                thoseNodes.Add(pipe.SecondNode)
            Next

            ' A count of three means forNode has exactly two distinct neighbours; a dead end (two)
            ' or a branch (four or more) stops the walk here, because no single onward direction
            ' follows.
            If thoseNodes.Count > 3 Then Exit Sub
            If thoseNodes.Count < 3 Then Exit Sub

            'If we get here, thoseNodes should be exactly three: me, them, and the one node I can't see from here.
            Dim other As IWaterNode = Nothing
            ' With three members, exactly one node is neither forNode nor mine.
            For Each possNode In thoseNodes
                If possNode Is forNode OrElse possNode Is mine Then Continue For
                other = possNode
                Exit For
            Next

            Dim otherPipes = FindAllPipes(forNode, other)

            ' If either side has no pipe there is nothing to compare, so the walk ends without
            ' flipping or recursing.
            If Common.Collections.UtilFuncs.IsNullOrEmpty(fixedPipes) Then Exit Sub
            If Common.Collections.UtilFuncs.IsNullOrEmpty(otherPipes) Then Exit Sub

            'See if the pipes are pointing at each other
            If AreOpposed(fixedPipes.First, otherPipes.First, forNode) Then
                ' Every parallel pipe to the far neighbour is flipped, not just the first, so the
                ' whole group keeps one direction; each switch is given the undo pack.
                For Each pipe In otherPipes
                    pipe.SwitchNodes(undos)
                Next
            End If

            'Recurse:
            tabooRecurse.Add(forNode)
            ' forNode was added to tabooRecurse just above, so a loop in the network ends once the
            ' walk comes back to a visited node. The first pipe to the far neighbour becomes the
            ' next fixed pipe.
            If IsDirectionalNode(other) AndAlso Not tabooRecurse.Contains(other) Then
                ManageFlowDirectionFixedPipe(otherPipes.First, other, tabooRecurse, undos)
            End If
        End Sub
        ''' <summary>
        ''' When a pipe is added at forNode, aligns the pipes there. If forNode has exactly two
        ''' neighbours, it flips the pipes on the new pipe's side when both sides point into, or
        ''' both out of, forNode. If the new pipe's far end is a pump or valve, the walk goes on
        ''' from it through ManageFlowDirectionFixedPipe.
        ''' </summary>
        Private Sub ManageFlowDirection(ofPipe As WaterPipe, forNode As IWaterNode, tabooRecurse As Common.Collections.ICollection(Of IWaterNode), Optional undos As IUndoPack = Nothing)
            'This is called when a pipe is added.

            If Not ofPipe.ConnectsTo(forNode) Then Exit Sub

            Dim mine = ofPipe.OtherNode(forNode)
            Dim myPipes = FindAllPipes(forNode, mine)

            ' otherPipe is the first pipe other than ofPipe joining the same two nodes; it stays
            ' Nothing when ofPipe is the only one, and is passed to AlignFlowDirection either way.
            Dim otherPipe As WaterPipe = Nothing
            For Each pipe In myPipes
                If pipe Is ofPipe Then Continue For
                otherPipe = pipe
                Exit For
            Next

            AlignFlowDirection(forNode, mine, otherPipe, undos)
            Dim nodeAll = FindAllPipes(forNode, False)
            For Each pipe In nodeAll
                AlignFlowDirection(pipe.FirstNode, pipe.SecondNode, pipe, undos)
            Next

            'Now take the next level of hops to see if thereis someplace to propagate alignment
            Dim thoseNodes As New UIDHashSet(Of IWaterNode)(4)
            For Each pipe In nodeAll
                thoseNodes.Add(pipe.FirstNode)
                thoseNodes.Add(pipe.SecondNode)
            Next

            ' Same two-neighbour rule as the fixed-pipe walk.
            If thoseNodes.Count > 3 Then Exit Sub
            If thoseNodes.Count < 3 Then Exit Sub

            ' other and last take the two neighbours in the set's iteration order, so either one
            ' may be mine.
            Dim other As IWaterNode = Nothing
            Dim last As IWaterNode = Nothing
            For Each possNode In thoseNodes
                If possNode Is forNode Then Continue For
                If other Is Nothing Then
                    other = possNode
                ElseIf last Is Nothing Then
                    last = possNode
                End If
            Next

            Dim otherPipes = FindAllPipes(other, forNode)
            Dim lastPipes = FindAllPipes(last, forNode)

            If Common.Collections.UtilFuncs.IsNullOrEmpty(otherPipes) Then Exit Sub
            If Common.Collections.UtilFuncs.IsNullOrEmpty(lastPipes) Then Exit Sub

            'See if the pipes are pointing at each other
            If AreOpposed(otherPipes.First, lastPipes.First, forNode) Then
                ' Only the side holding the new pipe is flipped, so the far side keeps its
                ' direction. Example: if other is mine, the pipes between mine and forNode are
                ' switched and those to last are left alone.
                Dim chosen0 = If(other Is mine, otherPipes, lastPipes)
                For Each pipe In chosen0
                    pipe.SwitchNodes(undos)
                Next
            End If

            'Recurse:
            tabooRecurse.Add(forNode)
            ' Only a pump or valve at the new pipe's far end starts the fixed-pipe walk, with
            ' ofPipe as the fixed pipe and mine as the node to walk from.
            If TypeOf mine Is WaterPump OrElse TypeOf mine Is WaterValve Then
                If Not tabooRecurse.Contains(mine) Then
                    ManageFlowDirectionFixedPipe(ofPipe, mine, tabooRecurse, undos)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Returns fromNode itself when it has a single neighbour. Otherwise a depth-first search
        ''' returns the first reachable node that is terminal or has one neighbour, or Nothing when
        ''' none is reachable.
        ''' </summary>
        Private Function FindConnectedLeafNode(fromNode As Microgrid.GNode) As Microgrid.GNode
            'Really slow alg, but hey, there aren't many nodes.  Really, if the network is ok, you'd usually find something right away

            'This finds the leaf node that's connected to this node.
            If fromNode.ConnectsToOnlyOneOtherNode Then Return fromNode

            ' Seeding the set with fromNode's own node keeps the search from coming back through
            ' it.
            Dim candidateSet As New UIDHashSet(Of IMicrogridNode)(20)
            candidateSet.Add(fromNode.MGNode)
            Return TraceNodeDFSForTerminal(fromNode, candidateSet)

        End Function
        ''' <summary>
        ''' True when both pipes leave focusNode or both enter it. Example: pipe1 from A to B and
        ''' pipe2 from C to B with focus B: pipe1.FirstNode is A, so the result is whether
        ''' pipe2.SecondNode is B, which gives True. Both pipes are taken to touch focusNode.
        ''' </summary>
        Private Function AreOpposed(pipe1 As WaterPipe, pipe2 As WaterPipe, focusNode As IWaterNode) As Boolean
            If pipe1.FirstNode Is focusNode Then
                Return pipe2.FirstNode Is focusNode
            End If
            Return pipe2.SecondNode Is focusNode
        End Function
        ''' <summary>
        ''' Out edges are searched before in edges and the first hit ends the search, so the node
        ''' found depends on edge order, not on distance.
        ''' </summary>
        Private Function TraceNodeDFSForTerminal(mgNode As Microgrid.GNode, accounted As Common.Collections.ICollection(Of IMicrogridNode)) As Microgrid.GNode

            For Each edge In mgNode.OutEdges
                Dim n = AccountAndTraceNode(mgNode, accounted, edge)
                If n IsNot Nothing Then Return n
            Next

            For Each edge In mgNode.InEdges
                Dim n = AccountAndTraceNode(mgNode, accounted, edge)
                If n IsNot Nothing Then Return n
            Next

            Return Nothing
        End Function
        Private Function AccountAndTraceNode(fromNode As Microgrid.GNode, accounted As Common.Collections.ICollection(Of IMicrogridNode), edge As Microgrid.GEdge) As Microgrid.GNode
            ' o is whichever end of the edge is not fromNode.
            Dim o = If(edge.Node1 Is fromNode, edge.Node2, edge.Node1)
            ' A node with no microgrid node, or one already accounted, is a dead end; this is what
            ' stops the search going round a cycle.
            If o.MGNode Is Nothing OrElse accounted.Contains(o.MGNode) Then Return Nothing
            If o.MGNode.IsTerminal OrElse o.ConnectsToOnlyOneOtherNode Then Return o

            ' A node is marked only when the search passes through it, just before going deeper; a
            ' leaf that is returned is never added.
            accounted.Add(o.MGNode)
            Return TraceNodeDFSForTerminal(o, accounted)
        End Function

        ''' <summary>
        ''' Collects paths whose first node is a Node1T and whose second is a Node2T. The loop runs
        ''' backward so RemoveAt never shifts an index still to be visited, and the returned list
        ''' therefore comes out in reverse input order. Example: [p0, p1, p2] with p0 and p2
        ''' matching returns [p2, p0] and leaves [p1] in fromPths. A caller passing an IList gets
        ''' this overload, which removes by default.
        ''' </summary>
        Private Function FilterPathsStrictOrder(Of Node1T As Class, Node2T As Class)(fromPths As IList(Of Path), Optional removeFiltered As Boolean = True) As Common.Collections.IList(Of Path)
            Dim toRet As New Common.Collections.List(Of Path)(fromPths.Count)
            For i = fromPths.Count - 1 To 0 Step -1
                Dim p = fromPths(i)
                If TypeOf p.Node1 Is Node1T AndAlso TypeOf p.Node2 Is Node2T Then
                    toRet.Add(p)
                    If removeFiltered Then
                        fromPths.RemoveAt(i)
                    End If
                End If
            Next
            Return toRet
        End Function
        ''' <summary>
        ''' Same match as the IList overload, but nothing is removed, so the source is left whole;
        ''' results are still in reverse order.
        ''' </summary>
        Private Function FilterPathsStrictOrder(Of Node1T As Class, Node2T As Class)(fromPths As IEnumerable(Of Path)) As Common.Collections.IList(Of Path)
            Dim toRet As New Common.Collections.List(Of Path)(fromPths.Count)
            For i = fromPths.Count - 1 To 0 Step -1
                Dim p = fromPths(i)
                If TypeOf p.Node1 Is Node1T AndAlso TypeOf p.Node2 Is Node2T Then
                    toRet.Add(p)
                End If
            Next
            Return toRet
        End Function
        ''' <summary>
        ''' Accepts either pairing, Node1T then Node2T or Node2T then Node1T. The reversed pairing
        ''' is tried only when Node1 is not a Node1T, so a Node1 that fits both types is checked
        ''' only against the forward pairing. Removal and reverse order work as in
        ''' FilterPathsStrictOrder.
        ''' </summary>
        Private Function FilterPathsIgnoreOrder(Of Node1T As Class, Node2T As Class)(fromPths As IList(Of Path), Optional removeFiltered As Boolean = True) As Common.Collections.IList(Of Path)
            Dim toRet As New Common.Collections.List(Of Path)(fromPths.Count)
            For i = fromPths.Count - 1 To 0 Step -1
                Dim p = fromPths(i)
                If TypeOf p.Node1 Is Node1T Then
                    If TypeOf p.Node2 Is Node2T Then
                        toRet.Add(p)
                        If removeFiltered Then
                            fromPths.RemoveAt(i)
                        End If
                    End If
                ElseIf TypeOf p.Node1 Is Node2T Then
                    If TypeOf p.Node2 Is Node1T Then
                        toRet.Add(p)
                        If removeFiltered Then
                            fromPths.RemoveAt(i)
                        End If
                    End If
                End If
            Next
            Return toRet
        End Function
        ''' <summary>
        ''' Either-order filter that leaves the source untouched.
        ''' </summary>
        Private Function FilterPathsIgnoreOrder(Of Node1T As Class, Node2T As Class)(fromPths As IEnumerable(Of Path)) As Common.Collections.IList(Of Path)
            Dim toRet As New Common.Collections.List(Of Path)(fromPths.Count)
            For i = fromPths.Count - 1 To 0 Step -1
                Dim p = fromPths(i)
                If TypeOf p.Node1 Is Node1T Then
                    If TypeOf p.Node2 Is Node2T Then
                        toRet.Add(p)
                    End If
                ElseIf TypeOf p.Node1 Is Node2T Then
                    If TypeOf p.Node2 Is Node1T Then
                        toRet.Add(p)
                    End If
                End If
            Next
            Return toRet
        End Function

        ''' <summary>
        ''' Sums the demand of each junction at the data point matching currTime. Each tuple's
        ''' Second is the span covered by the load data, and Third is not read. Entries whose span
        ''' is shorter than one step td are skipped. The step count loadTime / td becomes GetIndex's
        ''' numDPs, and each demand's value at that index is weighted by its BaseDemand.
        ''' </summary>
        Private Function ComputeCLV(lps As Common.Collections.List(Of Common.Tuples.Tuple(Of WaterJunction, Double, Double)), td As Double, currTime As Double) As Double
            Dim toRet As Double = 0

            'Sum the weighted loads:
            Dim currLP As WaterJunction
            Dim loadTime As Double
            Dim loadSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier)
            Dim timeStep As Integer

            For lpIndex As Integer = 0 To lps.Count - 1
                loadTime = lps(lpIndex).Second
                'IMPORTANT CHECK:
                If loadTime < td Then Continue For

                currLP = lps(lpIndex).First
                loadSets = currLP.LoadDataSets
                If loadSets.Count = 0 Then Continue For

                ' Example: td 1 and loadTime 24 give 24 points, and currTime 5.6 maps to index 6
                ' (see GetIndex).
                timeStep = GetIndex(currTime, td, loadTime / td)
                ' Only the first load set's length is checked; every set is then read at that same
                ' index.
                If timeStep >= loadSets.First.LoadDataList.Count Then Continue For

                For Each ld As WaterDemand In loadSets
                    ' Each set is cast to WaterDemand here. Example: BaseDemand 2 and 3 with
                    ' values 0.5 and 1 at this index add 2*0.5 + 3*1 = 4.
                    toRet += ld.BaseDemand * ld.LoadDataList()(timeStep)
                Next
            Next

            Return toRet
        End Function
        ''' <summary>
        ''' Same walk for any load container, but the values at the index are summed as they are,
        ''' with no base demand factor.
        ''' </summary>
        Private Function ComputeCLV(lps As Common.Collections.List(Of Common.Tuples.Tuple(Of ILoadContainer, Double, Double)), td As Double, currTime As Double) As Double
            Dim toRet As Double = 0

            'Sum the weighted loads:
            Dim currLP As ILoadContainer
            Dim loadTime As Double
            Dim loadSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier)
            Dim timeStep As Integer

            For lpIndex As Integer = 0 To lps.Count - 1
                loadTime = lps(lpIndex).Second
                'IMPORTANT CHECK:
                If loadTime < td Then Continue For

                currLP = lps(lpIndex).First
                loadSets = currLP.LoadDataSets
                If loadSets.Count = 0 Then Continue For

                timeStep = GetIndex(currTime, td, loadTime / td)
                If timeStep >= loadSets.First.LoadDataList.Count Then Continue For

                toRet += (From ld In loadSets Select ld.LoadDataList()(timeStep)).Sum
            Next

            Return toRet
        End Function

        ''' <summary>
        ''' Adds each failure mode's rate, 1 / MTBF mean, to totMTBFSum and its rate times MTTR mean
        ''' to totMTTRSum. It then replaces totMTTRSum with total rate over that weighted sum, the
        ''' reciprocal of the rate-weighted mean repair time. A mode with no MTBF or a zero mean has
        ''' rate 0 and adds nothing to either sum, and one with no MTTR adds only its rate.
        ''' </summary>
        Private Sub AppendReliabilityValues(fmList As IEnumerable(Of FailureMode), ByRef totMTBFSum As Double, ByRef totMTTRSum As Double)
            'This is used to cascade reliability parameters
            'Note the use of sums of lambda and (1 / MTTR) below.

            For Each fm In fmList
                Dim fmMTBFVal As Double = 0
                Dim fmLamVal As Double = 0
                If fm.MTBF IsNot Nothing Then
                    fmMTBFVal = fm.MTBF.Mean
                    If fmMTBFVal <> 0 Then fmLamVal = 1 / fmMTBFVal
                End If

                totMTBFSum += fmLamVal

                Dim fmMTTRVal As Double = 0
                If fm.MTTR IsNot Nothing Then
                    fmMTTRVal = fm.MTTR.Mean
                    If fmMTTRVal <> 0 Then
                        totMTTRSum += fmLamVal * fmMTTRVal
                    End If
                End If
            Next

            ' Example: MTBF 100 with MTTR 2 and MTBF 50 with MTTR 4 give rates 0.01 and 0.02 (sum
            ' 0.03) and a weighted sum of 0.1, so totMTTRSum becomes 0.3. Whatever the caller
            ' passed in is added to by the loop before this division.
            totMTTRSum = If(totMTTRSum = 0, 0, totMTBFSum / totMTTRSum)
        End Sub
        ''' <summary>
        ''' A zero sum maps to zero rather than being divided. Continuing the example, 0.03 and 0.3
        ''' give an MTBF of about 33.3 and an MTTR of about 3.33, the rate-weighted mean repair
        ''' time.
        ''' </summary>
        Private Function InvertReliabilitySums(totMTBFSum As Double, totMTTRSum As Double) As Pair(Of Double, Double)
            'Here, when you're done accumulating lambda and (1 / MTTR) sums, this will invert them back into MTBF and MTTR.

            Dim newMTBF = If(totMTBFSum = 0, 0, 1 / totMTBFSum)
            Dim newMTTR = If(totMTTRSum = 0, 0, 1 / totMTTRSum)

            Return Util.UtilFuncs.MakePair(newMTBF, newMTTR)
        End Function

        ''' <summary>
        ''' Returns the first parse that finds both of its tags, or Nothing when neither tag pair is
        ''' present.
        ''' </summary>
        Private Function ParseTimeOfYearInnerString(paramValStr As String) As IDistribution
            'Try the modern case:
            Dim toRet = ParseTimeOfYearInnerString(paramValStr, "# of Years", ", Time of Year")
            If toRet IsNot Nothing Then Return toRet
            'Else see if it's a historical string
            Return ParseTimeOfYearInnerString(paramValStr, "B", "T")

        End Function
        ''' <summary>
        ''' Splits paramValStr at the two tags: the text between "noyTag:" and "toyTag:" is the
        ''' years distribution, and everything after "toyTag:" is the time-of-year distribution.
        ''' Each tag is found by its first occurrence, and the years tag must come first, since a
        ''' negative length makes Substring throw.
        ''' </summary>
        Private Function ParseTimeOfYearInnerString(paramValStr As String, noyTag As String, toyTag As String) As IDistribution
            Dim noyIID = noyTag & ":"
            Dim toyIID = toyTag & ":"

            Dim noyIDX = paramValStr.IndexOf(noyIID)
            If noyIDX < 0 Then Return Nothing

            Dim noyNxt = noyIDX + noyIID.Length
            Dim toyNxt = paramValStr.IndexOf(toyIID)
            If toyNxt < 0 Then Return Nothing

            ' Example: "# of Years: X, Time of Year: Y" yields " X" here and " Y" after the time
            ' tag; both are trimmed before parsing.
            Dim numItrStr = paramValStr.Substring(noyNxt, toyNxt - noyNxt)
            Dim numItrDist = ParseDistributionString(numItrStr.Trim, True)

            Dim toyNxt2 = toyNxt + toyIID.Length
            Dim toyStr = paramValStr.Substring(toyNxt2)

            Dim toyDist = ParseDistributionString(toyStr.Trim, True)

            Return New TimeOfYearBiasDistribution(numItrDist, toyDist)

        End Function
        ''' <summary>
        ''' Reads the text between "Initial: " and ", Subsequent: " as the initial distribution and
        ''' the rest as the subsequent one. Both markers must be present and in that order for the
        ''' Substring bounds to hold.
        ''' </summary>
        Private Function ParsePlacementInnerString(paramValStr As String, valDelim As Char) As IDistribution
            Dim iIDX = paramValStr.IndexOf("Initial: ") + "Initial: ".Length
            Dim sIDX = paramValStr.IndexOf(", Subsequent: ")
            Dim initial = paramValStr.Substring(iIDX, sIDX - iIDX)
            Dim initDist = ParseDistributionString(initial.Trim(), True)
            Dim subIDX = sIDX + ", Subsequent: ".Length
            Dim subs = paramValStr.Substring(subIDX)
            Dim subDist = ParseDistributionString(subs.Trim(), True)

            Return New PlacementDistribution(initDist, subDist)

        End Function
        ''' <summary>
        ''' An empty sequence sums to 0. An asset with no baseline specification yet (one just dropped
        ''' from the diagram's palette) adds nothing, as in the bus's fixed generation.
        ''' </summary>
        Private Function ComputeFixedProperty(items As IEnumerable(Of ISpecifiedBase), ByVal propGet As Func(Of Specification, Double)) As Double
            Return (From line In items Where line.BaseBaselineSpecification IsNot Nothing Select propGet(line.BaseBaselineSpecification)).Sum()
        End Function
        ''' <summary>
        ''' Unlike ComputeFixedProperty, no item is skipped: each BaselineSpecification goes to
        ''' propGet as it is. An empty sequence sums to 0.
        ''' </summary>
        Private Function ComputeFixedLineProperty(items As IEnumerable(Of Line), ByVal propGet As Func(Of Specification, Double)) As Double
            Return (From line In items Select propGet(line.BaselineSpecification)).Sum()
        End Function
        ''' <summary>
        ''' Pipe form of ComputeFixedLineProperty, with the same rule that every item's baseline is
        ''' passed on.
        ''' </summary>
        Private Function ComputeFixedPipeProperty(items As IEnumerable(Of WaterPipe), ByVal propGet As Func(Of Specification, Double)) As Double
            Return (From line In items Select propGet(line.BaselineSpecification)).Sum()
        End Function

        ''' <summary>
        ''' Adds every multiple of periodHrs from 0 up to, but not including, totalIntervalHrs,
        ''' skipping values already present. Example: a total of 24 with period 6 adds 0, 6, 12 and
        ''' 18. periodHrs must be positive for the loop to end.
        ''' </summary>
        Private Function LoadCriticalDates(tlc As IRegularPeriodData, critDates As Common.Collections.ICollection(Of Double), totalIntervalHrs As Double, periodHrs As Double, intervalHrs As Double) As Boolean
            Dim intervalValue As Double = 0
            'go through the number of intervals
            While intervalValue < totalIntervalHrs
                If Not critDates.Contains(intervalValue) Then critDates.Add(intervalValue)
                intervalValue += periodHrs
            End While
            Return True
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Searches every microgrid of the site for the first selected option tied to forEnt: an
        ''' entity option whose BaseEntity is forEnt, or a microgrid design option whose
        ''' DesignOption is forEnt. Matching is by reference, and Nothing means no selected option
        ''' matched.
        ''' </summary>
        Private Function FindTechOption(s As Site, forEnt As Common.Entities.IEntity) As TechnologyOption
            For Each mg As Microgrid In s.Microgrids
                For Each tech As ModelTechnologyOption In mg.LocalTechnologyOptions
                    If Not tech.IsSelected Then Continue For
                    Dim mto = TryCast(tech, ModelEntityOptionBase)
                    If mto IsNot Nothing AndAlso CObj(mto.BaseEntity) Is forEnt Then
                        Return mto
                    End If
                    Dim desOpt = TryCast(tech, MicrogridDesignOptionOption)
                    If desOpt IsNot Nothing AndAlso CObj(desOpt.DesignOption) Is forEnt Then
                        Return desOpt
                    End If
                Next
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Model-level lookup over the model's own options, which also matches water design
        ''' options. Unselected options are skipped.
        ''' </summary>
        Private Function FindTechOption(m As Model, forEnt As Common.Entities.IEntity) As TechnologyOption
            For Each tech As ModelTechnologyOption In m.LocalTechnologyOptions
                If Not tech.IsSelected Then Continue For
                Dim mto = TryCast(tech, ModelEntityOptionBase)
                If mto IsNot Nothing AndAlso CObj(mto.BaseEntity) Is forEnt Then
                    Return mto
                End If
                Dim desOpt = TryCast(tech, MicrogridDesignOptionOption)
                If desOpt IsNot Nothing AndAlso CObj(desOpt.DesignOption) Is forEnt Then
                    Return desOpt
                End If
                Dim wDesOpt = TryCast(tech, WaterDesignOptionOption)
                If wDesOpt IsNot Nothing AndAlso CObj(wDesOpt.DesignOption) Is forEnt Then
                    Return wDesOpt
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' forEnt's runtime type decides what can match: a Guid is compared with a specification
        ''' suboption's GUID, and a String with a microgrid or water realization's StringID. Other
        ''' types match nothing, and selection is not checked here.
        ''' </summary>
        Private Function FindTechSuboption(m As TechnologyOption, forEnt As Object) As TechnologySuboption
            For Each tech As TechnologySuboption In m.Suboptions
                Dim specSubOpt = TryCast(tech, SpecificationSuboptionBase)
                If specSubOpt IsNot Nothing AndAlso TypeOf forEnt Is Guid AndAlso specSubOpt.Specification.GUID = CType(forEnt, Guid) Then
                    Return specSubOpt
                End If
                Dim desOpt = TryCast(tech, MicrogridDesignOptionRealizationSuboption)
                If desOpt IsNot Nothing AndAlso TypeOf forEnt Is String AndAlso desOpt.Realization.StringID = CStr(forEnt) Then
                    Return desOpt
                End If
                Dim wDesOpt = TryCast(tech, WaterDesignOptionRealizationSuboption)
                If wDesOpt IsNot Nothing AndAlso TypeOf forEnt Is String AndAlso wDesOpt.Realization.StringID = CStr(forEnt) Then
                    Return wDesOpt
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' An entity whose MakeTechnologyOption returns Nothing adds nothing to the model.
        ''' </summary>
        Private Sub AddOption(m As Model, forEnt As IOptionalEntity)
            Dim toAdd = forEnt.MakeTechnologyOption()
            If toAdd IsNot Nothing Then
                m.LocalTechnologyOptions.Add(toAdd)
            End If
        End Sub
        ''' <summary>
        ''' Maps ofTime to an index in a cycle of numDPs points spaced withPeriod apart. CULng
        ''' rounds to nearest, so a time past the middle of a step moves on to the next point.
        ''' Example: ofTime 5.6, withPeriod 1, numDPs 24 gives period 6, index 6, cycle start 0 and
        ''' checker 7 &gt; 5.6, so 6. With ofTime 25 the cycle start is 24, the index is 1 and the
        ''' checker is 26, so 1. When the checker does not pass ofTime, the next index is taken,
        ''' wrapping to 0.
        ''' </summary>
        Private Function GetIndex(ofTime As Double, withPeriod As Double, numDPs As Integer) As Integer
            Dim period = CULng(ofTime / withPeriod)
            Dim periodSubIdx = CInt(period Mod numDPs)
            Dim interval = (withPeriod * numDPs)
            Dim prepended As Double = CULng(ofTime / interval) * interval
            Dim checker = prepended + ((periodSubIdx + 1) * withPeriod)
            If checker > ofTime Then Return periodSubIdx
            Return (periodSubIdx + 1) Mod numDPs
        End Function
        'Gets the index within the array of data points (loadDataList) of the datum, 
        'at the prescribed precision, that nearest succeeds the current time, ofTime.

        Private Function TraceAll(fromNode As Microgrid.GNode, ancestry As Path, into As Common.Collections.List(Of Path), hashCache As Common.Collections.HashSet(Of Integer)) As Pair(Of TraceResult, Integer)
            ' startCount lets the result report how many paths this call added, including those
            ' added by deeper Trace calls.
            Dim startCount = into.Count

            'Find connections, for each one do a DFS on the path
            If fromNode.HasEdges Then
                Dim currTR = TraceResult.None
                For Each outEdge In fromNode.OutEdges
                    Dim candidate = Trace(outEdge, fromNode, ancestry, into, hashCache)
                    ' Keeps the greatest result any edge produced, compared by enum value, with
                    ' TraceResult.None as the floor.
                    currTR = If(candidate.First > currTR, candidate.First, currTR)
                Next

                For Each inEdge In fromNode.InEdges
                    Dim candidate = Trace(inEdge, fromNode, ancestry, into, hashCache)
                    currTR = If(candidate.First > currTR, candidate.First, currTR)
                Next

                Return MakePair(currTR, into.Count - startCount)
            End If

            'otherwise, store this path, end the search
            into.Add(ancestry.Clone)
            ' A node with no edges ends its path: the Clone of ancestry is stored, and the call
            ' reports one path with result None.
            Return MakePair(TraceResult.None, 1)
        End Function

#End Region


#Region "From TMOAC"


#End Region

#End Region

    End Module
