Imports System.Reflection
Imports Common.Databinding
Imports Common.Logging
Imports Common.Events
Imports Common.Util

''' <summary>Water network controller settings</summary>
''' <remarks>Site; LISTEN: WaterRule</remarks>
<TypeNameAttribute("water network controller settings")>
Partial Public Class WNTRSettings
    Inherits SiteEntity


    ' Events --------------------------------------------------------------------------------------------------

#Region "Rule Events"

    ''' <summary>Indicates a value is about to be changed</summary>
    ''' <remarks>May by cancelled.</remarks>
    Public Event AddingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingListEventArgs(Of WaterRule))
    ''' <summary>Indicates a value is about to be changed after all the canceling code has run</summary>
    ''' <remarks>May by cancelled indirectly, but not by the handler.<para>
    '''          Useful if the handler should run after other handlers that change but may cancel the event.</para></remarks>
    Public Event AfterAddingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingListEventArgs(Of WaterRule))
    ''' <summary>Indicates a value has changed</summary>
    Public Event AddedRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedListWithUndoEventArgs(Of WaterRule))
    ''' <summary>Indicates a value has changed but the change was cancelled after the fact</summary>
    Public Event AddRuleCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyListCanceledEventArgs(Of WaterRule))

#End Region


    ' Constants -----------------------------------------------------------------------------------------------

    ' the log entry manager

    ' property info objects

    ' XML tag names
    Private Const SPEC_GRAV_TAG As String = "SpecificGravity"
    ''' <summary>
    ''' These are Const strings and name the XML tags the settings are saved under, so changing
    ''' a value changes the tag that gets written; XML saved before the change still carries the
    ''' old name.
    ''' </summary>
    Private Const VISCOSITY_TAG As String = "Viscosity"
    Private Const TRIALS_TAG As String = "Trials"
    Private Const ACCURACY_TAG As String = "Accuracy"
    Private Const CHECK_FREQ_TAG As String = "CheckFrequency"
    Private Const EMIT_EXPONENT_TAG As String = "EmitterExponent"
    Private Const HEADLOSS_MODEL_TAG As String = "HeadlossModel"
    Private Const DEMAND_MODEL_TAG As String = "DemandModel"
    Private Const DEMAND_MULT_TAG As String = "DemandMultiplier"
    Private Const PRESSURE_EXP_TAG As String = "PressureExponent"
    Private Const FLOW_CHANGE_TAG As String = "FlowChange"
    Private Const HEAD_ERROR_TAG As String = "HeadError"
    Private Const EMIT_BACKFLOW_TAG As String = "EmitterBackflow"
    Private Const REQ_PRESS_TAG As String = "RequiredPressure"
    Private Const MIN_PRESS_TAG As String = "MinimumPressure"
    Private Const DAMP_LIMIT_TAG As String = "DampingLimit"
    Private Const MAX_CHECKS_TAG As String = "MaximumChecks"


    ' Fields --------------------------------------------------------------------------------------------------

    ' the rules
    Friend WithEvents myRules As UIDObservableKeyedBindingListWithUndo(Of WaterRule)


End Class 'WNTRSettings
