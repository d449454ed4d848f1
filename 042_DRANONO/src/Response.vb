Imports Common.Util
Imports Common.Numeric
Imports Common.Collections
Imports Common.Serialization
Imports Common.Entities
Imports Common.Logging
Imports Common.Exceptions

''' <summary>
''' Represents defining Responses by a singular value, a per-period mapping of year to value, AND/OR a cumulative mapping of year to value.
''' Corresponds to a single entry in <see cref="ResponseSet"/>s.
''' </summary>
''' <remarks>Mutable.</remarks>
<Serializable()>
Public Class Response
    Implements ISerializable

    ''' <summary>
    ''' Double.NegativeInfinity means unset (see HasSingleValue); any other value, including 0,
    ''' counts as set.
    ''' </summary>
    Private _singValue As Double
    ''' <summary>
    ''' Never Nothing after a constructor runs: empty or missing maps are replaced by the shared
    ''' EMPTY_RESP_DIC, which must never be written to.
    ''' </summary>
    Private _cumValues As DateRangeMap(Of Double)
    Private _periodValues As DateRangeMap(Of Double)

    ''' <summary>
    ''' Provides access to a singular value to be associated with a given <see cref="ResponseFunction"/> in
    ''' a <see cref="ResponseSet"/>.  Once set, this value will remain constant for the lifetime of the <see cref="ResponseSet"/>,
    ''' that is, with all calls to <see cref="ResponseSet.Response"/> from the point on which this value is set,
    ''' this singular value will be returned.
    ''' </summary>
    ''' <remarks>Mutable.</remarks>
    Public ReadOnly Property SingularValue As Double
        Get
            Return _singValue
        End Get
    End Property

    ''' <summary>
    ''' An empty <see cref="DateRangeMap(Of Double)"/> that can be shared between <see cref="Response"/>s that
    ''' do not have full cumulative response maps.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESP_DIC As New DateRangeMap(Of Double)(True)

    ''' <summary>
    ''' <para>
    ''' (Default = null = unset) Maps <see cref="DateYear"/>s to cumulative response function values
    ''' for that year.
    ''' </para><para>
    ''' Alternatively, maps <see cref="DatePair"/>s to combined cumulative response function values.
    ''' </para><para>
    ''' In the <see cref="ResponseSet"/>, the cumulative <see cref="Response"/>s take priority over
    ''' <see cref="PeriodValues"/> <see cref="Response"/>s, i.e., this property is checked for any
    ''' requested <see cref="Response"/> for which this and <see cref="PeriodValues"/> provide an
    ''' associated value.
    ''' </para>
    ''' </summary>
    Public ReadOnly Property CumulativeValues As IReadOnlyDateRangeMap(Of Double)
        Get
            Return _cumValues
        End Get
    End Property


    ''' <summary>
    ''' (Default = null = unset) Maps <see cref="DateYear"/>s to per-period response
    ''' function values for the <see cref="SystemModel"/> associated with the current
    ''' configuration with this <see cref="ResponseSet"/> assigned to it, with
    ''' multiply redundant <see cref="DateYear"/>s mapping to combined (but not
    ''' cumulative) response function values for multiple periods.
    ''' Multiply redundant <see cref="DateYear"/>s exist when multiple periods of time
    ''' are aggregated together.
    ''' The key for the <see cref="DateYear"/> entry will always be the end year
    ''' of the span of periods aggregated to achieve the combined value.
    ''' </summary>
    Public ReadOnly Property PeriodValues As IReadOnlyDateRangeMap(Of Double)
        Get
            Return _periodValues
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then
            Return True
        Else
            Dim other As Response = TryCast(obj, Response)
            Return other IsNot Nothing AndAlso Me = other
        End If
    End Function

    Public ReadOnly Property HasSingleValue As Boolean
        Get
            'This could be as easy as "Return SingularValue > NOVALUE", but if
            '  we implement something similar to ResponseSet.Trimmed, it will
            '  be helpful to be able to use this method to check whether a value
            '  has been given with less than perfect precision, but if e.g., the value
            '  is negative infinity (i.e., NOVALUE-x > NOVALUE is false), it still
            '  has a value
            Return Not Double.IsNegativeInfinity(SingularValue)
        End Get
    End Property

    Public ReadOnly Property HasPerPeriodValues As Boolean
        Get
            ' Relies on the map never being Nothing; the shared empty map reads as no values.
            Return _periodValues.Count > 0
        End Get
    End Property

    Public ReadOnly Property HasCumulativeValues As Boolean
        Get
            Return _cumValues.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Compares the single value exactly, then every key and value in enumeration order. Two
    ''' unset single values (both negative infinity) compare equal, but maps holding the same
    ''' entries in a different order compare unequal.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As Response, ByVal o2 As Response) As Boolean
        If (o1 Is o2) Then
            Return True
        ElseIf (o1._singValue <> o2._singValue) Then
            Return False
        ElseIf (o1._cumValues.Count <> o2._cumValues.Count OrElse
                o1._periodValues.Count <> o2._periodValues.Count) Then
            Return False
        Else
            Dim existing As IEnumerator(Of KeyValuePair(Of DateRange, Double)) = o1._periodValues.GetEnumerator()
            ' Current is undefined until the first MoveNext. Since the counts matched above,
            ' existing always has an item for each item of o2.
            existing.MoveNext()
            For Each item As KeyValuePair(Of DateRange, Double) In o2._periodValues
                Dim cur As KeyValuePair(Of DateRange, Double) = existing.Current
                If ((item.Value <> cur.Value) OrElse (cur.Key <> item.Key)) Then
                    Return False
                Else
                    existing.MoveNext()
                End If
            Next

            existing = o1._cumValues.GetEnumerator()
            existing.MoveNext()
            For Each item As KeyValuePair(Of DateRange, Double) In o2._cumValues
                Dim cur As KeyValuePair(Of DateRange, Double) = existing.Current
                If ((item.Value <> cur.Value) OrElse (cur.Key <> item.Key)) Then
                    Return False
                Else
                    existing.MoveNext()
                End If
            Next

            'all checks passed
            Return True
        End If
    End Operator

    Public Shared Operator <>(ByVal o1 As Response, ByVal o2 As Response) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' A null resp2 counts as zero and resp1 itself is returned, not a copy; both null gives
    ''' Nothing. multiplier scales only resp2, so -1 subtracts it.
    ''' </summary>
    Public Shared Function MergeByAdd(ByVal resp1 As Response, ByVal resp2 As Response, ByVal tfp As ITimeframeProvider, Optional ByVal multiplier As Integer = 1) As Response
        'If resp2 is null, it should be treated as zero, so we can just
        '  return resp1
        'If resp1 is null, it should also be treated as zero, so we should return
        '  resp2 unedited (or maybe we should create a new version (which
        '  would be the same except for the instance) so that we can control
        '  when other instances modify the one that we return to avoid
        '  cascades, but we've been using the opposite approach in most of
        '  our code, so we'll keep all of these together and fix it all as
        '  part of a defensive programming pass or something)?
        'When resp1 is not null, but resp2 is, we just return resp1
        If (resp2 Is Nothing) Then
            Return resp1
        End If

        Dim singVal As Double = 0
        Dim perPeriodMap As DateRangeMap(Of Double) = Nothing
        Dim cumMap As DateRangeMap(Of Double) = Nothing

        If (resp1 Is Nothing) Then
            If (resp2.HasPerPeriodValues) Then
                perPeriodMap = New DateRangeMap(Of Double)(resp2._periodValues.Count, False)
                For Each resp2Item As KeyValuePair(Of DateRange, Double) In resp2._periodValues
                    perPeriodMap.AddLastNoConflict(resp2Item.Key, multiplier * resp2Item.Value, False)
                Next
            End If

            If (resp2.HasCumulativeValues) Then
                cumMap = New DateRangeMap(Of Double)(resp2._cumValues.Count, False)
                For Each resp2Item As KeyValuePair(Of DateRange, Double) In resp2._cumValues
                    cumMap.AddLastNoConflict(resp2Item.Key, multiplier * resp2Item.Value, False)
                Next
            End If

            ' Unset stays negative infinity instead of being scaled. With multiplier -1 it
            ' would become positive infinity, which HasSingleValue treats as set.
            singVal = If(resp2.HasSingleValue, multiplier * resp2._singValue, Double.NegativeInfinity)
            Return New Response(cumMap, perPeriodMap, singVal)
        Else
            'Per the ResponseSet.Trimmed logic, in order for two values to be treated
            '  as full / not trimmed and the single value to be set to the
            '  actual entry for resp1, all three of the cumulative, perPeriod, and
            '  singular values must fit the given interval / be able to be added.
            'Here, we're fully adding the singular values, so if neither resp has
            '  a singular value, the result should be negative infinity (so it isn't
            '  accounted for in the final combo), or if one has a single value but
            '  the other is missing it in this area, we treat the the one with the actual
            '  value as the result.
            If (Not resp1.HasSingleValue AndAlso Not resp2.HasSingleValue) Then
                singVal = Double.NegativeInfinity
            Else
                ' A missing side counts as 0. For example, resp1 = 5, resp2 = 2 and multiplier
                ' -1 give 3; resp1 unset, resp2 = 4 and multiplier 2 give 8.
                If (resp1.HasSingleValue) Then
                    singVal += resp1.SingularValue
                End If
                If (resp2.HasSingleValue) Then
                    singVal += multiplier * resp2.SingularValue
                End If
            End If

            'Can't "Add" a null value to anything, so we simply ignore it (since
            '  we've already added all singular values).
            If (resp1.HasPerPeriodValues OrElse resp2.HasPerPeriodValues) Then
                perPeriodMap = MergeByAdd(resp1._periodValues, resp2._periodValues, tfp, multiplier)
            End If
            If (resp1.HasCumulativeValues OrElse resp2.HasCumulativeValues) Then
                cumMap = MergeByAdd(resp1._cumValues, resp2._cumValues, tfp, multiplier)
            End If

            Return New Response(cumMap, perPeriodMap, singVal)
        End If
    End Function

    ''' <summary>
    ''' Combines two values of the same type for the two maps into a combined value,
    ''' providing null to one of the provided maps can
    ''' be used to add from/to a clone of the other, or to convert a map of add-able
    ''' values into a map of combine-able values.
    ''' </summary>
    Public Shared Function MergeByAdd(ByVal map1 As IReadOnlyDateRangeMap(Of Double),
                                      ByVal map2 As IReadOnlyDateRangeMap(Of Double),
                                      ByVal tfp As ITimeframeProvider,
                                      Optional ByVal multiplier As Integer = 1) As DateRangeMap(Of Double)
        ' Unlike MergeByMultiply, a Nothing or empty map counts as zero. Every result except
        ' the both-Nothing case is a new map, so later edits to the result never reach either
        ' input.
        Dim resp3 As DateRangeMap(Of Double) = Nothing

        'If resp2 is null, it should be treated as zero, so we can just
        '  return resp1
        'If resp1 is null, it should also be treated as zero, so we should return
        '  resp2 unedited (or maybe we should create a new version (which
        '  would be the same except for the instance) so that we can control
        '  when other instances modify the one that we return to avoid
        '  cascades, but we've been using the opposite approach in most of
        '  our code, so we'll keep all of these together and fix it all as
        '  part of a defensive programming pass or something)
        'When resp1 is not null, but resp2 is, we just copy and return resp1
        If (map1 Is Nothing) Then
            If (map2 Is Nothing) Then
                Return Nothing
            Else
                'COPY resp2 instead of returning it directly so we don't 
                '  allow changes to the returned Response to propagate
                '  back into resp2
                resp3 = New DateRangeMap(Of Double)(map2.Count, False)
                For Each resp2Item As KeyValuePair(Of DateRange, Double) In map2
                    resp3.AddLastNoConflict(resp2Item.Key, multiplier * resp2Item.Value, False)
                Next
                Return resp3
            End If
        Else
            'It should be noted here that, if map1 is not null but NO
            '  responses are defined in it, but map2 is defined with some
            '  responses, then even if map2's first defined response does
            '  not start in self's first defined range, the interstitial
            '  time before map2's first defined response should take map2's
            '  value and not map1's (as map1's is undefined before that time,
            '  so we cannot say it is the same, whereas map2's says it should
            '  be the same as map2's first defined response before that time).
            If (map1.Count = 0) Then
                If (map2 Is Nothing OrElse map2.Count = 0) Then
                    'COPY so changes to the returned Response don't modify map1
                    Return New DateRangeMap(Of Double)(map1, True)
                Else
                    ' An empty map1 contributes nothing, so the result is map2 times
                    ' multiplier; for example, 3 with multiplier -1 becomes -3.
                    resp3 = New DateRangeMap(Of Double)(map2.Count, False)
                    For Each item As KeyValuePair(Of DateRange, Double) In map2
                        resp3.AddLastNoConflict(item.Key, multiplier * item.Value, False)
                    Next
                    Return resp3
                End If
            ElseIf (map2 Is Nothing OrElse map2.Count = 0) Then
                'COPY so changes to the returned Response don't modify map1
                Return New DateRangeMap(Of Double)(map1, True)
            Else
                ' From here on, multiplier applies only to map2's values; map1's values are
                ' used as they are.
                resp3 = New DateRangeMap(Of Double)(tfp.NumTimeIntervals, True)
                Dim j As Integer = 0
                Dim otherJ As Integer = 0
                ' Overwritten below when the maps start on different dates. When both start
                ' together, the first combined range begins at tfp.StartDate.
                Dim lastAddEnd As Date = tfp.StartDate
                'Add responses by adding the value of one index in this list and
                '   the value of one index in the other list to make one entry
                '   in the combined list at a time so we don't return null
                'We track the last used index in each list so far. For each response
                'interval (the next potential start date in the combined list) in this set
                'and returns the value of the next j index at that point.
                'We get the earliest start-soonest end interval after this list's lastResUsed index,
                'get the value at that point, then set the interval start date to the soonest such
                'end date
                'We can assume the following because of the "addNoConflict" in the map type
                '  as long as map1 is not null/empty
                Dim thisStart As Date = map1(j).Key.Lower
                ' Whichever map starts first contributes its own value alone up to one MARGIN
                ' before the other starts. For example, map1 from 2020 and map2 from 2022 give
                ' a range from 2020 to just before 2022 holding only map1's value.
                Dim otherStart As Date = map2(otherJ).Key.Lower
                If (thisStart < otherStart) Then
                    resp3.AddLastNoConflict(New DateRange(thisStart, otherStart - DateRange.MARGIN), map1(j).Value, True)
                    ' Advance only if map1's first range is over by map2's start; otherwise it
                    ' still overlaps map2 and is summed in the loop.
                    If (map1(j).Key.Upper <= otherStart) Then
                        j += 1
                    End If
                    lastAddEnd = otherStart
                ElseIf (otherStart < thisStart) Then
                    resp3.AddLastNoConflict(New DateRange(otherStart, thisStart - DateRange.MARGIN), multiplier * map2(otherJ).Value, True)
                    If (map2(otherJ).Key.Upper <= thisStart) Then
                        otherJ += 1
                    End If
                    lastAddEnd = thisStart
                End If

                ' Each pass emits one range from lastAddEnd to the earlier of the two current
                ' ends, summing both values. For example, map1 2020-2024 = 10 and map2
                ' 2020-2022 = 1, 2023-2026 = 2 with multiplier 1 give a range ending 2022 with
                ' 11, one ending 2024 with 12, and the tail below adds one up to 2026 with 2.
                While (j < map1.Count AndAlso otherJ < map2.Count)
                    Dim respPair As KeyValuePair(Of DateRange, Double) = map1(j)
                    Dim otherPair As KeyValuePair(Of DateRange, Double) = map2(otherJ)
                    Dim curEnd As Date = respPair.Key.Upper
                    Dim otherEnd As Date = otherPair.Key.Upper

                    'Adds the next ending soonest interval (i.e., next time we should change
                    '  either value)
                    Dim nextEnd As Date = MathExt.Min(curEnd, otherEnd)
                    resp3.AddLastNoConflict(New DateRange(lastAddEnd, nextEnd, True), respPair.Value + multiplier * otherPair.Value, True)
                    ' Starting the next range one MARGIN later keeps consecutive output ranges
                    ' from sharing a boundary date.
                    lastAddEnd = nextEnd + DateRange.MARGIN

                    ' When both ranges end on the same date, both indices advance.
                    If (curEnd <= nextEnd) Then
                        j += 1
                    End If
                    If (otherEnd <= nextEnd) Then
                        otherJ += 1
                    End If
                End While

                'Only one of these will actually execute, both conditions can't be
                '  satisfied--even with the MARGIN, they aren't close enough to resolve/overlap--at the same time
                Dim finalLastEnd As Date = map1.Last.Key.Upper
                ' The map that runs longer fills the tail with its remaining values alone (map2's
                ' are scaled, map1's are not); equal ends add nothing.
                Dim otherFinalLastEnd As Date = map2.Last.Key.Upper
                If (finalLastEnd < otherFinalLastEnd) Then
                    While (otherJ < map2.Count)
                        resp3.AddLastNoConflict(New DateRange(lastAddEnd, map2(otherJ).Key.Upper, True), multiplier * map2(otherJ).Value, True)
                        lastAddEnd = map2(otherJ).Key.Upper + DateRange.MARGIN
                        otherJ += 1
                    End While
                ElseIf (otherFinalLastEnd < finalLastEnd) Then
                    While (j < map1.Count)
                        resp3.AddLastNoConflict(New DateRange(lastAddEnd, map1(j).Key.Upper, True), map1(j).Value, True)
                        lastAddEnd = map1(j).Key.Upper + DateRange.MARGIN
                        j += 1
                    End While
                End If

                Return resp3
            End If
        End If
    End Function

    ''' <summary>
    ''' Combines two values of the same type for the two maps into a combined value,
    ''' providing null to one of the provided maps can
    ''' be used to add from/to a clone of the other, or to convert a map of add-able
    ''' values into a map of combine-able values (i.e., any/all of the provided
    ''' maps can be null).
    ''' </summary>
    Public Shared Sub MergeInPlaceByAdd(ByVal resp1 As Response, ByVal resp2 As Response, ByVal tfp As ITimeframeProvider, Optional ByVal multiplier As Integer = 1)
        ' resp1 is the target and must exist; a null resp2 counts as zero and leaves resp1
        ' untouched.
        If (resp1 Is Nothing) Then
            Throw New ApplicationError("Cannot merge a null response in place.")
        End If

        'If resp2 is null, it should be treated as zero, so we can just
        '  keep resp1
        If (resp2 Is Nothing) Then
            Return
        End If

        'Per the ResponseSet.Trimmed logic, in order for two values to be treated
        '  as full / not trimmed and the single value to be set to the
        '  actual entry for resp1, all three of the cumulative, perPeriod, and
        '  singular values must fit the given interval / be able to be added
        'Here, we're fully adding the singular values, so if neither resp has
        '  a singular value, the result should be negative infinity (so it isn't
        '  accounted for in the final combo), or if one has a single value but
        '  the other is missing it in this area, we treat the the one with the actual
        '  value as the result
        If (resp2.HasSingleValue) Then
            'If resp1 doesn't have a singular value, we treat it as 0 for 
            '  making the addition, so this amounts to treating it as unset.
            If (resp1.HasSingleValue) Then
                ' For example, 5 plus -1 * 2 gives 3; an unset resp1 simply takes multiplier *
                ' resp2.
                resp1._singValue += (multiplier * resp2._singValue)
            Else
                resp1._singValue = multiplier * resp2._singValue
            End If
        End If

        'Can't "Add" a null value to anything, so we simply ignore it (since
        '  we've already added all singular values)
        'We always need to at least recreate these dictionaries since the prior
        '  version's values did not take the more recent values into account
        If (resp1.HasPerPeriodValues OrElse resp2.HasPerPeriodValues) Then
            ' MergeByAdd returns a new map here, so resp1's old map, possibly the shared
            ' EMPTY_RESP_DIC, is replaced and never modified.
            resp1._periodValues = MergeByAdd(resp1._periodValues, resp2._periodValues, tfp, multiplier)
        End If
        If (resp1.HasCumulativeValues OrElse resp2.HasCumulativeValues) Then
            resp1._cumValues = MergeByAdd(resp1._cumValues, resp2._cumValues, tfp, multiplier)
        End If
    End Sub

    ''' <summary>
    ''' Combines two values of the same type for the two maps into a combined value, providing Nothing
    ''' to one of the provided maps will fail (i.e., not combine two things), as would provide
    ''' one non-null and one null in-place-modifiable maps.
    ''' </summary>
    Public Shared Function MergeByMultiply(ByVal map1 As IReadOnlyDateRangeMap(Of Double),
                                           ByVal map2 As IReadOnlyDateRangeMap(Of Double),
                                           ByVal tfp As ITimeframeProvider,
                                           Optional ByVal multiplier As Integer = 1) As DateRangeMap(Of Double)
        ' Unlike the add form, a Nothing map makes the product Nothing rather than counting as
        ' zero.
        Dim multSeries As DateRangeMap(Of Double) = Nothing

        If (map1 Is Nothing OrElse map2 Is Nothing) Then
            Return Nothing
        Else
            Dim resp1Len As Integer = map1.Count
            Dim resp2Len As Integer = map2.Count
            ' Capacity hint only; for example, 4 and 6 entries reserve 9.
            multSeries = New DateRangeMap(Of Double)(CInt(1.5 * Math.Max(resp1Len, resp2Len)), True)
            Dim j As Integer
            Dim otherJ As Integer

            'Try the heuristic for "Both Never change" and return a sinle continuous return mapping
            '  if it holds
            If (resp1Len = 1 AndAlso resp2Len = 1) Then
                multSeries.AddLastNoConflict(tfp.DateRange, map1(0).Value * multiplier * map2(0).Value, False)
                Return multSeries
            Else

                'Multiply responses only by multiplying the value of one index in 
                '   this list and the value of one index in the other list to make
                '  one entry in the product list at a time so we don't return null.
                'We track the last used index in each list so far. For each response
                'interval (the next potential start date in the product list) in this set
                'and returns the value of the next j index at that point.
                'We get the earliest start-soonest end interval after this list's lastResUsed index,
                'get the value at that point, then set the interval start date to the soonest such
                'end date
                j = 0
                otherJ = 0
                Dim lastAddEnd As Date = tfp.StartDate
                'We can assume the following because of the "addNoConflict" in the map type
                '  as long as map1 is not null/empty....albeit not sure why we would ever
                '  pass a 2-sided null to this method...  
                Dim thisStart As Date = map1(j).Key.Lower
                Dim otherStart As Date = map2(otherJ).Key.Lower
                If (thisStart < otherStart) Then
                    ' Where only one map has started, its value is copied rather than
                    ' multiplied, so the gap is not set to zero.
                    multSeries.AddLastNoConflict(New DateRange(thisStart, otherStart - DateRange.MARGIN), map1(j).Value, True)
                    If (map1(j).Key.Upper <= otherStart) Then
                        j += 1
                    End If
                    lastAddEnd = otherStart
                ElseIf (otherStart < thisStart) Then
                    multSeries.AddLastNoConflict(New DateRange(otherStart, thisStart - DateRange.MARGIN), multiplier * map2(otherJ).Value, True)
                    'See condition above for explanation
                    If (map2(otherJ).Key.Upper <= thisStart) Then
                        otherJ += 1
                    End If
                    lastAddEnd = thisStart
                End If

                'Once we've fixed the starting point on the first interval, then we
                '  always have the first part of the earrlier interval matching the
                '  first part of the val2 current interval and do not acces non existant indices
                While (j < resp1Len AndAlso otherJ < resp2Len)
                    Dim respPair As KeyValuePair(Of DateRange, Double) = map1(j)
                    Dim otherPair As KeyValuePair(Of DateRange, Double) = map2(otherJ)
                    Dim curEnd As Date = respPair.Key.Upper
                    Dim otherEnd As Date = otherPair.Key.Upper

                    'Find next ending soonest different value interval
                    Dim nextEnd As Date = MathExt.Min(curEnd, otherEnd)
                    ' multiplier is applied once to the product; for example, 2 * -1 * 3 = -6.
                    multSeries.AddLastNoConflict(New DateRange(lastAddEnd, nextEnd, True), respPair.Value * multiplier * otherPair.Value, True)
                    lastAddEnd = nextEnd + DateRange.MARGIN

                    If (curEnd <= nextEnd) Then
                        j += 1
                    End If
                    If (otherEnd <= nextEnd) Then
                        otherJ += 1
                    End If
                End While

                ' Only one of these will actually execute, both conditions can't be
                '  satisfied--even with the MARGIN, they aren't close enough to resolve/overlap--at the same time
                Dim finalLastEnd As Date = map1.Last.Key.Upper
                Dim otherFinalLastEnd As Date = map2.Last.Key.Upper
                If (finalLastEnd < otherFinalLastEnd) Then
                    ' The tail past the shorter map also keeps the longer map's remaining values
                    ' alone, not products.
                    While (otherJ < resp2Len)
                        multSeries.AddLastNoConflict(New DateRange(lastAddEnd, map2(otherJ).Key.Upper, True), multiplier * map2(otherJ).Value, True)
                        lastAddEnd = map2(otherJ).Key.Upper + DateRange.MARGIN
                        otherJ += 1
                    End While
                ElseIf (otherFinalLastEnd < finalLastEnd) Then
                    While (j < resp1Len)
                        multSeries.AddLastNoConflict(New DateRange(lastAddEnd, map1(j).Key.Upper, True), map1(j).Value, True)
                        lastAddEnd = map1(j).Key.Upper + DateRange.MARGIN
                        j += 1
                    End While
                End If

                Return multSeries
            End If
        End If
    End Function

    ''' <summary>
    ''' Combines two values of the same type for the two maps into a combined value.
    ''' If one of the provided responses is Nothing, the other one is returned as is;
    ''' the per-period and cumulative maps are only multiplied when both responses
    ''' provide them.
    ''' </summary>
    Public Shared Function MergeByMultiply(ByVal resp1 As Response, ByVal resp2 As Response, ByVal tfp As ITimeframeProvider, Optional ByVal multiplier As Integer = 1) As Response
        'If resp2 is null, we can just
        '  return resp1
        'If resp1 is null, we return
        '  resp2 unedited (or maybe we should create a new version (which
        '  would be the same except for the instance) so that we can control
        '  when other instances modify the one that we return to avoid
        '  cascades, but we've been using the opposite approach in most of
        '  our code, so we'll keep all of these together and fix it all as
        '  part of a defensive programming pass or something)
        If (resp1 Is Nothing) Then
            ' A Nothing side acts as the identity and the other response itself is returned,
            ' not a copy. MergeInPlaceByMultiply instead zeroes resp1 for a Nothing resp2.
            Return resp2
        ElseIf (resp2 Is Nothing) Then
            Return resp1
        Else
            ' Starts at 1 so an unset side drops out; for example, resp1 = 4 with resp2 unset
            ' and multiplier 1 gives 4.
            Dim singVal As Double = 1
            Dim perPeriodMap As DateRangeMap(Of Double) = Nothing
            Dim cumMap As DateRangeMap(Of Double) = Nothing

            'Per the ResponseSet.Trimmed logic, in order for two values to be treated
            '  as full / not trimmed and the single value to be set to the
            '  actual entry for resp1, all three of the cumulative, perPeriod, and
            '  singular values must fit the given interval / be able to be combined
            'Here, we're fully multiplying the singular values, so if neither resp has
            '  a singular value, the result should be negative infinity (so it isn't
            '  accounted for in the final combo), or if one has a single value but
            '  the other is missing it in this area, we treat the the one with the actual
            '  value as the result
            If (Not resp1.HasSingleValue AndAlso Not resp2.HasSingleValue) Then
                singVal = Double.NegativeInfinity
            Else
                If (resp1.HasSingleValue) Then
                    singVal *= resp1.SingularValue
                End If
                If (resp2.HasSingleValue) Then
                    singVal *= multiplier * resp2.SingularValue
                End If
            End If

            ' Maps are multiplied only when both sides have entries; a map present on one side
            ' only is dropped from the result.
            If (resp1.HasPerPeriodValues AndAlso resp2.HasPerPeriodValues) Then
                perPeriodMap = MergeByMultiply(resp1._periodValues, resp2._periodValues, tfp, multiplier)
            End If

            If (resp1.HasCumulativeValues AndAlso resp2.HasCumulativeValues) Then
                cumMap = MergeByMultiply(resp1._cumValues, resp2._cumValues, tfp, multiplier)
            End If

            Return New Response(cumMap, perPeriodMap, singVal)
        End If
    End Function

    ''' <summary>
    ''' Combines two values of the same type for the two maps into a combined value,
    ''' providing Nothing to one of the provided maps will imply that either that
    ''' entire half of the overall product has a value of 0d and, if the
    ''' half with the non-null maps is not already a full map for the given interval,
    ''' its cumulative and per-period maps will be reset to full maps of 0d 
    ''' for the given interval (unfortunately, this is required because the map class
    ''' doesn't (yet) have some type of dispose method), i.e., the returned
    ''' object will be non-null only if both of the provided values are non-null, but
    ''' if one is null, the other will be returned "zeroed out" for the given interval.
    ''' </summary>
    Public Shared Sub MergeInPlaceByMultiply(ByVal resp1 As Response, ByVal resp2 As Response, ByVal tfp As ITimeframeProvider, Optional ByVal multiplier As Integer = 1)
        If (resp1 Is Nothing) Then
            Throw New ApplicationError("Cannot merge a null response in place.")
        End If

        ' A Nothing resp2 is treated as zero: resp1's single value becomes 0 and each existing
        ' map gets 0 over tfp.DateRange.
        If (resp2 Is Nothing) Then
            resp1._singValue = 0d
            If (resp1._periodValues IsNot Nothing) Then
                ' The shared empty map must not be written to, since every Response without
                ' entries points at it, so a fresh map is swapped in first.
                If (resp1._periodValues Is EMPTY_RESP_DIC) Then
                    resp1._periodValues = New DateRangeMap(Of Double)(True)
                End If
                resp1._periodValues(tfp.DateRange) = 0d
            End If
            If (resp1._cumValues IsNot Nothing) Then
                If (resp1._cumValues Is EMPTY_RESP_DIC) Then
                    resp1._cumValues = New DateRangeMap(Of Double)(True)
                End If
                resp1._cumValues(tfp.DateRange) = 0d
            End If
            Return
        End If


        'Per the ResponseSet.Trimmed logic, in order for two values to be treated
        '  as full / not trimmed and the single value to be set to the
        '  actual entry for resp1, all three of the cumulative, perPeriod, and
        '  singular values must fit the given interval / be able to be added
        'Here, we're fully multiplying the singular values, so if neither resp has
        '  a singular value, the result should be negative infinity (so it isn't
        '  accounted for in the final combo), or if one has a single value but
        '  the other is missing it in this area, we treat the the one with the actual
        '  value as the result
        If (resp2.HasSingleValue) Then
            'If resp1 doesn't have a singular value, we treat it as unset.
            If (resp1.HasSingleValue) Then
                ' An unset resp2 leaves resp1's single value as it is; an unset resp1 takes
                ' multiplier * resp2 below.
                resp1._singValue *= multiplier * resp2._singValue
            Else
                resp1._singValue = multiplier * resp2._singValue
            End If
        End If

        'We recreate these dictionaries when both sides have entries since the prior
        '  version's values did not take the more recent values into account.
        If (resp1.HasPerPeriodValues AndAlso resp2.HasPerPeriodValues) Then
            resp1._periodValues = MergeByMultiply(resp1._periodValues, resp2._periodValues, tfp, multiplier)
        End If
        If (resp1.HasCumulativeValues AndAlso resp2.HasCumulativeValues) Then
            resp1._cumValues = MergeByMultiply(resp1._cumValues, resp2._cumValues, tfp, multiplier)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the keys and makes a running total in enumeration order; for example, per-period
    ''' values 1, 2, 3 give 1, 3, 6. Nothing gives Nothing, and an empty map gives an empty map.
    ''' </summary>
    Public Shared Function MakeDefaultCumulativeMap(ByVal fromPer As IReadOnlyDateRangeMap(Of Double)) As DateRangeMap(Of Double)
        If (fromPer Is Nothing) Then
            Return Nothing
        Else
            Dim cumulativeMap As DateRangeMap(Of Double) = New DateRangeMap(Of Double)(fromPer.Count, True)
            Dim runningSum As Double = 0d
            For Each item As KeyValuePair(Of DateRange, Double) In fromPer
                runningSum += item.Value
                cumulativeMap.AddLastNoConflict(item.Key, runningSum, False)
            Next

            Return cumulativeMap
        End If
    End Function

    Public Overridable Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Serialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Handlers see the node before any field is written.
        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))
        ' Always written, including negative infinity for unset.
        into.AddDouble("SingleValue", _singValue)

        ' Empty maps are omitted; Deserialize then falls back to the shared empty map.
        If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(_cumValues)) Then
            into.AddObject(NameOf(CumulativeValues), _cumValues)
        End If
        If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(_periodValues)) Then
            into.AddObject(NameOf(PeriodValues), _periodValues)
        End If

        Return errLog
    End Function

    Public Overridable Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                            ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

        Dim v As New Version(1, 2, 2810, 0)

        ' A missing value reads as negative infinity, i.e. unset.
        _singValue = Common.Serialization.UtilFuncs.ExtractDouble(from, "SingleValue", Double.NegativeInfinity, errLog, GetType(Response).Name, "")
        ' Missing maps fall back to the shared EMPTY_RESP_DIC, matching Serialize, which skips
        ' empty maps.
        _cumValues = Common.Serialization.UtilFuncs.ExtractObject(Of DateRangeMap(Of Double))(from, NameOf(CumulativeValues), EMPTY_RESP_DIC, Nothing, GetType(Response).Name, "")
        _periodValues = Common.Serialization.UtilFuncs.ExtractObject(Of DateRangeMap(Of Double))(from, NameOf(PeriodValues), EMPTY_RESP_DIC, Nothing, GetType(Response).Name, "")

        Return errLog
    End Function

    ''' <summary>
    ''' Non-empty maps are stored by reference, so later changes the caller makes to them show
    ''' up in this response; Nothing or empty maps become the shared empty map. The 0 default
    ''' for singVal counts as set, so pass negative infinity to leave it unset, as the
    ''' constructors do.
    ''' </summary>
    Protected Overridable Sub ResetResponses(Optional ByVal cumResps As DateRangeMap(Of Double) = Nothing,
                                             Optional ByVal perResps As DateRangeMap(Of Double) = Nothing,
                                             Optional ByVal singVal As Double = 0d)
        'passing negative infinity means the same thing as not providing a value (i.e.,
        '  leaving it unset)
        _singValue = singVal
        _cumValues = EMPTY_RESP_DIC
        If (cumResps IsNot Nothing AndAlso cumResps.Count > 0) Then
            _cumValues = cumResps
        End If
        _periodValues = EMPTY_RESP_DIC
        If (perResps IsNot Nothing AndAlso perResps.Count > 0) Then
            _periodValues = perResps
        End If
    End Sub

    Public Sub New(Optional ByVal cumResps As DateRangeMap(Of Double) = Nothing,
                   Optional ByVal periodResps As DateRangeMap(Of Double) = Nothing,
                   Optional ByVal singValue As Double = Double.NegativeInfinity)
        ResetResponses(cumResps, periodResps, singValue)
    End Sub

    Public Sub New(ByVal singValue As Double)
        ResetResponses(Nothing, Nothing, singValue)
    End Sub

    Public Sub New(ByVal copy As RENDAVAN.Response)
        ' DatePair keys become DateRange keys. An empty source map leaves its temp map
        ' Nothing, the loop then has nothing to visit, and ResetResponses stores the shared
        ' empty map.
        Dim numPeriods As Integer = copy.CumulativeValues.Count
        Dim tempCumMap As DateRangeMap(Of Double) = If(numPeriods = 0, Nothing, New DateRangeMap(Of Double)(numPeriods, True))

        For Each item As KeyValuePair(Of RENDAVAN.DatePair, Double) In copy.CumulativeValues
            tempCumMap.AddNoConflict(New DateRange(item.Key), item.Value, True)
        Next

        numPeriods = copy.PerPeriodValues.Count
        Dim tempPerPeriodMap As DateRangeMap(Of Double) = If(numPeriods = 0, Nothing, New DateRangeMap(Of Double)(numPeriods, True))

        For Each item As KeyValuePair(Of RENDAVAN.DatePair, Double) In copy.PerPeriodValues
            tempPerPeriodMap.AddNoConflict(New DateRange(item.Key), item.Value, True)
        Next

        ResetResponses(tempCumMap, tempPerPeriodMap, copy.SingleValue)
    End Sub

#Region "ISerializable Implementation"

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing

    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

#End Region

End Class
