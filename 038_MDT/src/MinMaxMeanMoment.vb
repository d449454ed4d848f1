Imports Common

''' <summary>
''' Class used to express the statistics of a continuous measurement of instantaneous state variables
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class MinMaxMeanMoment
    Inherits MinMaxMeanStat

#Region "Properties"

    ''' <summary>
    ''' Variance of the MeanStat (measured with respect to the Mean)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Variance As Double = 0.0R

    ''' <summary>
    ''' ConvertAllUnits of the base classes converts only Max, Min and Sum and never calls this, so
    ''' Variance must be converted separately.
    ''' </summary>
    Public Overridable Sub ConvertVarianceValue(ByVal fromUnit As Units.Managed.Unit, ByVal toUnit As Units.Managed.Unit, _
                                                Optional decPrec As Integer = -1)
        Dim scale As Double = UtilFuncs.ConvertValue(1.0R, fromUnit, toUnit, -1) - UtilFuncs.ConvertValue(0.0R, fromUnit, toUnit, -1)
        Variance = Variance * scale * scale
        If decPrec >= 0 Then Variance = Math.Round(Variance, decPrec)
    End Sub

    ''' <summary>
    ''' NaN if Variance is negative. For example, Variance 2.25 gives 1.5.
    ''' </summary>
    <Json.Serialization.JsonIgnore()>
    Public ReadOnly Property StandardDeviation As Double
        Get
            Return Math.Sqrt(Variance)
        End Get
    End Property

#End Region ' Properties

#Region "Methods"


#Region "Constructors"

    Public Sub New(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double)
        MyBase.New(min, max, sum, count)
        Me.Variance = variance
    End Sub
    Public Sub New(ByVal copy As MinMaxMeanMoment) 'copy constructor
        MyBase.New(copy)
        Variance = copy.Variance
    End Sub
    ''' <summary>
    ''' Builds from a stat that has no moment, so Variance starts at 0.
    ''' </summary>
    Public Sub New(ByVal copy As MinMaxMeanStat)
        MyBase.New(copy)
        Variance = 0.0R
    End Sub

#End Region ' Constructors

#End Region ' Methods

End Class
