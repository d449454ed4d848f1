' Holds per-tank diesel statistics: a fuel-level histogram and a min/max/sum/variance summary of
' the fuel quantity drawn. LoadPropertyEntries turns these into "Fuel Usage" entries and a
' fuel-level histogram whose time base is the utility's total outage duration. Both values are
' serialized under "_quantityUsed" and "_fuelLevel", and the copy constructor rebuilds them as new
' objects.
Option Explicit On

Imports MDT.MarshalByRefObjectExt

<Serializable> _
Public Class DieselTankStatistics : Inherits Statistics

    Private _FuelLevel As New HistogramStat
    Public Property FuelLevel As HistogramStat
        Get
            Return _FuelLevel
        End Get
        Set(value As HistogramStat)
            _FuelLevel = value
        End Set
    End Property

#Region "Fuel Used"

    ''' <summary>
    ''' Starts as a zero summary with count 0, so reading QuantityUsed before any set yields zeros
    ''' instead of Nothing.
    ''' </summary>
    Private _quantityUsed As New MinMaxSumVariance(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R)

    ''' <summary>
    ''' Replaces the whole summary with a new object rather than updating the existing one.
    ''' </summary>
    Public Sub SetQuantityUsedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal immediateMean As Double, ByVal variance As Double)
        Me._quantityUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public ReadOnly Property QuantityUsed() As MinMaxSumVariance
        Get
            Return _quantityUsed
        End Get
    End Property

#End Region

    Public Overridable Sub LoadPropertyEntries(ByVal pe As PropertyEntry, ByVal puStats As PowerUtilityStatistics)
        pe.AddSubProperty("Total Fuel Used", QuantityUsed.Sum, "Fuel Usage",
                          "The total amount of fuel delivered to engines from this diesel tank.",
                          PropertyEntry.GALLON_STYLE)
        pe.AddSubProperty("Average Fuel Used", QuantityUsed.Mean, "Fuel Usage",
                          "The total amount of fuel delivered to engines from this diesel tank averaged over " & UtilFuncs.OutageOrDeployment & "s.",
                          PropertyEntry.GAL_PER_OUTAGE_STYLE)

        ' Total outage duration from puStats is handed to WriteHistogram as the time base for the
        ' percentage-of-time histogram named in the last argument.
        Dim totalDur As Double = puStats.OutageDuration.Sum
        UtilFuncs.WriteHistogram(Me.FuelLevel, pe, "Fuel Level", totalDur, "0.00%", PropertyEntry.PCT2_STYLE,
                                 "Histogram (% of " & UtilFuncs.DBTOrDeployment & " Time)")
    End Sub

#Region "Serialization"

    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("_quantityUsed", Me._quantityUsed)
        info.AddValue("_fuelLevel", Me.FuelLevel)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal copy As DieselTankStatistics)
        MyBase.New(copy)
        ' Builds fresh summary and histogram instances from the source's values instead of sharing
        ' the source's objects.
        Me._quantityUsed = New MinMaxSumVariance(copy._quantityUsed)
        Me._FuelLevel = New HistogramStat(copy._FuelLevel)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)

        ExtractClassValue(Of MinMaxSumVariance)(Me._quantityUsed, "_quantityUsed", info, False)
        ExtractClassValue(Of HistogramStat)(Me.FuelLevel, "_fuelLevel", info, False)
    End Sub

#End Region

End Class
