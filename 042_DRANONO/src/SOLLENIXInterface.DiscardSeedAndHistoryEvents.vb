Imports System.Xml.Serialization
Imports Common.Events
Imports Common.Utilities
Imports DRANONO.Serialization

Imports Common.Textualization
Imports Common.ComponentModel

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader
    Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader
    Implements SOLLENIX.FrontEnd.Managed.MEvaluationFunctor


#Region " Events "

    ''' <summary>
    ''' Gets or sets a boolean indicating whether or not to store discarded
    ''' individuals.
    ''' </summary>
    Public Event AfterChangingStoreDiscards _
        As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' Gets or sets a boolean indicating whether or not to store discarded
    ''' individuals.
    ''' </summary>
    Public Event ChangedStoreDiscards As _
        EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' Gets or sets a boolean indicating whether or not to store discarded
    ''' individuals.
    ''' </summary>
    Public Event ChangeStoreDiscardsCanceled _
        As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' Gets or sets the maximum number of discarded individuals kept by
    ''' the algorithm at any one time.
    ''' </summary>
    Public Event ChangingMaxStoredDiscards _
        As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the maximum number of discarded individuals kept by
    ''' the algorithm at any one time.
    ''' </summary>
    Public Event AfterChangingMaxStoredDiscards _
        As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the maximum number of discarded individuals kept by
    ''' the algorithm at any one time.
    ''' </summary>
    Public Event ChangedMaxStoredDiscards _
        As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the maximum number of discarded individuals kept by
    ''' the algorithm at any one time.
    ''' </summary>
    Public Event ChangeMaxStoredDiscardsCanceled _
        As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInteger))

    ''' <summary>
    ''' Gets or sets the random seed for this algorithm.
    ''' </summary>
    Public Event ChangingRandomSeed _
        As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the random seed for this algorithm.
    ''' </summary>
    Public Event AfterChangingRandomSeed _
        As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the random seed for this algorithm.
    ''' </summary>
    Public Event ChangedRandomSeed _
        As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInteger))
    ''' <summary>
    ''' Gets or sets the random seed for this algorithm.
    ''' </summary>
    Public Event ChangeRandomSeedCanceled _
        As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInteger))

    ''' <summary>
    ''' Gets or sets the history length to consider when performing
    ''' stopping convergence type calculations.
    ''' </summary>
    Public Event ChangingHistoryLength As _
        EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Gets or sets the history length to consider when performing
    ''' stopping convergence type calculations.
    ''' </summary>
    Public Event AfterChangingHistoryLength As _
        EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Integer))

#End Region


End Class
