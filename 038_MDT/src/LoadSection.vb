Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' A section of electrical load on a bus: one or more tiered load profiles (<see cref="LoadDataWithTier"/>)
''' sharing one sampling interval, period and start day, with a dispatch priority and a nominal voltage.
''' Written from its callers (importers, bus design options, the microgrid sizing capability, the
''' diagram) and modelled on the load-section half of <see cref="WaterPump"/>, which implements the
''' same <see cref="ILoadSection"/> contract.
''' </summary>
<TypeName("load section")>
Public Class LoadSection
  Inherits BusNodeEntity
  Implements ILoadSection

#Region "Events"

  Public Event AddingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddingLoadDataSet
  Public Event AfterAddingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterAddingLoadDataSet
  Public Event AddedLoadDataSet As EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddedLoadDataSet
  Public Event AddLoadDataSetCanceled As EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddLoadDataSetCanceled
  Public Event RemovingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovingLoadDataSet
  Public Event AfterRemovingLoadDataSet As EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterRemovingLoadDataSet
  Public Event RemovedLoadDataSet As EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovedLoadDataSet
  Public Event RemoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemoveLoadDataSetCanceled
  Public Event MovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovingLoadDataSet
  Public Event AfterMovingLoadDataSet As EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterMovingLoadDataSet
  Public Event MovedLoadDataSet As EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovedLoadDataSet
  Public Event MoveLoadDataSetCanceled As EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MoveLoadDataSetCanceled

  Public Event ChangingInterval As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingInterval
  Public Event AfterChangingInterval As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingInterval
  Public Event ChangedInterval As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedInterval
  Public Event ChangeIntervalCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangeIntervalCanceled
  Public Event ChangingIntervalUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingIntervalUnits
  Public Event AfterChangingIntervalUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingIntervalUnits
  Public Event ChangedIntervalUnits As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedIntervalUnits
  Public Event ChangeIntervalUnitsCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangeIntervalUnitsCanceled
  Public Event ChangingPeriod As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingPeriod
  Public Event AfterChangingPeriod As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingPeriod
  Public Event ChangedPeriod As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedPeriod
  Public Event ChangePeriodCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangePeriodCanceled
  Public Event ChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingPeriodUnits
  Public Event AfterChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingPeriodUnits
  Public Event ChangedPeriodUnits As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedPeriodUnits
  Public Event ChangePeriodUnitsCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangePeriodUnitsCanceled
  Public Event ChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangingStartDay
  Public Event AfterChangingStartDay As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.AfterChangingStartDay
  Public Event ChangedStartDay As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangedStartDay
  Public Event ChangeStartDayCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangeStartDayCanceled

  Public Event ChangingPriority As EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer)) Implements ILoadSection.ChangingPriority
  Public Event AfterChangingPriority As EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer)) Implements ILoadSection.AfterChangingPriority
  Public Event ChangedPriority As EventHandler(Of ILoadSection, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadSection.ChangedPriority
  Public Event ChangePriorityCanceled As EventHandler(Of ILoadSection, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadSection.ChangePriorityCanceled

  Public Event ChangingVoltage As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
  Public Event AfterChangingVoltage As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
  Public Event ChangedVoltage As EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
  Public Event ChangeVoltageCanceled As EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled

#End Region

#Region "Constants and shared data"

  ''' <summary>
  ''' Log entry manager keyed by the integer values of ERRS. Its message prototypes are filled in by
  ''' the shared constructor at the end of the class, and every checker below adds entries through
  ''' it by ERRS value.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(LoadSection), False)

  ''' <summary>
  ''' Each tag string serves as the archive key in Serialize and Deserialize, as the name given to
  ''' GetProperty for the PropertyInfo fields below, and as the name passed to GetDisplayValue.
  ''' Renaming a property without its tag breaks the reflection lookup, and changing a tag changes
  ''' the archive key, so older archives then fall back to the defaults in Deserialize.
  ''' </summary>
  Public Const PRIORITY_TAG As String = "Priority"
  Public Const START_DAY_TAG As String = "StartDay"
  Public Const INTERVAL_TAG As String = "Interval"
  Public Const INT_UNITS_TAG As String = "IntervalUnits"
  Public Const PERIOD_TAG As String = "Period"
  Public Const PER_UNITS_TAG As String = "PeriodUnits"
  ''' <summary>
  ''' Voltage has no PropertyInfo field; its setter goes through SetVoltage, which is handed the
  ''' field assignment as a lambda instead.
  ''' </summary>
  Private Const VOLTAGE_TAG As String = "Voltage"

  ''' <summary>
  ''' Type.EmptyTypes picks the parameterless overload. Each of these properties also has a
  ''' WriteOnly overload indexed by an undo pack, and a lookup by name alone would be ambiguous.
  ''' GetProperty returns Nothing if the name does not match a property.
  ''' </summary>
  Private Shared ReadOnly PRIORITY_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(PRIORITY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly STARTDAY_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(START_DAY_TAG, Type.EmptyTypes)
  Private Shared ReadOnly INTERVAL_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(INTERVAL_TAG, Type.EmptyTypes)
  Private Shared ReadOnly INTERVAL_UNITS_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(INT_UNITS_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(PERIOD_TAG, Type.EmptyTypes)
  Private Shared ReadOnly PERIOD_UNITS_PROP As System.Reflection.PropertyInfo = GetType(LoadSection).GetProperty(PER_UNITS_TAG, Type.EmptyTypes)

  ''' <summary>Units a load data interval (the span the data covers) may be given in.</summary>
  Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As Common.Collections.IList(Of TimeAccumulation.Units) =
    New Common.Collections.List(Of TimeAccumulation.Units)(5) From {
      TimeAccumulation.Units.Years, TimeAccumulation.Units.Months, TimeAccumulation.Units.Weeks,
      TimeAccumulation.Units.Days, TimeAccumulation.Units.Hours}

  ''' <summary>Units a load data period (the time between samples) may be given in.</summary>
  Public Shared ReadOnly ALLOWED_PERIOD_UNITS As Common.Collections.IList(Of TimeAccumulation.Units) =
    New Common.Collections.List(Of TimeAccumulation.Units)(5) From {
      TimeAccumulation.Units.Years, TimeAccumulation.Units.Days, TimeAccumulation.Units.Hours,
      TimeAccumulation.Units.Minutes, TimeAccumulation.Units.Seconds}

  ''' <summary>
  ''' The values are keys into LOGENTMGR. Each one gets a prototype message in the shared
  ''' constructor, and a checker reports an entry by passing its value to AddEntryIf.
  ''' </summary>
  Private Enum ERRS
    UNOWNED
    NONPOSITIVE_INTERVAL
    NONPOSITIVE_PERIOD
    BAD_INTERVAL_UNITS
    BAD_PERIOD_UNITS
    NO_LOAD_CONFIGS
    NO_BUS
    MAX_DATA_SETS
  End Enum

#End Region

#Region "Fields"

  ''' <summary>
  ''' Every default here matches the fallback Deserialize uses for a missing tag, so a freshly built
  ''' section and one read from an archive without these entries start the same.
  ''' </summary>
  Private _priority As Integer = 0
  Private _startDay As DayTypeEnum = DayTypeEnum.Monday
  ''' <summary>Span of time the load data covers, in <see cref="_intervalUnits"/>.</summary>
  Private _interval As Integer = 1
  ''' <summary>
  ''' Months is allowed for the interval but not for the period, while Minutes and Seconds are
  ''' allowed only for the period. Both fields are still plain enum fields, and any value can be
  ''' stored until CheckIntervalUnits or CheckPeriodUnits reports it.
  ''' </summary>
  Private _intervalUnits As TimeAccumulation.Units = TimeAccumulation.Units.Years
  ''' <summary>Time between two load samples, in <see cref="_periodUnits"/>.</summary>
  Private _period As Integer = 1
  Private _periodUnits As TimeAccumulation.Units = TimeAccumulation.Units.Hours
  ''' <summary>
  ''' Left at the structure default, Complex.Zero, which is also the Deserialize fallback.
  ''' </summary>
  Private _voltage As Complex
  ''' <summary>
  ''' A single flag rather than a counter. One ResumeDataResizing call ends suspension, however many
  ''' SuspendDataResizing calls came before it.
  ''' </summary>
  Private _resizeSuspended As Boolean = False
  ''' <summary>Cache of <see cref="LoadValues"/>; dropped whenever the load data or its timing changes.</summary>
  Private _lStatCache As Tuple(Of Double, Double, Double) = Nothing

  ''' <summary>
  ''' Declared WithEvents so the Handles clauses in the bubble-up region receive the list's add,
  ''' remove, move and create events. The initial capacity is 8. NotSorted keeps the order in which
  ''' the user places the configurations, which is what the move events report.
  ''' </summary>
  Protected WithEvents myLoadConfigs As New UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier)(8, SortType.NotSorted)

#End Region

#Region "Construction"

  ''' <summary>Used by deserialization, which passes the owning bus.</summary>
  Public Sub New(forBus As Bus)
    ' Passes an empty name. The section is still tied to forBus through the base constructor.
    Me.New(forBus, String.Empty)
  End Sub

  ''' <summary>
  ''' Makes a load section assigned to <paramref name="forBus"/>. The section is not added to the
  ''' bus's <see cref="Bus.LoadSections"/>; callers do that.
  ''' </summary>
  Public Sub New(forBus As Bus, name As String)
    ' The base constructor records the bus. Ownership is checked later by CheckIsOwned, which also
    ' accepts a section held by a bus design option.
    MyBase.New(forBus, name)
  End Sub

  Public Sub New(copy As LoadSection, Optional copyUID As Boolean = False)
    ' The base copy runs first and CopySettings runs last, so the cloned load configurations are
    ' built with this new object as their owner.
    MyBase.New(copy, copyUID)
    CopySettings(copy, copyUID)
  End Sub

  Public Sub New(copy As LoadSection, forBus As Bus, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    ' Set after the base copy so the clone belongs to forBus rather than to the source's bus. The
    ' null-conditional gives Nothing for the microgrid when forBus is Nothing, instead of
    ' throwing.
    myBus = forBus
    myMicrogrid = forBus?.Microgrid
    CopySettings(copy, copyUID)
  End Sub

  ''' <summary>Settings are copied field by field (no events); load configurations are cloned.</summary>
  Private Sub CopySettings(copy As LoadSection, copyUID As Boolean)
    ' Fields are assigned directly, bypassing the undoable setters, so copying raises no change
    ' events and records no undo entries.
    _priority = copy._priority
    _startDay = copy._startDay
    _interval = copy._interval
    _intervalUnits = copy._intervalUnits
    _period = copy._period
    _periodUnits = copy._periodUnits
    _voltage = copy._voltage
    ' Each configuration is rebuilt with Me as its owner, and copyUID is passed along. Adding it
    ' to myLoadConfigs runs the AddingItem handler, so the name-uniqueness check applies to the
    ' copies as well.
    For Each ld In copy.myLoadConfigs
      myLoadConfigs.Add(New LoadDataWithTier(ld, Me, copyUID))
    Next
  End Sub

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New LoadSection(Me, copyUID)
  End Function

  Public Overrides Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
    Return New LoadSection(Me, forBus, copyUID)
  End Function

#End Region

#Region "Identity"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of LoadSection)(Me, "Name")
    End Get
  End Property

  Public ReadOnly Property IsWaterPump As Boolean Implements ILoadSection.IsWaterPump
    Get
      ' Fixed for this type, so code holding an ILoadSection can tell a plain section from a pump
      ' without a type test.
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property MinConnections As Integer
    Get
      ' A load section is a terminal node. It needs exactly its one link to the bus, and
      ' IsTerminal below says nothing connects beyond it.
      Return 1
    End Get
  End Property

  Public Overrides ReadOnly Property IsTerminal As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property IsBlank As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Priority"

  <System.ComponentModel.Description("The priority of this load section relative to all other load sections (lower values are more important)")>
  Public Property Priority As Integer Implements ILoadSection.Priority
    Get
      Return _priority
    End Get
    Set(value As Integer)
      ' A fresh unnamed UndoPack for every plain assignment, so each direct set of Priority
      ' becomes its own undo step. The same pattern is used by every public setter in this class.
      Priority(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Priority(undos As IUndoPack) As Integer Implements ILoadSection.Priority
    Set(value As Integer)
      ' Returning before the helper call means that assigning the current value raises no Changing
      ' or Changed events and records nothing to undo.
      If value = _priority Then Return
      ' The four event arguments are the compiler-generated backing fields of the Priority events.
      ' Each is Nothing when it has no subscribers, which lets the helper skip raising it.
      ' PRIORITY_PROP gives the helper reflective access to the parameterless property, and the
      ' description text is built from the old and new values for the undo list.
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadSection, Integer)(Me, StringID, PRIORITY_TAG, _priority, value,
        ChangingPriorityEvent, AfterChangingPriorityEvent, ChangedPriorityEvent, ChangePriorityCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), PRIORITY_PROP, "priority change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)("priority", Me, _priority, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property PriorityDescription As String
    Get
      ' Looks up the display text by the name in PRIORITY_TAG, which works only while that tag
      ' equals the property name.
      Return GetDisplayValue(GetType(LoadSection), PRIORITY_TAG)
    End Get
  End Property

  ''' <summary>Any priority is accepted (0 means no preference).</summary>
  Public Overridable Function CheckPriority(Optional errLog As Log = Nothing) As Log Implements ILoadSection.CheckPriority
    ' Only makes sure a log exists and returns it, so callers can chain checks the same way as
    ' with the other checkers.
    Return ValidateLog(errLog)
  End Function

#End Region

#Region "Interval, period and start day"

  <System.ComponentModel.Description("The span of time covered by the load data, in interval units")>
  Public Property Interval As Integer Implements ILoadContainer.Interval
    Get
      Return _interval
    End Get
    Set(value As Integer)
      ' Changing Interval raises ChangedInterval, and me_CausesDataListResize handles that event
      ' by resizing every load data list. To change several timing values with a single resize,
      ' use SetPeriodAndInterval.
      Interval(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Interval(undos As IUndoPack) As Integer Implements ILoadContainer.Interval
    Set(value As Integer)
      If value = _interval Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, StringID, INTERVAL_TAG, _interval, value,
        ChangingIntervalEvent, AfterChangingIntervalEvent, ChangedIntervalEvent, ChangeIntervalCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), INTERVAL_PROP, "interval change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)("data interval", Me, _interval, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property IntervalDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), INTERVAL_TAG)
    End Get
  End Property

  Public Overridable Function CheckInterval(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckInterval
    ' Tests the stored value through the same rule that TestInterval applies to a proposed value.
    Return TestInterval(_interval, errLog)
  End Function

  Public Overridable Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestInterval
    ValidateLog(errLog)
    ' Zero and negative values are reported, and 1 or more passes. Argument {0} of the message is
    ' the capitalised type and ID string. The value is reported but not changed.
    If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NONPOSITIVE_INTERVAL, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  <System.ComponentModel.Description("The time units of the data interval")>
  Public Property IntervalUnits As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Get
      Return _intervalUnits
    End Get
    Set(value As TimeAccumulation.Units)
      IntervalUnits(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property IntervalUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
    Set(value As TimeAccumulation.Units)
      If value = _intervalUnits Then Return
      ' Same flow as the Priority setter. A Changed event raised from here also triggers the
      ' data-list resize through me_CausesDataListResize.
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, StringID, INT_UNITS_TAG, _intervalUnits, value,
        ChangingIntervalUnitsEvent, AfterChangingIntervalUnitsEvent, ChangedIntervalUnitsEvent, ChangeIntervalUnitsCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), INTERVAL_UNITS_PROP, "interval units change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of TimeAccumulation.Units)("data interval units", Me, _intervalUnits, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property IntervalUnitsDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), INT_UNITS_TAG)
    End Get
  End Property

  Public Overridable Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckIntervalUnits
    ValidateLog(errLog)
    ' Checks only the stored units against the allowed list. For example, Minutes assigned as
    ' interval units is reported as an error here even though it is valid period units.
    If Not ALLOWED_INTERVAL_UNITS.Contains(_intervalUnits) Then
      LOGENTMGR.AddEntryIf(ERRS.BAD_INTERVAL_UNITS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), _intervalUnits.ToString())
    End If
    Return errLog
  End Function

  Public ReadOnly Property IntervalInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.IntervalInUnits
    Get
      ' Converts from the stored units into the requested units. NumTimePeriods relies on this to
      ' put interval and period on one scale before dividing.
      Return TimeAccumulation.Convert(_intervalUnits, units, _interval)
    End Get
  End Property

  Public ReadOnly Property IntervalAccumulation As TimeAccumulation Implements ILoadContainer.IntervalAccumulation
    Get
      ' A new object is built on each read, so changing the returned value does not affect this
      ' section.
      Return New TimeAccumulation(_interval, _intervalUnits)
    End Get
  End Property

  <System.ComponentModel.Description("The time between two load samples, in period units")>
  Public Property Period As Integer Implements ILoadContainer.Period
    Get
      Return _period
    End Get
    Set(value As Integer)
      Period(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Period(undos As IUndoPack) As Integer Implements ILoadContainer.Period
    Set(value As Integer)
      If value = _period Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, StringID, PERIOD_TAG, _period, value,
        ChangingPeriodEvent, AfterChangingPeriodEvent, ChangedPeriodEvent, ChangePeriodCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), PERIOD_PROP, "period change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of Integer)("data period", Me, _period, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property PeriodDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), PERIOD_TAG)
    End Get
  End Property

  Public Overridable Function CheckPeriod(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriod
    Return TestPeriod(_period, errLog)
  End Function

  Public Overridable Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestPeriod
    ValidateLog(errLog)
    ' A zero period would make NumTimePeriods divide by zero, so a nonpositive period is reported
    ' here as an error.
    If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NONPOSITIVE_PERIOD, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  <System.ComponentModel.Description("The time units of the data period")>
  Public Property PeriodUnits As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Get
      Return _periodUnits
    End Get
    Set(value As TimeAccumulation.Units)
      PeriodUnits(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property PeriodUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
    Set(value As TimeAccumulation.Units)
      If value = _periodUnits Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, StringID, PER_UNITS_TAG, _periodUnits, value,
        ChangingPeriodUnitsEvent, AfterChangingPeriodUnitsEvent, ChangedPeriodUnitsEvent, ChangePeriodUnitsCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), PERIOD_UNITS_PROP, "period units change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of TimeAccumulation.Units)("data period units", Me, _periodUnits, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property PeriodUnitsDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), PER_UNITS_TAG)
    End Get
  End Property

  Public Overridable Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriodUnits
    ValidateLog(errLog)
    If Not ALLOWED_PERIOD_UNITS.Contains(_periodUnits) Then
      LOGENTMGR.AddEntryIf(ERRS.BAD_PERIOD_UNITS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), _periodUnits.ToString())
    End If
    Return errLog
  End Function

  Public ReadOnly Property PeriodInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.PeriodInUnits
    Get
      Return TimeAccumulation.Convert(_periodUnits, units, _period)
    End Get
  End Property

  Public ReadOnly Property PeriodAccumulation As TimeAccumulation Implements ILoadContainer.PeriodAccumulation
    Get
      Return New TimeAccumulation(_period, _periodUnits)
    End Get
  End Property

  ''' <summary>
  ''' Number of samples in the data: the interval divided by the period, both in
  ''' <paramref name="inUnits"/> (1 year sampled every hour gives 8760).
  ''' </summary>
  Public ReadOnly Property NumTimePeriods(Optional inUnits As TimeAccumulation.Units = TimeAccumulation.Units.Hours) As Integer Implements ILoadContainer.NumTimePeriods
    Get
      ' CInt rounds to the nearest whole number, with halves going to the even number, rather than
      ' truncating. A 10 hour interval sampled every 4 hours gives 2.5, which becomes 2, and 14
      ' hours sampled every 4 gives 3.5, which becomes 4. This count is the target length of every
      ' load data list.
      Return CInt(IntervalInUnits(inUnits) / PeriodInUnits(inUnits))
    End Get
  End Property

  <System.ComponentModel.Description("The day of the week on which the load data starts")>
  Public Property StartDay As DayTypeEnum Implements ILoadContainer.StartDay
    Get
      Return _startDay
    End Get
    Set(value As DayTypeEnum)
      StartDay(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property StartDay(undos As IUndoPack) As DayTypeEnum Implements ILoadContainer.StartDay
    Set(value As DayTypeEnum)
      If value = _startDay Then Return
      ' The change description uses the enum display names of the old and new days rather than
      ' their raw values, so the undo text reads like the rest of the user interface.
      UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, DayTypeEnum)(Me, StringID, START_DAY_TAG, _startDay, value,
        ChangingStartDayEvent, AfterChangingStartDayEvent, ChangedStartDayEvent, ChangeStartDayCanceledEvent,
        Sub(s As String) RaisePropertyChanged(s), STARTDAY_PROP, "start day change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("start day", Me, GetEnumDisplayValue(Of DayTypeEnum)(_startDay, "Name"), GetEnumDisplayValue(Of DayTypeEnum)(value, "Name")),
        undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property StartDayDescription As String
    Get
      Return GetDisplayValue(GetType(LoadSection), START_DAY_TAG)
    End Get
  End Property

  Public Overridable Function CheckStartDay(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckStartDay
    Return TestStartDay(_startDay, errLog)
  End Function

  ''' <summary>Every start day is accepted.</summary>
  Public Overridable Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestStartDay
    ' Only makes sure a log exists. No start day is rejected.
    Return ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' Sets interval and period together so the data lists are resized once, for the final
  ''' combination, rather than after each of the four changes.
  ''' </summary>
  Public Sub SetPeriodAndInterval(period As Integer, periodUnits As TimeAccumulation.Units,
                                  interval As Integer, intervalUnits As TimeAccumulation.Units,
                                  Optional undos As IUndoPack = Nothing, Optional fireResizeAtEnd As Boolean = True) _
    Implements ILoadContainer.SetPeriodAndInterval
    ' When no pack is given, the four changes share one named pack, so a single undo step reverses
    ' them together.
    If undos Is Nothing Then undos = New UndoPack($"Change the interval and period settings of {GetTypeAndIDString()}")
    ' While suspended, each Changed event still reaches ResizeAllDataLists, which clears the
    ' statistics cache and then returns without resizing.
    SuspendDataResizing()
    Try
      Me.Interval(undos) = interval
      Me.IntervalUnits(undos) = intervalUnits
      Me.Period(undos) = period
      Me.PeriodUnits(undos) = periodUnits
    Finally
      ' The final resize, when requested, is run with a Nothing pack, so the lists are assigned
      ' through the plain LoadDataList setter rather than the undos pack.
      ResumeDataResizing(fireResizeAtEnd)
    End Try
  End Sub

  Public Function TestSynchronicity(stlc As StoredTimePeriodDataSet) As Boolean Implements ILoadContainer.TestSynchronicity
    ' Compares values and units literally, with no unit conversion, and does not compare the start
    ' day. A section with a 1 year interval and a data set with a 12 month interval are therefore
    ' reported as not synchronous.
    Return Interval = stlc.Interval AndAlso IntervalUnits = stlc.IntervalUnits AndAlso
           Period = stlc.Period AndAlso PeriodUnits = stlc.PeriodUnits
  End Function

  Public ReadOnly Property AllowedPeriodUnits As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedPeriodUnits
    Get
      ' Returns the shared list itself, typed as IEnumerable, so callers get a read-only view of
      ' the allowed units.
      Return ALLOWED_PERIOD_UNITS
    End Get
  End Property

  Public ReadOnly Property AllowedIntervalUnits As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedIntervalUnits
    Get
      Return ALLOWED_INTERVAL_UNITS
    End Get
  End Property

#End Region

#Region "Load data"

  Public ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) Implements ILoadContainer.LoadDataSets
    Get
      ' The live collection. Adding, removing or moving through it runs the bubble-up handlers
      ' below, which check names, clear the statistics cache and raise this section's own events.
      Return myLoadConfigs
    End Get
  End Property

  Public ReadOnly Property MaxDataSets As Integer Implements ILoadContainer.MaxDataSets
    Get
      ' No cap beyond Integer.MaxValue. The count test in myLoadConfigs_AddingItem compares
      ' against this value.
      Return Integer.MaxValue
    End Get
  End Property

  Public ReadOnly Property MaxLoadTierPriority As Integer Implements ILoadContainer.MaxLoadTierPriority
    Get
      ' Guards the empty case, where the Max helper would have no item to return a tier from.
      If myLoadConfigs.Count = 0 Then Return 0
      ' Picks the configuration that LTP_COMP_FUNC ranks highest and returns the priority of that
      ' configuration's tier.
      Return Common.Numeric.MathExt.Max(myLoadConfigs, LTP_COMP_FUNC).LoadTier.Priority
    End Get
  End Property

  Public ReadOnly Property MinNonZeroTierPriority As Integer Implements ILoadContainer.MinNonZeroTierPriority
    Get
      If myLoadConfigs.Count = 0 Then Return 0
      ' Zero priorities are skipped. With tier priorities 0, 3 and 2 the result is 2, and if every
      ' priority is 0, DefaultIfEmpty makes the result 0.
      Return myLoadConfigs.Select(Function(c) c.LoadTier.Priority).Where(Function(p) p <> 0).DefaultIfEmpty(0).Min()
    End Get
  End Property

  ''' <summary>True when one of the load configurations has the given tier.</summary>
  Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean Implements ILoadContainer.HasLoadOfType
    Get
      For Each ld In myLoadConfigs
        ' Matches by reference with Is, so a different LoadTier object holding equal values does
        ' not count.
        If ld.LoadTier Is tier Then Return True
      Next
      Return False
    End Get
  End Property

  ''' <summary>Minimum, average and maximum of the load aggregated over all tiers (cached).</summary>
  Public ReadOnly Property LoadValues As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
    Get
      ' Computed on the first read after the cache was dropped. ClearLoadStatCache is called when
      ' configurations are added or removed, after PopulateDataFromList, in ResizeAllDataLists and
      ' after Deserialize.
      If _lStatCache Is Nothing Then _lStatCache = ComputeLoadStats(New ILoadContainer() {Me})
      Return _lStatCache
    End Get
  End Property

  Public ReadOnly Property LoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
    Get
      ' The per-tier figures are not cached, so each read recomputes them.
      Return ComputeLoadStats(New ILoadContainer() {Me}, ofTier)
    End Get
  End Property

  ''' <summary>Aggregated profile over all tiers; key is time in hours, value is load in kW.</summary>
  Public ReadOnly Property AggregatedLoadProfile As Dictionary(Of Double, Double)
    Get
      ' A new dictionary is built on every read, so callers may keep or change it without
      ' affecting this section.
      Return ComputeAggregatedLoadProfile(New ILoadContainer() {Me})
    End Get
  End Property

  ''' <summary>The load tiers for which this section has data; Nothing once the driver is gone.</summary>
  Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
    Get
      ' Callers must handle Nothing. It is returned whenever Driver.INSTANCE is Nothing, before
      ' the tiers are gathered.
      If Driver.INSTANCE Is Nothing Then Return Nothing
      Return GetUsedLoadTiers(New ILoadContainer() {Me})
    End Get
  End Property

  ''' <summary>
  ''' Configurations and rows are paired by index; each row overwrites the front of its
  ''' configuration's data and the list is then sized to <see cref="NumTimePeriods"/>.
  ''' </summary>
  Public Sub PopulateDataFromList(csvData As IList(Of IList(Of Double))) Implements ILoadContainer.PopulateDataFromList
    ' Only the shorter of the two lists is walked. Extra rows are ignored, and configurations
    ' beyond the last row keep their data unchanged.
    For i As Integer = 0 To Math.Min(myLoadConfigs.Count, csvData.Count) - 1
      Dim dataList As IListWithUndo(Of Double) = myLoadConfigs(i).LoadDataList
      Dim newData As IList(Of Double) = csvData(i)
      ' Works on a copy so the configuration's current list is not changed until the new list is
      ' assigned.
      Dim merged As New List(Of Double)(dataList)
      Dim n As Integer = Math.Min(newData.Count, merged.Count)
      ' Example: current data [a, b, c, d, e] and a row [x, y] give n = 2. Removing the first two
      ' values leaves [c, d, e], and the loop below then builds [x, y, c, d, e]. A row longer than
      ' the data is cut to the data's length.
      merged.RemoveRange(0, n)
      ' Inserting at index 0 from the last value backwards keeps the row in its original order.
      For j As Integer = n - 1 To 0 Step -1
        merged.Insert(0, newData(j))
      Next
      ' Installs the merged values first, so ResizeDataList on the next line works from them. The
      ' resize then pads or cuts the list to NumTimePeriods.
      myLoadConfigs(i).LoadDataList = New ObservableBindingListWithUndo(Of Double)(merged, 0, SortType.Unsorted)
      myLoadConfigs(i).LoadDataList = myLoadConfigs(i).ResizeDataList(NumTimePeriods(), 0.0)
    Next
    ' Cleared once, after all rows are written, because the cached figures aggregate every
    ' configuration.
    ClearLoadStatCache()
  End Sub

  Public Sub SuspendDataResizing() Implements ILoadContainer.SuspendDataResizing
    _resizeSuspended = True
  End Sub

  Public Sub ResumeDataResizing(Optional executeResize As Boolean = False) Implements ILoadContainer.ResumeDataResizing
    _resizeSuspended = False
    ' The default is not to resize on resume, whereas SetPeriodAndInterval defaults to resizing.
    ' Callers that suspend directly must request the resize themselves.
    If executeResize Then ResizeAllDataLists(Nothing)
  End Sub

  Public ReadOnly Property DataResizingSuspended As Boolean Implements ILoadContainer.DataResizingSuspended
    Get
      Return _resizeSuspended
    End Get
  End Property

  Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String) Implements ILoadContainer.GatherAllStoredLoadPaths
    ' Callers can pass one set across several sections to collect paths. The HashSet keeps each
    ' path once even when several configurations share a stored file.
    If into Is Nothing Then into = New HashSet(Of String)(3)
    For Each tgt In LoadDataSets
      ' Configurations without a stored configuration are skipped.
      If tgt.StoredConfiguration IsNot Nothing Then into.Add(tgt.StoredConfiguration.FilePath)
    Next
    Return into
  End Function

  Public Overridable Function CheckHasLoadConfigurations(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckHasLoadConfigurations
    ValidateLog(errLog)
    ' A section with no configurations places no load on its bus, so an empty list is reported as
    ' an error.
    If myLoadConfigs.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_LOAD_CONFIGS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  Public Overridable Function CheckLoadConfigurations(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckLoadConfigurations
    ValidateLog(errLog)
    ' Delegates verification to each load configuration and adds their entries to the same log.
    Return Common.Entities.UtilFuncs.VerifyEntities(myLoadConfigs, errLog)
  End Function

  Private Sub ClearLoadStatCache()
    _lStatCache = Nothing
  End Sub

  ''' <summary>Sizes every load data list to <see cref="NumTimePeriods"/>, padding with zero.</summary>
  Private Sub ResizeAllDataLists(undos As IUndoPack)
    ' The cache is cleared before the suspension test on purpose. The timing has changed, so the
    ' cached figures are stale even when the resize itself is deferred.
    ClearLoadStatCache()
    If _resizeSuspended Then Return
    ' Example: a 1 day interval with the period changed from 1 hour to 30 minutes gives 24 divided
    ' by 0.5, so every list goes from 24 values to 48, padded with zeros.
    Dim n As Integer = NumTimePeriods()
    For Each ld As LoadDataWithTier In myLoadConfigs
      ' With no pack, the plain setter is used. Otherwise the new list is recorded in the given
      ' pack, so undoing the timing change also restores the old data lengths.
      If undos Is Nothing Then
        ld.LoadDataList = ld.ResizeDataList(n, 0.0)
      Else
        ld.LoadDataList(undos) = ld.ResizeDataList(n, 0.0)
      End If
    Next
  End Sub

  Private Sub me_CausesDataListResize(sender As ILoadContainer, args As UndoPackEventArgs) _
    Handles Me.ChangedInterval, Me.ChangedIntervalUnits, Me.ChangedPeriod, Me.ChangedPeriodUnits
    ' Uses the undo pack carried by the Changed event, so the resize becomes part of the same undo
    ' step as the interval or period change that caused it.
    ResizeAllDataLists(args.UndoPack)
  End Sub

#End Region

#Region "Voltage"

  Public Property Voltage As Complex Implements IVoltageNode.Voltage
    Get
      Return _voltage
    End Get
    Set(value As Complex)
      Voltage(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Voltage(undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
    Set(value As Complex)
      ' The value is stored only through the lambda, and SetVoltage is given the four voltage
      ' event fields plus RaisePropertyChanged. Because of this, RealVoltage and ReactiveVoltage
      ' raise the same events as a full Voltage change.
      SetVoltage(Of LoadSection)(UndoManager, Me, value, ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent,
                                 ChangeVoltageCanceledEvent, Sub(s As String) RaisePropertyChanged(s), undos,
                                 Sub(v As Complex) _voltage = v, True)
    End Set
  End Property

  Public Property RealVoltage As Double Implements IVoltageNode.RealVoltage
    Get
      Return _voltage.Real
    End Get
    Set(value As Double)
      RealVoltage(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property RealVoltage(undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
    Set(value As Double)
      ' Keeps the reactive part. Example: a voltage of (480, 10) with RealVoltage set to 400
      ' becomes (400, 10), set through Voltage(undos).
      Voltage(undos) = New Complex(value, _voltage.Imaginary)
    End Set
  End Property

  Public Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
    Get
      Return _voltage.Imaginary
    End Get
    Set(value As Double)
      ReactiveVoltage(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property ReactiveVoltage(undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
    Set(value As Double)
      Voltage(undos) = New Complex(_voltage.Real, value)
    End Set
  End Property

#End Region

#Region "Ownership and installation"

  Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      ' Searches the bus design options on every read, through ComplexOption.
      Return ComplexOption IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      ' Looks for this section among the LoadSections lists of bus design options. The result is
      ' Nothing when none of them holds it.
      Return FindBusEntityComplexOption(Of ILoadSection)(Me, Function(bdo As BusDesignOption) bdo.LoadSections)
    End Get
  End Property

  Public Overrides Sub Install(into As Bus, Optional undos As IUndoPack = Nothing)
    ' The selector tells the shared installer which list on the bus receives the section.
    InstallBusEntity(Of ILoadSection)(Me, into, Function(b As Bus) b.LoadSections, undos)
  End Sub

  Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
    InstallBusEntity(Me, into, "Load Section", undos)
  End Sub

  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Load Section", undos)
  End Sub

  ''' <summary>Owned when held by a bus design option, or listed in its bus's load sections.</summary>
  Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Either of two holders counts as ownership: a bus design option, or the bus's LoadSections
    ' keyed by this section's GUID. Being assigned to a bus without being listed in it does not
    ' count.
    If IsInComplexOption Then Return errLog
    If Bus IsNot Nothing AndAlso Bus.LoadSections.ContainsKey(GUID) Then Return errLog
    LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  Public Overridable Function CheckHasBus(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Checks the bus field itself, not membership in any list. That is what separates this check
    ' from CheckIsOwned.
    If myBus Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_BUS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  ''' <summary>Mixed voltage is only an error when a power flow will be computed.</summary>
  Public Overridable Function CheckVoltage(Optional errLog As Log = Nothing) As Log
    Return ValidateLog(errLog)
  End Function

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The base checks run first, then every check below runs even if an earlier one reported an
    ' error, so one pass collects all problems into the same log.
    errLog = MyBase.VerifyUsability(errLog)
    CheckVoltage(errLog)
    CheckHasBus(errLog)
    CheckPriority(errLog)
    CheckStartDay(errLog)
    CheckInterval(errLog)
    CheckIntervalUnits(errLog)
    CheckPeriod(errLog)
    CheckPeriodUnits(errLog)
    CheckHasLoadConfigurations(errLog)
    CheckLoadConfigurations(errLog)
    Return errLog
  End Function

  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)
    LoadLoadSectionPropertyEntries(Me, pe)
  End Sub

#End Region

#Region "Bubble up load configuration events"

  Private Sub myLoadConfigs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddingItem
    ' Runs before the subscriber test on the line below, so duplicate names are rejected even when
    ' nobody listens. Adding a second configuration named "Load Configuration 1" is cancelled with
    ' an error that gives the reason.
    If Not Common.Identified.UtilFuncs.CheckIDUniqueness(Of LoadDataWithTier)(args.Item.StringID, myLoadConfigs) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ &
                            args.Item.StringID & """ already exists in " & GetTypeAndIDString() & ".", LogCategories.Error)
    End If
    If myLoadConfigs.Count >= MaxDataSets Then
      args.CancelWithReason(FirstCharUpper(GetTypeAndIDString()) & " already has the maximum allowable number of data sets (" & MaxDataSets.ToString() & ").", LogCategories.Error)
    End If
    ' Without subscribers there is nothing to bubble up, and the context and argument copy are
    ' skipped.
    If AddingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of LoadSection, LoadDataWithTier)(Me, args)
    ' Outside handlers get a copy of the arguments, sent with this section as sender, and the
    ' copy's Cancel is written back to args. A veto from any subscriber cancels the add on the
    ' list.
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) = ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AddingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterAddingItem
    If AfterAddingLoadDataSetEvent Is Nothing Then Return
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) = ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterAddingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddedItem
    ' Each added configuration now reports renames to this section, so name uniqueness is also
    ' checked when it is renamed. RemovedItem detaches the handler again.
    AddHandler args.Item.ChangingStringID, AddressOf loadConfig_ChangingStringID
    ClearLoadStatCache()
    RaisePropertyChanged("LoadDataSets")
    ' Builds the undo for the insert. When this returns Nothing, the Added event is not raised.
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of LoadDataWithTier)(myLoadConfigs, AddedLoadDataSetEvent, args, Me, "")
    If um Is Nothing Then Return
    RaiseEvent AddedLoadDataSet(Me, ModifiedListWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddItemCanceled
    If AddLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent AddLoadDataSetCanceled(Me, ModifyListCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  Private Sub myLoadConfigs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemovingItem
    If RemovingLoadDataSetEvent Is Nothing Then Return
    ' The removal context is attached to args before the copy, so subscribers see it on their
    ' copy.
    args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of LoadSection, LoadDataWithTier)(Me, args)
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) = ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent RemovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterRemovingItem
    If AfterRemovingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of LoadSection, LoadDataWithTier)(Me, args)
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) = ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterRemovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemovedItem
    ' Pairs with the AddHandler in AddedItem. A removed configuration no longer reports renames to
    ' this section, and this section no longer keeps it alive through the handler.
    RemoveHandler args.Item.ChangingStringID, AddressOf loadConfig_ChangingStringID
    ClearLoadStatCache()
    RaisePropertyChanged("LoadDataSets")
    ' The checked remove helper builds the undo for the removal. When it returns Nothing,
    ' RemovedLoadDataSet is not raised.
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of LoadDataWithTier)(myLoadConfigs, RemovedLoadDataSetEvent, args, Me, "")
    If um Is Nothing Then Return
    RaiseEvent RemovedLoadDataSet(Me, ModifiedListWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemoveItemCanceled
    If RemoveLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent RemoveLoadDataSetCanceled(Me, ModifyListCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  Private Sub myLoadConfigs_MovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MovingItem
    If MovingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of LoadDataWithTier)(Me, args)
    Dim em As MovingListItemEventArgs(Of LoadDataWithTier) = MovingListItemEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent MovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterMovingItem
    If AfterMovingLoadDataSetEvent Is Nothing Then Return
    Dim em As MovingListItemEventArgs(Of LoadDataWithTier) = MovingListItemEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterMovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_MovedItem(sender As Object, args As MovedListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MovedItem
    ' Raised before the subscriber test, so bindings to LoadDataSets refresh after a move even
    ' when no one handles MovedLoadDataSet.
    RaisePropertyChanged("LoadDataSets")
    If MovedLoadDataSetEvent Is Nothing Then Return
    ' The undo for a move is the complementary move, built from the old and new positions carried
    ' in args.
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of LoadDataWithTier)(Me, myLoadConfigs, args)
    RaiseEvent MovedLoadDataSet(Me, MovedListItemWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MoveItemCanceled
    If MoveLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent MoveLoadDataSetCanceled(Me, MoveListItemCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  ''' <summary>New configurations get a unique temporary name and data sized to this section.</summary>
  Private Sub myLoadConfigs_CreateNewItem(forList As Object, ByRef item As LoadDataWithTier) Handles myLoadConfigs.CreateNewItem
    ' The temporary name counts up from 1 and is unique within this section's list. Zero is the
    ' fill value the new configuration's data starts with.
    item = New LoadDataWithTier(Common.Identified.UtilFuncs.GenerateTempName(Of LoadDataWithTier)("Load Configuration", 1, myLoadConfigs, False, False), Me, 0.0)
  End Sub

  Private Sub loadConfig_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    ' Runs the shared rename check with this section's list as its scope and "Load Configuration"
    ' as the label.
    UtilFuncs.entity_ChangingStringID(Of Guid, LoadDataWithTier)(who, Me, myLoadConfigs, "Load Configuration", args)
  End Sub

#End Region

#Region "Equality"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As LoadSection = TryCast(obj, LoadSection)
    ' Uses the = operator, which compares without GUIDs, so two copies with different IDs but the
    ' same content are Equal.
    Return other IsNot Nothing AndAlso Me = other
  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim ls = TryCast(other, LoadSection)
    If ls Is Nothing OrElse Not MyBase.Equals(other, idMap) Then Return False
    ' Configurations are matched through idMap, so a GUID in one model can match its counterpart
    ' in another. The True argument is passed through to the helper.
    If Not Common.Entities.UtilFuncs.ItemListEquality(Of LoadDataWithTier, LoadDataWithTier)(ls.myLoadConfigs, myLoadConfigs, idMap, True) Then Return False
    Return SameSettings(ls, Me)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim ls = TryCast(other, LoadSection)
    If ls Is Nothing OrElse Not MyBase.NonGUIDEquals(other) Then Return False
    ' Compares configurations with NonGUIDComparer, so only their content decides and their GUIDs
    ' are ignored.
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of LoadDataWithTier, LoadDataWithTier)(ls.myLoadConfigs, myLoadConfigs,
                            IUniquelyIdentified.NonGUIDComparer(Of LoadDataWithTier).INSTANCE) Then Return False
    Return SameSettings(ls, Me)
  End Function

  Public Shared Operator =(o1 As LoadSection, o2 As LoadSection) As Boolean
    If o1 Is o2 Then Return True
    If o1 Is Nothing OrElse o2 Is Nothing Then Return False
    ' The casts call the base type's operator. Comparing as LoadSection would call this operator
    ' again and never end.
    If Not CType(o1, SiteNodeEntity) = CType(o2, SiteNodeEntity) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of LoadDataWithTier, LoadDataWithTier)(o1.myLoadConfigs, o2.myLoadConfigs,
                            IUniquelyIdentified.NonGUIDComparer(Of LoadDataWithTier).INSTANCE) Then Return False
    Return SameSettings(o1, o2)
  End Operator

  Public Shared Operator <>(o1 As LoadSection, o2 As LoadSection) As Boolean
    Return Not o1 = o2
  End Operator

  Private Shared Function SameSettings(a As LoadSection, b As LoadSection) As Boolean
    ' Compares all seven stored settings, voltage included. The resize flag and the statistics
    ' cache are left out because they are not part of the section's content.
    Return a._priority = b._priority AndAlso a._startDay = b._startDay AndAlso
           a._interval = b._interval AndAlso a._intervalUnits = b._intervalUnits AndAlso
           a._period = b._period AndAlso a._periodUnits = b._periodUnits AndAlso a._voltage = b._voltage
  End Function

#End Region

#Region "Serialization"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    into.AddInt32(PRIORITY_TAG, _priority)
    ' Enums are written as single bytes, so any value added to these enums must fit in 0 to 255,
    ' or CByte throws an OverflowException.
    into.AddByte(START_DAY_TAG, CByte(_startDay))
    into.AddInt32(INTERVAL_TAG, _interval)
    into.AddByte(INT_UNITS_TAG, CByte(_intervalUnits))
    into.AddInt32(PERIOD_TAG, _period)
    into.AddByte(PER_UNITS_TAG, CByte(_periodUnits))
    into.AddComplex(VOLTAGE_TAG, _voltage)
    Common.Entities.UtilFuncs.SerializeEntities(Of LoadDataWithTier)(into, myLoadConfigs, typeTag, errLog)
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Fields are assigned directly, with no events or undo. Each missing tag falls back to the
    ' same default as the field initialisers.
    _priority = from.ExtractInt32(PRIORITY_TAG, 0, errLog, StringID, "")
    _startDay = CType(from.ExtractByte(START_DAY_TAG, CByte(DayTypeEnum.Monday), errLog, StringID, ""), DayTypeEnum)
    _interval = from.ExtractInt32(INTERVAL_TAG, 1, errLog, StringID, "")
    _intervalUnits = CType(from.ExtractByte(INT_UNITS_TAG, CByte(TimeAccumulation.Units.Years), errLog, StringID, ""), TimeAccumulation.Units)
    _period = from.ExtractInt32(PERIOD_TAG, 1, errLog, StringID, "")
    _periodUnits = CType(from.ExtractByte(PER_UNITS_TAG, CByte(TimeAccumulation.Units.Hours), errLog, StringID, ""), TimeAccumulation.Units)
    _voltage = ExtractComplex(from, VOLTAGE_TAG, Complex.Zero, errLog, StringID, VoltageString(Complex.Zero, "No", "No", Nothing))
    ' Configurations are read into myLoadConfigs with this section as their owner and 0.0 as the
    ' fill value.
    Common.Entities.UtilFuncs.DeserializeEntities(Of LoadDataWithTier)(typeTag, from, errLog, myLoadConfigs, False, Me, 0.0)
    ' The loaded configurations replace whatever the cache described.
    ClearLoadStatCache()
    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' Configurations resolve their own references after all entities have been read.
    ' VerifyAllReferencesResolved below reports any that remain unresolved.
    Common.Entities.UtilFuncs.ResolveAllReferences(myLoadConfigs)
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myLoadConfigs, errLog)
    Return errLog
  End Function

