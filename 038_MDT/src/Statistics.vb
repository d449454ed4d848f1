' Holds statistics result classes and the helpers that rebuild them from SerializationInfo.
' Derived deserialization constructors call the base class's Extract helpers, which find an entry
' by tag and convert older MinMaxMeanStat-shaped values into the newer MinMaxSumVariance or
' MinMaxMeanMoment shapes. ThermalLoadStatistics keeps one stat object per load category, and each
' Set method replaces that whole object. Its reports and property entries combine those sums and
' counts with outage counts taken from a separate utility or unreliable statistics object.
' UnreliableOperableStatistics forwards operating-duration reads and writes to an inner
' OperableStatistics and serializes that object together with the operating cost.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.Serialization
Imports Common
Imports Common.Util
Imports Reliability
Imports Reliability.Statistics
Imports Common.Units.Managed
Imports Common.Units
Imports Common.Structures
Imports Common.Extensions.JSON
Imports System.Text.Json
Imports System.Text
Imports System.Text.Json.Serialization

''' <summary>
''' Abstract base whose serialization layer stores nothing of its own; it supplies tag-based lookup
''' helpers that derived deserialization constructors use to read back their fields.
''' </summary>
<Serializable()>
    Public MustInherit Class Statistics
        Implements ISerializable, IStatistics

        ''' <summary>
        ''' Empty default, so unit conversion is a no-op unless a derived class overrides it.
        ''' </summary>
        Public Overridable Sub ConvertAllResultUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) Implements IStatistics.ConvertAllResultUnits

        End Sub

        ''' <summary>
        ''' Both ToString overloads return an empty string at this level; derived classes must
        ''' override them to produce any text.
        ''' </summary>
        Public Overridable Overloads Function ToString(ByVal Optional unitSys As Common.Units.Managed.System = Nothing, ByVal Optional inHTML As Boolean = True) As String
            Return String.Empty
        End Function

        Public Overridable Overloads Function ToString(ByVal realSite As SiteRealization, ByVal Optional unitSys As Common.Units.Managed.System = Nothing, ByVal Optional inHTML As Boolean = True) As String
            Return String.Empty
        End Function

#Region "DESERIALIZATION CONSTRUCTORS"
        ''' <summary>
        ''' Walks entries in enumeration order and returns the first one that matches. Without
        ''' matchExact a match only needs the entry name to contain tag, so a tag must not also
        ''' occur inside a different entry's name. SerializationEntry is a structure, so a miss
        ''' returns its default value, whose Name is Nothing; callers detect a miss by testing Name.
        ''' </summary>
        Protected Shared Function FindEntry(ByVal tag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As SerializationEntry
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator
            While enumerator.MoveNext
                Dim current As SerializationEntry = enumerator.Current
                If (matchExact) Then
                    If (current.Name = tag) Then
                        Return current
                    End If
                Else
                    If (current.Name.Contains(tag)) Then
                        Return current
                    End If
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Unboxes the matched entry into val with CType and returns True. On a miss it returns
        ''' False and leaves val untouched, so a caller's default survives. An entry holding a value
        ''' of another type throws instead of returning False.
        ''' </summary>
        Protected Shared Function ExtractStructValue(Of T As Structure)(ByRef val As T, ByVal tag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As Boolean
            Dim entry As SerializationEntry = FindEntry(tag, info, matchExact)
            If (entry.Name Is Nothing) Then
                Return False
            End If
            val = CType(entry.Value, T)
            Return True
        End Function

        ''' <summary>
        ''' TryCast means an entry that exists but holds another type sets val to Nothing and
        ''' returns False, overwriting the caller's default. Only a missing entry leaves val
        ''' unchanged.
        ''' </summary>
        Protected Shared Function ExtractClassValue(Of T As Class)(ByRef val As T, ByVal tag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As Boolean
            Dim entry As SerializationEntry = FindEntry(tag, info, matchExact)
            If (entry.Name Is Nothing) Then
                Return False
            End If
            val = TryCast(entry.Value, T)
            Return (Not val Is Nothing)
        End Function

        ''' <summary>
        ''' Reads one entry that may be stored as either of two types. If the value is a T, it is
        ''' placed in val and Nothing is returned. Otherwise val is Nothing and the value cast to
        ''' AlternateType is returned. Callers test val first to tell which shape was found.
        ''' </summary>
        Protected Shared Function ExtractClassValue(Of T As Class, AlternateType As Class)(ByRef val As T, ByVal tag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As AlternateType
            Dim entry As SerializationEntry = FindEntry(tag, info, matchExact)
            If (entry.Name Is Nothing) Then
                Return Nothing
            End If
            val = TryCast(entry.Value, T)
            If (Not val Is Nothing) Then
                Return Nothing
            End If
            Return TryCast(entry.Value, AlternateType)
        End Function

        ''' <summary>
        ''' Tries tag first and then alternateTag. After a failed first attempt val may already be
        ''' Nothing (see the single-tag overload), so the caller's default is kept only when both
        ''' entries are absent.
        ''' </summary>
        Protected Shared Function ExtractClassValue(Of T As Class)(ByRef val As T, ByVal tag As String, ByVal alternateTag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As Boolean
            If (ExtractClassValue(Of T)(val, tag, info, matchExact)) Then
                Return True
            End If
            Return ExtractClassValue(Of T)(val, alternateTag, info, matchExact)
        End Function

        Protected Shared Function ExtractClassValue(Of T As Class, AlternateType As Class)(ByRef val As T, ByVal tag As String, ByVal alternateTag As String, ByVal info As SerializationInfo, ByVal Optional matchExact As Boolean = False) As AlternateType
            ' The alternate tag is searched only when tag holds neither a T nor an AlternateType value.
            If (ExtractClassValue(Of T)(val, tag, info, matchExact)) Then
                ' A direct T under the primary tag ends the search. val holds it, and Nothing
                ' signals that no alternate-shape conversion is needed.
                Return Nothing
            End If
            Dim os As AlternateType = ExtractClassValue(Of T, AlternateType)(val, tag, info, matchExact)
            If (Not os Is Nothing) Then
                Return os
            End If
            Return ExtractClassValue(Of T, AlternateType)(val, alternateTag, info, matchExact)
        End Function

        ''' <summary>
        ''' Accepts an entry stored either as MinMaxSumVariance or as the older MinMaxMeanStat,
        ''' which is wrapped through the MinMaxSumVariance constructor. If neither shape is found,
        ''' toExtract keeps the value the caller initialised it with.
        ''' </summary>
        Protected Shared Sub ExtractMinMaxSumVariance(ByRef toExtract As MinMaxSumVariance, ByVal tag As String, ByVal info As SerializationInfo)
            Dim os As MinMaxSumVariance = Nothing
            Dim from_mmms As MinMaxMeanStat = ExtractClassValue(Of MinMaxSumVariance, MinMaxMeanStat)(os, tag, info)
            ' The converted path is used only when no MinMaxSumVariance was found but a
            ' MinMaxMeanStat was. A direct MinMaxSumVariance wins whenever one is present.
            If (os Is Nothing AndAlso Not from_mmms Is Nothing) Then
                toExtract = New MinMaxSumVariance(from_mmms)
            ElseIf (Not os Is Nothing) Then
                toExtract = os
            End If
        End Sub

        ''' <summary>
        ''' Same conversion as the single-tag version, but the lookup also falls back to
        ''' alternateTag, following the order set by the two-tag ExtractClassValue overload.
        ''' </summary>
        Protected Shared Sub ExtractMinMaxSumVariance(ByRef toExtract As MinMaxSumVariance, ByVal tag As String, ByVal alternateTag As String, ByVal info As SerializationInfo)
            Dim os As MinMaxSumVariance = Nothing
            Dim from_mmms As MinMaxMeanStat = ExtractClassValue(Of MinMaxSumVariance, MinMaxMeanStat)(os, tag, alternateTag, info)
            If (os Is Nothing AndAlso Not from_mmms Is Nothing) Then
                toExtract = New MinMaxSumVariance(from_mmms)
            ElseIf (Not os Is Nothing) Then
                toExtract = os
            End If
        End Sub

        ''' <summary>
        ''' Reads a list stored either as List(Of MinMaxMeanMoment) or as List(Of MinMaxMeanStat),
        ''' searching tag and then alternateTag. Older stat lists are converted element by element
        ''' in the same order.
        ''' </summary>
        Protected Shared Sub ExtractMinMaxMeanMomentVector(ByRef toExtract As List(Of MinMaxMeanMoment), ByVal tag As String, ByVal alternateTag As String, ByVal info As SerializationInfo)
            Dim os As List(Of MinMaxMeanMoment) = Nothing
            Dim from_mmms As List(Of MinMaxMeanStat) = ExtractClassValue(Of List(Of MinMaxMeanMoment), List(Of MinMaxMeanStat))(os, tag, alternateTag, info)
            If (os Is Nothing AndAlso Not from_mmms Is Nothing) Then
                ' Pre-sizing to the source count keeps positions aligned, so element i of the
                ' result comes from element i of the stored list.
                toExtract = New List(Of MinMaxMeanMoment)(from_mmms.Count)
                For Each mmms As MinMaxMeanStat In from_mmms
                    toExtract.Add(New MinMaxMeanMoment(mmms))
                Next
            ElseIf (Not os Is Nothing) Then
                toExtract = os
            End If
        End Sub

        ''' <summary>
        ''' Single-tag list reader. Unlike the two-tag version, it tolerates Nothing elements in an
        ''' old-format list.
        ''' </summary>
        Protected Shared Sub ExtractMinMaxMeanMomentVector(ByRef toExtract As List(Of MinMaxMeanMoment), ByVal tag As String, ByVal info As SerializationInfo)
            Dim os As List(Of MinMaxMeanMoment) = Nothing
            Dim from_mmms As List(Of MinMaxMeanStat) = ExtractClassValue(Of List(Of MinMaxMeanMoment), List(Of MinMaxMeanStat))(os, tag, info)
            If (os Is Nothing AndAlso Not from_mmms Is Nothing) Then
                toExtract = New List(Of MinMaxMeanMoment)(from_mmms.Count)
                For Each mmms As MinMaxMeanStat In from_mmms
                    If (Not mmms Is Nothing) Then
                        toExtract.Add(New MinMaxMeanMoment(mmms))
                    Else
                        ' A missing element becomes an all-zero moment instead of being dropped,
                        ' so later indexes do not shift. For example, a stored list [a, Nothing,
                        ' c] becomes [M(a), zero, M(c)].
                        toExtract.Add(New MinMaxMeanMoment(0, 0, 0, 0UL, 0))
                    End If
                Next
            ElseIf (Not os Is Nothing) Then
                toExtract = os
            End If
        End Sub

        ''' <summary>
        ''' Dictionary counterpart of the vector reader. Every key from an old-format dictionary is
        ''' kept, and Nothing values become all-zero moments so lookups by key still succeed.
        ''' </summary>
        Protected Shared Sub ExtractMinMaxMeanMomentDictionary(ByRef toExtract As Dictionary(Of String, MinMaxMeanMoment), ByVal tag As String, ByVal info As SerializationInfo)
            Dim os As Dictionary(Of String, MinMaxMeanMoment) = Nothing
            Dim from_mmms As Dictionary(Of String, MinMaxMeanStat) = ExtractClassValue(Of Dictionary(Of String, MinMaxMeanMoment), Dictionary(Of String, MinMaxMeanStat))(os, tag, info)
            If (os Is Nothing AndAlso Not from_mmms Is Nothing) Then
                toExtract = New Dictionary(Of String, MinMaxMeanMoment)(from_mmms.Count)
                For Each mmmskvp As KeyValuePair(Of String, MinMaxMeanStat) In from_mmms
                    If Not mmmskvp.Value Is Nothing Then
                        toExtract.Add(mmmskvp.Key, New MinMaxMeanMoment(mmmskvp.Value))
                    Else
                        toExtract.Add(mmmskvp.Key, New MinMaxMeanMoment(0, 0, 0, 0UL, 0))
                    End If
                Next
            ElseIf (Not os Is Nothing) Then
                toExtract = os
            End If
        End Sub

        ''' <summary>
        ''' The base constructors hold no state; the copy and deserialization overloads exist so
        ''' derived constructors can chain through MyBase.New.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal copy As IStatistics)

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        End Sub

        Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            'nothing to serialize in this layer
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Plain mutable holder for one accumulated Double.
    ''' </summary>
    <Serializable()>
    Public Class Sum
        Private _Sum As Double
        Public Property Value As Double
            Get
                Return Me._Sum
            End Get
            Set(value As Double)
                Me._Sum = value
            End Set
        End Property

        ''' <summary>
        ''' Rewrites the stored value in place from fromUnit to toUnit, so calling it twice with the
        ''' same pair converts twice. decPrec is passed through unchanged to UtilFuncs.ConvertValue.
        ''' </summary>
        Public Overridable Sub ConvertSumValue(ByVal fromUnit As Unit, ByVal toUnit As Unit, ByVal Optional decPrec As Integer = -1)
            Value = UtilFuncs.ConvertValue(Value, fromUnit, toUnit, decPrec)
        End Sub

        Public Sub New(ByVal Sum As Double)
            Value = Sum
        End Sub


    End Class

    ''' <summary>
    ''' Summary statistics for thermal load: served, not served, post-startup served and not served,
    ''' outages-only not served, heat rate, and energy spilled.
    ''' </summary>
    <Serializable()> Public Class ThermalLoadStatistics
        Inherits Statistics

        ''' <summary>
        ''' Every field starts as an empty stat with zero count, so reports read zeros until a Set
        ''' method replaces the object.
        ''' </summary>
        Private _totalLS As New MinMaxMeanStat(0, 0, 0, 0)
        Private _totalLNS As New MinMaxMeanStat(0, 0, 0, 0)
        Private _postStartupLS As New MinMaxMeanStat(0, 0, 0, 0)
        Private _postStartupLNS As New MinMaxMeanStat(0, 0, 0, 0)
        Private _outOnlyLNS As New MinMaxMeanStat(0, 0, 0, 0)
        Private _heatRate As New MinMaxMeanStat(0, 0, 0, 0)
        Private _energySpilled As New MinMaxSumVariance(0, 0, 0, 0, 0, 0)

        ''' <summary>
        ''' True as soon as any one category has recorded at least one sample, judged only by Count
        ''' and not by the sums.
        ''' </summary>
        <JsonIgnore()> Public ReadOnly Property HasThermalLoadStats As Boolean
            Get
                Return (Me._totalLNS.Count > 0 OrElse Me._totalLS.Count > 0 OrElse Me._postStartupLS.Count > 0 OrElse
                Me._postStartupLNS.Count > 0 OrElse Me._outOnlyLNS.Count > 0 OrElse Me._heatRate.Count > 0 OrElse _energySpilled.Count > 0)
            End Get
        End Property

        ''' <summary>
        ''' Each Set method swaps in a new object rather than mutating the old one. A reference
        ''' obtained earlier through the matching read-only property keeps its old values.
        ''' </summary>
        Public Sub SetTotalLoadServedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _totalLS = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        Public Sub SetTotalLoadNotServedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _totalLNS = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        Public Sub SetTotalPostStartupLoadServedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _postStartupLS = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        Public Sub SetTotalPostStartupLoadNotServedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _postStartupLNS = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        Public Sub SetOutagesOnlyLoadNotServedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _outOnlyLNS = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        ''' <summary>
        ''' Energy spilled is the only category that also carries an immediate mean and a variance,
        ''' so it uses MinMaxSumVariance rather than MinMaxMeanStat.
        ''' </summary>
        Public Sub SetEnergySpilledStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal immediateMean As Double, ByVal variance As Double)
            _energySpilled = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
        End Sub

        Public Sub SetHeatRateStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong)
            _heatRate = New MinMaxMeanStat(min, max, sum, count)
        End Sub

        Public ReadOnly Property EnergySpilled As MinMaxSumVariance
            Get
                Return Me._energySpilled
            End Get
        End Property

        Public ReadOnly Property TotalLoadServed As MinMaxMeanStat
            Get
                Return Me._totalLS
            End Get
        End Property

        Public ReadOnly Property TotalLoadNotServed As MinMaxMeanStat
            Get
                Return Me._totalLNS
            End Get
        End Property

        Public ReadOnly Property PostStartupLoadServed As MinMaxMeanStat
            Get
                Return Me._postStartupLS
            End Get
        End Property

        Public ReadOnly Property PostStartupLoadNotServed As MinMaxMeanStat
            Get
                Return Me._postStartupLNS
            End Get
        End Property

        Public ReadOnly Property OutagesOnlyLoadNotServed As MinMaxMeanStat
            Get
                Return Me._outOnlyLNS
            End Get
        End Property


        Public ReadOnly Property HeatRate As MinMaxMeanStat
            Get
                Return Me._heatRate
            End Get
        End Property

        ''' <summary>
        ''' Fraction of demanded energy that was served: served sum / (served sum + not-served sum).
        ''' For example, 90 served and 10 not served gives 0.9. When both sums are zero the result
        ''' is 1, meaning nothing was lost.
        ''' </summary>
        <JsonIgnore()> Public ReadOnly Property TotalEnergyAvailability As Double
            Get
                Dim sumServed As Double = _totalLS.Sum
                Dim sumNotServed As Double = _totalLNS.Sum
                Dim total As Double = sumServed + sumNotServed
                If total <> 0 Then
                    Return sumServed / total
                End If
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Same ratio restricted to the post-startup sums. For example, 45 served and 5 not served
        ''' gives 0.9, and zero total gives 1.
        ''' </summary>
        <JsonIgnore()> Public ReadOnly Property PostStartupEnergyAvailability As Double
            Get
                Dim sumServed As Double = _postStartupLS.Sum
                Dim sumNotServed As Double = _postStartupLNS.Sum
                Dim total As Double = sumServed + sumNotServed
                If total <> 0 Then
                    Return sumServed / total
                End If
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Produces only the bold header, and an hr rule in HTML mode. The site-aware overload
        ''' below builds on this text.
        ''' </summary>
        <JsonIgnore()> Public Overridable Overloads ReadOnly Property LoadedReport(Optional ByVal inHTML As Boolean = True) As String
            Get
                Dim newLine As String = Common.Util.UtilFuncs.HTML.Newline(inHTML, 1)
                Dim load As New System.Text.StringBuilder
                If (inHTML) Then
                    load.Append("<html>")
                End If
                load.Append(Common.Util.UtilFuncs.HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
                If (inHTML) Then
                    load.Append("<hr>")
                End If
                If (inHTML) Then
                    load.Append("</html>")
                End If
                Return load.ToString
            End Get
        End Property

        ''' <summary>
        ''' Without a site it falls back to the header-only report. With a site it rewrites the
        ''' header to include total outage time, then appends the overall and post-startup blocks.
        ''' </summary>
        <JsonIgnore()> Public Overridable Overloads ReadOnly Property LoadedReport(ByVal realSite As SiteRealization, Optional ByVal inHTML As Boolean = True) As String
            Get
                If realSite Is Nothing Then
                    Return LoadedReport(inHTML)
                End If

                Dim newLine As String = Common.Util.UtilFuncs.HTML.Newline(inHTML, 1)
                Dim tab As String = Common.Util.UtilFuncs.HTML.Tab(inHTML, 1)
                Dim loadedRpt As String = LoadedReport(inHTML)
                ' Swaps the site-free header for the site-specific one by plain string
                ' replacement, so both must come from GetHeaderText to match exactly.
                loadedRpt = loadedRpt.Replace(GetHeaderText(Nothing), GetHeaderText(realSite))
                Dim load As New System.Text.StringBuilder(loadedRpt)
                If (inHTML) Then
                    load.Append("<html>")
                End If
                Dim us As PowerUtilityStatistics = realSite.PowerUtilityStatistics
                Dim totalOperatingTime As Double = us.OutageDuration.Sum
                Dim occurrences As ULong = us.OutageDuration.Count
                Dim mean As Double = us.OutageDuration.Mean
                ' Share of outage occurrences with any load loss: not-served sample count divided
                ' by outage count. For example, 5 of 20 gives 0.25, shown by the "p" format as a
                ' percentage. With zero outages the share is 0, which avoids division by zero.
                Dim probLostLoad As Double = If(occurrences = 0, 0, CDbl(_totalLNS.Count) / occurrences)
                Dim probLostLoadAfterStartup As Double = If(occurrences = 0, 0, CDbl(_postStartupLNS.Count) / occurrences)
                Dim totalLoadServed As Double = _totalLS.Sum
                Dim totalLoadNotServed As Double = _totalLNS.Sum
                Dim postStartupLoadServed As Double = _postStartupLS.Sum
                Dim postStartupLoadNotServed As Double = _postStartupLNS.Sum
                Dim outonly As Double = _outOnlyLNS.Sum
                Dim totalEnergyAvailability As Double = Me.TotalEnergyAvailability
                Dim postStartupEnergyAvailability As Double = Me.PostStartupEnergyAvailability

                load.Append(newLine)
                load.Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.HTML.Underline("Overall:", inHTML), inHTML)).
                    Append(newLine)
                ' "0.####%" multiplies by 100 and keeps up to four decimals, so 0.987654 prints as
                ' 98.7654%.
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(totalEnergyAvailability.ToString("0.####%"), inHTML)).Append(" Energy Availability").Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(probLostLoad.ToString("p"), inHTML)).Append(" of DBT Occurrences Suffered Some Load Loss").Append(newLine)
                ' Energy sums pass through UtilFuncs.ScaleEnergyValue before being formatted with
                ' thousands separators and up to two decimals.
                load.Append(tab).Append(tab).
                        Append(Common.Util.UtilFuncs.HTML.Bold(UtilFuncs.ScaleEnergyValue(totalLoadServed).ToString("#,0.##"), inHTML)).
                        Append(" Total Load Served").Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(UtilFuncs.ScaleEnergyValue(totalLoadNotServed).ToString("#,0.##"), inHTML)).
                    Append(" Total Load Not Served").Append(newLine)
                load.Append(newLine)
                load.Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.HTML.Underline("Post-Startup Only:", inHTML), inHTML)).Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(postStartupEnergyAvailability.ToString("0.####%"), inHTML)).Append(" Energy Availability").Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(probLostLoadAfterStartup.ToString("p"), inHTML)).Append(" of DBT Occurrences Suffered Some Load Loss").Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(UtilFuncs.ScaleEnergyValue(postStartupLoadServed).ToString("#,0.##"), inHTML)).
                    Append(" Total Load Served").Append(newLine)
                load.Append(tab).Append(tab).
                    Append(Common.Util.UtilFuncs.HTML.Bold(UtilFuncs.ScaleEnergyValue(postStartupLoadNotServed).ToString("#,0.##"), inHTML)).
                    Append(" Total Load Not Served").Append(newLine)
                load.Append(newLine)
                If (inHTML) Then
                    load.Append("</html>")
                End If

                Return load.ToString
            End Get
        End Property
        ''' <summary>
        ''' Adds a category named ssName with Overall and Post-Startup children to pe and fills them
        ''' with availability, loss probability and load sums. Occurrence counts come from puStats
        ''' rather than from this object, so the same load statistics can be scored against
        ''' different outage sets.
        ''' </summary>
        Public Overridable Sub LoadServicePropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry, Optional ByVal ssName As String = "Service Levels")
            Dim occurrences As ULong = puStats.OutageDuration.Count

            'NOTE: This serves dual-duty as Service Level and Conditional Service Level. As such, there are odd labels thrown about
            Dim lsCat As PropertyEntry = pe.AddSubProperty(ssName)

            Dim overall As PropertyEntry = lsCat.AddSubProperty("Overall")
            Dim ps As PropertyEntry = lsCat.AddSubProperty("Post-Startup")

            overall.AddSubProperty("Overall Energy Availability", TotalEnergyAvailability, "", "", PropertyEntry.PCT6_STYLE)
            ps.AddSubProperty("Post-Startup Energy Availability", PostStartupEnergyAvailability, "", "", PropertyEntry.PCT6_STYLE)

            ' Zero occurrences yields 0 rather than a division. Otherwise the ratio is not-served
            ' sample count per outage, matching the site report.
            Dim probLostLoad As Double = If(occurrences = 0, 0, CDbl(TotalLoadNotServed.Count) / occurrences)
            overall.AddSubProperty($"{UtilFuncs.DBTOrDeployment(True)} Occurrences with Load Loss", probLostLoad, "", "", PropertyEntry.PCT2_STYLE)

            Dim probLostLoadAfterStartup As Double = If(occurrences = 0, 0, CDbl(PostStartupLoadNotServed.Count) / occurrences)
            ps.AddSubProperty($"{UtilFuncs.DBTOrDeployment(True)} Occurrences with Post-Startup Load Loss", probLostLoadAfterStartup, "", "", PropertyEntry.PCT2_STYLE)

            overall.AddSubProperty("Total Load Served", TotalLoadServed.Sum, "", "", PropertyEntry.ENERGY_STYLE)
            overall.AddSubProperty("Total Load Not Served", TotalLoadNotServed.Sum, "", "", PropertyEntry.ENERGY_STYLE)
            ps.AddSubProperty("Total Post-Startup Load Served", PostStartupLoadServed.Sum, "", "", PropertyEntry.ENERGY_STYLE)
            ps.AddSubProperty("Total Post-Startup Load Not Served", PostStartupLoadNotServed.Sum, "", "", PropertyEntry.ENERGY_STYLE)
        End Sub

        ''' <summary>
        ''' Without a site it returns the fixed header. With a site it appends the summed outage
        ''' duration in hours, rounded to three places and then displayed with two, so 1234.5678
        ''' shows as 1,234.57.
        ''' </summary>
        Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
            Dim load As String = "Thermal Service Statistics:"
            If realSite Is Nothing Then
                Return load
            End If
            Dim totalOperatingTime As Double = realSite.PowerUtilityStatistics.OutageDuration.Sum
            Dim hourUnit As String = Driver.Units.Hour.ToUnitString()
            Dim totalOTSig As Double = Math.Round(totalOperatingTime, 3)
            load &= " (Total DBT Time " & totalOTSig.ToString("#,###.##") & " " & Common.Util.UtilFuncs.PluralizeIf(hourUnit, totalOTSig, False, True) & ")"
            Return load
        End Function

        Sub New()

        End Sub

        ''' <summary>
        ''' Builds a new stat object from each field of copy, so the two instances do not share any
        ''' field reference and later Set calls on one do not affect the other.
        ''' </summary>
        Sub New(ByVal copy As ThermalLoadStatistics)
            MyBase.New(copy)
            Me._totalLS = New MinMaxMeanStat(copy._totalLS)
            Me._totalLNS = New MinMaxMeanStat(copy._totalLNS)
            Me._postStartupLS = New MinMaxMeanStat(copy._postStartupLS)
            Me._postStartupLNS = New MinMaxMeanStat(copy._postStartupLNS)
            Me._outOnlyLNS = New MinMaxMeanStat(copy._outOnlyLNS)
            Me._energySpilled = New MinMaxSumVariance(copy._energySpilled)
            Me._heatRate = New MinMaxMeanStat(copy._heatRate)
        End Sub

#Region "DESERIALIZATION CONSTRUCTORS"
        ''' <summary>
        ''' Each field is read with an exact type under its own name. A missing entry leaves the
        ''' zero-initialised field, and an entry of another type sets the field to Nothing.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ExtractClassValue(Of MinMaxMeanStat)(_totalLS, "_totalLS", info)
            ExtractClassValue(Of MinMaxMeanStat)(_totalLNS, "_totalLNS", info)
            ExtractClassValue(Of MinMaxMeanStat)(_postStartupLS, "_postStartupLS", info)
            ExtractClassValue(Of MinMaxMeanStat)(_postStartupLNS, "_postStartupLNS", info)
            ExtractClassValue(Of MinMaxMeanStat)(_outOnlyLNS, "_outOnlyLNS", info)
            ExtractClassValue(Of MinMaxSumVariance)(_energySpilled, "_energySpilled", info)
            ExtractClassValue(Of MinMaxMeanStat)(_heatRate, "_heatRate", info)

        End Sub
