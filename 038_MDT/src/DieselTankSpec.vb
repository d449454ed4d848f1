' Defines a diesel tank specification entity whose only field beyond the base Specification is a
' per-tank capacity. Each override calls the base implementation first and then handles capacity,
' so copying, comparing, diffing, serializing and validating all extend the base result. Capacity
' writes go through the undo manager, which raises the four capacity events and records the change
' in an undo pack. Validation messages are registered once in the shared constructor, keyed by the
' ERRS values, and are filled in by CheckCapacity.
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Storage for a diesel tank specification
''' </summary>
<TypeNameAttribute("diesel tank specification")>
Public Class DieselTankSpec

  Inherits Specification

  ''' <summary>
  ''' Tag for the capacity property in serialization archives
  ''' </summary>
  Private Const CAP_TAG As String = "Capacity"

  ''' <summary>
  ''' Represents errors that can occur while validating diesel tanks
  ''' </summary>
  Private Enum ERRS
    ''' <summary>
    ''' Used as integer keys into LOGENTMGR's prototype table; both are logged in the Error
    ''' category.
    ''' </summary>
    ZERO_CAPACITY
    NEGATIVE_CAPACITY
  End Enum

  ''' <summary>
  ''' The LogEntryManager for diesel tank specifications
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DieselTankSpec), False)

  ''' <summary>
  ''' Runs once before the class is first used and sets up the message templates. The {0} slot
  ''' receives the capitalized type-and-ID string that CheckCapacity supplies. AssertEntityType runs
  ''' only after both prototypes are stored.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NEGATIVE_CAPACITY) = MakePrototype(LogCategories.Error, "{0} has a negative capacity value.", "Diesel tank capacity values must be greater than or equal to 0 and should be strictly greater.", {"The type and name of this diesel tank specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY) = MakePrototype(LogCategories.Error, "{0} has an capacity value of zero.", "Diesel tank capacity values should be greater than 0.  They can be equal to zero if you wish for some reason to suggest that you will be paying for and installing a tank that holds no fuel.  If you are trying to suggest that there is actually no tank here at all, please use the No Tank specification.  If the specified input is indeed what you want, you can ignore this warning.", {"The type and name of this diesel tank specification."})
    LOGENTMGR.AssertEntityType(GetType(DieselTankSpec))
  End Sub

  ''' <summary>
  ''' Constructs an empty specification
  ''' </summary>
  Public Sub New()
    MyBase.New(String.Empty)
  End Sub

  ''' <summary>
  ''' Constructs a named specification
  ''' </summary>
  Public Sub New(name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>
  ''' Constructs a specification from the given specification data row
  ''' </summary>
  ''' <param name="specRow">The datarow to build from</param>
  Public Sub New(specRow As SpecificationDBDataSet.DieselTankSpecsRow)
    Me.New(specRow.StringID)

    ' Replaces the UID generated by the name constructor with the row's GUID, so the loaded spec
    ' keeps its stored identity.
    ResetUID(specRow.GUID)

    Me.Notes = specRow.Notes
    ' This goes through the public setter, so it runs the undoable change path with a fresh undo
    ' pack, like any other plain assignment.
    Me.Capacity = specRow.Capacity
    Me.OperationalCost = specRow.OpCost
    Me.Cost = specRow.Cost
    Me.Volume = specRow.Volume
    Me.Weight = specRow.Weight

    Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)

  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copyUID">True to copy UID, false to generate a new UID</param>
  Public Sub New(copy As DieselTankSpec, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    ' Sets the field directly rather than through the setter, so copying raises no change events
    ' and creates no undo entries for the new object.
    _capacity = copy._capacity

  End Sub

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean

    ' Adds this spec to the driver's diesel tank specification collection, recording the change in
    ' the given undo pack.
    Return ExecuteInstallSelf(Me, Driver.INSTANCE.DieselTankSpecifications, undos)

  End Function

  Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean

    Return ExecuteUpdateSelf(Me, Driver.INSTANCE.DieselTankSpecifications, undos)

  End Function

  ''' <summary>
  ''' The capacity that a single tank can hold (gallons)
  ''' </summary>
  Private _capacity As Double
  <EventAffiliatedValue()>
  Public Property Capacity() As Double
    Get
      Return _capacity
    End Get
    Set(value As Double)
      ' A plain assignment wraps the change in a new, unnamed undo pack, so each such assignment
      ' is recorded as its own undoable step.
      Capacity(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property Capacity(undos As IUndoPack) As Double
    Set(value As Double)
      ' Passes the current _capacity as the old value. The manager fires ChangingCapacity,
      ' AfterChangingCapacity and ChangedCapacity in its flow, or ChangeCapacityCanceled if the
      ' change is cancelled. It also notifies property-changed listeners through CAPACITY_PROP.
      Me.UndoManager.ExecuteUndoablePropertyChange(Me,
                                                   CAP_TAG, _capacity, value,
                                                   ChangingCapacityEvent, AfterChangingCapacityEvent, ChangedCapacityEvent, ChangeCapacityCanceledEvent,
                                                   AddressOf MyBase.RaisePropertyChanged, CAPACITY_PROP, "capacity change", Common.Entities.UtilFuncs.BuildChangeDescription(CAP_TAG, Me, _capacity, value),
                                                   undos, Nothing, True)
    End Set
  End Property


  Public Event ChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of DieselTankSpec, ModifyingValueEventArgs(Of Double))
  Public Event AfterChangingCapacity As Common.Events.UtilFuncs.EventHandler(Of DieselTankSpec, ModifyingValueEventArgs(Of Double))
  Public Event ChangedCapacity As Common.Events.UtilFuncs.EventHandler(Of DieselTankSpec, ModifiedValueWithUndoEventArgs(Of Double))
  Public Event ChangeCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of DieselTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless Capacity property, not the indexed overload that
  ''' takes an undo pack.
  ''' </summary>
  Private Shared ReadOnly CAPACITY_PROP As PropertyInfo = GetType(DieselTankSpec).GetProperty(CAP_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' Null specs skip the checks and return the log unchanged. A value cannot be both zero and
  ''' negative, so at most one entry is added. For example, a capacity of -5 yields only
  ''' NEGATIVE_CAPACITY, and 0 yields only ZERO_CAPACITY.
  ''' </summary>
  Public Overridable Function CheckCapacity(Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    If IsNull Then Return errLog

    If _capacity = 0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
    If _capacity < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

    Return errLog

  End Function

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

    errLog = MyBase.VerifyUsability(errLog)

    ' The return value is ignored, so this relies on CheckCapacity adding its entries to the same
    ' log object that the base call returned.
    CheckCapacity(errLog)

    Return errLog

  End Function

  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)

    If Not IsNull Then
      ' Capacity is shown with the gallons-per-outage style, and only for non-null specs.
      pe.AddSubProperty(CAP_TAG, Capacity, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE, Nothing, Nothing)
    End If

  End Sub

  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))

    MyBase.GetEntryPrototypes(into)

    ' Appends this class's capacity prototypes after those gathered by the base class.
    into.AddRange(LOGENTMGR.AllPrototypes)

  End Sub

  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))

    Specification.RegisterAllLogEntries(reg)
    ' Base entries are registered before this class's entries.
    LOGENTMGR.RegisterAllEntries(reg)

  End Sub

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

    Return New DieselTankSpec(Me, copyUID)

  End Function

  Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)

    ' Copying onto itself would only produce empty undo steps, so it returns early.
    If other Is Me Then Return

    ' Building one pack here lets the base fields and the capacity change be undone together.
    If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

    MyBase.CopyFrom(other, copyUID, undos)

    ' When the source is any other kind of entity, only the base fields are copied.
    Dim opdts As DieselTankSpec = TryCast(other, DieselTankSpec)
    If opdts IsNot Nothing Then
      Capacity(undos) = opdts._capacity
    End If

  End Sub

  Public Overrides Function Difference(other As Specification, Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As IDictionary(Of String, Pair(Of Object, Object))

    intoDict = MyBase.Difference(other, intoDict)

    If other Is Nothing Then Return intoDict

    Dim opdts As DieselTankSpec = TryCast(other, DieselTankSpec)
    If opdts Is Nothing Then Return intoDict

    ' The entry maps the tag to a pair of this value and the other value. For example, 500 here
    ' against 750 there gives "Capacity" → (500, 750).
    If Not Me.Capacity = opdts.Capacity Then intoDict.Add(CAP_TAG, New Pair(Of Object, Object)(Capacity, opdts.Capacity))

    Return intoDict

  End Function

  Public Overrides Function Equals(obj As Object) As Boolean

    If obj Is Me Then Return True

    Dim other As DieselTankSpec = TryCast(obj, DieselTankSpec)

    ' Defers to the = operator, which compares the base fields and then the capacity.
    Return other IsNot Nothing AndAlso (Me = other)

  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True

    If Not MyBase.Equals(other, idMap) Then Return False

    Dim opdts As DieselTankSpec = TryCast(other, DieselTankSpec)
    If opdts Is Nothing Then Return False

    ' Capacity values are compared as exact Doubles, so 100.0 and 100.0000001 count as different.
    Return _capacity = opdts._capacity

  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

    If other Is Me Then Return True

    If Not MyBase.NonGUIDEquals(other) Then Return False

    Dim opdts As DieselTankSpec = TryCast(other, DieselTankSpec)
    If opdts Is Nothing Then Return False

    Return _capacity = opdts._capacity

  End Function

  Public Overloads Shared Operator =(o1 As DieselTankSpec, o2 As DieselTankSpec) As Boolean

    ' Two Nothing references, or the same instance, are equal without looking at any fields.
    If o1 Is o2 Then Return True

    If Not CType(o1, Specification) = CType(o2, Specification) Then Return False

    Return o1._capacity = o2._capacity

  End Operator
  Public Overloads Shared Operator <>(o1 As DieselTankSpec, o2 As DieselTankSpec) As Boolean

    Return Not o1 = o2

  End Operator

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Written under the same tag that Deserialize reads back.
    into.AddDouble(CAP_TAG, _capacity)

    Return errLog

  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Passes 0 as the default value for the capacity. The field is set directly, so loading raises
    ' no change events and records no undo entry.
    _capacity = ExtractDouble(from, CAP_TAG, 0, errLog, StringID, "")

    Return errLog

  End Function

End Class
