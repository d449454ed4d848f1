Imports Common
Imports DRANONO
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Time
Imports Common.Serialization
Imports Common.Tuples

Public Class SiteDataResource
    Inherits LoadDataWithTier
    Implements ILoadContainer

#Region " EVENTS "

    Private Event AddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddingLoadDataSet
    Private Event AfterAddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterAddingLoadDataSet
    Private Event AddedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddedLoadDataSet
    Private Event AddLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AddLoadDataSetCanceled
    Private Event RemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovingLoadDataSet
    Private Event AfterRemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterRemovingLoadDataSet
    Private Event RemovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemovedLoadDataSet
    Private Event RemoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.RemoveLoadDataSetCanceled
    Private Event MovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovingLoadDataSet
    Private Event AfterMovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterMovingLoadDataSet
    Private Event MovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovedLoadDataSet
    Private Event MoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MoveLoadDataSetCanceled

    'Cancellable event that is raised when the time interval of the load is about to be changed.
    Public Event ChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingInterval
    'Event raised after the Interval property has finished changing if it was not canceled. At the time of raise,
    'the interval has already been updated in the model.
    Public Event AfterChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingInterval
    'Event raised after the Interval property has been set and change was not canceled.
    Public Event ChangedInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedInterval
    'Event raised when 'ChangingInterval' was canceled
    Public Event ChangeIntervalCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangeIntervalCanceled
    'Cancellable event that is raised when the time interval units of the load is about to be changed.
    Public Event ChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingIntervalUnits
    'Event raised after the IntervalUnits property has finished changing if it was not canceled. At the time of raise,
    'the interval units has already been updated in the model.
    Public Event AfterChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingIntervalUnits
    'Event raised after the IntervalUnits property has been set and change was not canceled.
    Public Event ChangedIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedIntervalUnits
    'Event raised when 'ChangingIntervalUnits' was canceled
    Public Event ChangeIntervalUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangeIntervalUnitsCanceled
    'Cancellable event that is raised when the time period of the load is about to be changed.
    Public Event ChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingPeriod
    'Event raised after the Period property has finished changing if it was not canceled. At the time of raise,
    'the period has already been updated in the model.
    Public Event AfterChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingPeriod
    'Event raised after the Period property has been set and change was not canceled.
    Public Event ChangedPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedPeriod
    'Event raised when 'ChangingPeriod' was canceled
    Public Event ChangePeriodCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangePeriodCanceled
    'Cancellable event that is raised when the time period units of the load is about to be changed.
    Public Event ChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingPeriodUnits
    'Event raised after the PeriodUnits property has finished changing if it was not canceled. At the time of raise,
    'the period units has already been updated in the model.
    Public Event AfterChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingPeriodUnits
    'Event raised after the PeriodUnits property has been set and change was not canceled.
    Public Event ChangedPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedPeriodUnits
    'Event raised when 'ChangingPeriodUnits' was canceled
    Public Event ChangePeriodUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangePeriodUnitsCanceled

    'Cancellable event that is raised when the start day is about to be changed.
    Public Event ChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangingStartDay
    'Event raised after the StartDay property has finished changing if it was not canceled. At the time of raise,
    'the start day has already been updated in the model.
    Public Event AfterChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.AfterChangingStartDay
    'Event raised after the StartDay property has been set and change was not canceled.
    Public Event ChangedStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangedStartDay
    'Event raised when 'ChangingStartDay' was canceled
    Public Event ChangeStartDayCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangeStartDayCanceled

#End Region 'Events

