' Holds nine on/off flags that, per the doc comments, choose which kinds of out-of-service
' failures are tracked: lines, transformers, switches, solar, wind and hydro generators,
' batteries, UPS units and inverters. The class is an Entity that can be cloned, compared, logged
' and saved. Each flag has a plain property whose getter reads a backing field and whose setter
' forwards to an indexed setter taking an undo pack. That indexed setter skips equal values, and
' otherwise hands the old and new values, a field-writing Reset method, the flag's four events and
' its cached PropertyInfo to UndoManager.ExecuteUndoablePropertyChange. Serialize, Deserialize,
' the copy constructor and AllPropCompare each cover all nine fields, so adding a flag means
' touching every one of them.
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Logging
Imports Common.Collections
Imports Common.Events
Imports Common.Entities
Imports Common.Util
Imports Common.Identified
Imports System.Reflection

<TypeNameAttribute("islanded performance and reliability grid-tied controller settings")>
Public Class GridTiedControllerSettings
    Inherits Entity

#Region "Event registrations"

    ''' <summary>
    ''' Each flag gets four events of the same shape: a Changing and an AfterChanging event carrying
    ''' the proposed value, a Changed event whose args also carry undo data, and a Canceled event.
    ''' This class never uses RaiseEvent on them. Instead, each setter passes their hidden backing
    ''' delegates, the names ending in Event, to the undo manager.
    ''' </summary>
    Public Event ChangingTrackLineFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackLineFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackLineFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackLineFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackTransformerFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackTransformerFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackTransformerFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackTransformerFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackSwitchFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackSwitchFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackSwitchFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackSwitchFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackSolarGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackSolarGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackSolarGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackSolarGeneratorFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackWindGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackWindGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackWindGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackWindGeneratorFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackHydroGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackHydroGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackHydroGeneratorFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackHydroGeneratorFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackBatteryFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackBatteryFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackBatteryFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackBatteryFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackUPSFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackUPSFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackUPSFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackUPSFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

    Public Event ChangingTrackInverterFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingTrackInverterFailures As EventHandler(Of GridTiedControllerSettings, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedTrackInverterFailures As EventHandler(Of GridTiedControllerSettings, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeTrackInverterFailuresCanceled As EventHandler(Of GridTiedControllerSettings, ModifyValueCanceledEventArgs(Of Boolean))

#End Region

#Region "Fields"

    ''' <summary>
    ''' These tags do double duty: they are the archive keys in Serialize and Deserialize, and the
    ''' property names looked up by reflection below. Each must match its property name exactly, and
    ''' renaming one changes the archive key as well.
    ''' </summary>
    Private Const TRACK_LINE_FAILS_TAG As String = "TrackLineFailures"
    Private Const TRACK_SW_FAILS_TAG As String = "TrackSwitchFailures"
    Private Const TRACK_TRANS_FAILS_TAG As String = "TrackTransformerFailures"
    Private Const TRACK_SOL_FAILS_TAG As String = "TrackSolarGeneratorFailures"
    Private Const TRACK_WIND_FAILS_TAG As String = "TrackWindGeneratorFailures"
    Private Const TRACK_HYDRO_FAILS_TAG As String = "TrackHydroGeneratorFailures"
    Private Const TRACK_BAT_FAILS_TAG As String = "TrackBatteryFailures"
    Private Const TRACK_UPS_FAILS_TAG As String = "TrackUPSFailures"
    Private Const TRACK_INV_FAILS_TAG As String = "TrackInverterFailures"

    ''' <summary>
    ''' The starting value of all nine flags, also exposed through DefaultTrackingStatus.
    ''' </summary>
    Private Const DEF_TRACK As Boolean = True

    ''' <summary>
    ''' The nine backing fields are written only by the Reset methods, which the setters hand to the
    ''' undo manager, and by Deserialize and the copy constructor. The last two assign directly, so
    ''' loading or copying raises no change events.
    ''' </summary>
    Private _trackLineFails As Boolean = DEF_TRACK
    Private _trackTransFails As Boolean = DEF_TRACK
    Private _trackSwitchFails As Boolean = DEF_TRACK
    Private _trackSolarFails As Boolean = DEF_TRACK
    Private _trackWindFails As Boolean = DEF_TRACK
    Private _trackHydroFails As Boolean = DEF_TRACK
    Private _trackBatteryFails As Boolean = DEF_TRACK
    Private _trackUPSFails As Boolean = DEF_TRACK
    Private _trackInverterFails As Boolean = DEF_TRACK

    ''' <summary>
    ''' One shared log-entry manager for the class, built from this type. GetEntryPrototypes and
    ''' RegisterAllLogEntries both draw on it.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(GridTiedControllerSettings), False)

    ''' <summary>
    ''' Each PropertyInfo is looked up once per type. Type.EmptyTypes picks the parameterless
    ''' overload: every flag also has an indexed WriteOnly property of the same name, so a lookup by
    ''' name alone would match two properties and Reflection would throw AmbiguousMatchException. If
    ''' a tag stopped matching a property name, the field would be Nothing.
    ''' </summary>
    Private Shared ReadOnly TRACK_LINE_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_LINE_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_TRANS_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_TRANS_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_SW_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_SW_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_SOLAR_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_SOL_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_WIND_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_WIND_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_HYDRO_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_HYDRO_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_BAT_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_BAT_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_UPS_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_UPS_FAILS_TAG, Type.EmptyTypes)
    Private Shared ReadOnly TRACK_INV_FAIL_PROP As PropertyInfo = GetType(GridTiedControllerSettings).GetProperty(TRACK_INV_FAILS_TAG, Type.EmptyTypes)

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Lets callers read the value every flag starts with on an instance built from a name, without
    ''' creating one.
    ''' </summary>
    Public Shared ReadOnly Property DefaultTrackingStatus As Boolean
        Get
            Return DEF_TRACK
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of line-type distribution 
    ''' elements
    ''' is enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackLineFailures As Boolean
        Get
            Return _trackLineFails
        End Get
        Set(ByVal value As Boolean)
            ' Routing through the indexed setter with a fresh UndoPack means a plain assignment
            ' still goes through the equality check, the events and the undo manager. Callers that
            ' already hold a pack pass it through the indexed form instead.
            TrackLineFailures(New UndoPack()) = value
        End Set
    End Property

    ''' <summary>
    ''' The plain TrackLineFailures setter reaches this setter by name, as the other flags name
    ''' their indexed setters.
    ''' </summary>
    Public WriteOnly Property TrackLineFailures(undos As IUndoPack) As Boolean
        Set
            ' Here the bare name resolves to the parameterless getter, because the indexed
            ' overload has no getter and needs an argument. An equal value skips
            ' ExecuteUndoablePropertyChange, so no events fire and the pack is untouched. On a new
            ' instance, setting True does nothing, while setting False reaches the call with old
            ' True and new False.
            If (value <> TrackLineFailures) Then
                ' The call receives this entity and its StringID, the tag, the current field value
                ' and the new value, and a lambda that writes the field through
                ' ResetTrackLineFailures. It also gets the four event delegates, a
                ' RaisePropertyChanged callback, the cached PropertyInfo, a display label, a
                ' description and the caller's pack. Writing through the Reset lambda rather than
                ' this property keeps the applied value from re-entering this setter. The
                ' description is built before the call, from the old field value and the new one.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_LINE_FAILS_TAG, _trackLineFails, value, Sub(v As Boolean) ResetTrackLineFailures(v), ChangingTrackLineFailuresEvent, AfterChangingTrackLineFailuresEvent, ChangedTrackLineFailuresEvent, ChangeTrackLineFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_LINE_FAIL_PROP, "Track Line Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track line failures", TypeName, _trackLineFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of transformers is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackTransformerFailures As Boolean
        Get
            Return _trackTransFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackTransformerFailures(New UndoPack()) = value
        End Set
    End Property

    ''' <summary>
    ''' The indexed form is WriteOnly, so any read of the flag always goes through the plain getter
    ''' above.
    ''' </summary>
    Public WriteOnly Property TrackTransformerFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackTransformerFailures Then
                ' These are the same steps as the line-failure setter. Here the Reset method is
                ' named ResetTrackTransFailures and the tag TRACK_TRANS_FAILS_TAG, so keep these
                ' pairings when editing.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_TRANS_FAILS_TAG, _trackTransFails, value, Sub(v As Boolean) ResetTrackTransFailures(v), ChangingTrackTransformerFailuresEvent, AfterChangingTrackTransformerFailuresEvent, ChangedTrackTransformerFailuresEvent, ChangeTrackTransformerFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_TRANS_FAIL_PROP, "Track Transformer Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track transformer failures", TypeName, _trackTransFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of switching type 
    ''' distribution
    ''' elements is enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackSwitchFailures As Boolean
        Get
            Return _trackSwitchFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackSwitchFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackSwitchFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackSwitchFailures Then
                ' This follows the same pattern with the switch field, its tag, its events and
                ' TRACK_SW_FAIL_PROP. Passing any one argument from another flag would make the
                ' undo manager write the wrong field or raise the wrong events.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_SW_FAILS_TAG, _trackSwitchFails, value, Sub(v As Boolean) ResetTrackSwitchFailures(v), ChangingTrackSwitchFailuresEvent, AfterChangingTrackSwitchFailuresEvent, ChangedTrackSwitchFailuresEvent, ChangeTrackSwitchFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_SW_FAIL_PROP, "Track Switch Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track switch failures", TypeName, _trackSwitchFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of UPS devices is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackUPSFailures As Boolean
        Get
            Return _trackUPSFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackUPSFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackUPSFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackUPSFailures Then
                ' This is the UPS flag's version of the call. The old value in the description is
                ' still read from the field before anything changes.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_UPS_FAILS_TAG, _trackUPSFails, value, Sub(v As Boolean) ResetTrackUPSFailures(v), ChangingTrackUPSFailuresEvent, AfterChangingTrackUPSFailuresEvent, ChangedTrackUPSFailuresEvent, ChangeTrackUPSFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_UPS_FAIL_PROP, "Track UPS Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track UPS failures", TypeName, _trackUPSFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of battery devices is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackBatteryFailures As Boolean
        Get
            Return _trackBatteryFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackBatteryFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackBatteryFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackBatteryFailures Then
                ' This is the battery flag's version. Every argument here belongs to the battery
                ' group: ResetTrackBatteryFailures, TRACK_BAT_FAILS_TAG and TRACK_BAT_FAIL_PROP.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_BAT_FAILS_TAG, _trackBatteryFails, value, Sub(v As Boolean) ResetTrackBatteryFailures(v), ChangingTrackBatteryFailuresEvent, AfterChangingTrackBatteryFailuresEvent, ChangedTrackBatteryFailuresEvent, ChangeTrackBatteryFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_BAT_FAIL_PROP, "Track Battery Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track battery failures", TypeName, _trackBatteryFails, value), undos)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of wind devices is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackWindGeneratorFailures As Boolean
        Get
            Return _trackWindFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackWindGeneratorFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackWindGeneratorFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackWindGeneratorFailures Then
                ' This is the wind flag's version. Its Reset method is ResetTrackWindFailures,
                ' while its property and events say WindGenerator.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_WIND_FAILS_TAG, _trackWindFails, value, Sub(v As Boolean) ResetTrackWindFailures(v), ChangingTrackWindGeneratorFailuresEvent, AfterChangingTrackWindGeneratorFailuresEvent, ChangedTrackWindGeneratorFailuresEvent, ChangeTrackWindGeneratorFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_WIND_FAIL_PROP, "Track Wind Generator Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track wind generator failures", TypeName, _trackWindFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of hydro devices is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackHydroGeneratorFailures As Boolean
        Get
            Return _trackHydroFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackHydroGeneratorFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackHydroGeneratorFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackHydroGeneratorFailures Then
                ' This is the hydro flag's version, using ResetTrackHydroFailures and
                ' TRACK_HYDRO_FAIL_PROP.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_HYDRO_FAILS_TAG, _trackHydroFails, value, Sub(v As Boolean) ResetTrackHydroFailures(v), ChangingTrackHydroGeneratorFailuresEvent, AfterChangingTrackHydroGeneratorFailuresEvent, ChangedTrackHydroGeneratorFailuresEvent, ChangeTrackHydroGeneratorFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_HYDRO_FAIL_PROP, "Track Hydro Generator Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track hydro generator failures", TypeName, _trackHydroFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of solar devices is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackSolarGeneratorFailures As Boolean
        Get
            Return _trackSolarFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackSolarGeneratorFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackSolarGeneratorFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackSolarGeneratorFailures Then
                ' This is the solar flag's version. Its tag constant is TRACK_SOL_FAILS_TAG and
                ' its PropertyInfo is TRACK_SOLAR_FAIL_PROP.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_SOL_FAILS_TAG, _trackSolarFails, value, Sub(v As Boolean) ResetTrackSolarFailures(v), ChangingTrackSolarGeneratorFailuresEvent, AfterChangingTrackSolarGeneratorFailuresEvent, ChangedTrackSolarGeneratorFailuresEvent, ChangeTrackSolarGeneratorFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_SOLAR_FAIL_PROP, "Track Solar Generator Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track solar generator failures", TypeName, _trackSolarFails, value), undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not tracking of out-of-service failures of inverters  is 
    ''' enabled.
    ''' </summary>
    ''' <returns></returns>
    <EventAffiliatedValue()>
    Public Property TrackInverterFailures As Boolean
        Get
            Return _trackInverterFails
        End Get
        Set(ByVal value As Boolean)
            Me.TrackInverterFailures(New UndoPack()) = value
        End Set
    End Property

    Public WriteOnly Property TrackInverterFailures(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            If value <> TrackInverterFailures Then
                ' This is the inverter flag's version, the last of the nine identical setters.
                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, TRACK_INV_FAILS_TAG, _trackInverterFails, value, Sub(v As Boolean) ResetTrackInverterFailures(v), ChangingTrackInverterFailuresEvent, AfterChangingTrackInverterFailuresEvent, ChangedTrackInverterFailuresEvent, ChangeTrackInverterFailuresCanceledEvent, Sub(s As String) RaisePropertyChanged(s), TRACK_INV_FAIL_PROP, "Track Inverter Failures", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Boolean)("track inverter failures", TypeName, _trackInverterFails, value), undos)
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds the base class's prototypes first, then every prototype held by this class's shared
    ''' manager, so the list holds both sets in that order.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' The method is declared Shadows because a Shared method cannot be overridden. Calling it
    ''' through Entity reaches only Entity's version, so it must be called on this type to register
    ''' this class's entries as well.
    ''' </summary>
    Public Shadows Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Builds the clone with the copy constructor, so it carries all nine flags. copyUID goes
    ''' unchanged to the base copy constructor.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New GridTiedControllerSettings(Me, copyUID)
    End Function

    ''' <summary>
    ''' The same reference returns True at once, and any other type or Nothing is unequal. Otherwise
    ''' the result comes from the = operator below, which checks the Entity part and then the nine
    ''' flags.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As GridTiedControllerSettings = TryCast(obj, GridTiedControllerSettings)
        Return Not other Is Nothing AndAlso Me = other
    End Function

    ''' <summary>
    ''' This variant compares with an id map. The type must match and the base comparison with idMap
    ''' must pass before the nine flags are compared.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim otherSC As GridTiedControllerSettings = TryCast(other, GridTiedControllerSettings)
        If otherSC Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return AllPropCompare(Me, otherSC)
    End Function

    ''' <summary>
    ''' Uses the same order of checks, but the base step is the base NonGUIDEquals rather than the
    ''' id-map comparison.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherSC As GridTiedControllerSettings = TryCast(other, GridTiedControllerSettings)
        If otherSC Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return AllPropCompare(Me, otherSC)
    End Function

    ''' <summary>
    ''' Both sides are cast to Entity so that the base = operator runs first. A base mismatch
    ''' returns False before any flag is read.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As GridTiedControllerSettings, ByVal o2 As GridTiedControllerSettings) As Boolean
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
        Return AllPropCompare(o1, o2)
    End Operator

    ''' <summary>
    ''' Defined in terms of =, so the two operators cannot disagree.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal o1 As GridTiedControllerSettings, ByVal o2 As GridTiedControllerSettings) As Boolean
        Return Not o1 = o2
    End Operator

    ''' <summary>
    ''' The base writes its part into the same node first and returns the log, which this method
    ''' then returns unchanged. The nine flags follow as booleans under their tags, and typeTag and
    ''' forAppVersion go only to the base call.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddBoolean(TRACK_LINE_FAILS_TAG, _trackLineFails)
        into.AddBoolean(TRACK_SW_FAILS_TAG, _trackSwitchFails)
        into.AddBoolean(TRACK_TRANS_FAILS_TAG, _trackTransFails)
        into.AddBoolean(TRACK_SOL_FAILS_TAG, _trackSolarFails)
        into.AddBoolean(TRACK_WIND_FAILS_TAG, _trackWindFails)
        into.AddBoolean(TRACK_HYDRO_FAILS_TAG, _trackHydroFails)
        into.AddBoolean(TRACK_BAT_FAILS_TAG, _trackBatteryFails)
        into.AddBoolean(TRACK_UPS_FAILS_TAG, _trackUPSFails)
        into.AddBoolean(TRACK_INV_FAILS_TAG, _trackInverterFails)

        Return errLog
    End Function

    ''' <summary>
    ''' Reads the base part first, then each flag under the tag Serialize used. The fields are
    ''' assigned directly rather than through the properties, so loading raises no change events and
    ''' involves no undo pack. Each read is also given the literal True, the same value as
    ''' DEF_TRACK, along with the shared errLog and StringID.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _trackLineFails = ExtractBoolean(from, TRACK_LINE_FAILS_TAG, True, errLog, StringID)
        _trackSwitchFails = ExtractBoolean(from, TRACK_SW_FAILS_TAG, True, errLog, StringID)
        _trackTransFails = ExtractBoolean(from, TRACK_TRANS_FAILS_TAG, True, errLog, StringID)
        _trackSolarFails = ExtractBoolean(from, TRACK_SOL_FAILS_TAG, True, errLog, StringID)
        _trackWindFails = ExtractBoolean(from, TRACK_WIND_FAILS_TAG, True, errLog, StringID)
        _trackHydroFails = ExtractBoolean(from, TRACK_HYDRO_FAILS_TAG, True, errLog, StringID)
        _trackBatteryFails = ExtractBoolean(from, TRACK_BAT_FAILS_TAG, True, errLog, StringID)
        _trackUPSFails = ExtractBoolean(from, TRACK_UPS_FAILS_TAG, True, errLog, StringID)
        _trackInverterFails = ExtractBoolean(from, TRACK_INV_FAILS_TAG, True, errLog, StringID)

        Return errLog
    End Function

    ''' <summary>
    ''' The Reset methods only assign their field and raise nothing. The setters hand them to the
    ''' undo manager as the way to apply a value. Because they are Protected, derived types can call
    ''' them too.
    ''' </summary>
    Protected Sub ResetTrackLineFailures(ByVal track As Boolean)
        _trackLineFails = track
    End Sub
    Protected Sub ResetTrackTransFailures(ByVal track As Boolean)
        _trackTransFails = track
    End Sub
    Protected Sub ResetTrackSwitchFailures(ByVal track As Boolean)
        _trackSwitchFails = track
    End Sub
    Protected Sub ResetTrackSolarFailures(ByVal track As Boolean)
        _trackSolarFails = track
    End Sub
    Protected Sub ResetTrackWindFailures(ByVal track As Boolean)
        _trackWindFails = track
    End Sub
    Protected Sub ResetTrackHydroFailures(ByVal track As Boolean)
        _trackHydroFails = track
    End Sub
    Protected Sub ResetTrackBatteryFailures(ByVal track As Boolean)
        _trackBatteryFails = track
    End Sub
    Protected Sub ResetTrackUPSFailures(ByVal track As Boolean)
        _trackUPSFails = track
    End Sub
    Protected Sub ResetTrackInverterFailures(ByVal track As Boolean)
        _trackInverterFails = track
    End Sub
    ''' <summary>
    ''' Compares only the nine flags and stops at the first mismatch because of AndAlso. The Entity
    ''' part is left to the callers, which check it first.
    ''' </summary>
    Private Shared Function AllPropCompare(ByVal o1 As GridTiedControllerSettings, ByVal o2 As GridTiedControllerSettings) As Boolean
        Return o1._trackLineFails = o2._trackLineFails AndAlso
            o1._trackTransFails = o2._trackTransFails AndAlso
            o1._trackSwitchFails = o2._trackSwitchFails AndAlso
            o1._trackSolarFails = o2._trackSolarFails AndAlso
            o1._trackWindFails = o2._trackWindFails AndAlso
            o1._trackHydroFails = o2._trackHydroFails AndAlso
            o1._trackBatteryFails = o2._trackBatteryFails AndAlso
            o1._trackUPSFails = o2._trackUPSFails AndAlso
            o1._trackInverterFails = o2._trackInverterFails
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Gives a new instance its default name. All nine flags keep their DEF_TRACK starting value.
    ''' </summary>
    Public Sub New()
        MyClass.New("Grid-Tied Controller Settings")
    End Sub

    ''' <summary>
    ''' The name and the two True arguments go to the Entity constructor. The flags are not touched
    ''' here, so they keep DEF_TRACK.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New(name, True, True)
    End Sub

    ''' <summary>
    ''' Copies the base part, passing copyUID through, then assigns each flag field directly, so
    ''' making the copy raises no change events. The assignments run in a different order from the
    ''' declarations but cover all nine fields.
    ''' </summary>
    Public Sub New(ByVal copy As GridTiedControllerSettings, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        _trackBatteryFails = copy._trackBatteryFails
        _trackLineFails = copy._trackLineFails
        _trackSolarFails = copy._trackSolarFails
        _trackWindFails = copy._trackWindFails
        _trackHydroFails = copy._trackHydroFails
        _trackUPSFails = copy._trackUPSFails
        _trackSwitchFails = copy._trackSwitchFails
        _trackTransFails = copy._trackTransFails
        _trackInverterFails = copy._trackInverterFails
    End Sub

#End Region

End Class
