Imports Numerics = System.Numerics
Imports DRANONO
Imports Common
Imports Common.Util
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.DataManagement.PropertyEntry
Imports Common.Logging
Imports Common.MDT.ErrorAndWarningMessages
Imports Common.Reflection
Imports Common.Events
Imports Common.Exceptions
Imports Common.Units.Managed

Partial Public Module UtilFuncs

#Region "Property grid utilities"

    ''' <summary>
    ''' Load the property entries for the generic unreliability information.
    ''' </summary>
    ''' <param name="unrel">The unreliable item defining the statistics calculated.</param>
    ''' <param name="unrelStats">The unreliability statistics objects.</param>
    ''' <param name="spec">A second or alternative specification</param>
    ''' <param name="pe">The property entry to load into.</param>
    ''' <param name="dtCat">Optional defaulted category for the failure stats (since this
    ''' has changed over time).</param>
    Public Sub LoadUnreliableStatPropertyEntries(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), unrelStats As IUnreliableStatistics,
                                                                                             spec As IUnreliable(Of FailureMode), pe As PropertyEntry, 
                                                                                             Optional dtCat As String = "Failure Statistics")
        ' Nothing is added when no statistics are given, not even the category.
        If unrelStats IsNot Nothing Then
            Dim numOccs = unrelStats.OutageDuration.Count

            '  Add the overall downtime summary.
            Dim downtime = pe.AddSubProperty(dtCat)
            Dim occsEntry = downtime.AddSubProperty("Failure Occurrences", numOccs, , "The number of failures that occurred.")
            ' With no failures there are no durations to summarize, so only the zero count is
            ' shown.
            If numOccs > 0 Then
                Dim outages = downtime.AddSubProperty("Downtime")
                outages.AddSubProperty("Min", unrelStats.OutageDuration.Min, , "The minimum amount of downtime recorded for any failure.", PropertyEntry.HOURS_STYLE)
                outages.AddSubProperty("Max", unrelStats.OutageDuration.Max, , "The maximum amount of downtime recorded for any failure.", PropertyEntry.HOURS_STYLE)
                outages.AddSubProperty("Average", unrelStats.OutageDuration.Mean, , "The average amount of downtime recorded for all failures.", PropertyEntry.HOURS_STYLE)
                outages.AddSubProperty("Total", unrelStats.OutageDuration.Sum, , "The sum of all downtime time recorded for all failures.", PropertyEntry.HOURS_STYLE)

                Dim opTime = unrelStats.OperationalDuration
                Dim onTime = downtime.AddSubProperty("Operational Time")
                onTime.AddSubProperty("Min", opTime.Min, , "The minimum amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                onTime.AddSubProperty("Max", opTime.Max, , "The maximum amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                onTime.AddSubProperty("Average", opTime.Mean, , "The average amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                ' DBTOrDeployment always yields "DBT", so this text ends in "between all DBTs."
                onTime.AddSubProperty("Total", opTime.Sum, , $"The sum of all operational time recorded between all {DBTOrDeployment}s.", PropertyEntry.HOURS_STYLE)

                '   Gather the attributions
                '   -----------------------
                Dim attrs = unrelStats.OutageAttributions
                Dim modeStats = unrelStats.FailureModeStatistics

                ' Count is used as a Boolean, so any non-zero count proceeds.
                If attrs.Count Then
                    Dim fms As IEnumerable(Of FailureMode) = unrel.FailureModes
                    If spec IsNot Nothing Then
                        ' When a specification is supplied, the failure modes of both the item and
                        ' the specification are searched for attributions.
                        fms = New MultiEnumerableView(Of FailureMode)(unrel.FailureModes, spec.FailureModes)
                    End If

                    For Each fm In fms
                        '   Add attributions.
                        '   -----------------
                        Dim attr As MinMaxMeanStat = Nothing
                        ' attrs is keyed by GUID and holds both failure-mode and fragility-curve
                        ' attributions. A mode with no recorded outages gets no entry.
                        If attrs.TryGetValue(fm.GUID, attr) Then
                            Dim curOccs = attr.Count
                            ' When a single failure mode accounts for every failure, the total is
                            ' annotated instead of getting a per-mode breakdown. The loop then
                            ' stops, so no further failure modes are listed.
                            If numOccs = curOccs Then
                                ' The concatenation turns the entry's value from a number into a
                                ' string.
                                occsEntry.Value = occsEntry.Value.ToString() + $" (all attributed to ""{fm.StringID}"")"
                                Exit For

                            Else
                                Dim ftme = downtime.AddSubProperty(fm.StringID)
                                Dim entry = ftme.AddSubProperty("Downtime")
                                entry.AddSubProperty("Occurrences", curOccs, , "The number of failures that are attributed to this failure mode.")
                                entry.AddSubProperty("Min", attr.Min, , $"The minimum amount of downtime attributed to the failure mode for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)
                                entry.AddSubProperty("Max", attr.Max, , $"The maximum amount of downtime attributed to the failure mode for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)
                                entry.AddSubProperty("Average", attr.Mean, , $"The average amount of downtime attributed to the failure mode for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)

                                Dim modeStat As FailureModeStatistics = Nothing
                                ' Per-mode operational time is shown only when mode statistics
                                ' exist for the same GUID. Downtime is shown regardless.
                                If modeStats.TryGetValue(fm.GUID, modeStat) Then
                                    Dim opT = modeStat.OperationalDuration
                                    Dim onEntry = ftme.AddSubProperty("Operational Time")
                                    onEntry.AddSubProperty("Min", opT.Min, , "The minimum amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                                    onEntry.AddSubProperty("Max", opT.Max, , "The maximum amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                                    onEntry.AddSubProperty("Average", opT.Mean, , "The average amount of operational time between any two failures.", PropertyEntry.HOURS_STYLE)
                                    onEntry.AddSubProperty("Total", opT.Sum, , $"The sum of all operational time recorded between all {DBTOrDeployment}s.", PropertyEntry.HOURS_STYLE)
                                End If
                            End If
                        End If
                    Next

                    ' This runs even when the failure-mode loop above exited early. Its own Exit
                    ' For only leaves the fragility loop.
                    Dim fcr = TryCast(unrel, IFragile)
                    If fcr IsNot Nothing Then
                        '   Note that we loop over the fragility curves here as they represent a superset of hazards that
                        '   could affect the asset and so serve as a means of canvassing all the possible hazards.
                        '   ---------------------------------------------------------------------------------------------
                        Dim fs = fcr.FragilityCurves
                        For Each fc In fs
                            '   Add attributions.
                            '   -----------------
                            Dim attr As MinMaxMeanStat = Nothing
                            Dim fcrv = fc.Value
                            If attrs.TryGetValue(fcrv.GUID, attr) Then
                                Dim curOccs = attr.Count
                                If numOccs = curOccs Then
                                    occsEntry.Value = occsEntry.Value.ToString() + $" (all attributed to ""{fcrv.StringID}"")"
                                    Exit For

                                Else
                                    Dim entry = downtime.AddSubProperty(fcrv.StringID)
                                    entry.AddSubProperty("Occurrences", curOccs, , $"The number of failures that are attributed to this fragility.")
                                    entry.AddSubProperty("Min", attr.Min, , $"The minimum amount of downtime attributed to the fragility for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)
                                    entry.AddSubProperty("Max", attr.Max, , $"The maximum amount of downtime attributed to the fragility for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)
                                    entry.AddSubProperty("Average", attr.Mean, , $"The average amount of downtime attributed to the fragility for any {DBTOrDeployment}.", PropertyEntry.HOURS_STYLE)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub LoadUnreliablePropertyEntries(Of FMT As FailureMode)(u As IUnreliable(Of FMT), pe As PropertyEntry)
        '   Deal with failure modes. If there are any, just split them into a sub-pe so there's
        '   a clear demarcation on the screen
        '   ------------------------------------------------------------------------------------
        If u.FailureModes.Count Then
            ' This group is created only when there is at least one failure mode, so items without
            ' any show no empty "Failure Modes" group.
            Dim fms = pe.AddSubProperty("Failure Modes", , "Reliability")
            For Each fm In u.FailureModes
                ' Each mode fills its own sub-entry, named by its StringID and given an empty
                ' value.
                Dim ent = fms.AddSubProperty(fm.StringID, "")
                fm.LoadPropertyEntries(ent)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For helping load the fragility curves into the Property Grid. ONLY USE FOR
    ''' EDITABLE FRAGILITY CURVES.
    ''' </summary>
    Public Sub LoadFragilePropertyEntries(f As IFragile, pe As PropertyEntry)
        '   Deal with fragility curves. If there are any, just split them into a sub-pe so there's
        '   a clear demarcation on the screen
        '   ------------------------------------------------------------------------------------
        If f.FragilityCurves.Count Then
            Dim fcs = pe.AddSubProperty("Fragility Curves", , "Reliability")
            For Each fc In f.FragilityCurves
                Dim fcrv = fc.Value
                Dim entry = fcs.AddSubProperty(fcrv.StringID, "")
                Dim pg = fcrv.ProbabilityGenerator

                ' Without a probability generator, the style carries no units and the value is an
                ' empty string.
                Dim unitsStyle = New PropertyStyle("", "", If(pg IsNot Nothing, pg.Units, Nothing))
                entry.AddSubProperty("Probability Generator", If(pg Is Nothing, "", pg.ToString()),
                                     , , unitsStyle)

                ' A missing MTTR is shown as an empty string rather than left out.
                entry.AddSubProperty("MTTR", If(fcrv.MTTR Is Nothing, "", fcrv.MTTR.ToString()))
            Next
        End If
    End Sub

    Public Sub WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, ByVal binFormat As UnaryFunction(Of String, Double), Optional ByVal valueFormat As PropertyStyle = Nothing,
                                     Optional entryName As String = "Histogram")
        ' A divisor of 1 leaves the bin values unscaled.
        WriteHistogram(hist, into, category, 1, binFormat, valueFormat, entryName)

    End Sub

    ''' <summary>
    ''' Helper method for writing out a set of histogram values to
    ''' a property entry.
    ''' </summary>
    Public Sub WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, divisor As Double, ByVal binFormat As UnaryFunction(Of String, Double), Optional ByVal valueFormat As PropertyStyle = Nothing,
                                     Optional entryName As String = "Histogram", Optional comparator As String = "<= ")
        Dim entry = into.AddSubProperty(entryName, , category)
        ' A divisor of -1 means normalize by the histogram's total, so the bins become fractions
        ' summing to 1. Counts of 2, 3 and 5 give 0.2, 0.3 and 0.5.
        If divisor = -1 Then
            divisor = hist.ComputeValueSum()
        End If
        For Each pr In hist.Data
            Dim binStr = binFormat.Invoke(pr.First)
            ' A zero divisor, including an all-zero histogram under -1, yields 0.0 for every bin
            ' instead of an infinite or NaN value.
            Dim binDiv = If(divisor = 0, 0.0, pr.Second / divisor)
            entry.AddSubProperty(comparator & binStr, binDiv, , , valueFormat)
        Next
    End Sub

    ''' <summary>
    ''' Helper method for loading a histogram into the property grid.
    ''' </summary>
    ''' <param name="hist">Histogram to load</param>
    ''' <param name="into">PropertyEntry to load Histogram in to</param>
    ''' <param name="category">String to categorize the PropertyEntry</param>
    ''' <param name="format">Formatting string for PropertyEntry Value</param>
    Public Sub WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, Optional ByVal format As String = "", Optional entryName As String = "Histogram")
        '   <= ##.## hrs: ###.###
        '   -------------------------
        Dim entry = into.AddSubProperty(entryName, , category)
        For Each pr In hist.Data
            Dim binVal = pr.Second
            Dim binStr = If(String.IsNullOrEmpty(format), pr.First.ToString(), pr.First.ToString(format))
            ' Bin values are shown as hours in the current culture's "N" number format, with the
            ' unit pluralized according to the value.
            entry.AddSubProperty("<= " & binStr, binVal.ToString("N") & PluralizeIf(" hr", binVal, False, True))
        Next
    End Sub

    Public Sub WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, ByVal formatter As UnaryFunction(Of String, Double), Optional entryName As String = "Histogram")
        Dim entry = into.AddSubProperty(entryName, , category)
        For Each pr In hist.Data
            Dim binVal = pr.Second
            Dim binStr = formatter.Invoke(pr.First)
            entry.AddSubProperty("<= " & binStr, binVal.ToString("N") & PluralizeIf(" hr", binVal, False, True))
        Next
    End Sub

    ''' <param name="into">PropertyEntry to add historgram to</param>
    ''' <param name="valueFormat">PropertyStyle of the value type</param>
    Public Sub WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, Optional binFormat As String = "", Optional ByVal valueFormat As PropertyStyle = Nothing, Optional entryName As String = "Histogram")
        ' The named arguments select the overload that takes a string bin format, with a divisor
        ' of 1 so the values stay unscaled.
        WriteHistogram(hist, into, category, 1, binFormat:=binFormat, valueFormat:=valueFormat, entryName:=entryName)
    End Sub

    Public Function WriteHistogram(hist As HistogramStat, into As PropertyEntry, category As String, divisor As Double, Optional ByVal binFormat As String = "",
                                          Optional valueFormat As PropertyStyle = Nothing, Optional ByVal entryName As String = "Histogram",
                                          Optional ByVal desc As String = "") As PropertyEntry
        Dim entry = into.AddSubProperty(entryName,,category, desc)
        ' The same -1 and zero-divisor rules apply as in the overload that takes a bin formatter.
        If divisor = -1 Then
            divisor = hist.ComputeValueSum()
        End If
        For Each pr In hist.Data
            Dim binStr = If(String.IsNullOrEmpty(binFormat), pr.First.ToString(), pr.First.ToString(binFormat))
            Dim val = If(divisor = 0, 0.0, pr.Second / divisor)
            entry.AddSubProperty("<= " & binStr, val, , , valueFormat)
        Next
        Return entry
    End Function

    ''' <summary>
    ''' Writes the generator utilization histogram with a default format.
    ''' </summary>
    ''' <param name="stats">GeneratorStatistics</param>
    ''' <param name="into">PropertyEntry to add historgram to</param>
    ''' <param name="valueFormat">PropertyStyle of the value type</param>
    Public Sub WriteGeneratorUtilHistogram(stats As GeneratorStatistics, into As PropertyEntry, Optional ByVal valueFormat As PropertyStyle = Nothing)
        '   Sum of histogram is 100%.
        '   -------------------------
        Dim utilHist = stats.UtilizationHistogram
        Dim entry = into.AddSubProperty("Histogram (% of Run Time)", , "Utilization")
        Dim sum = utilHist.ComputeValueSum()
        For Each pr In utilHist.Data
            ' Bins with a negative upper bound are left out of the display. However, sum comes
            ' from ComputeValueSum over the whole histogram, not from the shown bins alone.
            If Not pr.First < 0 Then
                ' Bin bounds are fractions, and the percent format multiplies by 100, so 0.25
                ' shows as "25.00%".
                Dim binStr = pr.First.ToString("0.00%")
                Dim binVal = If(sum = 0, 0.0, pr.Second / sum)
                entry.AddSubProperty("<= " & binStr, binVal, , , valueFormat)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the generator heat utilization histogram.
    ''' </summary>
    ''' <param name="stats">GeneratorStatistics</param>
    ''' <param name="into">PropertyEntry to add historgram to</param>
    ''' <param name="valueFormat">PropertyStyle of the value type</param>
    Public Sub WriteGeneratorHeatUtilHistogram(stats As GeneratorStatistics, into As PropertyEntry, Optional ByVal valueFormat As PropertyStyle = Nothing)
        '   Sum of histogram is 100%.
        '   -------------------------
        Dim utilHist = stats.HeatUtilizationHistogram
        Dim entry = into.AddSubProperty("Histogram (% of Available)", , "Heat Utilization")
        Dim sum = utilHist.ComputeValueSum()
        For Each pr In utilHist.Data
            ' The filtering and scaling match the utilization histogram above.
            If Not pr.First < 0 Then
                Dim binStr = pr.First.ToString("0.00%")
                Dim binVal = If(sum = 0, 0.0, pr.Second / sum)
                entry.AddSubProperty("<= " & binStr, binVal, , , valueFormat)
            End If
        Next
    End Sub