#Region " LOGGING "

    Private Enum ERRS
        NEGATIVE_INTERVAL
        NEGATIVE_PERIOD
        INVALID_INTERVAL_UNITS
        INVALID_PERIOD_UNITS
        INTERVAL_LT_PERIOD
    End Enum

    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SiteDataResource), False)
    ''' <summary>
    ''' Each tag constant doubles as the property name looked up here, so renaming a property
    ''' without its tag makes GetProperty return Nothing for that change pipeline and breaks the
    ''' serialized field name.
    ''' </summary>
    Private Shared ReadOnly STARTDAY_PROP As System.Reflection.PropertyInfo = GetType(SiteDataResource).GetProperty(START_DAY_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly INTERVAL_PROP As System.Reflection.PropertyInfo = GetType(SiteDataResource).GetProperty(INTERVAL_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly INTERVAL_UNITS_PROP As System.Reflection.PropertyInfo = GetType(SiteDataResource).GetProperty(INT_UNITS_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly PERIOD_PROP As System.Reflection.PropertyInfo = GetType(SiteDataResource).GetProperty(PERIOD_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly PERIOD_UNITS_PROP As System.Reflection.PropertyInfo = GetType(SiteDataResource).GetProperty(PER_UNITS_TAG, System.Type.EmptyTypes)

    ''' <summary>
    ''' The listed order is the order shown in the units error text built in the shared
    ''' constructor.
    ''' </summary>
    Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As IReadOnlyList(Of TimeAccumulation.Units) =
        New List(Of TimeAccumulation.Units)(2) From {TimeAccumulation.Units.Minutes,
                                                     TimeAccumulation.Units.Hours,
                                                     TimeAccumulation.Units.Days,
                                                     TimeAccumulation.Units.Months,
                                                     TimeAccumulation.Units.Years}
    Public Shared ReadOnly ALLOWED_PERIOD_UNITS As IReadOnlyList(Of TimeAccumulation.Units) =
        New List(Of TimeAccumulation.Units)(2) From {TimeAccumulation.Units.Seconds,
                                                     TimeAccumulation.Units.Minutes,
                                                     TimeAccumulation.Units.Hours,
                                                     TimeAccumulation.Units.Days,
                                                     TimeAccumulation.Units.Months}

    ''' <summary>
    ''' Tag to be used in Serialization that represents the '_interval' field.
    ''' </summary>
    Private Const INTERVAL_TAG As String = "Interval"
    ''' <summary>
    ''' Tag to be used in Serialization that represents the '_intervalUnits' field.
    ''' </summary>
    Private Const INT_UNITS_TAG As String = "IntervalUnits"
    ''' <summary>
    ''' Tag to be used in Serialization that represents the '_period' field.
    ''' </summary>
    Private Const PERIOD_TAG As String = "Period"
    ''' <summary>
    ''' Tag to be used in Serialization that represents the '_periodUnits' field.
    ''' </summary>
    Private Const PER_UNITS_TAG As String = "PeriodUnits"
    ''' <summary>
    ''' Tag to be used in Serialization that represents the '_startDay' field.
    ''' </summary>
    Private Const START_DAY_TAG As String = "StartDay"

    ''' <summary>
    ''' The accumulations of time which each piece of the load occur over.
    ''' </summary>
    Private _interval As Integer = 1
    ''' <summary>
    ''' The accumulations of time which each piece of the load occur over.
    ''' </summary>
    Private _intervalUnits As TimeAccumulation.Units = TimeAccumulation.Units.Years
    ''' <summary>
    ''' The accumulations of time which the load occur over.
    ''' </summary>
    Private _period As Integer = 15
    ''' <summary>
    ''' The accumulations of time which the load occur over.
    ''' </summary>
    Private _periodUnits As TimeAccumulation.Units = TimeAccumulation.Units.Minutes

    ''' <summary> Flag indicating the data resizing is suspended. </summary>
    Private _resizeSuspended As Boolean = False

    ''' <summary>
    ''' The day of the week on which the time interval of data starts.
    ''' </summary>
    Private _startDay As DayTypeEnum = DayTypeEnum.Monday

    ''' <summary>
    ''' VB runs the shared field initializers before this body, so both allowed-unit lists are
    ''' filled before they are read here. Each list needs at least one entry, because index 0
    ''' seeds the joined text.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NEGATIVE_INTERVAL) = MakePrototype(LogCategories.Error,
                                                                    "{0} cannot have a zero or negative data interval.",
                                                                    "The data interval must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
                                                                    {"The type and name of this data resource."})
        LOGENTMGR.Prototype(ERRS.NEGATIVE_PERIOD) = MakePrototype(LogCategories.Error,
                                                                  "{0} cannot have a zero or negative data period.",
                                                                  "The data period must be a value greater than 0.  It represents a span of time which cannot be negative and would represent no time of data if zero.  The value must be strictly positive.",
                                                                  {"The type and name of this data resource."})

        Dim intervalUnitsText As String = ALLOWED_INTERVAL_UNITS(0).ToString
        Dim periodUnitsText As String
        ' Builds "Minutes, Hours, Days, Months, Years" for the help text of the interval-units
        ' error.
        For i As Integer = 1 To ALLOWED_INTERVAL_UNITS.Count - 1
            intervalUnitsText = intervalUnitsText & ", " & ALLOWED_INTERVAL_UNITS(i).ToString
        Next
        LOGENTMGR.Prototype(ERRS.INVALID_INTERVAL_UNITS) = MakePrototype(LogCategories.Error,
                                                                         "{0} has invalid interval units assigned {1}.",
                                                                         "The data interval time units must be chosen from the list of allowable units.  They are: " & intervalUnitsText & ".",
                                                                         {"The type and name of this data resource.", "The invalid units."})

        periodUnitsText = ALLOWED_PERIOD_UNITS(0).ToString
        For i As Integer = 1 To ALLOWED_PERIOD_UNITS.Count - 1
            periodUnitsText = periodUnitsText & ", " & ALLOWED_PERIOD_UNITS(i).ToString
        Next
        LOGENTMGR.Prototype(ERRS.INVALID_PERIOD_UNITS) = MakePrototype(LogCategories.Error,
                                                                       "{0} has invalid period units assigned {1}.",
                                                                       "The data period time units must be chosen from the list of allowable units.  They are: " & periodUnitsText & ".",
                                                                       {"The type and name of this data resource.", "The invalid units."})
        LOGENTMGR.Prototype(ERRS.INTERVAL_LT_PERIOD) = MakePrototype(LogCategories.Error,
                                                                     "{0} cannot have a total interval of data that is smaller than the period.",
                                                                     "The data interval is the total time over which data is input and must be greater than the period which is the time in between data points in the series.",
                                                                     {"The type and name of this data resource."})

        ' Runs last, once every prototype in ERRS has been assigned.
        LOGENTMGR.AssertEntityType(GetType(SiteDataResource))
    End Sub

