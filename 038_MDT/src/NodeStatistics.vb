' Holds one weighted voltage moment for a node, exposes it through IVoltageStatistics, and formats
' it as property entries or report text. SetVoltageStatistics replaces the moment, while
' HasVoltageResults and the reports read it. Binary serialization stores the moment under
' "_voltage" after the base data. The site-aware report builds the plain report and swaps its
' header for one that counts the site's outage-duration entries.
Imports Common
Imports System.Runtime.Serialization
Imports System.Text

<Serializable()>
Public Class NodeStatistics
    Inherits Statistics
    Implements IVoltageStatistics
#Region "Members"
#Region "Persisted Quantities"
#End Region ' Persisted Quantities
#Region "Computed Quantities"
#End Region ' Computed Quantities
#End Region ' Members

#Region "Properties"

#Region "Voltage Regulation"
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry) Implements IVoltageStatistics.LoadPropertyEntries
        UtilFuncs.GetVoltageStatisticProperties(Me, pe)
    End Sub

    ''' <summary>
    ''' Replaces the stored moment wholesale with the eight values as given; earlier results are
    ''' discarded, not merged.
    ''' </summary>
    Public Sub SetVoltageStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double,
                                    ByVal count As ULong, ByVal sumOfWeights As Double, ByVal weightedSum As Double,
                                    ByVal weightedMean As Double, ByVal weightedVariance As Double) Implements IVoltageStatistics.SetVoltageStatistics
        _voltage = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Starts all zero, so HasVoltageResults is False and the report shows zeros until
    ''' SetVoltageStatistics runs.
    ''' </summary>
    Private _voltage As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0, 0.0R, 0.0R, 0.0R, 0.0R)
    Public ReadOnly Property Voltage() As MinMaxWMeanMoment Implements IVoltageStatistics.Voltage
        Get
            Return _voltage
        End Get
    End Property


    ''' <summary>
    ''' The key "_voltage" must match the one the protected constructor extracts, or stored data
    ''' cannot be read back.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("_voltage", _voltage)
    End Sub

    ''' <summary>
    ''' Reads the base data first, in the same order GetObjectData wrote it, then extracts the
    ''' voltage moment by its key.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        MyBase.New(info, context)

        ExtractClassValue(_voltage, "_voltage", info, False)
    End Sub

    ''' <summary>
    ''' Same layout as the load-section report, but without html wrapping: a header, a rule in HTML
    ''' mode, then Mean, Min and Max rounded to 3 decimals. The weighted standard deviation comes
    ''' last, with no trailing newline.
    ''' </summary>
    Public Overridable ReadOnly Property VoltageReport(Optional unitSys As Units.Managed.System = Nothing,
                                            Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            Dim newLine As String = Util.UtilFuncs.HTML.Newline(inHTML, 1)
            Dim tab As String = Util.UtilFuncs.HTML.Tab(inHTML, 1)


            If (unitSys Is Nothing) Then unitSys = Driver.Units.WNTR
            Dim voltageUnitStr As String = " " & unitSys.UnitOf(Units.Managed.DimensionManager.Voltage).ToUnitString(inHTML)

            Dim str As New System.Text.StringBuilder


            str.Append(Util.UtilFuncs.HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
            If inHTML Then str.Append("<hr>")

            Dim mean As Double = Math.Round(_voltage.Mean, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Mean: ", inHTML)).Append(mean).Append(voltageUnitStr).Append(newLine)

            Dim min As Double = Math.Round(_voltage.Min, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Min: ", inHTML)).Append(min).Append(voltageUnitStr).Append(newLine)

            Dim max As Double = Math.Round(_voltage.Max, 3)
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Max: ", inHTML)).Append(max).Append(voltageUnitStr).Append(newLine)

            Dim sd As String = UtilFuncs.NaNValueStr(_voltage.WeightedStandardDeviation, Function(v) Math.Round(v, 3).ToString(), "----")
            str.Append(tab).Append(Util.UtilFuncs.HTML.Bold("Standard Deviation: ", inHTML)).Append(sd).Append(voltageUnitStr)

            Return str.ToString
        End Get
    End Property
    Public Overridable ReadOnly Property VoltageReport(realSite As SiteRealization, Optional unitSys As Units.Managed.System = Nothing,
                                            Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            ' Replace depends on GetHeaderText() giving the exact header the other overload wrote.
            ' An override that changes that header leaves it untouched here.
            Return VoltageReport(unitSys, inHTML).Replace(GetHeaderText(), GetHeaderText(realSite))
        End Get
    End Property

    Private Shared Function GetHeaderText(Optional ByVal realSite As SiteRealization = Nothing) As String
        Dim res As String = "Voltage Statistics:"
        If realSite Is Nothing Then ' short (or no) header..
            Return res
        End If
        ' Each entry in the site's OutageDuration counts as one DBT occurrence in the header.
        Dim numDBTs = realSite.PowerUtilityStatistics.OutageDuration.Count

        Return res & " (" & Util.UtilFuncs.MakePluralPhrase("DBT Occurrence", numDBTs, False, True) & ")"
    End Function
    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property HasVoltageResults As Boolean Implements IVoltageStatistics.HasVoltageResults
        Get
            ' A moment with Count 0, including the default one, counts as having no results.
            Return _voltage.Count > 0
        End Get
    End Property

#End Region ' Voltage Regulation

#End Region ' Properties

#Region "Methods"

    Public Sub New()
        MyBase.new()
    End Sub

#Region "Copyable(Of NodeStatistics)"

    ''' <summary>
    ''' Only the base part of the BusStatistics is copied. _voltage keeps its all-zero start, so the
    ''' new object reports no voltage results.
    ''' </summary>
    Public Sub New(ByVal copy As BusStatistics)
        MyBase.New(copy)
    End Sub

#End Region ' Copyable(Of NodeStatistics)

#End Region ' Methods

End Class
