Imports System.IO
Imports System.Numerics
Imports Microsoft.VisualBasic.FileIO
Imports DRANONO
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Entities
Imports Common.Identified
Imports Common.Events
Imports Common.Distributions
Imports Common.Exceptions

Partial Public Module UtilFuncs

#Region "Static Functions"

    Public Function ComputeReliability(fmList1 As IEnumerable(Of FailureMode), fmList2 As IEnumerable(Of FailureMode)) As Util.Pair(Of Double, Double)
        If (Common.Collections.UtilFuncs.IsNullOrEmpty(fmList1) _
            AndAlso Common.Collections.UtilFuncs.IsNullOrEmpty(fmList2)) Then
            ' Nothing can fail, so the MTBF is infinite and there is no repair time.
            Return Common.Util.UtilFuncs.MakePair(Double.PositiveInfinity, 0.0)
        End If

        Dim fIn As Double = 0
        Dim rnSumOrig As Double = 0

        'append results
        'SIMPLIFY BY "COMBINING" SERIES COMPONENTS
        If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(fmList1)) Then
            ' Both lists are given the same two accumulators, so their modes are combined
            ' before a single inversion into MTBF and MTTR.
            AppendReliabilityValues(fmList1, fIn, rnSumOrig)
        End If
        If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(fmList2)) Then
            AppendReliabilityValues(fmList2, fIn, rnSumOrig)
        End If

        'COMPUTE COMBINED SERIES
        Return InvertReliabilitySums(fIn, rnSumOrig)
    End Function

    ''' <summary>
    ''' Estimates reliability information for two type 1 renewal processes in parallel.
    ''' </summary>
    ''' <param name="fmList1">Failure mode information of the first process.</param>
    ''' <param name="fmList2">Failure mode information of the second process.</param>
    ''' <param name="replicates">An estimate of the number of system-level breakdowns that will be computed in the 
    ''' estimation process.</param>
    ''' <returns>A pair of MTBF and MTTR values that are estimated to result from the given processes.</returns>
    ''' <remarks>Pertinent failure mode information may be obtained from a Terminal instance using 
    ''' GetFailureModeInformation.</remarks>
    Public Function EstimateReliability(fmList1 As IEnumerable(Of FailureMode),
                                        fmList2 As IEnumerable(Of FailureMode),
                                        Optional replicates As Integer = 1000) As Util.Pair(Of Double, Double)
        ' With one side empty, the problem reduces to a single process. If both are empty, the
        ' single-list overload returns infinite MTBF and zero MTTR.
        If (Common.Collections.UtilFuncs.IsNullOrEmpty(fmList1)) Then
            Return EstimateReliability(fmList2, replicates)
        ElseIf (Common.Collections.UtilFuncs.IsNullOrEmpty(fmList2)) Then
            Return EstimateReliability(fmList1, replicates)
        End If

        ' Both lists are merged into one series system, so a failure from either process
        ' counts as a system breakdown.
        Dim allFMs = New List(Of FailureMode)(fmList1.Count + fmList2.Count)
        For Each failMode In fmList1
            allFMs.Add(failMode)
        Next
        For Each failMode In fmList2
            allFMs.Add(failMode)
        Next

        Return EstimateReliability(allFMs, replicates)
    End Function

    ''' <summary>
    ''' Computes the implied voltage change description at runtime. It indicates specifically which entity is having its voltage
    ''' modified and what the numbers (values) are that it is being modified between.
    ''' </summary>
    ''' <param name="forEnt"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeVoltageChangeUndoDesc(Of EntT As {IEntity, IVoltageNode})(ByVal forEnt As EntT, ByVal value As Complex) As String
        ' This reads forEnt.Voltage as the "from" value, so it must be called before the new
        ' voltage is assigned, or both sides would show the same value.
        Return "Change the voltage of " & forEnt.GetTypeAndIDString() & " from " & VoltageString(forEnt.Voltage, "No", "No", Nothing) & " to " & VoltageString(value, "No", "No", Nothing)
    End Function

    ''' <summary>
    ''' Estimates reliability information for a type 1 renewal process by simulating breakdowns and repairs.
    ''' </summary>
    ''' <param name="fmList">Failure mode information of the process.</param>
    ''' <param name="replicates">An estimate of the number of system-level breakdowns that will be computed in the 
    ''' estimation process.</param>
    ''' <returns>A pair of MTBF and MTTR values that are estimated to result from the given process.</returns>
    Public Function EstimateReliability(fmList As IEnumerable(Of FailureMode),
                                        Optional replicates As Integer = 1000) As Util.Pair(Of Double, Double)
        If (Common.Collections.UtilFuncs.IsNullOrEmpty(fmList)) Then
            Return Common.Util.UtilFuncs.MakePair(Double.PositiveInfinity, 0.0)
        End If

        'keep only the failure modes that can actually fail
        Dim failingFMs = New List(Of FailureMode)(fmList.Count)
        Dim neverRepaired As Boolean = False
        For Each failMode In fmList
            ' A mode with no MTBF never fails, so it cannot cause a breakdown and is dropped.
            If (failMode.MTBF IsNot Nothing) Then
                failingFMs.Add(failMode)
                ' A mode with no MTTR is still kept, because it can fail, but it marks the
                ' whole estimate as never repaired.
                neverRepaired = neverRepaired OrElse failMode.MTTR Is Nothing
            End If
        Next
        fmList = failingFMs

        If (Common.Collections.UtilFuncs.IsNullOrEmpty(fmList)) Then
            Return Common.Util.UtilFuncs.MakePair(Double.PositiveInfinity, 0.0)
        ElseIf (fmList.Count = 1) Then
            Dim onlyFM = fmList.First()
            Return Common.Util.UtilFuncs.MakePair(onlyFM.MTBF.Mean(),
                                                  If(onlyFM.MTTR Is Nothing, Double.PositiveInfinity, onlyFM.MTTR.Mean()))
        End If

        ' Each call uses its own generator, so separate calls do not share random state.
        Dim rng = New Common.Random.MersenneTwister19937()
        Dim clock As Double = 0.0

        'draw the first failure time of each failure mode and find the earliest one
        Dim nextFailure = New Util.Pair(Of FailureMode, Double)(fmList.First(), Double.PositiveInfinity)
        Dim failureTimes = New List(Of Util.Pair(Of FailureMode, Double))(fmList.Count)
        For Each failMode In fmList
            ' Negative draws, which a Normal distribution can produce, are clamped to zero so
            ' the clock never moves backward.
            Dim failTime = Math.Max(0.0, failMode.MTBF.NextRandom(rng))
            If (failTime < nextFailure.Second) Then
                nextFailure.Second = failTime
                nextFailure.First = failMode
            End If
            failureTimes.Add(Common.Util.UtilFuncs.MakePair(failMode, failTime))
        Next

        Dim upTime As Double = 0.0
        Dim downTime As Double = 0.0
        Dim repairTime As Double
        Dim breakdowns As Integer = 0

        ' Each pass handles one system-level breakdown. Any single failure mode failing takes
        ' the whole system down, which is a series model.
        For rep = 0 To replicates - 1
            Dim failedFM = nextFailure.First
            ' Up time for this breakdown runs from the end of the previous repair, or from
            ' time zero, to this failure.
            upTime += nextFailure.Second - clock
            clock = nextFailure.Second
            breakdowns += 1

            Dim repairDist = failedFM.MTTR
            If (repairDist IsNot Nothing) Then
                repairTime = Math.Max(0.0, repairDist.NextRandom(rng))
                downTime += repairTime
                ' The clock moves past the repair before new failure times are drawn, so the
                ' next interval of up time starts when the system is running again.
                clock += repairTime

                'the repaired mode gets a new failure time; all others are pushed back by the repair
                For jj = 0 To failureTimes.Count - 1
                    If (failureTimes(jj).First Is failedFM) Then
                        ' The repaired mode draws a fresh time to failure, counted from the
                        ' end of the repair rather than from when it failed.
                        failureTimes(jj) = Common.Util.UtilFuncs.MakePair(failedFM, clock + Math.Max(0.0, failedFM.MTBF.NextRandom(rng)))
                    Else
                        ' Other failure modes do not age while the system is down, so their
                        ' pending failure times slide back by the repair time. For example, if
                        ' B is due at 50 and a failure at 30 takes 5 to repair, B is now due
                        ' at 55.
                        failureTimes(jj) = Common.Util.UtilFuncs.MakePair(failureTimes(jj).First, failureTimes(jj).Second + repairTime)
                    End If
                Next

                'find the next failure
                nextFailure.First = Nothing
                nextFailure.Second = Double.PositiveInfinity
                ' Strict less-than means that on a tie, the mode earlier in the list fails
                ' first.
                For Each failTime In failureTimes
                    If (failTime.Second < nextFailure.Second) Then
                        nextFailure = failTime
                    End If
                Next
            Else
                Exit For
            End If
        Next

        ' MTBF is the average up time per breakdown. For example, 5000 hours of up time over
        ' 1000 breakdowns gives 5.
        Dim estMTBF As Double = upTime / breakdowns
        ' If any failing mode has no repair distribution, the system is eventually never
        ' repaired, so MTTR is infinite whatever the simulated down time is.
        Dim estMTTR As Double = If(neverRepaired, Double.PositiveInfinity, downTime / breakdowns)
        Return Common.Util.UtilFuncs.MakePair(estMTBF, estMTTR)
    End Function

