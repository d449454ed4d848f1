' Holds the controller settings for an islanded microgrid: a controller type plus five numeric
' values for generator restart delay, generator and bus synchronization delays, minimum power
' dispatch threshold and forecast duration. Every public setter goes through
' UndoManager.ExecuteUndoablePropertyChange, which receives the old and new values, a Reset proxy
' that writes the field, and four events (changing, after changing, changed, canceled). Private
' handlers on the five numeric Changing events run the matching Test method so a negative value
' cancels the change. Validation, equality, cloning and archive serialization all read the same
' six fields, so a new setting has to be added in each of those places.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports RCBase

''' <summary>
''' The TypeName attribute text is what GetTypeName(Me, "Name") in the TypeName property reads, and
''' that result is the {0} argument in every error message this class logs.
''' </summary>
<TypeName("islanded performance and reliability microgrid controller settings")>
Public Class MicrogridControllerSettings
    Inherits Entity


#Region "Nested Classes"

    ''' <summary>
    ''' Stored in _controller, written to the archive as an Int32 and cast back on load. The integer
    ''' behind each member is therefore persisted, so reordering or inserting members changes how
    ''' existing archives load.
    ''' </summary>
    Public Enum ControllerTypeEnum
        ''' <summary>
        ''' Display and Description attributes carry the text shown for each member; no code in this
        ''' class reads them.
        ''' </summary>
        <Global.System.ComponentModel.DataAnnotations.Display(Name:="Standard Microgrid Controller")>
        <Global.System.ComponentModel.Description("A controller that reserves the battery(ies) as a last " &
                                                  "resort and charges it(them) with any available resources.")>
        Standard

        <Global.System.ComponentModel.DataAnnotations.Display(Name:="Battery User Microgrid Controller")>
        <Global.System.ComponentModel.Description("A controller that prioritizes battery use to serve load and " &
                                                  "charges the battery only using renewable resources.")>
        BatteryUser
    End Enum

    ''' <summary>
    ''' Each member indexes both a log entry prototype registered in the shared constructor and the
    ''' entry that a Test method adds for a negative value.
    ''' </summary>
    Private Enum ERRS
        GEN_RESTART_LT_0
        GEN_SYNC_LT_0
        BUS_SYNC_LT_0
        DISPATCH_THRESH_LT_0
        FORECAST_DUR_LT_0
    End Enum

#End Region

#Region "Public Events"

#Region "ControllerType Changing Value Event"

    ''' <summary>
    ''' Raised before the controller type changes. No handler in this class listens to it, so the
    ''' controller type is never validated here and only outside subscribers can cancel the change.
    ''' </summary>
    Public Event ChangingControllerType As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of ControllerTypeEnum))


    ''' <summary>
    ''' The Changing, AfterChanging, Changed and Canceled events for each setting are passed
    ''' together as their backing delegate fields to ExecuteUndoablePropertyChange, which decides
    ''' when each one fires.
    ''' </summary>
    Public Event AfterChangingControllerType As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of ControllerTypeEnum))


    ''' <summary>
    ''' The Changed events carry ModifiedValueWithUndoEventArgs, unlike the Changing and
    ''' AfterChanging events, which carry ModifyingValueEventArgs.
    ''' </summary>
    Public Event ChangedControllerType As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of ControllerTypeEnum))


    ''' <summary>
    ''' Canceled events carry ModifyValueCanceledEventArgs; for the numeric settings, a cancel can
    ''' come from the private Changing handlers when a Test method logs an error.
    ''' </summary>
    Public Event ChangeControllerTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of ControllerTypeEnum))

#End Region

