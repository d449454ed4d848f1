' Describes a wind generator as a renewable generator specification and adds no instance fields;
' all its data lives in the base classes. Instances come from a name, a copy, or a row of the wind
' generator specifications table. InstallSelf and UpdateSelf store them in the driver's wind
' generator collection. Log prototypes and registrations are built on top of the parent levels.
' Equality defers to the renewable generator comparison and then requires the other object to be a
' WindGeneratorSpec.
Imports System.ComponentModel.DataAnnotations.Schema

Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports System.Numerics
Imports Common.Undoing
Imports Common.Util

<TypeName("wind generator specification")>
Public Class WindGeneratorSpec
    Inherits RenewableGeneratorSpec

#Region "State Information"

    ''' <summary>
    ''' A manager of all entries created by this class
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WindGeneratorSpec), False)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region

#Region "Specification Members"

    Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Targets the driver's wind generator collection; undos is handed straight to the helper
        ' and may be Nothing.
        Return ExecuteInstallSelf(Me, Driver.INSTANCE.WindGeneratorSpecifications, undos)
    End Function

    Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Writes back into the same collection InstallSelf uses.
        Return ExecuteUpdateSelf(Me, Driver.INSTANCE.WindGeneratorSpecifications, undos)
    End Function

#End Region

#Region "Classification"

    ''' <summary>
    ''' Provides the entry prototypes of all log entries that a wind generator can create
    ''' </summary>
    ''' <param name="into">A list into which instances should be placed (Empty if Nothing)</param>
    ''' <remarks>Calls to this can be used to initialize the static member LOGENTMGR for this class</remarks>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' Inherited prototypes are added before this class's own, so parent entries come first in
        ' the list.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all log entries that can be created by the wind generator with the log entry registry provided
    ''' </summary>
    ''' <param name="reg">The registry where log entries should be registered</param>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Registration starts from GeneratorSpec's shared method rather than
        ' RenewableGeneratorSpec's, then adds the entries held by this class's manager.
        GeneratorSpec.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Checkable Entity Members"

#End Region

#Region "ICloneable Interface Members"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' The copy constructor passes copyUID to the base, which decides whether the clone keeps
        ' the source's identifier.
        Return New WindGeneratorSpec(Me, copyUID)
    End Function

#End Region

#Region "IEquatable(Of IEntity) Interface Methods"

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As WindGeneratorSpec = TryCast(obj, WindGeneratorSpec)
        ' Me = other binds to the WindGeneratorSpec operator, so any other renewable generator
        ' spec with equal values gives False.
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        ' Equal renewable-generator data is not enough; the other entity must itself be a
        ' WindGeneratorSpec.
        Return TypeOf other Is WindGeneratorSpec
    End Function

#End Region

#Region "IUniquelyNamed Interface Methods"

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        ' Applies the same type requirement to the comparison that ignores GUIDs.
        Return TypeOf other Is WindGeneratorSpec
    End Function

#End Region

#Region "Operator Overloads"

    Public Overloads Shared Operator =(ByVal o1 As WindGeneratorSpec, ByVal o2 As WindGeneratorSpec) As Boolean
        ' Casting to RenewableGeneratorSpec picks the base operator; comparing the uncast operands
        ' would call this operator again and never return.
        Return DirectCast(o1, RenewableGeneratorSpec) = DirectCast(o2, RenewableGeneratorSpec)
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As WindGeneratorSpec, ByVal o2 As WindGeneratorSpec) As Boolean
        ' Written as the negation of = so the two operators always agree.
        Return Not o1 = o2
    End Operator

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(ByVal specRow As SpecificationDBDataSet.WindGeneratorSpecsRow)
        ' The name is set first, and ResetUID then swaps in the stored GUID so the loaded spec
        ' matches its table row.
        Me.New(specRow.StringID)
        Me.ResetUID(specRow.GUID)
        Me.Notes = specRow.Notes
        ' Capacity is the only rating read from the row; there are no efficiency tables like those
        ' on battery-based specs.
        Me.Capacity = specRow.Capacity
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        ' Real and reactive voltage columns are joined into one complex value.
        Me.Voltage = New Complex(specRow.VoltageReal, specRow.VoltageReactive)
        ' The stored unit system key is resolved back into its object.
        Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)
    End Sub

    Public Sub New(ByVal copy As WindGeneratorSpec, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region

End Class
