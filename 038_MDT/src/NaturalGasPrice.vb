' Holds a natural gas rate that applies from a start month through an end month, as an entity
' owned by a Market. Each public setter sends its value through the base UndoManager, which
' receives the matching Changing, AfterChanging, Changed and Canceled events. A handler on
' ChangingRate runs TestRate on the proposed value, so a negative rate is canceled before it is
' stored. Validation, cloning, equality and archive I/O each call the MarketEntity base first and
' then handle the three fields. Log prototypes are set up once in the shared constructor and used
' by the check functions.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "Imports Statements"

Imports MDT.MDTUTIL.TYPECONV

Imports Common

Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs

#End Region

#Region "Enumerations"

#End Region

<TypeName("natural gas price")>
Public Class NaturalGasPrice
  Inherits MarketEntity

#Region "Shared Variables"

#Region "Event Property Backers"

#Region "ChangingStartMonth"

  ''' <summary>
  ''' The four StartMonth events are not raised directly in this class. Their backing delegates are
  ''' handed to ExecuteUndoablePropertyChange in the indexed StartMonth setter.
  ''' </summary>
  Public Event ChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of MonthEnum))

#End Region

#Region "AfterChangingStartMonth"

  Public Event AfterChangingStartMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of MonthEnum))

#End Region

#Region "ChangedStartMonth"

  Public Event ChangedStartMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifiedValueWithUndoEventArgs(Of MonthEnum))

#End Region

#Region "ChangeStartMonthCanceled"

  Public Event ChangeStartMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyValueCanceledEventArgs(Of MonthEnum))

#End Region

#Region "ChangingEndMonth"

  Public Event ChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of MonthEnum))

#End Region

#Region "AfterChangingEndMonth"

  Public Event AfterChangingEndMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of MonthEnum))

#End Region

#Region "ChangedEndMonth"

  Public Event ChangedEndMonth As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifiedValueWithUndoEventArgs(Of MonthEnum))

#End Region

#Region "ChangeEndMonthCanceled"

  Public Event ChangeEndMonthCanceled As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyValueCanceledEventArgs(Of MonthEnum))

#End Region

#Region "ChangingRate"

  Public Event ChangingRate As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of Double))

#End Region

#Region "AfterChangingRate"

  Public Event AfterChangingRate As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyingValueEventArgs(Of Double))

#End Region

#Region "ChangedRate"

  Public Event ChangedRate As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifiedValueWithUndoEventArgs(Of Double))

#End Region

#Region "ChangeRateCanceled"

  Public Event ChangeRateCanceled As Common.Events.UtilFuncs.EventHandler(Of NaturalGasPrice, ModifyValueCanceledEventArgs(Of Double))

#End Region

