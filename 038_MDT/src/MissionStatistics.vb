Imports System.Text
Imports Common
Imports Common.Util

''' <summary>
''' The service a mission or a mission function received during a reliability simulation: the
''' fraction of time it was served (overall and after the startup of the backup supply), the
''' statistics of the outages it suffered and those outages binned by time of year.
''' </summary>
<Serializable>
Public MustInherit Class MissionStatisticBase

    Private _outageDuration As New MinMaxMeanStat(0, 0, 0, 0)
    Private ReadOnly _dropData As New List(Of Pair(Of Double, MinMaxMeanStat))()

    ''' <summary>The fraction of the simulated time (0 to 1) in which the item was served.</summary>
    Public Property TotalAvailability As Double = 1.0

    ''' <summary>
    ''' The fraction of the simulated time (0 to 1) in which the item was served, not counting the
    ''' time needed to start up the backup supply after each outage began.
    ''' </summary>
    Public Property PostStartupAvailability As Double = 1.0

    ''' <summary>The statistics of the durations of the outages the item suffered (hours).</summary>
    Public ReadOnly Property OutageDuration As MinMaxMeanStat
        Get
            Return _outageDuration
        End Get
    End Property

    ''' <summary>
    ''' The outages binned by the hour of the year at which they began: the bin's hour and the
    ''' statistics of the durations of the outages in the bin.
    ''' </summary>
    Public ReadOnly Property DropData As IEnumerable(Of Pair(Of Double, MinMaxMeanStat))
        Get
            Return _dropData
        End Get
    End Property

    Public ReadOnly Property HasDropData As Boolean
        Get
            Return _dropData.Exists(Function(p) p.Second.Count > 0)
        End Get
    End Property

    Public Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong)
        _outageDuration = New MinMaxMeanStat(min, max, sum, count)
    End Sub

    Public Sub AddDropDataRecord(binVal As Double, min As Double, max As Double, sum As Double, count As ULong)
        _dropData.Add(Common.Util.UtilFuncs.MakePair(binVal, New MinMaxMeanStat(min, max, sum, count)))
    End Sub

    ''' <summary>
    ''' Adds the service statistics to <paramref name="pe"/>. <paramref name="kind"/> names the kind of
    ''' item ("Mission", "Mission Function") in the descriptions.
    ''' </summary>
    Public Overridable Sub LoadPropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry, kind As String)
        pe.AddSubProperty("Availability", TotalAvailability, "Service", $"The fraction of time the {kind.ToLower()} was served.", PropertyEntry.PCT6_STYLE)
        pe.AddSubProperty("Post-Startup Availability", PostStartupAvailability, "Service",
                          $"The fraction of time the {kind.ToLower()} was served once backup generation had started.", PropertyEntry.PCT6_STYLE)

        If _outageDuration.Count > 0 Then
            Dim outPE As PropertyEntry = pe.AddSubProperty("Outages", _outageDuration.Count, "Service")
            outPE.AddSubProperty("Min", _outageDuration.Min, , , PropertyEntry.HOURS_STYLE)
            outPE.AddSubProperty("Average", _outageDuration.Mean, , , PropertyEntry.HOURS_STYLE)
            outPE.AddSubProperty("Max", _outageDuration.Max, , , PropertyEntry.HOURS_STYLE)
            outPE.AddSubProperty("Total", _outageDuration.Sum, , , PropertyEntry.HOURS_STYLE)
            ' The share of the utility outages in which this item lost service.
            If puStats IsNot Nothing AndAlso puStats.OutageDuration.Count > 0 Then
                outPE.AddSubProperty(UtilFuncs.DBTOrDeployment(True) & " Occurrences w/ Loss", CDbl(_outageDuration.Count) / puStats.OutageDuration.Count, , , PropertyEntry.PCT2_STYLE)
            End If
        End If

        If HasDropData Then
            Dim dropPE As PropertyEntry = pe.AddSubProperty("Drop Statistics", Nothing, "Service")
            For Each dataPair As Pair(Of Double, MinMaxMeanStat) In _dropData
                Dim binPE As PropertyEntry = dropPE.AddSubProperty(UtilFuncs.HrsToMonthOfYear(dataPair.First), dataPair.Second.Count & " Drops Total")
                binPE.AddSubProperty("Min", dataPair.Second.Min, , , PropertyEntry.HOURS_STYLE)
                binPE.AddSubProperty("Average", dataPair.Second.Mean, , , PropertyEntry.HOURS_STYLE)
                binPE.AddSubProperty("Max", dataPair.Second.Max, , , PropertyEntry.HOURS_STYLE)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A short report of the service statistics, in HTML or in plain text.
    ''' </summary>
    Public Overridable Function Report(realSite As SiteRealization, Optional inHtml As Boolean = True) As String
        Dim nl As String = If(inHtml, "<br/>", Environment.NewLine)
        Dim sb As New StringBuilder()
        sb.Append("Availability: ").Append(TotalAvailability.ToString("0.######%")).Append(nl)
        sb.Append("Post-Startup Availability: ").Append(PostStartupAvailability.ToString("0.######%")).Append(nl)
        If _outageDuration.Count > 0 Then
            sb.Append("Outages: ").Append(_outageDuration.Count).Append(nl)
            sb.Append("Outage Duration (hours): min ").Append(_outageDuration.Min.ToString("#,##0.##")).
               Append(", average ").Append(_outageDuration.Mean.ToString("#,##0.##")).
               Append(", max ").Append(_outageDuration.Max.ToString("#,##0.##")).Append(nl)
        Else
            sb.Append("No outages").Append(nl)
        End If
        Return sb.ToString()
    End Function

    Protected Sub New()
    End Sub

    Protected Sub New(copy As MissionStatisticBase)
        TotalAvailability = copy.TotalAvailability
        PostStartupAvailability = copy.PostStartupAvailability
        _outageDuration = New MinMaxMeanStat(copy._outageDuration)
        For Each p In copy._dropData
            _dropData.Add(Common.Util.UtilFuncs.MakePair(p.First, New MinMaxMeanStat(p.Second)))
        Next
    End Sub

End Class

''' <summary>
''' The service statistics of a mission.
''' </summary>
<Serializable>
Public Class MissionStatistics
    Inherits MissionStatisticBase

    Public Sub New()
    End Sub

    Public Sub New(copy As MissionStatistics)
        MyBase.New(copy)
    End Sub

End Class

''' <summary>
''' The service statistics of a mission function.
''' </summary>
<Serializable>
Public Class MissionFunctionStatistics
    Inherits MissionStatisticBase

    Public Sub New()
    End Sub

    Public Sub New(copy As MissionFunctionStatistics)
        MyBase.New(copy)
    End Sub

End Class
