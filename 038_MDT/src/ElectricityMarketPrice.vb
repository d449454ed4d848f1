' Holds one time-bounded electricity price that belongs to a Market: a month range, a day type, an
' hour range and a rate. Each of the six values has two setters. The plain property setter wraps
' the assignment in a fresh UndoPack and forwards it to an overload that takes an IUndoPack. That
' overload sends the change through UndoManager together with four events and the property's
' PropertyInfo, so a change can be vetoed, undone and announced. Negative rates are rejected both
' while changing and in VerifyUsability, and both checks go through TestRate. Serialization,
' equality and cloning all cover the same six fields on top of the MarketEntity base.
Imports System.Reflection

Imports Common.Undoing
Imports Common.Logging
Imports Common.Util
Imports Common.Events
Imports Common.Serialization
Imports Common.Entities
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Collections

<TypeName("electricity market price")>
Public Class ElectricityMarketPrice
  Inherits MarketEntity

  ''' <summary>
  ''' Each tag string does three jobs: it is the property name given to UndoManager, the reflection
  ''' key for the PropertyInfo fields below, and the archive key in Serialize and Deserialize. It
  ''' must therefore match the public property name exactly, and renaming it changes the keys in
  ''' saved data.
  ''' </summary>
  Private Const STRT_MON_TAG As String = "StartMonth"
  Private Const END_MON_TAG As String = "EndMonth"
  Private Const DAY_TYPE_TAG As String = "DayType"
  Private Const STRT_HR_TAG As String = "StartHour"
  Private Const END_HR_TAG As String = "EndHour"
  Private Const RATE_TAG As String = "Rate"

  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless overload of each property. Every property also has
  ''' an indexed overload that takes an IUndoPack, so a lookup by name alone would match two
  ''' properties and be ambiguous.
  ''' </summary>
  Private Shared ReadOnly STARTMONTH_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(STRT_MON_TAG, Type.EmptyTypes)
  Private Shared ReadOnly ENDMONTH_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(END_MON_TAG, Type.EmptyTypes)
  Private Shared ReadOnly DAYTYPE_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(DAY_TYPE_TAG, Type.EmptyTypes)
  Private Shared ReadOnly STARTHOUR_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(STRT_HR_TAG, Type.EmptyTypes)
  Private Shared ReadOnly ENDHOUR_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(END_HR_TAG, Type.EmptyTypes)
  Private Shared ReadOnly RATE_PROP As PropertyInfo = GetType(ElectricityMarketPrice).GetProperty(RATE_TAG, Type.EmptyTypes)


  ''' <summary>
  ''' Holding the Driver singleton WithEvents lets Handles clauses on myDriver receive its events.
  ''' Driver.LogEntryRegistry is reached through the type in TestRate, not through this field.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE


  ''' <summary>
  ''' Constructor for the market access price data without a name.
  ''' </summary>
  ''' <param name="mg">The owner of this electricity market price.</param>
  Public Sub New(mg As Market)
    ' Delegates to the named constructor with an empty name, so both constructors share the same
    ' defaults.
    Me.New(mg, String.Empty)
  End Sub

  ''' <summary>
  ''' Constructor for a named electricity market price.
  ''' </summary>
  ''' <param name="mg">The owner of this market access price.</param>
  ''' <param name="name">The name for this market access price.</param>
  Public Sub New(mg As Market,
                 name As String)
    MyBase.New(mg, name)
    ' Defaults are January to December, Monday, and HOUR_12 to HOUR_17. _rate is not assigned, so
    ' it keeps the Double default of 0.0, which passes TestRate.
    _startMonth = MonthEnum.January
    _endMonth = MonthEnum.December
    _dayType = DayTypeEnum.Monday
    _startHour = HourEnum.HOUR_12
    _endHour = HourEnum.HOUR_17
  End Sub

  ''' <summary>
  ''' Copy constructor.  Constructs a the same setup as the copy to the same owner, but with a new ID (unless copyUID is specified).
  ''' </summary>
  ''' <param name="copy">The market access price to be copied.  Cannot be null.</param>
  ''' <param name="copyUID">When true, the new object will have the same UID.  This should only be used when these objects must be in the same stream, 
  ''' such as during cloning (rather than copying).</param>
  Public Sub New(copy As ElectricityMarketPrice,
                 Optional copyUID As Boolean = False)
    ' Keeps the copy in the same market by passing copy.Market. copy is dereferenced here, before
    ' any base constructor runs, so Nothing fails at once.
    Me.New(copy, copy.Market, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor (for use when copying between markets).
  ''' </summary>
  ''' <param name="copy">The market access price to be copied.</param>
  ''' <param name="forMG">The market to which this electricity market price will belong.</param>
  ''' <param name="copyUID">When true, the new object will have the same UID.  This should only be used when these objects must be in the same stream, 
  ''' such as during cloning (rather than copying).</param>
  Public Sub New(copy As ElectricityMarketPrice,
                 forMG As Market,
                 Optional copyUID As Boolean = False)
    ' The base constructor takes care of ownership and identity, giving a new ID unless copyUID is
    ' set. The six fields are then copied straight into the backing fields, which bypasses the
    ' undoable setters: no change events fire and no undo entry is made.
    MyBase.New(copy, forMG, copyUID)
    _startMonth = copy._startMonth
    _endMonth = copy._endMonth
    _dayType = copy._dayType
    _startHour = copy._startHour
    _endHour = copy._endHour
    _rate = copy._rate
  End Sub


  Public Overrides ReadOnly Property TypeName As String
    Get
      ' The display type name comes from the shared GetTypeName helper with this instance and the
      ' "Name" key, not from a literal.
      Return GetTypeName(Of ElectricityMarketPrice)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' These values are the keys under which LOGENTMGR stores its prototypes. In this class, TestRate
  ''' is the only code that raises one of them, and it raises RATE_LT_0.
  ''' </summary>
  Private Enum ERRS
    MISSING_START_MONTH
    MISSING_END_MONTH
    RATE_LT_0
  End Enum

  <EventAffiliatedValue()>
  Public Property StartMonth As MonthEnum
    Set(ByVal value As MonthEnum)
      ' Each plain assignment gets its own new UndoPack with an empty label, so it is not grouped
      ' with other changes. To make several property changes undo together, call the indexed
      ' overload with one shared pack.
      StartMonth(New UndoPack("")) = value
    End Set
    Get
      Return _startMonth
    End Get
  End Property
  ''' <summary>
  ''' price.StartMonth(pack) = month sets the start month within the given pack.
  ''' </summary>
  Public WriteOnly Property StartMonth(ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      ' Assigning the current value returns at once, with no events, no PropertyChanged and
      ' nothing recorded for undo.
      If value <> _startMonth Then
        ' UndoManager receives the tag, the old and new values, the changing, after-changing,
        ' changed and canceled events in that order, a PropertyChanged callback, and the
        ' PropertyInfo of the parameterless property. It also gets an undo label and a readable
        ' description. The description reads StartMonth before the field is updated, so it shows
        ' the old month's display name next to the new one.
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, MonthEnum)(Me,
                                                                                        STRT_MON_TAG,
                                                                                        _startMonth,
                                                                                        value,
                                                                                        ChangingStartMonthEvent,
                                                                                        AfterChangingStartMonthEvent,
                                                                                        ChangedStartMonthEvent,
                                                                                        ChangeStartMonthCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        STARTMONTH_PROP,
                                                                                        "start month change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("Start Month", Me, GetEnumDisplayValue(StartMonth, "Name"), GetEnumDisplayValue(value, "Name")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property
  ''' <summary>
  ''' Handlers of the Changing event get ModifyingValueEventArgs and can cancel the change before it
  ''' is applied. The Canceled event reports such a veto, and the Changed event carries undo
  ''' information.
  ''' </summary>
  Public Event ChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of MonthEnum))
  Public Event AfterChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of MonthEnum))
  Public Event ChangedStartMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of MonthEnum))
  Public Event ChangeStartMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of MonthEnum))
  ''' <summary>
  ''' The backing field is written directly only by the constructors and Deserialize. Every other
  ''' write goes through the undoable setter above.
  ''' </summary>
  Private _startMonth As MonthEnum

  <EventAffiliatedValue()>
  Public Property EndMonth As MonthEnum
    Set(ByVal value As MonthEnum)
      ' Same single-change wrapper as StartMonth, forwarding to the indexed EndMonth setter.
      Me.EndMonth(New UndoPack("")) = value
    End Set
    Get
      Return _endMonth
    End Get
  End Property
  Public WriteOnly Property EndMonth(ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      ' Start month and end month are set independently, and nothing in this class compares one
      ' with the other. The change follows the same UndoManager path as StartMonth, with its own
      ' events and PropertyInfo.
      If value <> _endMonth Then
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, MonthEnum)(Me,
                                                                                        END_MON_TAG,
                                                                                        _endMonth,
                                                                                        value,
                                                                                        ChangingEndMonthEvent,
                                                                                        AfterChangingEndMonthEvent,
                                                                                        ChangedEndMonthEvent,
                                                                                        ChangeEndMonthCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        ENDMONTH_PROP,
                                                                                        "end month change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("End Month", Me, GetEnumDisplayValue(EndMonth, "Name"), GetEnumDisplayValue(value, "Name")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property
  Public Event ChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of MonthEnum))
  Public Event AfterChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of MonthEnum))
  Public Event ChangedEndMonth As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of MonthEnum))
  Public Event ChangeEndMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of MonthEnum))
  Private _endMonth As MonthEnum

  <EventAffiliatedValue()>
  Public Property DayType As DayTypeEnum
    Set(ByVal value As DayTypeEnum)
      ' Same single-change wrapper pattern, forwarding to the indexed DayType setter.
      Me.DayType(New UndoPack("")) = value
    End Set
    Get
      Return _dayType
    End Get
  End Property
  Public WriteOnly Property DayType(ByVal undos As IUndoPack) As DayTypeEnum
    Set(ByVal value As DayTypeEnum)
      ' The description passed below uses the display names of the old and new day types. The day
      ' type is never validated in this class.
      If value <> _dayType Then
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, DayTypeEnum)(Me,
                                                                                        DAY_TYPE_TAG,
                                                                                        _dayType,
                                                                                        value,
                                                                                        ChangingDayTypeEvent,
                                                                                        AfterChangingDayTypeEvent,
                                                                                        ChangedDayTypeEvent,
                                                                                        ChangeDayTypeCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        DAYTYPE_PROP,
                                                                                        "day change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("Day", Me, GetEnumDisplayValue(DayType, "Name"), GetEnumDisplayValue(value, "Name")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property
  Public Event ChangingDayType As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of DayTypeEnum))
  Public Event AfterChangingDayType As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of DayTypeEnum))
  Public Event ChangedDayType As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of DayTypeEnum))
  Public Event ChangeDayTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of DayTypeEnum))
  Private _dayType As DayTypeEnum

  <EventAffiliatedValue()>
  Public Property StartHour As HourEnum
    Set(ByVal value As HourEnum)
      ' Same single-change wrapper pattern, forwarding to the indexed StartHour setter.
      Me.StartHour(New UndoPack("")) = value
    End Set
    Get
      Return _startHour
    End Get
  End Property
  Public WriteOnly Property StartHour(ByVal undos As IUndoPack) As HourEnum
    Set(ByVal value As HourEnum)
      ' As with the months, start hour and end hour are set independently, and no ordering between
      ' them is checked here.
      If value <> _startHour Then
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, HourEnum)(Me,
                                                                                        STRT_HR_TAG,
                                                                                        _startHour,
                                                                                        value,
                                                                                        ChangingStartHourEvent,
                                                                                        AfterChangingStartHourEvent,
                                                                                        ChangedStartHourEvent,
                                                                                        ChangeStartHourCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        STARTHOUR_PROP,
                                                                                        "start hour change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("Start Hour", Me, GetEnumDisplayValue(StartHour, "Name"), GetEnumDisplayValue(value, "Name")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property
  Public Event ChangingStartHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of HourEnum))
  Public Event AfterChangingStartHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of HourEnum))
  Public Event ChangedStartHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of HourEnum))
  Public Event ChangeStartHourCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of HourEnum))
  Private _startHour As HourEnum

  <EventAffiliatedValue()>
  Public Property EndHour As HourEnum
    Set(ByVal value As HourEnum)
      ' Same single-change wrapper pattern, forwarding to the indexed EndHour setter.
      Me.EndHour(New UndoPack("")) = value
    End Set
    Get
      Return _endHour
    End Get
  End Property
  Public WriteOnly Property EndHour(ByVal undos As IUndoPack) As HourEnum
    Set(ByVal value As HourEnum)
      ' The change is routed through UndoManager with the EndHour events and ENDHOUR_PROP. The
      ' description's old and new texts are looked up with the display keys given in the call.
      If value <> _endHour Then
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, HourEnum)(Me,
                                                                                        END_HR_TAG,
                                                                                        _endHour,
                                                                                        value,
                                                                                        ChangingEndHourEvent,
                                                                                        AfterChangingEndHourEvent,
                                                                                        ChangedEndHourEvent,
                                                                                        ChangeEndHourCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        ENDHOUR_PROP,
                                                                                        "end hour change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription("End Hour", Me, GetEnumDisplayValue(EndHour, "ShortName"), GetEnumDisplayValue(value, "ShortTime")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property
  Public Event ChangingEndHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of HourEnum))
  Public Event AfterChangingEndHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of HourEnum))
  Public Event ChangedEndHour As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of HourEnum))
  Public Event ChangeEndHourCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of HourEnum))
  Private _endHour As HourEnum

  <EventAffiliatedValue()>
  Public Property Rate As Double
    Set(ByVal value As Double)
      ' Same single-change wrapper pattern, forwarding to the indexed Rate setter.
      Me.Rate(New UndoPack("")) = value
    End Set
    Get
      Return _rate
    End Get
  End Property
  Public WriteOnly Property Rate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' Doubles are compared exactly, so any difference at all, however small, starts the undoable
      ' change path.
      If value <> _rate Then
        ' Unlike the enum properties, the description is built from the raw old and new Double
        ' values, not from display names. A negative value reaches this call, and me_ChangingRate
        ' can then veto it through the ChangingRate event.
        UndoManager.ExecuteUndoablePropertyChange(Of ElectricityMarketPrice, Double)(Me,
                                                                                        RATE_TAG,
                                                                                        _rate,
                                                                                        value,
                                                                                        ChangingRateEvent,
                                                                                        AfterChangingRateEvent,
                                                                                        ChangedRateEvent,
                                                                                        ChangeRateCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s),
                                                                                        RATE_PROP,
                                                                                        "rate",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription(RATE_TAG, Me, Rate, value),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' The Handles clause ties this to the ChangingRate event that UndoManager raises before the rate
  ''' is applied. TestRate fills a log for the candidate value, and CancelIfErrors gets that log so
  ''' the change can be cancelled when it holds errors. For example, -0.5 fails the strict less-than
  ''' test and adds RATE_LT_0, while 0.0 passes and adds nothing.
  ''' </summary>
  Private Sub me_ChangingRate(sender As ElectricityMarketPrice,
                              args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRate
    args.CancelIfErrors(TestRate(args.NewValue))
  End Sub
  Public Event ChangingRate As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingRate As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyingValueEventArgs(Of Double))
  Public Event ChangedRate As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeRateCanceled As Common.Events.UtilFuncs.EventHandler(Of ElectricityMarketPrice, ModifyValueCanceledEventArgs(Of Double))
  Private _rate As Double


  ''' <summary>
  ''' Checks the stored rate. TestRate, below, checks a candidate value before it is stored, which
  ''' is how the changing handler uses it.
  ''' </summary>
  Public Overridable Function CheckRate(Optional errLog As Log = Nothing) As Log
    Return TestRate(_rate, errLog)
  End Function

  Public Overridable Function TestRate(potential As Double,
                                       Optional errLog As Log = Nothing) As Log
    ' errLog goes through ValidateLog before any entry is added, and the same log is returned.
    ' This lets callers chain checks, as VerifyUsability does with the base result.
    ValidateLog(errLog)
    If potential < 0.0 Then _
      LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry)
    Return errLog
  End Function


  Public Overloads Overrides Sub Install(into As Market,
                                         Optional undos As IUndoPack = Nothing)
    ' Before the add, StringID is replaced with the result of GenerateTempName, checked against
    ' the target market's ElectricityMarketPrices collection. Only then is the entity added, with
    ' the caller's undo pack.
    StringID = GenerateTempName(StringID, 1, into.ElectricityMarketPrices, True, False)
    into.ElectricityMarketPrices.Add(Me, undos)
  End Sub
  Public Overloads Overrides Sub Install(into As MicrogridSizingCapability,
                                         Optional undos As IUndoPack = Nothing)
    ' A microgrid sizing capability holds a price only through its market, so installation is
    ' redirected there.
    Me.Install(into.Market, undos)
  End Sub

  Public Overloads Overrides Sub Install(into As Site,
                                         Optional undos As IUndoPack = Nothing)
    ' Installing directly into a site always throws. Electricity market prices can only be placed
    ' in a market, directly or through a capability's market.
    Throw New ApplicationError("Cannot install an electricity market price directly into a site.")
  End Sub

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Base usability checks run first, and the rate check appends to the log they return, so one
    ' log collects every problem.
    Return CheckRate(MyBase.VerifyUsability(errLog))
  End Function

