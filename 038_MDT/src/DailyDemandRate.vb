Imports Common.Util
Imports Common.Logging
Imports Common.Events
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Serialization
Imports Common.Identified

''' <summary>
''' Represents a demand rate for a specific group of months that will be applied to all other
'''   demand rates for that month.
''' </summary>
<TypeNameAttribute("daily demand rate")>
Public Class DailyDemandRate
  Inherits MarketEntity

#Region "Private Enumerations"
  ''' <summary>
  ''' These values are keys into the prototypes set in the shared constructor. Of these, only
  ''' RATE_LT_0 is logged by code in this class.
  ''' </summary>
  Private Enum ERRS
    MISSING_START_MONTH = 0
    MISSING_END_MONTH = 1
    RATE_LT_0 = 2
  End Enum
#End Region

#Region "Class Data"
  ''' <summary>
  ''' Passing EmptyTypes picks the parameterless property. Each name also has an overload taking
  ''' an IUndoPack, so a lookup by name alone would be ambiguous. The tag constants double as the
  ''' property names, so renaming a tag breaks this lookup as well as the archive format.
  ''' </summary>
  Private Shared ReadOnly STARTMONTH_PROP As System.Reflection.PropertyInfo = GetType(DailyDemandRate).GetProperty(STRT_MON_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly ENDMONTH_PROP As System.Reflection.PropertyInfo = GetType(DailyDemandRate).GetProperty(END_MON_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly DEMANDTYPE_PROP As System.Reflection.PropertyInfo = GetType(DailyDemandRate).GetProperty(DEM_TYPE_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly RATE_PROP As System.Reflection.PropertyInfo = GetType(DailyDemandRate).GetProperty(RATE_TAG, System.Type.EmptyTypes)

  ''' <summary>
  ''' Used in the serialization of this rate.
  ''' </summary>
  Private Const STRT_MON_TAG As String = "StartMonth"

  ''' <summary>
  ''' Used in the serialization of this rate.
  ''' </summary>
  Private Const END_MON_TAG As String = "EndMonth"

  ''' <summary>
  ''' Used in the serialization of this rate.
  ''' </summary>
  Private Const DEM_TYPE_TAG As String = "DemandType"

  ''' <summary>
  ''' Used in the serialization of this rate.
  ''' </summary>
  Private Const RATE_TAG As String = "Rate"

  ''' <summary>
  ''' Manages the logging entries for the Daily Demand Rate Class.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)
#End Region

#Region "Events"
  ''' <summary>
  ''' Handlers receive the proposed month before it is stored and may cancel it;
  ''' ChangeStartMonthCanceled is raised for the cancel.
  ''' </summary>
  Public Event ChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after rate start month changes
  ''' </summary>
  Public Event AfterChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after rate start month changed
  ''' </summary>
  Public Event ChangedStartMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after changing rate start month canceled
  '''   by a changing event handler.
  ''' </summary>
  Public Event ChangeStartMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))

  Public Event ChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after rate end month changes
  ''' </summary>
  Public Event AfterChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after rate end month changed
  ''' </summary>
  Public Event ChangedEndMonth As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))

  ''' <summary>
  '''   Event raised immediately after changing rate end month canceled
  '''   by a changing event handler.
  ''' </summary>
  Public Event ChangeEndMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))

  Public Event ChangingDemandType As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))

  ''' <summary>
  '''   Event raised immediately after rate demand type changes
  ''' </summary>
  Public Event AfterChangingDemandType As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))

  ''' <summary>
  '''   Event raised immediately after rate demand type changed
  ''' </summary>
  Public Event ChangedDemandType As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifiedValueWithUndoEventArgs(Of DemandTypeEnum))

  ''' <summary>
  '''   Event raised immediately after changing rate demand type canceled
  '''   by a changing event handler.
  ''' </summary>
  Public Event ChangeDemandTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyValueCanceledEventArgs(Of DemandTypeEnum))

  ''' <summary>
  ''' Handlers may cancel a proposed rate. This class subscribes its own handler to reject
  ''' negative values.
  ''' </summary>
  Public Event ChangingRate As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  '''   Event raised immediately after rate rate changes
  ''' </summary>
  Public Event AfterChangingRate As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  '''   Event raised immediately after rate rate changed
  ''' </summary>
  Public Event ChangedRate As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  '''   Event raised immediately after changing rate rate canceled
  '''   by a changing event handler.
  ''' </summary>
  Public Event ChangeRateCanceled As Common.Events.UtilFuncs.EventHandler(Of DailyDemandRate, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Attributes"
  ''' <summary>
  ''' Reference to the driver
  ''' </summary>
  Protected WithEvents myDriver As Driver
#End Region

#Region "Properties"
  ''' <summary>
  '''   Provide access to name of type of this object
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  '''   period start month
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property StartMonth() As MonthEnum
    Get
      Return _startMonth
    End Get
    Set(ByVal value As MonthEnum)
      ' Each plain assignment gets its own new UndoPack with an empty description.
      StartMonth(New UndoPack("")) = value
    End Set
  End Property
  Private _startMonth As MonthEnum
  ''' <summary>
  ''' The plain StartMonth setter calls this undo-aware setter by name, as the other undo-aware
  ''' setters are called.
  ''' </summary>
  Public WriteOnly Property [StartMonth](ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      ' Setting the current value skips the undo manager entirely, so no undo entry is recorded
      ' and no change events are raised.
      If (value <> Me._startMonth) Then
        ' Arguments are evaluated before the call, so Me.StartMonth in the description still
        ' reads the old month. The description shows the change from old to new display names.
        UndoManager.ExecuteUndoablePropertyChange(Of DailyDemandRate, MonthEnum)(Me, STRT_MON_TAG, _startMonth, value, ChangingStartMonthEvent, AfterChangingStartMonthEvent,
                                                                ChangedStartMonthEvent, ChangeStartMonthCanceledEvent,
                                                                Sub(s As String)
                                                                  Me.RaisePropertyChanged(s)
                                                                End Sub, STARTMONTH_PROP, "start month change",
                                                                Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Start Month", Me, Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(Me.StartMonth, "Name"), Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(value, "Name")), undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  '''   period End month
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property EndMonth() As MonthEnum
    Get
      Return _endMonth
    End Get
    Set(ByVal value As MonthEnum)
      ' Each plain assignment gets its own new UndoPack with an empty description.
      Me.EndMonth(New UndoPack("")) = value
    End Set
  End Property
  Private _endMonth As MonthEnum
  Public WriteOnly Property [EndMonth](ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      If (value <> Me._endMonth) Then
        UndoManager.ExecuteUndoablePropertyChange(Of DailyDemandRate, MonthEnum)(Me, END_MON_TAG, _endMonth, value, ChangingEndMonthEvent, AfterChangingEndMonthEvent,
                                                                ChangedEndMonthEvent, ChangeEndMonthCanceledEvent,
                                                                Sub(s As String)
                                                                  Me.RaisePropertyChanged(s)
                                                                End Sub, ENDMONTH_PROP, "end month change",
                                                                Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("End Month", Me, Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(Me.EndMonth, "Name"), Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(value, "Name")), undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  '''   demand type that for this rate
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property DemandType() As DemandTypeEnum
    Get
      Return _demandType
    End Get
    Set(ByVal value As DemandTypeEnum)
      ' Each plain assignment gets its own new UndoPack with an empty description.
      Me.DemandType(New UndoPack("")) = value
    End Set
  End Property
  Private _demandType As DemandTypeEnum
  Public WriteOnly Property [DemandType](ByVal undos As IUndoPack) As DemandTypeEnum
    Set(ByVal value As DemandTypeEnum)
      If (value <> Me._demandType) Then
        UndoManager.ExecuteUndoablePropertyChange(Of DailyDemandRate, DemandTypeEnum)(Me, DEM_TYPE_TAG, _demandType, value, ChangingDemandTypeEvent, AfterChangingDemandTypeEvent,
                                                                     ChangedDemandTypeEvent, ChangeDemandTypeCanceledEvent,
                                                                     Sub(s As String)
                                                                       Me.RaisePropertyChanged(s)
                                                                     End Sub, DEMANDTYPE_PROP, "demand type change",
                                                                     Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Demand Type", Me, Common.Util.UtilFuncs.GetEnumDisplayValue(Of DemandTypeEnum)(Me.DemandType, "Name"), Common.Util.UtilFuncs.GetEnumDisplayValue(Of DemandTypeEnum)(value, "Name")), undos, Nothing, True)
      End If
    End Set
  End Property

  ''' <summary>
  '''   level of demand ($/kW/day) (summer or winter)
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property Rate() As Double
    Get
      Return _rate
    End Get
    Set(ByVal value As Double)
      ' Each plain assignment gets its own new UndoPack with an empty description.
      Me.Rate(New UndoPack("")) = value
    End Set
  End Property
  Private _rate As Double
  ''' <summary>
  '''   Level of demand ($/kW/day) (summer or winter)
  ''' </summary>
  ''' <value>new value for rate</value>
  ''' <remarks>This setter supports undo</remarks>
  Public WriteOnly Property [Rate](ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      If (value <> Me._rate) Then
        ' The ChangingRate event passed here is also handled by me_ChangingRate in this class.
        ' That handler cancels the change when TestRate logs an error, so negative rates are
        ' refused at the point of change.
        UndoManager.ExecuteUndoablePropertyChange(Of DailyDemandRate, Double)(Me, RATE_TAG, _rate, value, ChangingRateEvent, AfterChangingRateEvent,
                                                             ChangedRateEvent, ChangeRateCanceledEvent,
                                                             Sub(s As String)
                                                               Me.RaisePropertyChanged(s)
                                                             End Sub, RATE_PROP, "rate change",
                                                             Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(RATE_TAG, Me, Me.Rate, value), undos, Nothing, True)
      End If
    End Set
  End Property
#End Region

#Region "Methods"
  ''' <summary>
  ''' Tests the specified value in the context of this entity's current state
  ''' and returns a log indicating whether the specified value is suitable or not.
  ''' </summary>
  ''' <param name="potential">The value to be tested</param>
  ''' <param name="errLog">If specified, the log to which errors found with the potential value are logged</param>
  ''' <returns>errLog, or if errLog was not specified, a new log containing the findings.</returns>
  Public Overridable Function TestRate(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Zero is allowed; only values strictly below 0 are logged. For example, -0.01 is logged and
    ' 0.0 is not.
    If (potential < 0.0R) Then LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry)

    Return errLog
  End Function

  ''' <summary>
  ''' Tests the value of the Rate property
  ''' </summary>
  ''' <param name="errLog">if specified, errors encountered during checking
  ''' are logged to it; if NULL a new log is created</param>
  ''' <returns>errLog, or if errLog was NULL, a new log detailing any errors
  ''' encountered</returns>
  Public Overridable Function CheckRate(Optional ByVal errLog As Log = Nothing) As Log
    ' This checks the stored value with the same rule used to vet proposed changes.
    Return TestRate(_rate, errLog)
  End Function

  ''' <summary>
  ''' Every direct install target throws ApplicationError. No overload here accepts a rate into a
  ''' Market, MSC or site.
  ''' </summary>
  Public Overrides Sub Install(ByVal into As Market,
                               Optional ByVal undos As IUndoPack = Nothing)
    Throw New ApplicationError("Cannot install a demand rate directly into a Market.")
  End Sub
  Public Overrides Sub Install(ByVal into As MicrogridSizingCapability,
                               Optional ByVal undos As IUndoPack = Nothing)
    Throw New ApplicationError("Cannot install a daily demand rate directly into an MSC.")
  End Sub
  Public Overrides Sub Install(ByVal into As Site,
                               Optional ByVal undos As IUndoPack = Nothing)
    Throw New ApplicationError("Cannot install a daily demand rate directly into a site.")
  End Sub

  ''' <summary>
  '''   Evaluates the usability of this market entity within its parent market.  
  ''' </summary>
  ''' <param name="errLog">if specified and not null then any errors detected 
  ''' 	in usability are logged to it</param>
  ''' <returns>If errLog was null a new log containing messages related to
  ''' 	usability problems</returns>
  ''' <remarks>Caller is expected NOT to modify the global message store</remarks>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' Base checks run first. The rate check then adds to the same log, so one log holds all
    ' findings.
    Return CheckRate(MyBase.VerifyUsability(errLog))
  End Function

  Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' Base prototypes come first and this class's are appended, so the list holds both.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub
  Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' Base entries are registered before this class's, matching the order in GetEntryPrototypes.
    MarketEntity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  '''   Checks the notes and string values of this entity and its sub-entities for
  '''   TODO notations.  If any are found, they are added to toDoLog if it is specified,
  '''   otherwise they are logged as warnings to the message store
  ''' </summary>
  ''' <param name="toDoLog">if specified, all logged tasks are logged here otherwise
  '''   they are logged as warnings to the message store</param>
  ''' <param name="ignoreCase">if True then case is ignored when looking for Todo
  '''   prefix; otherwise only "TODO" will match.</param>
  ''' <returns>toDoLog if specified, else a new Warning level log with each todo
  '''   reported as a warning</returns>
  Public Overridable Overloads Function CheckLineNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                               Optional ByVal ignoreCase As Boolean = True) As Log
    ' This class adds no notes of its own to scan, so the base entity check is the whole result.
    Return MyBase.CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  '''   Clones this object
  ''' </summary>
  ''' <returns>a clone of this object</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New DailyDemandRate(Me, copyUID)
  End Function

  Public Overrides Function Clone(ByVal forMG As Market, Optional ByVal copyUID As Boolean = False) As IMarketEntity
    Return New DailyDemandRate(Me, forMG, copyUID)
  End Function

  ''' <summary>
  '''   Reference comparison override
  ''' </summary>
  ''' <param name="obj">The entity to be compared to this entity by reference</param>
  ''' <returns>True if the reference contained in obj is this entity.  False
  '''   if they reference different objects or obj does not reference an
  '''   entity</returns>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If (obj Is Me) Then Return True
    Dim o As DailyDemandRate = TryCast(obj, DailyDemandRate)
    If (o Is Nothing) Then Return False
    ' Past the reference check, equality falls to the = operator. Two distinct rates with equal
    ' base data and equal months, demand type and rate therefore compare equal.
    Return (Me = o)
  End Function

  ''' <summary>
  '''   Overrides base class to support mapping of matches through idMap rather than
  '''   directly comparing UIDs<br></br>
  '''
  '''   Tests for data equivalence to the specified object using the specified
  '''   map to resolve UIDs to test for equivalent relationships.
  ''' </summary>
  ''' <param name="other">object against which this object will be tested for equivalence.</param>
  ''' <param name="idMap">a map of UID matches between this object and other</param>
  ''' <returns>True if other is non-nothing, of the same type or a sibling type as this object,
  ''' all data members equivalence and all relationships are determined equivalent using the supplied
  ''' map.</returns>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then Return True
    Dim o As DailyDemandRate = TryCast(other, DailyDemandRate)
    If (o Is Nothing) Then Return False
    ' Base data is compared through idMap. The local fields are then compared directly, since
    ' they hold no references.
    Return (MyBase.Equals(other, idMap) AndAlso
            o._startMonth = _startMonth AndAlso
            o._endMonth = _endMonth AndAlso
            o._demandType = _demandType AndAlso
            o._rate = _rate)
  End Function

  ''' <summary>
  ''' Non-GUID extended equality operator--should only check same-typed items or items derived
  ''' from this by data equivalence.
  ''' </summary>
  ''' <param name="other">the entity to be tested for data equivalence against
  '''   this entity</param>
  ''' <returns>True if inputs are data equivalent: all data members of the
  '''   same value</returns>
  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then Return True
    Dim o As DailyDemandRate = TryCast(other, DailyDemandRate)
    If (o Is Nothing) Then Return False
    ' The base check runs first; this class then adds months, demand type and rate. UIDs do not
    ' take part.
    Return (MyBase.NonGUIDEquals(other) AndAlso
            o._startMonth = _startMonth AndAlso
            o._endMonth = _endMonth AndAlso
            o._demandType = _demandType AndAlso
            o._rate = _rate)
  End Function

  Public Overloads Shared Operator =(ByVal o1 As DailyDemandRate,
                                     ByVal o2 As DailyDemandRate) As Boolean
    ' This also covers both operands being Nothing.
    If (o1 Is o2) Then Return True
    ' The casts make this call the Entity-level operator for the shared base data. Comparing as
    ' DailyDemandRate here would call this same operator again.
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
    Return (o1._startMonth = o2._startMonth AndAlso
            o1._endMonth = o2._endMonth AndAlso
            o1._demandType = o2._demandType AndAlso
            o1._rate = o2._rate)
  End Operator
  Public Overloads Shared Operator <>(ByVal o1 As DailyDemandRate,
                                     ByVal o2 As DailyDemandRate) As Boolean
    Return Not (o1 = o2)
  End Operator

  Public Overrides Function Serialize(ByVal typeTag As Object,
                                      ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As System.Version,
                                      Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Months and demand type are written as single bytes, so their enum values must stay within
    ' 0 to 255. The tags must match the ones read back in Deserialize.
    Call into.AddByte(STRT_MON_TAG, _startMonth)
    Call into.AddByte(END_MON_TAG, _endMonth)
    Call into.AddByte(DEM_TYPE_TAG, _demandType)
    Call into.AddDouble(RATE_TAG, _rate)
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object,
                                        ByVal from As IInputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Log = Nothing) As Log
    ' Base data is read first, in the same order Serialize writes it.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' A missing start month falls back to January, the same default the constructor uses.
    Me._startMonth = CType(Common.Serialization.UtilFuncs.ExtractByte(from, STRT_MON_TAG, MonthEnum.January, errLog, StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(MonthEnum.January, "Name")), MonthEnum)
    ' A missing end month falls back to December, so a rate with no stored months covers the
    ' whole year.
    Me._endMonth = CType(Common.Serialization.UtilFuncs.ExtractByte(from, END_MON_TAG, MonthEnum.December, errLog, StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of MonthEnum)(MonthEnum.December, "Name")), MonthEnum)
    ' A missing demand type falls back to Off_Peak, the constructor default.
    Me._demandType = CType(Common.Serialization.UtilFuncs.ExtractByte(from, DEM_TYPE_TAG, DemandTypeEnum.Off_Peak, errLog, StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of DemandTypeEnum)(DemandTypeEnum.Off_Peak, "Name")), DemandTypeEnum)
    ' A missing rate reads as 0, which passes the non-negative check.
    Me._rate = Common.Serialization.UtilFuncs.ExtractDouble(from, RATE_TAG, 0.0R, errLog, StringID, "")
    Return errLog
  End Function

  Private Sub me_ChangingRate(ByVal sender As DailyDemandRate, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRate
    ' Nothing is passed so each test starts a fresh log. Only errors found for the proposed
    ' value cancel the change.
    args.CancelIfErrors(TestRate(args.NewValue, Nothing))
  End Sub
#End Region

  Shared Sub New()
    ' VB runs the shared field initializers before this body, so the PropertyInfo fields are
    ' already set when the prototypes are built here.
    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(DailyDemandRate), False)
    LOGENTMGR.Prototype(ERRS.MISSING_START_MONTH) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                              "{0} of {1} does not have a first node assigned.",
                              "A line must connect two nodes.  If a node has not been assigned to the first node slot, this error will result.  This says nothing about the second node.  It may be assigned or may also be missing.",
                              New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.MISSING_END_MONTH) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                              "{0} of {1} does not have a second node assigned.",
                              "A line must connect two nodes.  If a node has not been assigned to the second node slot, this error will result.  This says nothing about the first node.  It may be assigned or may also be missing.",
                              New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.RATE_LT_0) =
      Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                              "Rate cannot have a negative value.",
                              "All rate values must be greater than or equal to 0.  Negative values are not allowed.",
                              New String() {})

    ' This runs after every prototype is set, so the assertion sees the complete set.
    LOGENTMGR.AssertEntityType(GetType(DailyDemandRate))
  End Sub

  Public Sub New(ByVal mg As Market)
    Me.New(mg, String.Empty)
  End Sub

  Public Sub New(ByVal mg As Market,
                 ByVal name As String)
    MyBase.New(mg, name)
    ' myDriver is declared WithEvents, so this assignment also connects any handlers declared
    ' for the driver.
    Me.myDriver = Driver.INSTANCE
    ' Start and end default to January and December, covering the full year. The rate stays at
    ' 0. These match the fallbacks in Deserialize.
    Me._startMonth = MonthEnum.January
    Me._endMonth = MonthEnum.December
    Me._demandType = DemandTypeEnum.Off_Peak
  End Sub

  ''' <summary>
  '''   Copy constructor
  ''' </summary>
  ''' <param name="copy">required - object to be copied</param>
  ''' <param name="copyUID">Optional data, default value is false.  If true, the cloned
  '''   object's UID will match the parent object's UID otherwise, the cloned object gets a unique UID</param>
  Public Sub New(ByVal copy As DailyDemandRate,
                 Optional ByVal copyUID As Boolean = False)
    ' copy.Market is read before any construction, so copy must not be Nothing.
    Me.New(copy, copy.Market, copyUID)
  End Sub

  ''' <summary>
  '''   Copy constructor
  ''' </summary>
  ''' <param name="copy">required - object to be copied</param>
  ''' <param name="forMG">required - the Market object into which the clone will be installed</param>
  ''' <param name="copyUID">Optional data, default value is false.  If true, the cloned
  '''   object's UID will match the parent object's UID otherwise, the cloned object gets a unique UID</param>
  Public Sub New(ByVal copy As DailyDemandRate,
                 ByVal forMG As Market,
                 Optional ByVal copyUID As Boolean = False)
    ' The base copies the shared entity data and sets the UID according to copyUID.
    MyBase.New(copy, forMG, copyUID)
    Me.myDriver = Driver.INSTANCE
    ' Fields are copied directly, so cloning raises no change events and records no undo
    ' entries.
    Me._startMonth = copy._startMonth
    Me._endMonth = copy._endMonth
    Me._demandType = copy._demandType
    Me._rate = copy._rate
  End Sub

End Class