#End Region

    Public Function HrsToMilitaryTime(toFmt As Double) As String
        '   Add the leading 0 (if required) followed by the hours part, then minutes followed by 'hrs'.
        '   --------------------------------------------------------------------------------------------
        Dim sAns = (If(toFmt < 10.0, "0", String.Empty))
        Dim hrs = CLng(Math.Floor(toFmt))
        Dim minsDbl = toFmt - hrs
        ' Minutes are rounded to the nearest whole minute and always written as two digits.
        sAns &= hrs.ToString() & Math.Round(minsDbl * 60).ToString("00")

        '   Finally, the number needs to be exactly 4 digits long, so pre-add any zeros to
        '   the value as needed.
        '   ---------------------------------------------------------------------------------
        While sAns.Length < 4
            ' Padding appends zeros on the right: 0.0 builds "000" and becomes "0000". Values of
            ' 100 hours or more give more than four digits and are not shortened.
            sAns += "0"
        End While
        Return sAns & " hrs"
    End Function

    Public Function AreOnSeparateAssetPaths(node1 As IMicrogridEntity, node2 As IMicrogridEntity) As Boolean
        ' A node is never on a separate path from itself.
        If node1 Is node2 Then Return False

        Dim trms1 = FindConnectedTerminalAssets(Of IMicrogridEntity)(node1, False, Nothing)
        Dim trms2 = FindConnectedTerminalAssets(Of IMicrogridEntity)(node2, False, Nothing)
        ' The result is True only when the two nodes share no terminal asset. A node with no
        ' terminal assets therefore also gives True.
        Return trms1.Intersect(trms2).Count = 0
    End Function

    Public ReadOnly Property HasPowerflowResults(stats As IVoltageStatistics) As Boolean
        Get
            ' Nothing statistics mean no results rather than an error.
            Return stats IsNot Nothing AndAlso stats.HasVoltageResults
        End Get
    End Property

    Public ReadOnly Property IsDirectionalNode(node As IWaterNode) As Boolean
        Get
            ' Only pumps are treated as directional; every other water node type gives False.
            Return TypeOf node Is WaterPump
        End Get
    End Property

    ''' <summary>
    ''' Deprecated. WaterJunction no longer uses FlowTypeEnum.
    ''' </summary>
    Public Sub UninstallAllTemporaryJunctions(allSols As DRANONO.IterationDataSet)
    End Sub

    ''' <summary>
    ''' Sets the voltage of a node given to a particular value handling all bookkeeping 
    ''' necessary to undo/redo the change.
    ''' </summary>
    ''' <param name="mgr">The undo manager being used in the current context.</param>
    ''' <param name="sender">The node being modified</param>
    ''' <param name="newVoltage">The node's new voltage. If equal to the node's current voltage
    ''' then nothing is done.</param>
    ''' <param name="changingEvt">A modifying-value event raised after the new voltage is checked, but before any
    ''' change is made to the node (including state changes),  The event can cancel the voltage change.</param>
    ''' <param name="afterChangingEvt">The event and pointer to event raiser that is raised after
    ''' the Network is updated if it's voltage changes.  Generally this event is for
    ''' finally updating user-interface components that may be visualizing the node (e.g., a circuit
    ''' diagram).</param>
    ''' <param name="changedEvt">The event raised after the voltage is changed and called after 'Updated' is raised.
    ''' CAN BE NOTHING.</param>
    ''' <param name="changeCanceledEvt">The event raised if the change is cancelled.  CAN BE NOTHING.</param>
    ''' <param name="propChngRaiser">If non-null, computes a property name into the voltage property</param>
    ''' <param name="undos">The undo-pack into which all undo entries related to the change are deposited.  If this
    ''' is null then no undo information is stored.</param>
    ''' <param name="voltSetter">An optional setter for actually setting the voltage. If not provided
    ''' then the sender's Voltage property is used to set the voltage value.</param>
    ''' <param name="addPropChangeUndo">Toggles whether a property change undo is added by the property change
    ''' handoff method that deals with propagating voltage change information to other components
    ''' and the UI.</param>
    Public Sub SetVoltage(Of SenderT As {IVoltageNode, IEntity})(mgr As UndoManager, sender As SenderT, newVoltage As Numerics.Complex,
                                                         changingEvt As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Numerics.Complex)),
                                                         afterChangingEvt As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Numerics.Complex)),
                                                         changedEvt As EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Numerics.Complex)),
                                                         changeCanceledEvt As EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Numerics.Complex)),
                                                         propChngRaiser As UnarySub(Of String), undos As IUndoPack,
                                                         voltSetter As UnarySub(Of Numerics.Complex),
                                                         Optional addPropChangeUndo As Boolean = True)

        Dim oldVolt = sender.Voltage
        ' Complex equality compares the real and imaginary parts exactly. An unchanged value
        ' raises no events and records no undo.
        If Not oldVolt = newVoltage Then
            If voltSetter Is Nothing Then
                ' The default setter writes through the sender's own Voltage property.
                voltSetter = Sub(v) sender.Voltage = v
            End If
            ' Type.EmptyTypes restricts the lookup to a Voltage property without index parameters.
            Dim voltPrpt = GetType(SenderT).GetProperty("Voltage", Type.EmptyTypes)
            mgr.ExecuteUndoablePropertyChange(sender, sender, "Voltage", oldVolt,
                                              newVoltage, voltSetter,
                                              changingEvt,
                                              afterChangingEvt,
                                              changedEvt,
                                              changeCanceledEvt,
                                              propChngRaiser, voltPrpt, "voltage change",
                                              Common.Entities.UtilFuncs.BuildChangeDescription("Voltage", sender,
                                                                     oldVolt, newVoltage),
                                              undos,
                                              Nothing,
                                              addPropChangeUndo)
        End If

    End Sub

    ''' <summary>
    ''' Looks into the given log <paramref name="errLog"/> for any log entries that have the tag 
    ''' <paramref name="withTag"/> and processes them if there are 5 or more of them.
    ''' Purpose of this method is to clean up the event log by replacing messages that are repeated 
    ''' over and over into a single message.
    ''' </summary>
    ''' <param name="errLog">The error logger</param>
    ''' <param name="withTag">The tag of the prototype error message to look for.</param>
    ''' <param name="tmplArgs">The template arguments use to create the bulk log entry.</param>
    Public Sub CompressMessagesInLog([errLog] As Log, [withTag] As String, ParamArray tmplArgs() As Object)
        ' Five or more entries with the tag are merged into one bulk entry.
        CompressMessagesInLogThreshold([errLog], [withTag], 5, tmplArgs)
    End Sub

    ''' <summary>
    ''' Looks into the given log <paramref name="errLog"/> for any log entries that have the tag 
    ''' <paramref name="withTag"/> and processes them if their count are greater than give 
    ''' threshold <paramref name="threshold"/>. The oversight on the user draws the users
    ''' attention to the issue at hand and, as a designed artifact, the feature removes clutter
    ''' from the logger and shows concise information.
    ''' </summary>
    ''' <param name="errLog">The error logger</param>
    ''' <param name="withTag">The tag of the prototype error message to look for.</param>
    ''' <param name="threshold">There must be <paramref name="threshold"/> or more entries 
    ''' identified by the prototype message with <paramref name="withTag"/> for this method
    ''' to take action.</param>
    ''' <param name="tmplArgs">The template arguments use to create the bulk log entry.</param>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub CompressMessagesInLogThreshold([errLog] As Log, [withTag] As String, threshold As Integer, ParamArray tmplArgs() As Object)
        ' The prototype registered under the tag fixes the category, so only entries in that
        ' category are examined.
        Dim proto = Driver.LogEntryRegistry.Prototype(withTag)
        Dim category = proto.Category
        Dim entries = errLog.Entries(category)
        ' Matches are collected first and removed after the scan, so the entries collection is not
        ' changed while it is being enumerated.
        Dim matches As New List(Of LogEntry)(entries.Count)
        For Each ent In entries
            ' Tags are compared with String.Equals, which is ordinal and case-sensitive.
            If withTag.Equals(ent.Tag) Then
                matches.Add(ent)
            End If
        Next
        ' Zero matches never trigger compression, even with a threshold of zero or less.
        If matches.Count <> 0 AndAlso matches.Count >= threshold Then
            '   Remove all of the entries, then create a bulk entry for them.
            '   -------------------------------------------------------------
            For Each ent In matches
                [errLog].RemoveEntry(ent)
            Next
            ' The match count is always the first template argument, followed by tmplArgs in
            ' order. Seven matches with tmplArgs ("pump") give {7, "pump"}.
            Dim bulkArgs As New List(Of Object)(tmplArgs.Length) From {matches.Count}
            bulkArgs.AddRange(tmplArgs)
            If matches.Count > 0 Then
                [errLog].AddEntry(category, proto.CreateBulkEntry(bulkArgs.ToArray()))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts all units for all the given entities storing the change.
    ''' </summary>
    Public Sub ConvertAllUnits(entities As IEnumerable(Of IWaterEntity), fromSys As Units.Managed.System, toSys As Units.Managed.System,
                                             Optional undos As IUndoPack = Nothing)
        For Each ent In entities
            ' Each entity converts itself. undos may be Nothing, as the default allows.
            ent.ConvertAllUnits(fromSys, toSys, undos)
        Next
    End Sub

    ''' <summary>
    ''' Converts all units for all the given collections of entities storing the change.
    ''' </summary>
    Public Sub ConvertAllUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System, undos As IUndoPack,
                                             ParamArray entLists() As IEnumerable(Of IWaterEntity))
        For Each entList In entLists
            ' The lists are converted in the order given, all into the same undo pack.
            ConvertAllUnits(entList, fromSys, toSys, undos)
        Next
    End Sub

    ''' <summary>
    ''' This function helps to convert units within the same system, that is, convert a quantity from one unit of the same system to another unit in the same system. 
    ''' The system will be checked before we call this function to ensure that they will be the same.
    ''' </summary>
    Public Function ConvertValue(value As Double, fromSys As Units.Managed.System, toSys As Units.Managed.System, unitExtractor As Func(Of Units.Managed.System, Units.Managed.Unit), Optional decPrec As Integer = -1) As Double
        ' Identity is tested before the null checks, so two Nothing systems return the value
        ' unchanged without throwing.
        If fromSys Is toSys Then
            ' Duh. Same units
            Return value
        End If
        If fromSys Is Nothing Then Throw New ApplicationError("Cannot convert value given a null system to convert from.")
        If toSys Is Nothing Then Throw New ApplicationError("Cannot convert value given a null system to convert to.")
        Dim fromUnit = unitExtractor(fromSys)
        Dim toUnit = unitExtractor(toSys)
        Return ConvertValue(value, fromUnit, toUnit, decPrec)
    End Function


    Public Function ConvertValue(value As Double, fromSys As Units.Managed.System, toUnit As Units.Managed.Unit, unitExtractor As Func(Of Units.Managed.System, Units.Managed.Unit), Optional decPrec As Integer = -1) As Double
        ' There is no same-system shortcut here. The unit overload still returns the value
        ' unchanged when both extracted units are the same instance.
        If fromSys Is Nothing Then Throw New ApplicationError("Cannot converter value given a null system to convert from.")
        Dim fromUnit = unitExtractor(fromSys)
        Return ConvertValue(value, fromUnit, toUnit, decPrec)
    End Function


    Public Function ConvertValue(value As Double, fromUnit As Units.Managed.Unit, toSys As Units.Managed.System, unitExtractor As Func(Of Units.Managed.System, Units.Managed.Unit), Optional decPrec As Integer = -1) As Double
        If toSys Is Nothing Then Throw New ApplicationError("Cannot converter value given a null system to convert to.")
        Dim toUnit = unitExtractor(toSys)
        Return ConvertValue(value, fromUnit, toUnit, decPrec)
    End Function

    Public Function ConvertValue(value As Double, fromUnit As Units.Managed.Unit, toUnit As Units.Managed.Unit, Optional decPrec As Integer = -1) As Double
        ' Only the same instance short-circuits. Distinct Unit instances always go through the
        ' converter search, and two Nothing units return the value without throwing.
        If fromUnit Is toUnit Then
            ' Duh. Same units
            Return value
        End If
        If fromUnit Is Nothing Then Throw New ApplicationError("Cannot convert value given a null unit to convert from.")
        If toUnit Is Nothing Then Throw New ApplicationError("Cannot convert value given a null unit to convert to.")
        Dim converter = Driver.Units.Converter.SearchForConversion(fromUnit, toUnit)
        ' A missing conversion path throws rather than returning the input value.
        If converter Is Nothing Then Throw New ApplicationError("Unable to find a converter to convert from " & fromUnit.ToUnitString() & " to " & toUnit.ToUnitString() & ".")
        Dim newVal = converter.Convert(value)
        ' A decPrec of -1 or less means no rounding. Otherwise Math.Round rounds midpoints to
        ' even, so 2.5 at 0 places gives 2.
        Return If(decPrec > -1, Math.Round(newVal, decPrec), newVal)
    End Function

    ''' <summary>
    ''' Gives a []utage, [O]utage if <paramref name="flCap"/> flag is set.
    ''' </summary>
    ''' <remarks>
    ''' The reason to call this function rather than just saying 'outage' is mostly for
    ''' code meaniness and potential problems in the future. If we change words or
    ''' want to localize this text somehow, this is a handy function to start with.
    ''' </remarks>
    Public ReadOnly Property OutageOrDeployment(Optional flCap As Boolean = Nothing) As String
        Get
            ' An Optional Boolean defaulted to Nothing is False, so omitting the flag gives the
            ' lowercase form.
            Return If(flCap, "Outage", "outage")
        End Get
    End Property

    Public ReadOnly Property AorAnOutageOrDeployment(Optional flCap As Boolean = Nothing) As String
        Get
            Return If(flCap, MakeAorAnPhrase("Outage", False), MakeAorAnPhrase("outage", False))
        End Get
    End Property


    ''' <summary>
    ''' Gives a []ealth []eusing []ead Time, [D]BT if Cap flag is set.
    ''' </summary>
    ''' <remarks>
    ''' The reason to call this function rather than just saying 'DBT' is mostly for
    ''' code meaniness and potential problems in the future. If we change words or
    ''' want to localize this text somehow, this is a handy function to start with.
    ''' </remarks>
    Public ReadOnly Property DBTOrDeployment(Optional flCap As Boolean = Nothing) As String
        Get
            ' Both branches return "DBT", so the flag has no effect.
            Return If(flCap, "DBT", "DBT")
        End Get
    End Property

    Public ReadOnly Property AorAnDBTOrDeployment(Optional flCap As Boolean = Nothing) As String
        Get
            Return If(flCap, MakeAorAnPhrase("DBT", False), MakeAorAnPhrase("DBT", False))
        End Get
    End Property

    Public Function HrsToMonthOfYear(toFmt As Double) As String
        ' The year only anchors the DateTime; the month name does not depend on it.
        Dim curYr = 2023
        Dim midx = Common.Time.UtilFuncs.HrsToMonthOfYear(toFmt, curYr)
        ' midx must be 1 through 12, otherwise the DateTime constructor throws
        ' ArgumentOutOfRangeException.
        Dim dt = New DateTime(curYr, midx, 1)
        ' "MMMM" gives the full month name in the current culture.
        Return dt.ToString("MMMM")
    End Function

