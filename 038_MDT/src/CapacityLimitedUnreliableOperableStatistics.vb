' Adds operating-period statistics and an annual operating cost to the capacity-limited unreliable
' statistics base. Operating and non-operating duration summaries live in one private
' OperableStatistics object. The IOperableStatistics getters and setters all delegate to that
' object, and CopyFrom replaces it wholesale. The property-entry loader fills a property entry in
' three passes: failure statistics, then operating statistics, then capacity-limited statistics.
' The cost and the operating statistics are written to serialization info under "_opCost" and
' "_opStats", and both the copy constructor and the deserializing constructor restore them.
Option Explicit On

Imports MDT.MarshalByRefObjectExt

<Serializable> _
Public MustInherit Class CapacityLimitedUnreliableOperableStatistics : Inherits CapacityLimitedUnreliableStatistics : Implements IOperableStatistics

    ''' <summary>
    ''' Gets or sets the annual cost of operation for this facility.
    ''' </summary>
    Public Property OperationalCost() As Decimal = 0D

    ''' <summary>
    ''' Excluded from JSON because the whole _opStats object is serialized under "OpStats", which
    ''' already carries these durations.
    ''' </summary>
    <Json.Serialization.JsonIgnore> _
    Public ReadOnly Property NonOperatingDuration() As MinMaxSumVariance Implements IOperableStatistics.NonOperatingDuration
        Get
            Return _opStats.NonOperatingDuration
        End Get
    End Property

    ''' <summary>
    ''' Forwards the six summary values into the shared _opStats, so a later CopyFrom discards
    ''' whatever was set here.
    ''' </summary>
    Public Sub SetNonOperatingDurationStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal immediateMean As Double, ByVal variance As Double) Implements IOperableStatistics.SetNonOperatingDurationStatistics
        _opStats.SetNonOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
    End Sub

    <Json.Serialization.JsonIgnore> _
    Public ReadOnly Property OperatingDuration() As MinMaxSumVariance Implements IOperableStatistics.OperatingDuration
        Get
            Return _opStats.OperatingDuration
        End Get
    End Property

    Public Sub SetOperatingDurationStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal immediateMean As Double, ByVal variance As Double) Implements IOperableStatistics.SetOperatingDurationStatistics
        _opStats.SetOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
    End Sub

    Public Sub SetOperationalCost(ByVal opCost As Decimal) Implements IOperableStatistics.SetOperationalCost
        Me.OperationalCost = opCost
    End Sub

    ''' <summary>
    ''' Swaps in a new OperableStatistics built from the source; OperationalCost is left unchanged
    ''' and needs its own SetOperationalCost call.
    ''' </summary>
    Public Sub CopyFrom(ByVal fromStats As IOperableStatistics) Implements IOperableStatistics.CopyFrom
        Me._opStats = New OperableStatistics(fromStats)
    End Sub

    ''' <summary>
    ''' Single store behind both duration properties, created with the instance so the delegating
    ''' members have a target on a default instance.
    ''' </summary>
    <Json.Serialization.JsonPropertyName("OpStats")> _
    Private _opStats As New OperableStatistics

    ''' <summary>
    ''' Entries land on pe in a fixed order: unreliable statistics under dtCat, then operating
    ''' statistics under otCat, then capacity-limited statistics from puStats; FMT is only passed
    ''' through to the first call.
    ''' </summary>
    Public Overridable Sub LoadCapacityLimitedUnreliableOperableStatisticsPropertyEntries(Of FMT As FailureMode)(ByVal unrel As IUnreliable(Of FMT), ByVal spec As IUnreliable(Of FailureMode), ByVal puStats As PowerUtilityStatistics, ByVal pe As PropertyEntry, Optional ByVal dtCat As String = "Failure Statistics", Optional ByVal otCat As String = "Operating Statistics")
        Me.LoadUnreliableStatProperties(Of FMT)(unrel, spec, pe, dtCat)

        LoadOperatingPropertyEntries(pe, otCat)

        LoadCapacityLimitedStatProperties(puStats, pe)
    End Sub

    ''' <summary>
    ''' Adds properties to the provided property entry.
    ''' </summary>
    Public Overridable Sub LoadOperatingPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal otCat As String = "Operating Statistics") Implements IOperableStatistics.LoadOperatingPropertyEntries
        Dim peOpOcc As PropertyEntry
        Dim peOpCost As PropertyEntry
        Dim peOpDur As PropertyEntry = Nothing
        Dim r As UInt64
        Dim opCost As Decimal

        With Me
            ' With no operating summary nothing is added, not even the Occurrences entry.
            If .OperatingDuration Is Nothing Then Exit Sub

            ' r is the number of recorded operating periods; Occurrences is added even when r is
            ' 0.
            r = .OperatingDuration.Count
            opCost = .OperationalCost

            peOpOcc = pe.AddSubProperty("Occurrences", r, otCat,
                                       "The number of operating periods that occurred.")
            ' With r = 0 only Occurrences appears; with r = 3, for example, pe gains Occurrences,
            ' Operational Cost and an Operating Time group holding five children.
            If r > 0 Then
                Dim s As New PropertyStyle("", "$#,##0.## per Year")
                peOpCost = pe.AddSubProperty("Operational Cost", opCost, otCat,
                                             "The annual cost of operation of this asset.", s)
                ' Grouping entry with no value of its own; the hour-styled summary figures below
                ' are attached to it rather than to pe.
                peOpDur = pe.AddSubProperty("Operating Time", Nothing, otCat)

                With .OperatingDuration
                    peOpDur.AddSubProperty("Min", .Min, "", "The minimum amount of operating time recorded for this asset for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.HOURS_STYLE)
                    peOpDur.AddSubProperty("Max", .Max, "", "The maximum amount of operating time recorded for this asset for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.HOURS_STYLE)
                    peOpDur.AddSubProperty("Average", .Mean, "", "The average amount of operating time recorded for this asset for all " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.HOURS_STYLE)
                    peOpDur.AddSubProperty("Standard Deviation", .StandardDeviation, "", "The standard deviation of all operating time recorded for this asset for all " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.HOURS_STYLE)
                    peOpDur.AddSubProperty("Total", .Sum, "", "The sum of all operating time recorded for this asset for all " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.HOURS_STYLE)
                End With

            End If
        End With

    End Sub

#Region "Serialization"

    ''' <summary>
    ''' Base state is written first, then the cost and operating statistics under the keys the
    ''' deserializing constructor reads back.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("_opCost", _OperationalCost)
        info.AddValue("_opStats", _opStats)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal copy As CapacityLimitedUnreliableOperableStatistics)
        MyBase.New(copy)
        ' Uses the same OperableStatistics constructor as CopyFrom, fed the source object itself
        ' through its IOperableStatistics members; the cost is copied separately on the next line.
        Me._opStats = New OperableStatistics(copy)
        Me.OperationalCost = copy.OperationalCost
    End Sub

    ''' <summary>
    ''' Restores base state first, then the cost into the auto-property backing field and the
    ''' operating statistics, using the keys GetObjectData writes.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ExtractStructValue(Of Decimal)(Me._OperationalCost, "_opCost", info, True)
        ExtractClassValue(Of OperableStatistics)(Me._opStats, "_opStats", info, True)
    End Sub

#End Region

End Class