#End Region

    Public Sub entity_ChangingStringID(Of KeyT, T As IStringIdentified)(ByVal who As T,
                                                                               ByVal owner As IEntity,
                                                                               ByVal inCol As IReadOnlyKeyedCollection(Of KeyT, T),
                                                                               ByVal tag As String,
                                                                               ByVal args As ModifyingValueEventArgs(Of String))
        'Makes sure that items in the same inCol must all have unique string IDs.

        VerifyChangingStringID(who, owner, inCol, tag, args)

    End Sub

    Public Sub VerifyChangingStringID(Of KeyT, T As IStringIdentified)(ByVal who As T,
                                                                              ByVal owner As IEntity,
                                                                              ByVal inCol As IReadOnlyKeyedCollection(Of KeyT, T),
                                                                              ByVal tag As String,
                                                                              ByVal args As Common.Events.ModifyingValueEventArgs(Of String))

        ' The context is set before the check, so a cancellation carries the name-change
        ' label.
        args.Context = tag & " name change"

        ' The item being renamed is passed along with the new name so the check can tell it
        ' apart from the other entries in inCol.
        If (Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.NewValue, who, inCol)) Then
            ' A duplicate name cancels the pending change and records the reason under
            ' DataIntegrity.
            args.CancelWithReason(tag & " names must be unique and one with the name """ & args.NewValue & """ already exists in " & owner.GetTypeAndIDString() & ".", LogCategories.Error)
        End If


    End Sub

#Region "public functions"

    ''' <summary>
    ''' A function to make an easily printable multiline listing that is tabbed in from the item that is about to be listed.
    ''' </summary>
    ''' <typeparam name="T">The type of list</typeparam>
    ''' <param name="items"></param>
    ''' <param name="eachOnOwnLine"></param>
    ''' <param name="nTabs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function MakeListing(Of T)(ByVal items As IEnumerable(Of T),
                                             Optional ByVal eachOnOwnLine As Boolean = True,
                                             Optional ByVal nTabs As Integer = 1) As String

        'edgecase
        If items Is Nothing Then Return Nothing

        ' A Nothing input returns Nothing, and an empty one returns an empty string, so
        ' callers can tell the two apart.
        If items.Count = 0 Then Return String.Empty

        'normal case
        Dim tabs As String = If(eachOnOwnLine, New String(ControlChars.Tab, nTabs), "")

        ' When items share a line, they are separated by single spaces and no tabs are added.
        Dim delim As String = If(eachOnOwnLine, Environment.NewLine + tabs, " ")

        ' The listing always starts on a new line. For example, {a, b} with one tab gives
        ' newline, tab, "a", newline, tab, "b". Without eachOnOwnLine it gives a newline
        ' followed by "a b".
        Return Environment.NewLine + tabs + String.Join(delim, items)

    End Function

#End Region

#Region "CSV Data Info File"

    ''' <summary>
    ''' Loads comma-separated data from the provided CSV file.
    ''' </summary>
    ''' <param name="fileName">Name of the file that holds the CSV data.</param>
    ''' <param name="csvData">List of column data lists read from the file.</param>
    ''' <param name="errLog">Log to which error messages are added as problems are encountered.</param>
    Public Sub ReadCSVDataFromFile(ByVal fileName As String,
                                          ByVal csvData As IList(Of IList(Of Double)),
                                          ByVal errLog As Log)

        Dim parseErrorEncountered As Boolean = False

        'the using block ensures that the reader resouces will be released
        ' even if an exception occurs.
        Using parser As New TextFieldParser(fileName)
            parser.TextFieldType = FieldType.Delimited
            parser.SetDelimiters(",")

            While (Not parser.EndOfData)
                Try
                    'get the current row of the CSV
                    Dim currentRow = parser.ReadFields()

                    'if the CSV has grown, add more lists
                    While (csvData.Count < currentRow.Length)
                        csvData.Add(New List(Of Double)(currentRow.Length))
                    End While

                    'add more values to the holders in each column
                    For ii = 0 To currentRow.Length - 1

                        'the new field to set
                        Dim newVal As Double = 0

                        'if the parse was successful, add that value
                        ' otherwise, add a 0 and set a flag to put a note
                        ' in the errlog
                        If Double.TryParse(currentRow(ii), newVal) Then
                            csvData.Item(ii).Add(newVal)
                        Else
                            ' A zero placeholder keeps every parsed field at the same row
                            ' position as its neighbours in the same row.
                            csvData.Item(ii).Add(0)
                            parseErrorEncountered = True
                        End If

                    Next

                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    errLog.AddEntry(LogCategories.Error, "An attempt was made to import " & fileName _
                                    & " but a formatting error occurred: " & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) + Environment.NewLine +
                                    Environment.NewLine + "The import has been canceled.", Nothing)
                    ' Clearing the list also discards anything the caller put into csvData
                    ' before the call, so a malformed line yields no data at all.
                    csvData.Clear()
                    ' Reading stops at the first malformed line. The parse-error note below
                    ' can still be logged for fields read before it.
                    Exit While
                End Try
            End While


        End Using

        'log the number of times that invalid doubles appeared in the csv data
        If parseErrorEncountered Then
            errLog.AddEntry(LogCategories.Error, "An attempt was made to import " & fileName _
                            & " but some values could not be parsed as double. In those cases, '0' was used instead.", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Writes comma-separated data to the provided CSV file.
    ''' </summary>
    ''' <param name="fileName">Name of the file to be written.</param>
    ''' <param name="csvData">List of list of data entries that will be written.</param>
    Public Sub WriteCSVDataToFile(ByVal fileName As String,
                                         ByVal csvData As IEnumerable(Of IList(Of Double)))

        'exit if there is no info to save
        If csvData.Count() = 0 Then
            ' An empty collection writes nothing and leaves any existing file untouched.
            Exit Sub
        End If

        'otherwise, try to save the file
        'find the largest column size
        Dim maxCount = Common.Numeric.MathExt.Max(csvData, (Function(v1, v2) v1.Count.CompareTo(v2.Count))).Count

        ' StreamWriter overwrites any existing file with this name.
        Using writer As StreamWriter = New StreamWriter(fileName)

            For row = 0 To maxCount - 1
                For column = 0 To csvData.Count - 1

                    'only write elements that exist
                    If (row < csvData(column).Count) Then

                        writer.Write(csvData(column)(row))

                    Else

                        ' Shorter columns are padded with zeros, so reading the file back
                        ' gives columns of equal length.
                        writer.Write(0)

                    End If

                    'write a comma if there should be one
                    If (column < csvData.Count() - 1) Then
                        ' No comma is written after the last column.
                        writer.Write(",")
                    End If

                Next

                'move to the next line
                writer.WriteLine("")
            Next

        End Using

    End Sub
#End Region

#Region "distribution parsing"


    ''' <summary>
    ''' Expects the form Name[p1,p2,...]. The text before the first '[' must match a
    ''' distribution type's display name.
    ''' </summary>
    Public Function ParseDistributionString(distStr As String,
                                 Optional shortName As Boolean = False) As Distributions.IDistribution

        'Get the variable name and value
        Dim paramNameLength As Integer = distStr.IndexOf("["c)

        ' Without a '[', there is no type name to read.
        If paramNameLength < 0 Then
            Return Nothing
        End If

        Dim paramName As String = distStr.Substring(0, paramNameLength)

        ' Selects which display attribute of the enum members is matched against the name.
        Dim nameToUse As String = If(shortName, "ShortName", "Name")

        'get the variable type
        Dim paramType = Common.Util.UtilFuncs.FindEnumMemberByDisplay(paramName, DistributionTypeEnum.Undefined, nameToUse)

        If paramType = DistributionTypeEnum.Undefined Then
            Return Nothing
        End If

        'Get the parameter input option info
        'Parse parameter option names & values
        Dim startidx As Integer = distStr.IndexOf("["c)
        ' LastIndexOf keeps any inner brackets inside the parameter text, which matters for
        ' the nested formats handled by CreateParsedDistribution.
        Dim endidx As Integer = distStr.LastIndexOf("]"c)
        Dim parameterInputOptionsStr As String = distStr.Substring(startidx + 1, endidx - startidx - 1)

        'Create the distribution with the string
        Return CreateParsedDistribution(paramType, parameterInputOptionsStr, ","c)

    End Function

    ''' <summary>
    ''' Expects the numeric enum value as leading digits, followed by bracketed parameters
    ''' separated by ';'.
    ''' </summary>
    Public Function ParseDistributionDBString(dbString As String,
                               Optional shortName As Boolean = False) As Distributions.IDistribution

        'find the distribution type
        Dim ii = 0
        For ii = 0 To dbString.Length - 1
            If Not Char.IsDigit(dbString.Chars(ii)) Then
                Exit For
            End If
        Next

        ' A string that does not start with a digit has no type code.
        If (ii = 0) Then
            Return Nothing
        End If

        Dim paramName = dbString.Substring(0, ii)

        ' Enum.Parse accepts numeric strings even when they are not defined in the enum. Such
        ' values reach the Case Else in CreateParsedDistribution and return Nothing.
        Dim paramType As DistributionTypeEnum =
            DirectCast([Enum].Parse(GetType(DistributionTypeEnum), paramName), DistributionTypeEnum)

        If paramType = DistributionTypeEnum.Undefined Then
            Return Nothing
        End If

        'Get the parameter input option info
        'Parse parameter option names & values
        Dim startidx = dbString.IndexOf("["c)
        Dim endidx = dbString.LastIndexOf("]"c)
        Dim parameterInputOptionsStr As String = dbString.Substring(startidx + 1, endidx - startidx - 1)

        'Create the distribution with the string
        Return CreateParsedDistribution(paramType, parameterInputOptionsStr, ";"c)

    End Function

    ''' <summary>
    ''' Creates a distribution from strings that contain the required distribution information.
    ''' </summary>
    ''' <param name="distType">The type of the distribution.</param>
    ''' <param name="paramValStr">A list of distribution parameters; the enabled status is contained as an entry in 
    ''' this list.</param>
    ''' <param name="valDelim">The character used to separate entries in <paramref name="paramValStr"/>.</param>
    ''' <returns>Nothing if unknow parameters are encountered; 
    ''' otherwise a distribution based on the given info.</returns>
    Public Function CreateParsedDistribution(ByVal distType As DistributionTypeEnum,
                                                    ByVal paramValStr As String,
                                                    Optional ByVal valDelim As Char = ";"c) _
                        As Distributions.IDistribution

        'Extract the value
        If (distType = DistributionTypeEnum.Undefined) Then
            Return Nothing
        ElseIf distType = DistributionTypeEnum.TimeOfYearBiased Then
            ' These two kinds parse their own inner format, so they skip the generic numeric
            ' split below.
            Return ParseTimeOfYearInnerString(paramValStr)
        ElseIf distType = DistributionTypeEnum.Placement Then
            ' Placement strings are the only special kind that receive the delimiter.
            Return ParsePlacementInnerString(paramValStr, valDelim)
        End If

        'remove the percent specification
        If distType = 0 Then
            ' For the type whose value is 0, percent signs are removed so that entries such as
            ' "25%" parse as numbers.
            paramValStr = paramValStr.Replace("%", String.Empty)
        End If

        Dim paramValues = paramValStr.Split(valDelim)

        Dim p1 = New List(Of Double)(paramValues.Length)
        For Each p In paramValues
            Dim pval = 0.0
            ' Any non-numeric entry rejects the whole string instead of yielding a partial
            ' distribution. An empty parameter string splits into one empty entry and also
            ' returns Nothing.
            If Not Double.TryParse(p, pval) Then Return Nothing
            p1.Add(pval)
        Next

        Select Case distType
            Case DistributionTypeEnum.Fixed
                ' Only the first value is used, and extra values are ignored.
                Return New Fixed(p1.FirstOrDefault())
            Case DistributionTypeEnum.Normal
                If (p1.Count < 2) Then
                    Return Nothing
                Else
                    Return New Normal(p1(0), p1(1))
                End If
            Case DistributionTypeEnum.LogNormal
                If (p1.Count < 2) Then
                    Return Nothing
                Else
                    Return New LogNormal(p1(0), p1(1))
                End If
            Case DistributionTypeEnum.Uniform
                If (p1.Count < 2) Then
                    Return Nothing
                Else
                    Return New Uniform(p1(0), p1(1))
                End If
            Case DistributionTypeEnum.Exponential
                If (p1.Count < 2) Then
                    Return Nothing
                Else
                    ' The first parameter is passed as its reciprocal. For example, 200
                    ' becomes 0.005.
                    Return New Exponential(1.0 / p1(0), p1(1))
                End If
            Case DistributionTypeEnum.Triangular
                If (p1.Count < 3) Then
                    Return Nothing
                Else
                    Return New Triangular(p1(0), p1(1), p1(2))
                End If
            Case DistributionTypeEnum.Discrete
                ' Values come in pairs of value and percent, so an odd count cannot be paired.
                If (p1.Count = 0) _
                    OrElse (p1.Count Mod 2 <> 0) Then
                    Return Nothing
                Else
                    Dim newDist As New Discrete()
                    For k = 0 To p1.Count - 1 Step 2
                        ' The second value of each pair is a percentage. For example, 25
                        ' becomes a weight of 0.25.
                        newDist.Entries.Add(New DiscreteEntry(p1(k), p1(k + 1) / 100))
                    Next
                    Return newDist
                End If
            Case Else
                Return Nothing
        End Select

    End Function

    Public Function CreateDistributionDBString(dist As Distributions.IDistribution) As String

        If (dist Is Nothing) Then
            ' A missing distribution is stored as an empty string.
            Return String.Empty
        End If

        Dim distType = GetDistributionType(dist)

        ' The type whose value is 0 is written with its full detail string, and all others use
        ' the short form.
        If distType = 0 Then
            ' The numeric type code comes first, which is what the leading-digit scan in
            ' ParseDistributionDBString reads.
            Return CInt(distType) & ";" & dist.ToDetailString(";")
        Else
            Return CInt(distType) & ";" & dist.ToShortDetailString(";")
        End If

    End Function

    Public Function GetDistributionType(dist As Distributions.IDistribution) As DistributionTypeEnum

        ' The type is identified by matching TypeName against each class's "Name" display.
        ' Anything unrecognised maps to Undefined.
        Select Case dist.TypeName
            Case Common.Util.UtilFuncs.GetTypeName(Of Normal)("Name")
                Return DistributionTypeEnum.Normal
            Case Common.Util.UtilFuncs.GetTypeName(Of LogNormal)("Name")
                Return DistributionTypeEnum.LogNormal
            Case Common.Util.UtilFuncs.GetTypeName(Of Triangular)("Name")
                Return DistributionTypeEnum.Triangular
            Case Common.Util.UtilFuncs.GetTypeName(Of Discrete)("Name")
                Return DistributionTypeEnum.Discrete
            Case Common.Util.UtilFuncs.GetTypeName(Of Uniform)("Name")
                Return DistributionTypeEnum.Uniform
            Case Common.Util.UtilFuncs.GetTypeName(Of Fixed)("Name")
                Return DistributionTypeEnum.Fixed
            Case Common.Util.UtilFuncs.GetTypeName(Of Exponential)("Name")
                Return DistributionTypeEnum.Exponential
            Case Common.Util.UtilFuncs.GetTypeName(Of TimeOfYearBiasDistribution)("Name")
                Return DistributionTypeEnum.TimeOfYearBiased
            Case Common.Util.UtilFuncs.GetTypeName(Of PlacementDistribution)("Name")
                Return DistributionTypeEnum.Placement
            Case Else
                Return DistributionTypeEnum.Undefined
        End Select

    End Function

#End Region


    ''' <summary>
    ''' Convenience function for parsing a collection ofdoubles separated by the default delimeter ';'.
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    Public Function ParseDoubleList(str As String) As Double()
        ' This overload only supplies ';' as the delimiter.
        Return ParseDoubleList(str, New Char() {";"c})
    End Function

    ''' <summary>
    ''' Convenience function for parsing a collection of doubles separated by the provided delimeter.
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    Public Function ParseDoubleList(str As String, ParamArray delim() As Char) As Double()

        ' Unlike CreateParsedDistribution, unparseable entries are skipped silently. For
        ' example, "1;x;3" gives {1, 3}.
        Dim pVals = str.Split(delim)
        Dim pList = New List(Of Double)(pVals.Count)
        For Each s In pVals
            Dim n As Double = 0.0
            If Double.TryParse(s, n) Then
                pList.Add(n)
            End If
        Next

        Return pList.ToArray()

    End Function


#Region "Objet-finding"


    ''' <summary>
    ''' Tests if a bus entity (ent) is present in an option in its microgrid.
    ''' Returns TRUE if so.
    ''' </summary>
    ''' <typeparam name="EntityT"></typeparam>
    ''' <param name="ent"></param>
    ''' <returns>True if the entity is in a bus option that is a component of a microgrid option. False, otherwise.</returns>
    ''' <remarks></remarks>
    Public Function TestBusEntityInComplexOption(Of EntityT As {IBusEntity})(ByVal ent As EntityT) As Boolean

        'It is possible for the ent to have no microgrid
        ' even if it is already attached to a bus.
        If ent.Microgrid IsNot Nothing Then

            ' The entity counts as part of an option if any design option of its microgrid
            ' contains it.
            For Each upOpt In ent.Microgrid.DesignOptions
                If upOpt.ContainsAsset(ent) Then
                    Return True
                End If
            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Finds the master upgrade option (complex upgrade option) that contains the provided element. This may seem odd, 
    ''' at first.  In ExtremeUpgradeOpt, the region upgrade options
    ''' contain their master lists of elements (lines, loads, etc.), while the master upgrade `includes' the 
    ''' region upgrade options.  So, to find the master upgrade that has an element of interest, first
    ''' the region upgrade must be found, then the master upgrade.
    ''' </summary>
    ''' <typeparam name="EntityT"></typeparam>
    ''' <param name="ent">The asset of interest.</param>
    ''' <returns>The master upgrade that ``includes&apos;&apos; a region upgrade that has the asset list
    ''' that includes the asset of interest.</returns>
    ''' <remarks></remarks>
    Public Function FindBusEntityComplexOption(Of EntityT As {IBusEntity})(ByVal ent As EntityT,
                                                                                  ByVal masterListExtract As Func(Of BusDesignOption,
                                                                                                                       IReadOnlyKeyedCollection(Of Guid, EntityT))) _
                                    As MicrogridDesignOption

        ' Unlike TestBusEntityInComplexOption, this does not check ent.Microgrid, so the
        ' entity must already belong to a microgrid.
        For Each upOpt In ent.Microgrid.DesignOptions
            For Each regUpOpt In upOpt.BusOptions
                ' The first match wins, so an asset in several options resolves to the
                ' earliest one.
                If (masterListExtract(regUpOpt).Contains(ent)) Then
                    Return upOpt
                End If
            Next
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the bus option that contains the bus entity of interest.
    ''' </summary>
    ''' <typeparam name="EntityT"></typeparam>
    ''' <param name="ent">The asset of interest.</param>
    ''' <returns>The bus option that contains the asset of interest.</returns>
    ''' <remarks></remarks>
    Public Function FindBusEntityComplexBusOption(Of EntityT As {IBusEntity})(ByVal ent As EntityT,
                                                                                     ByVal masterListExtract As Func(Of BusDesignOption,
                                                                                                                          IReadOnlyKeyedCollection(Of Guid, EntityT))) _
                                    As BusDesignOption

        ' The same search as FindBusEntityComplexOption, but it returns the bus option that
        ' holds the asset instead of its parent design option.
        For Each upOpt In ent.Microgrid.DesignOptions
            For Each regUpOpt In upOpt.BusOptions
                If (masterListExtract(regUpOpt).Contains(ent)) Then
                    Return regUpOpt
                End If
            Next
        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Finds the composite microgrid upgrade option that contains the microgrid 
    ''' entity of interest.
    ''' </summary>
    ''' <typeparam name="EntityT">An interface that implements Entities.IMicrogridEntity and 
    ''' Identified.INumberIdentified.</typeparam>
    ''' <param name="ent">The object of interest.</param>
    ''' <returns>The  that contains the object of interest.</returns>
    ''' <remarks></remarks>
    Public Function FindMicrogridEntityComplexOption(Of EntityT As {IMicrogridEntity})(ByVal ent As EntityT,
                                                                                              ByVal masterListExtract As Func(Of MicrogridDesignOption,
                                                                                                                                   IReadOnlyKeyedCollection(Of Guid, EntityT))) _
                                    As MicrogridDesignOption

        ' Microgrid entities are listed directly on the design option, so no bus-option level
        ' is searched.
        For Each upOpt In ent.Microgrid.DesignOptions
            If (masterListExtract(upOpt).Contains(ent)) Then
                Return upOpt
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the composite water network upgrade option that contains the water 
    ''' network entity of interest.
    ''' </summary>
    ''' <typeparam name="EntityT">An interface that implements Entities.IWaterEntity and 
    ''' Identified.INumberIdentified.</typeparam>
    ''' <param name="ent">The object of interest.</param>
    ''' <returns>The composite upgrade that contains the object of interest.</returns>
    ''' <remarks></remarks>
    Public Function FindWaterEntityComplexOption(Of EntityT As {IWaterEntity})(ByVal ent As EntityT,
                                                                                      ByVal masterListExtract As Func(Of WaterNetworkDesignOption,
                                                                                                                           IReadOnlyKeyedCollection(Of Guid, EntityT))) _
                                    As WaterNetworkDesignOption

        Return Nothing

    End Function

#End Region

#Region "upgrade usage"

    ''' <summary>
    ''' Applies all of the upgrades specified to the provided site.
    ''' </summary>
    ''' <param name="upgConfig">Upgrade specifying the upgrades that have been selected.</param>
    ''' <param name="toSite">Site to which the upgrades are to be applied.</param>
    Public Function ApplyUpgrades(upgConfig As DRANONO.SOSUpgradeConfiguration,
                          toSite As Site) As SiteRealization

        ' The realization is built around the given site and returned once every microgrid's
        ' upgrades are installed.
        Dim toRealization = New SiteRealization(toSite)

        ApplyUpgrades(upgConfig, toRealization)

        Return toRealization

    End Function

    ''' <summary>
    ''' Applies all of the upgrades specified to the provided site.
    ''' </summary>
    ''' <param name="upgConfig">Upgrade specifying the upgrades that have been selected.</param>
    ''' <param name="toRealization">Realization model (whose model is to be used) to which the upgrades 
    ''' are to be applied.</param>
    Public Sub ApplyUpgrades(upgConfig As DRANONO.SOSUpgradeConfiguration,
                          toRealization As SiteRealization)

        'go through the microgrids of interest
        For Each mgRz In toRealization.MicrogridRealizations

            'find the upgrades requested for that microgrid and apply them
            Dim upgMaps = upgConfig.ModelUpgradeConfig(mgRz.Microgrid).GetUpgradeMaps()

            For Each upgMap In upgMaps

                ' Only MDT.ModelTechnologyOption can be installed here, and any other option
                ' kind stops the whole application with an error.
                Dim upg = TryCast(upgMap.Key, MDT.ModelTechnologyOption)
                If (upg Is Nothing) Then
                    Throw New ApplicationError(
                        "Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
                End If

                ' Only the first entry of each map value is installed, and any further entries
                ' are ignored.
                Dim upgSpcs = upgMap.Value.FirstOrDefault().Value
                If (upgSpcs Is Nothing) Then
                    Throw New ApplicationError("Null technology suboption was encountered by the MDT Solver for option " &
                                               upg.GetTypeAndIDString() & ".")
                End If

                ' Upgrades are installed into the microgrid realization, not into the site
                ' itself.
                upg.Install(upgSpcs, mgRz)

            Next

        Next

    End Sub

    Public Function ComputeFixedVolume(Of SpecT As Specification)(ByVal vals As IEnumerable(Of ISpecified(Of SpecT))) As Double
        Dim d As Double = 0
        ' The result starts from zero before the overload fills it in.
        ComputeFixedVolume(vals, d)
        Return d
    End Function

#End Region

End Module