#End Region

  ''' <summary>
  ''' GetProperty is called with Type.EmptyTypes so that it picks the parameterless StartMonth
  ''' property and not the indexed StartMonth(undos) overload of the same name. The same applies to
  ''' the two fields below.
  ''' </summary>
  Private Shared ReadOnly STARTMONTH_PROP As System.Reflection.PropertyInfo = GetType(NaturalGasPrice).GetProperty(STRT_MON_TAG, Type.EmptyTypes)
  Private Shared ReadOnly ENDMONTH_PROP As System.Reflection.PropertyInfo = GetType(NaturalGasPrice).GetProperty(END_MON_TAG, Type.EmptyTypes)
  Private Shared ReadOnly RATE_PROP As System.Reflection.PropertyInfo = GetType(NaturalGasPrice).GetProperty(RATE_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' Keys log prototypes by the integer value of ERRS. It is filled in by the shared constructor
  ''' and read by TestRate, GetEntryPrototypes and RegisterAllLogEntries.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(NaturalGasPrice), False)

  ''' <summary>
  ''' These tags are the property names for reflection, the change names passed to the undo manager
  ''' and the archive keys. Renaming one affects all three, and existing archives would then fall
  ''' back to defaults on load.
  ''' </summary>
  Private Const STRT_MON_TAG As String = "StartMonth"
  Private Const END_MON_TAG As String = "EndMonth"
  Private Const RATE_TAG As String = "Rate"

#End Region

#Region "Events"

#End Region

#Region "Security Related"

#End Region

#Region "Delegates and States"

  ''' <summary>
  ''' Keys for the prototypes registered in the shared constructor. Of these, TestRate only adds
  ''' RATE_LT_0.
  ''' </summary>
  Private Enum ERRS
    MISSING_START_MONTH
    MISSING_END_MONTH
    RATE_LT_0
  End Enum

#End Region

#Region "Published Structures"

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Runs once before the class is first used. It fills LOGENTMGR with one prototype per ERRS
  ''' value, each with its message format, explanation and argument descriptions, and then asserts
  ''' the manager's entity type.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.MISSING_START_MONTH) = Common.Logging.UtilFuncs.MakePrototype(CType(9, LogCategories),
                                                                                           "{0} of {1} does not have a first node assigned.",
                                                                                           "A line must connect two nodes.  If a node has not been assigned to the first node slot, this error will result.  This says nothing about the second node.  It may be assigned or may also be missing.",
                                                                                           New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.MISSING_END_MONTH) = Common.Logging.UtilFuncs.MakePrototype(CType(9, LogCategories),
                                                                                         "{0} of {1} does not have a second node assigned.",
                                                                                         "A line must connect two nodes.  If a node has not been assigned to the second node slot, this error will result.  This says nothing about the first node.  It may be assigned or may also be missing.",
                                                                                         New String() {"The type and name of this line.", "The type and name of the owner of this line."})
    LOGENTMGR.Prototype(ERRS.RATE_LT_0) = Common.Logging.UtilFuncs.MakePrototype(CType(9, LogCategories),
                                                                                 "Rate cannot have a negative value.",
                                                                                 "All rate values must be greater than or equal to 0.  Negative values are not allowed.",
                                                                                 New String() {})
    LOGENTMGR.AssertEntityType(GetType(NaturalGasPrice))
  End Sub

  ''' <summary>
  ''' Creates an unnamed price by passing an empty name to the two-argument constructor.
  ''' </summary>
  Public Sub New(mg As Market)
    Call Me.New(mg, String.Empty)
  End Sub

  Public Sub New(mg As Market,
                 name As String)
    MyBase.New(mg, name)

    ' A new price covers the whole year by default. The rate keeps the Double default of 0.0,
    ' which passes TestRate.
    Me._startMonth = MonthEnum.January
    Me._endMonth = MonthEnum.December

  End Sub

  ''' <summary>
  ''' Copies into the same market as the source by passing copy.Market to the three-argument
  ''' constructor.
  ''' </summary>
  Public Sub New(copy As NaturalGasPrice,
                 Optional copyUID As Boolean = False)
    Call Me.New(copy, copy.Market, copyUID)
  End Sub

  Public Sub New(copy As NaturalGasPrice,
                 forMG As Market,
                 Optional copyUID As Boolean = False)
    ' The base copies the entity identity, keeping the unique ID only when copyUID is True. The
    ' fields below are then assigned directly, so no change events fire and no undo entries are
    ' recorded.
    MyBase.New(copy, forMG, copyUID)

    Me._startMonth = copy._startMonth
    Me._endMonth = copy._endMonth
    Me._rate = copy._rate

  End Sub

#End Region

#Region "Properties"

#Region "Attributes"

#Region "TypeName"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

#End Region