#Region "Dragging assets"

    ''' <summary>
    ''' This function provides an implementation for dropping a microgrid node on top of a line, causing
    ''' a splice as a result. This method was abstracted here to cut down on the code and
    ''' provide consistency in performing this operation irrespective of where it comes from.
    ''' </summary>
    Public Sub DropAssetOnLine(asset As IMicrogridNode, onLine As Line, undos As IUndoPack)
        Dim mg = onLine.Microgrid
        ' Captured up front so both halves follow the same naming rule. The first half is renamed
        ' before the second half is named.
        Dim defName = onLine.HasDefaultName
        ' Captured before SecondNode is reassigned below. The new second half needs this node as
        ' its own second node, and after that reassignment the original line no longer points to
        ' it.
        Dim lineEndNode = onLine.SecondNode

        '   Break up the line into two new lines:
        '   (1) The first of this is the line that existed and half its length.
        '   (2). The second of this is the second half of the line that the new
        '       asset is the source of.
        '   ----------------------------------------------------------------------
        Dim len = onLine.Length / 2.0
        onLine.Length(undos) = len
        onLine.SecondNode(undos) = asset

        '   Now create a new line that links from the asset with the other half of
        '   the line properties and the current second node.
        '   -------------------------------------------------------------------------
        If defName Then
            onLine.ResetToDefaultName(undos)
        Else
            onLine.StringID(undos) = GenerateTempName(onLine.StringID & " A", 1, mg.Lines, True, False)
        End If

        ' These initial values are set without undo entries. The new line is registered with undo
        ' only when it is added to the microgrid at the end.
        Dim newLine = New Line(mg) With {.Length = len, .BaselineSpecification = onLine.BaselineSpecification}
        newLine.FirstNode(undos) = asset
        newLine.SecondNode(undos) = lineEndNode
        ' The new half also carries the original's specifications, in addition to the baseline
        ' specification set above.
        Common.Collections.UtilFuncs.CopyTo(onLine.Specifications, newLine.Specifications)
        If defName Then
            newLine.ResetToDefaultName(undos)
        Else
            newLine.StringID(undos) = GenerateTempName(onLine.StringID & " B", 1, mg.Lines, True, False)
        End If
        ' Added last, so the line already has its nodes, specifications and name when it joins the
        ' microgrid's line collection.
        mg.Lines.Add(newLine, undos)
    End Sub

#End Region

End Module