#Region "Log Entries"

  ''' <summary>
  ''' The manager is keyed by Integer, and ERRS values convert to it implicitly when used as
  ''' prototype keys and in AddEntryIf.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(ElectricityMarketPrice), False)

  ''' <summary>
  ''' The shared constructor fills in a prototype for each ERRS value once, before the type is first
  ''' used. Each prototype has a category, a message template, a longer explanation and descriptions
  ''' of the template's placeholders. RATE_LT_0 has no placeholders, which is why it gets an empty
  ''' array.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.MISSING_START_MONTH) = MakePrototype(LogCategories.Error,
                                                                 "{0} of {1} does not have a first node assigned.",
                                                                 "A line must connect two nodes.  If a node has not been assigned to the first node slot, this error will result.  This says nothing about the second node.  It may be assigned or may also be missing.",
                                                                 New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.MISSING_END_MONTH) = MakePrototype(LogCategories.Error,
                                                               "{0} of {1} does not have a second node assigned.",
                                                               "A line must connect two nodes.  If a node has not been assigned to the second node slot, this error will result.  This says nothing about the first node.  It may be assigned or may also be missing.",
                                                               New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.RATE_LT_0) = MakePrototype(LogCategories.Error,
                                                       "Rate cannot have a negative value.",
                                                       "All rate values must be greater than or equal to 0.  Negative values are not allowed.",
                                                       New String() {})
    LOGENTMGR.AssertEntityType(GetType(ElectricityMarketPrice))
  End Sub

  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    ' Base prototypes come first and this class's prototypes follow, so the list covers the whole
    ' inheritance chain.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shadows is needed because shared members cannot be overridden. Registering MarketEntity's
  ''' entries first means one call on this class registers both sets.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    MarketEntity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

  Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing,
                                                     Optional ignoreCase As Boolean = True) As Log
    ' Delegates to the base helper with the same log and case-sensitivity setting.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' Cloning uses the same-market copy constructor, so fields are copied without events or undo
    ' entries.
    Return New ElectricityMarketPrice(Me, copyUID)
  End Function

  Public Overloads Overrides Function Clone(forMG As Market,
                                            Optional copyUID As Boolean = False) As IMarketEntity
    ' Cloning into another market uses the copy constructor that takes an explicit owner.
    Return New ElectricityMarketPrice(Me, forMG, copyUID)
  End Function

  ''' <summary>
  ''' Determines whether a given object is equal to this.  Checks references then type, and finally checks all fields for value equality.
  ''' </summary>
  ''' <param name="obj">The object to be tested.</param>
  ''' <returns>True if the objects are of the same type and contain pairwise equal field values.  False otherwise.</returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    ' Same reference is equal. Nothing, or an object of another type, makes TryCast yield Nothing
    ' and the result False. Otherwise the = operator decides.
    If obj Is Me Then Return True
    Dim other As ElectricityMarketPrice = TryCast(obj, ElectricityMarketPrice)
    Return other IsNot Nothing AndAlso Me = other
  End Function
  ''' <summary>
  ''' Determine whether the given entity is logically equivalent to this.  This compares all fields of the entities that are values, even if those fields are GUIDs and the values are IEntities.
  ''' </summary>
  ''' <param name="other">The object to compare this against.</param>
  ''' <returns>True if this and the other entity are the same in all respects.  False, otherwise.</returns>
  ''' <remarks>This is an extremely strict test.  Two entities can be the same without being considered logically equivalent.</remarks>
  Public Overrides Function Equals(other As IEntity,
                                   idMap As GUIDMapManager) As Boolean
    ' The base comparison gets idMap, which it uses for identifier-aware checks. The six value
    ' fields are compared here only after the base comparison agrees.
    If other Is Me Then Return True
    Dim otherEMP As ElectricityMarketPrice = TryCast(other, ElectricityMarketPrice)
    If otherEMP Is Nothing OrElse Not MyBase.Equals(other, idMap) Then
      Return False
    Else
      Return otherEMP._startMonth = Me._startMonth AndAlso
             otherEMP._endMonth = Me._endMonth AndAlso
             otherEMP._dayType = Me._dayType AndAlso
             otherEMP._startHour = Me._startHour AndAlso
             otherEMP._endHour = Me._endHour AndAlso
             otherEMP._rate = Me._rate
    End If
  End Function
  ''' <summary>
  ''' Determine whether the given object is logically equivalent to this.  This compares all fields of the entities that are values, even if those fields are GUIDs and the values are IUniquelyIdentifieds.
  ''' </summary>
  ''' <param name="other">The object to compare this against.</param>
  ''' <returns>True if this and the other entity are the same in all respects.  False, otherwise.</returns>
  ''' <remarks>This is an extremely strict test.  Two entities can be the same without being considered logically equivalent.</remarks>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    ' The base NonGUIDEquals checks the inherited state. This override then adds the six value
    ' fields, with the rate compared exactly as a Double.
    If other Is Me Then Return True
    Dim otherEMP As ElectricityMarketPrice = TryCast(other, ElectricityMarketPrice)
    If otherEMP Is Nothing OrElse Not MyBase.NonGUIDEquals(other) Then
      Return False
    Else
      Return otherEMP._startMonth = Me._startMonth AndAlso
             otherEMP._endMonth = Me._endMonth AndAlso
             otherEMP._dayType = Me._dayType AndAlso
             otherEMP._startHour = Me._startHour AndAlso
             otherEMP._endHour = Me._endHour AndAlso
             otherEMP._rate = Me._rate
    End If
  End Function
  Public Shared Operator =(o1 As ElectricityMarketPrice,
                           o2 As ElectricityMarketPrice) As Boolean
    ' Is on two Nothing references is True, so two Nothing operands are equal. The Entity casts
    ' call the base equality operator for inherited state before the six fields are compared.
    If o1 Is o2 Then Return True
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
    ' The rate is compared with exact Double equality. Rates that differ only by rounding, such as
    ' 0.1 + 0.2 against 0.3, make the objects unequal.
    Return o1._startMonth = o2._startMonth AndAlso
           o1._endMonth = o2._endMonth AndAlso
           o1._dayType = o2._dayType AndAlso
           o1._startHour = o2._startHour AndAlso
           o1._endHour = o2._endHour AndAlso
           o1._rate = o2._rate
  End Operator

  Public Shared Operator <>(o1 As ElectricityMarketPrice,
                            o2 As ElectricityMarketPrice) As Boolean
    ' Defined as the negation of =, so the two operators never disagree. Visual Basic requires
    ' them to be declared as a pair.
    Return Not (o1 = o2)
  End Operator

