#Region "Imports"

Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Extensions
Imports Common.Util
Imports Common.Util.Stats
Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.VisualBasic
Imports SOLLENIX.Interfaces.LHS
Imports Numerics
Imports Numerics.Sampling
Imports Numerics.Sampling.Fortran
Imports TMO.Transfer
Imports TMO.Transfer.XMLObjectTranslators

#End Region

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader, VBJEGAProblemConfigLoader, MEvaluationFunctor

#Region "IVBAlgorithmConfig Members"

    ''' <summary>
    ''' This event is fired before a Crossover Rate is changed.
    ''' </summary>
    Public Event ChangingCrossoverRate As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' This event is fired after a Crossover Rate has been changed, but before success or failure has been determined.
    ''' </summary>
    Public Event AfterChangingCrossoverRate As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' This event is fired after a Crossover Rate is successfully changed.
    ''' </summary>
    Public Event ChangedCrossoverRate As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' This event is fired if a change to Crossover Rate is canceled.
    ''' </summary>
    Public Event ChangeCrossoverRateCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' This event is fired before a new Number of Crossover Points is set.
    ''' </summary>
    Public Event ChangingNumCrossoverPoints As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' This event is fired after a Number of Crossover Points is changed, but before success or failure has been determined.
    ''' </summary>
    Public Event AfterChangingNumCrossoverPoints As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' This event is fired after a Number of Crossover Points is successfully changed.
    ''' </summary>
    Public Event ChangedNumCrossoverPoints As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInt32))

    ''' <summary>
    ''' This event is fired if a change to Number of Crossover Points is canceled.
    ''' </summary>
    Public Event ChangeNumCrossoverPointsCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInt32))

    ''' <summary>
    ''' This event is fired before a new Mutator Name is set.
    ''' </summary>
    Public Event ChangingMutatorName As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' This event is fired after a Mutator Name is changed, but before success or failure has been determined.
    ''' </summary>
    Public Event AfterChangingMutatorName As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' This event is fired after a Mutator Name is successfully changed.
    ''' </summary>
    Public Event ChangedMutatorName As EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' This event is fired if a change to Mutator Name is canceled.
    ''' </summary>
    Public Event ChangeMutatorNameCanceled As EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' This event is fired before a new Mutation Rate is set.
    ''' </summary>
    Public Event ChangingMutationRate As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' This event is fired after a Mutation Rate is changed, but before success or failure has been determined.
    ''' </summary>
    Public Event AfterChangingMutationRate As EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

#End Region

End Class
