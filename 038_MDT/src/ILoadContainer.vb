Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Util
Imports Common.Time
Imports Common.Identified

''' <summary>
''' Provides integration for objects which can 
''' contain LoadDataSets.
''' </summary>
Public Interface ILoadContainer
    Inherits IStringAndUniquelyIdentified

#Region " EVENTS "

#Region " LOAD DATA SET EVENTS "

    ' === ADD DATA SET ===
    Event AddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier))
    ''' <summary>
    ''' AddingLoadDataSet and AfterAddingLoadDataSet share the modifying list args, and only
    ''' AddedLoadDataSet carries undo information.
    ''' </summary>
    Event AfterAddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier))
    Event AddedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
    Event AddLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier))

    ' === REMOVE DATA SET ===
    Event RemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier))
    ''' <summary>
    ''' Removal mirrors the add events with the same LoadDataWithTier payload.
    ''' </summary>
    Event AfterRemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier))
    Event RemovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
    Event RemoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier))

    ' === MOVING DROPDATASET ===
    Event MovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier))
    ''' <summary>
    ''' Moves use their own args types, MovingListItem, MovedListItemWithUndo and
    ''' MoveListItemCanceled, because a move changes position rather than membership.
    ''' </summary>
    Event AfterMovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier))
    Event MovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier))
    Event MoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier))

#End Region

#Region " INTERVAL PARAMETERS EVENTS "

    ' === INTERVAL CHANGES === 
    Event ChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Interval and IntervalUnits raise separate event sets. SetPeriodAndInterval below sets
    ''' both, together with the period values, in one call.
    ''' </summary>
    Event AfterChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
    Event ChangedInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer))
    Event ChangeIntervalCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer))

    ''' <summary>
    ''' The units are TimeAccumulation.Units values. AllowedIntervalUnits lists the ones this
    ''' container offers.
    ''' </summary>
    Event ChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event AfterChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event ChangedIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units))
    Event ChangeIntervalUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units))

    ' === PERIOD CHANGES ===
    Event ChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Period and PeriodUnits raise separate event sets, just like the interval pair.
    ''' </summary>
    Event AfterChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
    Event ChangedPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer))
    Event ChangePeriodCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer))

    Event ChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event AfterChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event ChangedPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units))
    Event ChangePeriodUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units))

    ' === START DAY CHANGES ===
    Event ChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum))
    ''' <summary>
    ''' The start day uses DayTypeEnum, which numbers Sunday as 1.
    ''' </summary>
    Event AfterChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum))
    Event ChangedStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum))
    Event ChangeStartDayCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum))

#End Region

#End Region

#Region " PROPERTIES "

#Region " INTERVAL PARAMETERS " 

#Region " INTERVAL "

    ' === INTERVAL ===
    ' gives the length of each interval in increasing numbers of
    ' Interval units within a cascading time-like unit starting
    ' with weeks and periodd
    '
    ' What is meant here is as follows - an INTERVAL may be, e.g.,
    ' 60 (in which case the interval number is multiplied by the units
    ' specified by interval units). INTERVAL UNITS specify the unit
    ' of TIME which is multiplied by INTERVAL to give the actual
    ' observed interval length - i.e. a given interval has length
    ' INTERVAL * INTERVAL_UNITS. So, for example if INTERVAL = 60
    ' and INTERVAL UNITS = MINUTES, then INTERVAL is 60 minutes.
    <EventAffiliatedValue()>
    Property Interval As Integer

    ''' <summary>
    ''' Sets the <see cref="Interval"/> to the 
    ''' given value - this is used to set the value
    ''' and assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property Interval(undos As IUndoPack) As Integer

    ''' <summary>
    ''' Validates Interval. The real interval length is Interval times IntervalUnits, so this
    ''' value only has meaning together with those units.
    ''' </summary>
    Function CheckInterval(Optional errLog As Log = Nothing) As Log

    ' === INTERVAL UNITS ===
    ' within the TIME PERIOD as described by PERIOD and PERIOD_UNITS,
    ' the INTERVAL and INTERVAL_UNITS give the length of each INTERVAL,
    ' and IntervalAccumulation gives
    ' the units by which the number of intervals is computed.
    <EventAffiliatedValue()>
    Property IntervalUnits As TimeAccumulation.Units

    ' === INTERVAL UNITS ===
    ' sets the value for interval units while attaching the result
    ' to an undo pack.
    WriteOnly Property IntervalUnits(undos As IUndoPack) As TimeAccumulation.Units

    ''' <summary>
    ''' Checked separately from Interval, even though the two only describe a length as a pair.
    ''' </summary>
    Function CheckIntervalUnits(Optional errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Returns a Double, so an interval that is not a whole number of the requested units can
    ''' still be expressed.
    ''' </summary>
    ReadOnly Property IntervalInUnits(units As TimeAccumulation.Units) As Double

    ReadOnly Property IntervalAccumulation As TimeAccumulation

#End Region

#Region "PERIOD"

    ' === PERIOD ===
    ' The number of PERIOD_UNITs over which the complex
    ' load has been sampled, set to zero if not specified.
    <EventAffiliatedValue()>
    Property Period As Integer

    ''' <summary>
    ''' Sets the <see cref="Period"/> to the 
    ''' given value - this is used to set the value
    ''' and assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property Period(undos As IUndoPack) As Integer

    ''' <summary>
    ''' A Period of zero stands for "not specified", per the Period comment above, and not for
    ''' an empty sample.
    ''' </summary>
    Function CheckPeriod(Optional errLog As Log = Nothing) As Log

#End Region

#Region " PERIOD UNITS "

    ''' <summary>
    ''' Not every time unit is offered for periods. AllowedPeriodUnits gives the set this
    ''' container offers.
    ''' </summary>
    Function CheckPeriodUnits(Optional errLog As Log = Nothing) As Log

    ' === PERIOD UNITS ===
    ' expresses units of time used to express the PERIOD above,
    ' can be set to MINUTES, HOURS, DAYS, MONTHS, YEARS.
    <EventAffiliatedValue()>
    Property PeriodUnits As TimeAccumulation.Units

    ''' <summary>
    ''' Sets the <see cref="PeriodUnits"/> to the 
    ''' given value - this is used to set the value
    ''' and assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property PeriodUnits(undos As IUndoPack) As TimeAccumulation.Units

    ' === PERIOD IN UNITS ===
    ' returns the value of PERIOD converted to the given units.
    ReadOnly Property PeriodInUnits(units As TimeAccumulation.Units) As Double

    ReadOnly Property PeriodAccumulation As TimeAccumulation

#End Region

#End Region

#Region " START DAY "

    ''' <summary>
    ''' Gets or sets the days by which either sets
    ''' of observations start (if period_units = MONTHS)
    ''' or starts a weekly period ( if period units = WEEKS )
    ''' </summary>
    <EventAffiliatedValue()>
    Property StartDay As DayTypeEnum

    ''' <summary>
    ''' Sets the <see cref="StartDay"/> to the given value -
    ''' this is used to set the value and assign an undo
    ''' operation based upon the result.
    ''' </summary>
    WriteOnly Property StartDay(undos As IUndoPack) As DayTypeEnum

    ''' <summary>
    ''' StartDay only has meaning for monthly or weekly periods, per its summary.
    ''' </summary>
    Function CheckStartDay(Optional errLog As Log = Nothing) As Log

#End Region

#Region " LOAD TIER PRIORITIES "

    ReadOnly Property MaxLoadTierPriority As Integer

    ' === MAXIMUM NON-ZERO TIER PRIORITY ===
    ' value of the highest non-zero MIN_DROP and MAX_DROP values for
    ' ANY load tier in the LoadDataSets dictionary....
    ReadOnly Property MinNonZeroTierPriority As Integer

#End Region

#Region " DATA SPECS "

    ReadOnly Property MaxDataSets As Integer

    ''' <summary>
    ''' Returns the collection of 
    ''' <see cref="LoadDataWithTier"/>s
    ''' used to represent different weekly load configurations
    ''' throughout the year.
    ''' </summary>
    ReadOnly Property LoadDataSets As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier)

#End Region

#End Region

#Region " METHODS "

    Function CheckHasLoadConfigurations(Optional errLog As Log = Nothing) As Log

    Function CheckLoadConfigurations(Optional errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Determines whether a load section has stored data for a given load tier.
    ''' </summary>
    ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean

    ''' <summary>
    ''' Sets the values of period, interval, and their
    ''' units all at once.
    ''' </summary>
    ''' <param name="period">
    ''' The number of periods of the given units
    ''' used to count observations
    ''' </param>
    ''' <param name="periodUnits"></param>
    ''' <param name="interval">
    ''' The number of interval units used to 
    ''' represent an observation.
    ''' </param>
    ''' <param name="intervalUnits"></param>
    Sub SetPeriodAndInterval(period As Integer, periodUnits As TimeAccumulation.Units, interval As Integer, intervalUnits As TimeAccumulation.Units,
                             Optional undos As IUndoPack = Nothing, Optional fireResizeAtEnd As Boolean = True)

    ' === TEST SYNCHRONICITY ===
    ' tests if the values of PERIOD and INTERVAL
    ' and their associated units are 
    ' 'synchronous' with the provided EXTERNAL_PERIOD and EXTERNAL_INTERVAL
    ' in the given units, returning TRUE if so and false otherwise.
    Function TestSynchronicity(stlc As StoredTimePeriodDataSet) As Boolean

    ''' <summary>
    ''' Defaults to hours. The result is an Integer, so a period that does not divide evenly
    ''' into the requested units cannot be reported exactly. Shadows hides the inherited member
    ''' of the same name, so calls made through a base type reach that member instead.
    ''' </summary>
    Shadows ReadOnly Property NumTimePeriods(Optional inUnits As TimeAccumulation.Units = TimeAccumulation.Units.HOURS) As Integer

    ' === LOAD ===
    ' a tuple giving the size of the largest (closure of the) load tier,
    ' the second the size of the critical load, and the third the largest
    ' magnitude of the initial surge across all single loads represented in this
    ' infrastructure
    ReadOnly Property LoadValues As Common.Tuples.Tuple(Of Double, Double, Double)

    ''' <summary>
    ''' Per-tier form of LoadValues, with the same three-value layout: largest tier load,
    ''' critical load, and largest initial surge.
    ''' </summary>
    ReadOnly Property LoadValues(ofTier As LoadTier) As Common.Tuples.Tuple(Of Double, Double, Double)

    ''' <summary>
    ''' Takes rows that are already numeric Double values, so any text parsing happens before
    ''' this call.
    ''' </summary>
    Sub PopulateDataFromList(csvData As IList(Of IList(Of Double)))

    ''' <summary>
    ''' Pair each call with ResumeDataResizing. DataResizingSuspended reports whether resizing
    ''' is currently suspended.
    ''' </summary>
    Sub SuspendDataResizing()

    ''' <summary>
    ''' executeResize defaults to False, so resuming alone does not run a resize. Pass True to
    ''' request one.
    ''' </summary>
    Sub ResumeDataResizing(Optional executeResize As Boolean = False)

    ReadOnly Property DataResizingSuspended As Boolean

    ''' <summary>
    ''' Lists the units offered for PeriodUnits. The PeriodUnits comment names minutes, hours,
    ''' days, months and years.
    ''' </summary>
    ReadOnly Property AllowedPeriodUnits As IEnumerable(Of TimeAccumulation.Units)

    ReadOnly Property AllowedIntervalUnits As IEnumerable(Of TimeAccumulation.Units)

    ''' <summary>
    ''' Returns a HashSet, so a path stored more than once appears only once. Pass into to
    ''' gather paths from several containers.
    ''' </summary>
    Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)

#End Region

    ''' <summary>Tests a proposed interval without storing it.</summary>
    Function TestInterval(potential As Integer, Optional errLog As Log = Nothing) As Log
    ''' <summary>Tests a proposed period without storing it.</summary>
    Function TestPeriod(potential As Integer, Optional errLog As Log = Nothing) As Log
    ''' <summary>Tests a proposed start day without storing it.</summary>
    Function TestStartDay(potential As DayTypeEnum, Optional errLog As Log = Nothing) As Log

End Interface
