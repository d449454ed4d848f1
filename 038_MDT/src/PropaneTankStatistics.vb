' Keeps per-tank propane statistics on top of the base Statistics: a fuel-used summary and a
' fuel-level histogram. The fuel-used summary is replaced as a whole through
' SetQuantityUsedStatistics, not accumulated here. LoadPropertyEntries publishes both, and the
' copy and serialization paths carry the same two fields.
Imports System.Runtime.Serialization

<Serializable>
Public Class PropaneTankStatistics
Inherits Statistics

#Region "Statistics"

''' <summary>
''' Starts as an all-zero summary, so reports show zeros until SetQuantityUsedStatistics is called.
''' </summary>
Dim _quantityUsed As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

Public Property FuelLevel As New HistogramStat


Public Sub SetQuantityUsedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
  _quantityUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
End Sub

Public ReadOnly Property QuantityUsed As MinMaxSumVariance
  Get
    Return _quantityUsed
  End Get
End Property

#End Region
Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, puStats As PowerUtilityStatistics)
  pe.AddSubProperty("Total Fuel Used", QuantityUsed.Sum, "Fuel Usage",
                    "The total amount of fuel delivered to engines from this propane tank.",
                    PropertyEntry.GALLON_STYLE)
  pe.AddSubProperty("Average Fuel Used", QuantityUsed.Mean, "Fuel Usage",
                    "The total amount of fuel delivered to engines from this propane tank averaged over " & UtilFuncs.OutageOrDeployment & "s.",
                    PropertyEntry.GAL_PER_OUTAGE_STYLE)

  ' The summed outage duration is passed to WriteHistogram together with the fuel-level histogram.
  Dim oDur As Double = puStats.OutageDuration.Sum

  UtilFuncs.WriteHistogram(FuelLevel, pe, "Fuel Level", oDur, "0.00%", PropertyEntry.PCT2_STYLE, "Histogram (% of " & UtilFuncs.DBTOrDeployment & " Time)")

End Sub

Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
  MyBase.GetObjectData(info, context)
  info.AddValue("_quantityUsed", _quantityUsed)
  ' The key names here must match those read in the deserialization constructor; FuelLevel is
  ' stored under "_fuelLevel", not its property name.
  info.AddValue("_fuelLevel", FuelLevel)
End Sub

Public Sub New()
  'default
End Sub

Public Sub New(copy As PropaneTankStatistics)
  MyBase.New(copy)
  ' New objects are built from the source's values rather than reusing its references.
  _quantityUsed = New MinMaxSumVariance(copy._quantityUsed)
  FuelLevel = New HistogramStat(copy.FuelLevel)
End Sub

' Deserialization constructor.
Protected Sub New(info As SerializationInfo, context As StreamingContext)
  MyBase.New(info, context)
  ExtractClassValue(_quantityUsed, "_quantityUsed", info)
  ExtractClassValue(FuelLevel, "_fuelLevel", info)
End Sub


End Class
