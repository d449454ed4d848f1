' Defines the hydro generator specification entity, which adds no data of its own to
' RenewableGeneratorSpec and mainly ties the inherited behaviour to hydro-specific storage and
' types. Installing and updating go through shared helpers against the driver's
' HydroGeneratorSpecifications collection, optionally recording undo steps. Equality defers to the
' base comparison and then requires the other object to be a hydro spec as well. One constructor
' builds an instance from a specification database row, carrying over its GUID and stored values.
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing
Imports Common.Logging
Imports Common.Util
Imports Common.Collections

<TypeNameAttribute("hydro generator specification")>
Public Class HydroGeneratorSpec
    Inherits RenewableGeneratorSpec
    ''' <summary>
    ''' Holds the log entry prototypes owned by this class alone; it is shared by all instances and
    ''' feeds both GetEntryPrototypes and RegisterAllLogEntries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(HydroGeneratorSpec), False)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of HydroGeneratorSpec)(Me, "Name")
        End Get
    End Property

    Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
        ' Targets the driver's hydro specification collection, the same one UpdateSelf below works
        ' on; undos may be Nothing.
        Return ExecuteInstallSelf(Of HydroGeneratorSpec)(Me, Driver.INSTANCE.HydroGeneratorSpecifications, undos)
    End Function

    Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean
        Return ExecuteUpdateSelf(Of HydroGeneratorSpec)(Me, Driver.INSTANCE.HydroGeneratorSpecifications, undos)
    End Function

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' Base prototypes go first, then this class's own, so the list runs from the most general
        ' entries to the most specific.
        MyBase.GetEntryPrototypes(into)

        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Registration starts from GeneratorSpec's entries before adding this class's; Shadows is
        ' needed because shared methods cannot be overridden.
        GeneratorSpec.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New HydroGeneratorSpec(Me, copyUID)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim genSpec As HydroGeneratorSpec = TryCast(obj, HydroGeneratorSpec)
        ' The = operator compares only the RenewableGeneratorSpec part, since this type declares
        ' no fields of its own.
        Return genSpec IsNot Nothing AndAlso Me = genSpec
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        ' The type test keeps a spec that matches on the base fields but is of another type from
        ' counting as equal.
        Return MyBase.Equals(other, idMap) AndAlso
            TypeOf other Is HydroGeneratorSpec
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        Return MyBase.NonGUIDEquals(other) AndAlso
            TypeOf other Is HydroGeneratorSpec
    End Function

    Public Shared Operator =(o1 As HydroGeneratorSpec, o2 As HydroGeneratorSpec) As Boolean
        Return CType(o1, RenewableGeneratorSpec) = CType(o2, RenewableGeneratorSpec)
    End Operator

    Public Shared Operator <>(o1 As HydroGeneratorSpec, o2 As HydroGeneratorSpec) As Boolean
        Return Not (o1 = o2)
    End Operator

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub
    Public Sub New(specRow As SpecificationDBDataSet.HydroGeneratorSpecsRow)
        Me.New(specRow.StringID)

        ' The row's stored GUID replaces the one given at construction, so the rebuilt entity
        ' keeps its persisted identity.
        Me.ResetUID(specRow.Guid)
        Me.Notes = specRow.Notes
        Me.Capacity = specRow.Capacity
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        ' Voltage is stored as two columns and rejoined as a complex number, real part first, then
        ' reactive part.
        Me.Voltage = New Numerics.Complex(specRow.VoltageReal, specRow.VoltageReactive)
        Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)
    End Sub
    Public Sub New(copy As HydroGeneratorSpec, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

    End Sub
End Class
