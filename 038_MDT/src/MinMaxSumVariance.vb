Imports Common

''' <summary>
''' Class used to express the statistics of a continuous measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxSumVariance
    Inherits MinMaxMeanStat

#Region "Properties"

    ''' <summary>
    ''' Internal representation of the mean for computing variance. (Immediate means of input data.)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ImmediateMean As Double

    ''' <summary>
    ''' ImmediateMean is kept apart from Mean, which is always Sum / Count. Converting one leaves
    ''' the other unchanged.
    ''' </summary>
    Public Overridable Sub ConvertImmediateMeanValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        ImmediateMean = UtilFuncs.ConvertValue(ImmediateMean, fromUnit, toUnit, decPrec)
    End Sub

    ''' <summary>
    ''' Variance of the MeanStat (measured with respect to the Mean)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Variance As Double

    ''' <summary>
    ''' ConvertAllUnits converts neither Variance nor ImmediateMean, so callers must convert them
    ''' with their own methods.
    ''' </summary>
    Public Overridable Sub ConvertVarianceValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        Variance = UtilFuncs.ConvertValue(Variance, fromUnit, toUnit, decPrec)
    End Sub

    Public ReadOnly Property StandardDeviation As Double
        Get
            Return Math.Sqrt(Variance)
        End Get
    End Property

#End Region ' Properties

#Region "Methods"


#Region "Constructors"
    ''' <summary>Empty statistics: no observations, zero sum and variance.</summary>
    Public Sub New()
        Me.New(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R)
    End Sub

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, _
                   ByVal immediateMean As Double, ByVal variance As Double)
        MyBase.New(min, max, sum, count)
        Me.Variance = variance
        Me.ImmediateMean = immediateMean
    End Sub
    Public Sub New(ByVal copy As MinMaxSumVariance) 'copy constructor
        MyBase.New(copy)
        Variance = copy.Variance
        Me.ImmediateMean = copy.ImmediateMean
    End Sub
    ''' <summary>
    ''' Seeds ImmediateMean with the copied Mean, which is 0 for an empty stat, and sets Variance to
    ''' 0.
    ''' </summary>
    Public Sub New(ByVal copy As MinMaxMeanStat)
        MyBase.New(copy)
        Variance = 0.0R
        Me.ImmediateMean = copy.Mean
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
