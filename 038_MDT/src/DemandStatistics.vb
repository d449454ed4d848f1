' Holds per-tier demand results for a simulation: five dictionaries keyed by tier ID store
' MinMaxMeanMoment values for demand served, demand not served, post-startup served, post-startup
' not served and outage-only not served, and a separate list holds drop records keyed by a numeric
' bin value. The Set...Statistics methods all go through AssignStatValues, which registers the
' tier in the tier set and stores the entry in one dictionary. The readers are per-tier lookups,
' cross-tier totals, the two availability ratios, the text/HTML report pair and the property-tree
' loader. CopyFrom, the serialization pair and ConvertAllResultUnits each walk the same five
' dictionaries, so a new dictionary would need handling in each of them.
Imports System.Runtime.Serialization
Imports System.Text
Imports Common
Imports Common.Units.Managed
Imports Common.Util

Public Class DemandStatistics
  Inherits Statistics : Implements IDemandStatistics
#Region "Static Vars"

  ''' <summary>
  ''' A single shared instance built by the parameterless constructor, so its dictionaries, tier set
  ''' and drop list start empty.
  ''' </summary>
  Public Shared ReadOnly EMPTY As DemandStatistics = New DemandStatistics()

#End Region ' Static Vars

#Region "Data"

  ''' <summary>Set of all tiers considered in the statistics collected on the solution</summary>
  Private _tiers As HashSet(Of String)

  ''' <summary>
  ''' Demand served per tier ID, written by SetTotalDemandServedStatistics; its entry count alone
  ''' decides HasDemandResults, and the report only lists tiers present here and in _totalDNS.
  ''' </summary>
  Private _totalDS As Dictionary(Of String, MinMaxMeanMoment)
  ''' <summary>
  ''' Demand not served per tier ID; its Sum feeds TotalWaterAvailability and its Count is the
  ''' numerator of the share of outages with demand loss.
  ''' </summary>
  Private _totalDNS As Dictionary(Of String, MinMaxMeanMoment)
  ''' <summary>
  ''' Post-startup demand served per tier ID, paired with _postStartupDNS in
  ''' PostStartupWaterAvailability.
  ''' </summary>
  Private _postStartupDS As Dictionary(Of String, MinMaxMeanMoment)
  ''' <summary>
  ''' Post-startup demand not served per tier ID; its Count gives the share of outages with
  ''' post-startup demand loss in the property tree.
  ''' </summary>
  Private _postStartupDNS As Dictionary(Of String, MinMaxMeanMoment)
  ''' <summary>
  ''' Outage-only demand not served per tier ID; it is read by its own lookup and total and is kept
  ''' by copy, serialization and unit conversion, but neither the report nor the property tree reads
  ''' it.
  ''' </summary>
  Private _outOnlyDNS As Dictionary(Of String, MinMaxMeanMoment)
  ''' <summary>
  ''' The field is ReadOnly, so the list object set by a constructor is never replaced; its contents
  ''' grow through AddDropDataRecord or deserialization, in call order and with no merging of equal
  ''' bins.
  ''' </summary>
  Private ReadOnly _dropData As List(Of Pair(Of Double, MinMaxMeanStat))

  ''' <summary>Collection entities representing the configured tiers in the model for which results were computed</summary>
  Public ReadOnly Property DemandTiers As IEnumerable(Of String) Implements IDemandStatistics.DemandTiers
    Get
      ' Returns the set itself, so loops over it follow HashSet enumeration order rather than the
      ' order the tiers were set.
      Return _tiers
    End Get
  End Property
  ''' <summary>
  ''' The same list that GetDropData returns, typed as List so callers can change it directly.
  ''' </summary>
  Public ReadOnly Property AllDropData As List(Of Pair(Of Double, MinMaxMeanStat))
    Get
      Return _dropData
    End Get
  End Property

  ''' <summary>All results related to the amount of demand faced and resultingly either satisfied for each tier type during simulation</summary>
  Public ReadOnly Property AllDemandServed As IDictionary(Of String, MinMaxMeanMoment)
    Get
      ' The live dictionary is returned, so an entry added through it skips AssignStatValues and
      ' its tier will not appear in DemandTiers.
      Return _totalDS
    End Get
  End Property

  ''' <summary>All results related to the amount of demand not satisfied for each tier during simulation</summary>
  Public ReadOnly Property AllDemandNotServed As IDictionary(Of String, MinMaxMeanMoment)
    Get
      Return _totalDNS
    End Get
  End Property

  ''' <summary>All results related to the amount of demand served (based on a startup constraint) for each tier during simulation</summary>
  Public ReadOnly Property AllPostStartupDemandServed As IDictionary(Of String, MinMaxMeanMoment)
    Get
      Return _postStartupDS
    End Get
  End Property

  ''' <summary>Results related to the amount of demand not satisfied (based on a startup constraint) for each tier during simulation</summary>
  Public ReadOnly Property AllPostStartupDemandNotServed As IDictionary(Of String, MinMaxMeanMoment)
    Get
      Return _postStartupDNS
    End Get
  End Property

  ''' <summary>Results related to the amount of demand not satisfied (considering only outage time with no exclusion of startup time) for each tier during simulation</summary>
  Public ReadOnly Property AllOutageOnlyDemandNotServed As IDictionary(Of String, MinMaxMeanMoment)
    Get
      Return _outOnlyDNS
    End Get
  End Property

  ' Interface method approach for adding these
  Public Sub AddDropDataRecord(ByVal binVal As Double, ByVal min As Double,
                               ByVal max As Double, ByVal sum As Double,
                               ByVal count As ULong) Implements IDemandStatistics.AddDropDataRecord
    ' Each call appends a record; two calls with the same binVal leave two records, and both are
    ' listed in the property tree.
    _dropData.Add(MakePair(binVal, New MinMaxMeanStat(min, max, sum, count)))
  End Sub

  ''' <summary>
  ''' Each setter replaces any earlier entry for the tier through the dictionary indexer, so the
  ''' last call wins; calling it for a new tier also adds that tier to DemandTiers.
  ''' </summary>
  Public Sub SetTotalDemandServedStatistics(ByVal tier As String, ByVal min As Double, ByVal max As Double,
                                            ByVal sum As Double, ByVal count As ULong,
                                            ByVal variance As Double) Implements IDemandStatistics.SetTotalDemandServedStatistics
    AssignStatValues(_totalDS, tier, min, max, sum, count, variance)
  End Sub

  Public Sub SetTotalDemandNotServedStatistics(ByVal tier As String, ByVal min As Double, ByVal max As Double,
                                               ByVal sum As Double, ByVal count As ULong,
                                               ByVal variance As Double) Implements IDemandStatistics.SetTotalDemandNotServedStatistics
    AssignStatValues(_totalDNS, tier, min, max, sum, count, variance)
  End Sub

  Public Sub SetPostStartupDemandServedStatistics(ByVal tier As String, ByVal min As Double, ByVal max As Double,
                                                  ByVal sum As Double, ByVal count As ULong,
                                                  ByVal variance As Double) Implements IDemandStatistics.SetPostStartupDemandServedStatistics
    AssignStatValues(_postStartupDS, tier, min, max, sum, count, variance)
  End Sub

  Public Sub SetPostStartupDemandNotServedStatistics(ByVal tier As String, ByVal min As Double, ByVal max As Double,
                                                     ByVal sum As Double, ByVal count As ULong,
                                                     ByVal variance As Double) Implements IDemandStatistics.SetPostStartupDemandNotServedStatistics
    AssignStatValues(_postStartupDNS, tier, min, max, sum, count, variance)
  End Sub

  Public Sub SetOutagesOnlyDemandNotServedStatistics(ByVal tier As String, ByVal min As Double, ByVal max As Double,
                                                     ByVal sum As Double, ByVal count As ULong,
                                                     ByVal variance As Double) Implements IDemandStatistics.SetOutagesOnlyDemandNotServedStatistics
    AssignStatValues(_outOnlyDNS, tier, min, max, sum, count, variance)
  End Sub

