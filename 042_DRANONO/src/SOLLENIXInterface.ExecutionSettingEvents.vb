Imports System.Numerics

Imports SOLLENIX.FrontEnd.VisualBasic

Imports TMO.ParameterEffectPriorities
Imports TMO.UnitsManagement
Imports TMO.OptimizationProblems.BoundedTime
Imports TMO.OptimizationProblems.BoundedTime.Solver.SOLLENIX
Imports TMO.OptimizationProblems.BoundedTime.Solver.SOLLENIX.XmlConfiguration

Imports Common
Imports Common.CurveProperties
Imports Common.Serialization
Imports Common.Structures

Imports Constants = TMO.OptimizationProblems.BoundedTime.Solver.SOLLENIX.Constants

Partial Public MustInherit Class SOLLENIXInterface
    Inherits SolverInterface
    Implements VBJEGAAlgorithmConfigLoader, VBJEGAProblemConfigLoader, Global.SOLLENIX.FrontEnd.Managed.MEvaluationFunctor


#Region " Interface Properties "

#Region " Common "

#Region " Mutation Rate "

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that the 
    ''' <see cref="Population.MutationRate">mutation rate</see> has just been
    ''' changed during the current execution of this interface.
    ''' </summary>
    Public Event ChangedMutationRate _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that an 
    ''' attempt to change the <see cref="Population.MutationRate">mutation rate</see> 
    ''' has just been canceled because it was determined that the action was
    ''' erroneously trying to change the value to the same value it already
    ''' was.
    ''' </summary>
    Public Event ChangeMutationRateCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyValueCanceledEventArgs(Of Double))

#End Region ' Mutation Rate

#Region " Evaluation Concurrency "

    ''' <summary>
    ''' Gets the event raised just before the 
    ''' <see cref="SOLLENIXAlgorithm.MaxConcurrentEvalsPerformed">evaluation 
    ''' concurrency value</see> is changed giving the interface a chance to
    ''' do anything it needs to do before the change occurs.
    ''' </summary>
    ''' <remarks>
    ''' This even also provides an interface the opportunity to cancel the
    ''' change by asserting the
    ''' <see cref="Common.Events.CancelableEventArgs.Cancel">cancel member</see>.
    ''' </remarks>
    Public Event ChangingEvaluationConcurrency _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets the event that allows the owner of this tool to provide actions
    ''' just after the
    ''' <see cref="SOLLENIXAlgorithm.MaxConcurrentEvalsPerformed">evaluation 
    ''' concurrency value</see> is changed.
    ''' </summary>
    ''' <remarks>
    ''' This event is provided during the change for specific use by the 
    ''' <see cref="SOLLENIXInterface">interface</see> and is raised before
    ''' the <see cref="ChangedEvaluationConcurrency">change event</see> 
    ''' which should be used by owner tools to register. Responding to the 
    ''' evaluation concurrency should not be done during this event handler 
    ''' since it will be too early in the stack of actions (the value has not 
    ''' been fully updated everywhere). 
    ''' Exceptions thrown during this event may cause later sections of 
    ''' interface notification to exemption.
    ''' </remarks>
    Public Event AfterChangingEvaluationConcurrency _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that the 
    ''' maximum concurrent evaluations value has just been changed during 
    ''' the current execution of this interface.
    ''' </summary>
    Public Event ChangedEvaluationConcurrency _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifiedValueWithUndoEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that an 
    ''' attempt to change the maximum concurrent evaluations value has just been canceled
    ''' because it was determined that the action was erroneously trying to 
    ''' change the value to the same value it already was.
    ''' </summary>
    Public Event ChangeEvaluationConcurrencyCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyValueCanceledEventArgs(Of UInt32))

#End Region ' Evaluation Concurrency

#Region " Population Size "

    ''' <summary>
    ''' Gets the event raised just before the 
    ''' <see cref="SOLLENIXOptimizationAlgorithm.PopulationSize">population size</see>
    ''' is changed giving the interface a chance to do anything it needs to 
    ''' do before the change occurs.
    ''' </summary>
    ''' <remarks>
    ''' This even also provides an interface the opportunity to cancel the
    ''' change by asserting the
    ''' <see cref="Common.Events.CancelableEventArgs.Cancel">cancel member</see>.
    ''' </remarks>
    Public Event ChangingPopulationSize _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets the event that allows the owner of this tool to provide actions
    ''' just after the
    ''' <see cref="SOLLENIXOptimizationAlgorithm.PopulationSize">population size</see>
    ''' is changed.
    ''' </summary>
    ''' <remarks>
    ''' This event is provided during the change for specific use by the 
    ''' <see cref="SOLLENIXInterface">interface</see> and is raised before
    ''' the <see cref="ChangedPopulationSize">change event</see> 
    ''' which should be used by owner tools to register. Responding to the 
    ''' population size should not be done during this event handler since it
    ''' will be too early in the stack of actions (the value has not been 
    ''' fully updated everywhere). 
    ''' Exceptions thrown during this event may cause later sections of 
    ''' interface notification to exemption.
    ''' </remarks>
    Public Event AfterChangingPopulationSize _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that the 
    ''' population size value has just been changed during the current 
    ''' execution of this interface.
    ''' </summary>
    Public Event ChangedPopulationSize _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifiedValueWithUndoEventArgs(Of UInt32))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that an 
    ''' attempt to change the population size value has just been canceled
    ''' because it was determined that the action was erroneously trying to 
    ''' change the value to the same value it already was.
    ''' </summary>
    Public Event ChangePopulationSizeCanceled _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyValueCanceledEventArgs(Of UInt32))

#End Region ' Population Size

#Region " Logging Level "

    ''' <summary>
    ''' Gets the event raised just before the 
    ''' <see cref="SOLLENIXAlgorithm.LoggingLevel">logging level</see>
    ''' is changed giving the interface a chance to do anything it needs to 
    ''' do before the change occurs.
    ''' </summary>
    ''' <remarks>
    ''' This even also provides an interface the opportunity to cancel the
    ''' change by asserting the
    ''' <see cref="Common.Events.CancelableEventArgs.Cancel">cancel member</see>.
    ''' </remarks>
    Public Event ChangingLoggingLevel _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Gets the event that allows the owner of this tool to provide actions
    ''' just after the
    ''' <see cref="SOLLENIXAlgorithm.LoggingLevel">logging level</see>
    ''' is changed.
    ''' </summary>
    ''' <remarks>
    ''' This event is provided during the change for specific use by the 
    ''' <see cref="SOLLENIXInterface">interface</see> and is raised before
    ''' the <see cref="ChangedLoggingLevel">change event</see> 
    ''' which should be used by owner tools to register. Responding to the 
    ''' logging level should not be done during this event handler since it
    ''' will be too early in the stack of actions (the value has not been 
    ''' fully updated everywhere). 
    ''' Exceptions thrown during this event may cause later sections of 
    ''' interface notification to exemption.
    ''' </remarks>
    Public Event AfterChangingLoggingLevel _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Gets an event that does nothing but provide notification that the 
    ''' logging level value has just been changed during the current 
    ''' execution of this interface.
    ''' </summary>
    Public Event ChangedLoggingLevel _
        As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifiedValueWithUndoEventArgs(Of String))

#End Region ' Logging Level

#End Region ' Common

#End Region ' Interface Properties

End Class ' TMO.SOLLENIXInterface