#End Region

#Region "Logging"

  Shared Sub New()
    ' VB runs shared field initialisers before this body, so the allowed-unit lists exist here.
    ' Joining them uses the enum names, for example "Years, Months, Weeks, Days, Hours".
    Dim intUnits As String = String.Join(", ", ALLOWED_INTERVAL_UNITS)
    Dim perUnits As String = String.Join(", ", ALLOWED_PERIOD_UNITS)
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error,
      "{0} is not part of a bus or a bus design option.",
      "This can happen when a load section is created but not explicitly added to a bus or bus design option.",
      New String() {"The type and name of this load section."})
    LOGENTMGR.Prototype(ERRS.NONPOSITIVE_INTERVAL) = MakePrototype(LogCategories.Error,
      "{0} cannot have a zero or negative data interval.",
      "The data interval is the span of time the load data covers; it must be strictly positive.",
      New String() {"The type and name of this load section."})
    LOGENTMGR.Prototype(ERRS.NONPOSITIVE_PERIOD) = MakePrototype(LogCategories.Error,
      "{0} cannot have a zero or negative data period.",
      "The data period is the time between two load samples; it must be strictly positive.",
      New String() {"The type and name of this load section."})
    LOGENTMGR.Prototype(ERRS.BAD_INTERVAL_UNITS) = MakePrototype(LogCategories.Error,
      "{0} has invalid interval units assigned ({1}).",
      "The data interval time units must be chosen from the list of allowable units.  They are: " & intUnits & ".",
      New String() {"The type and name of this load section.", "The invalid units that are currently assigned."})
    LOGENTMGR.Prototype(ERRS.BAD_PERIOD_UNITS) = MakePrototype(LogCategories.Error,
      "{0} has invalid period units assigned ({1}).",
      "The data period time units must be chosen from the list of allowable units.  They are: " & perUnits & ".",
      New String() {"The type and name of this load section.", "The invalid units that are currently assigned."})
    LOGENTMGR.Prototype(ERRS.NO_LOAD_CONFIGS) = MakePrototype(LogCategories.Error,
      "{0} has no load tiers defined.",
      "A load section needs at least one tiered load configuration to place any load on its bus.",
      New String() {"The type and name of this load section."})
    LOGENTMGR.Prototype(ERRS.NO_BUS) = MakePrototype(LogCategories.Error,
      "Bus entity {0} is not connected/assigned to any bus.",
      "All bus entities must be connected to 1 and only 1 bus.",
      New String() {"The type and name of this load section."})
    LOGENTMGR.Prototype(ERRS.MAX_DATA_SETS) = MakePrototype(LogCategories.Error,
      "{0} already has the maximum allowable number of data sets.",
      "No more load configurations can be added to this load section.",
      New String() {"The type and name of this load section."})
    ' Asserts that this manager's entries are tied to the LoadSection type.
    LOGENTMGR.AssertEntityType(GetType(LoadSection))
  End Sub

  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    ' The base prototypes come first, then this type's, so the caller sees the full set for a load
    ' section.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shadows because shared methods cannot be overridden. The base registration is called by name
  ''' so one call registers both levels.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    BusNodeEntity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

End Class