#Region "StartMonth"

  <EventAffiliatedValue>
  Public Property StartMonth As MonthEnum
    Get
      Return Me._startMonth
    End Get
    Set(value As MonthEnum)
      ' Wraps each plain assignment in a new UndoPack. This way even a direct assignment takes the
      ' undoable, event-raising path.
      Me.StartMonth(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Gives ExecuteUndoablePropertyChange the current and proposed month, the four StartMonth
  ''' events, a callback that raises PropertyChanged, the PropertyInfo and a readable description.
  ''' The description is built from the display names of the old and new months, so it is computed
  ''' before the value changes.
  ''' </summary>
  Public WriteOnly Property StartMonth(undos As IUndoPack) As MonthEnum
    Set(ByVal value As MonthEnum)
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of NaturalGasPrice, MonthEnum)(Me,
                                                                                        STRT_MON_TAG,
                                                                                        Me._startMonth,
                                                                                        value,
                                                                                        Me.ChangingStartMonthEvent,
                                                                                        Me.AfterChangingStartMonthEvent,
                                                                                        Me.ChangedStartMonthEvent,
                                                                                        Me.ChangeStartMonthCanceledEvent,
                                                                                        Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                                        STARTMONTH_PROP,
                                                                                        "start month change",
                                                                                        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Start Month",
                                                                                                                                                  Me,
                                                                                                                                                  GetEnumDisplayValue(Of MonthEnum)(Me.StartMonth, "Name"),
                                                                                                                                                  GetEnumDisplayValue(Of MonthEnum)(value, "Name")),
                                                                                        undos,
                                                                                        Nothing,
                                                                                        True)
    End Set
  End Property

  Private _startMonth As MonthEnum

#End Region

#Region "EndMonth"

  <EventAffiliatedValue>
  Public Property EndMonth As MonthEnum
    Get
      Return Me._endMonth
    End Get
    Set(value As MonthEnum)
      Me.EndMonth(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Returns at once when the value equals the stored end month. For example, setting December on a
  ''' new price records no undo step and raises no events.
  ''' </summary>
  Public WriteOnly Property EndMonth(undos As IUndoPack) As MonthEnum
    Set(value As MonthEnum)
      If Not value = Me._endMonth Then
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of NaturalGasPrice, MonthEnum)(Me,
                                                                                          END_MON_TAG,
                                                                                          Me._endMonth,
                                                                                          value,
                                                                                          Me.ChangingEndMonthEvent,
                                                                                          Me.AfterChangingEndMonthEvent,
                                                                                          Me.ChangedEndMonthEvent,
                                                                                          Me.ChangeEndMonthCanceledEvent,
                                                                                          Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                                          ENDMONTH_PROP,
                                                                                          "end month change",
                                                                                          Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("End Month",
                                                                                                                                                    Me,
                                                                                                                                                    GetEnumDisplayValue(Of MonthEnum)(Me.EndMonth, "Name"),
                                                                                                                                                    GetEnumDisplayValue(Of MonthEnum)(value, "Name")),
                                                                                          undos,
                                                                                          Nothing,
                                                                                          True)
      End If
    End Set
  End Property

  Private _endMonth As MonthEnum

#End Region

#Region "Rate"

  <EventAffiliatedValue>
  Public Property Rate As Double
    Get
      Return Me._rate
    End Get
    Set(value As Double)
      ' Same wrapping as StartMonth: each plain assignment gets a fresh UndoPack.
      Me.Rate(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property Rate(undos As IUndoPack) As Double
    Set(value As Double)
      ' Equal rates are skipped, but the comparison is an exact Double test. A NaN value never
      ' equals the stored rate, so NaN always goes through the change path.
      If Not value = Me._rate Then
        ' ExecuteUndoablePropertyChange raises ChangingRate. me_ChangingRate handles that event
        ' and can cancel a negative value here before it reaches _rate.
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of NaturalGasPrice, Double)(Me,
                                                                                       RATE_TAG,
                                                                                       Me._rate,
                                                                                       value,
                                                                                       Me.ChangingRateEvent,
                                                                                       Me.AfterChangingRateEvent,
                                                                                       Me.ChangedRateEvent,
                                                                                       Me.ChangeRateCanceledEvent,
                                                                                       Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                                       RATE_PROP,
                                                                                       RATE_TAG,
                                                                                       Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("rate",
                                                                                                                                                 Me,
                                                                                                                                                 Me._rate,
                                                                                                                                                 value),
                                                                                       undos,
                                                                                       Nothing,
                                                                                       True)
      End If
    End Set
  End Property

  Private _rate As Double

#End Region

#End Region

#Region "Auxiliary"

#End Region

#Region "Utility Objects"

  ''' <summary>
  ''' Holds the shared Driver singleton. The file declares no Handles clause for its events.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region

