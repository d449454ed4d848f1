' Describes an uninterruptible power supply as a battery specification that reuses the battery
' data and adds no instance fields of its own. Instances are built from a name, a copy, or a row
' of the UPS specifications table. InstallSelf and UpdateSelf pass them to the driver's UPS
' specification collection. Log entry prototypes and registrations run the battery level first and
' then add this class's own manager. Every equality check defers to the battery comparison and
' then requires the other object to be a UPSSpec.
Imports System.ComponentModel.DataAnnotations.Schema

Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports System.Numerics
Imports Common.Undoing
Imports Common.Util

<TypeName("uninterruptible power supply specification")>
Public Class UPSSpec
    Inherits BatterySpec

#Region "State Information"

    ''' <summary>
    ''' A manager of all entries created by this class
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(UPSSpec), False)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region

#Region "Specification Members"

    Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Targets the driver's UPS collection rather than any battery collection; undos is handed
        ' straight to the shared helper and may be Nothing.
        Return ExecuteInstallSelf(Me, Driver.INSTANCE.UninterruptiblePowerSupplySpecifications, undos)
    End Function

    Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Uses the same UPS collection as InstallSelf, so a spec is updated where it was
        ' installed.
        Return ExecuteUpdateSelf(Me, Driver.INSTANCE.UninterruptiblePowerSupplySpecifications, undos)
    End Function

#End Region

#Region "Classification"

    ''' <summary>
    ''' Provides the entry prototypes of all log entries that a UPS can create
    ''' </summary>
    ''' <param name="into">A list into which instances should be placed (Empty if Nothing)</param>
    ''' <remarks>Calls to this can be used to initialize the static member LOGENTMGR for this class</remarks>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' The base runs first, so the list holds inherited prototypes ahead of those owned by this
        ' class's manager.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all log entries that can be created by the UPS with the log entry registry provided
    ''' </summary>
    ''' <param name="reg">The registry where log entries should be registered</param>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Battery-level entries are registered before this class's own, in the same
        ' parent-then-child order as GetEntryPrototypes.
        BatterySpec.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region

#Region "Checkable Entity Members"

    Public Overridable Function CheckUPSSpecNotesForToDos(Optional ByVal toDoLog As Log = Nothing, _
                                                          Optional ByVal ignoreCase As Boolean = True) As Log

        ' Delegates with the same arguments and returns whatever log the entity-level check
        ' produces.
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)

    End Function

#End Region

#Region "ICloneable Interface Members"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' copyUID defaults to False here, so a plain Clone() call leaves the choice of identifier
        ' to the copy constructor's default path.
        Return New UPSSpec(Me, copyUID)
    End Function

#End Region

#Region "IEquatable(Of IEntity) Interface Methods"

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As UPSSpec = TryCast(obj, UPSSpec)
        ' Me = other binds to the UPSSpec operator below, so a plain BatterySpec holding the same
        ' values still gives False.
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        ' Passing the battery-level comparison is not enough: the other entity must also be a
        ' UPSSpec.
        Return TypeOf other Is UPSSpec
    End Function

#End Region

#Region "IUniquelyNamed Interface Methods"

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        ' Same rule as the GUID-mapped Equals: matching battery data from a non-UPS object gives
        ' False.
        Return TypeOf other Is UPSSpec
    End Function

#End Region

#Region "Operator Overloads"

    Public Overloads Shared Operator =(ByVal o1 As UPSSpec, ByVal o2 As UPSSpec) As Boolean
        ' The casts make this bind to the BatterySpec operator. Without them, o1 = o2 would call
        ' this operator again and recurse without end.
        Return DirectCast(o1, BatterySpec) = DirectCast(o2, BatterySpec)
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As UPSSpec, ByVal o2 As UPSSpec) As Boolean
        ' Defined through = so the two operators can never disagree.
        Return Not o1 = o2
    End Operator

#End Region

#Region "Constructors"

    Public Sub New()
        ' Starts with an empty name, to be set later.
        MyBase.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(ByVal specRow As SpecificationDBDataSet.UPSSpecsRow)
        ' The name is set through the name constructor first, and ResetUID then replaces the
        ' identifier with the stored GUID so the loaded spec keeps its persisted identity.
        Me.New(specRow.StringID)
        Me.ResetUID(specRow.GUID)
        Me.Notes = specRow.Notes
        Me.MaxChargeRate = specRow.MaxChargeRate
        Me.MaxDischargeRate = specRow.MaxDischargeRate
        ' Efficiency index k holds the value at k*25 percent, as for batteries. For example,
        ' ChargeEff50 goes to index 2, and index 4 is full rate.
        Me.ChargeEfficiencies(0) = specRow.ChargeEff0
        Me.ChargeEfficiencies(1) = specRow.ChargeEff25
        Me.ChargeEfficiencies(2) = specRow.ChargeEff50
        Me.ChargeEfficiencies(3) = specRow.ChargeEff75
        Me.ChargeEfficiencies(4) = specRow.ChargeEff100
        Me.DischargeEfficiencies(0) = specRow.DischargeEff0
        Me.DischargeEfficiencies(1) = specRow.DischargeEff25
        Me.DischargeEfficiencies(2) = specRow.DischargeEff50
        Me.DischargeEfficiencies(3) = specRow.DischargeEff75
        Me.DischargeEfficiencies(4) = specRow.DischargeEff100
        Me.EnergyCapacity = specRow.EnergyCapacity
        Me.MaxStateOfCharge = specRow.MaxStateOfCharge
        Me.MinStateOfCharge = specRow.MinStateOfCharge
        Me.DesiredStateOfCharge = specRow.DesiredStateOfCharge
        Me.OperationalCost = specRow.OpCost
        Me.Cost = specRow.Cost
        Me.Volume = specRow.Volume
        Me.Weight = specRow.Weight
        ' The two stored columns become the real and reactive parts of the complex voltage.
        Me.Voltage = New Complex(specRow.VoltageReal, specRow.VoltageReactive)
        ' The row keeps only a key for the unit system, which FindUnitSystem turns back into the
        ' object.
        Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)
    End Sub

    Public Sub New(ByVal copy As UPSSpec, Optional ByVal copyUID As Boolean = False)
        ' The base copy constructor does all the copying; copyUID decides there whether the copy
        ' shares the source's identifier.
        MyBase.New(copy, copyUID)
    End Sub

#End Region

End Class
