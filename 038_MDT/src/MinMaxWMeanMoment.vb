Imports Common

''' <summary>
''' Class used to express the statistics of a continuous, weighted, measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxWMeanMoment
    Inherits MinMaxWMean

#Region "Properties"

    ''' <summary>
    ''' Variance of the WMMeanStat (measured with respect to the Mean)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WeightedVariance As Double

    ''' <summary>
    ''' Only WeightedVariance is converted here. ConvertAllUnits leaves it alone.
    ''' </summary>
    Public Overridable Sub ConvertWeightedVarianceValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        WeightedVariance = UtilFuncs.ConvertValue(WeightedVariance, fromUnit, toUnit, decPrec)
    End Sub

    ''' <summary>
    ''' NaN for a negative WeightedVariance, and the voltage reports print that as "----". For
    ''' example, 0.04 gives 0.2.
    ''' </summary>
    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property WeightedStandardDeviation As Double
        Get
            Return Math.Sqrt(WeightedVariance)
        End Get
    End Property


#End Region ' Properties

#Region "Methods"


#Region "Constructors"

    ''' <summary>Empty statistics: no observations, all sums and moments zero.</summary>
    Public Sub New()
        Me.New(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R, 0.0R, 0.0R)
    End Sub

    ''' <summary>
    ''' Every argument except weightedVariance goes to MinMaxWMean in the same order.
    ''' </summary>
    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong,
                   ByVal sumOfWeights As Double, ByVal weightedSum As Double,
                   ByVal weightedMean As Double, ByVal weightedVariance As Double)
        MyBase.New(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
        Me.WeightedVariance = weightedVariance
    End Sub
    Public Sub New(ByVal copy As MinMaxWMeanMoment) 'copy constructor
        MyBase.New(copy)
        Me.WeightedVariance = copy.WeightedVariance
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
