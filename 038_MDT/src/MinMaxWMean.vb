Imports Common

''' <summary>
''' Class used to express the statistics of a continuous, weighted measurement of instantaneous state
''' variables: the min/max/sum/count figures plus the sum of the weights, the weighted sum and the
''' weighted mean.
''' </summary>
<Serializable()>
Public Class MinMaxWMean
    Inherits MinMaxMeanStat

#Region "Properties"

    ''' <summary>
    ''' Sum of the weights (e.g. the time spans) of the observations.
    ''' </summary>
    Public Property SumOfWeights As Double

    ''' <summary>
    ''' Sum of each observation multiplied by its weight.
    ''' </summary>
    Public Property WeightedSum As Double

    ''' <summary>
    ''' Weighted mean of the observations (WeightedSum / SumOfWeights as measured).
    ''' </summary>
    Public Property WeightedMean As Double

    ''' <summary>
    ''' Converts Max, Min and Sum (as the base does), then the weighted sum and the weighted mean.
    ''' The weights and Count are not values in the measured units and stay unchanged.
    ''' </summary>
    Public Overloads Sub ConvertAllUnits(ByVal fromValueUnits As Units.Managed.Unit, ByVal toValueUnits As Units.Managed.Unit,
                                         Optional decPrec As Integer = -1)
        If fromValueUnits Is toValueUnits Then Return
        MyBase.ConvertAllUnits(fromValueUnits, toValueUnits, decPrec)
        WeightedSum = UtilFuncs.ConvertValue(WeightedSum, fromValueUnits, toValueUnits, decPrec)
        WeightedMean = UtilFuncs.ConvertValue(WeightedMean, fromValueUnits, toValueUnits, decPrec)
    End Sub

    ''' <summary>
    ''' As the overload above for the values, and also moves the weights from
    ''' <paramref name="fromWeightUnits"/> to <paramref name="toWeightUnits"/> (for a time-weighted
    ''' mean, the time units): the sum of weights and the weighted sum scale with the weights, the
    ''' weighted mean does not.
    ''' </summary>
    Public Overloads Sub ConvertAllUnits(ByVal fromValueUnits As Units.Managed.Unit, ByVal toValueUnits As Units.Managed.Unit,
                                         ByVal fromWeightUnits As Units.Managed.Unit, ByVal toWeightUnits As Units.Managed.Unit,
                                         Optional decPrec As Integer = -1)
        ConvertAllUnits(fromValueUnits, toValueUnits, decPrec)
        If fromWeightUnits Is toWeightUnits Then Return
        SumOfWeights = UtilFuncs.ConvertValue(SumOfWeights, fromWeightUnits, toWeightUnits, decPrec)
        WeightedSum = UtilFuncs.ConvertValue(WeightedSum, fromWeightUnits, toWeightUnits, decPrec)
    End Sub

#End Region ' Properties

#Region "Constructors"

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong,
                   ByVal sumOfWeights As Double, ByVal weightedSum As Double, ByVal weightedMean As Double)
        MyBase.New(min, max, sum, count)
        Me.SumOfWeights = sumOfWeights
        Me.WeightedSum = weightedSum
        Me.WeightedMean = weightedMean
    End Sub

    Public Sub New(ByVal copy As MinMaxWMean) 'copy constructor
        MyBase.New(copy)
        SumOfWeights = copy.SumOfWeights
        WeightedSum = copy.WeightedSum
        WeightedMean = copy.WeightedMean
    End Sub

#End Region ' Constructors

End Class