#Region "Generator Restart Delay Changing Value Event"

    ''' <summary>
    ''' The handler me_ChangingGeneratorRestartDelay subscribes to this event and cancels the change
    ''' when the new value is negative.
    ''' </summary>
    Public Event ChangingGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event AfterChangingGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event ChangedGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of Double))


    Public Event ChangeGeneratorRestartDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Bus Syncronization Delay Changing Value Event"

    Public Event ChangingBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event AfterChangingBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event ChangedBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of Double))


    Public Event ChangeBusSyncDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Generator Syncronization Delay Changing Value Event"

    Public Event ChangingGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event AfterChangingGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event ChangedGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of Double))


    Public Event ChangeGeneratorSyncDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Minimum Power Dispatch Threshold Changing Value Event"

    Public Event ChangingMinimumPowerDispatchThreshold As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event AfterChangingMinimumPowerDispatchThreshold As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event ChangedMinimumPowerDispatchThreshold As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of Double))


    Public Event ChangeMinimumPowerDispatchThresholdCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Forecast Duration Changing Value Event"

    Public Event ChangingForecastDuration As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event AfterChangingForecastDuration As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyingValueEventArgs(Of Double))


    Public Event ChangedForecastDuration As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifiedValueWithUndoEventArgs(Of Double))


    Public Event ChangeForecastDurationCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridControllerSettings,
        ModifyValueCanceledEventArgs(Of Double))

#End Region

#End Region

#Region "Private Shared Fields"

    ''' <summary>
    ''' Shared across all instances. It is filled with one prototype per ERRS member in the shared
    ''' constructor and is used by every Test method, by GetEntryPrototypes and by
    ''' RegisterAllLogEntries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

    ''' <summary>
    ''' Property metadata handed to the undo manager with each change. These fields are resolved
    ''' once in the shared constructor from the non-indexed property of the matching name.
    ''' </summary>
    Private Shared ReadOnly GEN_RESTART_PROP As Reflection.PropertyInfo

    Private Shared ReadOnly CONTROLLER_PROP As Reflection.PropertyInfo

    Private Shared ReadOnly GEN_SYNC_PROP As Reflection.PropertyInfo

    Private Shared ReadOnly BUS_SYNC_PROP As Reflection.PropertyInfo

    Private Shared ReadOnly DISPATCH_THRESH_PROP As Reflection.PropertyInfo

    Private Shared ReadOnly FORECAST_DUR_PROP As Reflection.PropertyInfo

#End Region

#Region "Private Constants"

    ''' <summary>
    ''' The tag constants are archive keys in Serialize and Deserialize. All except CONTROLLER_TAG
    ''' also name a public property, so the shared constructor reuses them for reflection lookups,
    ''' and renaming one breaks that lookup.
    ''' </summary>
    Private Const CONTROLLER_TAG As String = "Controller"

    Private Const GEN_RSTRT_DELAY_TAG As String = "GeneratorRestartDelay"

    Private Const GEN_SYNC_DELAY_TAG As String = "GeneratorSyncDelay"

    Private Const GEN_MIN_PWR_DSPTCH_TAG As String = "MinimumPowerDispatchThreshold"

    Private Const FORECAST_DUR_TAG As String = "ForecastDuration"

    Private Const BUS_SYNC_DEL_TAG As String = "BusSyncDelay"

#End Region

#Region "Fields"

    ''' <summary>
    ''' New instances start with the Standard controller; the copy constructor overwrites this and
    ''' Deserialize may too.
    ''' </summary>
    Private _controller As ControllerTypeEnum = ControllerTypeEnum.Standard

    ''' <summary>
    ''' Field initializers give a fresh instance 15, 15, 20, 0.4 and 1. When a tag is absent,
    ''' Deserialize falls back to different values for the three delays.
    ''' </summary>
    Private _genRestartDelay As Double = 15

    Private _genSyncDelay As Double = 15

    Private _busSyncDelay As Double = 20

    ''' <summary>
    ''' Only negative values are rejected by TestMinimumPowerDispatchThreshold, so no upper limit is
    ''' enforced here.
    ''' </summary>
    Private _minPowDispatchThresh As Double = 0.4

    Private _forecastDur As Double = 1

#End Region

#Region "Properties"

    ''' <summary>
    ''' Resolved per instance through GetTypeName with the "Name" key; it feeds the change
    ''' descriptions and the {0} slot of every logged error.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#Region "ControllerType Property"

    ''' <summary>
    ''' EventAffiliatedValue marks each public property whose changes are reported through the event
    ''' sets declared above.
    ''' </summary>
    <EventAffiliatedValue>
    Public Property ControllerType As ControllerTypeEnum
        Get
            Return _controller
        End Get
        Set
            ' A plain assignment wraps the change in a new, unnamed UndoPack. Callers that want
            ' several changes grouped into one pack use the indexed overload instead.
            ControllerType(New UndoPack("")) = Value
        End Set
    End Property

    ''' <summary>
    ''' ControllerType(undos) = value sets the controller type within the given pack, like the
    ''' other properties' named undo overloads.
    ''' </summary>
    Public WriteOnly Property ControllerType(undos As IUndoPack) As ControllerTypeEnum
        Set
            ' Assigning the current value is a no-op: no events fire and nothing is recorded in
            ' the pack.
            If Value <> _controller Then
                ' The literal "ControllerType" here differs from CONTROLLER_TAG, which is the
                ' archive key, so the two must not be assumed interchangeable. The final arguments
                ' pass the caller's pack, Nothing and True on to the undo manager in the same way
                ' as the other setters.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "ControllerType", _controller, Value,
                                                          Sub(v) ResetController(v), ChangingControllerTypeEvent,
                                                          AfterChangingControllerTypeEvent,
                                                          ChangedControllerTypeEvent,
                                                          ChangeControllerTypeCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), CONTROLLER_PROP,
                                                          "Controller Type",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of ControllerTypeEnum)(
                                                              "controller type", TypeName, _controller, Value),
                                                          undos, Nothing, True)
            End If
        End Set

    End Property

