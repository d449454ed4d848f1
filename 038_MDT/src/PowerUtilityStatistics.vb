Imports System.Math
''' <summary>
''' PowerUtilityStatistics represents those statistics that primarily deal with the power utility, DBTs, and outages of the utility
''' </summary>
''' <remarks>Since PowerUtilityStatistics are more fundamentally tied to the power utility's outages than the other components, this class provides a variety of useful values to track at the level of the power utility.</remarks>
<Serializable()> _
Public Class PowerUtilityStatistics
    Inherits UnreliableOperableStatistics
    ''' <summary>
    ''' Bins are mapped to months of the year when the histogram is written out. The data is saved
    ''' under the "_toyHist" key.
    ''' </summary>
    Public Property TimeOfYearHistogram As New HistogramStat ' partitions into months
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization)
        'Find total simulated time
        pe.AddSubProperty("Total Sim Time", OperationalDuration.Sum + OutageDuration.Sum, "", "", PropertyEntry.HOURS_STYLE, Nothing, Nothing)
        Dim hapPE As PropertyEntry = Nothing

        'Things in OutageStats
        LoadUnreliableStatProperties(Of DesignBasisThreat)(sr.Site.PowerUtility, Nothing, pe, "DBT Outage Statistics")
        ' Finds the group by the exact name passed just above. If the names differ, hapPE is
        ' Nothing.
        hapPE = FindSubProp(pe, "DBT Outage Statistics")
        ' The histogram section is added only when there is data to show.
        If TimeOfYearHistogram.Data.Count > 0 Then
            WriteHistogram(TimeOfYearHistogram, hapPE, OutageOrDeployment(True) & " Time of Year", 1, Function(t) HrsToMonthOfYear(t), Nothing, "Month of year Histogram (# of Occurrences)", String.Empty)
        End If
    End Sub
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("_toyHist", TimeOfYearHistogram)
    End Sub
    ''' <summary>
    ''' Searches only direct children and returns the first exact name match, or Nothing if there is
    ''' none.
    ''' </summary>
    Private Shared Function FindSubProp(inPE As PropertyEntry, name As String) As PropertyEntry
        For Each spe As PropertyEntry In inPE.SubProperties
            If spe.Name = name Then Return spe
        Next
        Return Nothing
    End Function

#Region "Constructor"
    Public Sub New()
    End Sub
    Public Sub New(copy As IUnreliableStatistics)
        MyBase.New(copy)
    End Sub
    Public Sub New(copy As UnreliableOperableStatistics)
        MyBase.New(copy)
    End Sub
    Public Sub New(copy As PowerUtilityStatistics)
        MyBase.New(copy)
        TimeOfYearHistogram = New HistogramStat(copy.TimeOfYearHistogram)
    End Sub
#End Region 'Constructor

#Region "Serialization"
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                                         context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ExtractClassValue(TimeOfYearHistogram, "_toyHist", info, False)
    End Sub
#End Region 'Serialization
End Class
