' Holds six time delays that configure a startup controller, and routes every change to them
' through the shared undo machinery. Each delay follows one pattern: a plain setter forwards to an
' indexed write-only overload with a fresh UndoPack, and that overload calls
' UndoManager.ExecuteUndoablePropertyChange only when the value differs, passing a Reset method
' that writes the backing field along with the backing delegates of four change events. A handler
' on each Changing event runs the matching Test method and cancels the change through its event
' args when that test logs an error, so negative delays are refused. The same tag constants name
' the reflected PropertyInfo, the undo entry and the archive keys used by Serialize and
' Deserialize. One shared LogEntryManager holds the six error prototypes that the Test methods,
' VerifyUsability and the registration methods use.
Imports System.Reflection
Imports Common

Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Defines the settings under which a startup controller executes.
''' </summary>
<TypeNameAttribute("islanded performance and reliability startup controller settings")>
Public Class StartupControllerSettings
  Inherits Entity

#Region "Constructors"
  ''' <summary>
  ''' Runs once for the type. VB runs the shared field initializers, including LOGENTMGR and the six
  ''' PropertyInfo lookups, before this body, so LOGENTMGR already exists when the prototypes are
  ''' stored. Each prototype is keyed by an ERRS member and has one placeholder, {0}, which the Test
  ''' methods fill with TypeName.
  ''' </summary>
  Shared Sub New()
    ' All six prototypes use the same category, given as an integer converted to LogCategories,
    ' and each carries a one-element description array for its single placeholder.
    LOGENTMGR.Prototype(ERRS.BUS_SYNC_LT_0) = MakePrototype(CType(9, LogCategories),
      "The synchronization delay for energized busses for {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that the busses are synchronized to each other before a decision to connect them has been made.",
      New String() {"The type of this controller."})
    LOGENTMGR.Prototype(ERRS.GEN_SYNC_LT_0) = MakePrototype(CType(9, LogCategories),
      "The synchronization delay for generators for {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that the generator is synchronized to the system before it is started.",
      New String() {"The type of this controller."})
    LOGENTMGR.Prototype(ERRS.GEN_FAIL_GRID_LT_0) = MakePrototype(CType(9, LogCategories),
      "The grid formation delay with generator failures for {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that the microgrid is formed prior to the utility outage.",
      New String() {"The type of this controller."})
    LOGENTMGR.Prototype(ERRS.NO_GEN_FAIL_GRID_LT_0) = MakePrototype(CType(9, LogCategories),
      "The grid formation delay without generator failures for {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that the microgrid is formed prior to the utility outage.",
      New String() {"The type of this controller."})
    LOGENTMGR.Prototype(ERRS.GEN_RESTART_LT_0) = MakePrototype(CType(9, LogCategories),
      "The delay for restart attempts on generators of {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that a restart after a failed start attempt is carried out prior to the failed start attempt.",
      New String() {"The type of this controller."})
    LOGENTMGR.Prototype(ERRS.RENEW_START_LT_0) = MakePrototype(CType(9, LogCategories),
      "The startup delay for renewable generators of {0} cannot be less than zero.",
      "The delay value must be no less than zero.  A negative value would be an attempt to indicate that the renewables are connected to the microgrid before it is completely formed.",
      New String() {"The type of this controller."})
    ' Runs after every prototype has been stored in LOGENTMGR.
    LOGENTMGR.AssertEntityType(GetType(StartupControllerSettings))
  End Sub

  ''' <summary>
  ''' Main constructor.
  ''' </summary>
  Public Sub New()
    ' Leaves all six delays at their field initializer values: 60, 15, 20, 120, 600 and 300.
    MyBase.New("Startup Controller Settings", True, True)
  End Sub

  ''' <summary>
  ''' Main work constructor.
  ''' </summary>
  ''' <param name="name">The <see cref="StartupControllerSettings"/>' name.
  ''' </param>
  Public Sub New(ByVal name As String)
    ' Differs from the parameterless constructor only in the name; the delays keep their initial
    ' field values.
    MyBase.New(name, True, True)
  End Sub

  ''' <summary>
  ''' Copy constructor according to <see cref="Entity.Clone(Boolean)">
  ''' </see>.
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="copyUID">Flag set to True if the new instance is to have 
  ''' the same UID.</param>
  Public Sub New(ByVal copy As StartupControllerSettings,
      Optional ByVal copyUID As Boolean = False)
    ' The base constructor handles the Entity state and the copyUID flag. The six delays are then
    ' copied field by field rather than through the setters, so copying records no undo steps and
    ' raises no change events.
    MyBase.New(copy, copyUID)

    _busSyncDelay = copy._busSyncDelay
    _genFailGridDelay = copy._genFailGridDelay
    _genRestartDelay = copy._genRestartDelay
    _noGenFailGridDelay = copy._noGenFailGridDelay
    _renewableStartDelay = copy._renewableStartDelay
    _genSyncDelay = copy._genSyncDelay
  End Sub
#End Region

#Region "Properties and Attributes"
  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' Each Test method passes this value as the {0} argument of its log entry, so messages name
      ' the controller type.
      Return Common.Util.UtilFuncs.GetTypeName(Of StartupControllerSettings)(Me, "Name")
    End Get
  End Property

#Region "Generator Restart"

  ''' <summary>
  ''' Shared by all instances and keyed by Integer, so ERRS members are used as keys. It is declared
  ''' below the shared constructor that uses it, but it is initialized before that constructor's
  ''' body runs.
  ''' </summary>
  Private ReadOnly Shared LOGENTMGR As New LogEntryManager(Of Integer)(
      GetType(StartupControllerSettings), False)

  ''' <summary>
  ''' Identifies the specifc errors that can be detected by this class.
  ''' </summary>
  Private Enum ERRS
    ''' <summary>
    ''' ERRS members get the implicit values 0 to 5 in declaration order, and those integers key
    ''' LOGENTMGR. Inserting or reordering members changes the key that each error is filed under.
    ''' </summary>
    GEN_RESTART_LT_0
    GEN_SYNC_LT_0
    BUS_SYNC_LT_0
    GEN_FAIL_GRID_LT_0
    NO_GEN_FAIL_GRID_LT_0
    RENEW_START_LT_0
  End Enum

  ''' <summary>
  ''' VB exposes each event's backing delegate as the event name plus "Event", for example
  ''' ChangingGeneratorRestartDelayEvent. The indexed setter passes those delegates to the undo
  ''' manager, so these names and the arguments in that call must stay in step.
  ''' </summary>
  Public Event ChangingGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedGeneratorRestartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeGeneratorRestartDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Passing Type.EmptyTypes selects the parameterless GeneratorRestartDelay rather than the
  ''' indexed write-only overload that takes an IUndoPack. A lookup by name alone would be ambiguous
  ''' between the two properties of that name.
  ''' </summary>
  Private Shared ReadOnly GEN_RESTART_PROP As PropertyInfo =
  GetType(StartupControllerSettings).GetProperty(GEN_RSTRT_DEL_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' The tag equals the property name, which the GetProperty lookup depends on. It is also the
  ''' archive key, so renaming it would stop Deserialize finding values written under the old tag.
  ''' </summary>
  Private Const GEN_RSTRT_DEL_TAG As String = "GeneratorRestartDelay"

  ''' <summary>
  ''' Sets and gets the delay for restart attempts.
  ''' </summary>
  ''' <remarks>Value must be no less than zero.  
  ''' Negative value is an attemmpt to indicate that a restart after a 
  ''' failed start attempt is carried out prior to the failed start attempt.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property GeneratorRestartDelay As Double
    Get
      Return _genRestartDelay
    End Get
    Set(value As Double)
      ' Each plain assignment creates its own UndoPack with an empty description. Callers that
      ' need to supply a particular pack use the indexed overload instead.
      GeneratorRestartDelay(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' The only path that changes the restart delay with undo support. The plain setter reaches it
  ''' too, so validation and events apply to both.
  ''' </summary>
  Public WriteOnly Property GeneratorRestartDelay(ByVal undos As IUndoPack) _
                   As Double
    Set(value As Double)
      ' Equal values fall through, so assigning the current value records no undo step and raises
      ' no events. With the delay at 60, assigning 60 does nothing, while assigning 45 proceeds.
      If value <> GeneratorRestartDelay Then
        ' The current field is passed as the old value and the Reset lambda as the writer, so this
        ' setter never writes the field itself. The display name and the built description
        ' ("generator restart delay" with TypeName, old and new values) go to the undo record.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, GEN_RSTRT_DEL_TAG, _genRestartDelay, value,
          Sub(v As Double) ResetGeneratorRestartDelay(v),
          ChangingGeneratorRestartDelayEvent,
                  AfterChangingGeneratorRestartDelayEvent,
                  ChangedGeneratorRestartDelayEvent,
                  ChangeGeneratorRestartDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  GEN_RESTART_PROP,
                  "Generator Restart Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
                      "generator restart delay", TypeName, _genRestartDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Writes the field with no validation and no events. It is the writer handed to the undo
  ''' manager, so calling it from elsewhere bypasses the negative-value check and the change events.
  ''' </summary>
  Protected Sub ResetGeneratorRestartDelay(ByVal delay As Double)
    _genRestartDelay = delay
  End Sub

  ''' <summary>
  ''' Validates the stored value by handing the field to the Test method. An override of
  ''' TestGeneratorRestartDelay therefore also changes what this method and VerifyUsability report.
  ''' </summary>
  Public Overridable Function CheckGeneratorRestartDelay(
    Optional ByVal errLog As Log = Nothing) As Log
    Return TestGeneratorRestartDelay(_genRestartDelay, errLog)
  End Function

  ''' <summary>
  ''' Adds a GEN_RESTART_LT_0 entry only for values below zero; zero itself passes. For example, -5
  ''' logs the entry with TypeName in place of {0}, while 0 or 30 leave the log unchanged. It is
  ''' Overridable, and the Changing handler calls it, so an override also changes which values the
  ''' setters accept.
  ''' </summary>
  Public Overridable Function TestGeneratorRestartDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ' ValidateLog is applied to errLog before any entry can be added, and errLog is what the
    ' method returns.
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.GEN_RESTART_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Wired to this instance's own Changing event through Handles. It tests the proposed
  ''' args.NewValue with no log passed in, so only problems with that value can cancel the change.
  ''' </summary>
  Private Sub me_ChangingGeneratorRestartDelay(ByVal sender As StartupControllerSettings,
       ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingGeneratorRestartDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestGeneratorRestartDelay(args.NewValue))
  End Sub

  ''' <summary>
  ''' Compares all six delays with exact Double equality. The Equals overloads and operator = call
  ''' it only after their base comparison succeeds. Both arguments are dereferenced, so both must be
  ''' non-null.
  ''' </summary>
  Private Shared Function AllPropCompare(
      ByVal o1 As StartupControllerSettings, ByVal o2 As StartupControllerSettings) As Boolean
    Return o1._genRestartDelay = o2._genRestartDelay AndAlso
      o1._genSyncDelay = o2._genSyncDelay AndAlso
      o1._busSyncDelay = o2._busSyncDelay AndAlso
      o1._genFailGridDelay = o2._genFailGridDelay AndAlso
      o1._noGenFailGridDelay = o2._noGenFailGridDelay AndAlso
      o1._renewableStartDelay = o2._renewableStartDelay
  End Function