#End Region ' Data

#Region "Methods"

  ''' <summary>Returns all result data related to a specific tier</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property TotalDemandServed(ByVal tier As String) As MinMaxMeanMoment Implements IDemandStatistics.TotalDemandServed
    Get
      ' The Dictionary indexer throws KeyNotFoundException when the tier has no entry; the report
      ' guards with TryGetValue, but the property-tree loader and the availability ratios use this
      ' lookup directly.
      Return _totalDS(tier)
    End Get
  End Property

  ''' <summary>
  ''' JsonIgnore leaves this out of System.Text.Json output; the list still appears there through
  ''' AllDropData, which has no such attribute.
  ''' </summary>
  <System.Text.Json.Serialization.JsonIgnore>
  Public ReadOnly Property GetDropData As IEnumerable(Of Pair(Of Double, MinMaxMeanStat)) Implements IDemandStatistics.GetDropData
    Get
      Return _dropData
    End Get
  End Property

  ''' <summary>Convenience property for determining if this statistics instance collected any drop data</summary>
  <System.Text.Json.Serialization.JsonIgnore>
  Public ReadOnly Property HasDropData As Boolean Implements IDemandStatistics.HasDropData
    Get
      ' The count check returns early for an empty list; otherwise the loop looks for any record
      ' with at least one sample.
      Dim enumeratedDropData As IEnumerable(Of Pair(Of Double, MinMaxMeanStat)) = GetDropData
      If (enumeratedDropData.Count = 0) Then Return False ' easy path

      For Each dropData As Pair(Of Double, MinMaxMeanStat) In enumeratedDropData
        ' Records whose count is zero don't count as data: counts of 0, 0 and 3 return True at the
        ' third record, while a list holding only zero-count records returns False.
        If dropData.Second.Count > 0 Then Return True
      Next

      Return False
    End Get
  End Property

  ''' <summary>
  ''' Sums Sum over every tier, and a Nothing value adds 0: tiers with sums 10.5 and 4 give 14.5,
  ''' and an empty dictionary gives 0. The other four parameterless totals below follow the same
  ''' pattern, and none of them belongs to IDemandStatistics.
  ''' </summary>
  Public ReadOnly Property TotalDemandServed() As Double
    Get
      Return _totalDS.Sum(Function(x) If(x.Value Is Nothing, 0, x.Value.Sum))
    End Get
  End Property

  ''' <summary>Returns all result data related to a specific tier</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property TotalDemandNotServed(ByVal tier As String) As MinMaxMeanMoment Implements IDemandStatistics.TotalDemandNotServed
    Get
      Return _totalDNS(tier)
    End Get
  End Property

  Public ReadOnly Property TotalDemandNotServed() As Double
    Get
      Return _totalDNS.Sum(Function(x) If(x.Value Is Nothing, 0, x.Value.Sum))
    End Get
  End Property

  ''' <summary>Returns all result data related to a specific tier</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property PostStartupDemandServed(ByVal tier As String) As MinMaxMeanMoment Implements IDemandStatistics.PostStartupDemandServed
    Get
      Return _postStartupDS(tier)
    End Get
  End Property

  Public ReadOnly Property PostStartupDemandServed() As Double
    Get
      Return _postStartupDS.Sum(Function(x) If(x.Value Is Nothing, 0, x.Value.Sum))
    End Get
  End Property

  ''' <summary>Returns all result data related to a specific tier</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property PostStartupDemandNotServed(ByVal tier As String) As MinMaxMeanMoment Implements IDemandStatistics.PostStartupDemandNotServed
    Get
      Return _postStartupDNS(tier)
    End Get
  End Property

  Public ReadOnly Property PostStartupDemandNotServed() As Double
    Get
      Return _postStartupDNS.Sum(Function(x) If(x.Value Is Nothing, 0, x.Value.Sum))
    End Get
  End Property

  ''' <summary>Returns all result data related to a specific tier</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property OutagesOnlyDemandNotServed(ByVal tier As String) As MinMaxMeanMoment Implements IDemandStatistics.OutagesOnlyDemandNotServed
    Get
      Return _outOnlyDNS(tier)
    End Get
  End Property

  Public ReadOnly Property OutagesOnlyDemandNotServed() As Double
    Get
      Return _outOnlyDNS.Sum(Function(x) If(x.Value Is Nothing, 0, x.Value.Sum))
    End Get
  End Property

#End Region ' Methods

#Region "Computed Property Implementation"

  ''' <summary>Portion of time that water was available for a specific tier to satisfy its demands</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property TotalWaterAvailability(ByVal tier As String) As Double Implements IDemandStatistics.TotalWaterAvailability
    Get
      ' Both lookups throw if the tier is missing from either total dictionary.
      Dim totalDS As Double = _totalDS(tier).Sum
      Dim totalDNS As Double = _totalDNS(tier).Sum
      ' The ratio is served over served plus not served, so 90 served and 10 not served give 0.9.
      ' When both are 0 the tier had no demand, and 1.0 is returned instead of the NaN that 0/0
      ' would produce.
      If ((totalDS + totalDNS) <> 0) Then
        Return (totalDS / (totalDS + totalDNS))
      Else
        Return 1.0
      End If
    End Get
  End Property

  ''' <summary>Portion of time that water was available for a specific tier to satisfy its demands, excluding outage start up time...</summary>
  ''' <param name="tier">String unique ID of a tier configuration</param>
  Public ReadOnly Property PostStartupWaterAvailability(ByVal tier As String) As Double Implements IDemandStatistics.PostStartupWaterAvailability
    Get
      ' Same ratio built from the post-startup pair: 45 served and 5 not served give 0.9, and no
      ' demand at all gives 1.0.
      Dim PSDS As Double = _postStartupDS(tier).Sum
      Dim PSDNS As Double = _postStartupDNS(tier).Sum
      If ((PSDS + PSDNS) <> 0) Then
        Return PSDS / (PSDS + PSDNS)
      Else
        Return 1.0
      End If
    End Get
  End Property

