' Holds the hydraulic solver settings of a site entity: specific gravity, viscosity, trial count,
' accuracy, check frequency and emitter exponent. Each setting has a plain setter that forwards to
' an indexed setter taking an IUndoPack. When the value differs, the indexed setter hands the
' change to the base UndoManager, along with a reset callback, the setting's event backing fields
' and a property-changed callback. Check functions validate the stored field by calling the
' matching Test function. Test functions validate any candidate value, add errors to a log and
' return that log so several checks can share it.
Imports MDT
Imports System.ComponentModel
Imports Common.Events
Imports Common.Logging
Imports Common.TMO
Imports Common.Util
Imports Common.Undoing
Imports System.ComponentModel.DataAnnotations
Imports Common.Databinding
Imports Common.Events.Extensions

Namespace Global.MDT
Partial Public Class WNTRSettings
    Inherits SiteEntity

#Region "Events"

    ''' Event raised in the owner which may cancel a required pressure change.
    Public Event ChangeRequiredPressureCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' The minimum pressure events use the same four-event shape as every setting. The Changing and
    ''' AfterChanging events carry ModifyingValueEventArgs, Changed carries
    ''' ModifiedValueWithUndoEventArgs, and Canceled carries ModifyValueCanceledEventArgs.
    ''' </summary>
    Public Event ChangingMinimumPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingMinimumPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event ChangedMinimumPressure As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeMinimumPressureCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

    ''' Events for the DampingLimit property
    Public Event ChangingDampingLimit As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingDampingLimit As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))
    Public Event ChangedDampingLimit As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeDampingLimitCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Variables"


#End Region

#Region "Properties"

    ''' <summary>
    ''' Resolved through GetTypeName with the "Name" key. The result is reused as the entity label
    ''' in every change description and log entry in this class.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of WNTRSettings)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the backing field as is, so a value that fails TestSpecificGravity can
    ''' still be read until someone runs a check.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("Specific gravity of the fluid.")>
    Public Property SpecificGravity As Double
        Get
            Return _specGrav
        End Get
        Set(ByVal value As Double)
            ' Each plain assignment builds a new UndoPack with an empty label, so it becomes its
            ' own undo unit. To group several setting changes, call the indexed overload with a
            ' shared pack.
            SpecificGravity(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Indexed overload that takes the undo pack. Because it is WriteOnly, reads must go through
    ''' the plain property.
    ''' </summary>
    Public WriteOnly Property SpecificGravity(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Assigning the current value does nothing: no events, no undo entry and no
            ' property-changed notification. Under Double comparison NaN never equals itself, so
            ' assigning NaN always goes through the manager.
            If value <> SpecificGravity Then
                ' The manager receives the old field value and the new value. It writes the field
                ' only through ResetSpecificGravity, not directly. It gets the raw event backing
                ' fields, which are Nothing when no handler is attached. The description built
                ' here records the old and new values, for example a change from 1.0 to 0.998.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, SPEC_GRAV_TAG, _specGrav, value,
                    New Common.Util.UtilFuncs.UnarySub(Of Double)(Sub(v As Double) ResetSpecificGravity(v)),
                    ChangingSpecificGravityEvent, AfterChangingSpecificGravityEvent, ChangedSpecificGravityEvent, ChangeSpecificGravityCanceledEvent,
                    New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)),
                    SPEC_GRAV_PROP, "Specific Gravity", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("specific gravity", TypeName, _specGrav, value), undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared, so a UI can get the display text from SPEC_GRAV_TAG without an instance.
    ''' </summary>
    Public Shared ReadOnly Property SpecificGravityDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), SPEC_GRAV_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Validates only the stored field. To validate a value before assigning it, call
    ''' TestSpecificGravity directly.
    ''' </summary>
    Public Overridable Function CheckSpecificGravity(Optional ByVal errLog As Log = Nothing) As Log
        Return TestSpecificGravity(_specGrav, errLog)
    End Function

    Public Overridable Function TestSpecificGravity(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ' The log passes through ValidateLog before any entry is added. The same reference is
        ' returned, so Check and Test calls can be chained into one log.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Zero and negatives are rejected. A value of 1.0 adds nothing, while 0.0 or -1.0 adds
        ' SPEC_GRAV_LT_EQ_0.
        If potential <= 0.0 Then
            ' TypeName is passed as the string argument for the entry, together with this entity
            ' and the driver's log entry registry.
            LOGENTMGR.AddEntryIf(Of String)(ERRS.SPEC_GRAV_LT_EQ_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

    <EventAffiliatedValue>
    <Description("Kinematic viscosity of the fluid.")>
    Public Property Viscosity As Double
        Get
            Return _viscosity
        End Get
        Set(ByVal value As Double)
            Viscosity(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Same undoable path as SpecificGravity. The manager writes the field through ResetViscosity,
    ''' and VISCOSITY_TAG serves as both tag and display name.
    ''' </summary>
    Public WriteOnly Property Viscosity(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            If value <> Viscosity Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, VISCOSITY_TAG, _viscosity, value,
                    New Common.Util.UtilFuncs.UnarySub(Of Double)(Sub(v As Double) ResetViscosity(v)),
                    ChangingViscosityEvent, AfterChangingViscosityEvent, ChangedViscosityEvent, ChangeViscosityCanceledEvent,
                    New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)),
                    VISCOSITY_PROP, VISCOSITY_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("viscosity", TypeName, _viscosity, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property ViscosityDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), VISCOSITY_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Checks the stored viscosity through TestViscosity, so overriding the test also changes this
    ''' check.
    ''' </summary>
    Public Overridable Function CheckViscosity(Optional ByVal errLog As Log = Nothing) As Log
        Return TestViscosity(_viscosity, errLog)
    End Function

    Public Overridable Function TestViscosity(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Only negative values are rejected, so 0.0 is a valid viscosity here, while -0.1 adds
        ' VISCOSITY_LT_0.
        If potential < 0.0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.VISCOSITY_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

    <EventAffiliatedValue>
    <Description("Maximum number of trials used to solve network hydraulics.")>
    Public Property Trials As Integer
        Get
            Return _trials
        End Get
        Set(ByVal value As Integer)
            Trials(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Integer version of the undoable setter. The value is compared and stored as an Integer, and
    ''' ResetTrials writes it.
    ''' </summary>
    Public WriteOnly Property Trials(ByVal undos As IUndoPack) As Integer
        Set(ByVal value As Integer)
            If value <> Trials Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Integer)(Me, StringID, TRIALS_TAG, _trials, value,
                    New Common.Util.UtilFuncs.UnarySub(Of Integer)(Sub(v As Integer) ResetTrials(v)),
                    ChangingTrialsEvent, AfterChangingTrialsEvent, ChangedTrialsEvent, ChangeTrialsCanceledEvent,
                    New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)),
                    TRIALS_PROP, TRIALS_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(Of Integer)("trials", TypeName, _trials, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property TrialsDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), TRIALS_TAG)
        End Get
    End Property

    Public Overridable Function CheckTrials(Optional ByVal errLog As Log = Nothing) As Log
        Return TestTrials(_trials, errLog)
    End Function

    ''' <summary>
    ''' Validates a candidate trial count without changing the object.
    ''' </summary>
    Public Overridable Function TestTrials(ByVal potential As Integer, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A count must be at least 1. Here 0 adds TRIALS_LT_EQ_0 and 1 passes.
        If potential <= 0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.TRIALS_LT_EQ_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

    <EventAffiliatedValue>
    <Description("Convergence criteria for hydraulic solutions.")>
    Public Property Accuracy As Double
        Get
            Return _accuracy
        End Get
        Set(ByVal value As Double)
            Accuracy(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' The manager writes the accuracy field through ResetAccuracy, and the description records the
    ''' old and new tolerances.
    ''' </summary>
    Public WriteOnly Property Accuracy(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            If value <> Accuracy Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, ACCURACY_TAG, _accuracy, value,
                    New Common.Util.UtilFuncs.UnarySub(Of Double)(Sub(v As Double) ResetAccuracy(v)),
                    ChangingAccuracyEvent, AfterChangingAccuracyEvent, ChangedAccuracyEvent, ChangeAccuracyCanceledEvent,
                    New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)),
                    ACCURACY_PROP, ACCURACY_TAG, Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("accuracy", TypeName, _accuracy, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property AccuracyDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), ACCURACY_TAG)
        End Get
    End Property

    Public Overridable Function CheckAccuracy(Optional ByVal errLog As Log = Nothing) As Log
        Return TestAccuracy(_accuracy, errLog)
    End Function

    Public Overridable Function TestAccuracy(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Zero passes this test. Only a negative tolerance such as -0.001 adds ACCURACY_LT_0.
        If potential < 0.0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.ACCURACY_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' The type is Double, so a fractional frequency such as 2.5 is stored and validated like any
    ''' other value.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("Number of solution trials that pass between status checks.")>
    Public Property CheckFrequency As Double
        Get
            Return _checkFreq
        End Get
        Set(ByVal value As Double)
            CheckFrequency(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the literal "Check Frequency" as its display name, and ResetCheckFrequency performs the
    ''' field write for the manager.
    ''' </summary>
    Public WriteOnly Property CheckFrequency(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            If value <> CheckFrequency Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WNTRSettings, Double)(Me, StringID, CHECK_FREQ_TAG, _checkFreq, value,
                    New Common.Util.UtilFuncs.UnarySub(Of Double)(Sub(v As Double) ResetCheckFrequency(v)),
                    ChangingCheckFrequencyEvent, AfterChangingCheckFrequencyEvent, ChangedCheckFrequencyEvent, ChangeCheckFrequencyCanceledEvent,
                    New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)),
                    CHECK_FREQ_PROP, "Check Frequency", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)("check frequency", TypeName, _checkFreq, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Public Shared ReadOnly Property CheckFrequencyDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WNTRSettings), CHECK_FREQ_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Delegates to TestCheckFrequency with the stored field, so the result depends only on
    ''' _checkFreq.
    ''' </summary>
    Public Overridable Function CheckCheckFrequency(Optional ByVal errLog As Log = Nothing) As Log
        Return TestCheckFrequency(_checkFreq, errLog)
    End Function

    Public Overridable Function TestCheckFrequency(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Only negative values add CHECK_FREQ_LT_EQ_0 here, and 0.0 passes this test.
        If potential < 0.0 Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.CHECK_FREQ_LT_EQ_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' The emitter exponent has no Test function among these members, so any Double is accepted on
    ''' assignment.
    ''' </summary>
    <EventAffiliatedValue>
    <Description("The exponent used when computing flow from an emitter.")>
    Public Property EmitterExponent As Double
        Get
            Return _emitExponent
        End Get
        Set(ByVal value As Double)
            ' Like every other setting, a plain assignment wraps itself in a new empty UndoPack
            ' and takes the indexed undoable path.
            EmitterExponent(New UndoPack("")) = value
        End Set
    End Property

#End Region

End Class

End Namespace
