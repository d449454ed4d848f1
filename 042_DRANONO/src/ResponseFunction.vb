' Defines the abstract base for response functions: an Entity whose concrete subtypes must
' implement Evaluate to produce a Response, optionally under an SOSUpgradeConfiguration. Each
' editable setting (units, evaluation mode, improvement type, single-value data, the three use
' flags and selection) has a set of four events typed to that setting's value. The date-range
' keyed cumulative and period data each add a fifth event for whole-map changes. Reflection
' PropertyInfo handles, a log entry manager and an empty feasibility analysis are Shared, so every
' instance uses the same ones, while per-instance state lives in the private fields at the end.
' Option Infer Off means every local declaration must state its type.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection
Imports DRANONO.WQualConfig
Imports DRANONO.WQNeedsAnalysis

Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

<TypeName("response function")>
Partial Public MustInherit Class ResponseFunction
   Inherits Entity

#Region " Events "

   ' unit events
   Public Event ChangingUnits As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of String))
   ''' <summary>
   ''' AfterChanging uses the same argument type as Changing (ModifyingValueEventArgs). Changed
   ''' switches to ModifiedValueWithUndoEventArgs and Canceled to ModifyValueCanceledEventArgs, and
   ''' every event group below repeats this pattern with its own value type.
   ''' </summary>
   Public Event AfterChangingUnits As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of String))
   Public Event ChangedUnits As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of String))
   Public Event ChangeUnitsCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of String))

   ' evaluation mode events
   Public Event ChangingEvaluationMode As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of EvaluationModeEnum))
   Public Event AfterChangingEvaluationMode As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of EvaluationModeEnum))
   Public Event ChangedEvaluationMode As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of EvaluationModeEnum))
   Public Event ChangeEvaluationModeCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of EvaluationModeEnum))

   ' improvement type events
   Public Event ChangingImprovementType As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of ImprovementType))
   Public Event AfterChangingImprovementType As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of ImprovementType))
   Public Event ChangedImprovementType As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of ImprovementType))
   Public Event ChangeImprovementTypeCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of ImprovementType))

   ' cumulative response data events
   Public Event ChangingCumulativeResponseData As EventHandler(Of ResponseFunction, ModifyingDependentValueEventArgs(Of DateRange, ResponseData))
   ''' <summary>
   ''' Cumulative data is keyed by DateRange, so its per-entry events use the dependent-value
   ''' argument types, which carry both a DateRange and the ResponseData for that range.
   ''' </summary>
   Public Event AfterChangingCumulativeResponseData As EventHandler(Of ResponseFunction, ModifyingDependentValueEventArgs(Of DateRange, ResponseData))
   Public Event ChangedCumulativeResponseData As EventHandler(Of ResponseFunction, ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData))
   Public Event ChangeCumulativeResponseDataCanceled As EventHandler(Of ResponseFunction, ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData))
   ''' <summary>
   ''' Unlike the per-entry events, the bulk event reports a whole IReadOnlyDateRangeMap of
   ''' ResponseData in one argument, typed as a single modified value with undo rather than as one
   ''' dependent entry.
   ''' </summary>
   Public Event BulkCumulativeResponseDataChange As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData)))

   ' period response data events
   Public Event ChangingPeriodResponseData As EventHandler(Of ResponseFunction, ModifyingDependentValueEventArgs(Of DateRange, ResponseData))
   Public Event AfterChangingPeriodResponseData As EventHandler(Of ResponseFunction, ModifyingDependentValueEventArgs(Of DateRange, ResponseData))
   Public Event ChangedPeriodResponseData As EventHandler(Of ResponseFunction, ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData))
   Public Event ChangePeriodResponseDataCanceled As EventHandler(Of ResponseFunction, ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData))
   ''' <summary>
   ''' Mirrors the cumulative bulk event for the period map. The two maps have separate event sets,
   ''' so a handler can follow one without subscribing to the other.
   ''' </summary>
   Public Event BulkPeriodResponseDataChange As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData)))

   ' single value response data events
   Public Event ChangingSingleValueResponseData As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of ResponseData))
   ''' <summary>
   ''' Single-value data is one ResponseData rather than a date-range map, so it uses the plain
   ''' value argument types and has no bulk event.
   ''' </summary>
   Public Event AfterChangingSingleValueResponseData As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of ResponseData))
   Public Event ChangedSingleValueResponseData As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of ResponseData))
   Public Event ChangeSingleValueResponseDataCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of ResponseData))

   ' use period responses events
   Public Event ChangingUsePeriodResponses As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   ''' <summary>
   ''' Each of the three use flags has its own Boolean event set, and the flags line up with the
   ''' period, cumulative and single-value data events above.
   ''' </summary>
   Public Event AfterChangingUsePeriodResponses As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event ChangedUsePeriodResponses As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of Boolean))
   Public Event ChangeUsePeriodResponsesCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of Boolean))

   ' use cumulative responses events
   Public Event ChangingUseCumulativeResponses As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event AfterChangingUseCumulativeResponses As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event ChangedUseCumulativeResponses As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of Boolean))
   Public Event ChangeUseCumulativeResponsesCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of Boolean))

   ' use single value response events
   Public Event ChangingUseSingleValueResponse As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event AfterChangingUseSingleValueResponse As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event ChangedUseSingleValueResponse As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of Boolean))
   Public Event ChangeUseSingleValueResponseCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of Boolean))

   ' IsSelected events
   Public Event ChangingIsSelected As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   ''' <summary>
   ''' Selection follows the same four-event pattern as the other settings, with a Boolean value
   ''' matching the _selected field.
   ''' </summary>
   Public Event AfterChangingIsSelected As EventHandler(Of ResponseFunction, ModifyingValueEventArgs(Of Boolean))
   Public Event ChangedIsSelected As EventHandler(Of ResponseFunction, ModifiedValueWithUndoEventArgs(Of Boolean))
   Public Event ChangeIsSelectedCanceled As EventHandler(Of ResponseFunction, ModifyValueCanceledEventArgs(Of Boolean))