#Region " INTERVAL "

    Public Overloads Property Interval As Integer Implements ILoadContainer.Interval
        Get
            Return _interval
        End Get
        Set(ByVal value As Integer)
            ' A bare property set gets its own undo pack. Use Interval(undos) with a shared pack
            ' to group several changes into one undo step.
            Interval(New UndoPack()) = value
        End Set
    End Property
    Public WriteOnly Overloads Property Interval(undos As IUndoPack) As Integer Implements ILoadContainer.Interval
        Set(value As Integer)
            ' The positive-value rule is enforced by me_ChangingInterval, which cancels the change
            ' through the ChangingInterval event. A ChangedInterval that is not canceled triggers
            ' a data resize through me_CausesDataListResize.
            UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, StringID, INTERVAL_TAG,
                                                                                  _interval, value,
                                                                                  ChangingIntervalEvent, AfterChangingIntervalEvent,
                                                                                  ChangedIntervalEvent, ChangeIntervalCanceledEvent,
                                                                                  Sub(s As String) MyBase.RaisePropertyChanged(s), INTERVAL_PROP,
                                                                                  "interval change",
                                                                                  Common.Entities.UtilFuncs.BuildChangeDescription(INTERVAL_TAG, Me, _interval, value),
                                                                                  undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Verifies that the current interval is a valid value and logs an error message if it is not.
    ''' </summary>
    ''' <param name="errLog"> (Optional) The log to which to write messages. </param>
    ''' <returns> A log indicating the error if the value is not valid. </returns>
    Public Overridable Function CheckInterval(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckInterval
        Return TestInterval(_interval, errLog)
    End Function
    ''' <summary>
    ''' Adds no entries. The container holds only itself, so there are no separate
    ''' configurations to verify.
    ''' </summary>
    Public Overridable Function CheckHasLoadConfigurations(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckHasLoadConfigurations
        ValidateLog(errLog)

        Return errLog
    End Function
    Public Overridable Function CheckLoadConfigurations(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckLoadConfigurations
        ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Verifies that the input 'potential' value for a link Interval is a valid value
    ''' and logs error message if it is not.  In contrast to the CheckInterval method
    ''' which tests the current data member Interval, this
    ''' method takes an argument value and tests if that value can be assigned to the
    ''' member without error.
    ''' </summary>
    ''' <param name="potential"> The potential value to check. </param>
    ''' <param name="errLog"> (Optional) The log to which to write messages. </param>
    ''' <returns> A log indicating the error if the potential value is not valid. </returns>
    Public Overridable Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestInterval
        ValidateLog(errLog)

        ' Zero is rejected along with negatives, since a zero span would hold no data.
        If potential <= 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_INTERVAL, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        End If

        Return errLog
    End Function

#End Region 'Interval

#Region " INTERVAL UNITS "

    Public Overloads Property IntervalUnits As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
        Get
            Return _intervalUnits
        End Get
        Set(ByVal value As TimeAccumulation.Units)
            IntervalUnits(New UndoPack()) = value
        End Set
    End Property
    Public WriteOnly Overloads Property IntervalUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.IntervalUnits
        Set(value As TimeAccumulation.Units)
            ' Units are not vetted when set. Only CheckIntervalUnits, run from VerifyUsability,
            ' flags units outside ALLOWED_INTERVAL_UNITS.
            UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, StringID, INT_UNITS_TAG,
                                                                                  _intervalUnits, value,
                                                                                  ChangingIntervalUnitsEvent, AfterChangingIntervalUnitsEvent,
                                                                                  ChangedIntervalUnitsEvent, ChangeIntervalUnitsCanceledEvent,
                                                                                  Sub(s As String) MyBase.RaisePropertyChanged(s), INTERVAL_UNITS_PROP,
                                                                                  "interval units change",
                                                                                  Common.Entities.UtilFuncs.BuildChangeDescription("Interval Units", Me, _intervalUnits, value),
                                                                                  undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckIntervalUnits
        ValidateLog(errLog)

        If Not ALLOWED_INTERVAL_UNITS.Contains(_intervalUnits) Then
            LOGENTMGR.AddEntryIf(ERRS.INVALID_INTERVAL_UNITS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), _intervalUnits.ToString)
        End If

        Return errLog
    End Function

    Public ReadOnly Property IntervalInUnits(units As TimeAccumulation.Units) As Double Implements ILoadContainer.IntervalInUnits
        Get
            ' Converts the stored count from its own units, e.g. _interval 2 with units Hours,
            ' asked in Minutes.
            Return TimeAccumulation.Convert(_intervalUnits, units, _interval)
        End Get
    End Property

    Public ReadOnly Property IntervalAccumulation As TimeAccumulation Implements ILoadContainer.IntervalAccumulation
        Get
            Return (New TimeAccumulation(_interval, _intervalUnits))
        End Get
    End Property

    Public Overridable Function CheckIntervalGreaterThanPeriod(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        ' Both sides are brought to seconds so that different units compare fairly. An
        ' interval exactly equal to the period passes, and only a strictly smaller interval
        ' logs INTERVAL_LT_PERIOD.
        Dim intervalSecs As Double = IntervalInUnits(TimeAccumulation.Units.Seconds)
        Dim periodSecs As Double = PeriodInUnits(TimeAccumulation.Units.Seconds)

        If intervalSecs < periodSecs Then LOGENTMGR.AddEntryIf(ERRS.INTERVAL_LT_PERIOD, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

        Return errLog

    End Function

#End Region 'Interval Units

#Region " MAX DATASETS "

    ''' <summary>Gets the maximum number of data sets in this container.</summary>
    ''' <value>The maximum DataSets.</value>
    Public ReadOnly Property MaxDataSets As Integer Implements ILoadContainer.MaxDataSets
        Get
            ' Fixed at 1 because LoadDataSets only ever holds this object.
            ' me_AddingLoadDataSet relies on this to cancel every add.
            Return 1
        End Get
    End Property

#End Region 'Max Datasets

#Region " TIER PRIORITY "

    ''' <summary> Gets the highest load tier priority in this container. </summary>
    Public ReadOnly Property MaxLoadTierPriority As Integer Implements ILoadContainer.MaxLoadTierPriority
        Get
            ' With a single data set (itself), the highest and lowest tier priorities are both
            ' its own tier's priority.
            Return Me.LoadTier.Priority
        End Get
    End Property

    ''' <summary> Gets the lowest non-zero load tier priority in this container. </summary>
    Public ReadOnly Property MinNonZeroTierPriority As Integer Implements ILoadContainer.MinNonZeroTierPriority
        Get
            Return Me.LoadTier.Priority
        End Get
    End Property

#End Region 'Tier Priority

#Region " PERIOD "

    Public Overloads Property Period As Integer Implements ILoadContainer.Period
        Get
            Return _period
        End Get
        Set(ByVal value As Integer)
            Period(New UndoPack()) = value
        End Set
    End Property
    Public WriteOnly Overloads Property Period(undos As IUndoPack) As Integer Implements ILoadContainer.Period
        Set(value As Integer)
            ' Like Interval(undos), this passes every value to the undo manager; me_ChangingPeriod
            ' cancels values of zero or less.
            UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, Integer)(Me, StringID, PERIOD_TAG,
                                                                                  _period, value,
                                                                                  ChangingPeriodEvent, AfterChangingPeriodEvent,
                                                                                  ChangedPeriodEvent, ChangePeriodCanceledEvent,
                                                                                  Sub(s As String) MyBase.RaisePropertyChanged(s), PERIOD_PROP,
                                                                                  "period change",
                                                                                  Common.Entities.UtilFuncs.BuildChangeDescription(PERIOD_TAG, Me, _period, value),
                                                                                  undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Verifies that the Link Period is a valid value and logs an error message if it is not.
    ''' </summary>
    ''' <returns>A log indicating the error if the value is not valid.</returns>
    Public Overridable Function CheckPeriod(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriod
        Return TestPeriod(_period, errLog)
    End Function

    ''' <summary>
    ''' Verifies that the input 'potential' value for the link Period is a valid value
    ''' and logs error message if it is not.  In contrast to the CheckPeriod method
    ''' which tests the current data member Period, this
    ''' method takes an argument value and tests if that value can be assigned to the
    ''' member without error.
    ''' </summary>
    ''' <returns>A log indicating the error if the potential value is not valid.</returns>
    Public Overridable Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestPeriod

        ValidateLog(errLog)

        ' Zero is rejected too, because NumTimePeriods divides by the converted period.
        If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_PERIOD, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))

        Return errLog

    End Function

#End Region 'Period

#Region " PERIOD UNITS "

    Public Overloads Property PeriodUnits As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
        Get
            Return _periodUnits
        End Get
        Set(ByVal value As TimeAccumulation.Units)
            PeriodUnits(New UndoPack()) = value
        End Set
    End Property
    Public WriteOnly Overloads Property PeriodUnits(undos As IUndoPack) As TimeAccumulation.Units Implements ILoadContainer.PeriodUnits
        Set(value As TimeAccumulation.Units)
            UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, TimeAccumulation.Units)(Me, StringID, PER_UNITS_TAG,
                                                                                  _periodUnits, value,
                                                                                  ChangingPeriodUnitsEvent, AfterChangingPeriodUnitsEvent,
                                                                                  ChangedPeriodUnitsEvent, ChangePeriodUnitsCanceledEvent,
                                                                                  Sub(s As String) MyBase.RaisePropertyChanged(s), PERIOD_UNITS_PROP,
                                                                                  "period units change",
                                                                                  Common.Entities.UtilFuncs.BuildChangeDescription("Period Units", Me, _periodUnits, value),
                                                                                  undos, Nothing, True)
        End Set
    End Property

    Public Overridable Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckPeriodUnits
        ValidateLog(errLog)

        If Not ALLOWED_PERIOD_UNITS.Contains(_periodUnits) Then
            LOGENTMGR.AddEntryIf(ERRS.INVALID_PERIOD_UNITS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), _periodUnits.ToString)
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

#End Region 'Period Units

#Region " NUM TIME PERIODS "

    ''' <summary>
    ''' Determines the number of time periods included in the interval time.
    ''' </summary>
    ''' <remarks>Interval divided by period.</remarks>
    Public ReadOnly Property NumTimePeriods(Optional ByVal inUnits As TimeAccumulation.Units = TimeAccumulation.Units.Hours) As Integer _
                                                                                                            Implements ILoadContainer.NumTimePeriods
        Get
            ' Both values are converted into the same units before dividing, so the choice of
            ' inUnits does not change the ratio beyond conversion rounding.
            Dim interval As Double = TimeAccumulation.Convert(_intervalUnits, inUnits, _interval)
            Dim period As Double = TimeAccumulation.Convert(_periodUnits, inUnits, _period)

            ' CInt rounds to the nearest integer, with halves going to the even value. If the
            ' interval converts to 24 and the period to 0.25, the result is 96. A ratio of 2.5
            ' gives 2.
            Return CInt(interval / period)
        End Get
    End Property

#End Region 'Num Time Periods

#Region " START DAY "

    ''' <summary> Gets or sets the day in which the data begins. </summary>
    ''' <value> The start day. </value>
    Public Overloads Property StartDay As DayTypeEnum Implements ILoadContainer.StartDay
        Get
            Return _startDay
        End Get
        Set(ByVal value As DayTypeEnum)
            StartDay(New UndoPack()) = value
        End Set
    End Property
    Public WriteOnly Overloads Property StartDay(undos As IUndoPack) As DayTypeEnum Implements ILoadContainer.StartDay
        Set(value As DayTypeEnum)
            ' Only StartDay skips an unchanged value here, so setting the same day raises no
            ' events and records no undo entry.
            If value <> _startDay Then
                UndoManager.ExecuteUndoablePropertyChange(Of ILoadContainer, DayTypeEnum)(Me, StringID, START_DAY_TAG,
                                                                                          _startDay, value,
                                                                                          ChangingStartDayEvent, AfterChangingStartDayEvent,
                                                                                          ChangedStartDayEvent, ChangeStartDayCanceledEvent,
                                                                                          Sub(s As String) MyBase.RaisePropertyChanged(s), STARTDAY_PROP,
                                                                                          "Start Day",
                                                                                          Common.Entities.UtilFuncs.BuildChangeDescription("start day", Me,
                                                                                                                 GetEnumDisplayValue(StartDay, "Name"),
                                                                                                                 GetEnumDisplayValue(value, "Name")),
                                                                                          undos, Nothing, True)
            End If
        End Set
    End Property

    ''' <summary> Checks if this StartDay value is valid. </summary>
    ''' <param name="errLog"> (Optional) The log to which to write messages. </param>
    ''' <returns> A Log. </returns>
    Public Overridable Function CheckStartDay(Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckStartDay
        Return TestStartDay(_startDay, errLog)
    End Function

    ''' <summary> Tests if a given StartDay value is valid. </summary>
    ''' <param name="potential"> The potential value to check.  </param>
    ''' <param name="errLog">    (Optional) The log to which to write messages. </param>
    ''' <returns> A Log. </returns>
    Public Overridable Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log Implements ILoadContainer.TestStartDay
        ' Any DayTypeEnum value is accepted, so this adds no entries.
        ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary> Gets the start day description. </summary>
    ''' <value> The start day description. </value>
    Public Shared ReadOnly Property StartDayDescription As String
        Get
            Return GetDisplayValue(GetType(LoadSection), START_DAY_TAG)
        End Get
    End Property

#End Region 'Start Day

#Region " LOG ENTRIES "

    ''' <summary> Gets all the potential log entries that can be present in this object's context.
    ''' Used during verification for documentation and other purposes. </summary>
    ''' <param name="into"> [in,out] The list into which to put the entries. </param>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' Base prototypes go first, then this class's own five.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary> Registers all entries to a log nexus </summary>
    ''' <param name="reg"> The registry to which to write messages. </param>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Shadows the base static, so the base registration must be called explicitly or its
        ' entries would be missing from the registry.
        LoadDataWithTier.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'Log Entries

#Region " VALIDATOR "

    ''' <summary> Verifies that the object is useable. </summary>
    ''' <param name="errLog"> (Optional) The log to which to write messages. </param>
    ''' <returns> The log holding any messages written. </returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' The base result is reassigned because the base may create the log when none was
        ' passed.
        errLog = MyBase.VerifyUsability(errLog)

        CheckInterval(errLog)
        CheckIntervalUnits(errLog)
        CheckPeriod(errLog)
        CheckPeriodUnits(errLog)
        CheckStoredProfile(errLog)
        ' Runs after the individual interval and period checks, so a non-positive value is
        ' already reported before the cross comparison.
        CheckIntervalGreaterThanPeriod(errLog)
        CheckHasLoadConfigurations(errLog)

        Return errLog
    End Function

#End Region 'Validator

#End Region 'Logging

#Region " ILoadContainer "

    Public Overridable Sub PopulateDataFromList(csvData As IList(Of IList(Of Double))) Implements ILoadContainer.PopulateDataFromList
        MyBase.PopulateDataFromList(csvData)
    End Sub

    ''' <summary> Gets the containers data set(s). </summary>
    ''' <value> The data sets. </value>
    Public ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) Implements ILoadContainer.LoadDataSets
        Get
            ' Builds a new collection on every call, always holding exactly this object.
            ' Changes made to the returned collection are not kept.
            Return New UIDObservableKeyedBindingListWithUndo(Of LoadDataWithTier)({Me})
        End Get
    End Property

    ''' <summary> Requests data not change automatically in sync with the document as data time length has changed. </summary>
    Public Sub SuspendDataResizing() Implements ILoadContainer.SuspendDataResizing
        ' Only gates ResizeAllDataLists. The Changed events still fire and the load statistics
        ' cache is still cleared.
        _resizeSuspended = True
    End Sub

    ''' <summary> Enables the data resizing caused by changes to the period-interval. </summary>
    ''' <param name="executeResize"> (optional) True to execute the resize at this time. </param>
    Public Sub ResumeDataResizing(Optional executeResize As Boolean = False) Implements ILoadContainer.ResumeDataResizing
        _resizeSuspended = False

        ' Resumes first so that the forced resize is not skipped by the flag it just cleared.
        If executeResize Then me_CausesDataListResize(Me, New UndoPackEventArgs())
    End Sub

    ''' <summary> Gets a value indicating whether the data resizing is suspended. </summary>
    ''' <value> True if data resizing is suspended; otherwise, False. </value>
    Public ReadOnly Property DataResizingSuspended As Boolean Implements ILoadContainer.DataResizingSuspended
        Get
            Return _resizeSuspended
        End Get
    End Property

    ''' <summary> Sets time period-interval fields. </summary>
    ''' <param name="period">         The period. </param>
    ''' <param name="periodUnits">    The period units. </param>
    ''' <param name="interval">       The interval. </param>
    ''' <param name="intervalUnits">  The interval units. </param>
    ''' <param name="undos">          (optional) the undos. </param>
    ''' <param name="fireResizeAtEnd">   (optional) True to fire resize at this time. </param>
    Public Sub SetPeriodAndInterval(period As Integer, periodUnits As TimeAccumulation.Units,
                                    interval As Integer, intervalUnits As TimeAccumulation.Units,
                                    Optional undos As IUndoPack = Nothing, Optional fireResizeAtEnd As Boolean = True) _
                                                                                                    Implements ILoadContainer.SetPeriodAndInterval

        ' When no pack is supplied, all four changes share one new pack, so they undo as one
        ' step.
        undos = If(undos, New UndoPack(String.Concat("Change the interval and period settings of ", GetTypeAndIDString)))

        ' Property-change notices and resizing are held so that handlers never see a
        ' half-applied mix of old and new period and interval settings. Without this the data
        ' would be resized up to four times, and could be resized to a count taken from
        ' mismatched units.
        SuspendPropertyChangeEvents()
        SuspendDataResizing()
        Try
            ' Each value is still validated on its own by its Changing event. Only
            ' VerifyUsability checks that the pair is consistent once all four are set.
            Me.Interval(undos) = interval
            Me.IntervalUnits(undos) = intervalUnits
            Me.Period(undos) = period
            Me.PeriodUnits(undos) = periodUnits

        Finally
            ' Runs in Finally so that notices and resizing are restored even if a setter
            ' throws. Otherwise the object would be left permanently suspended.
            ResumePropertyChangeEvents(INTERVAL_TAG, INT_UNITS_TAG, PERIOD_TAG, PER_UNITS_TAG)
            ' With fireResizeAtEnd False, the data length may not match NumTimePeriods until
            ' the next resize.
            ResumeDataResizing(fireResizeAtEnd)
        End Try
    End Sub

    Public Function TestSynchronicity(stlc As StoredTimePeriodDataSet) As Boolean Implements ILoadContainer.TestSynchronicity
        ' Compares raw values and units, not converted spans. An interval of 60 Minutes
        ' against 1 Hours therefore counts as out of sync.
        If Interval = stlc.Interval AndAlso IntervalUnits = stlc.IntervalUnits AndAlso Period = stlc.Period AndAlso PeriodUnits = stlc.PeriodUnits Then Return True

        Return False
    End Function

