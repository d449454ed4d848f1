Imports Common
Imports Common.Collections
Imports Common.Tuples
Imports Common.Numeric
Imports Common.Units
Imports Common.Util
Imports Common.DataMgmt
Imports Common.Time
Imports Common.Databinding
Imports Microgrid


Partial Public Module UtilFuncs
  ''' <summary>
  ''' Adds to the caller's value and never resets it, so several collections can be totalled into
  ''' one variable. Only fixed, non-null entries count, and only the volume of their first
  ''' specification.
  ''' </summary>
  Public Sub ComputeFixedVolume(Of SpecT As Specification)(vals As IEnumerable(Of ISpecified(Of SpecT)), ByRef vol As Double)
    For Each valToSpec As ISpecified(Of SpecT) In vals
      If valToSpec.IsFixed AndAlso Not valToSpec.IsNull Then vol += valToSpec.Specifications(0).Volume
    Next
  End Sub


  '================================================================================================================
  ' Longest Path methods
  '================================================================================================================

  ''' <summary>
  ''' Finds connecting paths starting from the given intermediate node. To find paths starting from a terminal node,
  ''' use <see cref="FindPaths"></see>.
  ''' </summary>
  ''' <param name="fromInt">The starting node (must be an intermediate graph node)</param>
  ''' <param name="into">The list that is populated with the paths</param>
  ''' <param name="pthCache">Used to track the unique ID values of paths (a path is unique if the two nodes or their reverses
  ''' have never been come across on this traversal). If a path has already been computed, it will not be added again to
  ''' the path list.</param>
  Public Function FindPathsFromIntermediate(fromInt As Microgrid.GNode, Optional into As List(Of Path) = Nothing,
                                                   Optional pthCache As HashSet(Of Integer) = Nothing) As List(Of Path)
    ' Terminal starts are handed straight to FindPaths, so either entry point accepts a terminal
    ' node.
    If fromInt.MGNode.IsTerminal Then Return FindPaths(fromInt, into, pthCache)

    ' The search prefers a leaf connected to the intermediate node and falls back to the node
    ' itself when no leaf is found.
    Dim searchNd As Microgrid.GNode = FindConnectedLeafNode(fromInt)
    If searchNd Is Nothing Then searchNd = fromInt
    ' A terminal leaf is traced the same way as a direct terminal start.
    If searchNd.MGNode.IsTerminal Then Return FindPaths(searchNd, into, pthCache)

    Dim newPth As New Path(Nothing, Nothing)
    If searchNd.MGNode.IsTerminal Then 'don't want to set a GNode for a terminal - that comes in the FindPaths() call
      newPth.Node1 = searchNd.MGNode
    Else
      ' A non-terminal start is recorded as a path item instead of being set as Node1.
      AddPathItem(searchNd.MGNode, newPth)
    End If

    ' When the caller supplies a list, paths are appended to it and the same list is returned.
    If into Is Nothing Then into = New List(Of Path)(100)
    TraceAll(searchNd, newPth, into, pthCache)
    Return into
  End Function

  ''' <summary>
  ''' Finds connecting paths starting from the given terminal node. To find paths starting from an intermediate node,
  ''' use <see cref="FindPathsFromIntermediate"/> instead.
  ''' </summary>
  ''' <param name="fromNode">The node to start the search from (must be a terminal)</param>
  ''' <param name="into">An optional list to use for adding paths (useful for high performance scenarios)</param>
  ''' <param name="pthCache">Used to track the unique ID values of paths (a path is unique if the two nodes or their reverses
  ''' have never been come across on this traversal). If a path has already been computed, it will not be added again to
  ''' the path list.</param>
  Public Function FindPaths(fromNode As Microgrid.GNode, Optional into As List(Of Path) = Nothing,
                                   Optional pthCache As HashSet(Of Integer) = Nothing) As List(Of Path)
    ' The terminal becomes the first end of the path, and the second end starts as Nothing.
    Dim newPth As New Path(fromNode.MGNode, Nothing)
    If into Is Nothing Then into = New List(Of Path)(100)
    TraceAll(fromNode, newPth, into, pthCache)
    Return into
  End Function

  ''' <summary>
  ''' Finds all nodes connecting to a specified node, searching from an optionally specified pipe collection.
  ''' </summary>
  ''' <param name="connectedTo">The node to search for connecting nodes to</param>
  ''' <param name="searchPipes">The collection of pipes to search through. It is important to pass this parameter with
  ''' the collection you want to look for pipes in. If not set, the collection of pipes within the network is looked
  ''' through and not included design option pipes.</param>
  ''' <param name="includeDesignOptions">True if design option pipes should be considered if the searchPipes is not set.
  ''' If searchPipes is set, the value of this parameter is irrelevant</param>
  ''' <returns>A list of nodes attached to 'connectedTo' via pipes in the searchPipes list. If no pipes are found to
  ''' any nodes, returns an empty list</returns>
  Public Function FindAllConnectedNodes(connectedTo As IWaterNode,
                                               Optional searchPipes As IEnumerable(Of WaterPipe) = Nothing,
                                               Optional includeDesignOptions As Boolean = False) As ICollection(Of IWaterNode)
    ' Without searchPipes, every pipe of the network is scanned, plus the design option pipes if
    ' requested. Passing the pipes explicitly avoids that full scan.
    If searchPipes Is Nothing Then searchPipes = FindAllPipes(connectedTo, includeDesignOptions)
    ' A hash set so that a node reached through several pipes is returned only once.
    Dim foundNodes As New UIDHashSet(Of IWaterNode)(4)
    For Each pip As WaterPipe In searchPipes
      Dim newNd As IWaterNode = pip.OtherNode(connectedTo)
      ' Pipes with no opposite node are skipped.
      If newNd IsNot Nothing Then foundNodes.Add(newNd)
    Next
    Return foundNodes
  End Function

  ''' <summary>
  ''' Find all pipes that are connected to a given node, either by previous versions of the network or with pipes in
  ''' design options. Note that using the search overloads including searchPipes are much more performant and should
  ''' be used whenever possible
  ''' </summary>
  ''' <param name="connectedTo">The node that the pipe is connected to</param>
  ''' <returns>A list of all pipes connected to the nodes</returns>
  Public Function FindAllPipes(connectedTo As IWaterNode, Optional searchDesignOptions As Boolean = False) As IList(Of WaterPipe)
    ' The base list is freshly built by the overload, so the AddRange calls below leave the
    ' network's collections untouched.
    Dim baseList As List(Of WaterPipe) = FindAllPipes(connectedTo, connectedTo.WaterNetwork.Pipes)
    If Not searchDesignOptions Then Return baseList

    ' No de-duplication is done here. A pipe listed in more than one collection appears once per
    ' listing.
    For Each dsgOp As WaterNetworkDesignOption In connectedTo.WaterNetwork.DesignOptions
      baseList.AddRange(FindAllPipes(connectedTo, dsgOp.Pipes))
      baseList.AddRange(FindAllPipes(connectedTo, dsgOp.FixedParts.Pipes.Keys))
    Next
    Return baseList
  End Function

  ''' <summary>
  ''' Finds all pipes connected to a given node in a given list of pipes
  ''' </summary>
  ''' <param name="connectedTo">The node that the pipe is connected to</param>
  ''' <param name="pipeList">The pipe list to search over. It is unknown whether the pipes are order sorted or not,
  ''' but the pipes should be unique and otherwise validated</param>
  ''' <returns>A list of all pipes connected to the node</returns>
  Public Function FindAllPipes(connectedTo As IWaterNode, pipeList As IEnumerable(Of WaterPipe)) As List(Of WaterPipe)
    Dim foundPipes As New List(Of WaterPipe)(4)
    For Each pip As WaterPipe In pipeList
      If pip.ConnectsTo(connectedTo) Then foundPipes.Add(pip)
    Next
    Return foundPipes
  End Function

  ''' <summary>
  ''' Find all pipes that are connected to both nodes, either by previous versions of the network or with pipes in
  ''' design options. Note that using the search overloads including searchPipes are much more performant and should
  ''' be used whenever possible
  ''' </summary>
  ''' <param name="connectedTo1">One of the nodes pipes can connect to</param>
  ''' <param name="connectedTo2">Another of the nodes pipes can connect to</param>
  ''' <returns>A list of all pipes connecting both nodes</returns>
  Public Function FindAllPipes(connectedTo1 As IWaterNode, connectedTo2 As IWaterNode) As IList(Of WaterPipe)
    ' Searches only the network's own pipe collection. Design option pipes are not included.
    Return FindAllPipes(connectedTo1, connectedTo2, connectedTo1.WaterNetwork.Pipes)
  End Function

  ''' <summary>
  ''' Finds all pipes that connect both 1 and 2
  ''' </summary>
  ''' <param name="connectedTo1">One of the nodes pipes can connect to</param>
  ''' <param name="connectedTo2">Another of the nodes pipes can connect to</param>
  ''' <param name="pipeList">The pipe list to search over. It is unknown whether the pipes are order sorted or not,
  ''' but the pipes should be unique and otherwise validated</param>
  ''' <returns>A list of all pipes connecting both nodes</returns>
  Public Function FindAllPipes(connectedTo1 As IWaterNode, connectedTo2 As IWaterNode,
                                      pipeList As IEnumerable(Of WaterPipe)) As IList(Of WaterPipe)
    Dim foundPipes As New List(Of WaterPipe)(4)
    For Each pip As WaterPipe In pipeList
      If pip.Connects(connectedTo1, connectedTo2) Then foundPipes.Add(pip)
    Next
    Return foundPipes
  End Function

  ''' <summary>
  ''' Find all lines that are connected to a given node, either by previous versions of the network or with lines in
  ''' design options. Note that using the search overloads including searchPipes are much more performant and should
  ''' be used whenever possible
  ''' </summary>
  ''' <param name="connectedTo">The node that the line is connected to</param>
  ''' <returns>A list of all lines connected to the nodes</returns>
  Public Function FindAllLines(connectedTo As IMicrogridNode) As IList(Of Line)
    ' Searches only the microgrid's own line collection.
    Return FindAllLines(connectedTo, connectedTo.Microgrid.Lines)
  End Function

  ''' <summary>
  ''' Finds all lines connected to a given node in a given list of lines
  ''' </summary>
  ''' <param name="connectedTo">The node that the line is connected to</param>
  ''' <param name="lineList">The line list to search over. It is unknown whether the lines are order sorted or not,
  ''' but the lines should be unique and otherwise validated</param>
  ''' <returns>A list of all lines connected to the node</returns>
  Public Function FindAllLines(connectedTo As IMicrogridNode, lineList As IEnumerable(Of Line)) As IList(Of Line)
    Dim foundLines As New List(Of Line)(4)
    For Each ln As Line In lineList
      If ln.ConnectsTo(connectedTo) Then foundLines.Add(ln)
    Next
    Return foundLines
  End Function

  ''' <summary>
  ''' Find all lines that are connected to both nodes, either by previous versions of the network or with lines in
  ''' design options. Note that using the search overloads including searchPipes are much more performant and should
  ''' be used whenever possible
  ''' </summary>
  ''' <param name="connectedTo1">One of the nodes lines can connect to</param>
  ''' <param name="connectedTo2">Another of the nodes lines can connect to</param>
  ''' <returns>A list of all lines connecting both nodes</returns>
  Public Function FindAllLines(connectedTo1 As IMicrogridNode, connectedTo2 As IMicrogridNode) As IList(Of Line)
    ' Searches only the microgrid's own line collection.
    Return FindAllLines(connectedTo1, connectedTo2, connectedTo1.Microgrid.Lines)
  End Function

  ''' <summary>
  ''' Finds all lines that connect both 1 and 2
  ''' </summary>
  ''' <param name="connectedTo1">One of the nodes lines can connect to</param>
  ''' <param name="connectedTo2">Another of the nodes lines can connect to</param>
  ''' <param name="lineList">The line list to search over. It is unknown whether the lines are order sorted or not,
  ''' but the lines should be unique and otherwise validated</param>
  ''' <returns>A list of all lines connecting both nodes</returns>
  Public Function FindAllLines(connectedTo1 As IMicrogridNode, connectedTo2 As IMicrogridNode,
                                      lineList As IEnumerable(Of Line)) As IList(Of Line)
    Dim foundLines As New List(Of Line)(4)
    For Each ln As Line In lineList
      If ln.Connects(connectedTo1, connectedTo2) Then foundLines.Add(ln)
    Next
    Return foundLines
  End Function

  ''' <summary>
  ''' Finds the time points at which any one of the load tier profiles changes from a given set of loads. The first
  ''' point is always 0.
  ''' </summary>
  ''' <param name="fromLoads">The loads for which to find the time points from</param>
  ''' <param name="forTier">The tier to find the time points for</param>
  Public Function FindAllLoadChangeTimes(fromLoads As IEnumerable(Of ILoadContainer),
                                                forTier As LoadTier) As IReadOnlyList(Of Double)
    ' Count enumerates fromLoads once more. A lazily evaluated sequence is therefore evaluated
    ' several times in this method.
    Dim createdFrmLoads As New List(Of ILoadContainer)(fromLoads.Count)
    For Each ldo As ILoadContainer In fromLoads
      If ldo.HasLoadOfType(forTier) Then createdFrmLoads.Add(ldo)
    Next
    ' If no load has this tier, the result is empty and the aggregated profile built from it is
    ' empty too.
    If createdFrmLoads.Count = 0 Then Return New List(Of Double)

    ' The least common duration is divided by 3600 to convert seconds into hours, the unit of
    ' every period and interval below.
    Dim leastComHr As Double = FindLeastCommonDuration(createdFrmLoads, Nothing) / 3600.0
    ' A load whose (period, interval) pair has already produced change times is skipped, because
    ' it would only add the same time points again.
    Dim loadPeriods As New HashSet(Of Integer)(fromLoads.Count)
    ' The initial capacity of 8760 is the number of hours in a 365-day year. It is only a sizing
    ' hint.
    Dim ldTimes As New HashSet(Of Double)(8760)
    For Each ldo As ILoadContainer In createdFrmLoads
      Dim lPer As Double = ldo.PeriodInUnits(TimeAccumulation.Units.Hours)
      Dim lInt As Double = ldo.IntervalInUnits(TimeAccumulation.Units.Hours)
      If loadPeriods.Contains(Common.Util.UtilFuncs.HashCombine(lPer, lInt)) Then Continue For
      For Each ld In ldo.LoadDataSets
        ' The pair is marked as done only after a data set actually reports critical dates. If
        ' none does, the next container with the same pair is still tried.
        If ld.HasLoadOfType(forTier) AndAlso LoadCriticalDates(ld, ldTimes, leastComHr, lPer, lInt) Then
          loadPeriods.Add(Common.Util.UtilFuncs.HashCombine(lPer, lInt))
          Exit For
        End If
      Next
    Next

    ' The HashSet removes times shared by several loads. Sorting puts them in ascending order,
    ' which the profile builders and the stats loops depend on.
    Dim retList As New List(Of Double)(ldTimes)
    retList.Sort()
    Return retList
  End Function

  ''' <summary>
  ''' Finds the time points at which any one of the load profiles changes from a given set of loads.
  ''' </summary>
  ''' <param name="fromLoads">The loads for which to find the time points from</param>
  Public Function FindAllLoadChangeTimes(fromLoads As IEnumerable(Of ILoadContainer)) As IReadOnlyList(Of Double)
    Dim leastComHr As Double = FindLeastCommonDuration(fromLoads, Nothing) / 3600.0
    Dim maxDataPoints As Integer = 0
    For Each ldo As ILoadContainer In fromLoads
      Dim lPer As Double = ldo.PeriodInUnits(TimeAccumulation.Units.Hours)
      ' This is used only as a capacity hint. For example, a 8760 h least common duration with a 1
      ' h period gives 8760 slots.
      maxDataPoints = CInt(Math.Max(maxDataPoints, leastComHr / lPer))
    Next

    Dim loadPeriods As New HashSet(Of Integer)(fromLoads.Count)
    Dim ldTimes As New HashSet(Of Double)(maxDataPoints)
    For Each ldo As ILoadContainer In fromLoads
      Dim lPer As Double = ldo.PeriodInUnits(TimeAccumulation.Units.Hours)
      Dim lInt As Double = ldo.IntervalInUnits(TimeAccumulation.Units.Hours)
      If loadPeriods.Contains(Common.Util.UtilFuncs.HashCombine(lPer, lInt)) Then Continue For
      For Each ld In ldo.LoadDataSets
        If LoadCriticalDates(ld, ldTimes, leastComHr, lPer, lInt) Then
          loadPeriods.Add(Common.Util.UtilFuncs.HashCombine(lPer, lInt)) : Exit For
        End If
      Next
    Next

    Dim retList As New List(Of Double)(ldTimes)
    retList.Sort()
    Return retList
  End Function

  ''' <summary>
  ''' Returns true if all of the loads have the exact same period accumulation (units, duration-period)
  ''' </summary>
  ''' <param name="fromLoads">The loads to search over</param>
  ''' <returns>As described</returns>
  Public ReadOnly Property AllLoadsHaveSamePeriod(fromLoads As IEnumerable(Of ILoadContainer)) As Boolean
    Get
      ' Zero or one load always counts as having the same period.
      If fromLoads.Count < 2 Then Return True
      ' -1 marks that no reference load has been read yet. This depends on Period never being
      ' negative.
      Dim per As Integer = -1 : Dim perVal As TimeAccumulation = Nothing
      For Each ldo In fromLoads
        If per < 0 Then
          per = ldo.Period : perVal = New TimeAccumulation(per, ldo.PeriodUnits)
        ElseIf Not New TimeAccumulation(ldo.Period, ldo.PeriodUnits).Equals(perVal) Then
          Return False
        End If
      Next
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Computes the aggregated load profile of all loads for a specified load tier. The profile is represented as a
  ''' dictionary of absolute date (in hours) vs average load value (in native units) from the previous time point
  ''' to the current. The value for key = 0 is always zero as previous time is 0 by definition
  ''' </summary>
  ''' <param name="fromLoads">The load objects to compile the data over. May not be empty</param>
  ''' <param name="forTier">The load tier for which to perform the compilation</param>
  ''' <returns>A dictionary as mentioned in the summary</returns>
  Public Function ComputeAggregatedLoadProfile(fromLoads As IEnumerable(Of ILoadContainer),
                                                      forTier As LoadTier) As Dictionary(Of Double, Double)
    ' The keys of the returned dictionary follow the order of these sorted times.
    Dim applicLoadChangeTimes As IReadOnlyList(Of Double) = FindAllLoadChangeTimes(fromLoads, forTier)

    Dim retProfile As New Dictionary(Of Double, Double)(applicLoadChangeTimes.Count)
    ' Period and interval are converted to hours once per container instead of once per time
    ' point.
    Dim useLoads As New List(Of (ldCont As ILoadContainer, period As Double, interval As Double))(fromLoads.Count)
    For Each ldCont In fromLoads
      If Not ldCont.HasLoadOfType(forTier) Then Continue For
      Dim lPeriod As Double = ldCont.PeriodInUnits(TimeAccumulation.Units.Hours),
          lInterval As Double = ldCont.IntervalInUnits(TimeAccumulation.Units.Hours)
      useLoads.Add((ldCont, lPeriod, lInterval))
    Next

    For strtIndx As Integer = 0 To applicLoadChangeTimes.Count - 1
      Dim aggLdVal As Double = 0.0, useTime As Double = applicLoadChangeTimes(strtIndx)
      For Each ldCont In useLoads
        ' The second argument is the number of points per interval. For example, a 24 h interval
        ' with a 1 h period gives 24 / 1 = 24. CInt rounds a fractional ratio rather than
        ' truncating it.
        Dim lIndx As Integer = GetIndex(useTime, ldCont.period, CInt(ldCont.interval / ldCont.period))
        For Each ldData In ldCont.ldCont.LoadDataSets
          ' Data sets shorter than the index add nothing instead of throwing, so profiles of
          ' unequal length can be combined.
          If ldData.HasLoadOfType(forTier) AndAlso lIndx < ldData.LoadDataList.Count Then
            aggLdVal += ldData.LoadDataList()(lIndx)
          End If
        Next
      Next
      ' Add throws on a duplicate key. The keys are unique here because the change times were
      ' collected in a HashSet.
      retProfile.Add(useTime, aggLdVal)
    Next

    Return retProfile
  End Function

  ''' <summary>
  ''' Computes the aggregated load profile of all loads for just the design load (base demand * load multiplier)
  ''' </summary>
  Public Function ComputeAggregatedLoadProfile(fromLoads As IEnumerable(Of WaterJunction)) _
      As Dictionary(Of Double, Double)
    Dim applicLoadChangeTimes As IReadOnlyList(Of Double) = FindAllLoadChangeTimes(fromLoads)

    Dim retProfile As New Dictionary(Of Double, Double)(applicLoadChangeTimes.Count)
    Dim useLoads As New List(Of (ldCont As WaterJunction, period As Double, interval As Double))(fromLoads.Count)
    For Each nd In fromLoads
      Dim lPeriod As Double = nd.PeriodInUnits(TimeAccumulation.Units.Hours),
          lInterval As Double = nd.IntervalInUnits(TimeAccumulation.Units.Hours)
      useLoads.Add((nd, lPeriod, lInterval))
    Next

    For Each strtTName As Double In applicLoadChangeTimes
      Dim aggLdVal As Double = 0.0
      For Each ldCont In useLoads
        Dim lIndx As Integer = GetIndex(strtTName, ldCont.period, CInt(ldCont.interval / ldCont.period))
        For Each ldData As WaterDemand In ldCont.ldCont.LoadDataSets
          ' Each demand adds its base demand times its multiplier at this index. All data sets of
          ' the junction count, with no tier filter.
          aggLdVal += ldData.BaseDemand * ldData.LoadDataList()(lIndx)
        Next
      Next
      retProfile.Add(strtTName, aggLdVal)
    Next

    Return retProfile
  End Function

  ''' <summary>
  ''' Computes the aggregated load profile of all loads. The profile is represented as a
  ''' dictionary of absolute date (in hours) vs total load value (in native units). Each time point represents
  ''' the load value from the previous time point to the current, starting from 0 until the end of the year and
  ''' thuse with num time points = 8760 if intervals are hourly. The value for key = 0 is always zero as previous time
  ''' is 0 by definition
  ''' </summary>
  ''' <param name="fromLoads">The load objects to compile the data over. May not be empty</param>
  ''' <returns>A dictionary as mentioned in the summary</returns>
  Public Function ComputeAggregatedLoadProfile(fromLoads As IEnumerable(Of ILoadContainer)) _
      As Dictionary(Of Double, Double)
    Dim applicLoadChangeTimes As IReadOnlyList(Of Double) = FindAllLoadChangeTimes(fromLoads)

    Dim retProfile As New Dictionary(Of Double, Double)(applicLoadChangeTimes.Count)
    Dim useLoads As New List(Of (ldCont As ILoadContainer, period As Double, interval As Double))(fromLoads.Count)
    For Each ldCont In fromLoads
      Dim lPeriod As Double = ldCont.PeriodInUnits(TimeAccumulation.Units.Hours),
          lInterval As Double = ldCont.IntervalInUnits(TimeAccumulation.Units.Hours)
      useLoads.Add((ldCont, lPeriod, lInterval))
    Next

    For Each strtTName As Double In applicLoadChangeTimes
      Dim compValue As Double = 0.0
      For Each ldCont In useLoads
        Dim indx As Integer = GetIndex(strtTName, ldCont.period, CInt(ldCont.interval / ldCont.period))
        ' Sums every data set of the container regardless of tier.
        compValue += ldCont.ldCont.LoadDataSets.Sum(Function(ln) ln.LoadDataList()(indx))
      Next
      retProfile.Add(strtTName, compValue)
    Next

    Return retProfile
  End Function

  ''' <summary>
  ''' Computes the basic statistics (min, mean, max) for any numeric pattern matching the <paramref name="fromVals"/>
  ''' </summary>
  ''' <param name="fromVals">The values to consider the load of</param>
  ''' <returns>A tuple consisting of (min, mean, max)</returns>
  ''' <remarks><paramref name="fromVals"/> must be ordered. Even if not constrained to one year, the implication is that
  ''' <paramref name="fromVals"/> describes a full year, so the period with which it is accumulated (ie time units) is
  ''' irrelevant for this function</remarks>
  Public Function ComputePatternStats(fromVals As IEnumerable(Of Double)) As Tuple(Of Double, Double, Double)
    ' The seeds make any real value replace them. On empty input, min stays Double.MaxValue, max
    ' stays Double.MinValue, and the mean is 0 / 0, which gives NaN rather than an exception.
    Dim cMin As Double = Double.MaxValue : Dim cMax As Double = Double.MinValue
    Dim runningSum As Double = 0.0, numPoints As Integer = 0
    For Each val As Double In fromVals
      If val < cMin Then cMin = val
      If val > cMax Then cMax = val
      runningSum += val
      numPoints += 1
    Next
    Return Common.Tuples.UtilFuncs.MakeTuple(cMin, runningSum / numPoints, cMax)
  End Function

  ''' <summary>
  ''' Computes the basic statistics (min, mean, max) for the aggregated as-load for all loads specified for a given load
  ''' tier.
  ''' </summary>
  ''' <param name="fromLoads">The loads to consider the load of</param>
  ''' <param name="forTier">The load tier for which to compute the data</param>
  ''' <returns>A tuple consisting of (min, mean, max)</returns>
  Public Function ComputeLoadStats(fromLoads As IEnumerable(Of ILoadContainer),
                                          forTier As LoadTier) As Tuple(Of Double, Double, Double)
    Dim aggProfile As Dictionary(Of Double, Double) = ComputeAggregatedLoadProfile(fromLoads, forTier)
    ' No load has this tier, so all three statistics are reported as zero.
    If aggProfile.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

    Dim runningAggVal As Double = 0
    Dim isFirst As Boolean = True
    Dim lastKVP As New KeyValuePair(Of Double, Double)
    Dim sum As Double = 0, min As Double = Double.MaxValue, max As Double = Double.MinValue
    ' Relies on the dictionary enumerating in insertion order, which is ascending time because the
    ' change times were sorted and no key is ever removed. Each value is held from its own time
    ' until the next key.
    For Each kvp As KeyValuePair(Of Double, Double) In aggProfile
      If Not isFirst Then
        Dim deltaT As Double = kvp.Key - lastKVP.Key
        ' Worked example: points (0, 2), (6, 4), (12, 1) with a least period of 1 h give sum = 6*2
        ' + 6*4 + 1*1 = 37 over 13 h, so the mean is about 2.85. The min is 1 and the max is 4.
        sum += deltaT * lastKVP.Value
        runningAggVal += deltaT
      Else : isFirst = False
      End If
      If kvp.Value > max Then max = kvp.Value
      If kvp.Value < min Then min = kvp.Value
      lastKVP = kvp
    Next

    'compute last time to end of year (there might not be a full year on/off cycle)
    Dim leastPeriod As Double = Double.MaxValue
    ' Only loads that have this tier set the closing period. At least one such load exists here,
    ' because the profile is not empty.
    For Each ln In fromLoads
      If Not ln.HasLoadOfType(forTier) Then Continue For
      Dim lPeriod As Double = ln.PeriodInUnits(TimeAccumulation.Units.Hours)
      leastPeriod = Math.Min(leastPeriod, lPeriod)
    Next

    ' The last point has no following key, so it is held for the shortest period among the loads
    ' of this tier. Without this chunk the final value would carry no weight in the mean.
    sum += lastKVP.Value * leastPeriod 'last chunk
    runningAggVal += leastPeriod
    Return Common.Tuples.UtilFuncs.MakeTuple(min, sum / runningAggVal, max)
  End Function

  ''' <summary>
  ''' Computes the basic statistics (min, mean, max) for the aggregated as-load for all loads specified, irrespective
  ''' of load tier.
  ''' </summary>
  ''' <param name="fromLoads">The loads to consider the load of</param>
  ''' <returns>A tuple consisting of (min, mean, max)</returns>
  Public Function ComputeLoadStats(fromLoads As IEnumerable(Of ILoadContainer)) As Tuple(Of Double, Double, Double)
    ' An empty input returns zeros before the period check or any division.
    If fromLoads.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)
    Dim allHaveSamePeriod As Boolean = AllLoadsHaveSamePeriod(fromLoads)

    ' The tuple order is (container, interval, period), both in hours. This is the reverse of the
    ' (period, interval) order used by the profile methods.
    Dim ldLstFstTmAccum As New List(Of Tuple(Of ILoadContainer, Double, Double))(fromLoads.Count)
    For Each ldo In fromLoads
      ldLstFstTmAccum.Add(Common.Tuples.UtilFuncs.MakeTuple(ldo, ldo.IntervalInUnits(TimeAccumulation.Units.Hours),
                                                            ldo.PeriodInUnits(TimeAccumulation.Units.Hours)))
    Next

    Dim durSum As Double = 0.0, perDurSum As Double = 0.0, min As Double = Double.MaxValue,
        max As Double = Double.MinValue
    'Simpler algorithm if all the loads have the same period
    If allHaveSamePeriod Then
      '=== Find all unique start/duration values by taking the LCM of all the durations and the accepted period values
      Dim leastComHr As Double = FindLeastCommonDuration(fromLoads, Nothing) / 3600
      ' Both the step and the query period come from the first load. This is only valid because
      ' every load was just shown to share the same period.
      Dim unitPeriod As Double = fromLoads.First.PeriodInUnits(TimeAccumulation.Units.Hours)
      Dim currPeriod As Double = fromLoads.First.PeriodInUnits(TimeAccumulation.Units.Hours)

      'Measure from the start of January 1 (for critical dates to line up better
      'start with a period long enough to minimize the number of points we have to find the CL for
      'keep in mind, it is likely that there are, and should be, more accurate ways to compute load stats if all loads
      ' have the same period (eliminating duplications inherently - including computing interval-queried values)
      ' i.e., a MUCH more performant algorithm
      Dim runCLVal As Double = ComputeCLV(ldLstFstTmAccum, currPeriod, 0), runningTi As Double = unitPeriod
      Do While runningTi <= leastComHr
        perDurSum += unitPeriod * runCLVal : durSum += unitPeriod
        If runCLVal > max Then max = runCLVal
        If runCLVal < min Then min = runCLVal
        runCLVal = ComputeCLV(ldLstFstTmAccum, currPeriod, runningTi)
        runningTi += unitPeriod
      Loop
    Else
      'A more expensive algorithm that is less efficient - note that the current algorithm for just one 'pass' on loads
      ' with different periods may not work at all because it doesn't account for different time intervals, but I think
      ' it will work for now because the as-loaded never changes across scenarios, so it doesn't matter what point
      ' we start at to traverse.
      Dim leastValue As New KeyValuePair(Of Double, Double)(0.0, 0.0)
      Dim valsOverTime As Dictionary(Of Double, Double) = ComputeAggregatedLoadProfile(fromLoads)
      ' If there are no change times, the result is zeros rather than a division by zero.
      If valsOverTime.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)
      For Each kvp As KeyValuePair(Of Double, Double) In valsOverTime
        Dim deltaT As Double = kvp.Key - leastValue.Key
        perDurSum += deltaT * leastValue.Value : durSum += deltaT
        If kvp.Value > max Then max = kvp.Value
        If kvp.Value < min Then min = kvp.Value
        leastValue = kvp
      Next

      'find the remaining least period to end of year
      Dim leastPeriod As Double =
              MathExt.Min(ldLstFstTmAccum, Function(v1, v2) v1.Third.CompareTo(v2.Third)).Third
      ' The last point is held for that shortest period so that it carries weight in the mean.
      perDurSum += leastValue.Value * leastPeriod : durSum += leastPeriod
    End If
    Return Common.Tuples.UtilFuncs.MakeTuple(min, perDurSum / durSum, max)
  End Function

  ''' <summary>
  ''' Computes the basic statistics (min, mean, max) for the as-load of an individual load for a given load tier. If
  ''' the load has no data of that tier, all values are zero.
  ''' </summary>
  ''' <param name="fromLoads">The loads to consider the load of</param>
  ''' <param name="forTier">The load tier for which to compute the data</param>
  ''' <returns>A tuple consisting of (min, mean, max)</returns>
  ''' <remarks>O(n) time</remarks>
  Public Function ComputeLoadStats(fromLoads As LoadDataWithTier, forTier As LoadTier) _
      As Tuple(Of Double, Double, Double)
    ' A load without this tier reports zeros instead of statistics over data of another tier.
    If Not fromLoads.HasLoadOfType(forTier) Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)
    Return ComputeLoadStats(fromLoads.LoadDataList)
  End Function

  ''' <summary>
  ''' Computes the basic statistics (min, mean, max) for the as-load for an individual load
  ''' </summary>
  ''' <param name="fromLoads">The load to find the CL data for</param>
  ''' <returns>A tuple consisting of (min, mean, max)</returns>
  ''' <remarks>O(1) time</remarks>
  Public Function ComputeLoadStats(fromLoads As IRegularPeriodData) As Tuple(Of Double, Double, Double)
    Return ComputeLoadStats(fromLoads.LoadDataList)
  End Function
End Module
