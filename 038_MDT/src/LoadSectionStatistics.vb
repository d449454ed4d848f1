' Holds the load-service, drop and voltage statistics for a load section and exposes them through
' ILoadedStatistics and IVoltageStatistics. Most ILoadedStatistics members simply forward to the
' LoadedStatistics object in _lsImpl, which keeps the tier-indexed served and not-served moments,
' energy-availability histograms and drop records. This class adds a drop histogram with no tier
' in _dropData and a weighted voltage moment in _voltage. The drop and tier queries combine both
' sources, and the property-entry and report builders read them. Binary serialization writes the
' base data, then _lsImpl, then the two local fields into one SerializationInfo, and the protected
' constructor reads them back in that order.
Imports Common
Imports System.Runtime.Serialization
Imports System.Text

<Serializable()>
Public Class LoadSectionStatistics
    Inherits Statistics
    Implements ILoadedStatistics, IVoltageStatistics
    ''' <summary>
    ''' Owns all tier-indexed load statistics, and every forwarding member below reads or writes it.
    ''' Replacing it through LoadedImpl therefore changes what all of them report.
    ''' </summary>
    Private _lsImpl As LoadedStatistics = New LoadedStatistics

#Region "Members"
#Region "Persisted Quantities"

#End Region ' Persisted Quantities
#Region "Computed Quantities"
#End Region ' Computed Quantities
#End Region ' Members

#Region "Properties"