#Region " TIER ITEMS "

    ''' <summary>
    ''' Overrides the base check to add no entries.
    ''' </summary>
    Public Overrides Function CheckHasLoadTier(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Return errLog
    End Function

#End Region 'Tier Items

#End Region 'ILoadContainer

#Region " LOADDATADATACONTAINER "

    ''' <summary>
    ''' Gets the Resource Data list.
    ''' </summary>
    Public Property ResourceData As IListWithUndo(Of Double)
        Get
            Return LoadDataList
        End Get
        Set(value As IListWithUndo(Of Double))
            LoadDataList = value
        End Set
    End Property
    Public WriteOnly Property ResourceData(undos As IUndoPack) As IListWithUndo(Of Double)
        Set(value As IListWithUndo(Of Double))
            LoadDataList(undos) = value
        End Set
    End Property

#End Region 'LoadDataDataContainer

#Region " ALLOWED PERIODS "

    Public ReadOnly Property AllowedPeriodUnits() As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedPeriodUnits
        Get
            Return ALLOWED_PERIOD_UNITS
        End Get
    End Property

#End Region 'Allowed Periods

#Region " ALLOWED INTERVALS "

    Public ReadOnly Property AllowedIntervalUnits() As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedIntervalUnits
        Get
            Return ALLOWED_INTERVAL_UNITS
        End Get
    End Property

