Imports Common

''' <summary>
'''   Statistics related to the operation of Reservoir, that can never fail, but have an end limit
''' </summary>
<Serializable> Public Class WaterReservoirStatistics
  Inherits OperableStatistics

#Region "Member Variables"

  ''' <summary>
  ''' Demand drawn from the reservoir. It is Nothing until SetDemandStatistics is called.
  ''' </summary>
  Private _demand As MinMaxWMean

#End Region

#Region "Reporting and Console Support"

  Public Overridable Sub LoadPropertyEntries(
        pe As PropertyEntry)
    ' Only operating statistics are listed; demand is not added to the property entries.
    LoadOperatingPropertyEntries(pe)
  End Sub

#End Region

#Region "Unit Conversion Support"

  ''' <inheritdoc/>
  Public Overrides Sub ConvertAllResultUnits(
      fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System)
    ' The same system instance on both sides means nothing to convert, and returning here also
    ' skips the base conversion.
    If Object.ReferenceEquals(fromSys, toSys) Then Return
    MyBase.ConvertAllResultUnits(fromSys, toSys)
    ' Demand may never have been set, so it is converted only when present.
    If _demand IsNot Nothing Then
      Dim fromUnit As Common.Units.Managed.Unit = fromSys.UnitOf(Driver.Units.Demand)
      Dim toUnit As Common.Units.Managed.Unit = toSys.UnitOf(Driver.Units.Demand)
      _demand.ConvertAllUnits(fromUnit, toUnit, fromSys.Time, toSys.Time)
    End If
  End Sub

#End Region

#Region "Demand Statistics"

  Public Sub SetDemandStatistics(
  min As Double, max As Double, sum As Double, count As ULong,
  sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
    ' Replaces any earlier demand statistics instead of merging them.
    _demand = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <inheritdoc/>
  Public ReadOnly Property Demand() As MinMaxWMean
    Get
      Return _demand
    End Get
  End Property


#End Region

#Region "Serialization Support"

  Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo,
                                     context As Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
    ' The key must match the name read back in the serialization constructor.
    info.AddValue("_demand", _demand)
  End Sub

#End Region

#Region "Copy Constructors"

  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(copy As WaterReservoirStatistics)
    MyBase.New(copy)
    ' Builds a new demand instance instead of sharing the copy's object.
    If copy._demand IsNot Nothing Then _demand = New MinMaxWMean(copy._demand)
  End Sub

#End Region

#Region "Serialization Support"

  ''' <summary>
  '''   Basic Constructor used for serialization.
  ''' </summary>
  ''' <param name="info">    The Serialization info containing all object information. </param>
  ''' <param name="context"> The Serialization context to use within this objects creation. </param>
  Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                    context As Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Reads back the key written in GetObjectData.
    ExtractClassValue(_demand, "_demand", info)

  End Sub

#End Region


End Class