#End Region

#Region "GeneratorRestartDelay Property"

    <EventAffiliatedValue>
    Public Property GeneratorRestartDelay As Double
        Get
            Return _genRestartDelay
        End Get
        Set
            ' Same pattern as ControllerType: each plain set gets its own new UndoPack.
            GeneratorRestartDelay(New UndoPack("")) = Value
        End Set
    End Property

    Public WriteOnly Property GeneratorRestartDelay(undos As IUndoPack) As Double
        Set
            ' Compares against the getter, which returns _genRestartDelay. Double equality is
            ' exact, so 15 and 15.0000001 count as a change.
            If Value <> GeneratorRestartDelay Then
                ' Argument order matches the other setters: entity, its StringID, property tag,
                ' old value, new value, field-writing proxy, the four events, the PropertyChanged
                ' raiser, the reflection info, a display name and a generated change description
                ' built from the old and new values.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, GEN_RSTRT_DELAY_TAG, _genRestartDelay, Value,
                                                          Sub(v) ResetGeneratorRestartDelay(v),
                                                          ChangingGeneratorRestartDelayEvent,
                                                          AfterChangingGeneratorRestartDelayEvent,
                                                          ChangedGeneratorRestartDelayEvent,
                                                          ChangeGeneratorRestartDelayCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), GEN_RESTART_PROP,
                                                          "Generator Restart Delay",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)(
                                                              "generator restart delay", TypeName, _genRestartDelay,
                                                              Value),
                                                          undos, Nothing, True)
            End If
        End Set
    End Property

#End Region

#Region "BusSyncDelay Property"

    <EventAffiliatedValue>
    Public Property BusSyncDelay As Double
        Get
            Return _busSyncDelay
        End Get
        Set
            BusSyncDelay(New UndoPack("")) = Value
        End Set
    End Property

    Public WriteOnly Property BusSyncDelay(undos As IUndoPack) As Double
        Set
            If Value <> BusSyncDelay Then
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, BUS_SYNC_DEL_TAG, _busSyncDelay, Value,
                                                          Sub(v) ResetBusSyncDelay(v), ChangingBusSyncDelayEvent,
                                                          AfterChangingBusSyncDelayEvent, ChangedBusSyncDelayEvent,
                                                          ChangeBusSyncDelayCanceledEvent, Sub(s) RaisePropertyChanged(s),
                                                          BUS_SYNC_PROP,
                                                          "Bus Synchronization Delay",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)(
                                                              "bus synchronization delay", TypeName, _busSyncDelay,
                                                              Value),
                                                          undos, Nothing, True)
            End If
        End Set

    End Property

#End Region