#End Region 'Allowed Intervals

#Region " RESOURCES "

    ''' <summary> Gathers the data resources used by this sub resources.  Adds them to the passed set. </summary>
    ''' <param name="into"> [out] (optional) The set into which to add results. </param>
    ''' <returns> A HashSet. </returns>
    Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String) Implements ILoadContainer.GatherAllStoredLoadPaths
        ' A caller-supplied set is filled in place and returned. The set removes duplicate
        ' paths.
        If into Is Nothing Then into = New HashSet(Of String)(3)

        If StoredConfiguration IsNot Nothing Then into.Add(StoredConfiguration.FilePath)

        Return into
    End Function

#End Region 'Resources

#Region " EQUALS "

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim dataRes As SiteDataResource = TryCast(obj, SiteDataResource)
        ' Delegates to the = operator, which includes the base comparison followed by the five
        ' fields here.
        Return dataRes IsNot Nothing AndAlso Me = dataRes
    End Function
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim dataRes = TryCast(other, SiteDataResource)
        If dataRes Is Nothing Then Return False

        ' The five fields compared below must stay in step with NonGUIDEquals and the =
        ' operator.
        If Not MyBase.Equals(other, idMap) Then Return False

        Return _interval = dataRes._interval AndAlso _intervalUnits = dataRes._intervalUnits AndAlso
               _period = dataRes._period AndAlso _periodUnits = dataRes._periodUnits AndAlso
               _startDay = dataRes._startDay
    End Function
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim dataRes = TryCast(other, SiteDataResource)
        If dataRes Is Nothing Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return _interval = dataRes._interval AndAlso _intervalUnits = dataRes._intervalUnits AndAlso
               _period = dataRes._period AndAlso _periodUnits = dataRes._periodUnits AndAlso
               _startDay = dataRes._startDay
    End Function
    Public Shared Operator =(o1 As SiteDataResource, o2 As SiteDataResource) As Boolean
        ' The casts select the LoadDataWithTier operator for the shared base state before
        ' comparing this class's fields.
        If Not CType(o1, LoadDataWithTier) = CType(o2, LoadDataWithTier) Then Return False

        Return o1._interval = o2._interval AndAlso o1._intervalUnits = o2._intervalUnits AndAlso
               o1._period = o2._period AndAlso o1._periodUnits = o2._periodUnits AndAlso
               o1._startDay = o2._startDay
    End Operator
    Public Shared Operator <>(o1 As SiteDataResource, o2 As SiteDataResource) As Boolean
        ' Defined as the exact negation of =, so the two can never disagree.
        Return Not o1 = o2
    End Operator

#End Region 'Equals

#Region " SERIALIZATION "

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) _
                                                                        As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' StartDay is written before the StoredConfiguration check, so it is always saved.
        ' Deserialize must read it in the same position.
        into.AddByte(START_DAY_TAG, _startDay)

        ' With a stored configuration attached, the four period and interval fields are
        ' neither written nor read back.
        If StoredConfiguration IsNot Nothing Then Return errLog

        into.AddInt32(INTERVAL_TAG, _interval)
        ' Units are stored as one byte, so their enum values must fit in 0 to 255.
        into.AddByte(INT_UNITS_TAG, _intervalUnits)
        into.AddInt32(PERIOD_TAG, _period)
        into.AddByte(PER_UNITS_TAG, _periodUnits)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) _
                                                                                                                        As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The fallback values match the field initializers: Monday, 1, Years, 15, Minutes.
        _startDay = ExtractByte(from, START_DAY_TAG, DayTypeEnum.Monday, errLog, StringID, _
                                       GetEnumDisplayValue(DayTypeEnum.Monday, "Name"))

        If StoredConfiguration IsNot Nothing Then Return errLog

        ' Fields are assigned directly, which bypasses validation, events, undo and resizing.
        ' ResolveAllReferences then resizes the data to match.
        _interval = ExtractInt32(from, INTERVAL_TAG, 1, errLog, StringID)
        _intervalUnits = ExtractByte(from, INT_UNITS_TAG, Common.Time.TimeAccumulation.Units.Years, errLog, StringID)
        _period = ExtractInt32(from, PERIOD_TAG, 15, errLog, StringID)
        _periodUnits = ExtractByte(from, PER_UNITS_TAG, Common.Time.TimeAccumulation.Units.Minutes, errLog, StringID)

        Return errLog
    End Function

#End Region 'Serialization

#Region " RESOLVES "

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' Brings the data length in line with the loaded period and interval settings once
        ' references are resolved.
        ResizeAllDataLists()
    End Sub

#End Region 'Resolves

#Region " ILoadContainer"

    ''' <inheritdoc />
    Private ReadOnly Property ILoadContainer_LoadValues As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
        Get
            Return LoadValues
        End Get
    End Property

    ''' <inheritdoc />
    Private ReadOnly Property ILoadContainer_LoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double) Implements ILoadContainer.LoadValues
        Get
            ' A tier this resource does not carry reports zero for all three values instead of
            ' this resource's own values.
            If Not HasLoadOfType(ofTier) Then Return Common.Tuples.UtilFuncs.MakeTuple(0.0, 0.0, 0.0)

            Return LoadValues
        End Get
    End Property

    ''' <inheritdoc />
    Private ReadOnly Property ILoadContainer_HasLoadOfType(tier As LoadTier) As Boolean Implements ILoadContainer.HasLoadOfType
        Get
            Return HasLoadOfType(tier)
        End Get
    End Property

