Option Strict On
Imports Common
Imports Common.Collections
Imports Common.Util
Imports Common.Exceptions
Imports Common.Tuples
Imports System.Numerics
Imports Common.Time
Imports Common.Databinding

' Associates option variable indices to choice indices.

' For a given option and date, GetOptionVariableIndex retrieves the variable index valid
' at that date, or -1 if the option is not part of this map.
' For a given choice index of an option, retrieves the suboption valid at a given date.

' Each date at which more than one suboption of an option is usable contributes a variable.
' A date at which exactly one suboption is usable is stored as a constant instead, with its
' own index, independent of the choice index.
Public Class MultiOptionDesignSpaceMap

    ' First value is the starting subopt index, second the starting choice within that
    ' choiceset at the start of the range.
    Private Class VarAndIndexRangeStart
        Inherits Tuple(Of Integer, Integer)

        Public Sub New(ByVal startSuboptIndex As Integer, ByVal startChoiceIndex As Integer)
            MyBase.New(startSuboptIndex, startChoiceIndex)
        End Sub

    End Class

    ' Keys hold the lowest and the highest choice index of each range
    Private Class SuboptionRangeMap
        Inherits SortedList(Of Pair(Of Integer, Integer), VarAndIndexRangeStart)

        Public Sub New(Optional ByVal initCap As Integer = 0)
            ' RangeComparer lets a point key find the range that contains it.
            MyBase.New(initCap, RangeComparer.INSTANCE)
        End Sub

    End Class

    ' First value is the option index, second the starting variable index,
    ' third the date at the start of the range
    Private Class OptionAndRangeStart
        Inherits Tuple(Of Integer, Integer, DateTime)

        Public Sub New(ByVal optIndex As Integer, ByVal startVarIndex As Integer, ByVal startDate As DateTime)
            MyBase.New(optIndex, startVarIndex, startDate)
        End Sub
    End Class

    Private Class RangeComparer
        Implements IComparer(Of Pair(Of Integer, Integer))
        Public Shared ReadOnly INSTANCE As New RangeComparer

        Public Function Compare(ByVal x As Pair(Of Integer, Integer), ByVal y As Pair(Of Integer, Integer)) As Integer Implements IComparer(Of Pair(Of Integer, Integer)).Compare
            ' Disjoint ranges sort by position, so the list holds its ranges in ascending
            ' index order and its binary search works.
            If y.First > x.Second Then Return -1
            If x.First > y.Second Then Return 1

            ' Only containment counts as equal. A point key (i, i) used for lookup therefore
            ' matches the one stored range that holds i, e.g. (5, 5) against a stored (3, 7).
            ' Adding a range that contains or lies inside a stored one is treated by the
            ' SortedList as a duplicate key.
            If Not (y.First < x.First OrElse y.Second > x.Second) OrElse
                    (x.First >= y.First AndAlso x.Second <= y.Second) Then
                Return 0
            End If

            ' Partly overlapping ranges, such as (3, 7) against (5, 9), have neither an order
            ' nor containment, so adding or looking one up throws here.
            Throw New ApplicationError("Overlapping ranges detected in design space range map range comparer.")
        End Function
    End Class

    ' Helps to hold the variable contributions for different suboption or constant values which may be active
    ' during the design year.
    Private Class DateSuboptRangeDic
        Inherits Dictionary(Of DateTime, SuboptionRangeMap)

        Public Sub New(Optional initCap As Integer = 0)
            MyBase.New(initCap)
        End Sub
    End Class

    ' Keys contain the lowest var index to highest var index of the range.
    ' Values store the option index, the starting variable index and the starting date of the range.
    Private ReadOnly _optVarMap As SortedList(Of Pair(Of Integer, Integer), OptionAndRangeStart)

    ' Maps an option array index to a set of variable indices.
    ' As this is comparatively sparse, this is a smaller dictionary, and copies to
    ' the corresponding range in _optVarMap as a specialized structure.
    Private ReadOnly _revOptVarMap As Dictionary(Of Integer, Pair(Of Integer, Integer))

    ' Maps date information to a specialized datekeyed structure mapping to var info
    Private ReadOnly _subOptMap As Dictionary(Of Integer, DateSuboptRangeDic)

    ' Holds the index of each constant suboption value, mapped therein. In this format
    ' the first key is the array index of the option in the design space. The second is
    ' the date interval in the timeframe and the value is the index of the associated
    ' constant suboption.
    Private ReadOnly _subOptConsts As Dictionary(Of Integer, Dictionary(Of DateTime, Integer))

    ''' <summary>
    ''' This is shared by every instance and handed out only as IReadOnlyDictionary, so it has
    ''' to stay empty.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DATE_INT_MAP As New Dictionary(Of DateTime, Integer)
    Private Shared ReadOnly EMPTY_DATE_DBL_MAP As New Dictionary(Of DateTime, Double)
    Private ReadOnly _revOptions As Dictionary(Of TechnologyOption, Integer)

    Public Property TimeframeProvider As ITimeframeProvider
    Public Property Options As IReadOnlyList(Of TechnologyOption)

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' This counts variables only. A map holding only constants still reports empty.
            Return _optVarMap.Count = 0
        End Get
    End Property

    ' Gets the total number of variables
    ' Can be used both for iteration by index, and capacity checks.
    Public ReadOnly Property NumVariables As Integer
        Get
            If _optVarMap.Count = 0 Then
                Return 0
            Else
                ' Variables are numbered from 0 without gaps and the keys are sorted, so the
                ' last key holds the highest index.
                Return _optVarMap.Keys.Last.Second + 1
            End If
        End Get
    End Property

    ' Gets the total number of constants.
    ' Can be used both for iteration by index, and capacity checks.
    Public ReadOnly Property NumConstants As Integer
        Get
            Dim ret As Integer = 0
            For Each dateConLst In _subOptConsts.Values
                ret += dateConLst.Count
            Next

            Return ret
        End Get
    End Property

    ' Retrieves the range of variable indices associated with a given option index.
    ' If the option is not represented within the map, returns { -1, -1 }
    Default Public ReadOnly Property OptionVariableRange(ByVal optIndex As Integer) As Pair(Of Integer, Integer)
        Get
            Dim ret As Pair(Of Integer, Integer) = Nothing
            If Not _revOptVarMap.TryGetValue(optIndex, ret) Then Return MakePair(-1, -1)
            Return ret
        End Get
    End Property

    ' Retrieves the range of variable indices as above
    Default Public ReadOnly Property OptionVariableRange(ByVal tecOpt As TechnologyOption) As Pair(Of Integer, Integer)
        Get
            ' Indexing the dictionary throws KeyNotFoundException for an option not passed to
            ' the constructor, whereas the index overload returns { -1, -1 }.
            Return OptionVariableRange(_revOptions(tecOpt))
        End Get
    End Property

    ' For a given option opt, maps a given suboption choice c at a particular date d to
    ' suboption used in the actual model. Does not factor in constants. As length of c
    ' may change between dates, a date for which no choices are mapped returns False, to indicate
    ' that the option is out of bounds at that date. A choice index outside of the mapped
    ' ranges also returns False.
    Public Function TryRetrieveOptionChoice(ByVal optIndex As Integer, ByVal atDate As DateTime, ByVal cIndex As Integer,
                                           ByRef subOptIndex As Integer) As Boolean

        subOptIndex = -1

        ' Get the mapped range associated with the active suboptions
        Dim suboptRange As SuboptionRangeMap = GetSuboptionRangeMap(optIndex, atDate)

        If suboptRange Is Nothing Then Return False

        ' Next, get the range to find indices, suboption
        Dim cRangeIndices As VarAndIndexRangeStart = Nothing

        ' The point range finds the range containing cIndex through RangeComparer. A negative
        ' cIndex never matches, since all choice ranges start at 0 or higher.
        If Not suboptRange.TryGetValue(New Pair(Of Integer, Integer)(cIndex, cIndex), cRangeIndices) Then Return False

        ' The offset within the range is added to the range's first suboption. With usability
        ' { 1, 1, 0, 1 }, choice 2 lies in range [2 - 2], which starts at suboption 3, so 2 -
        ' 2 + 3 = 3.
        subOptIndex = cIndex - cRangeIndices.Second + cRangeIndices.First

        Return True

    End Function

    ' As above, but actually retrieves the option choice as such
    Public Function TryRetrieveOptionChoice(ByVal tecOpt As TechnologyOption, ByVal atDate As DateTime, ByVal cIndex As Integer,
                                           ByRef into As TechnologySuboption) As Boolean
        into = Nothing

        Dim suboptIndex As Integer = 0
        If Not TryRetrieveOptionChoice(_revOptions(tecOpt), atDate, cIndex, suboptIndex) Then Return False

        ' This is valid only because the map was built from this option's SelectedSuboptions
        ' list in MapAllChoices.
        into = tecOpt.SelectedSuboptions(suboptIndex)
        Return True
    End Function

    ' Provides mapping of constant ONLY. Use subOptIndex as suboptIndex in this instance, as c is irrelevant.
    Public Function TryRetrieveOptionConstant(ByVal optIndex As Integer, ByVal atDate As DateTime,
                                             ByRef subOptIndex As Integer) As Boolean
        subOptIndex = -1

        ' First try to obtain a constant value.
        Dim conValDic As Dictionary(Of DateTime, Integer) = Nothing

        If Not _subOptConsts.TryGetValue(optIndex, conValDic) Then Return False
        If Not conValDic.TryGetValue(atDate, subOptIndex) Then
            subOptIndex = -1
            Return False
        End If

        Return True
    End Function

    ' As TryRetrieveOptionConstant above, but retrieves the option choice as such
    Public Function TryRetrieveOptionConstant(ByVal tecOpt As TechnologyOption, ByVal atDate As DateTime,
                                             ByRef into As TechnologySuboption) As Boolean
        into = Nothing

        Dim suboptIndex As Integer = 0
        If Not TryRetrieveOptionConstant(_revOptions(tecOpt), atDate, suboptIndex) Then Return False

        into = tecOpt.SelectedSuboptions(suboptIndex)
        Return True
    End Function

    ' Provides the zero-based suboption indices for the constant suboptions of
    ' a given option, keyed by date. Property is merely provided for iteration over
    ' what constants may exist and therefore map to the output suboptions. Returns an
    ' empty dictionary if the option has no constants within the map.
    Public ReadOnly Property AllSuboptConstants(ByVal optIndex As Integer) As IReadOnlyDictionary(Of DateTime, Integer)
        Get
            Dim suboptDic As Dictionary(Of DateTime, Integer) = Nothing
            If Not _subOptConsts.TryGetValue(optIndex, suboptDic) Then Return EMPTY_DATE_INT_MAP
            Return suboptDic
        End Get
    End Property

    Public ReadOnly Property AllSuboptConstants(ByVal tecOpt As TechnologyOption) As IReadOnlyDictionary(Of DateTime, Integer)
        Get
            Return AllSuboptConstants(_revOptions(tecOpt))
        End Get
    End Property

    ' Determines, with respect to index and given date d, whether the option associated with
    ' optIndex (or tecOpt) has a constant suboption at that date.
    Public ReadOnly Property IsConstant(ByVal optIndex As Integer, ByVal atDate As DateTime) As Boolean
        Get
            ' The literal is passed as a temporary, so the found index is discarded and only
            ' the result matters.
            Return TryRetrieveOptionConstant(optIndex, atDate, -1)
        End Get
    End Property

    Public ReadOnly Property IsConstant(ByVal tecOpt As TechnologyOption, ByVal atDate As DateTime) As Boolean
        Get
            Return TryRetrieveOptionConstant(tecOpt, atDate, Nothing)
        End Get
    End Property

    ' Retrieves the variable index of the given option which is valid at date d. If the option
    ' or the date is not mapped, returns -1.
    Public Function GetOptionVariableIndex(ByVal optIndex As Integer, ByVal d As Date) As Integer
        Dim rng As Pair(Of Integer, Integer) = Me.OptionVariableRange(optIndex)

        ' Option does not correspond, return -1
        If rng.First = -1 Then Return -1

        ' Within the variable range, cycle through each variable
        For i As Integer = rng.First To rng.Second
            ' Each variable is looked up in its own range, since an option's variables may
            ' fall into several ranges split by constant or unmapped dates. The offset
            ' restarts at each range's start date. E.g. with dates d0 to d4 and d2 constant,
            ' variables 0 and 1 start at d0 and variables 2 and 3 start at d3, so variable 3
            ' lies at d3 stepped once. This recovers the mapped date only while IncrementDate
            ' steps through the same dates that EnumerateTimeframe yielded in MapAllChoices.
            Dim rngAndIdx As OptionAndRangeStart = GetOptionAndRangeStart(i)

            ' Keys in optVarMap relate to actual variable indices, so seconds
            ' can be used for calculating time with variable interval start to find the offset

            Dim ofs As Integer = i - rngAndIdx.Second

            ' For each variable, retrieve the date of the variable and compare.

            Dim tVal As Date = TimeframeProvider.IncrementDate(rngAndIdx.Third, ofs)
            ' The comparison is exact DateTime equality, so a date between timeframe steps
            ' never matches.
            If tVal = d Then Return i
        Next

        ' If no variable matches, the input date or option index is invalid.
        Return -1
    End Function

    Public Function GetOptionVariableIndex(ByVal tecOpt As TechnologyOption, ByVal d As Date) As Integer
        Return GetOptionVariableIndex(Me._revOptions(tecOpt), d)
    End Function

    Public Function GetOptionChoiceIndex(ByVal tecOpt As TechnologyOption, ByVal ofSubopt As TechnologySuboption, ByVal d As Date) As Integer
        Return GetOptionChoiceIndex(Me._revOptions(tecOpt), tecOpt.SelectedSuboptions.IndexOf(ofSubopt.GUID), d)
    End Function

    ' Get the primary option choice index corresponding to a given, suboption index
    ' and date. If such is unavailable, returns -1. Does NOT detect constants.
    Public Function GetOptionChoiceIndex(ByVal optIndex As Integer, ByVal subOptIndex As Integer, ByVal d As Date) As Integer
        ' A negative suboption index returns -1 in the loop below, since every range starts at
        ' suboption 0 or higher.
        Dim suboptRange As SuboptionRangeMap = GetSuboptionRangeMap(optIndex, d)

        If suboptRange Is Nothing Then Return -1

        For Each kvp In suboptRange
            Dim cRangeIndices As VarAndIndexRangeStart = kvp.Value

            ' * If we have already passed subOptIndex, then there is no need to
            '   check any more, as the ranges are mapped in ascending order. Therefore, if we have
            '   proceeded past the index of the desired suboption during iteration
            '   over ranges, this means that suboptIndex was never mapped. In such
            '   a circumstance return -1.

            ' * If we are behind, we continue until a range which features the
            '   value of subOptIndex, i.e. subOptIndex >= cRangeIndices.First AND
            '   subOptIndex <= cRangeIndices.First + (Range Length)

            Dim cRangeStart As Integer = cRangeIndices.First

            ' If cRangeStart is > subOptIndex, we have passed it. Based on the structure of
            ' the range map, there is no way for us to obtain any additional indices
            ' which equate to suboptIndex. Therefore, return as desired data is unavailable.
            If cRangeStart > subOptIndex Then Return -1

            ' If subOptIndex is higher than the highest mapped index for the range in use, there
            ' may be another range which matches. Continue iteration until either found
            ' or the condition above is used to detect that the desired index is not mapped.

            Dim cRangeLen As Integer = kvp.Key.Second - kvp.Key.First
            If (cRangeStart + cRangeLen) < subOptIndex Then Continue For

            ' Continuing that example, suboption 3 lies in the range that starts at suboption
            ' 3 with key [2 - 2], so it maps to choice 2 + (3 - 3) = 2. Suboption 2 is passed
            ' over and returns -1 above.
            Return kvp.Key.First + (subOptIndex - cRangeStart)

        Next

        ' The suboption is not usable at date d.
        Return -1
    End Function

    ' Maps a suboption within the given list of suboptions to its choice index for
    ' the option and date of the given variable.
    Public Function GetOptionChoiceIndex(ByVal varIndex As Integer, ByVal ofSubopt As TechnologySuboption,
                                         ByVal allSubopts As IReadOnlyList(Of TechnologySuboption)) As Integer
        Return GetOptionChoiceIndex(varIndex, allSubopts.IndexOf(ofSubopt))
    End Function

    ' As GetOptionChoiceIndex above, but focuses on suboptions directly.
    Public Function GetOptionChoiceIndex(ByVal varIndex As Integer, ByVal subOptIndex As Integer) As Integer
        Dim datePair As Pair(Of Integer, DateTime) = GetOptionAndDate(varIndex)
        Return GetOptionChoiceIndex(datePair.First, subOptIndex, datePair.Second)
    End Function

    ' Retrieves the suboption for a given choice index of an option at a given date.
    ' Does not factor in constants. Returns Nothing if the choice is not mapped.
    Public Function GetOptionChoice(ByVal tecOpt As TechnologyOption, ByVal atDate As DateTime, ByVal cIndex As Integer) As TechnologySuboption
        Dim ret As TechnologySuboption = Nothing
        Me.TryRetrieveOptionChoice(tecOpt, atDate, cIndex, ret)
        Return ret
    End Function

    ' As above, but taking an option index and resolving constants as OptionChoice does.
    ' If no suboption can be found for the option, date and choice index, Nothing
    ' will be returned.
    Public Function GetOptionChoice(ByVal optIndex As Integer, ByVal atDate As DateTime, ByVal cIndex As Integer) As TechnologySuboption
        Dim foundOptChoice As Integer = Me.OptionChoice(optIndex, atDate, cIndex)
        Return If(foundOptChoice < 0, Nothing, Me.Options(optIndex).SelectedSuboptions(foundOptChoice))
    End Function

    ' Gets the suboption index for a given option by direct or indirect means. For a
    ' choice index of 0 or more, the choice map is tried first and the constant second.
    ' For a negative choice index, the constant is tried first.
    ' If no valid options in either constant or non-constant mapping, returns -1.
    Public ReadOnly Property OptionChoice(ByVal optIndex As Integer, ByVal atDate As DateTime, ByVal cIndex As Integer) As Integer
        Get
            Dim ret As Integer = -1

            ' Both fallbacks leave ret at -1 when they fail, so -1 comes back if neither
            ' mapping holds.
            If cIndex >= 0 Then
                If TryRetrieveOptionChoice(optIndex, atDate, cIndex, ret) Then
                    Return ret
                Else
                    TryRetrieveOptionConstant(optIndex, atDate, ret)
                End If
            Else
                If TryRetrieveOptionConstant(optIndex, atDate, ret) Then
                    Return ret
                Else
                    ' A negative cIndex never matches a choice range, so this call only resets
                    ' ret to -1.
                    TryRetrieveOptionChoice(optIndex, atDate, cIndex, ret)
                End If
            End If

            Return ret
        End Get
    End Property

    ' As above but from a variable index, using the option and date of that variable.
    Public ReadOnly Property OptionChoice(ByVal varIndex As Integer, ByVal cIndex As Integer) As Integer
        Get
            Dim varDate As Pair(Of Integer, DateTime) = Me.GetOptionAndDate(varIndex)
            If varDate.First = -1 Then Return -1
            Return OptionChoice(varDate.First, varDate.Second, cIndex)
        End Get
    End Property

    ' Select option choice directly from object. A lot simpler than the above.
    Public Function GetOptionChoice(ByVal varIndex As Integer, ByVal cIndex As Integer) As TechnologySuboption
        Dim varDate As Pair(Of Integer, DateTime) = Me.GetOptionAndDate(varIndex)
        If varDate.First = -1 Then Return Nothing
        Return Me.GetOptionChoice(varDate.First, varDate.Second, cIndex)
    End Function

    ' Gets the total number of usable choice indices which can be used to match
    ' a given option, at a given point in the timeframe based on stepping intervals.
    ' If a constant value exists at that point in the timeframe, 1 is returned. If
    ' the option cannot be mapped at that date, 0 is returned.
    Public Function TotalOptionChoiceIndices(ByVal varIndex As Integer) As Integer
        Dim info As Pair(Of Integer, DateTime) = Me.GetOptionAndDate(varIndex)
        Return Me.TotalOptionChoiceIndices(info.First, info.Second)
    End Function

    Public Function TotalOptionChoiceIndices(ByVal optIndex As Integer, ByVal ofDate As DateTime) As Integer
        ' Get the suboption range map from the associated date in the
        ' select possibility set.
        Dim rMap As SuboptionRangeMap = Me.GetSuboptionRangeMap(optIndex, ofDate)

        ' If the rMap is Nothing, then this possibly equates to a constant
        ' value, or invalid mapping for a given date. Inspect the constants
        ' for this date.
        If rMap Is Nothing Then
            Dim allSCDic As Dictionary(Of DateTime, Integer) = Nothing

            ' An unmapped variable index arrives here as option -1 and yields 0.
            If Not Me._subOptConsts.TryGetValue(optIndex, allSCDic) Then
                Return 0
            Else
                ' A constant choice count of 1 is made if a constant exists at
                ' this date, otherwise the option is not mapped at this date.
                Return If(allSCDic.ContainsKey(ofDate), 1, 0)
            End If
        End If

        Dim ret As Integer = 0

        For Each rng In rMap.Keys
            ' Ranges are inclusive, so each one adds its length plus one. Usability { 1, 1, 0,
            ' 1 } gives (1 - 0 + 1) + (2 - 2 + 1) = 3.
            ret += rng.Second - rng.First + 1
        Next

        Return ret

    End Function

    ' Gets the number of options with variables in the map. May be used for iteration.
    Public ReadOnly Property NumOptions As Integer
        Get
            Return Me._subOptMap.Count
        End Get
    End Property

    ' Given a variable in the range, yields the option index in the range.
    Public Function GetOptionIndex(ByVal forVarIndex As Integer) As Integer
        Dim rangeIndex As OptionAndRangeStart = GetOptionAndRangeStart(forVarIndex)
        If rangeIndex Is Nothing Then Return -1
        Return rangeIndex.First
    End Function

    ' Given a TechnologyOption instance, yields the matching optIndex.
    Public Function GetOptionIndex(ByVal tecOpt As TechnologyOption) As Integer
        Return Me._revOptions(tecOpt)
    End Function

    ' Gets the TechnologyOption object for a given optIndex.
    Public Function GetOption(ByVal optIndex As Integer) As TechnologyOption
        Return Me.Options(optIndex)
    End Function

    ' Gets the option index and date of a variable as a pair.
    Public Function GetOptionAndDate(ByVal forVarIndex As Integer) As Pair(Of Integer, DateTime)

        Dim rangeIndex As OptionAndRangeStart = GetOptionAndRangeStart(forVarIndex)

        If rangeIndex Is Nothing Then Return MakePair(-1, DateTime.MinValue)

        ' Keys in optVarMap relate to actual variable indices, so seconds
        ' can be used for calculating time with variable interval start to find the offset

        Dim ofs As Integer = forVarIndex - rangeIndex.Second

        ' This is the same reconstruction as in GetOptionVariableIndex: the range start date
        ' is stepped forward by the variable's offset within its range.
        Dim tVal As Date = TimeframeProvider.IncrementDate(rangeIndex.Third, ofs)
        Return New Pair(Of Integer, Date)(rangeIndex.First, tVal)

    End Function

    ' Computes the size of the search space for the optimization, rather than number of variables
    ' as done with NumVariables. This is the product of the number of choices of each option at
    ' each date of the timeframe. Since the value is likely to grow astronomically in a massively
    ' complex design space, it is held as a BigInteger. Returns -1 if the computation fails.
    Public Function ComputeSizeOfSearchSpace() As BigInteger
        ' No option holds variables here. With constants only, every option is fixed, giving
        ' exactly one design; with neither, the size is 0.
        If Me.NumOptions = 0 Then Return If(Me.NumConstants = 0, 0, 1)
        Dim sotp As IReadOnlySortedIndexSet(Of DateTime)

        Try
            sotp = Me.TimeframeProvider.EnumerateTimeframe()
            Dim ret As BigInteger = 1

            For Each optIndex In Me._subOptMap.Keys
                ' Each option multiplies the size by its choice count at every date. E.g. two
                ' options with 3 choices at each of 4 dates give 3^8 = 6561.
                For Each d In sotp
                    ' TotalOptionChoiceIndices returns 1 where the option is constant at that date.

                    ret *= Me.TotalOptionChoiceIndices(optIndex, d)
                Next
            Next

            Return ret
        Catch ex As Exception
            ' Any exception, for example from enumerating the timeframe, yields -1 instead of
            ' propagating, and Summarize prints that value as is.
            Return -1
        End Try
    End Function

    ' Derives a summary of the design space map in terms of variables, constants
    ' and list of effective options, suboptions and constants as well as the dates
    ' of constant retention. Size of search space is written in Scientific notation.
    Public Function Summarize(ByVal into As IO.TextWriter) As IO.TextWriter
        Dim nVars As Integer = NumVariables
        Dim nConst As Integer = NumConstants

        into.Write(nVars)
        into.Write(" variable")
        If nVars <> 1 Then into.Write("s"c)
        into.WriteLine(" (x)")

        into.Write(nConst)
        into.Write(" constant")
        If nConst <> 1 Then into.Write("s"c)
        into.WriteLine(" (c)")

        Dim searchSpace As BigInteger = Me.ComputeSizeOfSearchSpace()
        into.Write("Size of Design Space: ")
        ' The "E" format gives six decimals and a three digit exponent, e.g. 6561 prints as
        ' 6.561000E+003.
        into.Write(searchSpace.ToString("E"))
        into.WriteLine()

        Dim constIndex As Integer = 0

        ' Only options holding variables are listed. The c numbering runs across them in the
        ' order of this dictionary.
        For Each optKVP In Me._revOptVarMap
            Dim optSrc As TechnologyOption = Me.Options(optKVP.Key)
            into.Write(optSrc.GetTypeAndIDString("Option ""{1}"""))
            into.WriteLine(":")
            Dim suboptList As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = optSrc.SelectedSuboptions

            For i As Integer = optKVP.Value.First To optKVP.Value.Second
                Dim iDate As Date = GetOptionAndDate(i).Second
                Dim nChoices As Integer = TotalOptionChoiceIndices(i)

                into.Write(vbTab)
                into.Write("x"c)
                into.Write(i)
                into.Write(" - ")
                into.Write(nChoices)
                into.Write(" level")
                If nChoices <> 1 Then
                    into.Write("s"c)
                End If
                into.Write(" (L) @ ")
                into.WriteLine(iDate.ToShortDateString)

                For j As Integer = 0 To nChoices - 1
                    ' Choice indices are dense from 0, so each j below nChoices maps through
                    ' the choice map of this variable's date.
                    Dim foundOptChoice As Integer = OptionChoice(optKVP.Key, iDate, j)
                    into.Write(vbTab)
                    into.Write(vbTab)
                    into.Write("L"c)
                    into.Write(j)
                    into.Write(" = ")
                    into.WriteLine(suboptList(foundOptChoice).GetTypeAndIDString(False, "Suboption ""{1}"""))
                Next
            Next

            Dim consts As IReadOnlyDictionary(Of DateTime, Integer) = Me.AllSuboptConstants(optKVP.Key)

            For Each constDate In consts
                into.Write(vbTab)
                into.Write("c"c)
                into.Write(constIndex)
                into.Write(" - ")
                into.Write(suboptList(constDate.Value).GetTypeAndIDString(False, "Suboption ""{1}"""))
                into.Write(" @ ")
                into.WriteLine(constDate.Key.ToShortDateString)

                constIndex += 1
            Next
        Next

        Return into
    End Function

    ' Provides a string for the above function using string writer, returning
    ' a String representation of the design space map state.
    Public Function Summarize() As String
        Dim sw As New IO.StringWriter()
        Summarize(sw)
        Return sw.ToString()
    End Function

    ' For a given map, maps the option choices to choice sets
    ' for each of the available lists of suboptions of the options
    ' which are not single-update, using the timeframe's dates.
    Public Sub MapAllChoices()
        Dim dates As IReadOnlySortedIndexSet(Of DateTime) = TimeframeProvider.EnumerateTimeframe()

        For i As Integer = 0 To Options.Count - 1
            ' Single-update options get neither variables nor constants, so every lookup for
            ' them misses.
            If Options(i).IsSingleUpdate Then Continue For
            ' Suboption indices throughout the map are positions in SelectedSuboptions. That
            ' is why the lookups that return suboptions index that same list.
            MapAllChoices(i, Options(i).SelectedSuboptions, dates)
        Next
    End Sub


    ' For a given set of suboptions and the associated option index,
    ' maps the suboptions which are usable at each date of the timeframe
    ' to choice ranges. Each date with more than one usable suboption
    ' generates a variable; consecutive such dates form one range of
    ' variables for the option.
    ' Dates with exactly one usable suboption generate a constant instead.
    ' Constants are tied to absolute dates and are not subject to the
    ' variable ranges. Leave dates Nothing to use the timeframe's dates.
    Protected Sub MapAllChoices(ByVal optIndex As Integer, ByVal subOpts As IReadOnlyList(Of TechnologySuboption), Optional dates As IReadOnlySortedIndexSet(Of DateTime) = Nothing)
        If dates Is Nothing Then dates = TimeframeProvider.EnumerateTimeframe()
        ' An empty timeframe maps nothing, leaving the option without variables or constants.
        If dates.Count = 0 Then Return

        ' New variables begin after all those already mapped, so each option's variables form
        ' one contiguous block, which _revOptVarMap records at the end.
        Dim varCount = NumVariables
        Dim crIdx = -1
        ' Starting one below varCount makes the first range begin at varCount.
        Dim lastMapVarIdx = varCount - 1

        ' Helps to keep track of initial variable start for the option.
        ' Value of crIdx will change throughout the op so can't be used as it. The values of these
        ' variables are set at the point where crIdx is set at the start of a range.
        Dim initialVarIdx As Integer = varCount
        ' This is a placeholder only; it is overwritten whenever a range starts.
        Dim initialDate As DateTime = dates(0)

        For Each curDate As DateTime In dates
            Dim suboptRange As SuboptionRangeMap = BuildSuboptionRangeMap(subOpts, curDate)
            Dim mapped As Boolean = False

            ' If only one subopt, add this as a constant instead.
            If IsConstant(suboptRange) Then
                Dim suboptDateDic As Dictionary(Of DateTime, Integer) = Nothing

                If Not Me._subOptConsts.TryGetValue(optIndex, suboptDateDic) Then
                    suboptDateDic = New Dictionary(Of DateTime, Integer)(dates.Count)
                    Me._subOptConsts.Add(optIndex, suboptDateDic)
                End If

                ' If the range is comprised by exactly one subopt, the suboption
                ' index is retrieved from the start of that range.

                Dim zeroVarAndIdx As VarAndIndexRangeStart = suboptRange.Values.First
                ' The constant stores the suboption index taken from the range start, not the
                ' choice index, which would always be 0 here.
                suboptDateDic.Add(curDate, zeroVarAndIdx.First)

            ElseIf suboptRange.Count > 0 Then
                ' Otherwise, if more than one suboption is mapped, store the ranges
                ' for this date.
                Dim suboptDateRange As DateSuboptRangeDic = Nothing
                If Not Me._subOptMap.TryGetValue(optIndex, suboptDateRange) Then
                    suboptDateRange = New DateSuboptRangeDic(dates.Count)
                    Me._subOptMap.Add(optIndex, suboptDateRange)
                End If

                ' Dictionary.Add throws on a date already present, so each option can be
                ' mapped only once, here or through the constant Add above.
                suboptDateRange.Add(curDate, suboptRange)
                mapped = True

            End If

            ' Mappings are now prepared for the current date value.
            ' - If the value of crIdx is > -1, then we are adding to an open range of
            '   variables, and the last variable index is incremented.
            ' - Otherwise a new range is started after the last variable index.
            ' - A date which is not mapped closes an open range.

            If mapped Then
                ' Range already started, so continue it
                If crIdx > -1 Then
                    lastMapVarIdx += 1
                Else
                    ' Otherwise, start a new range using previous value and storing
                    ' starting index in reference values.
                    crIdx = lastMapVarIdx + 1
                    initialVarIdx = crIdx
                    initialDate = curDate
                    lastMapVarIdx = crIdx
                End If
            Else
                If crIdx <> -1 Then
                    ' A date that produced no variable, whether constant or without any usable
                    ' suboption, closes the open range. Later variable dates for this option
                    ' start a new range with its own start date.
                    Me._optVarMap.Add(New Pair(Of Integer, Integer)(crIdx, lastMapVarIdx),
                                      New OptionAndRangeStart(optIndex, initialVarIdx, initialDate))
                    crIdx = -1
                End If
            End If
        Next

        ' If there is an open range, add it here.
        If crIdx > -1 Then
            Me._optVarMap.Add(New Pair(Of Integer, Integer)(crIdx, lastMapVarIdx),
                              New OptionAndRangeStart(optIndex, initialVarIdx, initialDate))
        End If

        ' If we added something, fill in the blank so we can recover it later.
        If Me.NumVariables > varCount Then
            ' This covers every variable added by this call, across all its ranges. An option
            ' with only constants or no usable dates gets no entry, so OptionVariableRange
            ' returns { -1, -1 } for it.
            Me._revOptVarMap(optIndex) = New Pair(Of Integer, Integer)(varCount, Me.NumVariables - 1)
        End If
    End Sub

    ' Secures the suboption range map associated with a specified option index
    ' at the given date.
    Private Function GetSuboptionRangeMap(ByVal optIndex As Integer, ByVal ofDate As DateTime) As SuboptionRangeMap
        ' Get the suboption map from the dictionary. If no suboptions could be mapped or
        ' added to the map, they did not exist and return Nothing.
        Dim suboptDic As DateSuboptRangeDic = Nothing
        If Not Me._subOptMap.TryGetValue(optIndex, suboptDic) Then Return Nothing

        ' Get the mapped range associated with the active suboptions. If no range is mapped
        ' for this date, return Nothing.
        Dim suboptRange As SuboptionRangeMap = Nothing
        If Not suboptDic.TryGetValue(ofDate, suboptRange) Then Return Nothing

        Return suboptRange
    End Function

    ' Maps the suboptions which are usable at the given date into a SuboptionRangeMap.
    ' Each run of consecutive usable suboptions forms one range of choice indices, which
    ' stores the suboption index and choice index at the start of the range.
    ' E.g. usability { 1, 1, 0, 1 } gives choices [0 - 1] from suboption 0 and [2 - 2]
    ' from suboption 3.
    Private Function BuildSuboptionRangeMap(ByVal subOpts As IReadOnlyCollection(Of TechnologySuboption), ByVal atDate As DateTime) As SuboptionRangeMap
        Dim ret As New SuboptionRangeMap(subOpts.Count)

        ' Choice index at the start of the open range, -1 if no range is open.
        Dim cRangeStart As Integer = -1

        ' Suboption index at the start of the open range.
        Dim cRangeStartOfs As Integer = 0

        ' Choice index of the last usable suboption. Since unusable suboptions are
        ' excluded, this may not match the index of the suboption itself.
        Dim cIndex As Integer = -1

        ' Index of the suboption currently being processed.
        Dim suboptOfs As Integer = 0

        For Each subOpt In subOpts
            ' First, determine whether the suboption has nonzero availability. If it has
            ' nonzero availability and no range is open, then start a new range. If
            ' a range is open, it continues.
            If subOpt.UsabilityProbability(atDate) > 0 Then
                If cRangeStart > -1 Then
                    cIndex += 1
                Else
                    ' In this instance, do not add the range yet, since we do not yet
                    ' know where the range ends.
                    cRangeStart = cIndex + 1
                    cRangeStartOfs = suboptOfs
                    cIndex = cRangeStart
                End If
            Else
                ' An unusable suboption closes an open range, which is then submitted.
                If cRangeStart <> -1 Then
                    ' The key is the first and last choice index of the range. The value holds
                    ' the first suboption index and the first choice index, from which
                    ' TryRetrieveOptionChoice derives the offset.
                    ret.Add(New Pair(Of Integer, Integer)(cRangeStart, cIndex),
                            New VarAndIndexRangeStart(cRangeStartOfs, cRangeStart))
                    cRangeStart = -1
                End If
            End If

            ' This counts every suboption, usable or not, so it is the suboption's position in
            ' subOpts.
            suboptOfs += 1
        Next

        ' If there is an open range, add it here.
        If cRangeStart > -1 Then
            ret.Add(New Pair(Of Integer, Integer)(cRangeStart, cIndex),
                    New VarAndIndexRangeStart(cRangeStartOfs, cRangeStart))
        End If

        Return ret
    End Function

    ' Returns true if the given suboption range map holds exactly one usable
    ' suboption, i.e. a single range of a single choice.
    Private ReadOnly Property IsConstant(ByVal sorm As SuboptionRangeMap) As Boolean
        Get
            If sorm.Count <> 1 Then Return False

            Dim rng As Pair(Of Integer, Integer) = sorm.Keys.First

            ' A constant is a single range of a single choice. A single range of several
            ' choices makes variables, and an empty map makes neither.
            Return rng.First = rng.Second
        End Get
    End Property

    ' For a given variable index, retrieves the OptionAndRangeStart containing said index.
    Private Function GetOptionAndRangeStart(ByVal forVarIndex As Integer) As OptionAndRangeStart
        Dim optRange As OptionAndRangeStart = Nothing
        ' This is the same point lookup, finding the variable range that holds forVarIndex.
        If Not Me._optVarMap.TryGetValue(New Pair(Of Integer, Integer)(forVarIndex, forVarIndex), optRange) Then Return Nothing
        Return optRange
    End Function

    Public Sub New(ByVal provider As ITimeframeProvider, ByVal options As IReadOnlyList(Of TechnologyOption))
        Me.TimeframeProvider = provider
        Me.Options = options

        Me._revOptions = New UIDDictionary(Of TechnologyOption, Integer)(options.Count)
        For i As Integer = 0 To options.Count - 1
            Me._revOptions.Add(options(i), i)
        Next i

        Me._optVarMap = New SortedList(Of Pair(Of Integer, Integer), OptionAndRangeStart)(options.Count * provider.NumTimeIntervals, RangeComparer.INSTANCE)
        Me._subOptMap = New Dictionary(Of Integer, DateSuboptRangeDic)(options.Count)
        Me._subOptConsts = New Dictionary(Of Integer, Dictionary(Of DateTime, Integer))
        Me._revOptVarMap = New Dictionary(Of Integer, Pair(Of Integer, Integer))(options.Count)

    End Sub

End Class
