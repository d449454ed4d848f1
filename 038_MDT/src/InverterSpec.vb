Imports System.Numerics
Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Data
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports MDT.SpecificationDBDataSet
Imports Tuples

''' <summary>
''' An <see cref="InverterSpec"/> is a <see cref="Specification"/> for a particular inverter.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("inverter specification")>
Public Class InverterSpec
    Inherits Specification
    Implements IVoltageNode

#Region "Event Handlers"
    Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
    Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
    Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
    Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled
#End Region


    ' tags for dictionary keys
    Private Const VOLT_TAG As String = "Voltage"

    ' internals for properties
    Private _voltage As Complex

    ''' <summary>
    ''' This is shared by every InverterSpec. It supplies both GetEntryPrototypes and
    ''' RegisterAllLogEntries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(InverterSpec), False)

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of InverterSpec)(Me, "Name")
        End Get
    End Property


#End Region

#Region "Methods"
    Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
        ' The spec is installed into Driver.INSTANCE.InverterSpecifications, with changes
        ' recorded in undos when a pack is given.
        Return ExecuteInstallSelf(Of InverterSpec)(Me, Driver.INSTANCE.InverterSpecifications, undos)
    End Function

    Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean
        Return ExecuteUpdateSelf(Of InverterSpec)(Me, Driver.INSTANCE.InverterSpecifications, undos)
    End Function

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)

        MyBase.LoadPropertyEntries(pe)
        UtilFuncs.GetNominalVoltageProperties(pe, Me)

    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' The clone receives a copy of the voltage, and copyUID decides whether it keeps this
        ' UID.
        Return New InverterSpec(Me, copyUID)
    End Function


#End Region

#Region "IVoltageNode Interface"

    ' 2018.09.23 Now relying on voltage's builtin set raise event routine. This means that voltage should not fail in the INSTALL STATE.
    Public Overloads Property Voltage As Complex Implements IVoltageNode.Voltage
        Get
            Return _voltage
        End Get
        Set(value As Complex)
            ' A fresh, unnamed UndoPack is made on each set, so a plain assignment still
            ' raises the voltage events and records its undo. The pack is just not shared with
            ' any caller.
            Me.Voltage(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property Voltage(undos As IUndoPack) As Complex Implements IVoltageNode.Voltage
        Set(value As Complex)
            ' The final delegate is the only place _voltage changes through this setter, so
            ' the change events, RaisePropertyChanged and undo recording all come from
            ' SetVoltage.
            UtilFuncs.SetVoltage(Of InverterSpec)(MyBase.UndoManager, Me, value, ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent, ChangeVoltageCanceledEvent, AddressOf MyBase.RaisePropertyChanged, undos, Sub(v As Complex) _voltage = v, True)
        End Set
    End Property

    Public Overloads Property RealVoltage As Double Implements IVoltageNode.RealVoltage
        Get
            Return _voltage.Real
        End Get
        Set(value As Double)
            Me.RealVoltage(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property RealVoltage(undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
        Set(value As Double)
            ' Only the real part changes. The current imaginary part is kept and the write
            ' goes through Voltage(undos), so events and undo still apply. For example, 230+5i
            ' with a value of 240 gives 240+5i.
            Me.Voltage(undos) = New Complex(value, _voltage.Imaginary)
        End Set
    End Property

    Public Overloads Property ReactiveVoltage As Double Implements IVoltageNode.ReactiveVoltage
        Get
            Return _voltage.Imaginary
        End Get
        Set(value As Double)
            Me.ReactiveVoltage(New UndoPack("")) = value
        End Set
    End Property

    Public Overloads WriteOnly Property ReactiveVoltage(undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
        Set(value As Double)
            ' Only the imaginary part changes. For example, 230+5i with a value of 0 gives
            ' 230+0i.
            Me.Voltage(undos) = New Complex(_voltage.Real, value)
        End Set
    End Property

    Public Overridable Function CheckVoltage(Optional errLog As Log = Nothing) As Log
        ' This only passes the log through ValidateLog. It holds no voltage rules here, and
        ' overrides can add some.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckVoltage(errLog)
        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Base Specification entries are registered before this type's entries.
        Specification.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Copy and (In)equality Methods"

    Public Overrides Sub CopyFrom(other As IEntity, Optional copyUID As Boolean = False, Optional undos As Common.Undoing.IUndoPack = Nothing)
        If other Is Me Then Return
        ' The pack is built before the base copy so that the base fields and the voltage are
        ' recorded in one undo pack.
        If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

        MyBase.CopyFrom(other, copyUID, undos)

        Dim copyOrig = TryCast(other, InverterSpec)
        If Not copyOrig Is Nothing Then
            ' The voltage is copied only from another InverterSpec. It goes through the
            ' undoable setter, unlike the copy constructor.
            Me.Voltage(undos) = copyOrig._voltage
        End If

    End Sub

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim o2 = TryCast(obj, InverterSpec)
        ' The = operator compares the base Specification fields as well as the voltage.
        Return (Not o2 Is Nothing) AndAlso Me = o2
    End Function

    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False

        ' The underlying other is not equal if it has a different type, but we've already 
        ' ensured equality with the above call to base equals.
        Dim o2 = TryCast(other, InverterSpec)
        If o2 Is Nothing Then Return False

        ' If we get through all that, then me and other are truely equivalent (excluding similar guids)
        Return Me._voltage = o2._voltage
    End Function

    Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim o2 = TryCast(other, InverterSpec)
        If o2 Is Nothing Then Return False

        Return Me._voltage = o2._voltage
    End Function

    Public Overloads Overrides Function Difference(other As Specification, Optional intoDict As IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As IDictionary(Of String, Pair(Of Object, Object))
        intoDict = MyBase.Difference(other, intoDict)

        ' A missing or non-inverter other yields only the base differences.
        If other Is Nothing Then Return intoDict
        Dim oth = TryCast(other, InverterSpec)
        If oth Is Nothing Then Return intoDict

        ' Add is used, so the base Difference must not already hold a "Voltage" key.
        If Me.Voltage <> oth.Voltage Then intoDict.Add(VOLT_TAG, New Pair(Of Object, Object)(Me.Voltage, oth.Voltage))

        Return intoDict
    End Function

    Public Shared Operator =(o1 As InverterSpec, o2 As InverterSpec) As Boolean
        ' This also covers both operands being Nothing.
        If o1 Is o2 Then Return True
        ' Because we now know that at least one is not nothing...
        If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False
        ' Since we know that spec equals is true then o1 is not nothing and it's safe to have the below statement execute without 
        ' worry about a potential nothing exception
        Return o1._voltage = o2._voltage
    End Operator

    Public Shared Operator <>(o1 As InverterSpec, o2 As InverterSpec) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization and DB Support"

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Deserialize reads this same VOLT_TAG, so the two must stay in step.
        into.AddComplex(VOLT_TAG, _voltage)

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' This writes the field directly, so loading raises no voltage events. Complex.Zero is
        ' passed as the default voltage for this read.
        _voltage = Common.Serialization.UtilFuncs.ExtractComplex(from, VOLT_TAG, Complex.Zero, errLog, Me.StringID, UtilFuncs.VoltageString(Complex.Zero, "No", "No", Nothing))

        Return errLog
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new Inverter specification with the given name, but no actual specification information
    ''' </summary>
    ''' <param name="name">The name of the specification</param>
    ''' <remarks></remarks>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Hybrid constructor that is intended to initialize a specification with the properties of the given DataRow
    ''' </summary>
    ''' <param name="specRow">The specification row that contains the information with which to populate this specification</param>
    Public Sub New(specRow As InverterSpecsRow)
        ' First call to master constructor with name, then set extra fields and properties.
        Me.New(specRow.StringID)

        ' The row's GUID becomes this spec's UID, so the object matches its database row.
        ResetUID(specRow.GUID)
        Me.Notes = specRow.Notes
        OperationalCost = specRow.OpCost
        Cost = specRow.Cost
        Volume = specRow.Volume
        Weight = specRow.Weight
        ' This goes through the Voltage property, so loading a row raises the voltage events.
        ' VoltageReal and VoltageReactive become the real and imaginary parts.
        Voltage = New Complex(specRow.VoltageReal, specRow.VoltageReactive)
        UnitSystem = FindUnitSystem(specRow.UnitSystem)
    End Sub


    Public Sub New(copy As InverterSpec, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        ' The field is written directly, so no voltage events are raised and no undo is
        ' recorded while constructing.
        Me._voltage = copy._voltage
    End Sub

#End Region

End Class
