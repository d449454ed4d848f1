Imports Common.VectorReadOnlyList

'''<summary>
''' Interface allowing multiple simulations to use the same implementation of powerflow statistic determination and storage
'''</summary>
Public Interface IVoltageStatistics

    ''' <summary>
    ''' Sets the Voltage Statistic Results to their corresponding Min, Max and Standard Deviation values
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    ''' <param name="immMean"></param>
    ''' <remarks></remarks>
    Sub SetVoltageStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)


    ''' <summary>
    ''' Weighted statistics. The mean is weightedSum / sumOfWeights.
    ''' </summary>
    ReadOnly Property Voltage As MinMaxWMeanMoment

    ReadOnly Property HasVoltageResults As Boolean

    ''' <summary>
    ''' Shares its name with ISitePropertyProvider.LoadPropertyEntries but not its signature, so
    ''' a class implementing both needs both methods.
    ''' </summary>
    Sub LoadPropertyEntries(pe As PropertyEntry)

    ''' <summary>A text report of the voltage statistics.</summary>
    ReadOnly Property VoltageReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
    ReadOnly Property VoltageReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String

End Interface
