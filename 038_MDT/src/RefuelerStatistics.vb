''' <summary>
''' A specialty <seealso cref="Statistics"/> that tracks refueling activity at a site
''' </summary>
''' <remarks>RefuelerStatistics track how much fuel was delivered in a given amount of time, y'know, statistics things.</remarks>
<Serializable()> _
Public Class RefuelerStatistics
    Inherits Statistics
    ''' <summary>
    ''' One sample per individual delivery, reported in the gallon style.
    ''' </summary>
    Private _perDeliveryQuantity As New MinMaxSumVariance(0, 0, 0, 0, 0, 0) ' the quantity of every refuley
    ''' <summary>
    ''' One sample per DBT outage, holding the total fuel delivered in that outage. For example,
    ''' deliveries of 100 and 50 gallons in one outage add a single sample of 150.
    ''' </summary>
    Private _perOutageDeliveryQuantity As New MinMaxSumVariance(0, 0, 0, 0, 0, 0) ' The total quantity of fuel delivered to each DBT outage
    ''' <summary>
    ''' One sample per DBT outage, holding how many deliveries it had; for the example above, that
    ''' sample is 2.
    ''' </summary>
    Private _perOutageDeliveries As New MinMaxSumVariance(0, 0, 0, 0, 0, 0) ' a tally of the number of deliveries per DBT outage
    ''' <summary>
    ''' The three Set methods replace a summary outright with precomputed figures. Apart from
    ''' copying and deserialization, they are the only places these fields change.
    ''' </summary>
    Public Sub SetPerDeliveryQuantityStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _perDeliveryQuantity = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetPerOutageDeliveryQuantityStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _perOutageDeliveryQuantity = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetPerOutageDeliveriesStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _perOutageDeliveries = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public ReadOnly Property PerDeliveryQuantity() As MinMaxSumVariance
        Get
            Return _perDeliveryQuantity
        End Get
    End Property
    Public ReadOnly Property PerOutageDeliveryQuantity() As MinMaxSumVariance
        Get
            Return _perOutageDeliveryQuantity
        End Get
    End Property
    Public ReadOnly Property PerOutageDeliveries() As MinMaxSumVariance
        Get
            Return _perOutageDeliveries
        End Get
    End Property

    ''' <summary>
    ''' Writes base data first. Each key reuses its field name and must match the deserializing
    ''' constructor.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("_perDeliveryQuantity", _perDeliveryQuantity)
        info.AddValue("_perOutageDeliveryQuantity", _perOutageDeliveryQuantity)
        info.AddValue("_perOutageDeliveries", _perOutageDeliveries)
    End Sub
    ''' <summary>
    ''' Adds one group named ssName and places twelve rows directly under it. Category text
    ''' separates the three Min, Max, Average and Standard Deviation sets, written in the order per
    ''' delivery, per-outage count, then per-outage quantity. The rows are added whatever the sample
    ''' counts are, and the standard deviation comes from each summary's StandardDeviation property.
    ''' </summary>
    Public Sub LoadPropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry, Optional ssName As String = "Refueling Statistics") 'puStats is the statistics spec'static
        Dim statPE As PropertyEntry = pe.AddSubProperty(ssName, Nothing, "", "", Nothing, Nothing, Nothing)
        With PerDeliveryQuantity
            statPE.AddSubProperty("Min", .Min, "Per-Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Max", .Max, "Per-Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Average", .Mean, "Per-Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Standard Deviation", .StandardDeviation, "Per-Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
        End With
        ' Delivery counts use the per-outage style instead of gallons, because they are tallies
        ' rather than quantities.
        With PerOutageDeliveries
            statPE.AddSubProperty("Min", .Min, "Per-Outage Delivery Count", "", PropertyEntry.PER_OUTAGE_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Max", .Max, "Per-Outage Delivery Count", "", PropertyEntry.PER_OUTAGE_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Average", .Mean, "Per-Outage Delivery Count", "", PropertyEntry.PER_OUTAGE_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Standard Deviation", .StandardDeviation, "Per-Outage Delivery Count", "", PropertyEntry.PER_OUTAGE_STYLE, Nothing, Nothing)
        End With
        With PerOutageDeliveryQuantity
            statPE.AddSubProperty("Min", .Min, "Per-Outage Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Max", .Max, "Per-Outage Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Average", .Mean, "Per-Outage Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
            statPE.AddSubProperty("Standard Deviation", .StandardDeviation, "Per-Outage Delivery Quantity", "", PropertyEntry.GALLON_STYLE, Nothing, Nothing)
        End With
    End Sub

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Base state comes from Statistics. The three summaries are rebuilt as new instances, so the
    ''' copy does not share references with the source.
    ''' </summary>
    Public Sub New(copy As RefuelerStatistics)
        MyBase.New(copy)
        _perDeliveryQuantity = New MinMaxSumVariance(copy._perDeliveryQuantity)
        _perOutageDeliveryQuantity = New MinMaxSumVariance(copy._perOutageDeliveryQuantity)
        _perOutageDeliveries = New MinMaxSumVariance(copy._perOutageDeliveries)
    End Sub
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Reads the three summaries back under the same keys GetObjectData writes.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                                         context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ExtractClassValue(_perDeliveryQuantity, "_perDeliveryQuantity", info, False)
        ExtractClassValue(_perOutageDeliveryQuantity, "_perOutageDeliveryQuantity", info, False)
        ExtractClassValue(_perOutageDeliveries, "_perOutageDeliveries", info, False)
    End Sub
#End Region
End Class