#Region "GeneratorSyncDelay Property"

    <EventAffiliatedValue>
    Public Property GeneratorSyncDelay As Double
        Get
            Return _genSyncDelay
        End Get
        Set
            GeneratorSyncDelay(New UndoPack("")) = Value
        End Set
    End Property

    Public WriteOnly Property GeneratorSyncDelay(undos As IUndoPack) As Double
        Set
            If Value <> GeneratorSyncDelay Then
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, GEN_SYNC_DELAY_TAG, _genSyncDelay, Value,
                                                          Sub(v) ResetGeneratorSyncDelay(v),
                                                          ChangingGeneratorSyncDelayEvent,
                                                          AfterChangingGeneratorSyncDelayEvent,
                                                          ChangedGeneratorSyncDelayEvent,
                                                          ChangeGeneratorSyncDelayCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), GEN_SYNC_PROP,
                                                          "Generator Synchronization Delay",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)(
                                                              "generator synchronization delay", TypeName, _genSyncDelay,
                                                              Value),
                                                          undos, Nothing, True)
            End If
        End Set
    End Property


#End Region

#Region "MinimumPowerDispatchThreshold Property"

    <EventAffiliatedValue>
    Public Property MinimumPowerDispatchThreshold As Double
        Get
            Return _minPowDispatchThresh
        End Get
        Set
            MinimumPowerDispatchThreshold(New UndoPack("")) = Value
        End Set
    End Property

    Public WriteOnly Property MinimumPowerDispatchThreshold(undos As IUndoPack) As Double
        Set
            If Value <> MinimumPowerDispatchThreshold Then
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, GEN_MIN_PWR_DSPTCH_TAG, _minPowDispatchThresh,
                                                          Value,
                                                          Sub(v) ResetMinimumPowerDispatchThreshold(v),
                                                          ChangingMinimumPowerDispatchThresholdEvent,
                                                          AfterChangingMinimumPowerDispatchThresholdEvent,
                                                          ChangedMinimumPowerDispatchThresholdEvent,
                                                          ChangeMinimumPowerDispatchThresholdCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), DISPATCH_THRESH_PROP,
                                                          "Minimum Power Dispatch Threshold",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)(
                                                              "minimum power dispatch threshold", TypeName,
                                                              _minPowDispatchThresh, Value),
                                                          undos, Nothing, True)
            End If
        End Set
    End Property

#End Region

#Region "ForecastDuration Property"

    <EventAffiliatedValue>
    Public Property ForecastDuration As Double
        Get
            Return _forecastDur
        End Get
        Set
            ForecastDuration(New UndoPack("")) = Value
        End Set
    End Property

    Public WriteOnly Property ForecastDuration(undos As IUndoPack) As Double
        Set
            If Value <> ForecastDuration Then
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FORECAST_DUR_TAG, _forecastDur, Value,
                                                          Sub(v) ResetForecastDuration(v),
                                                          ChangingForecastDurationEvent,
                                                          AfterChangingForecastDurationEvent,
                                                          ChangedForecastDurationEvent,
                                                          ChangeForecastDurationCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), FORECAST_DUR_PROP,
                                                          "Forecast Duration",
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Double)(
                                                              "forecast duration", TypeName, _forecastDur, Value),
                                                          undos, Nothing, True)
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Methods"

#Region "Validation Methods"

#Region "Generator Restart Delay Validation Methods"

    ''' <summary>
    ''' Check validates the stored field, while Test validates a candidate value. The Changing
    ''' handlers call Test before a change, and VerifyUsability calls Check on the current state.
    ''' </summary>
    Public Overridable Function CheckGeneratorRestartDelay(Optional errLog As Log = Nothing) As Log
        Return TestGeneratorRestartDelay(_genRestartDelay, errLog)
    End Function

    ''' <summary>
    ''' Returns the log it was given, after ValidateLog has processed it. The handlers pass no log
    ''' and give the returned log straight to CancelIfErrors.
    ''' </summary>
    Public Overridable Function TestGeneratorRestartDelay(potential As Double, Optional errLog As Log = Nothing) _
        As Log

        ValidateLog(errLog)

        ' Zero is accepted; only a strictly negative value adds an entry. For example, -1 adds
        ' GEN_RESTART_LT_0 with TypeName as {0}, while 0 adds nothing.
        If potential < 0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.GEN_RESTART_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

        Return errLog
    End Function

