Imports DRANONO
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Identified
Imports Common.Numeric
Imports Common.Time
Imports Common.Tuples
Imports Common.Util

Partial Public Module UtilFuncs

    Public Function ComputeLoadStats(ByVal ld As IEnumerable(Of Double)) As Tuple(Of Double, Double, Double)
        ' Empty input returns zeros, so the MaxValue and MinValue seeds never reach the result. ld
        ' is enumerated up to three times: Count, the loop, and Count again. For example, {2, 4,
        ' 9} gives (2, 5, 9).
        If ld.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue
        Dim total As Double = 0.0
        For Each d As Double In ld
            If d < min Then min = d
            If d > max Then max = d
            total += d
        Next

        ' Count is nonzero here because of the check above.
        Return Common.Tuples.UtilFuncs.MakeTuple(min, total / ld.Count, max)

    End Function

    ''' <summary>
    ''' Compute the statistics across a set of loads, and then aggregate them
    ''' We don't care about floodFill here cause they're all fed with the same thing
    ''' </summary>
    ''' <param name="fromLoads">A list of loads from which to find the min, mean and max</param>
    ''' <returns>A tuple (min, mean, max)</returns>
    Public Function ComputeLoadStats(ByVal fromLoads As IEnumerable(Of WaterJunction)) As Tuple(Of Double, Double, Double)
        ' Empty input returns (0, 0, 0) before either branch is chosen.
        If fromLoads.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

        ' A shared period selects fixed-step sampling; otherwise the change-point profile is
        ' walked.
        Dim uniformPeriod As Boolean = AllLoadsHaveSamePeriod(fromLoads)

        Dim intervals As New List(Of Tuple(Of WaterJunction, Double, Double))(fromLoads.Count)
        ' Second holds the interval and Third the period, both in hours. Later steps read the
        ' period from Third.
        For Each j As WaterJunction In fromLoads
            'cache the interval amount and period
            intervals.Add(Common.Tuples.UtilFuncs.MakeTuple(j, j.IntervalInUnits(TimeAccumulation.Units.Hours), j.PeriodInUnits(TimeAccumulation.Units.Hours)))
        Next

        Dim aggSum As Double = 0.0
        Dim aggDur As Double = 0.0

        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue

        'find the lcd
        If uniformPeriod Then
            ' The division by 3600 puts the duration on the same hour scale that period and t use.
            Dim fullDur As Double = FindLeastCommonDuration(fromLoads, Nothing) / 3600.0

            Dim period As Double = fromLoads.First.PeriodInUnits(TimeAccumulation.Units.Hours)

            Dim lpi As Double = fromLoads.First.PeriodInUnits(TimeAccumulation.Units.Hours)

            Dim val As Double = ComputeCLV(intervals, lpi, 0)
            ' t starts one period in, so each pass weights the value sampled at t minus period by
            ' a full period. With period 1 h and fullDur 3 h, the values at 0, 1 and 2 h are
            ' summed and aggDur ends at 3.
            Dim t As Double = period
            While t <= fullDur
                aggSum += period * val
                aggDur += period

                ' Min and max cover only the values that were weighted into the sum.
                If val > max Then max = val
                If val < min Then min = val

                val = ComputeCLV(intervals, lpi, t)
                t += period
            End While
        Else
            'compute the aggregated load profile--this ordered list will give us all the change point x-values.
            Dim loadStart As New KeyValuePair(Of Double, Double)(0, 0)
            Dim loadProfile As Dictionary(Of Double, Double) = ComputeAggregatedLoadProfile(fromLoads)
            ' Bail if it's empty
            If loadProfile.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

            For Each kvp As KeyValuePair(Of Double, Double) In loadProfile
                ' The weighting assumes the profile enumerates its keys in increasing time. Each
                ' step charges the previous value over the gap up to the current key. loadStart
                ' begins at (0, 0), so the time before the first key adds to aggDur but not to
                ' aggSum and lowers the mean. For example, profile {2: 5, 4: 3} with lastPeriod 1
                ' gives sum 0·2 + 5·2 + 3·1 = 13, duration 5, mean 2.6, min 3 and max 5.
                Dim dt As Double = kvp.Key - loadStart.Key
                aggSum += dt * loadStart.Value
                aggDur += dt

                If kvp.Value > max Then max = kvp.Value
                If kvp.Value < min Then min = kvp.Value

                loadStart = kvp
            Next

            ' Now, account for the end change value to the end
            Dim lastPeriod As Double = Common.Numeric.MathExt.Min(intervals, Function(v1, v2) v1.Third.CompareTo(v2.Third)).Third
            aggSum += loadStart.Value * lastPeriod
            aggDur += lastPeriod
        End If

        ' The mean is time-weighted: the sum of value × duration divided by the total duration.
        Return Common.Tuples.UtilFuncs.MakeTuple(min, aggSum / aggDur, max)

    End Function

    ''' <summary>
    ''' Compute the statistics across a set of loads, and then aggregate them
    ''' We don't care about floodFill here cause they're all fed with the same thing
    ''' </summary>
    ''' <param name="fromLoads">A list of loads from which to find the min, mean and max</param>
    ''' <returns>A tuple (min, mean, max)</returns>
    Public Function ComputeLoadStats(ByVal fromLoads As IEnumerable(Of WaterJunction), ByVal forTier As LoadTier) As Tuple(Of Double, Double, Double)
        ' Returns (0, 0, 0) when the tier has no change points.
        Dim loadProfile As Dictionary(Of Double, Double) = ComputeAggregatedLoadProfile(fromLoads, forTier)

        ' Bail if it's empty
        If loadProfile.Count = 0 Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

        Dim startDur As Double = 0.0
        ' loadStart is declared without a value; this flag makes sure it is assigned before it is
        ' first read.
        Dim useStart As Boolean = True
        Dim loadStart As KeyValuePair(Of Double, Double)
        Dim aggSum As Double = 0.0
        Dim aggDur As Double = 0.0

        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue

        For Each kvp As KeyValuePair(Of Double, Double) In loadProfile
            ' The first key is only recorded, not weighted, so unlike the untiered overload the
            ' time before the first change point is left out. For example, {1: 4, 3: 2} with
            ' endDur 1 gives sum 2·4 + 1·2 = 10, duration 3, mean 3.33, min 2 and max 4.
            If useStart Then
                useStart = False
            Else
                Dim dt As Double = kvp.Key - loadStart.Key
                aggSum += dt * loadStart.Value
                startDur += dt
                aggDur += dt
            End If

            If kvp.Value > max Then max = kvp.Value
            If kvp.Value < min Then min = kvp.Value

            loadStart = kvp
        Next

        ' Now, account for the end change value to the end
        Dim endDur As Double = Double.MaxValue
        ' Only junctions that carry the tier set the final step length, which is the shortest of
        ' their periods.
        For Each j As WaterJunction In fromLoads
            ' Catch the intersection with the correct times
            If Not j.HasLoadOfType(forTier) Then Continue For

            Dim junctionTimeStep As Double = j.PeriodInUnits(TimeAccumulation.Units.Hours)
            endDur = Math.Min(endDur, junctionTimeStep)
        Next

        aggSum += loadStart.Value * endDur
        startDur += endDur

        ' The divisor is startDur, the span from the first change point through the held final
        ' period.
        Return Common.Tuples.UtilFuncs.MakeTuple(min, aggSum / startDur, max)
    End Function

    ''' <summary>
    ''' Compute the aggregated load profile across the list of loads
    ''' </summary>
    ''' <param name="fromLoads">A list of loads from which to find the aggregated load profile</param>
    ''' <returns>A dictionary mapping x values (time in hrs) to load magnitudes (in appropriate units)</returns>
    Public Function ComputeAggregatedLoadProfile(ByVal fromLoads As IEnumerable(Of WaterJunction), ByVal forTier As LoadTier) As Dictionary(Of Double, Double)
        ' Profile keys follow the order in which FindAllLoadChangeTimes returns them.
        Dim xValsSet As IReadOnlyList(Of Double) = FindAllLoadChangeTimes(fromLoads, forTier)
        Dim loadProfile As New Dictionary(Of Double, Double)(xValsSet.Count)

        ' Junctions without the tier are dropped once here, and their period and interval are read
        ' once instead of once per slice.
        Dim crossProductData As New List(Of (Junction As WaterJunction, period As Double, timeStep As Double))(fromLoads.Count)
        For Each j As WaterJunction In fromLoads
            If Not j.HasLoadOfType(forTier) Then Continue For

            Dim jPeriod As Double = j.PeriodInUnits(TimeAccumulation.Units.Hours)
            Dim junctionTimeStep As Double = j.IntervalInUnits(TimeAccumulation.Units.Hours)
            crossProductData.Add((j, jPeriod, junctionTimeStep))
        Next

        For i As Integer = 0 To xValsSet.Count - 1
            Dim val As Double = 0.0
            Dim slice As Double = xValsSet(i)

            For Each loadInfo As (Junction As WaterJunction, period As Double, timeStep As Double) In crossProductData
                ' Get the index of the data point
                Dim dataPointIndex As Integer = GetIndex(slice, loadInfo.period, CInt(loadInfo.timeStep / loadInfo.period))

                For Each data As WaterDemand In loadInfo.Junction.LoadDataSets
                    ' Skip any data that doesn't have load of the specified tier, because it won't contribute to the load stats
                    If Not data.HasLoadOfType(forTier) Then Continue For

                    ' Each slice sums BaseDemand times the indexed factor over every matching data
                    ' set of every junction. For example, 10 × 0.5 plus 4 × 1.0 gives 9.
                    val += data.BaseDemand * data.LoadDataList()(dataPointIndex)
                Next
            Next

            ' Add throws ArgumentException if the same time appears twice in xValsSet.
            loadProfile.Add(slice, val)
        Next

        Return loadProfile
    End Function


    ''' <summary>
    ''' This function resolves the elements based on attributes and not identifiers
    ''' </summary>
    ''' <typeparam name="IDColT">The type of ID collection--found automatically</typeparam>
    ''' <typeparam name="SpecT">The type of the specification entity</typeparam>
    ''' <param name="ids">The current list of IDs. If any of the IDs found in the collection, they will be resolved ip</param>
    ''' <param name="fromList">The existing collection of entities from which to hook up the ids. IDs that are found in this collection are added to <paramref name="intoList"/></param>
    ''' <param name="intoList">The destination collection for entities that are resolved (IDs found in <paramref name="fromList"/>)</param>
    ''' <param name="resolveFunc">An optional conversion function to convert the old ID to the new ID. If specified, each entry in the collection is passed through this function to get the resolved ID. The resolved ID could be the original ID. If not specified (<c>Nothing</c>), the resolution is not performed.</param>
    ''' <remarks>The collection of IDs may contain more IDs than were in the original collection only when the result of <paramref name="resolveFunc"/> returns IDs that are not found in the collection, but found instead in the list. Otherwise, no new IDs can come into existence within this collection.</remarks>
    Public Sub ResolveEntities(Of SpecT As IUniquelyIdentified,
                                         IDColT As System.Collections.Generic.ICollection(Of Guid))(
        ByRef ids As IDColT, ByVal fromList As IReadOnlyKeyedCollection(Of Guid, SpecT), ByVal intoList As ICollection(Of SpecT), Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' ids is ByRef. The caller's variable becomes Nothing here when it is empty, and again at
        ' the end when every id was resolved, so callers get Nothing instead of an empty
        ' collection.
        If (ids Is Nothing OrElse ids.Count = 0) Then
            ids = Nothing
            Return
        End If

        ' From here on resolveFunc is never Nothing, so every lookup goes through it.
        If resolveFunc Is Nothing Then resolveFunc = AddressOf NullConverter(Of Guid, Guid)

        ' Removals wait until after the loop because changing ids while For Each enumerates it
        ' invalidates the enumerator. The original id is removed, not the resolved one.
        Dim toRemove As New List(Of Guid)(ids.Count)
        For Each id In ids
            Dim v As SpecT = Nothing
            If fromList.TryGetItem(resolveFunc(id), v) Then
                intoList.Add(v)
                toRemove.Add(id)
            End If
        Next
        For Each removeId In toRemove
            ids.Remove(removeId)
        Next
        ' Any ids left over are the ones that found no match in fromList.
        If ids.Count = 0 Then ids = Nothing
    End Sub

    ''' <summary>
    ''' Gets the load tiers used across the given list of entities (that have loads) and returns the corresponding load tier IDs (not the automatic identifiers)
    ''' </summary>
    ''' <param name="fromLSs">The list of entities from which to get the load tiers</param>
    ''' <returns>A list of the load tiers used in the load data sets and not referred to by automatic identifiers</returns>
    Public Function GetUsedLoadTiers(ByVal fromLSs As IEnumerable(Of ILoadContainer)) As IReadOnlyCollection(Of LoadTier)
        ' The default set is sized to the driver's tier count, which is the most tiers it can
        ' receive.
        Return GetUsedLoadTiers(fromLSs, New Common.Databinding.UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count))
    End Function
    ''' <summary>
    ''' Gets the load tiers used across the given list of entities (that have loads) and returns the corresponding load tier IDs (not the automatic identifiers)
    ''' </summary>
    ''' <param name="fromLSs">The list of entities from which to get the load tiers</param>
    ''' <param name="intoCol">The collection into which to place the found load tiers (it must be a set)</param>
    ''' <returns>The collection used to store these tiers (same as <paramref name="intoCol"/>)</returns>
    Public Function GetUsedLoadTiers(ByVal fromLSs As IEnumerable(Of ILoadContainer), ByVal intoCol As ICollection(Of LoadTier)) As IReadOnlyCollection(Of LoadTier)
        'first get the load tiers
        For Each ls As ILoadContainer In fromLSs
            For Each ld As LoadDataWithTier In ls.LoadDataSets
                ' Null tiers are skipped. The Contains check keeps duplicates out even when
                ' intoCol is not a set.
                If ld.LoadTier Is Nothing OrElse intoCol.Contains(ld.LoadTier) Then Continue For
                intoCol.Add(ld.LoadTier)
            Next
        Next
        Return intoCol
    End Function

    ''' <summary>
    ''' Get an attribute of a type of property
    ''' </summary>
    ''' <typeparam name="T">The type of the parent class</typeparam>
    ''' <param name="forProp">The string name of the property for which to fetch the attribute</param>
    ''' <param name="attrType">The type of attribute to find</param>
    ''' <returns>The attribute on the specified property, or <c>Nothing</c> if it cannot be found</returns>
    Public Function GetAttribute(Of T)(ByVal forProp As String, ByVal attrType As Type) As Attribute
        Return GetAttribute(GetType(T), forProp, attrType)
    End Function
    ''' <summary>
    ''' Get an attribute of a type of property
    ''' </summary>
    ''' <typeparam name="T">The type of the parent class</typeparam>
    ''' <param name="forInst">The instance of the class from which to fetch the attribute (unused)</param>
    ''' <param name="forProp">The string name of the property for which to fetch the attribute</param>
    ''' <param name="attrType">The type of attribute to find</param>
    ''' <returns>The attribute on the specified property, or <c>Nothing</c> if it cannot be found</returns>
    Public Function GetAttribute(Of T)(ByVal forInst As T, ByVal forProp As String, ByVal attrType As Type) As Attribute
        ' The lookup uses the static type T, not the runtime type of forInst. A derived instance
        ' typed as its base is therefore looked up on the base.
        Return GetAttribute(GetType(T), forProp, attrType)
    End Function
    ''' <summary>
    ''' Get an attribute of a type of property
    ''' </summary>
    ''' <param name="forType">The type of object containing the specified property</param>
    ''' <param name="forProp">The string name of the property for which to fetch the attribute</param>
    ''' <param name="attrType">The type of attribute to find</param>
    ''' <returns>The attribute on the specified property, or <c>Nothing</c> if it cannot be found</returns>
    Public Function GetAttribute(ByVal forType As Type, ByVal forProp As String, ByVal attrType As Type) As Attribute
        ' TypeDescriptor.GetProperties sees properties only, not fields, and looking a name up in
        ' the returned collection is case-sensitive.
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(forType)
        If pdc Is Nothing Then Return Nothing

        Dim descrProp As PropertyDescriptor = pdc(forProp)
        If descrProp Is Nothing Then Return Nothing

        Dim attrs As AttributeCollection = descrProp.Attributes
        If attrs Is Nothing Then Return Nothing

        ' If the property lacks the attribute, AttributeCollection returns the attribute type's
        ' public static Default instance when the type has one, so the result is not always
        ' Nothing. DescriptionAttribute has such a default, with an empty Description.
        Return attrs(attrType)
    End Function

    ''' <summary>
    ''' Gets the <see cref="System.ComponentModel.DescriptionAttribute"/> associated with the field
    ''' </summary>
    ''' <typeparam name="T">The type from which to extract the field</typeparam>
    ''' <param name="forProp">The string name of the field for which to extract the display name</param>
    ''' <returns>The display name for the given field or String.Empty if no display name is found</returns>
    Public Function GetDisplayValue(Of T)(ByVal forProp As String) As String
        Return GetDisplayValue(GetType(T), forProp)
    End Function
    ''' <summary>
    ''' Gets the <see cref="System.ComponentModel.DescriptionAttribute"/> associated with the field
    ''' </summary>
    ''' <typeparam name="T">The type from which to extract the field</typeparam>
    ''' <param name="inst">The instance from which to extract the field (unused)</param>
    ''' <param name="forProp">The string name of the field for which to extract the display name</param>
    ''' <returns>The display name for the given field or String.Empty if no display name is found</returns>
    Public Function GetDisplayValue(Of T)(ByVal inst As T, ByVal forProp As String) As String
        ' As with GetAttribute, GetType(T) is used, so the runtime type of inst plays no part.
        Return GetDisplayValue(GetType(T), forProp)
    End Function
    ''' <summary>
    ''' Gets the <see cref="System.ComponentModel.DescriptionAttribute"/> associated with the field
    ''' </summary>
    ''' <param name="ofType">The type from which to extract the field</param>
    ''' <param name="forProp">The string name of the field for which to extract the display name</param>
    ''' <returns>The display name for the given field or String.Empty if no display name is found</returns>
    Public Function GetDisplayValue(ByVal ofType As Type, ByVal forProp As String) As String
        ' The value comes from DescriptionAttribute. A missing property, or a property without the
        ' attribute, ends in String.Empty.
        Dim capDesc As System.ComponentModel.DescriptionAttribute = TryCast(GetAttribute(ofType, forProp, GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute)
        If Not capDesc Is Nothing Then Return capDesc.Description
        Return String.Empty
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given collection of power distribution lines
    ''' </summary>
    ''' <param name="assets">The list of assets to check</param>
    ''' <returns>The total capital cost to be incurred by retrofitting this year</returns>
    ''' <typeparam name="SpecT">The type of specifications used to compute the cost</typeparam>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalCost(Of SpecT As Specification)(ByVal assets As IEnumerable(Of ISpecified(Of SpecT))) As Decimal
        If assets Is Nothing Then Return 0D

        ' Only assets with IsFixed count, each priced by its first specification. Every fixed
        ' asset needs at least one entry in Specifications.
        Return assets.Sum(Function(t) If(t.IsFixed, ComputeCapitalCost(t, t.Specifications(0)), 0D))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given collection of power distribution lines
    ''' </summary>
    ''' <param name="assets">The list of assets to check</param>
    ''' <returns>The total capital cost to be incurred by retrofitting this year</returns>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalLineCost(ByVal assets As IEnumerable(Of Line)) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) If(t.IsFixed, ComputeCapitalLineCost(t, t.Specifications(0)), 0D))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given collection of water distribution pipes
    ''' </summary>
    ''' <param name="assets">The list of assets to check</param>
    ''' <returns>The total capital cost to be incurred by retrofitting this year</returns>
    ''' <remarks>This only includes pipes that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalPipeCost(ByVal assets As IEnumerable(Of WaterPipe)) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) If(t.IsFixed, ComputeCapitalPipeCost(t, t.Specifications(0)), 0D))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <typeparamref name="AssetT"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <typeparam name="SpecT">The type of specifications used to compute the cost</typeparam>
    ''' <typeparam name="AssetT">The type of assets to check</typeparam>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalCost(Of AssetT As ISpecified(Of SpecT), SpecT As Specification)(ByVal assets As IReadOnlyDictionary(Of AssetT, SpecT)) As Decimal
        If assets Is Nothing Then Return 0D

        ' Unlike the sequence overloads, every pair counts here and IsFixed is not checked.
        Return assets.Sum(Function(t) ComputeCapitalCost(Of SpecT)(t.Key, t.Value))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <typeparamref name="AssetT"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <typeparam name="SpecT">The type of specifications used to compute the cost</typeparam>
    ''' <typeparam name="AssetT">The type of assets to check</typeparam>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalCost(Of AssetT As ISpecified(Of SpecT), SpecT As Specification, StatT)(ByVal assets As IReadOnlyDictionary(Of AssetT, Tuple(Of SpecT, StatT))) As Decimal
        If assets Is Nothing Then Return 0D

        ' Only the specification in the tuple's first item affects the cost; the statistics are
        ' ignored.
        Return assets.Sum(Function(t) ComputeCapitalCost(Of SpecT)(t.Key, t.Value.First))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <see cref="Line"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalLineCost(ByVal assets As IReadOnlyDictionary(Of Line, LineSpec)) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) ComputeCapitalLineCost(t.Key, t.Value))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <see cref="Line"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <remarks>This only includes lines that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalLineCost(ByVal assets As IReadOnlyDictionary(Of Line, Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics))) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) ComputeCapitalLineCost(t.Key, t.Value.First))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <see cref="WaterPipe"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <remarks>This only includes pipes that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalPipeCost(ByVal assets As IReadOnlyDictionary(Of WaterPipe, WaterPipeSpec)) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) ComputeCapitalPipeCost(t.Key, t.Value))
    End Function

    ''' <summary>
    ''' Compute the total capital cost as assets retrofitted this time step, using the given dictionary of assets and specs across which a cost could be incurred
    ''' </summary>
    ''' <param name="assets">The dictionary mapping <see cref="WaterPipe"/>s to specifications incurring a cost in the <paramref name="assets"/></param>
    ''' <returns>The total capital cost to be incurred by retrofitting this time step</returns>
    ''' <remarks>This only includes pipes that have been retrofitted and not those being built</remarks>
    Public Function ComputeTotalCapitalPipeCost(ByVal assets As IReadOnlyDictionary(Of WaterPipe, Tuple(Of WaterPipeSpec, WaterPipeStatistics))) As Decimal
        If assets Is Nothing Then Return 0D

        Return assets.Sum(Function(t) ComputeCapitalPipeCost(t.Key, t.Value.First))
    End Function

    ''' <summary>
    ''' Compute the capital cost for an asset with its selected specification
    ''' </summary>
    ''' <typeparam name="SpecT">The type of the specification associated with retrofitting the asset</typeparam>
    ''' <param name="asset">The asset for which to compute the capital cost</param>
    ''' <param name="forSpec">The specification associated with the retrofit (used to decide which cost to use)</param>
    ''' <returns>The capital cost amount used for retrofitting the asset this time step</returns>
    Public Function ComputeCapitalCost(Of SpecT As Specification)(ByVal asset As ISpecified(Of SpecT), ByVal forSpec As SpecT) As Decimal
        If asset Is Nothing OrElse forSpec Is Nothing Then Return 0D
        ' Is compares references, so only the asset's own baseline instance selects RetrofitCost.
        ' Any other spec, even an equal copy, uses its own Cost.
        Return If(forSpec Is asset.BaselineSpecification, asset.RetrofitCost, forSpec.Cost)
    End Function

    ''' <summary>
    ''' Compute the capital cost for a power distribution line with its selected specification
    ''' </summary>
    ''' <param name="asset">The line for which to compute the capital cost</param>
    ''' <param name="forSpec">The specification associated with the retrofit (used to decide which cost to use)</param>
    ''' <returns>The capital cost amount used for retrofitting the asset this time step</returns>
    Public Function ComputeCapitalLineCost(ByVal asset As Line, ByVal forSpec As LineSpec) As Decimal
        If asset Is Nothing OrElse forSpec Is Nothing Then Return 0D
        ' The per-length cost is multiplied by Length in Double and then converted, so the Decimal
        ' cost passes through Double precision. CDec throws OverflowException if the product is
        ' NaN or outside the Decimal range. A length of 2.5 at a cost of 100 gives 250.
        Return CDec(asset.Length * CDbl(If(forSpec Is asset.BaselineSpecification, asset.RetrofitCost, forSpec.Cost)))
    End Function

    ''' <summary>
    ''' Compute the capital cost for a water distribution pipe with its selected specification
    ''' </summary>
    ''' <param name="asset">The pipe for which to compute the capital cost</param>
    ''' <param name="forSpec">The specification associated with the retrofit (used to decide which cost to use)</param>
    ''' <returns>The capital cost amount used for retrofitting the asset this time step</returns>
    Public Function ComputeCapitalPipeCost(ByVal asset As WaterPipe, ByVal forSpec As WaterPipeSpec) As Decimal
        If asset Is Nothing OrElse forSpec Is Nothing Then Return 0D
        ' Same rule as for lines: baseline spec by reference selects RetrofitCost, the product is
        ' computed in Double, and CDec can overflow.
        Return CDec(asset.Length * CDbl(If(forSpec Is asset.BaselineSpecification, asset.RetrofitCost, forSpec.Cost)))
    End Function

    ''' <summary>
    ''' Loads all technology options for the given site and the associated required microgrid(s)
    ''' </summary>
    ''' <param name="s">The site to have all associated options loaded in</param>
    Public Sub LoadAllTechnologyOptions(ByVal s As Site)
        ' Load the microgrids
        For Each mg As Microgrid In s.Microgrids : LoadAllTechnologyOptions(mg)
    Next
    End Sub

    ''' <summary>
    ''' Conditions a technology option for ensuring its correctness in creating dependencies in the dependency subsystem
    ''' </summary>
    ''' <param name="opt">The option to be conditioned</param>
    Public Sub ConditionTechnologyOption(ByVal opt As ModelTechnologyOption)
        ' An option without a baseline suboption is left unchanged.
        If opt.BaselineSuboption Is Nothing Then Return
        Dim bsub = opt.BaselineSuboption
        Dim start As Date = bsub.InnerTimeProvider.StartDate
        ' Only the values at the start date are set to zero; other dates keep what they had.
        bsub.ImplementabilityProbability(start) = 0.0
        bsub.UsabilityProbability(start) = 0.0
    End Sub

    ''' <summary>
    ''' Creates a <see cref="NecessitationSOSSuboptionDependency"/> from the <paramref name="dp"/>
    ''' </summary>
    ''' <param name="dp">The specification from which to create the dependency</param>
    ''' <returns>The <see cref="NecessitationSOSSuboptionDependency"/> that derives from <paramref name="dp"/>, the conversion from is lossless</returns>
    Public Function MakeTMONecessitationDependency(ByVal dp As SiteNecessitationDependency) As NecessitationSOSSuboptionDependency
        ' Create the dependency
        Dim sos As Site = dp.Site
        Dim targOpt As TechnologyOption = FindTechOption(sos, dp.TargetOption)
        ' Returns Nothing when the target option or suboption cannot be found, so callers must
        ' check the result.
        If targOpt Is Nothing Then Return Nothing
        Dim targSub As TechnologySuboption = FindTechSuboption(targOpt, dp.TargetSuboption)
        If targSub Is Nothing Then Return Nothing
        'Following are the defaults that used be set, so just set these to keep same value on reload
        Dim depRval As New NecessitationSOSSuboptionDependency(sos) With {
            .UseCumulativeResponses = False,
            .UsePeriodResponses = True,
            .UseSingleValueResponse = False
        }
        depRval.TargetSuboption = targSub
        ' The base name comes from the target option's StringID, and the site's existing
        ' necessitation dependencies are passed along with it.
        depRval.StringID = GenerateTempName(targOpt.StringID & " Dependency", 1, sos.NecessitationSuboptionDependencies, False, False)
        ' All found suboptions go into this single term. It is added below even if it ends up
        ' empty.
        Dim tdp As New SuboptionDependencyTerm(depRval)


        ' Terms whose option or suboption cannot be found are skipped. The result can therefore
        ' hold fewer suboptions than dp.Terms.
        For Each t As DependencyTerm In dp.Terms
            Dim opt As TechnologyOption = FindTechOption(sos, t.OptionEntity)
            If opt Is Nothing Then Continue For
            Dim subopt As TechnologySuboption = FindTechSuboption(opt, t.SuboptionEntity)
            If subopt Is Nothing Then Continue For
            tdp.Suboptions.Add(subopt)
        Next
        depRval.SuboptionTerms.Add(tdp)
        Return depRval
    End Function

End Module
