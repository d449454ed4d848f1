Imports Common

'''<summary>
''' Interface allowing multiple simulations to use the same implementation of availability results and storage
'''</summary>
Public Interface IOperableStatistics
    Inherits IStatistics

    ''' <summary>
    ''' Unlike the load statistics setters, these also take immediateMean. The values are read
    ''' back through OperatingDuration and NonOperatingDuration.
    ''' </summary>
    Sub SetOperatingDurationStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)

    Sub SetNonOperatingDurationStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)

    Sub SetOperationalCost(opCost As Decimal)

    ReadOnly Property OperatingDuration As MinMaxSumVariance
    ReadOnly Property NonOperatingDuration As MinMaxSumVariance

    Overloads Sub CopyFrom(fromStats As IOperableStatistics)

    ''' <summary>
    ''' Entries go under "Operating Statistics" unless otCat is given.
    ''' </summary>
    Sub LoadOperatingPropertyEntries(pe As PropertyEntry, Optional otCat As String = "Operating Statistics")

End Interface
