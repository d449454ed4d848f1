' Represents a fuel type and its rate within a market, with undoable, event-raising edits for both
' values. Each plain setter builds a fresh undo pack and hands off to an indexed overload, which
' skips unchanged values and passes the old value, new value, four events and a reflected
' PropertyInfo to UndoManager. The class handles its own ChangingRate event and cancels negative
' rates with the same TestRate check that VerifyUsability applies to the stored rate. A shared
' constructor builds the log entry prototypes before TestRate or registration can use them. Copy
' constructors, equality and serialization each cover the two fields on top of the base entity
' state.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities
Imports Common.Identified
Imports Common.Exceptions

'''<summary>A fuel type and its rate in a Market.</summary>
<TypeName("fuelPrice")>
Public Class FuelType
  Inherits MarketEntity

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

#Region "Fuel Type Member"

#Region "Property"

  Private Const FUEL_TYPE_TAG As String = "FuelType"
  ''' <summary>
  ''' Passing Type.EmptyTypes selects the parameterless FuelType property and not the indexed
  ''' undo-pack overload that shares its name.
  ''' </summary>
  Private Shared ReadOnly FUEL_TYPE_PROP As PropertyInfo =
    GetType(FuelType).GetProperty(FUEL_TYPE_TAG, Type.EmptyTypes)

  Private _fuelType As String
  <EventAffiliatedValue>
  Public Property FuelType As String
    Get
      Return _fuelType
    End Get
    Set(value As String)
      ' Routes every plain assignment through the undoable overload, so events and undo recording
      ' happen on a single path.
      FuelType(New UndoPack("")) = value
    End Set
  End Property

  Public WriteOnly Property FuelType(undos As IUndoPack) As String
    Set(value As String)
      ' Returns before any event or undo entry when the value is unchanged; VB string equality
      ' treats Nothing and an empty string as equal, so switching between them is also a no-op.
      If value = _fuelType Then Exit Property

      ' The ...Event arguments are the backing delegate fields that VB generates for each event.
      ' The change description reads the FuelType getter, so it captures the value before the
      ' change.
      UndoManager.ExecuteUndoablePropertyChange(Of FuelType, String)(
        Me, FUEL_TYPE_TAG, _fuelType, value,
        ChangingFuelTypeEvent, AfterChangingFuelTypeEvent,
        ChangedFuelTypeEvent, ChangeFuelTypeCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        FUEL_TYPE_PROP, "fuel type change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Fuel Type", Me, FuelType, value),
        undos, Nothing, True)
    End Set
  End Property

#End Region

#Region "Events"

  Public Event ChangingFuelType As EventHandler(Of FuelType, ModifyingValueEventArgs(Of String))

  Public Event AfterChangingFuelType As EventHandler(Of FuelType, ModifyingValueEventArgs(Of String))

  Public Event ChangedFuelType As EventHandler(Of FuelType, ModifiedValueWithUndoEventArgs(Of String))

  Public Event ChangeFuelTypeCanceled As EventHandler(Of FuelType, ModifyValueCanceledEventArgs(Of String))

#End Region

#End Region

#Region "Rate Member"

#Region "Property"

  Private Const RATE_TAG As String = "Rate"
  ''' <summary>
  ''' The empty type array selects the parameterless Rate property, as for FUEL_TYPE_PROP.
  ''' </summary>
  Private Shared ReadOnly RATE_PROP As PropertyInfo =
    GetType(FuelType).GetProperty(RATE_TAG, Type.EmptyTypes)

  Private _rate As Double
  <EventAffiliatedValue>
  Public Property Rate As Double
    Get
      Return _rate
    End Get
    Set(value As Double)
      Rate(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property Rate(undos As IUndoPack) As Double
    Set(value As Double)
      ' This is an exact Double comparison, so 0.0 and -0.0 count as equal, but NaN never equals
      ' itself and always proceeds to the change.
      If value = _rate Then Exit Property

      ' Unlike the fuel type change, the description label here is the raw tag "Rate".
      UndoManager.ExecuteUndoablePropertyChange(Of FuelType, Double)(
        Me, RATE_TAG, _rate, value,
        ChangingRateEvent, AfterChangingRateEvent,
        ChangedRateEvent, ChangeRateCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        RATE_PROP, "rate change",
        Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(RATE_TAG, Me, Rate, value),
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Validates the rate already stored. VerifyUsability uses it to catch values that were assigned
  ''' without the ChangingRate check, such as deserialized ones.
  ''' </summary>
  Public Overridable Function CheckRate(
      Optional errLog As Log = Nothing
    ) As Log
    Return TestRate(_rate, errLog)
  End Function
  ''' <summary>
  ''' Checks a candidate rate without assigning it. For example, -1.5 adds a RATE_LT_0 entry, while
  ''' 0 passes because the test is strictly less than zero.
  ''' </summary>
  Public Overridable Function TestRate(
      potential As Double, Optional errLog As Log = Nothing
    ) As Log
    ValidateLog(errLog)
    If potential < 0 Then
      LOGENTMGR.AddEntryIf(ERRS.RATE_LT_0, errLog, Me, Driver.LogEntryRegistry)
    End If
    Return errLog
  End Function

  Private Sub me_ChangingRate(sender As FuelType, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingRate
    ' Cancels the pending change when TestRate reports errors for the proposed value, so the
    ' setter cannot store a negative rate.
    args.CancelIfErrors(TestRate(args.NewValue))
  End Sub

#End Region

#Region "Events"

  Public Event ChangingRate As EventHandler(Of FuelType, ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingRate As EventHandler(Of FuelType, ModifyingValueEventArgs(Of Double))

  Public Event ChangedRate As EventHandler(Of FuelType, ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeRateCanceled As EventHandler(Of FuelType, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Entry Management"

  Private Enum ERRS As Integer
    ''' <summary>
    ''' Zero is given its own member, so RATE_LT_0 takes the value 1 by implicit increment.
    ''' </summary>
    MAY_NOT_FAIL = 0
    RATE_LT_0
  End Enum
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' Appends this class's prototypes after the base class's, so callers receive the whole
    ' inheritance chain.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub
  ''' <summary>
  ''' The shared constructor runs before the first use of the class, so LOGENTMGR is ready before
  ''' TestRate or RegisterAllLogEntries touch it. Only RATE_LT_0 receives a prototype here.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(FuelType), False)
    With LOGENTMGR
      .Prototype(ERRS.RATE_LT_0) = MakePrototype(
        LogCategories.Error, "Rate cannot have a negative value.",
          "All rate values must be greater than or equal to 0.  " &
          "Negative values are not allowed.")
      .AssertEntityType(GetType(FuelType))
    End With
  End Sub

  ''' <summary>
  ''' Declared Shadows because a shared member cannot override. It registers the base entries before
  ''' this class's own entries.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(
      reg As LogEntryRegistry(Of Integer, String))
    MarketEntity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

#End Region

#Region "Construction"

  Public Sub New(mg As Market)
    Me.New(mg, String.Empty)
  End Sub
  Public Sub New(mg As Market, name As String)
    MyBase.New(mg, name)
  End Sub
  Public Sub New(copy As FuelType, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Market, copyUID)
  End Sub
  ''' <summary>
  ''' Copies the fields directly instead of using the setters, so no events fire and nothing is
  ''' recorded for undo.
  ''' </summary>
  Public Sub New(copy As FuelType, forMG As Market, Optional copyUID As Boolean = False)
    MyBase.New(copy, forMG, copyUID)
    _fuelType = copy._fuelType
    _rate = copy._rate
  End Sub

#End Region

#Region "ICloneable"

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New FuelType(Me, copyUID)
  End Function

  Public Overloads Overrides Sub Install(into As Market, Optional undos As IUndoPack = Nothing)
    ' Renames StringID to a temporary name that is unique among the target market's FuelTypes
    ' before adding, which avoids an ID clash in that collection.
    StringID = GenerateTempName(StringID, 1, into.FuelTypes, True, False)
    into.FuelTypes.Add(Me, undos)
  End Sub

  Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)
    ' A sizing capability has no fuel type collection of its own, so the entity goes into that
    ' capability's market.
    Install(into.Market, undos)
  End Sub

  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    ' A fuel type belongs only to a market, so this overload always throws.
    Throw New ApplicationError("Cannot install a fuel type directly into a site.")
  End Sub

#End Region

#Region "IMarketEntity Members"

  Public Overrides Function Clone(forMG As Market, Optional copyUID As Boolean = False) As IMarketEntity
    Return New FuelType(Me, forMG, copyUID)
  End Function

#Region "Usability"

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Runs the base checks first, then appends the rate check to the same log.
    Return CheckRate(MyBase.VerifyUsability(errLog))
  End Function

#End Region

#End Region

#Region "Equality"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim rsrc As FuelType = TryCast(obj, FuelType)
    ' Delegates to the = operator, which compares the base Entity state and then both fields.
    Return (rsrc IsNot Nothing AndAlso Me = rsrc)
  End Function
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim rsrc As FuelType = TryCast(other, FuelType)
    ' The base comparison runs first, and the fields are compared only if it passes.
    If rsrc Is Nothing OrElse Not MyBase.Equals(other, idMap) Then Return False
    Return (rsrc._fuelType = _fuelType AndAlso
            rsrc._rate = _rate)
  End Function
  Public Overrides Function NonGUIDEquals(
      other As IUniquelyIdentified
    ) As Boolean
    If other Is Me Then Return True
    Dim rsrc As FuelType = TryCast(other, FuelType)
    If rsrc Is Nothing OrElse Not MyBase.NonGUIDEquals(other) Then Return False
    Return (rsrc._fuelType = _fuelType AndAlso
            rsrc._rate = _rate)
  End Function
  ''' <summary>
  ''' The reference check returns True when both arguments are the same object or both are Nothing.
  ''' </summary>
  Public Shared Operator =(o1 As FuelType, o2 As FuelType) As Boolean
    If o1 Is o2 Then Return True
    ' The cast to Entity invokes the base operator instead of recursing into this one.
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
    Return (o1._fuelType = o2._fuelType AndAlso
            o1._rate = o2._rate)
  End Operator
  Public Shared Operator <>(o1 As FuelType, o2 As FuelType) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Serialization Members"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Tags match the property names, and Deserialize reads them back by the same tags.
    into.AddString(FUEL_TYPE_TAG, _fuelType)
    into.AddDouble(RATE_TAG, _rate)
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Writes the fields directly and bypasses the setters and their ChangingRate validation. A
    ' negative stored rate is therefore only reported later by CheckRate.
    _rate = ExtractDouble(from, RATE_TAG, 0, errLog, StringID, "")
    _fuelType = ExtractString(from, FUEL_TYPE_TAG, "", errLog, StringID, "")
    Return errLog
  End Function

#End Region

End Class