#End Region 'ILoadContainer

#Region " PRIVATE "

    Private Sub me_ChangingInterval(sender As ILoadContainer, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingInterval
        ' Vetoes the change before anything is stored, using the same rule that CheckInterval
        ' applies.
        args.CancelIfErrors(TestInterval(args.NewValue))
    End Sub
    Private Sub me_ChangingPeriod(sender As ILoadContainer, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingPeriod
        args.CancelIfErrors(TestPeriod(args.NewValue))
    End Sub
    ''' <summary>
    ''' A single handler covers all four Changed events, so a resize always follows an accepted
    ''' change to the period or interval.
    ''' </summary>
    Private Sub me_CausesDataListResize(sender As ILoadContainer, args As UndoPackEventArgs) _
            Handles Me.ChangedInterval, Me.ChangedIntervalUnits, Me.ChangedPeriod, Me.ChangedPeriodUnits
        ResizeAllDataLists(args.UndoPack)
    End Sub

    Private Sub ResizeAllDataLists(Optional undos As IUndoPack = Nothing)
        ' The cache is cleared before the suspension check, so stale statistics are dropped
        ' even while resizing is held.
        ClearLoadStatCache()
        If _resizeSuspended Then Return

        undos = If(undos, New UndoPack(String.Concat("Resizing all load data sets of ", GetTypeAndIDString)))
        For Each datCur As LoadDataWithTier In LoadDataSets
            ' Resizes to the count in hours (the NumTimePeriods default). The 0 argument is
            ' passed as the second parameter of ResizeDataList.
            datCur.LoadDataList(undos) = datCur.ResizeDataList(NumTimePeriods, 0)
        Next

    End Sub

    Private Sub me_AddingLoadDataSet(sender As ILoadContainer, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles Me.AddingLoadDataSet
        ' LoadDataSets always holds this one object and MaxDataSets is 1, so every add is
        ' canceled with a logged reason.
        If LoadDataSets.Count >= MaxDataSets Then args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " already has the " & _
                                                                        "maximum allowable number of data sets (" & _
                                                                        MaxDataSets.ToString & ").", LogCategories.Error)
    End Sub

#End Region 'Private

#Region " CONSTRUCTOR "

    Public Sub New()
        MyClass.New(String.Empty)
    End Sub

    Public Sub New(name As String)
        ' The base is built with zeros. The period and interval defaults from the field
        ' initializers (1 Years, 15 Minutes) then size the data below.
        MyBase.New(name, 0, 0)

        'Has the collection be owned by this container.
        ResetOwner(Me)

        ' Runs after ResetOwner so the data list is sized for this container's defaults from
        ' the start.
        LoadDataList = ResizeDataList(NumTimePeriods, 0)
    End Sub

    ''' <summary> Copy constructor. </summary>
    ''' <param name="copy">    The object to copy from. </param>
    ''' <param name="copyUID"> True to copy uniquely identified data. </param>
    Public Sub New(copy As SiteDataResource, Optional copyUID As Boolean = False)
        ' No resize is done here. The data copied by the base is kept at its existing length,
        ' alongside the copied settings.
        MyBase.New(copy, copyUID)

        _interval = copy._interval
        _intervalUnits = copy._intervalUnits
        _period = copy._period
        _periodUnits = copy._periodUnits
        _startDay = copy._startDay

        'Has the collection be owned by this container.
        ResetOwner(Me)
    End Sub

#End Region 'Constructor

End Class