#End Region

#Region "Generator Synchronization Start"

  Public Event ChangingGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedGeneratorSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeGeneratorSyncDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Same lookup as the restart-delay property: the empty parameter list picks the readable
  ''' GeneratorSyncDelay, not its IUndoPack overload.
  ''' </summary>
  Private Shared ReadOnly GEN_SYNC_PROP As PropertyInfo =
  GetType(StartupControllerSettings).GetProperty(GEN_SYNC_DEL_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' This string serves as the property name for reflection, the tag in the undo call and the
  ''' archive key in Serialize and Deserialize.
  ''' </summary>
  Private Const GEN_SYNC_DEL_TAG As String = "GeneratorSyncDelay"

  ''' <summary>
  ''' Sets and gets the delay of time allowed for synchronization
  ''' of a generator to the system.
  ''' </summary>
  ''' <remarks>Value must be no less than zero.  
  ''' Negative value is an attemmpt to indicate that the generator is synchronized 
  ''' to the system before it is started.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property GeneratorSyncDelay As Double
    Get
      Return _genSyncDelay
    End Get
    Set(value As Double)
      ' Forwards to the indexed overload, so a plain assignment is checked and recorded just like
      ' one that supplies an undo pack.
      GeneratorSyncDelay(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property GeneratorSyncDelay(ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' Reads through the property getter, which returns the same field. A change such as 15 to 10
      ' proceeds, while assigning 15 again is ignored.
      If value <> GeneratorSyncDelay Then
        ' Passes the four sync-delay event delegates in the same order as the other delays:
        ' Changing, AfterChanging, Changed, then Canceled.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, GEN_SYNC_DEL_TAG, _genSyncDelay, value,
          Sub(v As Double) ResetGeneratorSyncDelay(v),
          ChangingGeneratorSyncDelayEvent,
                  AfterChangingGeneratorSyncDelayEvent,
                  ChangedGeneratorSyncDelayEvent,
                  ChangeGeneratorSyncDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  GEN_SYNC_PROP,
                  "Generator Synchronization Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
                      "generator synchronization delay", TypeName, _genSyncDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Unchecked writer used by the undo manager; it neither tests the value nor raises events.
  ''' </summary>
  Protected Sub ResetGeneratorSyncDelay(ByVal delay As Double)
    _genSyncDelay = delay
  End Sub

  Public Overridable Function CheckGeneratorSyncDelay(
    Optional ByVal errLog As Log = Nothing) As Log
    ' Checks the stored field rather than a proposed value, for use from VerifyUsability.
    Return TestGeneratorSyncDelay(_genSyncDelay, errLog)
  End Function

  ''' <summary>
  ''' Same rule as the restart delay, but files GEN_SYNC_LT_0: -1 is logged and 0 is accepted.
  ''' </summary>
  Public Overridable Function TestGeneratorSyncDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.GEN_SYNC_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Because Handles keeps this wired for the life of the instance, every change made through
  ''' either GeneratorSyncDelay setter is tested first.
  ''' </summary>
  Private Sub me_ChangingGeneratorSyncDelay(ByVal sender As StartupControllerSettings,
       ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingGeneratorSyncDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestGeneratorSyncDelay(args.NewValue))
  End Sub

#End Region

#Region "Bus Synchronization Delay"
  ''' <summary>
  ''' These four events follow the same contract as the other delays; the indexed BusSyncDelay
  ''' setter hands their backing delegates to the undo manager.
  ''' </summary>
  Public Event ChangingBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedBusSyncDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeBusSyncDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' The empty parameter list again selects the parameterless BusSyncDelay over the IUndoPack
  ''' overload.
  ''' </summary>
  Private Shared ReadOnly BUS_SYNC_PROP As PropertyInfo =
  GetType(StartupControllerSettings).GetProperty(BUS_SYNC_DEL_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' Also used as the archive key, so Serialize and Deserialize stay matched only while both use
  ''' this constant.
  ''' </summary>
  Private Const BUS_SYNC_DEL_TAG As String = "BusSyncDelay"

  ''' <summary>
  ''' Sets and gets the delay of time allowed for synchronization
  ''' of connected busses.
  ''' </summary>
  ''' <remarks>Value must be no less than zero.  
  ''' Negative value is an attemmpt to indicate that the busses are
  ''' synchronized to each other before a decision to connect them has been made.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property BusSyncDelay As Double
    Get
      Return _busSyncDelay
    End Get
    Set(value As Double)
      ' The fresh UndoPack means each plain assignment to the bus delay is recorded as its own
      ' change.
      BusSyncDelay(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property BusSyncDelay(ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' An unchanged value, such as 20 to 20, skips the undo call entirely.
      If value <> BusSyncDelay Then
        ' The undo manager receives the current _busSyncDelay as the old value before anything is
        ' written, so undo can restore it.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, BUS_SYNC_DEL_TAG, _busSyncDelay, value,
          Sub(v As Double) ResetBusSyncDelay(v),
          ChangingBusSyncDelayEvent,
                  AfterChangingBusSyncDelayEvent,
                  ChangedBusSyncDelayEvent,
                  ChangeBusSyncDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  BUS_SYNC_PROP,
                  "Bus Synchronization Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
                      "bus synchronization delay", TypeName, _busSyncDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Sets the field without validation or events; the undo manager calls it through the lambda
  ''' given in the setter.
  ''' </summary>
  Protected Sub ResetBusSyncDelay(ByVal delay As Double)
    _busSyncDelay = delay
  End Sub

  Public Overridable Function CheckBusSyncDelay(
    Optional ByVal errLog As Log = Nothing) As Log
    ' Reports a negative stored bus delay into errLog through the Test method.
    Return TestBusSyncDelay(_busSyncDelay, errLog)
  End Function

  ''' <summary>
  ''' Files BUS_SYNC_LT_0 for any value below zero. For example, -0.5 adds one entry and 0 adds
  ''' none.
  ''' </summary>
  Public Overridable Function TestBusSyncDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.BUS_SYNC_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Cancels a pending bus delay change when TestBusSyncDelay logs an error for the new value.
  ''' </summary>
  Private Sub me_ChangingBusSyncDelay(ByVal sender As StartupControllerSettings,
       ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingBusSyncDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestBusSyncDelay(args.NewValue))
  End Sub
#End Region

#Region "Generator Failed Grid Formation Delay"

  ''' <summary>
  ''' The four events for the grid formation delay when generators fail, raised through the undo
  ''' manager like the others.
  ''' </summary>
  Public Event ChangingGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeGeneratorFailedGridFormationDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Resolves the parameterless GeneratorFailedGridFormationDelay; without Type.EmptyTypes the two
  ''' properties of that name would make the lookup ambiguous.
  ''' </summary>
  Private Shared ReadOnly GEN_FAIL_DELAY_PROP As PropertyInfo =
 GetType(StartupControllerSettings).GetProperty(GEN_FAILED_GRID_FORM_DEL_TAG,
                                                Type.EmptyTypes)

  ''' <summary>
  ''' Shared by reflection, the undo call and the archive, so it must match the property name
  ''' exactly.
  ''' </summary>
  Private Const GEN_FAILED_GRID_FORM_DEL_TAG As String = "GeneratorFailedGridFormationDelay"

  ''' <summary>
  ''' Sets and gets the delay allwed for the grid formation in the presence of
  ''' generator failures.
  ''' </summary>
  ''' <remarks>Value must be no less than zero.  
  ''' Negative value is an attemmpt to indicate that the grid is formed 
  ''' immediately prior to the utility outage.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property GeneratorFailedGridFormationDelay As Double
    Get
      Return _genFailGridDelay
    End Get
    Set(value As Double)
      ' Plain assignments go through the indexed overload with a new, empty-described UndoPack.
      GeneratorFailedGridFormationDelay(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Lets callers pass their own IUndoPack for this delay.
  ''' </summary>
  Public WriteOnly Property GeneratorFailedGridFormationDelay(
    ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' Equal values return without recording anything; 120 to 90 proceeds.
      If value <> GeneratorFailedGridFormationDelay Then
        ' Besides the event delegates, this passes the Reset lambda as the writer and the
        ' reflected PropertyInfo, along with the display name and a change description built from
        ' the old and new values.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, GEN_FAILED_GRID_FORM_DEL_TAG, _genFailGridDelay, value,
          Sub(v As Double) ResetGeneratorFailedGridFormationDelay(v),
          ChangingGeneratorFailedGridFormationDelayEvent,
          AfterChangingGeneratorFailedGridFormationDelayEvent,
                  ChangedGeneratorFailedGridFormationDelayEvent,
                  ChangeGeneratorFailedGridFormationDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  GEN_FAIL_DELAY_PROP,
                  "Generator Failed Grid Formation Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
            "generator failed grid formation delay", TypeName,
            _genFailGridDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Direct writer used by the undo manager; it performs no range check.
  ''' </summary>
  Protected Sub ResetGeneratorFailedGridFormationDelay(ByVal delay As Double)
    _genFailGridDelay = delay
  End Sub

  ''' <summary>
  ''' Delegates to the Test method with the stored field.
  ''' </summary>
  Public Overridable Function CheckGeneratorFailedGridFormationDelay(
    Optional ByVal errLog As Log = Nothing) _
      As Log
    Return TestGeneratorFailedGridFormationDelay(_genFailGridDelay, errLog)
  End Function

  ''' <summary>
  ''' Adds GEN_FAIL_GRID_LT_0 only for negative values, so 0 and any positive delay pass.
  ''' </summary>
  Public Overridable Function TestGeneratorFailedGridFormationDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.GEN_FAIL_GRID_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Tests the proposed value and cancels the change if that test produced errors.
  ''' </summary>
  Private Sub me_ChangingGeneratorFailedGridFormationDelay(
      ByVal sender As StartupControllerSettings,
      ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingGeneratorFailedGridFormationDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestGeneratorFailedGridFormationDelay(args.NewValue))
  End Sub
#End Region

#Region "No Generator Failed Grid Formation Delay"

  ''' <summary>
  ''' Events for the grid formation delay without generator failures, matched by name to the
  ''' delegates passed in the indexed setter.
  ''' </summary>
  Public Event ChangingNoGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingNoGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedNoGeneratorFailedGridFormationDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeNoGeneratorFailedGridFormationDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' As with the other delays, the empty type list picks the parameterless
  ''' NoGeneratorFailedGridFormationDelay.
  ''' </summary>
  Private Shared ReadOnly NO_GEN_FAIL_DELAY_PROP As PropertyInfo =
 GetType(StartupControllerSettings).GetProperty(
     NO_GEN_FAILED_GRID_FORM_DEL_TAG,
     Type.EmptyTypes)

  ''' <summary>
  ''' Equals the property name, as the reflection lookup needs, and keys the archive value.
  ''' </summary>
  Private Const NO_GEN_FAILED_GRID_FORM_DEL_TAG As String =
    "NoGeneratorFailedGridFormationDelay"

  ''' <summary>
  ''' Sets and gets the delay allwed for the grid formation in the absence of
  ''' generator failures.
  ''' </summary>
  ''' <remarks>Value must be no less than zero.  
  ''' Negative value is an attemmpt to indicate that the grid is formed 
  ''' immediately prior to the utility outage.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property NoGeneratorFailedGridFormationDelay As Double
    Get
      Return _noGenFailGridDelay
    End Get
    Set(value As Double)
      ' Routes the plain setter through the undo-aware overload.
      NoGeneratorFailedGridFormationDelay(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Undo-aware writer for this delay; the caller chooses the pack.
  ''' </summary>
  Public WriteOnly Property NoGeneratorFailedGridFormationDelay(
    ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' Skips the undo call when the value is unchanged; 600 to 300 proceeds.
      If value <> NoGeneratorFailedGridFormationDelay Then
        ' Passes the current _noGenFailGridDelay as the old value so the undo record can restore
        ' it.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, NO_GEN_FAILED_GRID_FORM_DEL_TAG, _noGenFailGridDelay, value,
          Sub(v As Double) ResetNoGeneratorFailedGridFormationDelay(v),
          ChangingNoGeneratorFailedGridFormationDelayEvent,
          AfterChangingNoGeneratorFailedGridFormationDelayEvent,
                  ChangedNoGeneratorFailedGridFormationDelayEvent,
                  ChangeNoGeneratorFailedGridFormationDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  NO_GEN_FAIL_DELAY_PROP,
                  "No Generator Failed Grid Formation Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
            "no generator failed grid formation delay", TypeName,
            _noGenFailGridDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Unchecked field writer, reached through the lambda handed to the undo manager.
  ''' </summary>
  Protected Sub ResetNoGeneratorFailedGridFormationDelay(ByVal delay As Double)
    _noGenFailGridDelay = delay
  End Sub

  ''' <summary>
  ''' Validates the stored value through the overridable Test method.
  ''' </summary>
  Public Overridable Function CheckNoGeneratorFailedGridFormationDelay(
    Optional ByVal errLog As Log = Nothing) _
      As Log
    Return TestNoGeneratorFailedGridFormationDelay(_noGenFailGridDelay, errLog)
  End Function

  ''' <summary>
  ''' Files NO_GEN_FAIL_GRID_LT_0 for values below zero, with TypeName filling {0}.
  ''' </summary>
  Public Overridable Function TestNoGeneratorFailedGridFormationDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.NO_GEN_FAIL_GRID_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Rejects negative proposals for this delay before the change completes.
  ''' </summary>
  Private Sub me_ChangingNoGeneratorFailedGridFormationDelay(
      ByVal sender As StartupControllerSettings,
      ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingNoGeneratorFailedGridFormationDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestNoGeneratorFailedGridFormationDelay(args.NewValue))
  End Sub
#End Region

#Region "Renewables Start Delay"

  ''' <summary>
  ''' Events for the renewables start delay, following the same four-event contract.
  ''' </summary>
  Public Event ChangingRenewablesStartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingRenewablesStartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyingValueEventArgs(Of Double))
  Public Event ChangedRenewablesStartDelay As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeRenewablesStartDelayCanceled As Common.Events.UtilFuncs.EventHandler(Of StartupControllerSettings, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' The parameterless RenewablesStartDelay is chosen over its IUndoPack overload by the empty
  ''' parameter list.
  ''' </summary>
  Private Shared ReadOnly RENEWABLE_START_PROP As PropertyInfo =
 GetType(StartupControllerSettings).GetProperty(RENEW_STRT_DEL_TAG,
                                                Type.EmptyTypes)

  ''' <summary>
  ''' Used by reflection, the undo call and both archive methods.
  ''' </summary>
  Private Const RENEW_STRT_DEL_TAG As String = "RenewablesStartDelay"

  ''' <summary>
  ''' Sets and gets the startup delay allowed for renewables connected to the 
  ''' islanded microgrid.
  ''' </summary>
  ''' <remarks>Value must be no less than zero. 
  ''' Negative value is an attemmpt to indicate that the renewables are connected
  ''' to the microgrid before it is completely formed.
  ''' </remarks>
  <EventAffiliatedValue>
  Public Property RenewablesStartDelay As Double
    Get
      Return _renewableStartDelay
    End Get
    Set(value As Double)
      ' Uses a fresh UndoPack for each plain assignment.
      RenewablesStartDelay(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Indexed variant that lets callers supply the undo pack.
  ''' </summary>
  Public WriteOnly Property RenewablesStartDelay(
    ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' Assigning the current value, such as 300 to 300, does nothing.
      If value <> RenewablesStartDelay Then
        ' Hands the renewables event delegates, the writer lambda, RENEWABLE_START_PROP and a
        ' change description to the undo manager.
        UndoManager.ExecuteUndoablePropertyChange(Of StartupControllerSettings,
          Double)(
          Me, StringID, RENEW_STRT_DEL_TAG, _renewableStartDelay, value,
          Sub(v As Double) ResetRenewablesStartDelay(v),
          ChangingRenewablesStartDelayEvent,
          AfterChangingRenewablesStartDelayEvent,
                  ChangedRenewablesStartDelayEvent,
                  ChangeRenewablesStartDelayCanceledEvent,
                  Sub(s As String) RaisePropertyChanged(s),
                  RENEWABLE_START_PROP,
                  "Renewables Start Delay",
                  Undoing.UtilFuncs.BuildChangeDescription(
             "renewables start delay", TypeName,
             _renewableStartDelay, value),
                  undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Writes the field directly; only the undo manager's path adds validation and events.
  ''' </summary>
  Protected Sub ResetRenewablesStartDelay(ByVal delay As Double)
    _renewableStartDelay = delay
  End Sub

  ''' <summary>
  ''' Checks the stored renewables delay for use by VerifyUsability.
  ''' </summary>
  Public Overridable Function CheckRenewablesStartDelay(
    Optional ByVal errLog As Log = Nothing) _
      As Log
    Return TestRenewablesStartDelay(_renewableStartDelay, errLog)
  End Function

  ''' <summary>
  ''' Files RENEW_START_LT_0 for negative values only; 0 and 300 pass.
  ''' </summary>
  Public Overridable Function TestRenewablesStartDelay(
      ByVal potential As Double,
      Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.RENEW_START_LT_0, errLog, Me, Driver.LogEntryRegistry, TypeName)
    Return errLog
  End Function

  ''' <summary>
  ''' Cancels a pending renewables change whose value fails TestRenewablesStartDelay.
  ''' </summary>
  Private Sub me_ChangingRenewablesStartDelay(
      ByVal sender As StartupControllerSettings,
      ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRenewablesStartDelay
    ' cancel the change if the modified value results in errors
    args.CancelIfErrors(TestRenewablesStartDelay(args.NewValue))
  End Sub
#End Region

  ''' <summary>
  ''' Builds the clone through the copy constructor, so it carries the same six delays, and passes
  ''' copyUID through to it.
  ''' </summary>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New StartupControllerSettings(Me, copyUID)
  End Function

#End Region

#Region "Methods"
  ''' <summary>
  ''' Runs the six Check methods into the same errLog, then the base checks. Their return values are
  ''' ignored because entries go into the errLog object itself. For example, with bus delay -1 and
  ''' renewables delay -2, both entries end up in the returned log.
  ''' </summary>
  Public Overrides Function VerifyUsability(
                                Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    CheckGeneratorSyncDelay(errLog)
    CheckBusSyncDelay(errLog)
    CheckRenewablesStartDelay(errLog)
    CheckGeneratorFailedGridFormationDelay(errLog)
    CheckNoGeneratorFailedGridFormationDelay(errLog)
    CheckGeneratorRestartDelay(errLog)
    Return MyBase.VerifyUsability(errLog)
  End Function

  ''' <summary>
  ''' Base prototypes come first, then all six from LOGENTMGR, so the list covers every entry this
  ''' type can add.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Collections.List(Of Logging.LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shared, because registration does not depend on an instance. It registers the Entity entries
  ''' before this class's six.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(
      reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  ''' Reference equality returns True at once, and any other type, including Nothing, compares
  ''' unequal. Otherwise the result comes from operator =, which compares the Entity part and all
  ''' six delays.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean

    If obj Is Me Then Return True

    Dim ssc As StartupControllerSettings =
        TryCast(obj, StartupControllerSettings)
    If ssc Is Nothing Then Return False

    Return Me = ssc
  End Function

  ''' <summary>
  ''' Unlike operator =, this compares the base through the Entity Equals overload with the idMap,
  ''' then the six delays.
  ''' </summary>
  Public Overloads Overrides Function Equals(other As IEntity,
    ByVal idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True

    Dim ssci As StartupControllerSettings =
        TryCast(other, StartupControllerSettings)
    If ssci Is Nothing Then Return False

    If Not MyBase.Equals(other, idMap) Then Return False

    Return AllPropCompare(Me, ssci)

  End Function

  ''' <summary>
  ''' Same shape as the idMap overload, but the base comparison is NonGUIDEquals; the delay
  ''' comparison is unchanged.
  ''' </summary>
  Public Overloads Overrides Function NonGUIDEquals(
                                    other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim ssci As StartupControllerSettings = TryCast(other, StartupControllerSettings)
    If ssci Is Nothing Then Return False

    If Not MyBase.NonGUIDEquals(other) Then Return False

    Return AllPropCompare(Me, ssci)
  End Function

  ''' <summary>
  ''' The casts to Entity select Entity's operator for the base comparison instead of recursing into
  ''' this one. The delays are compared only if that base comparison succeeds.
  ''' </summary>
  Public Shared Operator =(
      ByVal o1 As StartupControllerSettings,
      ByVal o2 As StartupControllerSettings) As Boolean

    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

    Return AllPropCompare(o1, o2)
  End Operator

  ''' <summary>
  ''' VB requires = and &lt;&gt; to be declared as a pair; defining this as the negation keeps the
  ''' two consistent.
  ''' </summary>
  Public Shared Operator <>(
      ByVal o1 As StartupControllerSettings,
      ByVal o2 As StartupControllerSettings) As Boolean
    Return Not (o1 = o2)
  End Operator

  ''' <summary>
  ''' Writes the base data first, then each delay as a Double under its tag constant. The base call
  ''' may return a different log, so that returned log is the one passed on.
  ''' </summary>
  Public Overrides Function Serialize(ByVal typeTag As Object,
                                      into As Serialization.IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddDouble(GEN_RSTRT_DEL_TAG, _genRestartDelay)
    into.AddDouble(BUS_SYNC_DEL_TAG, _busSyncDelay)
    into.AddDouble(GEN_FAILED_GRID_FORM_DEL_TAG, _genFailGridDelay)
    into.AddDouble(NO_GEN_FAILED_GRID_FORM_DEL_TAG, _noGenFailGridDelay)
    into.AddDouble(RENEW_STRT_DEL_TAG, _renewableStartDelay)
    into.AddDouble(GEN_SYNC_DEL_TAG, _genSyncDelay)

    Return errLog

  End Function

  ''' <summary>
  ''' Reads the base data first, then overwrites each field with the value extracted under the tag
  ''' Serialize used. The values do not pass through the Test methods, so a stored negative delay is
  ''' reported only later, by VerifyUsability.
  ''' </summary>
  Public Overrides Function Deserialize(ByVal typeTag As Object,
                                        from As Serialization.IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' In VB, / is floating-point division, so 20 / 3600 evaluates to about 0.005556, not to
    ' integer zero; the other literal quotients behave the same way.
    Me._busSyncDelay = Serialization.UtilFuncs.ExtractDouble(
                         from, BUS_SYNC_DEL_TAG, 20 / 3600,
                         errLog, StringID, "")
    Me._genSyncDelay = Serialization.UtilFuncs.ExtractDouble(
                        from, GEN_SYNC_DEL_TAG, 15 / 3600,
                        errLog, StringID, "")
    Me._genRestartDelay = Serialization.UtilFuncs.ExtractDouble(
                           from, GEN_RSTRT_DEL_TAG, 60 / 3600,
                           errLog, StringID, "")
    Me._genFailGridDelay = Serialization.UtilFuncs.ExtractDouble(
                            from, GEN_FAILED_GRID_FORM_DEL_TAG, 120 / 3600,
                            errLog, StringID, "")
    Me._noGenFailGridDelay = Serialization.UtilFuncs.ExtractDouble(
                              from, NO_GEN_FAILED_GRID_FORM_DEL_TAG, 600 / 3600,
                              errLog, StringID, "")
    Me._renewableStartDelay = Serialization.UtilFuncs.ExtractDouble(
                               from, RENEW_STRT_DEL_TAG, 300 / 3600,
                               errLog, StringID, "")

    Return errLog
  End Function

#End Region

#Region "Fields"
  ''' <summary>
  ''' Initial values for newly constructed instances; the copy constructor and Deserialize overwrite
  ''' all six.
  ''' </summary>
  Private _genRestartDelay As Double = 60
  Private _genSyncDelay As Double = 15
  Private _busSyncDelay As Double = 20
  Private _genFailGridDelay As Double = 120
  Private _noGenFailGridDelay As Double = 600
  Private _renewableStartDelay As Double = 300
#End Region

End Class