#End Region ' Events

#Region " Private Data "

   ''' <summary>
   ''' Reflection handles for the properties whose changes the events above report. Because they are
   ''' Shared, one set serves every instance.
   ''' </summary>
   Private Shared ReadOnly UNITS_PROP As PropertyInfo
   Private Shared ReadOnly EVAL_MODE_PROP As PropertyInfo
   Private Shared ReadOnly SING_VAL_RESP_DATA_PROP As PropertyInfo
   Private Shared ReadOnly USE_PER_RESP_PROP As PropertyInfo
   Private Shared ReadOnly USE_CUM_RESP_PROP As PropertyInfo
   Private Shared ReadOnly USE_SING_VAL_RESP_PROP As PropertyInfo
   Private Shared ReadOnly CUM_DATA_PROP As PropertyInfo
   Private Shared ReadOnly PER_DATA_PROP As PropertyInfo
#Disable Warning Upgrade006
   Private Shared PER_RESP_DATA_PROP As PropertyInfo
   Private Shared CUM_RESP_DATA_PROP As PropertyInfo
#Enable Warning Upgrade006
   Private Shared ReadOnly IMP_TYPE_PROP As PropertyInfo
   Private Shared ReadOnly SELECTED_PROP As PropertyInfo
   ''' <summary>
   ''' One log entry manager keyed by Integer, shared by all response functions rather than held per
   ''' instance.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

   ' default feasibility analysis to give in the case of a failure calculating a response function
   Private Shared ReadOnly EMPTY_FEAS_ANALYSIS As FeasibilityAnalysis

#End Region ' Private Data

   ''' <summary>
   ''' Each concrete subtype supplies its own evaluation. A caller that passes no arguments gets
   ''' config = Nothing and installResp = True, so implementations must accept a Nothing
   ''' configuration.
   ''' </summary>
   Public MustOverride Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response

#Region " Class Data "

   ' identification
   Private _singValRespData As ResponseData
   ''' <summary>
   ''' Improvement type, evaluation mode and units have the same types as their event sets
   ''' (ImprovementType, EvaluationModeEnum, String), so those events' arguments carry values of
   ''' these fields' types.
   ''' </summary>
   Private _improvementType As ImprovementType
   Private _evalMode As EvaluationModeEnum
   Private _units As String

   ' when analysis = period
   Private _usePeriodResponses As Boolean
   ' when analysis = cumulative
   Private _useCumulativeResponses As Boolean
   ' when analysis = single value
   Private _useSingleValueResponse As Boolean

   ' the first time they load a Response Function, how should they be displayed
   Private _dtDisplayFormat As String

   ' selection
   Private _selected As Boolean

#End Region ' Class Data

End Class
