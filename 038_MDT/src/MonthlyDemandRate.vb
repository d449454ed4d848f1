Imports MDT.ExtensionMethods
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.ExtensionMethods
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Units
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection

''' <summary>
''' Deprecated.  Do not use.
''' </summary>
<TypeNameAttribute("monthly demand rate")>
Public Class MonthlyDemandRate : Inherits MarketEntity
  'reminder: these error constants must stay in sync with the prototypes registered in LOGENTMGR
  Private Enum ERRS
    ''' <summary>
    ''' The implicit values 0, 1 and 2 are the keys used by LOGENTMGR.Prototype and AddEntryIf.
    ''' Reordering the members changes which prototype each error uses.
    ''' </summary>
    MISSING_START_MONTH
    MISSING_END_MONTH
    RATE_LT_0
  End Enum

  ''' <summary>
  ''' GetProperty is given System.Type.EmptyTypes because each property also has a one-argument
  ''' WriteOnly overload that takes an IUndoPack. The name alone would then match two properties
  ''' and throw AmbiguousMatchException, so the empty list picks the parameterless property.
  ''' </summary>
  Private Shared ReadOnly STARTMONTH_PROP As PropertyInfo = GetType(MonthlyDemandRate).GetProperty(STRT_MON_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly ENDMONTH_PROP As PropertyInfo = GetType(MonthlyDemandRate).GetProperty(END_MON_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly DEMANDTYPE_PROP As PropertyInfo = GetType(MonthlyDemandRate).GetProperty(DEM_TYPE_TAG, System.Type.EmptyTypes)
  Private Shared ReadOnly RATE_PROP As PropertyInfo = GetType(MonthlyDemandRate).GetProperty(RATE_TAG, System.Type.EmptyTypes)

  ''' <summary>
  ''' Standard issues raised in IDebuggable's output log.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(MonthlyDemandRate), False)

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
    ' This runs after all prototypes are registered, so it checks the completed set for this
    ' entity type.
    LOGENTMGR.AssertEntityType(GetType(MonthlyDemandRate))
  End Sub


  'reminder: these must be unique within the object and must NEVER change
  Private Const STRT_MON_TAG As String = "StartMonth"
  ''' <summary>
  ''' Each tag is used twice: as the archive key in Serialize and Deserialize, and as the property
  ''' name looked up by reflection in the shared fields above. Renaming either the tag or its
  ''' property breaks that lookup or existing saved data.
  ''' </summary>
  Private Const END_MON_TAG As String = "EndMonth"
  Private Const DEM_TYPE_TAG As String = "DemandType"
  Private Const RATE_TAG As String = "Rate"

  Public Event ChangingStartMonth As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of MonthEnum))
  Public Event AfterChangingStartMonth As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of MonthEnum))
  Public Event ChangedStartMonth As EventHandler(Of MonthlyDemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
  Public Event ChangeStartMonthCanceled As EventHandler(Of MonthlyDemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))
  Public Event ChangingEndMonth As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of MonthEnum))
  Public Event AfterChangingEndMonth As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of MonthEnum))
  Public Event ChangedEndMonth As EventHandler(Of MonthlyDemandRate, ModifiedValueWithUndoEventArgs(Of MonthEnum))
  Public Event ChangeEndMonthCanceled As EventHandler(Of MonthlyDemandRate, ModifyValueCanceledEventArgs(Of MonthEnum))
  Public Event ChangingDemandType As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))
  Public Event AfterChangingDemandType As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of DemandTypeEnum))
  Public Event ChangedDemandType As EventHandler(Of MonthlyDemandRate, ModifiedValueWithUndoEventArgs(Of DemandTypeEnum))
  Public Event ChangeDemandTypeCanceled As EventHandler(Of MonthlyDemandRate, ModifyValueCanceledEventArgs(Of DemandTypeEnum))
  Public Event ChangingRate As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingRate As EventHandler(Of MonthlyDemandRate, ModifyingValueEventArgs(Of Double))
  Public Event ChangedRate As EventHandler(Of MonthlyDemandRate, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeRateCanceled As EventHandler(Of MonthlyDemandRate, ModifyValueCanceledEventArgs(Of Double))

  Public Sub New(ByVal mg As Market)
    Me.New(mg, String.Empty)
  End Sub

  ''' <summary>
  ''' Constructs a MonthlyDemandRate so that it is installed in the given Market with the given name.
  ''' </summary>
  ''' <param name="mg">The market that will house the rate.</param>
  ''' <param name="name">The new rate's name.</param>
  ''' <exception cref="System.ArgumentNullException"><paramref name="mg"/> and/or <paramref name="name"/> are null.</exception>
  ''' <exception cref="System.InvalidOperationException"><paramref name="name"/> is already in use in <paramref name="mg"/>.</exception>
  Public Sub New(ByVal mg As Market, ByVal name As String)
    MyBase.New(mg, name)
    ' TestRate reads myDriver.LogEntryRegistry, so myDriver must be set in every constructor.
    ' The copy constructor does not chain through this one and sets it again itself.
    myDriver = Driver.INSTANCE
    ' These defaults match the fallbacks in Deserialize: January, December, Off_Peak, and a rate
    ' of 0 from the Double default. Keep the two places the same.
    _startMonth = MonthEnum.January
    _endMonth = MonthEnum.December
    _demandType = DemandTypeEnum.Off_Peak
  End Sub

  ''' <summary>
  ''' Basic copy constructor.  Constructs a MonthlyDemandRate with the specified copy's state.
  ''' </summary>
  ''' <param name="copy">The MonthlyDemandRate to copy.</param>
  ''' <param name="copyUID">optional -- defaults to <c>False</c>
  ''' <para>If <c>True</c>, then this clone's UID and hence its ID key will be as well.  
  ''' Otherwise, this object's UID will be initialized to the default.</para></param>
  Public Sub New(ByVal copy As MonthlyDemandRate, Optional ByVal copyUID As Boolean = False)
    ' The copy stays in the source's market, so its name must be able to coexist there according
    ' to the base constructor's rules.
    Me.New(copy, copy.Market, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor.  Constructs a MonthlyDemandRate as a copy of the specified one
  ''' for the specified Market.
  ''' </summary>
  ''' <param name="copy">The MonthlyDemandRate to copy.</param>
  ''' <param name="forMG">The Market that will be home to the new MonthlyDemandRate.</param>
  ''' <param name="copyUID">optional -- defaults to <c>False</c>
  ''' <para>If <c>True</c>, then this clone's UID and hence its ID key will be as well.  
  ''' Otherwise, this object's UID will be initialized to the default.</para></param>
  ''' <exception cref="System.ArgumentNullException"><paramref name="copy"/> or 
  ''' <paramref name="forMG"/> are null.</exception>
  Public Sub New(ByVal copy As MonthlyDemandRate, ByVal forMG As Market, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forMG, copyUID)

    myDriver = Driver.INSTANCE
    ' The fields are copied directly, which skips the undo machinery and raises no change
    ' events, since the object is still being built.
    _startMonth = copy._startMonth
    _endMonth = copy._endMonth
    _demandType = copy._demandType
    _rate = copy._rate
  End Sub

  Protected WithEvents myDriver As Driver

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me)
    End Get
  End Property

  Private _startMonth As MonthEnum
  <EventAffiliatedValue>
  Public Property StartMonth() As MonthEnum
    Get
      Return _startMonth
    End Get
    Set(ByVal value As MonthEnum)
      ' The plain setter passes a new UndoPack to the undoable overload, so both paths run the
      ' same events and cancellation.
      Me.StartMonth(New UndoPack) = value
    End Set
  End Property
  Public WriteOnly Property StartMonth(ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      ' An unchanged value returns early, so no undo entry is recorded and no Changing or
      ' Changed events are raised.
      If value <> _startMonth Then
        UndoManager.ExecuteUndoablePropertyChange(Me, STRT_MON_TAG, _startMonth, value,
                                                  ChangingStartMonthEvent, AfterChangingStartMonthEvent,
                                                  ChangedStartMonthEvent, ChangeStartMonthCanceledEvent,
                                                  Sub(s) RaisePropertyChanged(s), STARTMONTH_PROP,
                                                  "start month change",
                                                  Common.Entities.UtilFuncs.BuildChangeDescription(Of MonthEnum)("Start Month",
                                                                                       Me, Me.StartMonth, value),
                                                  undos)
      End If
    End Set
  End Property

  Private _endMonth As MonthEnum
  <EventAffiliatedValue>
  Public Property EndMonth() As MonthEnum
    Get
      Return _endMonth
    End Get
    Set(ByVal value As MonthEnum)
      Me.EndMonth(New UndoPack) = value
    End Set
  End Property
  Public WriteOnly Property EndMonth(ByVal undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      If value <> _endMonth Then
        UndoManager.ExecuteUndoablePropertyChange(Me, END_MON_TAG, _endMonth, value,
                                                  ChangingEndMonthEvent, AfterChangingEndMonthEvent, 
                                                  ChangedEndMonthEvent, ChangeEndMonthCanceledEvent,
                                                  Sub(s) RaisePropertyChanged(s), ENDMONTH_PROP,
                                                  "end month change",
                                                  Common.Entities.UtilFuncs.BuildChangeDescription(Of MonthEnum)("End Month", Me, Me.EndMonth, value),
                                                  undos)
      End If
    End Set
  End Property

  Private _demandType As DemandTypeEnum
  <EventAffiliatedValue>
  Public Property DemandType() As DemandTypeEnum
    Get
      Return _demandType
    End Get
    Set(ByVal value As DemandTypeEnum)
      Me.DemandType(New UndoPack) = value
    End Set
  End Property
  Public WriteOnly Property DemandType(ByVal undos As IUndoPack) As DemandTypeEnum
    Set(ByVal value As DemandTypeEnum)
      If value <> _demandType Then
        UndoManager.ExecuteUndoablePropertyChange(Me, DEM_TYPE_TAG, _demandType, value,
                                                  ChangingDemandTypeEvent, AfterChangingDemandTypeEvent, 
                                                  ChangedDemandTypeEvent, ChangeDemandTypeCanceledEvent,
                                                  Sub(s) RaisePropertyChanged(s), DEMANDTYPE_PROP,
                                                  "demand type change",
                                                  Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Demand Type", Me, GetEnumDisplayValue(Me.DemandType), GetEnumDisplayValue(value)),
                                                  undos)
      End If
    End Set
  End Property

  Private _rate As Double
  <EventAffiliatedValue>
  Public Property Rate() As Double
    Get
      Return _rate
    End Get
    Set(ByVal value As Double)
      Me.Rate(New UndoPack) = value
    End Set
  End Property
  Public WriteOnly Property Rate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' This is an exact Double comparison. A value that differs only in the last bit still
      ' counts as a change and is recorded for undo.
      If value <> _rate Then
        UndoManager.ExecuteUndoablePropertyChange(Of MonthlyDemandRate, Double)(Me, RATE_TAG, _rate, value,
                                                                                ChangingRateEvent, AfterChangingRateEvent,
                                                                                ChangedRateEvent, ChangeRateCanceledEvent,
                                                                                Sub(s) RaisePropertyChanged(s), RATE_PROP,
                                                                                RATE_TAG,
                                                                                Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("rate", Me, _rate, value),
                                                                                undos)
      End If
    End Set
  End Property

#Region "Relationship validity"
  ''' <summary>
  ''' Checks this rate's validity, raising messages for any problems found.
  ''' </summary>
  ''' <param name="errLog">optional -- defaults to <c>Nothing</c>
  ''' <para>The issue log to which to write any issues.  If <c>Nothing</c> then no issues will be logged.</para></param>
  ''' <returns>an IssueLog containing any errors or warnings raised</returns>
  Public Overridable Function CheckRate(Optional ByVal errLog As Log = Nothing) As Log
    Return Me.TestRate(_rate, errLog)
  End Function

  ''' <summary>
  ''' Tests a potential rate value (but does not apply it) and writes any errors related to it to the given log.
  ''' </summary>
  ''' <param name="potential">The potential new value for the rate.</param>
  ''' <param name="errLog">optional -- defaults to <c>Nothing</c>.
  ''' <para>The problems with the given potential value, if any, will be logged to this.
  ''' If <c>Nothing</c> then a new log with all relevant messages will be created instead.</para></param>
  ''' <returns>an IssueLog prepopulated with errors and warning messages related to 
  ''' the given value, or a brand new log if applicable</returns>
  Public Overridable Function TestRate(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Only strictly negative values are errors, so a rate of 0 is accepted.
    If potential < 0 Then _
      LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, myDriver.LogEntryRegistry)

    ' The log is returned so the caller receives the same log that ValidateLog and AddEntryIf
    ' worked with.
    Return errLog
  End Function
#End Region

#Region "Installation"
  ''' <summary>
  ''' Installation always fails. Instances can still be built, copied, compared and loaded, but
  ''' never installed.
  ''' </summary>
  Public Overrides Sub Install(ByVal into As Market, Optional ByVal undos As IUndoPack = Nothing)
    Throw New ApplicationError("Monthly Demand Rate is deprecated")
  End Sub

  Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
    ' This forwards to the Market overload, so it always throws the deprecation error. Because
    ' into.Market is read first, a Nothing argument raises NullReferenceException instead.
    Install(into.Market, undos)
  End Sub

  Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
    Throw New ApplicationError("Cannot install an electricity rate directly into a site.")
  End Sub
#End Region

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The base checks run first, and the rate check adds to the same log. An empty result
    ' therefore means both levels passed.
    Return CheckRate(MyBase.VerifyUsability(errLog))
  End Function

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' The base prototypes come first, followed by this class's own entries.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    MarketEntity.RegisterAllLogEntries(reg)
    ' The base class registers its entries before this class's entries are added to the same
    ' registry.
    LOGENTMGR.RegisterAllEntries(Of String)(reg)

    'no action needed for anything in MonthlyDemandRate below the level of MarketEntity
  End Sub

  Public Overridable Function CheckLineNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                  Optional ByVal ignoreCase As Boolean = True) As Log
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

#Region "Copying"
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    'RATIONALE: shallow copies have got to have a Microgrid other than the shallow source's; deep copies have to be allowed 
    'the same Microgrid (and if the deep is done via copy-ctor or data contract this will be changed.)
    Return New MonthlyDemandRate(Me, copyUID)
  End Function

  ''' <summary>
  ''' This clone is placed in forMG instead of the source's market.
  ''' </summary>
  Public Overrides Function Clone(ByVal forMG As Market, Optional ByVal copyUID As Boolean = False) As IMarketEntity
    Return New MonthlyDemandRate(Me, forMG, copyUID)
  End Function
#End Region

#Region "Equality"
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim mdr As MonthlyDemandRate = TryCast(obj, MonthlyDemandRate)
    ' Value equality is delegated to the = operator. The reference check above avoids that work
    ' when both refer to the same object.
    Return mdr IsNot Nothing AndAlso Me = mdr
  End Function

  ''' <summary>
  ''' Determines value equality w.r.t. another entity and ID cross-mapping,
  ''' using MonthlyDemandRate's necessary conditions for equality.
  ''' </summary>
  ''' <param name="other">Any entity.</param>
  ''' <param name="idMap">a one-to-one, onto map from GUIDs in this
  ''' rate's parent to those of <paramref name="other"/>'s parent
  ''' and from the tree of objects rooted at this object to those rooted at
  ''' <paramref name="other"/></param>
  ''' <returns><c>True</c> if this MonthlyDemandRate and <paramref name="other"/>
  ''' are necessarily equal w.r.t. <paramref name="idMap"/>; <c>False</c> otherwise.</returns>
  ''' <exception cref="System.ArgumentNullException"> if <paramref name="other"/> or
  ''' <paramref name="idMap"/> is <c>Nothing</c>.</exception>
  ''' <exception cref="InvalidArgumentException">if <paramref name="idMap"/> has information
  ''' that contradicts what the code has discovered about the equality of 
  ''' two GUID-associated values.</exception>
  ''' <remarks>This supersets IEntity.Equals(ICloneable) by adding the condition that the
  ''' rates both have the same properties' values.</remarks>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim mdr As MonthlyDemandRate = TryCast(other, MonthlyDemandRate)
    If mdr Is Nothing Then Return False

    ' The type is checked before the base comparison so that an unrelated entity is rejected
    ' without consulting idMap.
    If Not MyBase.Equals(other, idMap) Then Return False

    ' These four fields are the same ones compared in NonGUIDEquals and the = operator. A new
    ' field must be added to all three places.
    Return mdr._startMonth = _startMonth AndAlso
           mdr._endMonth = _endMonth AndAlso
           mdr._demandType = _demandType AndAlso
           mdr._rate = _rate
  End Function

  ''' <summary>
  ''' Analyzes this MonthlyDemandRate's and <paramref name="other"/>'s properties' values
  ''' to determine weak equality (i.e. equality of value instead of reference).
  ''' </summary>
  ''' <param name="other">any identified object</param>
  ''' <returns><c>True</c> if the basic conditions for equality hold, <c>False</c> otherwise</returns>
  ''' <remarks>This supersets IUniquelyIdentified.Equals(IUniquelyIdentified) by adding the condition that the
  ''' rates both have the same properties' values.</remarks>
  Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim mdr As MonthlyDemandRate = TryCast(other, MonthlyDemandRate)
    If mdr Is Nothing Then Return False

    If Not MyBase.NonGUIDEquals(other) Then Return False

    Return mdr._startMonth = _startMonth AndAlso
           mdr._endMonth = _endMonth AndAlso
           mdr._demandType = _demandType AndAlso
           mdr._rate = _rate
  End Function

  Public Overloads Shared Operator =(ByVal o1 As MonthlyDemandRate, ByVal o2 As MonthlyDemandRate) As Boolean
    'Note on value equality; these conditions are necessary for obvious reasons, and they are sufficient because
    'MonthlyDemandRates are partitioned by parent market in certain scenarios that test for value equality 
    '(they key off of the parent and then test rates against each other using this operator for removed/added/changed status.)
    'Without this partitioning it would be necessary to add a check on the parent.
    If o1 Is o2 Then Return True
    ' The Entity operator compares the base state. Only after it matches are this class's four
    ' fields compared.
    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

    Return o1._startMonth = o2._startMonth AndAlso
           o1._endMonth = o2._endMonth AndAlso
           o1._demandType = o2._demandType AndAlso
           o1._rate = o2._rate
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As MonthlyDemandRate, ByVal o2 As MonthlyDemandRate) As Boolean
    ' This is defined through = so the two operators can never disagree.
    Return Not o1 = o2
  End Operator
#End Region

#Region "Serialization"
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Months and demand type are stored as single bytes, so their enum values must stay within 0
    ' to 255. Each field is keyed by its tag.
    into.AddByte(STRT_MON_TAG, _startMonth)
    into.AddByte(END_MON_TAG, _endMonth)
    into.AddByte(DEM_TYPE_TAG, _demandType)
    into.AddDouble(RATE_TAG, _rate)

    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Common.Logging.Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The base state is restored first. Any missing field falls back to the constructor default,
    ' and the problem is recorded in errLog under this entity's StringID.
    _startMonth = ExtractByte(from, STRT_MON_TAG, MonthEnum.January, errLog, StringID, GetEnumDisplayValue(MonthEnum.January))
    _endMonth = ExtractByte(from, END_MON_TAG, MonthEnum.December, errLog, StringID, GetEnumDisplayValue(MonthEnum.December))
    _demandType = ExtractByte(from, DEM_TYPE_TAG, DemandTypeEnum.Off_Peak, errLog, StringID, GetEnumDisplayValue(DemandTypeEnum.Off_Peak))
    ' A missing rate loads as 0, which passes TestRate. Loading bypasses the ChangingRate check,
    ' so a stored negative rate is kept as it is.
    _rate = ExtractDouble(from, RATE_TAG, 0, errLog, StringID)

    Return errLog
  End Function
#End Region

  Private Sub me_ChangingRate(ByVal sender As MonthlyDemandRate, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRate
    ' A change is cancelled whenever TestRate logs any error, so a negative rate never reaches
    ' _rate through the Rate setters. Deserialize and the copy constructor write _rate directly
    ' and skip this handler, so VerifyUsability is the check that catches those values.
    args.CancelIfErrors(Me.TestRate(args.NewValue))
  End Sub
End Class
