' Holds the three settings that govern diesel refueling for a refueler: the hour of day a delivery
' arrives, the hours between deliveries and the quantity per delivery, where -1 means no limit.
' These are kept as an undoable, serializable entity. Each property setter sends its change
' through the base class's undo manager, along with a Reset routine that stores the value and four
' events. The Changing events are handled inside the class by validation handlers that can cancel
' the change. Test methods vet a proposed value and Check methods vet the stored one, and both
' write entries from a static log manager whose prototypes the shared constructor builds.
Imports System.Reflection

Imports MDT.ManagedUnits

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

<TypeName("islanded performance and reliability refueler strategy settings")>
Public Class RefuelingStrategySettings

  Inherits Entity

#Region "Events"

  ''' <summary>
  ''' Each of the three properties has four events: Changing, AfterChanging, Changed and Canceled.
  ''' All four are handed to the undo manager's property-change call, but only the Changing events
  ''' are handled within this class.
  ''' </summary>
  Public Event ChangingRefuelingTimeOfDay As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingRefuelingTimeOfDay As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event ChangedRefuelingTimeOfDay As EventHandler(Of RefuelingStrategySettings, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeRefuelingTimeOfDayCanceled As EventHandler(Of RefuelingStrategySettings, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingRefuelingPeriod As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingRefuelingPeriod As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event ChangedRefuelingPeriod As EventHandler(Of RefuelingStrategySettings, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeRefuelingPeriodCanceled As EventHandler(Of RefuelingStrategySettings, ModifyValueCanceledEventArgs(Of Double))

  Public Event ChangingRefuelingQuantity As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingRefuelingQuantity As EventHandler(Of RefuelingStrategySettings, ModifyingValueEventArgs(Of Double))

  Public Event ChangedRefuelingQuantity As EventHandler(Of RefuelingStrategySettings, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeRefuelingQuantityCanceled As EventHandler(Of RefuelingStrategySettings, ModifyValueCanceledEventArgs(Of Double))

#End Region 'Events

#Region "Log Entries"

  ''' <summary>
  ''' Keys for the log entry prototypes. Each value indexes a prototype set up in the shared
  ''' constructor, and the Test methods pass it to AddEntryIf.
  ''' </summary>
  Private Enum ERRS As Integer

    REFUELING_PER_LE_0

    REFUELING_TOD_LT_0

    REFUELING_TOD_GE_24

    INVALID_REFUELING_QTY

    REFUELING_QTY_EQ_0

  End Enum

  ''' <summary>
  ''' Builds the message prototypes once for the type. LOGENTMGR is declared further down, but VB
  ''' runs shared field initializers before the shared constructor body, so it already exists here.
  ''' </summary>
  Shared Sub New()

    LOGENTMGR.Prototype(ERRS.REFUELING_PER_LE_0) =
                           Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                   "The period between diesel refueling events for {0} cannot " &
                                                   "be less than or equal to zero.",
                                                   "The period between refueling events must be greater than " &
                                                   "zero and should generally be much greater than 0.  It is the " &
                                                   "number of hours between diesel tank refills.",
                                                   {"The type of this refueler."})

    LOGENTMGR.Prototype(ERRS.REFUELING_TOD_LT_0) =
                           Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                   "The refueling time of day for diesel tanks for {0} cannot be " &
                                                   "less than zero.",
                                                   "The time of day is the number of hours from midnight at which " &
                                                   "a diesel fuel delivery arrives.  The time must be no less " &
                                                   "than zero.  A negative value would be an attempt to " &
                                                   "indicate that the next fuel delivery precedes the " &
                                                   "previous one.",
                                                   {"The type of this refueler."})

    LOGENTMGR.Prototype(ERRS.REFUELING_TOD_GE_24) =
                           Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                   "The refueling time of day for diesel tanks for {0} cannot be" &
                                                   " greater than or equal to 24.",
                                                   "The time of day is the number of hours from midnight at " &
                                                   "which a diesel fuel delivery arrives.  The time" &
                                                   " must be less than 24.  If you believe that you should put" &
                                                   " a 24 in for this input, what you really need is a 0.",
                                                   {"The type of this refueler."})

    ' This prototype has two placeholders, the quantity and then the type, so
    ' TestRefuelingQuantity passes potential before TypeName.
    LOGENTMGR.Prototype(ERRS.INVALID_REFUELING_QTY) =
                           Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                   "The refueling quantity of {0} for diesel tanks for {1} is " &
                                                   "invalid. The value must be greater than or equal to 0 or " &
                                                   "equal to -1 to indicate that there is no limit on refueling " &
                                                   "quantity.",
                                                   "The refueler can be configured to deliver a limited amount of " &
                                                   "fuel in any given delivery operation.  That limit must be " &
                                                   "non-negative with the exception that it may be set to -1 to " &
                                                   "indicate that there is no limit on the amount of fuel " &
                                                   "delivered.",
                                                   {"The invalid quantity.", "The type of this refueler."})

    ' Unlike the other prototypes, this one is a warning, because a zero quantity is allowed even
    ' though it disables delivery.
    LOGENTMGR.Prototype(ERRS.REFUELING_QTY_EQ_0) =
                           Common.Logging.UtilFuncs.MakePrototype(LogCategories.WARNING,
                                                   "The refueling quantity for diesel tanks for {0} should not " &
                                                   "be equal to zero.",
                                                   "Setting the refueling quantity to 0 effectively nulls " &
                                                   "out the refueling mechanism.  No fuel will be delivered " &
                                                   "during a refueling operation.  If this is the desired " &
                                                   "impact, then this warning can be safely ignored.",
                                                   {"The type of this refueler."})

    LOGENTMGR.AssertEntityType(GetType(RefuelingStrategySettings))

  End Sub


  ''' <summary>
  ''' One manager shared by every instance, holding the prototypes keyed by ERRS.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(RefuelingStrategySettings), False)

#End Region 'Log Entries

  ''' <summary>
  ''' Uses a fixed default name, and the fields keep their initializer values of 7, 24 and -1.
  ''' </summary>
  Public Sub New()

    MyBase.New("Refueling Strategy Settings", True, True)

  End Sub


  Public Sub New(ByVal name As String)

    MyBase.New(name, True, True)

  End Sub


  ''' <summary>
  ''' Copies base state through the base copy constructor, passing copyUID on to it, and then copies
  ''' the three settings. Clone relies on this constructor.
  ''' </summary>
  Public Sub New(ByVal copy As RefuelingStrategySettings, Optional ByVal copyUID As Boolean = False)

    MyBase.New(copy, copyUID)

    _refuelPeriod = copy._refuelPeriod

    _refuelTOD = copy._refuelTOD

    _refuelQty = copy._refuelQty

  End Sub


  ''' <summary>
  ''' This text identifies the refueler in the log messages and change descriptions built below.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String

    Get

      Return Common.Util.UtilFuncs.GetTypeName(Of RefuelingStrategySettings)(Me, "Name")

    End Get

  End Property


  <EventAffiliatedValueAttribute()>
  Public Property RefuelingTimeOfDay As Double

    Get

      Return _refuelTOD

    End Get

    Set(ByVal value As Double)

      ' An assignment without an undo pack wraps the change in a fresh UndoPack and goes through
      ' the indexed setter, so every change takes the same undoable path.
      RefuelingTimeOfDay(New UndoPack("")) = value

    End Set

  End Property


  ''' <summary>
  ''' Indexed setter that lets a caller gather this change into an existing undo pack with other
  ''' changes.
  ''' </summary>
  Public WriteOnly Property RefuelingTimeOfDay(ByVal undos As IUndoPack) As Double

    Set(ByVal value As Double)

      ' Equal values are skipped, so assigning 7 when the time is already 7 records no undo step
      ' and raises no events.
      If (value <> RefuelingTimeOfDay) Then

        ' The undo manager receives the old and new values and ResetRefuelingTimeOfDay as the
        ' routine that stores a value. It also gets the four events, a property-changed raiser,
        ' the reflected PropertyInfo, a display label and a description built from TypeName and
        ' both values. Its Changing event reaches me_ChangingRefuelingTimeOfDay, which can cancel
        ' a value that fails validation.
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of RefuelingStrategySettings, Double)(
          Me, StringID, "RefuelingTimeOfDay", _refuelTOD, value,
          Sub(v As Double) ResetRefuelingTimeOfDay(v),
          ChangingRefuelingTimeOfDayEvent, AfterChangingRefuelingTimeOfDayEvent,
          ChangedRefuelingTimeOfDayEvent, ChangeRefuelingTimeOfDayCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          REFUEL_TOD_PROP, "Refueling Time of Day",
          Common.Undoing.UtilFuncs.BuildChangeDescription("refueling time of day", TypeName, _refuelTOD, value),
          undos, Nothing, True)

      End If

    End Set

  End Property


  <EventAffiliatedValueAttribute()>
  Public Property RefuelingPeriod As Double

    Get

      Return _refuelPeriod

    End Get

    Set(ByVal value As Double)

      RefuelingPeriod(New UndoPack("")) = value

    End Set

  End Property


  Public WriteOnly Property RefuelingPeriod(ByVal undos As IUndoPack) As Double

    Set(ByVal value As Double)

      ' Same pattern as the time of day: an unchanged value is skipped.
      If (value <> RefuelingPeriod) Then

        ' REF_PER_TAG serves as the property name here because the tag text is identical to the
        ' property name.
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of RefuelingStrategySettings, Double)(
          Me, StringID, REF_PER_TAG, _refuelPeriod, value,
          Sub(v As Double) ResetRefuelingPeriod(v),
          ChangingRefuelingPeriodEvent, AfterChangingRefuelingPeriodEvent,
          ChangedRefuelingPeriodEvent, ChangeRefuelingPeriodCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          REFUEL_PER_PROP, "Refueling Period",
          Common.Undoing.UtilFuncs.BuildChangeDescription("refueling period", TypeName, _refuelPeriod, value),
          undos, Nothing, True)

      End If

    End Set

  End Property


  <EventAffiliatedValueAttribute()>
  Public Property RefuelingQuantity As Double

    Get

      Return _refuelQty

    End Get

    Set(ByVal value As Double)

      RefuelingQuantity(New UndoPack("")) = value

    End Set

  End Property


  Public WriteOnly Property RefuelingQuantity(ByVal undos As IUndoPack) As Double

    Set(ByVal value As Double)

      ' Same pattern again: an unchanged quantity records nothing.
      If (value <> RefuelingQuantity) Then

        ' REF_QTY_TAG doubles as the property name, and ResetRefuelingQuantity is the routine that
        ' applies a value.
        MyBase.UndoManager.ExecuteUndoablePropertyChange(Of RefuelingStrategySettings, Double)(
          Me, StringID, REF_QTY_TAG, _refuelQty, value,
          Sub(v As Double) ResetRefuelingQuantity(v),
          ChangingRefuelingQuantityEvent, AfterChangingRefuelingQuantityEvent,
          ChangedRefuelingQuantityEvent, ChangeRefuelingQuantityCanceledEvent,
          Sub(s As String) MyBase.RaisePropertyChanged(s),
          REFUEL_QTY_PROP, "Refueling Quantity",
          Common.Undoing.UtilFuncs.BuildChangeDescription("refueling quantity", TypeName, _refuelQty, value),
          undos, Nothing, True)

      End If

    End Set

  End Property


  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity

    Return New RefuelingStrategySettings(Me, copyUID)

  End Function


  ''' <summary>
  ''' Check methods validate the stored field. Test methods validate any proposed value, which lets
  ''' the Changing handlers vet a value before it is stored.
  ''' </summary>
  Public Overridable Function CheckRefuelingPeriod(Optional ByVal errLog As Log = Nothing) As Log

    Return TestRefuelingPeriod(_refuelPeriod, errLog)

  End Function


  ''' <summary>
  ''' Only non-positive periods fail: 0 or -2 adds REFUELING_PER_LE_0, while 0.5 passes. The log is
  ''' returned so that several checks can share one log.
  ''' </summary>
  Public Overridable Function TestRefuelingPeriod(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    If (potential <= 0) Then LOGENTMGR.AddEntryIf(ERRS.REFUELING_PER_LE_0, errLog, Me, Driver.LogEntryRegistry, TypeName)

    Return errLog

  End Function


  Public Overridable Function CheckRefuelingTimeOfDay(Optional ByVal errLog As Log = Nothing) As Log

    Return TestRefuelingTimeOfDay(_refuelTOD, errLog)

  End Function


  ''' <summary>
  ''' Accepts the half-open range from 0 up to but not including 24 hours. For example, -1 adds
  ''' REFUELING_TOD_LT_0, 24 adds REFUELING_TOD_GE_24, and 0 or 23.5 passes. No single value can
  ''' trigger both entries.
  ''' </summary>
  Public Overridable Function TestRefuelingTimeOfDay(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    If (potential < 0.0) Then LOGENTMGR.AddEntryIf(ERRS.REFUELING_TOD_LT_0, errLog, Me, Driver.LogEntryRegistry,
                                                   TypeName)

    If (potential >= 24) Then LOGENTMGR.AddEntryIf(ERRS.REFUELING_TOD_GE_24, errLog, Me, Driver.LogEntryRegistry, TypeName)

    Return errLog

  End Function


  Public Overridable Function CheckRefuelingQuantity(Optional ByVal errLog As Log = Nothing) As Log

    Return TestRefuelingQuantity(_refuelQty, errLog)

  End Function


  ''' <summary>
  ''' -1 passes, as the no-limit marker. Any other negative value, such as -0.5, adds the
  ''' INVALID_REFUELING_QTY error, which carries the value itself. 0 adds only the warning, and
  ''' positive values pass.
  ''' </summary>
  Public Overridable Function TestRefuelingQuantity(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    If (potential < 0.0) AndAlso (potential <> -1.0) Then _
      LOGENTMGR.AddEntryIf(ERRS.INVALID_REFUELING_QTY, errLog, Me, Driver.LogEntryRegistry, potential, TypeName)

    If (potential = 0.0) Then LOGENTMGR.AddEntryIf(ERRS.REFUELING_QTY_EQ_0, errLog, Me, Driver.LogEntryRegistry,
                                                   TypeName)

    Return errLog

  End Function

  ''' <summary>
  '''   A basic integrity checking routine that ensures that all of the
  '''   parameters of this object are and assume valid values.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log

    ' All three checks write into the same log before the base checks run, so one call collects
    ' every problem rather than stopping at the first.
    ValidateLog(errLog)

    CheckRefuelingPeriod(errLog)

    CheckRefuelingTimeOfDay(errLog)

    CheckRefuelingQuantity(errLog)

    Return MyBase.VerifyUsability(errLog)

  End Function


  ''' <summary>
  ''' Base prototypes come first and this class's prototypes follow, so the list covers every entry
  ''' this type can log.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))

    MyBase.GetEntryPrototypes(into)

    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub


  ''' <summary>
  ''' Shared, so registration needs no instance. Entity's entries are registered before this class's
  ''' own.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))

    Entity.RegisterAllLogEntries(reg)

    LOGENTMGR.RegisterAllEntries(reg)

  End Sub


  ''' <summary>
  ''' Delegates to the = operator below, which combines the base Entity comparison with the field
  ''' comparison.
  ''' </summary>
  Public Overrides Function Equals(obj As [Object]) As Boolean

    If (obj Is Me) Then Return True

    Dim typed As RefuelingStrategySettings = TryCast(obj, RefuelingStrategySettings)

    Return (typed IsNot Nothing) AndAlso (Me = typed)

  End Function


  ''' <summary>
  ''' The base comparison under the supplied GUID map must agree before the three settings are
  ''' compared.
  ''' </summary>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As Entities.GUIDMapManager) As Boolean

    If (other Is Me) Then Return True

    Dim typed As RefuelingStrategySettings = TryCast(other, RefuelingStrategySettings)

    If (typed Is Nothing) Then Return False

    If (Not MyBase.Equals(other, idMap)) Then Return False

    Return AllPropCompare(Me, typed)

  End Function


  ''' <summary>
  ''' Same as the overload above, but uses the base comparison that ignores GUIDs.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean

    If (other Is Me) Then Return True

    Dim typed As RefuelingStrategySettings = TryCast(other, RefuelingStrategySettings)

    If (typed Is Nothing) Then Return False

    If (Not MyBase.NonGUIDEquals(other)) Then Return False

    Return AllPropCompare(Me, typed)

  End Function


  Public Overloads Shared Operator =(ByVal o1 As RefuelingStrategySettings, ByVal o2 As RefuelingStrategySettings) As _
    Boolean

    ' The casts select Entity's = operator; without them this line would call this operator again
    ' and recurse.
    If (Not (CType(o1, Entity) = CType(o2, Entity))) Then Return False

    Return AllPropCompare(o1, o2)

  End Operator


  Public Overloads Shared Operator <>(ByVal o1 As RefuelingStrategySettings, ByVal o2 As RefuelingStrategySettings) _
    As Boolean

    Return Not (o1 = o2)

  End Operator


  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As Version,
                                      Optional ByVal errLog As Log = Nothing) As Log

    ' Base state is written first, and the three settings follow under their own tags.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddDouble(REF_TIME_TAG, _refuelTOD)

    into.AddDouble(REF_PER_TAG, _refuelPeriod)

    into.AddDouble(REF_QTY_TAG, _refuelQty)

    Return errLog

  End Function


  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                        ByVal forAppVersion As Version,
                                        Optional ByVal errLog As Log = Nothing) As Log

    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' ExtractDouble is given the defaults 24, 7 and -1, which match the field initializers.
    _refuelPeriod = ExtractDouble(from, REF_PER_TAG, 24.0, errLog, StringID, "")

    _refuelTOD = ExtractDouble(from, REF_TIME_TAG, 7.0, errLog, StringID, "")

    _refuelQty = ExtractDouble(from, REF_QTY_TAG, -1.0, errLog, StringID, "No Limit")

    Return errLog

  End Function

#Region "Value Management Methods"

  ''' <summary>
  ''' Reset methods store a value directly, with no validation, event or undo step. The undoable
  ''' setters hand them to the undo manager as the routine that applies a value.
  ''' </summary>
  Protected Sub ResetRefuelingPeriod(delay As Double)

    _refuelPeriod = delay

  End Sub


  Protected Sub ResetRefuelingTimeOfDay(delay As Double)

    _refuelTOD = delay

  End Sub


  Protected Sub ResetRefuelingQuantity(qty As Double)

    _refuelQty = qty

  End Sub

#End Region 'Value Management Methods

#Region "Value Change Cancellation Handlers"

  ''' <summary>
  ''' Fires before a period change is committed and passes the test result for the new value to
  ''' CancelIfErrors. The time-of-day and quantity handlers below follow the same pattern.
  ''' </summary>
  Private Sub me_ChangingRefuelingPeriod _
    (sender As RefuelingStrategySettings, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingRefuelingPeriod

    args.CancelIfErrors(TestRefuelingPeriod(args.NewValue))

  End Sub


  Private Sub me_ChangingRefuelingTimeOfDay _
    (sender As RefuelingStrategySettings, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingRefuelingTimeOfDay

    args.CancelIfErrors(TestRefuelingTimeOfDay(args.NewValue))

  End Sub


  Private Sub me_ChangingRefuelingQuantity _
    (sender As RefuelingStrategySettings, args As ModifyingValueEventArgs(Of Double)) _
    Handles Me.ChangingRefuelingQuantity

    args.CancelIfErrors(TestRefuelingQuantity(args.NewValue))

  End Sub

#End Region 'Value Change Cancellation Handlers

  ''' <summary>
  ''' Compares the three settings with exact Double equality; every equality member ends with this
  ''' comparison.
  ''' </summary>
  Private Shared Function AllPropCompare(o1 As RefuelingStrategySettings, o2 As RefuelingStrategySettings) As Boolean

    If (o1._refuelTOD <> o2._refuelTOD) Then Return False

    If (o1._refuelPeriod <> o2._refuelPeriod) Then Return False

    If (o1._refuelQty <> o2._refuelQty) Then Return False

    Return True

  End Function


  ''' <summary>
  ''' Archive tags. The period and quantity tags also match their property names, which the
  ''' reflection lookups and undoable setters depend on.
  ''' </summary>
  Private Const REF_TIME_TAG As String = "RefuelingTime",
                REF_PER_TAG As String = "RefuelingPeriod",
                REF_QTY_TAG As String = "RefuelingQuantity"

  ''' <summary>
  ''' Passing EmptyTypes to GetProperty selects the plain, non-indexed property rather than the
  ''' undo-pack overload of the same name. The results are handed to the undo manager.
  ''' </summary>
  Private Shared ReadOnly REFUEL_TOD_PROP As PropertyInfo =
                            GetType(RefuelingStrategySettings).GetProperty("RefuelingTimeOfDay",
                                                                           System.Type.EmptyTypes),
                          REFUEL_PER_PROP As PropertyInfo =
                            GetType(RefuelingStrategySettings).GetProperty(REF_PER_TAG, System.Type.EmptyTypes),
                          REFUEL_QTY_PROP As PropertyInfo =
                            GetType(RefuelingStrategySettings).GetProperty(REF_QTY_TAG, System.Type.EmptyTypes)

  ''' <summary>
  ''' Hours from midnight at which a delivery arrives, hours between deliveries, and quantity per
  ''' delivery, where -1 means no limit.
  ''' </summary>
  Private _refuelTOD As Double = 7,
          _refuelPeriod As Double = 24,
          _refuelQty As Double = -1

End Class
