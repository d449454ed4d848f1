' Assigns each technology variable a contiguous block of flat design-variable indexes, one index
' per timeframe date on which its range is a non-empty interval with nonzero usability
' probability. Dates whose range has equal bounds are recorded as constants instead. Each
' MapVariable call appends after the highest index already used, so mapping order fixes index
' order. A block is split into runs of consecutive variable dates, each stored with its interval
' offset from the timeframe start, so indexes and dates convert both ways through the shared
' TimeframeProvider.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Util
Imports System.IO
Imports System.Math

''' <summary>
''' A class which flattens a collection of <see cref="TechnologyVariable"/> instances
''' into a flat list defining their relative indexes.
''' </summary>
''' <remarks>
''' This map is used to define the flat sequence of <see cref="TechnologyVariable"/>
''' instances used in <see cref="DecisionVariableVector"/>.
''' </remarks>
Public Class VariableDesignSpaceMap

    ''' <summary>
    ''' Supplies the start date, the date enumeration and the interval arithmetic used for every
    ''' index-date conversion, so it must be set before mapping or lookups.
    ''' </summary>
    Public Property TimeframeProvider As ITimeframeProvider

    ''' <summary>
    ''' Orders inclusive index ranges so that disjoint ranges sort by position and a range compares
    ''' equal to any range containing it or contained in it. This lets a point pair (i, i) find the
    ''' stored range holding i. Partially overlapping ranges throw, so stored keys must never
    ''' overlap. Example: (3, 3) against (2, 5) returns 0, and against (6, 8) returns -1.
    ''' </summary>
    Private Class RangeComparer
        Implements IComparer(Of Pair(Of Integer, Integer))

        Public Shared ReadOnly INSTANCE As New RangeComparer

        Sub New()
        End Sub

        Public Function Compare(x As Pair(Of Integer, Integer), y As Pair(Of Integer, Integer)) As Integer Implements IComparer(Of Pair(Of Integer, Integer)).Compare
            Dim xLow = x.First, yHigh = y.Second
            If yHigh < xLow Then Return 1
            Dim yLow = y.First, xHigh = x.Second
            If yLow > xHigh Then Return -1
            If xLow >= yLow AndAlso xHigh <= yHigh OrElse
                yLow >= xLow AndAlso yHigh <= xHigh Then Return 0

            Throw New ApplicationError("Overlapping ranges detected in " _
                                       & "design space range map range comparer.")
        End Function

    End Class


    Private Shared ReadOnly EMPTY_DATE_INT_MAP As New Dictionary(Of Date, Integer)
    ''' <summary>
    ''' Shared empty result for variables without constants.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DATE_DBL_MAP As New Dictionary(Of Date, Double)


    ''' <summary>
    ''' Dictionary that maps technology variable indeces to objects.
    ''' </summary>
    ''' <remarks>
    ''' This container is necessary in order to decouple design vectors
    ''' from the variable range specification - this is important as
    ''' different candidates of the same same design vector type can
    ''' yield different variable ranges.
    ''' </remarks>
    Private ReadOnly _tecVarMap As SortedList(Of Pair(Of Integer, Integer), TechnologyVariable)

    ''' <summary>
    ''' Per technology variable, its runs of consecutive variable dates: each key is a run's
    ''' inclusive index range and each value is the number of time intervals from the first
    ''' timeframe date to the run's first date.
    ''' </summary>
    Private ReadOnly _tecVarDateMap As Dictionary(Of TechnologyVariable, SortedList(Of Pair(Of Integer, Integer), Integer))

    ''' <summary>
    ''' Inverse of _tecVarMap: the overall inclusive index range of each mapped variable, spanning
    ''' all its runs.
    ''' </summary>
    Private ReadOnly _revTecVarVarMap As Dictionary(Of TechnologyVariable, Pair(Of Integer, Integer))

    ''' <summary>
    ''' Dates on which a variable's range has equal bounds, with that single bound value; these
    ''' dates take no index.
    ''' </summary>
    Private ReadOnly _tecVarConsts As Dictionary(Of TechnologyVariable, Dictionary(Of Date, Double))

    ''' <summary>
    ''' Hands out the internal dictionary itself when the variable has constants, and the shared
    ''' empty map otherwise.
    ''' </summary>
    Public ReadOnly Property AllTechVariableConstants(tecVar As TechnologyVariable) As IReadOnlyDictionary(Of Date, Double)
        Get
            Dim res As Dictionary(Of Date, Double) = Nothing
            If _tecVarConsts.TryGetValue(tecVar, res) Then Return res

            Return EMPTY_DATE_DBL_MAP
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the variable has no constants, leaving value as passed in, or when it has
    ''' none at atDate, which sets value to 0.
    ''' </summary>
    Public Function TryRetrieveTecVariableConstant(tecVar As TechnologyVariable,
                                                   atDate As Date,
                                                   ByRef value As Double) As Boolean
        Dim res As Dictionary(Of Date, Double) = Nothing
        If Not _tecVarConsts.TryGetValue(tecVar, res) Then Return False
        If Not res.TryGetValue(atDate, value) Then
            value = 0
            Return False
        End If

        Return True
    End Function

    Public ReadOnly Property IsConstant(tecVar As TechnologyVariable,
                                        atDate As Date) As Boolean
        Get
            ' The literal is passed ByRef through a temporary, so only the found flag matters.
            Return TryRetrieveTecVariableConstant(tecVar, atDate, 0)
        End Get
    End Property

    ''' <summary>
    ''' Converts a date to that variable's flat index, or -1 when the date falls in no run. Runs are
    ''' scanned in index order: runs ending before the date are skipped, and the first remaining run
    ''' either contains it or starts after it, which gives -1. Example: runs (4,5)-&gt;0 and
    ''' (6,7)-&gt;3, date at interval 4: the first run ends at interval 1 and is skipped, and the
    ''' second yields 6 + (4 - 3) = 7.
    ''' </summary>
    Public Function GetTechVariableVariableIndex(tecVar As TechnologyVariable,
                                                 d As Date) As Integer
        Dim tecIndexMap As SortedList(Of Pair(Of Integer, Integer), Integer) = Nothing
        If Not _tecVarDateMap.TryGetValue(tecVar, tecIndexMap) Then Return -1

        Dim startNet = TimeframeProvider.NumTimeIntervals(TimeframeProvider.StartDate, d, True)
        For Each kvp In tecIndexMap
            Dim yearRange As Integer = kvp.Key.Second - kvp.Key.First
            If startNet > kvp.Value + yearRange Then Continue For
            Dim netOffset = startNet - kvp.Value
            If netOffset < 0 Then Return -1
            Return kvp.Key.First + netOffset
        Next
        Return -1
    End Function

    Public ReadOnly Property NumConstants As Integer
        Get
            Dim numConsts As Integer = 0
            For Each dateVals In _tecVarConsts.Values
                numConsts += dateVals.Count
            Next
            Return numConsts
        End Get
    End Property

    Public ReadOnly Property NumVariables As Integer
        Get
            ' Ranges are allocated from 0 upward without gaps and the comparer keeps keys sorted,
            ' so the last key's upper bound plus one is both the count and the next free index.
            Return If(_tecVarMap.Count = 0,
                      0,
                      _tecVarMap.Keys(_tecVarMap.Count - 1).Second + 1)
        End Get
    End Property

    Public ReadOnly Property Variables() As IReadOnlyList(Of TechnologyVariable)
        Get
            ' This is the constructor's list, including variables that receive no index.
            Return _allVars
        End Get
    End Property
    Private ReadOnly _allVars As IReadOnlyList(Of TechnologyVariable)

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return _tecVarMap.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Default property, so map(tecVar) gives the variable's inclusive index range, or (-1, -1)
    ''' when it holds no index.
    ''' </summary>
    Default Public ReadOnly Property TechVariableVariableRange(tecVar As TechnologyVariable) As Pair(Of Integer, Integer)
        Get
            Dim res As New Pair(Of Integer, Integer)
            If Not _revTecVarVarMap.TryGetValue(tecVar, res) Then Return MakePair(-1, -1)
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Gets a value determining the number of <see cref="TechnologyVariable"/> instances
    ''' contained in this map.
    ''' </summary>
    Public ReadOnly Property NumTechVariables As Integer
        Get
            ' Counts only variables holding at least one index, not every variable passed to the
            ' constructor.
            Return _tecVarMap.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the technology variable defined for a given variable
    ''' (and parameter) index.
    ''' </summary>
    ''' <param name="forVarIndex">The variable parameter index for which the
    ''' technology variable shall be retrieved.</param>
    ''' <returns>The <see cref="TechnologyVariable"/> instance mapped to the given parameter index,
    ''' if a mapping exists, <c>Nothing</c> otherwise.</returns>
    Public Function GetTechVariable(forVarIndex As Integer) As TechnologyVariable
        Dim res As TechnologyVariable = Nothing
        ' Through RangeComparer, the single-point key matches the one stored range that contains
        ' forVarIndex.
        _tecVarMap.TryGetValue(MakePair(forVarIndex, forVarIndex), res)
        Return res
    End Function

    ''' <summary>
    ''' Inverse of GetTechVariableVariableIndex: finds the run holding the index and advances the
    ''' start date by the run's interval offset plus the index's position within the run. With run
    ''' (6,7)-&gt;3, index 7 gives StartDate plus 4 intervals. Unknown indexes give a Nothing
    ''' variable with the default date.
    ''' </summary>
    Public Function GetTechVariableAndDate(forVarIndex As Integer) As Pair(Of TechnologyVariable, Date)
        Dim tecVar = GetTechVariable(forVarIndex)
        If tecVar Is Nothing Then Return MakePair(tecVar, Date.MinValue)
        Dim tecIndexMap As SortedList(Of Pair(Of Integer, Integer), Integer) = Nothing
        If Not _tecVarDateMap.TryGetValue(tecVar, tecIndexMap) Then Return MakePair(Of TechnologyVariable, Date)(Nothing, Nothing)
        For Each kvp In tecIndexMap
            ' Runs are sorted by index, so once a run starts beyond the index, no later run can
            ' hold it.
            If forVarIndex < kvp.Key.First Then Exit For
            If forVarIndex <= kvp.Key.Second Then
                Return MakePair(tecVar,
                                TimeframeProvider.IncrementDate(TimeframeProvider.StartDate,
                                                                kvp.Value + forVarIndex - kvp.Key.First))
            End If
        Next
        Return MakePair(Of TechnologyVariable, Date)(Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Counts discrete design points as the product, over every mapped variable and date with a
    ''' non-degenerate range, of the range width scaled by 10 to the variable's precision. For
    ''' example, range [0, 2.5] at precision 1 contributes 25. A map holding only constants counts
    ''' as one point, and an empty map as zero.
    ''' </summary>
    Public Function ComputeSizeOfSearchSpace() As Numerics.BigInteger
        If NumTechVariables = 0 Then Return If(NumConstants = 0, 0, 1)
        Try
            Dim dateRange = TimeframeProvider.EnumerateTimeframe()
            Dim res As Numerics.BigInteger = 1
            For Each tecVar In _tecVarDateMap.Keys
                For Each d In dateRange
                    Dim varRange = tecVar.Range(d)
                    If varRange Is Nothing OrElse
                       varRange.First = varRange.Second Then Continue For

                    Dim rangeFact = CULng(Pow(10, tecVar.Precision))
                    res *= New Numerics.BigInteger(CULng(Abs((varRange.Second - varRange.First) * rangeFact)))
                Next
            Next

            Return res
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes both counts and the search-space size in scientific notation. Then, for each variable
    ''' holding indexes, it writes one x line per index with that date's bounds, followed by the
    ''' variable's constants.
    ''' </summary>
    Public Function Summarize(into As TextWriter) As TextWriter
        Dim numVars = NumVariables, numConsts = NumConstants
        into.Write(numVars)
        into.Write(" design variable")
        If numVars <> 1 Then into.Write("s"c)
        into.WriteLine(" (x)")
        into.Write(numConsts)
        into.Write(" design constant")
        If numConsts <> 1 Then into.Write("s"c)
        into.WriteLine(" (c)")
        Dim ss = ComputeSizeOfSearchSpace()
        into.Write("Size of Design Space: ")
        into.Write(ss.ToString("E"))
        into.WriteLine()

        ' Constant numbers run on across all variables rather than restarting for each one.
        Dim constIndex As Integer = 0
        For Each pair In _revTecVarVarMap
            Dim varTec = pair.Key
            ' Formats with as many decimals as the variable's precision, so precision 2 gives
            ' "0.00".
            Dim prec = "0." + New String("0"c, varTec.Precision)
            into.Write(varTec.GetTypeAndIDString("Variable ""{1}"""))
            into.WriteLine(":")
            Dim varRange = pair.Value
            For i = varRange.First To varRange.Second
                ' Each index is converted back to its date to fetch that date's bounds.
                Dim d = GetTechVariableAndDate(i).Second, varRange2 = varTec.Range(d)
                into.Write(vbTab)
                into.Write("x"c)
                into.Write(i)
                into.Write(" - ")
                into.Write("["c)
                into.Write(varRange2.First.ToString(prec))
                into.Write(", ")
                into.Write(varRange2.Second.ToString(prec))
                into.Write("]"c)
                into.Write(" @ ")
                into.WriteLine(d.ToShortDateString())
            Next

            For Each cv In AllTechVariableConstants(varTec)
                into.Write(vbTab)
                into.Write("c"c)
                into.Write(constIndex)
                into.Write(" - ")
                into.Write(cv.Value.ToString(prec))
                into.Write(" @ ")
                into.WriteLine(cv.Key.ToShortDateString())
                constIndex += 1
            Next
        Next

        Return into
    End Function

    Public Function Summarize() As String
        Dim sw As New StringWriter()
        Summarize(sw)
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' The timeframe is enumerated once and shared, and variables get their index blocks in list
    ''' order.
    ''' </summary>
    Public Sub MapAllVariables()
        Dim dates = TimeframeProvider.EnumerateTimeframe()
        For Each tecVar In _allVars
            MapVariable(tecVar, dates)
        Next
    End Sub

    ''' <summary>
    ''' Scans the dates in order. A run opens at the first variable date after a gap, grows on each
    ''' following variable date, and closes at any non-variable date or at the end. Despite its
    ''' name, actualVarIndexEndExcl holds the last index used, inclusive. Example: next free index
    ''' 4, dates d0 to d4 being variable, variable, constant, variable, variable, give runs
    ''' (4,5)-&gt;0 and (6,7)-&gt;3 with one interval per date, a constant at d2, and overall range
    ''' (4,7).
    ''' </summary>
    Protected Sub MapVariable(var As TechnologyVariable, Optional dates As IReadOnlySortedIndexSet(Of Date) = Nothing)
        If dates Is Nothing Then dates = TimeframeProvider.EnumerateTimeframe()
        Dim curIndexLoc = Me.NumVariables,
            actualVarIndexStart = -1,
            actualVarIndexEndExcl = curIndexLoc - 1,
            actualDateStart = dates(0)
        Dim tecIndexMap As SortedList(Of Pair(Of Integer, Integer), Integer) = Nothing
        If Not _tecVarDateMap.TryGetValue(var, tecIndexMap) Then
            tecIndexMap = New SortedList(Of Pair(Of Integer, Integer), Integer)(CInt(dates.Count * 0.8), VariableDesignSpaceMap.RangeComparer.INSTANCE)
            _tecVarDateMap.Add(var, tecIndexMap)
        End If
        ' Clearing means a repeated mapping of the same variable replaces its earlier runs rather
        ' than adding to them.
        tecIndexMap.Clear()

        For Each d In dates
            Dim varRange = var.Range(d)
            ' A date with no range closes the open run and is skipped.
            If varRange Is Nothing Then
                If actualVarIndexStart > -1 Then _
                    tecIndexMap.Add(New Pair(Of Integer, Integer)(actualVarIndexStart,
                                                                  actualVarIndexEndExcl),
                                    TimeframeProvider.NumTimeIntervals(dates(0), actualDateStart, True))
                actualVarIndexStart = -1
                Continue For
            End If
            ' A wide range with zero usability probability is neither variable nor constant and
            ' only closes the open run.
            Dim isVariable = varRange.Second > varRange.First AndAlso var.UsabilityProbability(d) > 0

            ' With equal bounds isVariable is False, so besides recording the constant, this date
            ' also closes the open run.
            If varRange.Second = varRange.First Then
                Dim constMap As Dictionary(Of Date, Double) = Nothing
                If Not _tecVarConsts.TryGetValue(var, constMap) Then
                    constMap = New Dictionary(Of Date, Double)(dates.Count)
                    _tecVarConsts.Add(var, constMap)
                End If

                constMap(d) = varRange.Second
            End If

            If isVariable Then
                If actualVarIndexStart > -1 Then
                    actualVarIndexEndExcl += 1
                Else
                    ' A new run starts right after the last index used, so one variable's runs are
                    ' contiguous with each other.
                    actualVarIndexStart = actualVarIndexEndExcl + 1
                    actualDateStart = d
                    actualVarIndexEndExcl = actualVarIndexStart
                End If
            Else
                If actualVarIndexStart > -1 Then _
                    tecIndexMap.Add(New Pair(Of Integer, Integer)(actualVarIndexStart,
                                                                  actualVarIndexEndExcl),
                                    TimeframeProvider.NumTimeIntervals(dates(0), actualDateStart, True))
                actualVarIndexStart = -1
            End If
        Next

        ' Closes a run still open after the last date.
        If actualVarIndexStart > -1 Then
            tecIndexMap.Add(New Pair(Of Integer, Integer)(actualVarIndexStart,
                                                          actualVarIndexEndExcl),
                                TimeframeProvider.NumTimeIntervals(dates(0), actualDateStart, True))
        End If

        ' Registers the variable only if it took at least one index; otherwise it has no entry in
        ' either index map, and lookups give -1 or Nothing.
        If actualVarIndexEndExcl + 1 > curIndexLoc Then
            Dim newTecVarIndex As New Pair(Of Integer, Integer)(curIndexLoc,
                                                                actualVarIndexEndExcl)
            _tecVarMap(newTecVarIndex) = var
            _revTecVarVarMap(var) = newTecVarIndex
        End If
    End Sub

    ''' <summary>
    ''' Only prepares empty containers sized to the variable count; nothing is mapped until
    ''' MapAllVariables or MapVariable runs.
    ''' </summary>
    Public Sub New(provider As ITimeframeProvider,
                   tecVars As IReadOnlyList(Of TechnologyVariable))
        Me.TimeframeProvider = provider
        _allVars = tecVars
        _tecVarMap = New SortedList(Of Pair(Of Integer, Integer), TechnologyVariable)(tecVars.Count, VariableDesignSpaceMap.RangeComparer.INSTANCE)
        _tecVarDateMap = New UIDDictionary(Of TechnologyVariable, SortedList(Of Pair(Of Integer, Integer), Integer))(tecVars.Count)
        _revTecVarVarMap = New UIDDictionary(Of TechnologyVariable, Pair(Of Integer, Integer))(tecVars.Count)
        _tecVarConsts = New UIDDictionary(Of TechnologyVariable, Dictionary(Of Date, Double))(tecVars.Count)
    End Sub

End Class