#End Region ' Computed Property Implementation

#Region "Overrides - Report Generation"

  ''' <summary>Returns an output displayable string containing the statistics generated from the simulation</summary>
  ''' <param name="unitSys">Units will be converted during report according to this sytem</param>
  ''' <param name="inHTML">Flag indicating if result should be formatted as HTML content</param>
  ''' <returns>Output displayable string containing the statistics generated from the simulation</returns>
  Public ReadOnly Overridable Property DemandReport(Optional ByVal unitSys As Common.Units.Managed.System = Nothing,
                                                    Optional ByVal inHTML As Boolean = True) As String Implements IDemandStatistics.DemandReport
    Get
      ' This overload writes only the bold header and, in HTML mode, a horizontal rule; unitSys is
      ' not read here. With inHTML True the result is "<html>", the bolded header, a newline,
      ' "<hr>" and "</html>".
      Dim NL As String = HTML.Newline(inHTML)
      Dim sbBlock As StringBuilder = New StringBuilder(256)

      If inHTML Then sbBlock.Append("<html>")

      sbBlock.Append(HTML.Bold(GetHeaderText(), inHTML)).Append(NL)
      If inHTML Then sbBlock.Append("<hr>")

      If inHTML Then sbBlock.Append("</html>")

      Return sbBlock.ToString()
    End Get
  End Property

  ''' <summary>Returns an output displayable string containing the statistics generated from the simulation</summary>
  ''' <param name="realSite">Realization providing contextual output if applicable</param>
  ''' <param name="unitSys">Units will be converted during report according to this sytem</param>
  ''' <param name="inHTML">Flag indicating if result should be formatted as HTML content</param>
  ''' <returns>Output displayable string containing the statistics generated from the simulation</returns>
  Public ReadOnly Overridable Property DemandReport(ByVal realSite As SiteRealization,
                                                    Optional ByVal unitSys As Common.Units.Managed.System = Nothing,
                                                    Optional ByVal inHTML As Boolean = True) As String Implements IDemandStatistics.DemandReport
    Get
      ' Builds on the first overload and swaps its plain header for the site-aware one with
      ' Replace, which relies on the exact GetHeaderText() string appearing in that output.
      Dim NL As String = HTML.Newline(inHTML)
      Dim TAB As String = HTML.Tab(inHTML)

      Dim reportText As String = DemandReport(unitSys, inHTML)
      reportText = reportText.Replace(GetHeaderText(), GetHeaderText(realSite))
      Dim sbBlock As StringBuilder = New StringBuilder(reportText)

      ' The per-tier section gets its own html wrapper, appended after the header block's closing
      ' tag.
      If inHTML Then sbBlock.Append("<html>")

      Dim puStats As PowerUtilityStatistics = realSite.PowerUtilityStatistics
      Dim totalOutDurRaw As Double = puStats.OutageDuration.Sum
      ' The number of outage-duration samples serves as the denominator for the per-tier share of
      ' outages with loss.
      Dim numOuts As ULong = puStats.OutageDuration.Count
      Dim meanOutDurRaw As Double = puStats.OutageDuration.Mean

      ' Only the unit label comes from unitSys; the values below are printed as stored, so they
      ' match this label only after ConvertAllResultUnits has moved them into the same system.
      Dim volUnitStr As String = unitSys.UnitOf(DimensionManager.Volume).ToUnitString(inHTML)
      Dim volUnitPortion As String = " " & HTML.Bold(volUnitStr, inHTML)

      ' Tiers without an entry in both _totalDS and _totalDNS are skipped silently rather than
      ' reported as empty.
      For Each tierID As String In _tiers
        Dim tDS As MinMaxMeanMoment = Nothing
        Dim tDNS As MinMaxMeanMoment = Nothing
        If (_totalDS.TryGetValue(tierID, tDS) AndAlso
            _totalDNS.TryGetValue(tierID, tDNS)) Then
          ' When FindTier returns Nothing, the heading falls back to the raw tier ID instead of
          ' the tier's StringID and priority.
          Dim dt As LoadTier = Driver.INSTANCE.FindTier(tierID)
          If dt Is Nothing Then
            sbBlock.Append(HTML.Bold(("Tier with ID = " & tierID), inHTML)).Append(NL)
          Else
            sbBlock.Append(HTML.Bold((dt.StringID & " (Priority=" & dt.Priority & ")"), inHTML)).Append(NL)
          End If

          ' The not-served sample count is divided by the outage count, so 3 samples over 12
          ' outages give 0.25, shown as "25%". With no outages the share is 0, which avoids a
          ' division by zero.
          Dim partOccWithExp As Double = If((numOuts = 0), 0, CDbl(tDNS.Count) / numOuts)
          Dim totalDS As Double = tDS.Sum
          Dim totalDNS As Double = tDNS.Sum
          Dim totalWA As Double = TotalWaterAvailability(tierID)
          Dim PSWA As Double = PostStartupWaterAvailability(tierID)

          sbBlock.Append(NL)
          sbBlock.Append(TAB).Append(HTML.Bold(HTML.Underline("Overall:", inHTML), inHTML)).Append(NL)
          ' The "%" format multiplies by 100 and keeps up to four decimals, so 0.987654 prints as
          ' "98.7654%"; the next line keeps two, so 0.25 prints as "25%".
          sbBlock.Append(TAB).Append(TAB).Append(HTML.Bold(totalWA.ToString("0.####%"), inHTML)).Append(" Water Availability").Append(NL)
          sbBlock.Append(TAB).Append(TAB).Append(HTML.Bold(partOccWithExp.ToString("0.##%"), inHTML)).Append(" of DBT Occurrences Suffered Some Water Service Loss").Append(NL)
          ' The value is rounded to two places before formatting, so 1234.567 prints as "1234.57"
          ' and 12.5 as "12.5", because "#" drops trailing zeros.
          sbBlock.Append(TAB).Append(TAB).Append(HTML.Bold(Math.Round(totalDS, 2).ToString("0.##"), inHTML)).Append(volUnitPortion).Append(" Total Water Served").Append(NL)
          sbBlock.Append(TAB).Append(TAB).Append(HTML.Bold(Math.Round(totalDNS, 2).ToString("0.##"), inHTML)).Append(volUnitPortion).Append(" Total Water Not Served").Append(NL)

          ' No PSWA or longest PSO/PSC here -- plenty of room if needed in the future

          sbBlock.Append(NL)
        End If
      Next

      If inHTML Then sbBlock.Append("</html>")

      Return sbBlock.ToString()
    End Get
  End Property

#End Region ' Overrides - Report Generation

#Region "Overrides - Basic Implementation"

  ''' <summary>
  ''' For each tier with at least one served or not-served sample, adds a tier node with "Overall"
  ''' and "Post-Startup" groups of availability, loss share and sum/min/max/mean/deviation/variance
  ''' figures. It then adds a drop-statistics node when any drop record has samples. Each listed
  ''' tier needs entries in all four of the total and post-startup dictionaries, since they are read
  ''' through throwing indexers.
  ''' </summary>
  Public Overridable Sub LoadDemandServicePropertyEntries(ByVal puStats As UnreliableStatistics,
                                                          ByVal pe As PropertyEntry) Implements IDemandStatistics.LoadDemandServicePropertyEntries

    ' Outage count from the supplied statistics, the shared denominator for both loss shares
    ' below.
    Dim numOuts As ULong = puStats.OutageDuration.Count
    Dim totalTime As Double = (puStats.OperationalDuration.Sum + puStats.OutageDuration.Sum) / 8760.0

    For Each tier As String In Me.DemandTiers
      Dim count As ULong = Me.TotalDemandServed(tier).Count

      ' The not-served lookup runs only when the served count is zero; a tier with samples in
      ' neither is left out of the tree.
      If (count <> 0) OrElse Me.TotalDemandNotServed(tier).Count <> 0 Then
        Dim dt As LoadTier = Driver.INSTANCE.FindTier(tier)
        Dim dtPE As PropertyEntry = pe.AddSubProperty(tier,
                                                      Nothing,
                                                      "Demand Service")

        Dim overallPE As PropertyEntry = dtPE.AddSubProperty("Overall")
        Dim postStartupPE As PropertyEntry = dtPE.AddSubProperty("Post-Startup")

        Dim tDS As MinMaxMeanMoment = Me.TotalDemandServed(tier)
        Dim tDNS As MinMaxMeanMoment = Me.TotalDemandNotServed(tier)
        Dim PSDS As MinMaxMeanMoment = Me.PostStartupDemandServed(tier)
        Dim PSDNS As MinMaxMeanMoment = Me.PostStartupDemandNotServed(tier)

        ' Water availability
        overallPE.AddSubProperty("Water Availability", Me.TotalWaterAvailability(tier), Nothing, Nothing, PropertyEntry.PCT6_STYLE)
        postStartupPE.AddSubProperty("Water Availability", Me.PostStartupWaterAvailability(tier), Nothing, Nothing, PropertyEntry.PCT6_STYLE)

        ' Same share as in the text report: not-served sample count over outage count, and 0 when
        ' there were no outages.
        Dim partOccWithDemLoss As Double = If((numOuts = 0), 0, CDbl(tDNS.Count) / numOuts)
        overallPE.AddSubProperty(UtilFuncs.DBTOrDeployment(True) & " Occurrences w/ Demand Loss", partOccWithDemLoss, Nothing, Nothing, PropertyEntry.PCT2_STYLE)

        ' Uses the post-startup not-served count over the same outage count, so 2 post-startup
        ' samples over 8 outages give 0.25.
        Dim partPSOccWithDemLoss As Double = If((numOuts = 0), 0, CDbl(PSDNS.Count) / numOuts)
        postStartupPE.AddSubProperty(UtilFuncs.DBTOrDeployment(True) & " Occurrences with Post-Startup Demand Loss", partPSOccWithDemLoss, Nothing, Nothing, PropertyEntry.PCT2_STYLE)

        '' Total Demand Served
        Dim totServPE As PropertyEntry = overallPE.AddSubProperty("Demand Served")
        ' Totals use ENERGY_STYLE, the per-sample figures use ENERGY_PER_OUTAGE_STYLE and variance
        ' uses ENERGY_VAR_PER_OUTAGE_STYLE; the three groups below repeat this layout.
        totServPE.AddSubProperty("Total", tDS.Sum, Nothing, Nothing, PropertyEntry.ENERGY_STYLE)
        totServPE.AddSubProperty("Min", tDS.Min, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totServPE.AddSubProperty("Max", tDS.Max, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totServPE.AddSubProperty("Average", tDS.Mean, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totServPE.AddSubProperty("Standard Deviation", tDS.StandardDeviation, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totServPE.AddSubProperty("Variance", tDS.Variance, Nothing, Nothing, PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

        '' Total Demand Not Served
        Dim totNotServPE As PropertyEntry = overallPE.AddSubProperty("Demand Not Served")
        totNotServPE.AddSubProperty("Total", tDNS.Sum, Nothing, Nothing, PropertyEntry.ENERGY_STYLE)
        totNotServPE.AddSubProperty("Min", tDNS.Min, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totNotServPE.AddSubProperty("Max", tDNS.Max, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totNotServPE.AddSubProperty("Average", tDNS.Mean, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totNotServPE.AddSubProperty("Standard Deviation", tDNS.StandardDeviation, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        totNotServPE.AddSubProperty("Variance", tDNS.Variance, Nothing, Nothing, PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

        '' Post-Startup Demand Served
        Dim PSDMServPE As PropertyEntry = postStartupPE.AddSubProperty("Post-Startup Demand Served")
        PSDMServPE.AddSubProperty("Total", PSDS.Sum, Nothing, Nothing, PropertyEntry.ENERGY_STYLE)
        PSDMServPE.AddSubProperty("Min", PSDS.Min, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMServPE.AddSubProperty("Max", PSDS.Max, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMServPE.AddSubProperty("Average", PSDS.Mean, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMServPE.AddSubProperty("Standard Deviation", PSDS.StandardDeviation, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMServPE.AddSubProperty("Variance", PSDS.Variance, Nothing, Nothing, PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

        '' Post-Startup Demand Not Served
        Dim PSDMNotServPE As PropertyEntry = postStartupPE.AddSubProperty("Post-Startup Demand Not Served")
        PSDMNotServPE.AddSubProperty("Total", PSDNS.Sum, Nothing, Nothing, PropertyEntry.ENERGY_STYLE)
        PSDMNotServPE.AddSubProperty("Min", PSDNS.Min, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMNotServPE.AddSubProperty("Max", PSDNS.Max, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMNotServPE.AddSubProperty("Average", PSDNS.Mean, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMNotServPE.AddSubProperty("Standard Deviation", PSDNS.StandardDeviation, Nothing, Nothing, PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
        PSDMNotServPE.AddSubProperty("Variance", PSDNS.Variance, Nothing, Nothing, PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

      End If
    Next

    '-------------------------------------------------------------------------------------------------------------
    '-- Drop Token Data
    If (Me.HasDropData) Then
      ' Once any record has samples, every record is listed in list order, including those with
      ' zero count.
      Dim dropStatsPE As PropertyEntry = pe.AddSubProperty("Drop Statistics", Nothing, "Demand Service")

      For Each dataPair As Pair(Of Double, MinMaxMeanStat) In Me.GetDropData
        ' Each node is labelled by passing the bin value to HrsToMonthOfYear, and its text gives
        ' that record's sample count.
        Dim timeBinIndPE As PropertyEntry = dropStatsPE.AddSubProperty(UtilFuncs.HrsToMonthOfYear(dataPair.First),
                                                                       dataPair.Second.Count & " Drops Total")

        ' Min, average and max use HOURS_STYLE, so these stat values are shown as hours.
        timeBinIndPE.AddSubProperty("Min", dataPair.Second.Min, Nothing, Nothing, PropertyEntry.HOURS_STYLE)
        timeBinIndPE.AddSubProperty("Average", dataPair.Second.Mean, Nothing, Nothing, PropertyEntry.HOURS_STYLE)
        timeBinIndPE.AddSubProperty("Max", dataPair.Second.Max, Nothing, Nothing, PropertyEntry.HOURS_STYLE)
      Next
    End If
  End Sub

  ''' <summary>
  ''' The base text comes first, followed by two newlines only when it is non-empty, and in HTML
  ''' mode it is wrapped in its own html tags before the demand report is appended. With an empty
  ''' base and inHTML True the result starts with "&lt;html&gt;&lt;/html&gt;".
  ''' </summary>
  Public Overrides Function ToString(Optional ByVal unitSys As Common.Units.Managed.System = Nothing,
                                     Optional ByVal inHTML As Boolean = True) As String

    Dim outStr As String = MyBase.ToString(unitSys, inHTML)

    Dim NL As String = HTML.Newline(inHTML)

    If Not String.IsNullOrEmpty(outStr) Then outStr &= NL & NL
    If inHTML Then outStr = "<html>" & outStr & "</html>"

    Return outStr & Me.DemandReport(unitSys, inHTML)
  End Function

  ''' <summary>
  ''' Same assembly as the overload above, but both the base text and the demand report get the
  ''' site, so the header also carries the total outage time.
  ''' </summary>
  Public Overrides Function ToString(realSite As SiteRealization,
                                     Optional unitSys As Common.Units.Managed.System = Nothing,
                                     Optional inHTML As Boolean = True) As String

    Dim outStr As String = MyBase.ToString(realSite, unitSys, inHTML)

    Dim NL As String = HTML.Newline(inHTML)

    If Not String.IsNullOrEmpty(outStr) Then outStr &= NL & NL
    If inHTML Then outStr = "<html>" & outStr & "</html>"

    Return outStr & Me.DemandReport(realSite, unitSys, inHTML)
  End Function

#End Region ' Overrides - Basic Implementation

#Region "Methods - Copy Support"

  ''' <summary>
  ''' All five dictionaries are filled from the source's per-tier lookups. Each stored value is a
  ''' new MinMaxMeanMoment built from the source value, so the two instances hold separate stat
  ''' objects.
  ''' </summary>
  Public Sub CopyFrom(fromStats As IDemandStatistics) Implements IDemandStatistics.CopyFrom
    Dim tierIDs As IEnumerable(Of String) = fromStats.DemandTiers
    ' The five dictionaries and the tier set are rebuilt, so earlier results in them are dropped.
    ' _dropData keeps its current contents.
    Me._tiers = New HashSet(Of String)(tierIDs)
    ' Capacity is set to the source tier count; calling Count enumerates tierIDs once more.
    Me._totalDS = New Dictionary(Of String, MinMaxMeanMoment)(tierIDs.Count)
    Me._totalDNS = New Dictionary(Of String, MinMaxMeanMoment)(tierIDs.Count)
    Me._postStartupDS = New Dictionary(Of String, MinMaxMeanMoment)(tierIDs.Count)
    Me._postStartupDNS = New Dictionary(Of String, MinMaxMeanMoment)(tierIDs.Count)
    Me._outOnlyDNS = New Dictionary(Of String, MinMaxMeanMoment)(tierIDs.Count)

    ' CopyData uses Add, so a tier ID that appears twice in the source enumeration throws
    ' ArgumentException on its second pass.
    For Each tierID As String In tierIDs
      CopyData(fromStats.TotalDemandServed(tierID), tierID, Me._totalDS)
      CopyData(fromStats.TotalDemandNotServed(tierID), tierID, Me._totalDNS)
      CopyData(fromStats.PostStartupDemandServed(tierID), tierID, Me._postStartupDS)
      CopyData(fromStats.PostStartupDemandNotServed(tierID), tierID, Me._postStartupDNS)
      CopyData(fromStats.OutagesOnlyDemandNotServed(tierID), tierID, Me._outOnlyDNS)
    Next
  End Sub

  ''' <summary>
  ''' A Nothing value leaves no key for that tier in the target dictionary.
  ''' </summary>
  Private Shared Sub CopyData(ByVal val As MinMaxMeanMoment, ByVal tier As String,
                              ByVal intoCol As IDictionary(Of String, MinMaxMeanMoment))
    If (val IsNot Nothing) Then intoCol.Add(tier, New MinMaxMeanMoment(val))
  End Sub

#End Region  'Methods - Copy Support

#Region "Overrides - Serialization"

  ''' <summary>
  ''' The key names written here must match those read by the deserialization constructor, or those
  ''' dictionaries come back empty.
  ''' </summary>
  Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.GetObjectData(info, context)

    info.AddValue("_totalDS", Me._totalDS)
    info.AddValue("_totalDNS", Me._totalDNS)
    info.AddValue("_postStartupDS", Me._postStartupDS)
    info.AddValue("_postStartupDNS", Me._postStartupDNS)
    info.AddValue("_outOnlyDNS", Me._outOnlyDNS)
    info.AddValue("_dropData", Me._dropData)
  End Sub

  Public Overrides Sub ConvertAllResultUnits(ByVal fromSys As Common.Units.Managed.System,
                                             ByVal toSys As Common.Units.Managed.System)
    ' The test compares references, so two distinct System objects describing the same units still
    ' go through conversion.
    If fromSys Is toSys Then Return ' NOP

    MyBase.ConvertAllResultUnits(fromSys, toSys)

    ' All five dictionaries convert with the Demand unit pair; _dropData is not converted here.
    Dim fromVolUnit As Common.Units.Managed.Unit = fromSys.UnitOf(Driver.Units.Demand)
    Dim toVolUnit As Common.Units.Managed.Unit = toSys.UnitOf(Driver.Units.Demand)

    '-------------------------------------------------------------------------------------
    '-- Water Supply
    For Each kvp As KeyValuePair(Of String, MinMaxMeanMoment) In Me._totalDS
      ' ConvertAllUnits is called on each value without a Nothing check; AssignStatValues and
      ' CopyData never store Nothing.
      kvp.Value.ConvertAllUnits(fromVolUnit, toVolUnit)
    Next
    For Each kvp As KeyValuePair(Of String, MinMaxMeanMoment) In Me._totalDNS
      kvp.Value.ConvertAllUnits(fromVolUnit, toVolUnit)
    Next
    For Each kvp As KeyValuePair(Of String, MinMaxMeanMoment) In Me._postStartupDS
      kvp.Value.ConvertAllUnits(fromVolUnit, toVolUnit)
    Next
    For Each kvp As KeyValuePair(Of String, MinMaxMeanMoment) In Me._postStartupDNS
      kvp.Value.ConvertAllUnits(fromVolUnit, toVolUnit)
    Next
    For Each kvp As KeyValuePair(Of String, MinMaxMeanMoment) In Me._outOnlyDNS
      kvp.Value.ConvertAllUnits(fromVolUnit, toVolUnit)
    Next
    '-------------------------------------------------------------------------------------
  End Sub

  <System.Text.Json.Serialization.JsonIgnore>
  Public ReadOnly Property HasDemandResults As Boolean
    Get
      ' Only _totalDS is checked, so results present only in the other dictionaries still give
      ' False.
      Return (_totalDS.Count > 0)
    End Get
  End Property

#End Region ' Overrides - Serialization

#Region "Supporting Methods"

  ''' <summary>
  ''' Without a site it returns the plain header, which DemandReport's site overload searches for
  ''' and replaces. With a site it appends the total outage time, rounded to 3 places and then
  ''' formatted with grouping and up to two decimals: 1234.5678 becomes 1234.568 and prints as
  ''' "1,234.57". PluralizeIf picks the unit word's form from that value.
  ''' </summary>
  Private Shared Function GetHeaderText(Optional ByVal realSite As SiteRealization = Nothing) As String
    Dim headerText As String = "Water Service Statistics:"

    If (realSite Is Nothing) Then Return headerText

    Dim dbtTotRaw As Double = Math.Round(realSite.PowerUtilityStatistics.OutageDuration.Sum, 3)
    Dim dbtTotUnit As String = Driver.Units.Hour.ToUnitString()

    Return headerText & " (Total DBT Time " & dbtTotRaw.ToString("#,###.##") &
           " " & Common.Util.UtilFuncs.PluralizeIf(dbtTotUnit, dbtTotRaw) & ")"
  End Function

  Private Sub AssignStatValues(ByVal statList As Dictionary(Of String, MinMaxMeanMoment), ByVal tier As String,
                               ByVal min As Double, ByVal max As Double,
                               ByVal sum As Double, ByVal count As ULong,
                               ByVal variance As Double)
    ' The tier is registered once, however many setters name it, so DemandTiers holds each tier
    ' once.
    If (Not _tiers.Contains(tier)) Then _tiers.Add(tier)
    ' Indexer assignment replaces any earlier value: setting tier "A" twice keeps only the second
    ' statistics.
    statList(tier) = New MinMaxMeanMoment(min, max, sum, count, variance)
  End Sub

#End Region ' Supporting Methods

#Region "Constructor(s)"

  ''' <summary>
  ''' The capacities 4 and 12 are only initial sizes; the collections grow as needed.
  ''' </summary>
  Public Sub New()
    Me._totalDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._totalDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._outOnlyDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._tiers = New HashSet(Of String)(4)
    Me._dropData = New List(Of Pair(Of Double, MinMaxMeanStat))(12)
  End Sub

  ''' <summary>
  ''' CopyFrom replaces the five dictionaries and the tier set built here, so only the _dropData
  ''' allocation survives, and it stays empty.
  ''' </summary>
  Public Sub New(ByVal copy As IDemandStatistics)
    MyBase.New(copy)
    Me._totalDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._totalDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._outOnlyDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._tiers = New HashSet(Of String)(4)
    Me._dropData = New List(Of Pair(Of Double, MinMaxMeanStat))(12)
    CopyFrom(copy)
  End Sub

  ''' <summary>
  ''' The dictionaries and drop list are created empty and then filled from the entries that
  ''' GetObjectData wrote under the same names.
  ''' </summary>
  Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    Me._totalDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._totalDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._postStartupDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._outOnlyDNS = New Dictionary(Of String, MinMaxMeanMoment)(4)
    Me._tiers = New HashSet(Of String)(4)
    Me._dropData = New List(Of Pair(Of Double, MinMaxMeanStat))(12)

    '-- Major statistics for demand served
    ExtractMinMaxMeanMomentDictionary(Me._totalDS, "_totalDS", info)
    ExtractMinMaxMeanMomentDictionary(Me._totalDNS, "_totalDNS", info)
    ExtractMinMaxMeanMomentDictionary(Me._postStartupDS, "_postStartupDS", info)
    ExtractMinMaxMeanMomentDictionary(Me._postStartupDNS, "_postStartupDNS", info)
    ExtractMinMaxMeanMomentDictionary(Me._outOnlyDNS, "_outOnlyDNS", info)

    ExtractClassValue(Me._dropData, "_dropData", info)
  End Sub

#End Region ' Constructor(s)

End Class
