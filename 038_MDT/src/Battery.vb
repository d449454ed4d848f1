Imports System.ComponentModel

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Imports DRANONO

''' <summary>
''' A battery (energy storage) on a bus of a microgrid, described by its battery specifications.
''' </summary>
<TypeName("battery")>
Public Class Battery : Inherits SpecifiedUnreliableFragileBusNodeEntity(Of BatterySpec) : Implements IGridComponent

#Region "Shared"

    Private Enum ERRS
        UNOWNED = 0
    End Enum

    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Battery), False)

    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNOWNED) =
            MakePrototype(LogCategories.Error,
                          "{0} is not part of a bus or a bus design option.",
                          "This can happen when a battery is created but not explicitly added to a bus or bus design option.",
                          New String() {"The type and name of the this battery."})

        LOGENTMGR.AssertEntityType(GetType(Battery))
    End Sub

#End Region

#Region "Construction"

    ''' <summary>
    ''' Creates an empty battery for the indicated microgrid.
    ''' </summary>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
        BaselineSpecification = Driver.INSTANCE.NullBatterySpec
    End Sub

    ''' <summary>
    ''' Creates an empty battery for the indicated bus.
    ''' </summary>
    Public Sub New(ByVal forBus As Bus)
        Me.New(forBus, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates an empty battery for the indicated bus, with the given name.
    ''' </summary>
    Public Sub New(ByVal forBus As Bus, ByVal name As String)
        MyBase.New(forBus, name)
        BaselineSpecification = Driver.INSTANCE.NullBatterySpec
    End Sub

    ''' <summary>
    ''' Copy constructor; the copy stays on the bus of <paramref name="copy"/>.
    ''' </summary>
    Public Sub New(ByVal copy As Battery, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor for a battery owned by the given bus.
    ''' </summary>
    Public Sub New(ByVal copy As Battery, ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forBus, copyUID)
    End Sub

#End Region

#Region "Properties"

    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        Dim co As IComplexOption = ComplexOption
        If co IsNot Nothing Then pe.AddSubProperty("Complex Option", co.StringID, "Basic Properties")

        ' The realized specification and statistics are listed only when the site realization holds
        ' this microgrid and a realization of this bus.
        Dim br As BusRealization = sr?(Microgrid)?.BusRealization(Bus)
        If br IsNot Nothing Then
            Dim stats As BatteryStatistics = br.BatteryStatistics(Me)
            If stats IsNot Nothing Then stats.LoadPropertyEntries(pe, sr, Me, br.BatterySpecification(Me))
        End If
    End Sub

    ''' <summary>
    ''' The specification chosen for this battery in the given site realization, or Nothing.
    ''' </summary>
    Public Overrides Function GetChosenSpecification(ByVal fromSR As SiteRealization) As BatterySpec
        Dim br As BusRealization = fromSR?(Microgrid)?.BusRealization(Bus)
        Return br?.BatterySpecification(Me)
    End Function

    Public Overrides ReadOnly Property MinConnections As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullBatterySpec
        End Get
    End Property

    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.BatterySpecifications
        End Get
    End Property

    ''' <summary>
    ''' Whether this battery is part of a complex option.
    ''' </summary>
    Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            Return ComplexOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The complex option this battery belongs to; may be Nothing.
    ''' </summary>
    Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            Return FindBusEntityComplexOption(Me, Function(bdo) bdo.Batteries)
        End Get
    End Property

#End Region

#Region "Technology Option"

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' With fewer than two specifications there is nothing to choose between.
        If Specifications.Count < 2 Then Return Nothing

        Dim mto As New BatteryOption(myMicrogrid, Me)
        ConditionTechnologyOption(mto)
        For Each spec As BatterySpec In Specifications
            mto.ModelSuboptions.Add(New BatterySpecSuboption(mto, myMicrogrid, spec))
        Next
        Return mto
    End Function

#End Region

#Region "Verification"

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        SpecifiedUnreliableFragileBusNodeEntity(Of BatterySpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' A battery inside a complex option is owned by that option.
        If IsInComplexOption Then Return errLog
        If Bus IsNot Nothing AndAlso Bus.Batteries.ContainsKey(GUID) Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString))
        Return errLog
    End Function

#End Region

#Region "Installation"

    Public Overrides Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing)
        InstallBusEntity(Of Battery)(Me, into, Function(b) b.Batteries, undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
        InstallBusEntity(Me, into, "Battery", undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Battery", undos)
    End Sub

#End Region

#Region "Copying"

    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New Battery(Me, copyUID)
    End Function

    ''' <summary>
    ''' A clone of this battery owned by the given bus.
    ''' </summary>
    Public Overrides Function Clone(ByVal forBus As Bus, Optional ByVal copyUID As Boolean = False) As IBusEntity
        Return New Battery(Me, forBus, copyUID)
    End Function

#End Region

#Region "Equality"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim bo As Battery = TryCast(obj, Battery)
        Return bo IsNot Nothing AndAlso Me = bo
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Return TypeOf other Is Battery AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Return TypeOf other Is Battery AndAlso MyBase.NonGUIDEquals(other)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As Battery, ByVal o2 As Battery) As Boolean
        ' The casts select the base type's operator; without them this operator would recurse.
        Return CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of BatterySpec)) = CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of BatterySpec))
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As Battery, ByVal o2 As Battery) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "References"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ResolveSpecificationReferences(Driver.INSTANCE.BatterySpecifications)
    End Sub

#End Region

#Region "Event Processing"

    ''' <summary>
    ''' A specification removed from the driver is removed from this battery under the same undo
    ''' pack; a baseline that was the removed one falls back to the null specification.
    ''' </summary>
    Private Sub myDriver_RemovedBatterySpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of BatterySpec)) _
        Handles myDriver.RemovedBatterySpecification
        Specifications.Remove(args.Item, args.UndoPack)
        If args.Item Is BaselineSpecification Then BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullBatterySpec
    End Sub

#End Region

End Class
