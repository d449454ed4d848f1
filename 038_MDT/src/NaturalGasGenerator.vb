' Specializes the fossil generator for natural gas specifications and ties it to the shared Driver
' instance, which supplies the spec catalog, the null spec and spec-removal notifications. Lookups
' into a SiteRealization step through microgrid, bus realization and per-generator spec or
' statistics using null-conditional access, so any missing link yields Nothing.
' MakeTechnologyOption builds an option with one suboption per specification, but only when there
' are at least two to choose between. Installing, cloning and ownership checks go through shared
' helpers keyed to the bus's NaturalGasGenerators collection. Equality adds a type check and
' otherwise defers to the base class.
Imports MDT.UtilFuncs

Imports Common
Imports Common.Data
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Imports DRANONO

<TypeNameAttribute("natural gas generator")>
Public Class NaturalGasGenerator
    Inherits FossilGenerator(Of NaturalGasGeneratorSpec)

    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(NaturalGasGenerator), False)
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on the spec-removal handler bind. Every
    ''' constructor assigns it from Driver.INSTANCE.
    ''' </summary>
    Protected WithEvents myDriver As Driver

    Private Enum ERRS
        UNOWNED
    End Enum

    Shared Sub New()
        ' UNOWNED is logged by CheckIsOwned when the generator is neither inside a complex option
        ' nor registered in its bus.
        LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error, "{0} is not part of a bus or a bus design option.", "This can happen when a generator is created but not explicitly explicitly added to a bus or bus design option.", "The type and name of the this generator.")

        LOGENTMGR.AssertEntityType(GetType(NaturalGasGenerator))
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of NaturalGasGenerator)(Me, "Name")
        End Get
    End Property

    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullNaturalGasGeneratorSpec
        End Get
    End Property

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' If sr is Nothing or has no realization for this microgrid or bus, the chain yields
        ' Nothing and only the base entries are loaded.
        Dim br = sr?(Me.Microgrid)?.BusRealization(Me.Bus)
        Dim fs = br?.NaturalGasGeneratorStatistics(Me)
        If fs Is Nothing Then Return

        ' br cannot be Nothing here, because a non-Nothing fs could only come from it.
        Dim sp = br.NaturalGasGeneratorSpecification(Me)

        fs.LoadFuelBasedGeneratorStatisticsPropertyEntries(pe, Me, sp, sr, PropertyEntry.NAT_GAS_PER_OUTAGE_STYLE, PropertyEntry.ENERGY_PER_NG_STYLE)
    End Sub

    Public Overrides ReadOnly Property AllSpecifications As System.Collections.Generic.IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.NaturalGasGeneratorSpecifications
        End Get
    End Property

    Public Overrides ReadOnly Property ComplexOption As IComplexOption
        Get
            Return FindBusEntityComplexOption(Of NaturalGasGenerator)(Me, Function(bdo) bdo.NaturalGasGenerators)
        End Get
    End Property

    Public Overrides Overloads Function GetChosenSpecification(ByVal fromSR As SiteRealization) As NaturalGasGeneratorSpec
        ' Guards myBus up front because myBus.Microgrid would throw on Nothing. The remaining
        ' lookups return Nothing when a realization is absent.
        If myBus Is Nothing Then Return Nothing
        Return fromSR?(myBus.Microgrid)?.BusRealization(myBus)?.NaturalGasGeneratorSpecification(Me)
    End Function

    Public Overloads Overrides ReadOnly Property GeneratorSpecifications As IReadOnlyList(Of GeneratorSpec)
        Get
            ' Presents the typed spec list as a read-only list of the base GeneratorSpec type.
            Return New ListBaseView(Of NaturalGasGeneratorSpec, GeneratorSpec)(Specifications)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property FossilGeneratorSpecifications As IReadOnlyList(Of FossilGeneratorSpec)
        Get
            Return New ListBaseView(Of NaturalGasGeneratorSpec, FossilGeneratorSpec)(Specifications)
        End Get
    End Property

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' With zero or one specification there is no choice to model, so no option is produced.
        If Specifications.Count < 2 Then
            Return Nothing
        Else
            Dim opt = New NaturalGasGeneratorOption(myMicrogrid, Me)
            ' The option is conditioned before its suboptions are added; each spec then
            ' contributes exactly one suboption.
            UtilFuncs.ConditionTechnologyOption(opt)
            MakeAllSuboptions(opt)
            Return opt
        End If
    End Function

    Public Overrides Sub Install(ByVal into As Bus, Optional ByVal undos As IUndoPack = Nothing)
        ' The lambda picks the bus collection this generator is stored in.
        InstallBusEntity(Of NaturalGasGenerator)(Me, into, Function(b) b.NaturalGasGenerators, undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing)
        InstallBusEntity(Me, into, "Natural Gas Generator", undos)
    End Sub

    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Natural Gas Generator", undos)
    End Sub

    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' A generator held by a complex option counts as owned even if no bus lists it.
        If Me.IsInComplexOption Then Return errLog
        ' Otherwise it must be listed, by GUID, in its own bus's NaturalGasGenerators.
        If Me.Bus IsNot Nothing AndAlso Me.Bus.NaturalGasGenerators.ContainsKey(Me.GUID) Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))

        Return errLog
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Entities.IEntity
        Return New NaturalGasGenerator(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
        Return New NaturalGasGenerator(Me, forBus, copyUID)
    End Function

    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim ng = TryCast(obj, NaturalGasGenerator)
        Return ng IsNot Nothing AndAlso Me = ng
    End Function

    Public Overrides Function Equals(ByVal other As Entities.IEntity, ByVal idMap As Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' Rejects other entity types before the base comparison, so a different generator kind
        ' with equal base fields is not equal.
        Dim ng = TryCast(other, NaturalGasGenerator)
        If ng Is Nothing Then Return False
        Return MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim ng = TryCast(other, NaturalGasGenerator)
        If ng Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As NaturalGasGenerator, ByVal o2 As NaturalGasGenerator) As Boolean
        ' Natural gas generators add no compared fields, so equality is exactly the fossil
        ' generator's.
        Return CType(o1, FossilGenerator(Of NaturalGasGeneratorSpec)) = CType(o2, FossilGenerator(Of NaturalGasGeneratorSpec))
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As NaturalGasGenerator, ByVal o2 As NaturalGasGenerator) As Boolean
        Return Not (o1 = o2)
    End Operator

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ResolveSpecificationReferences(Driver.INSTANCE.NaturalGasGeneratorSpecifications)
    End Sub

    Private Sub myDriver_RemovedNaturalGasGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec)) Handles myDriver.RemovedNaturalGasGeneratorSpecification
        ' Uses the event's undo pack so that undoing the driver-level removal also restores this
        ' generator's spec list.
        Specifications.Remove(args.Item, args.UndoPack)
        ' If the removed spec was the baseline, the baseline falls back to the null spec instead
        ' of keeping a removed entry.
        If args.Item Is Me.BaselineSpecification Then
            Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullNaturalGasGeneratorSpec
        End If
    End Sub

    Private Sub MakeAllSuboptions(ByVal into As NaturalGasGeneratorOption)
        If into Is Nothing Then Return

        For Each Spec As NaturalGasGeneratorSpec In Specifications
            MakeSuboption(Spec, into)
        Next
    End Sub

    Private Sub MakeSuboption(ByVal forSpec As NaturalGasGeneratorSpec, ByVal into As NaturalGasGeneratorOption)
        If into Is Nothing Then Return

        into.ModelSuboptions.Add(New NaturalGasGeneratorSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

#Region "Construction and Duplication"

    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
        Me.myDriver = Driver.INSTANCE
        ' Every new generator starts with the null natural gas spec as its baseline.
        Me.BaselineSpecification = myDriver.NullNaturalGasGeneratorSpec
    End Sub

    Public Sub New(ByVal b As Bus)
        Me.New(b, String.Empty)
    End Sub

    Public Sub New(ByVal b As Bus, ByVal name As String)
        MyBase.New(b, name)
        Me.myDriver = Driver.INSTANCE
        Me.BaselineSpecification = myDriver.NullNaturalGasGeneratorSpec
    End Sub

    ''' <summary>
    ''' Copies onto the source generator's own bus.
    ''' </summary>
    Public Sub New(ByVal copy As NaturalGasGenerator, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    ''' <summary>
    ''' Unlike the other constructors, this one does not assign BaselineSpecification; it only
    ''' rebinds myDriver for event handling.
    ''' </summary>
    Public Sub New(ByVal copy As NaturalGasGenerator, ByVal b As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)
        Me.myDriver = Driver.INSTANCE
    End Sub

#End Region

End Class
