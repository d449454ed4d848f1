' Base class for generator entities whose specifications carry voltage levels. It adds an undoable
' Networked flag that is shown as a property entry, serialized, copied and checked in every
' equality test. Voltage is not stored: it is recomputed from the non-null specifications on each
' read. Writes go through the undo manager, and the ChangedVoltage handler pushes the new value
' down to every specification. VerifyUsability runs the base checks, then CheckNetworked, then
' CheckVoltage, which logs an error when powerflow is computed and the specifications disagree on
' voltage.
Imports System.ComponentModel
Imports System.Numerics
Imports Common.Collections, Common.DataBinding, Common.DataManagement, Common.Exceptions
Imports Common.Events, Common.IO, Common.Logging, Common.Serialization, Common.Units
Imports Common.Util
Imports Common.Entities, Common.Identified, Common.Undoing
Imports MDT.UtilFuncs

''' <summary>
''' Models behavior and states common to all generators
''' </summary>
<TypeName("generator")>
Public MustInherit Class Generator(Of SpecT As {Specification, IVoltageNode})
  Inherits SpecifiedUnreliableFragileBusNodeEntity(Of SpecT)
  Implements IGridComponent, IVoltageNode

#Region " Properties "

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Generator(Of SpecT))(Me, "Name")
    End Get
  End Property

  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)
    ' Runs after the base entries, so the Networked flag appears alongside them under "Basic
    ' Properties" as its string form.
    pe.AddSubProperty(NETWORKED_TAG, Networked.ToString,
                           "Basic Properties", "", Nothing, Nothing, Nothing)
  End Sub

  Public Overrides ReadOnly Property IsTerminal As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property MinConnections As Integer
    Get
      Return 1
    End Get
  End Property

  Public MustOverride ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption

  Public Overridable ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      ' Subclasses decide membership only through ComplexOption; a non-null option means the
      ' generator is in one.
      Return ComplexOption IsNot Nothing
    End Get
  End Property

#Region " Networked "

  Private Const NETWORKED_TAG As String = "Networked"
  ''' <summary>
  ''' Networked is also declared as an indexed write-only property that takes an undo pack. Passing
  ''' Type.EmptyTypes selects the plain overload, since a name-only GetProperty would be ambiguous
  ''' between the two.
  ''' </summary>
  Private Shared ReadOnly NETWORKED_PROP As System.Reflection.PropertyInfo =
    GetType(Generator(Of SpecT)).GetProperty(NETWORKED_TAG, Type.EmptyTypes)
  <EventAffiliatedValue, Description("Whether or not this generator has the controls and protection needed" &
                                     " to participate as a networked producer in a microgrid.")>
  Public Property Networked As Boolean
    Get
      Return _networked
    End Get
    Set(value As Boolean)
      ' The plain setter wraps the change in a fresh UndoPack with an empty description; the
      ' indexed overload below does the work.
      Networked(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Generators built from a Microgrid or a Bus start networked; the copy constructors overwrite
  ''' this with the source's value.
  ''' </summary>
  Private _networked As Boolean = True
  Public WriteOnly Property Networked(undos As IUndoPack) As Boolean
    Set(value As Boolean)
      ' The four ...Event arguments are VB's implicit delegate fields behind the events declared
      ' below, so the undo manager raises them itself. The PropertyInfo, tag and change
      ' description describe this property to that machinery.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of Generator(Of SpecT), Boolean)(
        Me,
        NETWORKED_TAG,
        _networked, value,
        ChangingNetworkedEvent, AfterChangingNetworkedEvent, ChangedNetworkedEvent, ChangeNetworkedCanceledEvent,
        Sub(s) MyBase.RaisePropertyChanged(s), NETWORKED_PROP, "networked change",
        Common.Entities.UtilFuncs.BuildChangeDescription(NETWORKED_TAG, Me, _networked, value),
        undos, Nothing, True)
    End Set
  End Property
  Public Shared ReadOnly Property NetworkedDescription As String
    Get
      Return GetDisplayValue(GetType(Generator(Of SpecT)), NETWORKED_TAG)
    End Get
  End Property
  Public Event ChangingNetworked As Common.Events.UtilFuncs.EventHandler(Of Generator(Of SpecT), ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingNetworked As Common.Events.UtilFuncs.EventHandler(Of Generator(Of SpecT), ModifyingValueEventArgs(Of Boolean))
  Public Event ChangedNetworked As Common.Events.UtilFuncs.EventHandler(Of Generator(Of SpecT), ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeNetworkedCanceled As Common.Events.UtilFuncs.EventHandler(Of Generator(Of SpecT), ModifyValueCanceledEventArgs(Of Boolean))

  ''' <summary>
  ''' The base check adds nothing beyond ValidateLog; subclasses override it to add Networked rules
  ''' and still run inside VerifyUsability.
  ''' </summary>
  Public Overridable Function CheckNetworked(Optional errLog As Log = Nothing) As Log
    Return ValidateLog(errLog)
  End Function

#End Region 'Networked

#Region " Voltage "

  Public Property Voltage As Complex Implements IVoltageNode.Voltage
    Get
      ' Each read aggregates the specifications again, so the value follows later changes to them
      ' without any cached state.
      Return DetermineVoltageLevel()
    End Get
    Set(value As Complex)
      ' The undo description is built from the incoming value before delegating to the indexed
      ' setter.
      Dim desc As String = MakeVoltageChangeUndoDesc(Of Generator(Of SpecT))(Me, value)
      Voltage(New UndoPack(desc)) = value
    End Set
  End Property

  Public Shadows Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
  Public Shadows Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
  Public Shadows Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
  Public Shadows Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled

#Region " Voltage Functions "

  Public WriteOnly Property Voltage(undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
    Set(value As Complex)
      ' The per-value callback here is empty. Copying the value into the specifications is left to
      ' me_ChangedVoltage, which handles ChangedVoltage when it fires.
      SetVoltage(Of Generator(Of SpecT))(
          MyBase.UndoManager,
          Me,
          value,
          ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent, ChangeVoltageCanceledEvent,
          Sub(s) MyBase.RaisePropertyChanged(s), undos,
          Sub(v)
          End Sub, False)
    End Set
  End Property

#End Region 'Voltage Functions

  Public Overridable Function CheckVoltage(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' This only matters when powerflow will be computed and the aggregated voltage compares equal
    ' to MIXED_VOLTAGE. The registered message ties that value to specifications with differing
    ' voltage levels.
    If Driver.INSTANCE.PRMSettings.WillComputePowerflow AndAlso VoltageCompare(Voltage, MIXED_VOLTAGE) Then
      ' The type-and-ID string, with its first letter capitalized, fills the {0} slot of the
      ' MIXED_VOLTAGE prototype.
      LOGENTMGR.AddEntryIf(Of String)(ERRS.MIXED_VOLTAGE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
    End If
    Return errLog
  End Function

  Private Enum ERRS
    MIXED_VOLTAGE
  End Enum

#Region " Real/Reactive Voltage "

  Public Property RealVoltage As Double Implements IVoltageNode.RealVoltage
    Get
      Return Voltage.Real
    End Get
    Set(value As Double)
      RealVoltage(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public WriteOnly Property RealVoltage(undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
    Set(value As Double)
      ' Keeps the current reactive part: with a voltage of 12+3i, setting 13 writes 13+3i through
      ' Voltage(undos), so the usual undo and event path applies.
      Voltage(undos) = New Complex(value, ReactiveVoltage)
    End Set
  End Property

  Public Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
    Get
      Return Voltage.Imaginary
    End Get
    Set(value As Double)
      ReactiveVoltage(New UndoPack(String.Empty)) = value
    End Set
  End Property

  Public WriteOnly Property ReactiveVoltage(undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
    Set(value As Double)
      ' Mirror of the real-part setter: with 12+3i, setting 5 writes 12+5i and keeps the real
      ' part.
      Voltage(undos) = New Complex(RealVoltage, value)
    End Set
  End Property

#End Region 'Real/Reactive Voltage

#End Region 'Voltage

#Region " GeneratorSpecifications "

  Public MustOverride ReadOnly Property GeneratorSpecifications As Common.Collections.IReadOnlyList(Of GeneratorSpec)

#End Region 'GeneratorSpecifications

#End Region 'Properties

#Region " Constructors "

  ''' <summary>
  ''' Creates a new generic instance of Generator with new GUID
  ''' </summary>
  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)
  End Sub

  Public Sub New(b As Bus)
    ' A bus-only construction gets an empty name.
    Me.New(b, String.Empty)
  End Sub

  Public Sub New(b As Bus, name As String)
    MyBase.New(b, name)
  End Sub

  ''' <summary>
  ''' Create a new instance of Generator as a copy of another.
  ''' </summary>
  ''' <param name="copyUID">If true, will copy the GUID of the original.
  ''' If this generator will be a part of the same simulation as the copy, 
  ''' this field must be kept "False".</param>
  Public Sub New(copy As Generator(Of SpecT), Optional copyUID As Boolean = False)
    ' The copy is placed on the same bus as the original.
    Me.New(copy, copy.Bus, copyUID)
  End Sub

  Public Sub New(copy As Generator(Of SpecT), b As Bus, Optional copyUID As Boolean = False)
    MyBase.New(copy, b, copyUID)
    ' The base copies the rest of the entity. Networked is copied straight into the field, so no
    ' undo entry or change events occur.
    _networked = copy._networked
  End Sub

#End Region

#Region " Setting Generator Voltage "

  ''' <summary>
  ''' Sets the voltage level of every specification of this generator location
  ''' to the given value.
  ''' </summary>
  Protected Sub SetAllVoltageLevels(value As Complex, undos As IUndoPack)
    ' Each specification is cast to IVoltageNode and given the same undo pack, so its change is
    ' recorded with the change that triggered it.
    For Each spec As SpecT In Specifications
      DirectCast(spec, IVoltageNode).Voltage(undos) = value
    Next
  End Sub

#End Region

#Region " Voltage Changing Event Handlers "

  ''' <summary>
  ''' Determines the voltage level over all non-null specifications of this object
  ''' </summary>
  Private Function DetermineVoltageLevel() As Complex
    ' Null specifications are filtered out so they do not take part in the aggregate voltage.
    Return UtilFuncs.DetermineVoltageLevel(Of SpecT)(Specifications, Function(spec) Not spec.IsNull)
  End Function

  Private Sub me_ChangedVoltage(sender As IVoltageNode, args As ModifiedValueWithUndoEventArgs(Of Complex)) _
    Handles Me.ChangedVoltage
    ' Uses the event's new value and undo pack, so specification updates join the undo pack of the
    ' Voltage change that raised the event.
    SetAllVoltageLevels(args.NewValue, args.UndoPack)
  End Sub

#End Region 'Voltage Changing Event Handlers

#Region " Equals and GetHashCode "

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim otherGen = TryCast(obj, Generator(Of SpecT))
    ' Delegates to the = operator, which compares Networked first and then the base entity state.
    Return otherGen IsNot Nothing AndAlso Me = otherGen
  End Function


  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim otherGen = TryCast(other, Generator(Of SpecT))
    If otherGen Is Nothing Then Return False
    ' A Networked mismatch fails fast before the base comparison, which uses the GUID map.
    If Not _networked = otherGen._networked Then Return False
    Return MyBase.Equals(other, idMap)
  End Function


  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim otherGen = TryCast(other, Generator(Of SpecT))
    If otherGen Is Nothing Then Return False
    ' Same early Networked check as above, before the base comparison that ignores GUIDs.
    If Not _networked = otherGen._networked Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function


  Public Overloads Shared Operator =(o1 As Generator(Of SpecT), o2 As Generator(Of SpecT)) As Boolean
    If Not o1._networked = o2._networked Then Return False
    ' Casting both sides to the base entity type makes VB pick the base class's = operator instead
    ' of recursing into this one.
    Return CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)) =
           CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT))
  End Operator


  Public Overloads Shared Operator <>(o1 As Generator(Of SpecT), o2 As Generator(Of SpecT)) As Boolean
    ' Defined as the negation of = so the two operators cannot disagree.
    Return Not (o1 = o2)
  End Operator


#End Region 'Equals and GetHashCode

#Region " Logging "

  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Base entries are registered before this class's own, matching the order in
    ' GetEntryPrototypes.
    SpecifiedUnreliableFragileBusNodeEntity(Of SpecT).RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  ''' Shared fields of a generic class exist once per type argument, so each Generator(Of SpecT) has
  ''' its own manager, filled by the shared constructor below.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Generator(Of SpecT)), False)
  Shared Sub New()
    ' The single argument description matches the one value passed when CheckVoltage adds this
    ' entry.
    LOGENTMGR.Prototype(ERRS.MIXED_VOLTAGE) = MakePrototype(LogCategories.Error,
      "{0} has multiple allowable specifications, " &
      "some of which have different voltage levels, and powerflow calculations are specified.",
      "Having different voltage levels for the same generator location will result in invalid voltage areas" &
      " when performing the powerflow calculations.  Either choose different allowable specifications or" &
      " change the voltage level of the chosen specifications.",
      New String() {"The type and name of this generator specification."})
    LOGENTMGR.AssertEntityType(GetType(Generator(Of SpecT)))
  End Sub
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' Appends this class's prototypes after the base ones, so callers receive the full inherited
    ' set.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The base result is kept and then handed to both checks, so all findings gather in one log.
    ' The Networked check runs before the Voltage check.
    errLog = MyBase.VerifyUsability(errLog)
    CheckNetworked(errLog)
    CheckVoltage(errLog)
    Return errLog
  End Function

#End Region 'Logging

#Region " Serialization and Cloning "

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Written under the same tag that Deserialize reads, after the base fields.
    into.AddBoolean(NETWORKED_TAG, _networked)
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Reads the flag after the base fields, in the same order Serialize wrote it.
    _networked = ExtractBoolean(from, NETWORKED_TAG, True, errLog, StringID, String.Empty)
    Return errLog
  End Function

#End Region 'Serialization and Cloning

End Class 'Generator
