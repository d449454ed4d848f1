' Defines the solver option properties of WNTRSettings, along with the validation, verification,
' to-do scanning, cloning and equality logic that goes with them. Each option's plain setter
' delegates to an indexed write-only overload that takes an IUndoPack. That overload hands the
' change to the undo manager, passing the current backing value, a Reset callback that writes the
' new value, the option's change events and a property-changed callback. Each Check method runs
' its matching Test method on the stored value, and VerifyUsability chains the base checks, the
' option checks and the rule checks into one shared log. The Rules collection also takes part in
' to-do scanning and in every equality route, and each of those routes ends in AllPropCompare.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports Common.Collections
Imports Common.Data
Imports Common.Progress
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Util
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Events
Imports Common.Undoing
Imports System.Numerics

Partial Public Class WNTRSettings
    Inherits SiteEntity

#Region "Private Fields"

#End Region

#Region "Properties"

#Region "EmitterExponent Property"



    ''' <summary>
    ''' Every Resetting event in this file has this shape: the entity, then the value before and
    ''' after the reset, typed to the property's own type.
    ''' </summary>
    Public Event ResettingEmitterExponent(entity As WNTRSettings, oldValue As Double, newValue As Double)

    ''' <summary>
    ''' The indexed overload is where every change to this option is applied. The caller's IUndoPack
    ''' goes to the undo manager together with the change, so the caller decides which pack records
    ''' it.
    ''' </summary>
    Public WriteOnly Property EmitterExponent(undos As IUndoPack) As Double
        Set(value As Double)
            ' An equal value skips the whole call, so assigning the current value raises no
            ' events, sends no property-changed notice and records nothing. For a Double, NaN
            ' never equals itself, so assigning NaN always reaches the manager.
            If value <> EmitterExponent Then
                ' The manager receives the current backing field as the old value and a lambda
                ' that calls ResetEmitterExponent, which is how the new value reaches the field.
                ' Next come the four event fields, the RaisePropertyChanged callback, the XML
                ' name, a display label and a built change description, and last the undo pack,
                ' Nothing and True.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, EMIT_EXPONENT_TAG, _emitExponent, value,
                    Sub(v As Double) ResetEmitterExponent(v),
                    ChangingEmitterExponentEvent, AfterChangingEmitterExponentEvent, ChangedEmitterExponentEvent, ChangeEmitterExponentCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    EMIT_EXPONENT_PROP, "Emitter Exponent", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("emitter coefficient", TypeName, _emitExponent, value), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display text is resolved from the WNTRSettings type, keyed by the JSON tag rather than the
    ''' property name, so changing the tag changes what this returns.
    ''' </summary>
    Public Shared ReadOnly Property EmitterExponentDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), EMIT_EXPONENT_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Validates the stored value, not a proposed one, by reusing the Test method, so an override
    ''' of TestEmitterExponent changes both paths.
    ''' </summary>
    Public Overridable Function CheckEmitterExponent(Optional errLog As Log = Nothing) As Log
        Return TestEmitterExponent(_emitExponent, errLog)
    End Function

    ''' <summary>
    ''' Takes a candidate value, so it can be called on a value that has not been assigned yet.
    ''' Entries go into errLog, and that log is returned. Example: -0.5 adds an entry, while 0 and
    ''' 2.5 add none.
    ''' </summary>
    Public Overridable Function TestEmitterExponent(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Each entry carries its error code, this entity as the subject, the driver's
            ' log-entry registry and TypeName as the String argument. The other Test methods in
            ' this file report through this same call shape.
            LOGENTMGR.AddEntryIf(Of String)(ERRS.EMIT_EXP_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "HeadlossModel Property"



    Public Event ResettingHeadlossModel(entity As WNTRSettings, oldValue As HeadlossModelEnum, newValue As HeadlossModelEnum)

    ''' <summary>
    ''' Description is the standard System.ComponentModel attribute that property grids read for
    ''' help text.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("Formula to use for computing head loss through a pipe.")>
    Public Property HeadlossModel As HeadlossModelEnum
        Get
            ' The getter reads the backing field directly, so reading never involves the undo
            ' manager.
            Return _headlossModel
        End Get
        Set(value As HeadlossModelEnum)
            ' The plain setter always creates a new UndoPack with an empty name, so each
            ' assignment through it reaches the undo manager in its own pack.
            HeadlossModel(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property HeadlossModel(undos As IUndoPack) As HeadlossModelEnum
        Set(value As HeadlossModelEnum)
            ' Same early exit as the other options: an unchanged enum value produces no events and
            ' no undo record.
            If value <> HeadlossModel Then
                ' The change follows the same route as EmitterExponent, with ResetHeadlossModel as
                ' the callback that writes _headlossModel.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, HeadlossModelEnum)(Me, StringID, HEADLOSS_MODEL_TAG, _headlossModel, value,
                    Sub(v As HeadlossModelEnum) ResetHeadlossModel(v),
                    ChangingHeadlossModelEvent, AfterChangingHeadlossModelEvent, ChangedHeadlossModelEvent, ChangeHeadlossModelCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    HEADLOSS_MODEL_PROP, "Headloss Model", Common.Undoing.UtilFuncs.BuildChangeDescription(Of HeadlossModelEnum)("headloss model", TypeName, _headlossModel, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property HeadlossModelDescription As String
        Get
            ' Display text is keyed by HEADLOSS_MODEL_TAG on the type, so it can be read without
            ' an instance.
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), HEADLOSS_MODEL_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Runs the Test method against the field, so whatever a subclass adds to TestHeadlossModel
    ''' also applies during VerifyUsability.
    ''' </summary>
    Public Overridable Function CheckHeadlossModel(Optional errLog As Log = Nothing) As Log
        Return TestHeadlossModel(_headlossModel, errLog)
    End Function

    ''' <summary>
    ''' The headloss model has no constraint here, so only the log is prepared. Any enum value
    ''' passes, including a numeric value cast to the enum that matches no named member.
    ''' </summary>
    Public Overridable Function TestHeadlossModel(potential As HeadlossModelEnum, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function

#End Region

#Region "DemandModel Property"



    Public Event ResettingDemandModel(entity As WNTRSettings, oldValue As DemandModelEnum, newValue As DemandModelEnum)

    <EventAffiliatedValue>
    <Description("Demand model for EPANET 2.2.")>
    Public Property DemandModel As DemandModelEnum
        Get
            Return _demandModel
        End Get
        Set(value As DemandModelEnum)
            ' Routes through the indexed overload, so there is a single place where DemandModel
            ' changes are compared, recorded and announced.
            DemandModel(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property DemandModel(undos As IUndoPack) As DemandModelEnum
        Set(value As DemandModelEnum)
            If value <> DemandModel Then
                ' The old value comes from _demandModel at the moment of the call, and the change
                ' description is built from that same field and the new value.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, DemandModelEnum)(Me, StringID, DEMAND_MODEL_TAG, _demandModel, value,
                    Sub(v As DemandModelEnum) ResetDemandModel(v),
                    ChangingDemandModelEvent, AfterChangingDemandModelEvent, ChangedDemandModelEvent, ChangeDemandModelCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    DEMAND_MODEL_PROP, "Demand Model", Common.Undoing.UtilFuncs.BuildChangeDescription(Of DemandModelEnum)("demand model", TypeName, _demandModel, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property DemandModelDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), DEMAND_MODEL_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Checks the currently stored demand model through TestDemandModel.
    ''' </summary>
    Public Overridable Function CheckDemandModel(Optional errLog As Log = Nothing) As Log
        Return TestDemandModel(_demandModel, errLog)
    End Function

    ''' <summary>
    ''' Any DemandModelEnum value is accepted, and no entry is ever added here.
    ''' </summary>
    Public Overridable Function TestDemandModel(potential As DemandModelEnum, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function

#End Region

#Region "DemandMultiplier Property"



    Public Event ResettingDemandMultiplier(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("The demand multiplier adjusts the values of baseline demands for all junctions.")>
    Public Property DemandMultiplier As Double
        Get
            Return _demandMult
        End Get
        Set(value As Double)
            ' Goes through the undoable path even when called from code that has no undo pack of
            ' its own.
            DemandMultiplier(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property DemandMultiplier(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> DemandMultiplier Then
                ' ResetDemandMultiplier is the only route by which the new value is written to
                ' _demandMult during this call.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, DEMAND_MULT_TAG, _demandMult, value,
                    Sub(v As Double) ResetDemandMultiplier(v),
                    ChangingDemandMultiplierEvent, AfterChangingDemandMultiplierEvent, ChangedDemandMultiplierEvent, ChangeDemandMultiplierCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    DEMAND_MULT_PROP, "Demand Multiplier", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("demand multiplier", TypeName, _demandMult, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property DemandMultiplierDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), DEMAND_MULT_TAG)
        End Get
    End Property

    Public Overridable Function CheckDemandMultiplier(Optional errLog As Log = Nothing) As Log
        ' Validates _demandMult as it is currently stored.
        Return TestDemandMultiplier(_demandMult, errLog)
    End Function

    Public Overridable Function TestDemandMultiplier(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Zero is allowed and only strictly negative multipliers are flagged. Example: 0 and 1.5
        ' pass, while -1 adds DEMAND_MULT_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.DEMAND_MULT_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "PressureExponent Property"



    Public Event ResettingPressureExponent(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("The pressure exponent.")>
    Public Property PressureExponent As Double
        Get
            Return _pressureExponent
        End Get
        Set(value As Double)
            ' Delegates with a fresh pack, so the pressure exponent change becomes its own undo
            ' record.
            PressureExponent(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property PressureExponent(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> PressureExponent Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, PRESSURE_EXP_TAG, _pressureExponent, value,
                    Sub(v As Double) ResetPressureExponent(v),
                    ChangingPressureExponentEvent, AfterChangingPressureExponentEvent, ChangedPressureExponentEvent, ChangePressureExponentCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    PRESSURE_EXP_PROP, "Pressure Exponent", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("pressure exponent", TypeName, _pressureExponent, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property PressureExponentDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), PRESSURE_EXP_TAG)
        End Get
    End Property

    Public Overridable Function CheckPressureExponent(Optional errLog As Log = Nothing) As Log
        Return TestPressureExponent(_pressureExponent, errLog)
    End Function

    Public Overridable Function TestPressureExponent(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The boundary is strict: 0 passes, while -0.01 adds PRESS_EXP_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.PRESS_EXP_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "FlowChange Property"



    Public Event ResettingFlowChange(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("Augments the accuracy option by adjusting the flow change convergence limit.")>
    Public Property FlowChange As Double
        Get
            Return _flowChange
        End Get
        Set(value As Double)
            ' Same delegation as the other options, which keeps the equality check and the
            ' recording in the indexed overload.
            FlowChange(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property FlowChange(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> FlowChange Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, FLOW_CHANGE_TAG, _flowChange, value,
                    Sub(v As Double) ResetFlowChange(v),
                    ChangingFlowChangeEvent, AfterChangingFlowChangeEvent, ChangedFlowChangeEvent, ChangeFlowChangeCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    FLOW_CHANGE_PROP, "Flow Change", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("flow change", TypeName, _flowChange, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property FlowChangeDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), FLOW_CHANGE_TAG)
        End Get
    End Property

    Public Overridable Function CheckFlowChange(Optional errLog As Log = Nothing) As Log
        Return TestFlowChange(_flowChange, errLog)
    End Function

    Public Overridable Function TestFlowChange(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A flow change of exactly 0 passes, and any negative value such as -0.001 adds
        ' FLOW_CHANGE_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.FLOW_CHANGE_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "HeadError Property"



    Public Event ResettingHeadError(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("Augments the accuracy option by adjusting the head error convergence limit.")>
    Public Property HeadError As Double
        Get
            Return _headError
        End Get
        Set(value As Double)
            HeadError(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property HeadError(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> HeadError Then
                ' The head error change reaches _headError only through the ResetHeadError lambda
                ' that the manager invokes.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, HEAD_ERROR_TAG, _headError, value,
                    Sub(v As Double) ResetHeadError(v),
                    ChangingHeadErrorEvent, AfterChangingHeadErrorEvent, ChangedHeadErrorEvent, ChangeHeadErrorCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    HEAD_ERROR_PROP, "Head Error", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("head error", TypeName, _headError, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property HeadErrorDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), HEAD_ERROR_TAG)
        End Get
    End Property

    Public Overridable Function CheckHeadError(Optional errLog As Log = Nothing) As Log
        Return TestHeadError(_headError, errLog)
    End Function

    Public Overridable Function TestHeadError(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A head error of 0 passes, and -0.5 adds HEAD_ERROR_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.HEAD_ERROR_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "EmitterBackflow Property"



    Public Event ResettingEmitterBackflow(entity As WNTRSettings, oldValue As Boolean, newValue As Boolean)

    <EventAffiliatedValue>
    <Description("")>
    Public Property EmitterBackflow As Boolean
        Get
            Return _emitBackflow
        End Get
        Set(value As Boolean)
            EmitterBackflow(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property EmitterBackflow(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If value <> EmitterBackflow Then
                ' For a Boolean, the early exit means only a real toggle is recorded, so setting
                ' True twice produces a single undo record.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Boolean)(Me, StringID, EMIT_BACKFLOW_TAG, _emitBackflow, value,
                    Sub(v As Boolean) ResetEmitterBackflow(v),
                    ChangingEmitterBackflowEvent, AfterChangingEmitterBackflowEvent, ChangedEmitterBackflowEvent, ChangeEmitterBackflowCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    EMIT_BACKFLOW_PROP, "Emitter Backflow", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("emitter backflow", TypeName, _emitBackflow, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property EmitterBackflowDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), EMIT_BACKFLOW_TAG)
        End Get
    End Property

    Public Overridable Function CheckEmitterBackflow(Optional errLog As Log = Nothing) As Log
        Return TestEmitterBackflow(_emitBackflow, errLog)
    End Function

    ''' <summary>
    ''' Both Boolean values are valid, so no entry is added. Unlike the other Test methods, this one
    ''' returns ValidateLog's result directly instead of the parameter.
    ''' </summary>
    Public Overridable Function TestEmitterBackflow(potential As Boolean, Optional errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region

#Region "RequiredPressure Property"



    Public Event ResettingRequiredPressure(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("The required nodal pressure.")>
    Public Property RequiredPressure As Double
        Get
            Return _requiredPressure
        End Get
        Set(value As Double)
            RequiredPressure(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property RequiredPressure(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> RequiredPressure Then
                ' Same undoable route, with _requiredPressure as the old value and
                ' ResetRequiredPressure as the writer.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, REQ_PRESS_TAG, _requiredPressure, value,
                    Sub(v As Double) ResetRequiredPressure(v),
                    ChangingRequiredPressureEvent, AfterChangingRequiredPressureEvent, ChangedRequiredPressureEvent, ChangeRequiredPressureCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    REQ_PRESS_PROP, "Required Pressure", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("required pressure", TypeName, _requiredPressure, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property RequiredPressureDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), REQ_PRESS_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Applies TestRequiredPressure's 0.1 floor to the stored value.
    ''' </summary>
    Public Overridable Function CheckRequiredPressure(Optional errLog As Log = Nothing) As Log
        Return TestRequiredPressure(_requiredPressure, errLog)
    End Function

    Public Overridable Function TestRequiredPressure(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The floor is 0.1 rather than 0. Example: 0.1 and 20 pass, while 0.05 and 0 both add
        ' REQ_PRESS_LT_0_PT_1.
        If potential < 0.1 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.REQ_PRESS_LT_0_PT_1, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "MinimumPressure Property"



    Public Event ResettingMinimumPressure(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("The global minimum nodal pressure.")>
    Public Property MinimumPressure As Double
        Get
            Return _minimumPressure
        End Get
        Set(value As Double)
            MinimumPressure(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property MinimumPressure(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> MinimumPressure Then
                ' The minimum pressure change goes to the manager with _minimumPressure as the
                ' prior value.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, MIN_PRESS_TAG, _minimumPressure, value,
                    Sub(v As Double) ResetMinimumPressure(v),
                    ChangingMinimumPressureEvent, AfterChangingMinimumPressureEvent, ChangedMinimumPressureEvent, ChangeMinimumPressureCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    MIN_PRESS_PROP, "Minimum Pressure", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("minimum pressure", TypeName, _minimumPressure, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property MinimumPressureDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), MIN_PRESS_TAG)
        End Get
    End Property

    Public Overridable Function CheckMinimumPressure(Optional errLog As Log = Nothing) As Log
        Return TestMinimumPressure(_minimumPressure, errLog)
    End Function

    Public Overridable Function TestMinimumPressure(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Zero is accepted here, unlike the 0.1 floor on RequiredPressure. Example: -1 adds
        ' MIN_PRESS_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.MIN_PRESS_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "DampingLimit Property"



    Public Event ResettingDampingLimit(entity As WNTRSettings, oldValue As Double, newValue As Double)

    <EventAffiliatedValue>
    <Description("Accuracy value at which solution damping begins.")>
    Public Property DampingLimit As Double
        Get
            Return _dampingLimit
        End Get
        Set(value As Double)
            DampingLimit(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property DampingLimit(undos As IUndoPack) As Double
        Set(value As Double)
            If value <> DampingLimit Then
                ' ResetDampingLimit receives the new value from the manager, and the description
                ' records the old and new limits.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, DAMP_LIMIT_TAG, _dampingLimit, value,
                    Sub(v As Double) ResetDampingLimit(v),
                    ChangingDampingLimitEvent, AfterChangingDampingLimitEvent, ChangedDampingLimitEvent, ChangeDampingLimitCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    DAMP_LIMIT_PROP, "Damping Limit", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("damping limit", TypeName, _dampingLimit, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property DampingLimitDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), DAMP_LIMIT_TAG)
        End Get
    End Property

    Public Overridable Function CheckDampingLimit(Optional errLog As Log = Nothing) As Log
        Return TestDampingLimit(_dampingLimit, errLog)
    End Function

    Public Overridable Function TestDampingLimit(potential As Double, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A damping limit of 0 passes, and -0.1 adds DAMP_LIMIT_LT_0.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.DAMP_LIMIT_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "MaximumChecks Property"



    Public Event ResettingMaximumChecks(entity As WNTRSettings, oldValue As Integer, newValue As Integer)

    <EventAffiliatedValue>
    <Description("Number of solution trials that pass between status check.")>
    Public Property MaximumChecks As Integer
        Get
            Return _maxChecks
        End Get
        Set(value As Integer)
            MaximumChecks(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property MaximumChecks(undos As IUndoPack) As Integer
        Set(value As Integer)
            If value <> MaximumChecks Then
                ' Integer values compare exactly, so any different count goes through the manager.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Integer)(Me, StringID, MAX_CHECKS_TAG, _maxChecks, value,
                    Sub(v As Integer) ResetMaximumChecks(v),
                    ChangingMaximumChecksEvent, AfterChangingMaximumChecksEvent, ChangedMaximumChecksEvent, ChangeMaximumChecksCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    MAX_CHECKS_PROP, "Maximum Checks", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Integer)("maximum checks", TypeName, _maxChecks, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property MaximumChecksDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), MAX_CHECKS_TAG)
        End Get
    End Property

    Public Overridable Function CheckMaximumChecks(Optional errLog As Log = Nothing) As Log
        Return TestMaximumChecks(_maxChecks, errLog)
    End Function

    Public Overridable Function TestMaximumChecks(potential As Integer, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Only negative counts are flagged. Example: 0 and 10 pass, while -1 adds an entry.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.MAX_CHECKS_LT_EQ_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

#End Region

#Region "Rules Property"

    ''' <summary>
    ''' JSON tagname for property <see cref="Rules"/>
    ''' </summary>
    Public Const RULES_TAG As String = "rules"

    ''' <summary>
    ''' XML name for property <see cref="Rules"/>
    ''' </summary>
    Public Const RULES_PROP As String = "Rules"

    ''' <summary>
    ''' Returns the backing myRules collection, keyed by Guid. The property has no setter, so rules
    ''' change only through the collection's own members. Verification, to-do scanning and every
    ''' equality path in this file read myRules.
    ''' </summary>
    Public ReadOnly Property Rules As IKeyedCollectionWithUndo(Of Guid, WaterRule)
        Get
            Return myRules
        End Get
    End Property

    ''' <summary>
    ''' Adds no entries itself; it is an overridable step that CheckRules runs after the per-rule
    ''' verification.
    ''' </summary>
    Public Overridable Function CheckRulesForPumps(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function

    Public Overridable Function CheckRules(Optional errLog As Log = Nothing) As Log
        ' The log returned by VerifyEntities is the one passed on and returned, so the rule
        ' verification and CheckRulesForPumps write into the same log.
        errLog = Common.Entities.UtilFuncs.VerifyEntities(myRules, errLog, Nothing)
        ' The return value is discarded, so an override must add to the log it is given rather
        ' than return a replacement.
        CheckRulesForPumps(errLog)
        Return errLog
    End Function

#End Region

#End Region

#Region "Verification"

    ''' <summary>
    ''' Base verification runs first, and its returned log becomes the shared log. The checks then
    ''' add to it in the listed order, so entries come out grouped by option. The intermediate
    ''' return values are discarded, and the caller receives the log returned by CheckRules.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckSpecificGravity(errLog)
        CheckViscosity(errLog)
        CheckTrials(errLog)
        CheckAccuracy(errLog)
        CheckCheckFrequency(errLog)
        CheckEmitterExponent(errLog)
        CheckHeadlossModel(errLog)
        CheckDemandModel(errLog)
        CheckDemandMultiplier(errLog)
        CheckPressureExponent(errLog)
        CheckFlowChange(errLog)
        CheckHeadError(errLog)
        CheckEmitterBackflow(errLog)
        CheckRequiredPressure(errLog)
        CheckMinimumPressure(errLog)
        CheckDampingLimit(errLog)
        CheckMaximumChecks(errLog)
        Return CheckRules(errLog)
    End Function

    ''' <summary>
    ''' Scans only the rules' notes. The entity's own notes are handled by the base call in
    ''' CheckNotesForToDos, and ignoreCase defaults to True.
    ''' </summary>
    Public Overridable Function CheckRuleNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myRules, toDoLog, ignoreCase)
    End Function

    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Return CheckRuleNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Collects prototypes from the base chain first, then LOGENTMGR's full set, which is the same
    ''' manager the Test methods report through.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' This is Shared, so it runs without an instance. It calls the generic Entity registration
    ''' explicitly, then registers this class's entries into the same registry, in that order.
    ''' </summary>
    Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Common.Entities.Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region

#Region "Cloning and Installation"

    ''' <summary>
    ''' Builds the copy through the copy constructor, forwarding copyUID unchanged.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New WNTRSettings(Me, copyUID)
    End Function

    ''' <summary>
    ''' Clones for a given site by passing forSite to the constructor together with copyUID.
    ''' </summary>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        Return New WNTRSettings(Me, forSite, copyUID)
    End Function

    ''' <summary>
    ''' Always throws ApplicationError, whatever undo pack is passed, so generic site-install code
    ''' cannot place WNTR settings into a site through this method.
    ''' </summary>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install WNTR settings directly into a site.")
    End Sub

#End Region

#Region "Equality"

    ''' <summary>
    ''' A reference to itself returns True at once. Any object that is not a WNTRSettings, including
    ''' Nothing, gives False; otherwise the result comes from the = operator below.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim otherSettings As WNTRSettings = TryCast(obj, WNTRSettings)
            Return otherSettings IsNot Nothing AndAlso Me = otherSettings
        End If
    End Function

    ''' <summary>
    ''' Checks run in order: type, base entity equality under the GUID map, rule lists matched
    ''' through idMap, then AllPropCompare. The first mismatch returns False.
    ''' </summary>
    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim otherSettings As WNTRSettings = TryCast(other, WNTRSettings)
            If otherSettings Is Nothing Then
                Return False
            ElseIf Not MyBase.Equals(other, idMap) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(Of WaterRule, WaterRule)(otherSettings.myRules, myRules, idMap, True) Then
                Return False
            Else
                Return AllPropCompare(otherSettings, Me)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same shape as the GUID-mapped Equals, but unique IDs are ignored: rules are matched with the
    ''' shared NonGUIDComparer instance instead of an idMap.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim otherSettings As WNTRSettings = TryCast(other, WNTRSettings)
            If otherSettings Is Nothing Then
                Return False
            ElseIf Not MyBase.NonGUIDEquals(other) Then
                Return False
            ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of WaterRule, WaterRule)(otherSettings.myRules, myRules, IUniquelyIdentified.NonGUIDComparer(Of WaterRule).INSTANCE) Then
                Return False
            Else
                Return AllPropCompare(otherSettings, Me)
            End If
        End If
    End Function

    ''' <summary>
    ''' Both sides are cast to Entity so that Entity's = operator is used. Without the cast, this
    ''' operator would call itself. Rules are then compared with no comparer, and AllPropCompare
    ''' decides the rest.
    ''' </summary>
    Public Shared Operator =(o1 As WNTRSettings, o2 As WNTRSettings) As Boolean
        If Not (CType(o1, Common.Entities.Entity) = CType(o2, Common.Entities.Entity)) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of WaterRule, WaterRule)(o1.myRules, o2.myRules, Nothing) Then
            Return False
        Else
            Return AllPropCompare(o1, o2)
        End If
    End Operator

    ''' <summary>
    ''' Visual Basic requires = and &lt;&gt; to be declared as a pair, and this one just negates the
    ''' = result, so both always agree.
    ''' </summary>
    Public Shared Operator <>(o1 As WNTRSettings, o2 As WNTRSettings) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

End Class
