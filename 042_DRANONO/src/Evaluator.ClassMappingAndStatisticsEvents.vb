Imports Common.Entities

Imports Common.Collections
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Util
Imports Common.Events
Imports System.ComponentModel.DataAnnotations


''' <summary>
''' Provides methods for processing direct parameter input at different levels in an object hierarchy 
''' (e.g., design, operation).
''' </summary>
Partial Public MustInherit Class Evaluator
    Inherits Entity

#Region "Events"


    ''' <summary>
    ''' Occurs when the removal of a direct evaluator parameter is cancelled.
    ''' </summary>
    Public Event RemoveDirectEvaluatorParameterCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ParameterChangeCanceledEventArgs)

    ''' <summary>
    ''' Occurs when the <see cref="DirectEvaluationClassMapping"/> property value is being changed.
    ''' </summary>
    Public Event ChangingDirectEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingDependentValueEventArgs(Of ResponseFunction, Type))

    ''' <summary>
    ''' Occurs when the <see cref="DirectEvaluationClassMapping"/> property value has been changed.
    ''' </summary>
    Public Event AfterChangingDirectEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingDependentValueEventArgs(Of ResponseFunction, Type))

    ''' <summary>
    ''' Occurs when the <see cref="DirectEvaluationClassMapping"/> property value has been changed.
    ''' </summary>
    Public Event ChangedDirectEvaluationClassMapping As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, Type))

    ''' <summary>
    ''' Occurs when a change to the <see cref="DirectEvaluationClassMapping"/> property value is cancelled.
    ''' </summary>
    Public Event ChangeDirectEvaluationClassMappingCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyDependentValueCanceledEventArgs(Of ResponseFunction, Type))

    ''' <summary>
    ''' Occurs when the <see cref="IsBatchEvaluator"/> property value is being changed.
    ''' </summary>
    Public Event ChangingIsBatchEvaluator As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of Boolean))


    ''' <summary>
    ''' Occurs when the <see cref="IsBatchEvaluator"/> property value has been changed.
    ''' </summary>
    Public Event AfterChangingIsBatchEvaluator As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of Boolean))


    ''' <summary>
    ''' Occurs when the <see cref="IsBatchEvaluator"/> property value has been changed.
    ''' </summary>
    Public Event ChangedIsBatchEvaluator As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of Boolean))

    ''' <summary>
    ''' Occurs when a change to the <see cref="IsBatchEvaluator"/> property value is cancelled.
    ''' </summary>
    Public Event ChangeIsBatchEvaluatorCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' Occurs when the <see cref="TrackVisitationStatistics"/> property value is being changed.
    ''' </summary>
    Public Event ChangingTrackVisitationStatistics As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of Boolean))


    ''' <summary>
    ''' Occurs when the <see cref="TrackVisitationStatistics"/> property value has been changed.
    ''' </summary>
    Public Event AfterChangingTrackVisitationStatistics As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyingValueEventArgs(Of Boolean))


    ''' <summary>
    ''' Occurs when the <see cref="TrackVisitationStatistics"/> property value has been changed.
    ''' </summary>
    Public Event ChangedTrackVisitationStatistics As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifiedValueWithUndoEventArgs(Of Boolean))

    ''' <summary>
    ''' Occurs when a change to the <see cref="TrackVisitationStatistics"/> property is cancelled.
    ''' </summary>
    Public Event ChangeTrackVisitationStatisticsCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, ModifyValueCanceledEventArgs(Of Boolean))


#End Region


End Class