#End Region

#Region "Functions"

#Region "Check Functions"

#Region "Rate"

  ''' <summary>
  ''' Validates the stored rate by handing it to TestRate. This lets the same rule serve both stored
  ''' and proposed values.
  ''' </summary>
  Public Overridable Function CheckRate(Optional errLog As Log = Nothing) As Log
    Return Me.TestRate(Me._rate, errLog)
  End Function

  ''' <summary>
  ''' Adds a RATE_LT_0 entry to the log when the value is below zero and returns the log. Zero
  ''' itself is allowed: 0.0 adds nothing, while -0.01 adds one entry. The entry is looked up
  ''' through Driver.LogEntryRegistry.
  ''' </summary>
  Public Overridable Function TestRate(potential As Double, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If potential < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry)
    End If
    Return errLog
  End Function

#End Region

  ''' <summary>
  ''' Hands the to-do scan of this entity's notes to CheckEntityNotesForToDos, passing the log and
  ''' the case setting through unchanged.
  ''' </summary>
  Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

#End Region

#Region "Load Functions"

  ''' <summary>
  ''' Renames the price with GenerateTempName, checked against the target market's NaturalGasPrices,
  ''' and only then adds it. This order means the collection receives the final name and the add is
  ''' recorded in the given undo pack.
  ''' </summary>
  Public Overrides Sub Install(into As Market, Optional undos As IUndoPack = Nothing)
    Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of NaturalGasPrice)(Me.StringID, 1, into.NaturalGasPrices, True, False)
    into.NaturalGasPrices.Add(Me, undos)
  End Sub

  ''' <summary>
  ''' A sizing capability is installed through the Market it holds, so the price ends up in that
  ''' market's NaturalGasPrices.
  ''' </summary>
  Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)
    Me.Install(into.Market, undos)
  End Sub

  ''' <summary>
  ''' Always throws. A price can only be placed in a market or reached through one.
  ''' </summary>
  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    Throw New ApplicationError("Cannot install a natural gas price directly into a site.")
  End Sub

#End Region

#Region "Population Functions"

#End Region

#Region "Unload Functions"

#End Region

#Region "Usability Verification"

  ''' <summary>
  ''' Runs the base checks first and then passes their log to CheckRate, so rate errors are added to
  ''' the same log. Beyond the base checks, only the rate is checked here.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

    Return Me.CheckRate(MyBase.VerifyUsability(errLog))

  End Function

  ''' <summary>
  ''' Lists the base prototypes before this class's own, giving callers the full set for the
  ''' inheritance chain.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

#End Region

#Region "Cloning"

  ''' <summary>
  ''' Both overloads go through the copy constructors, so clones carry the same months and rate
  ''' without raising change events.
  ''' </summary>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New NaturalGasPrice(Me, copyUID)
  End Function

  Public Overrides Function Clone(forMG As Market, Optional copyUID As Boolean = False) As IMarketEntity
    Return New NaturalGasPrice(Me, forMG, copyUID)
  End Function

#End Region

#Region "Equality"

  ''' <summary>
  ''' A reference match is checked first. Any other NaturalGasPrice is compared with the = operator,
  ''' which covers the base Entity fields as well as the months and rate.
  ''' </summary>
  Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean

    If obj Is Me Then
      Return True
    Else
      Dim o As NaturalGasPrice = TryCast(obj, NaturalGasPrice)
      If o Is Nothing Then
        Return False
      Else
        Return Me = o
      End If
    End If

  End Function

  ''' <summary>
  ''' Checks type first, then base equality under the GUID map, then the three fields. The rate is
  ''' compared exactly, so prices differing by any fraction count as different.
  ''' </summary>
  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True

    Dim o As NaturalGasPrice = TryCast(other, NaturalGasPrice)
    If o Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False

    Return (o._startMonth = Me._startMonth AndAlso
            o._endMonth = Me._endMonth AndAlso
            o._rate = Me._rate)

  End Function

  ''' <summary>
  ''' Same order as the GUID-mapped Equals, but the base comparison leaves out unique IDs. Two
  ''' separately created prices with the same name, months and rate can therefore match.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

    If other Is Me Then Return True

    Dim o As NaturalGasPrice = TryCast(other, NaturalGasPrice)
    If o Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False

    Return (o._startMonth = Me._startMonth AndAlso
            o._endMonth = Me._endMonth AndAlso
            o._rate = Me._rate)

  End Function

  ''' <summary>
  ''' Two references to the same object, or two Nothing values, are equal straight away. Otherwise
  ''' the Entity operator must agree before the months and rate are compared.
  ''' </summary>
  Public Overloads Shared Operator =(ByVal o1 As NaturalGasPrice, ByVal o2 As NaturalGasPrice) As Boolean

    If o1 Is o2 Then Return True
    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

    Return (o1._startMonth = o2._startMonth AndAlso
            o1._endMonth = o2._endMonth AndAlso
            o1._rate = o2._rate)

  End Operator

  ''' <summary>
  ''' Defined as the negation of = so that the two operators always agree.
  ''' </summary>
  Public Overloads Shared Operator <>(ByVal o1 As NaturalGasPrice, ByVal o2 As NaturalGasPrice) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Writes the base data first and then the three fields under their tags. Each month is converted
  ''' to a Byte, so its enum value has to fit in 0 to 255.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As Common.Serialization.IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    Call into.AddByte(STRT_MON_TAG, CType(Me._startMonth, Byte))
    Call into.AddByte(END_MON_TAG, CType(Me._endMonth, Byte))
    Call into.AddDouble(RATE_TAG, Me._rate)

    Return errLog
  End Function

  ''' <summary>
  ''' Reads the base data first and then each field by tag, so tag names must match those used by
  ''' Serialize. A missing start month defaults to byte 1 and a missing end month to byte 12, each
  ''' converted to MonthEnum, and a missing rate defaults to 0.0. Each default's display name is
  ''' passed along with errLog and StringID.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As Common.Serialization.IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    Me._startMonth = CType(Common.Serialization.UtilFuncs.ExtractByte(from, STRT_MON_TAG, CByte(1), errLog, Me.StringID, GetEnumDisplayValue(Of MonthEnum)(CType(CByte(1), MonthEnum), "Name")), MonthEnum)
    Me._endMonth = CType(Common.Serialization.UtilFuncs.ExtractByte(from, END_MON_TAG, CByte(12), errLog, Me.StringID, GetEnumDisplayValue(Of MonthEnum)(CType(CByte(12), MonthEnum), "Name")), MonthEnum)
    ' Assigns the field directly, so a negative rate from an archive is not canceled here. It is
    ' only reported later by CheckRate or VerifyUsability.
    Me._rate = Common.Serialization.UtilFuncs.ExtractDouble(from, RATE_TAG, 0.0, errLog, Me.StringID, "")

    Return errLog
  End Function

#End Region

#Region "Child Management"

#End Region

#Region "Targeting"

#End Region

#Region "Event Handlers"

  ''' <summary>
  ''' Tests the proposed value with no log passed in and cancels the change if the resulting log
  ''' contains errors. For example, setting Rate to -5 adds a RATE_LT_0 entry and the change is
  ''' canceled, so _rate keeps its old value.
  ''' </summary>
  Private Sub me_ChangingRate(sender As NaturalGasPrice,
                             args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRate
    args.CancelIfErrors(Me.TestRate(args.NewValue, Nothing))
  End Sub

#End Region

#Region "GUI Methods"

#Region "Power Flow Methods"

#End Region

#Region "Check Methods"

#End Region

#Region "Target Methods"

#End Region

#End Region

#End Region

#Region "Shared Methods"

#Region "Check Methods"

#End Region

  ''' <summary>
  ''' Registers the MarketEntity entries before this class's own prototypes, in the same base-first
  ''' order as GetEntryPrototypes.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(reg As Logging.LogEntryRegistry(Of Integer, String))
    Call MarketEntity.RegisterAllLogEntries(reg)
    Call LOGENTMGR.RegisterAllEntries(reg)
  End Sub


#End Region

#Region "Operators"

#End Region

End Class