#End Region

    End Class

    ''' <summary>
    ''' A class that holds statistics about unreliable and operable objects.
    ''' </summary>
    <Serializable()>
    Public Class UnreliableOperableStatistics
        Inherits UnreliableStatistics
        Implements IOperableStatistics

        ''' <summary>
        ''' The expected annual cost of operating. Assume cost per hour is not modeled here therefore operating cost does not affect these statistics.
        ''' </summary>
        Public Property OperationalCost As Decimal = 0
        ''' <summary>
        ''' Holds the operable statistics associated with these unreliable statistics.
        ''' </summary>
        <JsonPropertyName("OpStats")>
        Private _opStats As New OperableStatistics

        ''' Summary:
        '''     Gets non-operable duration of this object.
        <JsonIgnore()> Public ReadOnly Property NonOperatingDuration As MinMaxSumVariance Implements IOperableStatistics.NonOperatingDuration
            Get
                ' The duration properties return the inner _opStats object's stats directly, so
                ' they reflect the latest Set call or CopyFrom.
                Return _opStats.NonOperatingDuration
            End Get
        End Property
        ''' Summary:
        '''     Gets operable duration of this object.
        <JsonIgnore()> Public ReadOnly Property OperatingDuration As MinMaxSumVariance Implements IOperableStatistics.OperatingDuration
            Get
                Return _opStats.OperatingDuration
            End Get
        End Property

        ''' Summary:
        '''     Sets non-operating duration statistics.
        Public Sub SetNonOperatingDurationStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double) Implements IOperableStatistics.SetNonOperatingDurationStatistics
            ' The duration setters forward to _opStats; this class keeps no duration state of its
            ' own.
            _opStats.SetNonOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
        End Sub
        ''' Summary:
        '''     Sets operating duration statistics.
        Public Sub SetOperatingDurationStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, immediateMean As Double, variance As Double) Implements IOperableStatistics.SetOperatingDurationStatistics
            _opStats.SetOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
        End Sub

        ''' <summary>
        ''' Sets the Operating cost per year portion of these unreliable analysis statistics.
        ''' </summary>
        ''' <param name="opCost">The value to set.</param>
        Public Sub SetOperationalCost(ByVal opCost As Decimal) Implements IOperableStatistics.SetOperationalCost
            Me.OperationalCost = opCost
        End Sub

        ''' <summary>
        ''' Copies from the provided operable statistics.
        ''' </summary>
        ''' <param name="fromStats">The statistics to copy from.</param>
        Public Sub CopyFrom(ByVal fromStats As IOperableStatistics) Implements IOperableStatistics.CopyFrom
            ' Replaces the inner object wholesale, so only the operating durations are taken from
            ' fromStats. OperationalCost is left unchanged.
            _opStats = New OperableStatistics(fromStats)
        End Sub

        ''' <summary>
        ''' Loads the overall unreliable statistics into the correct properties.
        ''' </summary>
        ''' <param name="unrel">The unreliable object to record statistics for.</param>
        ''' <param name="spec">The unreliable object containing unreliability specification. Use Nothing if unavailable.</param>
        ''' <param name="pe">The PropertyEntry instance to load values into.</param>
        ''' <param name="dtCat">The category to load downtime related values into.</param>
        ''' <param name="otCat">The category to load operating time related values into.</param>
        Public Overridable Sub LoadUnreliableOperablePropertyEntries(Of FMT As FailureMode)(ByVal unrel As IUnreliable(Of FMT), ByVal spec As IUnreliable(Of FailureMode),
                                                                   ByVal pe As PropertyEntry, Optional ByVal dtCat As String = "Failure Statistics", Optional ByVal otCat As String = "Operating Statistics")
            ' Failure statistics are loaded before operating statistics, so the downtime category
            ' is filled first within pe.
            LoadUnreliableStatProperties(Of FMT)(unrel, spec, pe, dtCat)
            LoadOperatingPropertyEntries(pe, otCat)
        End Sub

        ''' <summary>
        ''' Loads the overall unreliable statistics into the correct properties.
        ''' </summary>
        ''' <param name="pe">The PropertyEntry instance to load values into.</param>
        ''' <param name="otCat">The category to load operating time related values into.</param>
        Public Overridable Sub LoadOperatingPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal otCat As String = "Operating Statistics") Implements IOperableStatistics.LoadOperatingPropertyEntries
            Dim occurrences As ULong = OperatingDuration.Count

            Dim opCost As Decimal = OperationalCost
            ' Occurrences is always listed, even when it is zero. Cost and the operating-time
            ' breakdown are added only when at least one operating period exists, which keeps
            ' empty min, max and mean values out of the entries.
            pe.AddSubProperty("Occurrences", occurrences, otCat, "The number of operating periods that occurred.")
            If occurrences > 0 Then
                Dim currencyStyle As PropertyStyle = New PropertyStyle("", "$#,##0.## per Year", "")
                pe.AddSubProperty("Operational Cost", opCost, otCat, "The annual cost of operation of this asset.", currencyStyle)
                ' The "Operating Time" entry has no value of its own; it is a parent node for the
                ' min, max, average, standard deviation and total children.
                Dim opTime As PropertyEntry = pe.AddSubProperty("Operating Time", Nothing, otCat)
                Dim minTimeB As Double = OperatingDuration.Min
                opTime.AddSubProperty("Min", minTimeB, "", $"The minimum amount of operating time recorded for this asset for any {UtilFuncs.OutageOrDeployment(False)}", PropertyEntry.HOURS_STYLE)
                Dim maxTimeB As Double = OperatingDuration.Max
                opTime.AddSubProperty("Max", maxTimeB, "", $"The maximum amount of operating time recorded for this asset for any {UtilFuncs.OutageOrDeployment(False)}", PropertyEntry.HOURS_STYLE)
                Dim meanTimeB As Double = OperatingDuration.Mean
                opTime.AddSubProperty("Average", meanTimeB, "", $"The average amount of operating time recorded for this asset for all {UtilFuncs.OutageOrDeployment(False)}s", PropertyEntry.HOURS_STYLE)
                Dim varianceTimeB As Double = OperatingDuration.StandardDeviation
                opTime.AddSubProperty("Standard Deviation", varianceTimeB, "", $"The standard deviation of all operating time recorded for this asset for all {UtilFuncs.OutageOrDeployment(False)}s", PropertyEntry.HOURS_STYLE)
                Dim sumTimeB As Double = OperatingDuration.Sum
                opTime.AddSubProperty("Total", sumTimeB, "", $"The sum of all operating time recorded for this asset for all {UtilFuncs.OutageOrDeployment(False)}s", PropertyEntry.HOURS_STYLE)
            End If

        End Sub

        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' These keys must match the tags read by the deserialization constructor, which looks
            ' up "_opCost" and "_opStats".
            info.AddValue("_opCost", Me.OperationalCost)
            info.AddValue("_opStats", Me._opStats)

        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies both layers: the base chain takes the unreliable statistics, copy is passed as
        ''' IOperableStatistics for the durations, and the cost is copied directly.
        ''' </summary>
        Public Sub New(ByVal copy As UnreliableOperableStatistics)
            MyBase.New(copy)
            _opStats = New OperableStatistics(copy)
            OperationalCost = copy.OperationalCost

        End Sub

        ''' <summary>
        ''' Calls the parameterless base constructor, so only the operating durations are taken from
        ''' copy and OperationalCost stays 0.
        ''' </summary>
        Public Sub New(ByVal copy As IOperableStatistics)
            _opStats = New OperableStatistics(copy)
        End Sub

        ''' <summary>
        ''' Copies only the unreliable layer. _opStats keeps its empty field initializer and
        ''' OperationalCost stays 0.
        ''' </summary>
        Public Sub New(ByVal copy As IUnreliableStatistics)
            MyBase.New(copy)
        End Sub

#Region "DESERIALIZATION CONSTRUCTORS"

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' OperationalCost is a property passed ByRef, so VB copies it in and writes it back
            ' through the setter after the call. On a miss the original 0 is written back.
            ExtractStructValue(Of Decimal)(OperationalCost, "_opCost", info)
            ExtractClassValue(Of OperableStatistics)(_opStats, "_opStats", info)
        End Sub

#End Region

    End Class
