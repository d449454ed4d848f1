Imports Common.VectorReadOnlyList

'''<summary>
''' Interface allowing multiple simulations to use the same implementation of environmental results determination and storage
'''</summary>
Public Interface IWaterLinkStatistics
    Inherits IUnreliableOperableStatistics

    ''' <summary>
    ''' No variance parameter, unlike the powerflow setters. Flowrate and FractionOpen are
    ''' therefore MinMaxWMean, without a moment.
    ''' </summary>
    Sub SetFlowrateStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)

    ReadOnly Property Flowrate As MinMaxWMean


    Sub SetFractionOpenStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)

    ReadOnly Property FractionOpen As MinMaxWMean

    Overloads Sub CopyFrom(fromStats As IWaterLinkStatistics)
End Interface
