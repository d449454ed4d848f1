' Holds duration statistics for operating and non-operating periods, plus an annual operational
' cost, for a component. It exposes these for reporting and for persistence. The Set methods
' replace each MinMaxSumVariance wholesale with a summary built from figures the caller has
' already computed, so callers pass a full summary rather than adding samples one at a time.
' LoadOperatingPropertyEntries reads the operating summary and the cost into a PropertyEntry tree.
' CopyFrom, the copy constructor and the serialization pair move the same three values between
' instances. PathStatistics, at the end, adds only constructors to Statistics.
Imports System.Math
Imports Common.Util.UtilFuncs.HTML
''' <summary>
''' OperableStatistics represents the statistics related to operation of a component within a site
''' </summary>
''' <remarks>Contrast with NonOperableStatistics for components that serve no active operational function at the site, such as distribution lines, outside sources of power, and the facility as a whole.</remarks>
<Serializable()> _
Public Class OperableStatistics
    Inherits Statistics
    Implements IOperableStatistics

    Public Property OperationalCost As Decimal = 0
    ''' <summary>
    ''' Both duration summaries start as all-zero instances, so Count is 0 and the property loader
    ''' shows only the occurrence row until a Set method runs.
    ''' </summary>
    Private _opTime As New MinMaxSumVariance(0, 0, 0, 0, 0, 0) 'data for times of periods in the Operating state
    Private _nonOpTime As New MinMaxSumVariance(0, 0, 0, 0, 0, 0) 'data for times of periods in a non-Operating state
    ''' <summary>
    ''' Replaces the summary rather than merging into it, so any earlier operating-duration data is
    ''' discarded. Here count is the number of periods, and the mean and variance are supplied by
    ''' the caller alongside sum and count.
    ''' </summary>
    Public Sub SetOperatingDurationStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double) Implements IOperableStatistics.SetOperatingDurationStatistics
        _opTime = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetNonOperatingDurationStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double) Implements IOperableStatistics.SetNonOperatingDurationStatistics
        _nonOpTime = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    ''' <summary>
    ''' Kept as a method, alongside the public property setter, so callers working through
    ''' IOperableStatistics can set the cost.
    ''' </summary>
    Public Sub SetOperationalCost(opCost As Decimal) Implements IOperableStatistics.SetOperationalCost
        OperationalCost = opCost
    End Sub

    Public ReadOnly Property OperatingDuration() As MinMaxSumVariance Implements IOperableStatistics.OperatingDuration
        Get
            Return _opTime
        End Get
    End Property
    Public ReadOnly Property NonOperatingDuration() As MinMaxSumVariance Implements IOperableStatistics.NonOperatingDuration
        Get
            Return _nonOpTime
        End Get
    End Property
    ''' <summary>
    ''' The Occurrences row is always written. The cost row and the Operating Time group follow only
    ''' when at least one operating period was counted, so a component with Count 0 shows a single
    ''' row. Only OperatingDuration is read here; NonOperatingDuration is never reported by this
    ''' method.
    ''' </summary>
    Public Overridable Sub LoadOperatingPropertyEntries(pe As PropertyEntry, Optional otCat As String = "Operating Statistics") Implements IOperableStatistics.LoadOperatingPropertyEntries
        Dim numOccurrences As ULong = OperatingDuration.Count

        Dim opCost As Decimal = OperationalCost

        pe.AddSubProperty("Occurrences", numOccurrences, otCat, "The number of operating periods that occurred.", Nothing, Nothing, Nothing)
        If numOccurrences > 0 Then
            ' Formats the cost as currency per year; for example, 12345.5 shows as $12,345.5 per
            ' Year.
            Dim rateStyle As New PropertyStyle("", "$#,##0.## per Year", "")
            pe.AddSubProperty("Operational Cost", opCost, otCat, "The annual cost of operation of this asset.", rateStyle, Nothing, Nothing)

            ' The group row carries no value. Its children are added to the entry that
            ' AddSubProperty returns, each with an empty category. Their descriptions use the
            ' singular OutageOrDeployment(False) term and add an s where a plural is meant.
            With pe.AddSubProperty("Operating Time", Nothing, otCat, "", Nothing, Nothing, Nothing)
                Dim mymin As Double = OperatingDuration.Min
                .AddSubProperty("Min", mymin, "", "The minimum amount of operating time recorded for this asset for any " & OutageOrDeployment(False), PropertyEntry.HOURS_STYLE, Nothing, Nothing)

                Dim mymax As Double = OperatingDuration.Max
                .AddSubProperty("Max", mymax, "", "The maximum amount of operating time recorded for this asset for any " & OutageOrDeployment(False), PropertyEntry.HOURS_STYLE, Nothing, Nothing)

                Dim theMean As Double = OperatingDuration.Mean
                .AddSubProperty("Average", theMean, "", "The average amount of operating time recorded for this asset for all " & OutageOrDeployment(False) & "s", PropertyEntry.HOURS_STYLE, Nothing, Nothing)

                Dim stdDev As Double = OperatingDuration.StandardDeviation
                .AddSubProperty("Standard Deviation", stdDev, "", "The standard deviation of all operating time recorded for this asset for all " & OutageOrDeployment(False) & "s", PropertyEntry.HOURS_STYLE, Nothing, Nothing)

                Dim sum As Double = OperatingDuration.Sum
                .AddSubProperty("Total", sum, "", "The sum of all operating time recorded for this asset for all " & OutageOrDeployment(False) & "s", PropertyEntry.HOURS_STYLE, Nothing, Nothing)
            End With
        End If
    End Sub

    Public Sub CopyFrom(fromStats As IOperableStatistics) Implements IOperableStatistics.CopyFrom
        ' Builds new MinMaxSumVariance instances from the source's summaries instead of keeping
        ' the source's references.
        _opTime = New MinMaxSumVariance(fromStats.OperatingDuration)
        _nonOpTime = New MinMaxSumVariance(fromStats.NonOperatingDuration)
        ' IOperableStatistics only sets the cost, so it is read from the two classes that keep one.
        If TypeOf fromStats Is OperableStatistics Then
            OperationalCost = DirectCast(fromStats, OperableStatistics).OperationalCost
        ElseIf TypeOf fromStats Is CapacityLimitedUnreliableOperableStatistics Then
            OperationalCost = DirectCast(fromStats, CapacityLimitedUnreliableOperableStatistics).OperationalCost
        End If
    End Sub

#Region "Serialization"
    ''' <summary>
    ''' Base data is written first. The three keys written here must match the ones the
    ''' deserializing constructor reads.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("_opCost", OperationalCost)
        info.AddValue("_opTime", _opTime)
        info.AddValue("_nonOpTime", _nonOpTime)
    End Sub
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                                         context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' The key _opCost holds the OperationalCost property; the duration keys match the field
        ' names.
        ExtractStructValue(OperationalCost, "_opCost", info, False)
        ExtractClassValue(_opTime, "_opTime", info, False)
        ExtractClassValue(_nonOpTime, "_nonOpTime", info, False)
    End Sub
#End Region 'Serialization

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Statistics copies the base state first. CopyFrom then fills in the durations and, for the
    ''' two concrete types it checks, the cost. Any other IOperableStatistics source leaves the cost
    ''' at 0.
    ''' </summary>
    Public Sub New(copy As IOperableStatistics)
        MyBase.New(copy)
        CopyFrom(copy)
    End Sub
#End Region

End Class
<Serializable()> _
Public Class PathStatistics
    Inherits Statistics
#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Takes a PowerflowStatistics source but hands it only to the Statistics base, so only
    ''' base-level state is carried over.
    ''' </summary>
    Public Sub New(copy As PowerflowStatistics)
        MyBase.New(copy)
    End Sub
#End Region
#Region "Serialization"
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                                         context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region 'Serialization
End Class
