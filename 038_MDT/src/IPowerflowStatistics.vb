Imports Common.VectorReadOnlyList

'''<summary>
''' Interface allowing multiple simulations to use the same implementation of powerflow statistic determination and storage
'''</summary>
Public Interface IPowerflowStatistics

    ''' <summary>
    ''' Sets the Powerflow Statistic Results to their corresponding Min, Max and Mean values
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="mean"></param>
    ''' <remarks></remarks>
    Sub SetPowerStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)


    ''' <summary>
    ''' Sets the Current Statistic Results to their corresponding Min, Max and Standard Deviation values
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    ''' <param name="immMean"></param>
    ''' <remarks></remarks>
    Sub SetCurrentStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)


    ''' <summary>
    ''' Sets the Powerflow Loss Statistic Results to their corresponding Min, Max and Mean values
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="mean"></param>
    ''' <remarks></remarks>
    Sub SetLossStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)

    ''' <summary>
    ''' Power, Current and Losses are weighted. The weighted mean is weightedSum / sumOfWeights,
    ''' so a weighted sum of 50 over weights totalling 2.5 gives 20.
    ''' </summary>
    ReadOnly Property Power As MinMaxWMeanMoment

    ReadOnly Property Current As MinMaxWMeanMoment

    ReadOnly Property Losses As MinMaxWMeanMoment

    ''' <summary>
    ''' Reports whether results are stored.
    ''' </summary>
    ReadOnly Property HasPowerflowResults As Boolean

    ''' <summary>
    ''' withLosses defaults to True. Pass False to leave loss entries out.
    ''' </summary>
    Sub LoadPowerflowPropertyEntries(pe As PropertyEntry, Optional withLosses As Boolean = True)

    ''' <summary>A text report of the power flow statistics.</summary>
    ReadOnly Property PowerflowReport(Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String
    ReadOnly Property PowerflowReport(realSite As SiteRealization, Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String

End Interface