#Region "Load"


    ''' <summary>
    ''' Returns the live _dropData list rather than a copy. Entries a caller adds or removes change
    ''' HasDropData, HasStatisticsForTier and what LoadLoadServicePropertyEntries lists.
    ''' </summary>
    Public ReadOnly Property DropHistogram As List(Of Util.Pair(Of Double, MinMaxMeanMoment))
        Get
            Return _dropData
        End Get
    End Property

    Public ReadOnly Property PostStartupPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistogramStat Implements ILoadedStatistics.PostStartupPerDBTEnergyAvailabilityHistogram
        Get
            Return _lsImpl.PostStartupPerDBTEnergyAvailabilityHistogram(tier)
        End Get
    End Property
    Public ReadOnly Property OverallPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistogramStat Implements ILoadedStatistics.OverallPerDBTEnergyAvailabilityHistogram
        Get
            Return _lsImpl.OverallPerDBTEnergyAvailabilityHistogram(tier)
        End Get
    End Property

    Public Property LoadedImpl As LoadedStatistics
        Get
            Return _lsImpl
        End Get
        Set(value As LoadedStatistics)
            _lsImpl = value
        End Set
    End Property

    ''' <summary>
    ''' True when _lsImpl reports statistics for the tier, or when the drop histogram has any entry
    ''' at all. The histogram carries no tier, so a single entry, even one with Count 0, makes this
    ''' True for every tier number.
    ''' </summary>
    Public ReadOnly Property HasStatisticsForTier(tier As Integer) As Boolean Implements ILoadedStatistics.HasStatisticsForTier
        Get
            Return _lsImpl.HasStatisticsForTier(tier) OrElse _dropData.Count() > 0
        End Get
    End Property
    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property MaxLoadTier As Integer Implements ILoadedStatistics.MaxLoadTier
        Get
            Return _lsImpl.MaxLoadTier
        End Get
    End Property

    ''' <summary>
    ''' Each Set* method hands a tier's already-aggregated min, max, sum, count and variance
    ''' straight to _lsImpl; nothing is checked or accumulated here.
    ''' </summary>
    Public Sub SetTotalLoadServedStatistics(tier As Integer, min As Double, max As Double,
                                            sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetTotalLoadServedStatistics
        _lsImpl.SetTotalLoadServedStatistics(tier, min, max, sum, count, variance)
    End Sub
    Public Sub SetTotalLoadNotServedStatistics(tier As Integer, min As Double, max As Double,
                                               sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetTotalLoadNotServedStatistics
        _lsImpl.SetTotalLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    Public Sub SetPostStartupLoadServedStatistics(tier As Integer, min As Double, max As Double,
                                                  sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetPostStartupLoadServedStatistics
        _lsImpl.SetPostStartupLoadServedStatistics(tier, min, max, sum, count, variance)
    End Sub
    Public Sub SetPostStartupLoadNotServedStatistics(tier As Integer, min As Double, max As Double,
                                                     sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetPostStartupLoadNotServedStatistics
        _lsImpl.SetPostStartupLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub
    Public Sub SetOutagesOnlyLoadNotServedStatistics(tier As Integer, min As Double, max As Double,
                                                     sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetOutagesOnlyLoadNotServedStatistics
        _lsImpl.SetOutagesOnlyLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub


#Disable Warning BC40027 ' Return type of function 'get_TotalLoadServed' is not CLS-compliant.
    Public ReadOnly Property TotalLoadServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadServed
        Get
            Return _lsImpl.TotalLoadServed(tier)
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_TotalLoadServed' is not CLS-compliant.
#Disable Warning BC40027 ' Return type of function 'get_TotalLoadNotServed' is not CLS-compliant.

    Public ReadOnly Property TotalLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _lsImpl.TotalLoadNotServed(tier)
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_TotalLoadNotServed' is not CLS-compliant.
#Disable Warning BC40027 ' Return type of function 'get_PostStartupLoadServed' is not CLS-compliant.

    Public ReadOnly Property PostStartupLoadServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _lsImpl.PostStartupLoadServed(tier)
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_PostStartupLoadServed' is not CLS-compliant.
#Disable Warning BC40027 ' Return type of function 'get_PostStartupLoadNotServed' is not CLS-compliant.

    Public ReadOnly Property PostStartupLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _lsImpl.PostStartupLoadNotServed(tier)
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_PostStartupLoadNotServed' is not CLS-compliant.

#Disable Warning BC40027 ' Return type of function 'get_OutagesOnlyLoadNotServed' is not CLS-compliant.
    Public ReadOnly Property OutagesOnlyLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _lsImpl.OutagesOnlyLoadNotServed(tier)
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_OutagesOnlyLoadNotServed' is not CLS-compliant.

    ''' <summary>
    ''' Drop histogram with no tier: each pair is a bin value and the drop moments for that bin. The
    ''' constructor argument is only the initial capacity, so the list can grow past it.
    ''' </summary>
    Private _dropData As List(Of Util.Pair(Of Double, MinMaxMeanMoment)) = New List(Of Util.Pair(Of Double, MinMaxMeanMoment))(12)
    ''' <summary>
    ''' Appends one bin in call order. Bins are neither sorted nor merged, so adding the same binVal
    ''' twice yields two entries, and the property entries list them in this order.
    ''' </summary>
    Public Sub AddDropDataHistogramEntry(ByVal binVal As Double, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
        _dropData.Add(Util.UtilFuncs.MakePair(binVal, New MinMaxMeanMoment(min, max, sum, count, variance)))
    End Sub

    <Json.Serialization.JsonIgnore()> Public ReadOnly Property GetOverallDropData As System.Collections.Generic.IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetOverallDropData
        Get
            Return _lsImpl.GetOverallDropData
        End Get
    End Property
    <Json.Serialization.JsonIgnore()> Public ReadOnly Property GetPostStartupDropData As System.Collections.Generic.IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetPostStartupDropData
        Get
            Return _lsImpl.GetPostStartupDropData
        End Get
    End Property
    <Json.Serialization.JsonIgnore()> Public ReadOnly Property HasDropData As Boolean Implements ILoadedStatistics.HasDropData
        Get
            ' True if _lsImpl holds tiered drop records or any histogram bin has at least one
            ' drop. OrElse short-circuits, so the histogram is scanned only when _lsImpl reports
            ' none.
            Return _lsImpl.HasDropData OrElse HasDropHistogramData
        End Get
    End Property
    ''' <summary>
    ''' Tests bins for a nonzero Count rather than testing list size. Bins (a, Count 0) and (b,
    ''' Count 0) give False; adding one bin with Count 2 gives True. The IsNullOrEmpty check returns
    ''' False before the loop is reached.
    ''' </summary>
    <Json.Serialization.JsonIgnore()> Private ReadOnly Property HasDropHistogramData As Boolean
        Get
            If Common.Collections.UtilFuncs.IsNullOrEmpty(_dropData) Then Return False
            For Each pair In _dropData
                If pair.Second.Count > 0 Then Return True
            Next
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Tiered drop records go to _lsImpl, unlike AddDropDataHistogramEntry, which fills the local
    ''' untiered histogram.
    ''' </summary>
    Public Sub AddOverallDropDataRecord(tier As Integer, ByVal min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.AddOverallDropDataRecord
        _lsImpl.AddOverallDropDataRecord(tier, min, max, sum, count, variance)
    End Sub
    Public Sub AddPostStartupDropDataRecord(tier As Integer, ByVal min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.AddPostStartupDropDataRecord
        _lsImpl.AddPostStartupDropDataRecord(tier, min, max, sum, count, variance)
    End Sub
#Disable Warning BC40027 ' Return type of function 'get_TotalLoadServed' is not CLS-compliant.
    Public ReadOnly Property TotalLoadServed() As Double Implements ILoadedStatistics.TotalLoadServed
        Get
            Return _lsImpl.TotalLoadServed()
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_TotalLoadServed' is not CLS-compliant.
#Disable Warning BC40027 ' Return type of function 'get_TotalLoadNotServed' is not CLS-compliant.
    Public ReadOnly Property TotalLoadNotServed() As Double Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _lsImpl.TotalLoadNotServed()
        End Get
    End Property
#Enable Warning BC40027 ' Return type of function 'get_TotalLoadNotServed' is not CLS-compliant.
    Public ReadOnly Property PostStartupLoadServed() As Double Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _lsImpl.PostStartupLoadServed()
        End Get
    End Property
    Public ReadOnly Property PostStartupLoadNotServed() As Double Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _lsImpl.PostStartupLoadNotServed()
        End Get
    End Property

    Public ReadOnly Property OutagesOnlyLoadNotServed() As Double Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _lsImpl.OutagesOnlyLoadNotServed()
        End Get
    End Property

    Public ReadOnly Property TotalEnergyAvailability(tier As Integer) As Double Implements ILoadedStatistics.TotalEnergyAvailability
        Get
            Return _lsImpl.TotalEnergyAvailability(tier)
        End Get
    End Property
    Public ReadOnly Property PostStartupEnergyAvailability(tier As Integer) As Double Implements ILoadedStatistics.PostStartupEnergyAvailability
        Get
            Return _lsImpl.PostStartupEnergyAvailability(tier)
        End Get
    End Property
    ''' <summary>
    ''' DBT energy-availability bins are recorded per tier in _lsImpl, and the two histogram
    ''' properties above read them back from there.
    ''' </summary>
    Public Sub AddOverallDBTEnergyAvailabilityRecord(tier As Integer, ByVal binVal As Double, count As ULong) Implements ILoadedStatistics.AddOverallDBTEnergyAvailabilityRecord
        _lsImpl.AddOverallDBTEnergyAvailabilityRecord(tier, binVal, count)
    End Sub
    Public Sub AddPostStartupDBTEnergyAvailabilityRecord(tier As Integer, ByVal binVal As Double, count As ULong) Implements ILoadedStatistics.AddPostStartupDBTEnergyAvailabilityRecord
        _lsImpl.AddPostStartupDBTEnergyAvailabilityRecord(tier, binVal, count)
    End Sub

    Public Overridable ReadOnly Property LoadedReport(Optional inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            Return _lsImpl.LoadedReport(inHTML)
        End Get
    End Property

    Public Overridable ReadOnly Property LoadedReport(ByVal realSite As SiteRealization,
                                          Optional ByVal inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            Return _lsImpl.LoadedReport(realSite, inHTML)
        End Get
    End Property

    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property MinNonZeroTier As Integer Implements ILoadedStatistics.MinNonZeroTier
        Get
            Return _lsImpl.MinNonZeroTier
        End Get
    End Property
    ''' <summary>
    ''' Copies only into _lsImpl; _voltage and _dropData of this object are not touched by this
    ''' call.
    ''' </summary>
    Public Sub CopyFrom(fromStats As ILoadedStatistics) Implements ILoadedStatistics.CopyFrom
        _lsImpl.CopyFrom(fromStats)
    End Sub

    ''' <summary>
    ''' Lets UtilFuncs add the general load-service entries, then appends a "Drop Statistics" node
    ''' under pe. With drop data, each histogram bin becomes a child showing its drop count and its
    ''' Min, Average and Max in hours style. Without drop data, the node's value says no drops
    ''' occurred.
    ''' </summary>
    Public Overridable Sub LoadLoadServicePropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry) Implements ILoadedStatistics.LoadLoadServicePropertyEntries
        UtilFuncs.LoadLoadServicePropertyEntries(Me, puStats, pe)
        Dim dropEntry As PropertyEntry = pe.AddSubProperty("Drop Statistics", Nothing, "Load Service", "", Nothing, Nothing, Nothing)
        ' HasDropData can be True from _lsImpl alone while DropHistogram is empty; the loop then
        ' adds no bins and Value is not set here. Bins with Count 0 are still listed whenever
        ' another bin or _lsImpl has drops.
        If HasDropData Then
            For Each pair In DropHistogram
                ' pair.First is passed to HrsToMonthOfYear as hours to form the bin label. The
                ' ULong count goes through CStr to give text such as "5 Drops Total".
                Dim binEntry As PropertyEntry = dropEntry.AddSubProperty(UtilFuncs.HrsToMonthOfYear(pair.First), CStr(pair.Second.Count) & " Drops Total", "", "", Nothing, Nothing, Nothing)
                binEntry.AddSubProperty("Min", pair.Second.Min, "", "", PropertyEntry.HOURS_STYLE, Nothing, Nothing)
                binEntry.AddSubProperty("Average", pair.Second.Mean, "", "", PropertyEntry.HOURS_STYLE, Nothing, Nothing)
                binEntry.AddSubProperty("Max", pair.Second.Max, "", "", PropertyEntry.HOURS_STYLE, Nothing, Nothing)
            Next
        Else
            dropEntry.Value = "No drops occurred"
        End If
    End Sub

#End Region ' Load

#Region "Voltage Regulation"

    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry) Implements IVoltageStatistics.LoadPropertyEntries
        UtilFuncs.GetVoltageStatisticProperties(Me, pe)
    End Sub

    ''' <summary>
    ''' Replaces the whole voltage moment at once. The eight values are stored as given, with no
    ''' merging into earlier results.
    ''' </summary>
    Public Sub SetVoltageStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal sumOfWeights As Double, ByVal weightedSum As Double, ByVal weightedMean As Double, ByVal weightedVariance As Double) Implements IVoltageStatistics.SetVoltageStatistics
        _voltage = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub


    ''' <summary>
    ''' All-zero start: Count 0 keeps HasVoltageResults False until SetVoltageStatistics stores a
    ''' nonzero count.
    ''' </summary>
    Private _voltage As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0, 0.0R, 0.0R, 0.0R, 0.0R)
    Public ReadOnly Property Voltage() As MinMaxWMeanMoment Implements IVoltageStatistics.Voltage
        Get
            Return _voltage
        End Get
    End Property

    ''' <summary>
    ''' Builds the voltage text as a bold header, then Mean, Min and Max, each rounded to 3 decimals
    ''' (1.23456 becomes 1.235) and followed by unitSys's voltage unit. The weighted standard
    ''' deviation comes last, with no trailing newline. In HTML mode the text is wrapped in html
    ''' tags and a rule follows the header.
    ''' </summary>
    Public Overridable ReadOnly Property VoltageReport(Optional unitSys As Units.Managed.System = Nothing,
                                            Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            Dim newLine As String = Util.UtilFuncs.HTML.Newline(inHTML, 1)
            Dim tab As String = Util.UtilFuncs.HTML.Tab(inHTML, 1)


            ' With no unit system given, Driver.Units.WNTR supplies the voltage unit.
            If (unitSys Is Nothing) Then unitSys = Driver.Units.WNTR
            Dim voltageUnitStr As String = " " & unitSys.UnitOf(Units.Managed.DimensionManager.Voltage).ToUnitString(inHTML)

            Dim str As New System.Text.StringBuilder

            If inHTML Then str.Append("<html>")
            ' Without a site the header is the short "Voltage Statistics:"; the site's report
            ' replaces it.
            str.Append(Util.UtilFuncs.HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
            If inHTML Then str.Append("<hr>")

            Dim mean As Double = Math.Round(_voltage.Mean, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Mean: ", inHTML)).Append(mean).Append(voltageUnitStr).Append(newLine)

            Dim min As Double = Math.Round(_voltage.Min, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Min: ", inHTML)).Append(min).Append(voltageUnitStr).Append(newLine)

            Dim max As Double = Math.Round(_voltage.Max, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Max: ", inHTML)).Append(max).Append(voltageUnitStr).Append(newLine)

            ' The weighted deviation, the square root of WeightedVariance, goes through
            ' UtilFuncs.NaNValueStr with a 3-decimal formatter and "----" as the alternative text.
            Dim sd As String = UtilFuncs.NaNValueStr(_voltage.WeightedStandardDeviation, Function(v) Math.Round(v, 3).ToString(), "----")
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Standard Deviation: ", inHTML)).Append(sd).Append(voltageUnitStr)
            If inHTML Then str.Append("</html>")

            Return str.ToString
        End Get
    End Property
    ''' <summary>
    ''' Produces the plain report, then swaps its short header for the site header. Replace matches
    ''' the exact text "Voltage Statistics:", so an override of the other overload that changes the
    ''' header leaves the report's header unchanged here.
    ''' </summary>
    Public Overridable ReadOnly Property VoltageReport(realSite As SiteRealization, Optional unitSys As Units.Managed.System = Nothing,
                                            Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            Return VoltageReport(unitSys, inHTML).Replace(GetHeaderText(), GetHeaderText(realSite))
        End Get
    End Property

    ''' <summary>
    ''' Without a site, returns the bare title. With a site, it counts the entries in
    ''' PowerUtilityStatistics.OutageDuration and appends, in parentheses, the phrase
    ''' UtilFuncs.MakePluralPhrase builds from "DBT Occurrence" and that count.
    ''' </summary>
    Private Shared Function GetHeaderText(Optional ByVal realSite As SiteRealization = Nothing) As String
        Dim res As String = "Voltage Statistics:"
        If realSite Is Nothing Then ' short (or no) header..
            Return res
        End If
        Dim numDBTs = realSite.PowerUtilityStatistics.OutageDuration.Count

        Return res & " (" & Util.UtilFuncs.MakePluralPhrase("DBT Occurrence", numDBTs, False, True) & ")"
    End Function

    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property HasVoltageResults As Boolean Implements IVoltageStatistics.HasVoltageResults
        Get
            Return _voltage.Count > 0
        End Get
    End Property

#End Region ' Voltage Regulation

#End Region ' Properties

#Region "Sections"

    ''' <summary>
    ''' Writes the base data, then lets _lsImpl add its values to the same info, then adds
    ''' "_voltage" and "_dropData". All names share one SerializationInfo, so _lsImpl's names must
    ''' differ from these two, because AddValue throws on a repeated name.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)

        _lsImpl.GetObjectData(info, context)
        info.AddValue("_voltage", _voltage)
        info.AddValue("_dropData", _dropData)

    End Sub ' GetObjectData

    ''' <summary>
    ''' Mirrors GetObjectData: the base reads first, then a new LoadedStatistics reads its values
    ''' from the same info, then the two local fields are extracted by the names written there.
    ''' Renaming a key on only one side breaks reading of stored data.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        MyBase.New(info, context)

        _lsImpl = New LoadedStatistics(info, context)
        ExtractClassValue(_voltage, "_voltage", info, False)
        ExtractClassValue(_dropData, "_dropData", info, False)
    End Sub

#End Region ' Sections

#Region "Methods"

    Public Sub New()
        MyBase.new()
    End Sub


#Region "Copyable(Of PowerSectionStatistics)"

    ''' <summary>
    ''' Deep-copies _voltage and _lsImpl through their copy constructors. _dropData gets a new list
    ''' holding the source's pairs, so later adds to either object's histogram do not show in the
    ''' other.
    ''' </summary>
    Public Sub New(ByVal copy As LoadSectionStatistics)
        MyBase.New(copy)
        _voltage = New MinMaxWMeanMoment(copy._voltage)
        _lsImpl = New LoadedStatistics(copy._lsImpl)
        _dropData = New List(Of Util.Pair(Of Double, MinMaxMeanMoment))(copy._dropData)
    End Sub


#End Region ' Copyable(Of PowerSectionStatistics)

#End Region ' Methods

End Class
