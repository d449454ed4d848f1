' An abstract generator specification that adds a power capacity and a complex voltage to the base
' specification, with undoable setters, validation, copying, comparison and archive serialization.
' Each plain setter wraps its value in a new UndoPack and forwards to the matching indexed
' overload, which hands the change, its four Changing/AfterChanging/Changed/Canceled events and a
' property-changed callback to the undo machinery. Real and reactive parts are changed by
' rebuilding the whole complex voltage, so they take the voltage path too. Validation draws its
' entries from a shared log entry manager whose prototypes the shared constructor fills. Copying,
' difference, equality and serialization each let the base class act first and then handle the two
' fields.
Imports Common.Collections.UtilFuncs
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports System.Numerics
Imports System.Reflection

<TypeName("generator specification")>
Public MustInherit Class GeneratorSpec
    Inherits Specification
    Implements IVoltageNode

    ''' <summary>
    ''' Integer keys for the log entry prototypes held by LOGENTMGR and passed to AddEntryIf.
    ''' </summary>
    Private Enum ERRS
        ZERO_CAPACITY
        NEGATIVE_CAPACITY
        NEGATIVE_VOLTAGE
    End Enum


    'logging
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(GeneratorSpec), False)
    ''' <summary>
    ''' Lookup by the "Capacity" tag with no parameter types matches the parameterless Capacity
    ''' property, not its indexed undo overload. The result is handed to the undo manager with each
    ''' capacity change.
    ''' </summary>
    Private Shared ReadOnly CAPACITY_PROP As PropertyInfo = GetType(GeneratorSpec).GetProperty(CAP_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Runs once before the type is first used. A negative capacity is set up as an error and a
    ''' zero capacity as a warning, and each takes one format argument, the type and name of the
    ''' spec.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NEGATIVE_CAPACITY) = MakePrototype(LogCategories.Error,
                                                                   "{0} has a negative power generating capacity.",
                                                                   "The amount of power produced by a generator must be a non-negative number.  The value can be 0 if you wish to define a generator that costs money but can produce no power.  However, be aware that such a generator will not be useful in the analyses carried out by the MDT.  If it is your intent to represent a load rather than a generator, please define a load section instead.",
                                                                   New String() {"The type and name of this generator specification."})
        LOGENTMGR.Prototype(ERRS.ZERO_CAPACITY) = MakePrototype(LogCategories.Warning,
                                                               "{0} has a power generating capacity value of zero.",
                                                               "Generator power generating capacity values should be greater than 0.  They can be equal to zero if you wish to define a generator that costs money but can produce no power. However, be aware that such a generator will not be useful in the analyses carried out by the MDT.",
                                                               New String() {"The type and name of this generator specification."})
        LOGENTMGR.AssertEntityType(GetType(GeneratorSpec))
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    Public Event ChangingCapacity As EventHandler(Of GeneratorSpec, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingCapacity As EventHandler(Of GeneratorSpec, ModifyingValueEventArgs(Of Double))
    Public Event ChangedCapacity As EventHandler(Of GeneratorSpec, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeCapacityCanceled As EventHandler(Of GeneratorSpec, ModifyValueCanceledEventArgs(Of Double))

    Private Const VOLT_TAG As String = "Voltage"
    Private Const CAP_TAG As String = "Capacity"

    Private _capacity As Double

    <EventAffiliatedValue>
    Public Property Capacity As Double
        Get
            Return _capacity
        End Get
        Set
            ' A fresh UndoPack lets a plain assignment take the same undoable path as callers such
            ' as CopyFrom, which pass one pack for several changes.
            Capacity(New UndoPack()) = Value
        End Set
    End Property
    Public WriteOnly Property Capacity(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' The old value and the change description are both read from _capacity at call time,
            ' before the change is applied. For 5 to 8, the description is built from 5 and 8.
            UndoManager.ExecuteUndoablePropertyChange(Me,
                                                 CAP_TAG,
                                                 _capacity,
                                                 value,
                                                 ChangingCapacityEvent,
                                                 AfterChangingCapacityEvent,
                                                 ChangedCapacityEvent,
                                                 ChangeCapacityCanceledEvent,
                                                 Sub(s As String)
                                                     RaisePropertyChanged(s)
                                                 End Sub,
                                                 CAPACITY_PROP,
                                                 "capacity change",
                                                 Common.Entities.UtilFuncs.BuildChangeDescription(CAP_TAG, Me, _capacity, value),
                                                 undos)
        End Set
    End Property

    ''' <summary>
    ''' Specs that are null skip every check. Negative and zero capacity cannot both hold, so one
    ''' call adds at most one of the two entries. For example, -5 gives the error, 0 gives the
    ''' warning and 12 gives nothing.
    ''' </summary>
    Public Overridable Function CheckCapacity(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If IsNull Then Return errLog

        If _capacity < 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        End If

        If _capacity = 0 Then
            LOGENTMGR.AddEntryIf(ERRS.ZERO_CAPACITY, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        End If

        Return errLog
    End Function

    Public Event ChangingVoltage As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
    Public Event AfterChangingVoltage As EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
    Public Event ChangedVoltage As EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
    Public Event ChangeVoltageCanceled As EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled

    Private _voltage As Complex

    Public Property Voltage As Complex Implements IVoltageNode.Voltage
        Get
            Return _voltage
        End Get
        Set
            Voltage(New UndoPack()) = Value
        End Set
    End Property

    Public WriteOnly Property Voltage(ByVal undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
        Set(ByVal value As Complex)
            ' The closing lambda is the only place this path writes _voltage, so the shared
            ' SetVoltage helper decides whether and when the field changes.
            SetVoltage(Of GeneratorSpec)(UndoManager,
                                         Me,
                                         value,
                                         ChangingVoltageEvent,
                                         AfterChangingVoltageEvent,
                                         ChangedVoltageEvent,
                                         ChangeVoltageCanceledEvent,
                                         Sub(s As String)
                                             RaisePropertyChanged(s)
                                         End Sub,
                                         undos,
                                         Sub(v As Complex) _voltage = v)
        End Set
    End Property
    Public Property RealVoltage As Double Implements IVoltageNode.RealVoltage
        Get
            Return _voltage.Real
        End Get
        Set
            RealVoltage(New UndoPack()) = Value
        End Set
    End Property
    Public WriteOnly Property RealVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
        Set(ByVal value As Double)
            ' The current imaginary part is kept. For a voltage of (10, 3), setting 12 gives (12,
            ' 3), and the change goes through Voltage(undos) with the voltage events.
            Voltage(undos) = New Complex(value, _voltage.Imaginary)
        End Set
    End Property
    Public Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
        Get
            Return _voltage.Imaginary
        End Get
        Set
            ReactiveVoltage(New UndoPack()) = Value
        End Set
    End Property
    Public WriteOnly Property ReactiveVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
        Set(ByVal value As Double)
            ' Mirrors RealVoltage: the real part is kept and only the imaginary part is replaced
            ' before the whole voltage is set.
            Voltage(undos) = New Complex(_voltage.Real, value)
        End Set
    End Property

    ''' <summary>
    ''' Base entries come first, then capacity in power style, then the nominal voltage entries from
    ''' the shared helper.
    ''' </summary>
    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
        MyBase.LoadPropertyEntries(pe)

        pe.AddSubProperty(CAP_TAG, Capacity, , , PropertyEntry.POWER_STYLE)

        GetNominalVoltageProperties(pe, Me)
    End Sub

    ''' <summary>
    ''' Appends this class's prototypes after those gathered by the base class.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)

        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    ''' <summary>
    ''' Shadows the base shared method and calls it first, so the registry receives both the base
    ''' entries and these capacity entries.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Specification.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Runs no voltage checks of its own here. It is overridable so subclasses can add them, and
    ''' VerifyUsability will then include them.
    ''' </summary>
    Public Overridable Function CheckVoltage(Optional ByVal errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' The base result is reused as the shared log, and the overridable capacity and voltage checks
    ''' append to it in that order.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckCapacity(errLog)
        CheckVoltage(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Case is ignored by default when searching the notes.
    ''' </summary>
    Public Overridable Function CheckSpecNotesForToDos(Optional toDoLog As Log = Nothing,
                                                       Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub
    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Fields are copied directly, so no undo records or change events are produced, unlike
    ''' CopyFrom.
    ''' </summary>
    Public Sub New(ByVal copy As GeneratorSpec, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        _capacity = copy._capacity
        _voltage = copy._voltage
    End Sub

    ''' <summary>
    ''' Copying onto itself returns at once. When no pack is given, one is built so the base copy
    ''' and both field changes share a single undo pack.
    ''' </summary>
    Public Overrides Sub CopyFrom(ByVal other As IEntity,
                                  Optional ByVal copyUID As Boolean = False,
                                  Optional ByVal undos As IUndoPack = Nothing)
        If other Is Me Then Return

        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

        MyBase.CopyFrom(other, copyUID, undos)

        Dim genOther As GeneratorSpec = TryCast(other, GeneratorSpec)
        ' When other is not a GeneratorSpec, only the base part is copied. Otherwise the indexed
        ' setters are used, so both fields are undoable and raise events.
        If genOther IsNot Nothing Then
            Capacity(undos) = genOther._capacity
            Voltage(undos) = genOther._voltage
        End If
    End Sub

    ''' <summary>
    ''' The base class fills the dictionary first. Each differing field is added under its tag as
    ''' (this value, other value). For example, capacities 5 and 7 give "Capacity" mapped to (5, 7).
    ''' </summary>
    Public Overrides Function Difference(ByVal other As Specification,
                             Optional ByVal intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))
        intoDict = MyBase.Difference(other, intoDict)

        If other Is Nothing Then Return intoDict

        Dim genOther As GeneratorSpec = TryCast(other, GeneratorSpec)
        ' A non-generator other contributes only the base differences.
        If genOther Is Nothing Then Return intoDict

        If Capacity <> genOther.Capacity Then intoDict.Add(CAP_TAG, New Pair(Of Object, Object)(Capacity, genOther.Capacity))
        If Voltage <> genOther.Voltage Then intoDict.Add(VOLT_TAG, New Pair(Of Object, Object)(Voltage, genOther.Voltage))

        Return intoDict
    End Function

    ''' <summary>
    ''' Defers to the = operator, which compares the Specification part and then both fields.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim Spec As GeneratorSpec = TryCast(obj, GeneratorSpec)

        Return Spec IsNot Nothing AndAlso Me = Spec
    End Function
    ''' <summary>
    ''' The type check comes before the base comparison, so a non-generator other returns False
    ''' without consulting idMap.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        Dim genOther As GeneratorSpec = TryCast(other, GeneratorSpec)
        If genOther Is Nothing Then Return False

        If Not MyBase.Equals(other, idMap) Then Return False

        Return genOther._capacity = _capacity AndAlso
          genOther._voltage = _voltage
    End Function

    ''' <summary>
    ''' Same comparison as above, but uses the base class's NonGUIDEquals for the inherited part.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Dim genOther As GeneratorSpec = TryCast(other, GeneratorSpec)
        If genOther Is Nothing Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return genOther._capacity = _capacity AndAlso
          genOther._voltage = _voltage
    End Function

    Public Shared Operator =(ByVal o1 As GeneratorSpec, ByVal o2 As GeneratorSpec) As Boolean
        ' Handles the same instance, including both being Nothing, before any field is read.
        If o1 Is o2 Then Return True
        If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False

        Return o1._capacity = o2._capacity AndAlso
          o1._voltage = o2._voltage
    End Operator
    Public Shared Operator <>(ByVal o1 As GeneratorSpec, ByVal o2 As GeneratorSpec) As Boolean
        ' Defined as the exact negation of =, so both operators always agree.
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' After the base data, capacity is written as a double and voltage as a complex under the same
    ''' tags that Deserialize reads.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddDouble(CAP_TAG, _capacity)
        into.AddComplex(VOLT_TAG, _voltage)

        Return errLog
    End Function
    ''' <summary>
    ''' Missing values default to 0 capacity and Complex.Zero voltage. The fields are assigned
    ''' directly, so loading raises no change events and records no undo.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _capacity = ExtractDouble(from, CAP_TAG, 0, errLog, StringID)
        _voltage = ExtractComplex(from, VOLT_TAG, Complex.Zero, errLog, StringID, VoltageString(Complex.Zero))

        Return errLog
    End Function

End Class