#End Region

#Region "Bus Syncronization Delay Validation Methods"

    Public Overridable Function CheckBusSyncDelay(Optional errLog As Log = Nothing) As Log
        Return TestBusSyncDelay(_busSyncDelay, errLog)
    End Function

    Public Overridable Function TestBusSyncDelay(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential < 0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.BUS_SYNC_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

        Return errLog
    End Function

#End Region

#Region "Generator Syncronization Delay Validation Methods"

    Public Overridable Function CheckGeneratorSyncDelay(Optional errLog As Log = Nothing) As Log
        Return TestGeneratorSyncDelay(_genSyncDelay, errLog)
    End Function

    Public Overridable Function TestGeneratorSyncDelay(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential < 0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.GEN_SYNC_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

        Return errLog
    End Function

#End Region

#Region "Minimum Power Dispatch Threshold Validation Methods"

    Public Overridable Function CheckMinimumPowerDispatchThreshold(Optional errLog As Log = Nothing) As Log
        Return TestMinimumPowerDispatchThreshold(_minPowDispatchThresh, errLog)
    End Function

    Public Overridable Function TestMinimumPowerDispatchThreshold(
        potential As Double,
        Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        If potential < 0 _
        Then LOGENTMGR.AddEntryIf(Of String)(ERRS.DISPATCH_THRESH_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

        Return errLog
    End Function

#End Region

#Region "Forecast Duration Validation Methods"

    Public Overridable Function CheckForecastDuration(Optional errLog As Log = Nothing) As Log
        Return TestForecastDuration(_forecastDur, errLog)
    End Function

    Public Overridable Function TestForecastDuration(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If potential < 0 _
        Then LOGENTMGR.AddEntryIf(Of String)(ERRS.FORECAST_DUR_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

        Return errLog
    End Function

#End Region

#End Region

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MicrogridControllerSettings(Me, copyUID)
    End Function

    ''' <summary>
    ''' Runs the five numeric checks against one shared log and then the base checks. ControllerType
    ''' gets no check, since every enum value is accepted.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' The calls can run in any order because each one only appends to errLog; none of them
        ' stops the others.
        CheckBusSyncDelay(errLog)
        CheckGeneratorSyncDelay(errLog)
        CheckMinimumPowerDispatchThreshold(errLog)
        CheckForecastDuration(errLog)
        CheckGeneratorRestartDelay(errLog)

        ' The base result is returned, so the log handed back comes from Entity.VerifyUsability
        ' after it has received this class's entries.
        Return MyBase.VerifyUsability(errLog)
    End Function


    ''' <summary>
    ''' Lists the base prototypes first and then the five prototypes built in the shared
    ''' constructor.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shadows the Entity version so that registering this type also registers the base entries
    ''' first and then this class's five entries in the given registry.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#Region "Equality Methods"

    ''' <summary>
    ''' Reference identity returns True at once. Otherwise a non-MicrogridControllerSettings object
    ''' gives False, and a matching type goes through the overloaded = operator.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim c As MicrogridControllerSettings = TryCast(obj, MicrogridControllerSettings)
            ' Me = c calls the shared operator below, which compares as Entity first and then
            ' compares all six fields.
            Return c IsNot Nothing AndAlso Me = c
        End If
    End Function

    ''' <summary>
    ''' Requires the same concrete type, base equality under the given GUID map, and equal values in
    ''' all six fields, in that order, stopping at the first mismatch.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else

            Dim o As MicrogridControllerSettings = TryCast(other, MicrogridControllerSettings)

            If o Is Nothing Then
                Return False
            ElseIf Not MyBase.Equals(other, idMap) Then
                Return False
            Else
                Return AllPropCompare(Me, o)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same structure as the GUID-mapped Equals, but it uses the base NonGUIDEquals, so two
    ''' separately created settings with equal fields can compare equal here.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        If other Is Me Then
            Return True
        Else

            Dim o As MicrogridControllerSettings = TryCast(other, MicrogridControllerSettings)

            If o Is Nothing Then
                Return False
            ElseIf Not MyBase.NonGUIDEquals(other) Then
                Return False
            Else
                Return AllPropCompare(Me, o)
            End If
        End If
    End Function

#Region "Operator Overloads"

    ''' <summary>
    ''' Casting to Entity runs the base class equality operator before any field is compared; if it
    ''' returns False, the fields are never checked.
    ''' </summary>
    Public Shared Operator =(o1 As MicrogridControllerSettings, o2 As MicrogridControllerSettings) As Boolean
        ' The result is True only when the Entity comparison holds and AllPropCompare finds all
        ' six fields equal.
        If CType(o1, Entity) = CType(o2, Entity) _
        Then Return AllPropCompare(o1, o2) _
        Else Return False
    End Operator

    ''' <summary>
    ''' Defined as the exact negation of = so the two operators can never disagree.
    ''' </summary>
    Public Shared Operator <>(o1 As MicrogridControllerSettings, o2 As MicrogridControllerSettings) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#End Region

#Region "Serialization"

    ''' <summary>
    ''' The base data is written first, then the six fields under their tags. The controller type is
    ''' written as an integer and the five numeric settings as doubles.
    ''' </summary>
    Public Overrides Function Serialize(
        typeTag As Object,
        into As IOutputArchiveNode,
        forAppVersion As Version,
        Optional errLog As Log = Nothing) As Log


        ' errLog is replaced with the log the base returns, so entries from base serialization
        ' carry through to the caller.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The enum converts implicitly to its underlying integer here; Deserialize casts it back.
        into.AddInt32(CONTROLLER_TAG, _controller)
        into.AddDouble(GEN_RSTRT_DELAY_TAG, _genRestartDelay)
        into.AddDouble(GEN_SYNC_DELAY_TAG, _genSyncDelay)
        into.AddDouble(GEN_MIN_PWR_DSPTCH_TAG, _minPowDispatchThresh)
        into.AddDouble(FORECAST_DUR_TAG, _forecastDur)
        into.AddDouble(BUS_SYNC_DEL_TAG, _busSyncDelay)

        Return errLog
    End Function

    ''' <summary>
    ''' Mirrors Serialize. Base data is read first, then each field by its tag, with a fallback
    ''' value and the entity's StringID passed to each Extract call.
    ''' </summary>
    Public Overrides Function Deserialize(
        typeTag As Object,
        from As IInputArchiveNode,
        forAppVersion As Version,
        Optional errLog As Log = Nothing) As Log

        ' Reading the base first keeps StringID available for the Extract calls below.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' A missing controller tag falls back to the integer for Standard. The read integer is
        ' cast to the enum without range checking in this code.
        _controller =
            CType(
                ExtractInt32(from, CONTROLLER_TAG, CInt(ControllerTypeEnum.Standard), errLog,
                             StringID, "Standard Controller"),
                ControllerTypeEnum)
        ' The fallback for a missing tag is 15 / 3600, about 0.004167, not the field initializer's
        ' 15. The same pattern gives 20 / 3600, about 0.005556, for the bus delay and 15 / 3600
        ' for the restart delay.
        _genSyncDelay = ExtractDouble(from, GEN_SYNC_DELAY_TAG, 15 / (60 * 60), errLog, StringID, "")
        _busSyncDelay = ExtractDouble(from, BUS_SYNC_DEL_TAG, 20 / (60 * 60), errLog, StringID, "")
        _genRestartDelay = ExtractDouble(from, GEN_RSTRT_DELAY_TAG, 15 / (60 * 60), errLog, StringID, "")
        ' The threshold and forecast fallbacks, 0.4 and 1, match the field initializers.
        _minPowDispatchThresh = ExtractDouble(from, GEN_MIN_PWR_DSPTCH_TAG, 0.4, errLog, StringID, "")
        _forecastDur = ExtractDouble(from, FORECAST_DUR_TAG, 1, errLog, StringID, "")

        Return errLog
    End Function

#End Region

#Region "Proxy Methods"

    ''' <summary>
    ''' The Reset subs write a field directly, with no validation or events. They are passed to the
    ''' undo manager as the delegate it uses to apply a value.
    ''' </summary>
    Protected Sub ResetController(proxy As ControllerTypeEnum)
        _controller = proxy
    End Sub

    Protected Sub ResetGeneratorRestartDelay(delay As Double)
        _genRestartDelay = delay
    End Sub

    Protected Sub ResetBusSyncDelay(delay As Double)
        _busSyncDelay = delay
    End Sub

    Protected Sub ResetGeneratorSyncDelay(delay As Double)
        _genSyncDelay = delay
    End Sub

    Protected Sub ResetMinimumPowerDispatchThreshold(threshold As Double)
        _minPowDispatchThresh = threshold
    End Sub

    Protected Sub ResetForecastDuration(duration As Double)
        _forecastDur = duration
    End Sub

#End Region

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The Handles Me clauses attach these handlers to this instance's own events, so every setter
    ''' that raises a Changing event runs the matching Test.
    ''' </summary>
    Private Sub me_ChangingGeneratorSyncDelay(sender As MicrogridControllerSettings,
                                              args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingGeneratorSyncDelay

        ' The test runs without a shared log, so each check starts from its own log;
        ' CancelIfErrors cancels the pending change when that log holds errors, and the property
        ' keeps its old value.
        args.CancelIfErrors(TestGeneratorSyncDelay(args.NewValue))
    End Sub

    Private Sub me_ChangingForecastDuration(sender As MicrogridControllerSettings,
                                            args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingForecastDuration

        args.CancelIfErrors(TestForecastDuration(args.NewValue))
    End Sub

    Private Sub me_ChangingGeneratorRestartDelay(sender As MicrogridControllerSettings,
                                                 args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingGeneratorRestartDelay

        args.CancelIfErrors(TestGeneratorRestartDelay(args.NewValue))
    End Sub

    Private Sub me_ChangingMinimumPowerDispatchThreshold(sender As MicrogridControllerSettings,
                                                         args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingMinimumPowerDispatchThreshold

        args.CancelIfErrors(TestMinimumPowerDispatchThreshold(args.NewValue))
    End Sub

    Private Sub me_ChangingBusSyncDelay(sender As MicrogridControllerSettings,
                                        args As ModifyingValueEventArgs(Of Double)) _
        Handles Me.ChangingBusSyncDelay

        args.CancelIfErrors(TestBusSyncDelay(args.NewValue))
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Compares all six fields with exact equality, including the doubles. Both equality paths and
    ''' the = operator depend on it, so it must list every persisted setting.
    ''' </summary>
    Private Shared Function AllPropCompare(o1 As MicrogridControllerSettings, o2 As MicrogridControllerSettings) _
        As Boolean

        ' AndAlso stops at the first mismatch; the controller type is compared first.
        Return o1._controller = o2._controller AndAlso
               o1._genRestartDelay = o2._genRestartDelay AndAlso
               o1._genSyncDelay = o2._genSyncDelay AndAlso
               o1._busSyncDelay = o2._busSyncDelay AndAlso
               o1._minPowDispatchThresh = o2._minPowDispatchThresh AndAlso
               o1._forecastDur = o2._forecastDur
    End Function

#End Region

#Region "Construct/Copy"

    ''' <summary>
    ''' Runs once before any instance is used. It builds the shared log entry manager, resolves the
    ''' reflection info for each property and registers one error prototype per ERRS member.
    ''' </summary>
    Shared Sub New()
        ' Bound to this type; the False argument is passed to the LogEntryManager constructor as
        ' given.
        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(MicrogridControllerSettings), False)

        ' Type.EmptyTypes asks for the property with no index parameters. This picks the readable
        ' property over the indexed WriteOnly overload of the same name, which would otherwise
        ' make the lookup by name ambiguous.
        GEN_RESTART_PROP =
            GetType(MicrogridControllerSettings).GetProperty(GEN_RSTRT_DELAY_TAG, Type.EmptyTypes)

        CONTROLLER_PROP =
            GetType(MicrogridControllerSettings).GetProperty("ControllerType", Type.EmptyTypes)

        GEN_SYNC_PROP =
            GetType(MicrogridControllerSettings).GetProperty(GEN_SYNC_DELAY_TAG, Type.EmptyTypes)

        BUS_SYNC_PROP =
            GetType(MicrogridControllerSettings).GetProperty(BUS_SYNC_DEL_TAG, Type.EmptyTypes)

        DISPATCH_THRESH_PROP =
            GetType(MicrogridControllerSettings).GetProperty(GEN_MIN_PWR_DSPTCH_TAG, Type.EmptyTypes)

        FORECAST_DUR_PROP =
            GetType(MicrogridControllerSettings).GetProperty(FORECAST_DUR_TAG, Type.EmptyTypes)

        ' Each prototype takes a category, a message with {0} filled by TypeName, an explanation,
        ' and a description of the {0} argument. The Test methods supply TypeName when they add an
        ' entry.
        LOGENTMGR.Prototype(ERRS.BUS_SYNC_LT_0) =
                               MakePrototype(LogCategories.Error,
                                             "The synchronization delay for energized busses for {0} cannot " &
                                             "be less than zero.",
                                             "The delay value must be no less than zero.  A negative value " &
                                             "would be an attempt to indicate that the busses are " &
                                             "synchronized to each other before a decision to connect them has " &
                                             "been made.",
                                             "The type of this controller.")

        LOGENTMGR.Prototype(ERRS.GEN_SYNC_LT_0) =
                               MakePrototype(LogCategories.Error,
                                             "The synchronization delay for generators for {0} cannot be less " &
                                             "than zero.",
                                             "The delay value must be no less than zero.  A negative value " &
                                             "would be an attempt to indicate that the generator is " &
                                             "synchronized to the system before it is started.",
                                             "The type of this controller.")

        LOGENTMGR.Prototype(ERRS.GEN_RESTART_LT_0) =
                               MakePrototype(LogCategories.Error,
                                             "The delay for restart attempts on generators of {0} cannot be " &
                                             "less than zero.",
                                             "The delay value must be no less than zero.  A negative value " &
                                             "would be an attempt to indicate that a restart after a failed " &
                                             "start attempt is carried out prior to the failed start attempt.",
                                             "The type of this controller.")

        LOGENTMGR.Prototype(ERRS.DISPATCH_THRESH_LT_0) =
                               MakePrototype(LogCategories.Error,
                                             "The minimum power generator dispatch threshold for {0} cannot be " &
                                             "less than zero.",
                                             "The minimum power required of the generators (as a percentage) " &
                                             "that will initiate a dispatch must be no less than zero.",
                                             "The type of this controller.")
        LOGENTMGR.Prototype(ERRS.FORECAST_DUR_LT_0) =
                               MakePrototype(LogCategories.Error,
                                             "The time period over which to forecast when doing dispatch for {0} " &
                                             "cannot be less than zero.",
                                             "The forecast duration value must be no less than zero.  A negative " &
                                             "value would be an attempt to indicate that the microgrid should " &
                                             "look backward in time at forecasts for previous time when deciding " &
                                             "how to dispatch the generators.",
                                             "The type of this controller.")


        ' Called last, after all five prototypes are in place, with this class's type, so the
        ' check covers the completed manager.
        LOGENTMGR.AssertEntityType(GetType(MicrogridControllerSettings))

    End Sub

    ''' <summary>
    ''' Passes a display name and two True flags to the Entity constructor; the fields keep their
    ''' initializer values.
    ''' </summary>
    Public Sub New()
        MyBase.New("Microgrid Controller Settings", True, True)
    End Sub


    ''' <summary>
    ''' Clone calls this constructor; copyUID decides in the base constructor whether the identifier
    ''' is carried over.
    ''' </summary>
    Public Sub New(copy As MicrogridControllerSettings, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        ' Copies all six fields directly, so no events fire and no undo entries are made while
        ' copying.
        _controller = copy._controller
        _busSyncDelay = copy._busSyncDelay
        _minPowDispatchThresh = copy._minPowDispatchThresh
        _genRestartDelay = copy._genRestartDelay
        _forecastDur = copy._forecastDur
        _genSyncDelay = copy._genSyncDelay

    End Sub

#End Region

End Class