#Region "Serialization"

  Public Overrides Function Serialize(ByVal typeTag As System.Object,
                                      ByVal into As Common.Serialization.IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    ' The base class writes its state first, and then the six fields are added under their tags.
    ' Deserialize reads the same keys in the same order.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' The enum fields are stored as single bytes, so their underlying values must fit in the range
    ' 0 to 255.
    into.AddByte(STRT_MON_TAG, _startMonth)
    into.AddByte(END_MON_TAG, _endMonth)
    into.AddByte(DAY_TYPE_TAG, _dayType)
    into.AddByte(STRT_HR_TAG, _startHour)
    into.AddByte(END_HR_TAG, _endHour)
    ' The rate is stored at full Double precision under RATE_TAG.
    into.AddDouble(RATE_TAG, _rate)
    Return errLog
  End Function
  Public Overrides Function Deserialize(ByVal typeTag As System.Object,
                                        ByVal from As Common.Serialization.IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Each field is read by key with a fallback. The errLog, the StringID and the fallback's
    ' display name are passed to the helper along with it. The fallbacks are January, December,
    ' Monday, and HOUR_12 for both hours. Fields are assigned directly, so no change events fire
    ' and nothing is recorded for undo.
    _startMonth = CType(ExtractByte(from, STRT_MON_TAG, MonthEnum.January, errLog, StringID, GetEnumDisplayValue(MonthEnum.January, "Name")), MonthEnum)
    _endMonth = CType(ExtractByte(from, END_MON_TAG, MonthEnum.December, errLog, StringID, GetEnumDisplayValue(MonthEnum.December, "Name")), MonthEnum)
    _dayType = CType(ExtractByte(from, DAY_TYPE_TAG, DayTypeEnum.Monday, errLog, StringID, GetEnumDisplayValue(DayTypeEnum.Monday, "Name")), DayTypeEnum)
    _startHour = CType(ExtractByte(from, STRT_HR_TAG, HourEnum.HOUR_12, errLog, StringID, GetEnumDisplayValue(HourEnum.HOUR_12, "Name")), HourEnum)
    _endHour = CType(ExtractByte(from, END_HR_TAG, HourEnum.HOUR_12, errLog, StringID, GetEnumDisplayValue(HourEnum.HOUR_12, "Name")), HourEnum)
    ' The rate falls back to 0.0. It is not passed through TestRate here, so a negative rate read
    ' from an archive is reported only later, by VerifyUsability or CheckRate.
    _rate = ExtractDouble(from, RATE_TAG, 0.0, errLog, StringID, "")
    Return errLog
  End Function

#End Region

End Class
