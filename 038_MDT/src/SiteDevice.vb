' Defines the design options that let a microgrid's battery or diesel generator be put into a
' realization, and the suboptions that pair each option with a specification from the driver's
' catalog. An option's Install hands InstallBusEntitySpec two lambdas: one removes the device from
' a bus, and one assigns a specification to it. ComputePurchaseCost only accepts a suboption that
' carries the matching specification type. Deserialized instances hold pending IDs in _resDat.
' ResolveAllReferences looks those IDs up, sets the reference and clears _resDat, so a _resDat
' that is still set means the lookup failed. The Clone overloads all go through copy constructors,
' and the model-taking overload insists on a Microgrid.
Imports System.Runtime.CompilerServices
Imports DRANONO
Imports Common
Imports Common.Serialization
Imports Common.Identified
Imports Common.Undoing
Imports Common.Collections
Imports Common.Entities
Imports Common.Reflection
Imports Common.DataManagement
Imports Common.Logging
Imports Common.Util
Imports Common.Exceptions

<TypeName("battery design option")>
Public Class BatteryOption
    Inherits MicrogridEntityOption(Of Battery)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)

        ' The type arguments tie together the entity, option and spec types, and the lambdas give
        ' the generic helper the battery-specific bus operations it cannot reach by itself.
        InstallBusEntitySpec(Of Battery, BatteryOption, BatterySpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveBattery(ent), Sub(b, ent, spec) b.BatterySpecification(ent) = spec)
    End Sub

    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        ' TryCast yields Nothing for any other suboption type, so the mismatch becomes an
        ' ApplicationError that names the actual type.
        Dim bsOpt = TryCast(subOpt, SpecificationSuboption(Of BatterySpec))
        If bsOpt Is Nothing Then Throw New ApplicationError($"A BatteryOption was asked to compute purchase cost for a non SpecificationSuboption(Of BatterySpec) (Type was {subOpt.GetType().Name}).")

        ' The cost depends on both the installed battery and the specification the suboption
        ' chose.
        Return UtilFuncs.ComputeCapitalCost(Entity, bsOpt.Specification)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Clone passes copyUID explicitly, so the constructor's default of True never applies
        ' here. The copy stays on the source's own model.
        Return New BatteryOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        ' A model that is not a Microgrid is rejected before any copying happens.
        Dim newGrid As Microgrid = TryCast(forModel, Microgrid)
        If newGrid Is Nothing Then Throw New ApplicationError($"Attempt made to clone {GetTypeAndIDString()} for {forModel.GetTypeAndIDString()} which is not a Microgrid")
        Return New BatteryOption(Me, newGrid, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' _resDat is set only while the battery reference read from storage is still unresolved.
        If _resDat IsNot Nothing Then
            Dim b As Battery = Nothing

            ' The first bus whose Batteries contain the stored ID wins. If no bus holds it,
            ' _resDat stays set and the reference remains pending.
            For Each bus In Microgrid.Busses
                If bus.Batteries.TryGetItem(_resDat.EntityID, b) Then
                    SetEntity(b)
                    _resDat = Nothing
                    Exit Sub
                End If
            Next
        End If

    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Starts with no entity. Entity stays Nothing until SetEntity is called, for example during
    ''' reference resolution.
    ''' </summary>
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing)
    End Sub

    Public Sub New(forGrid As Microgrid, forBat As Battery)
        MyBase.New(forGrid, forBat)
    End Sub

    Public Sub New(copy As BatteryOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    Public Sub New(copy As BatteryOption, Optional copyUID As Boolean = True)
        ' CType throws an InvalidCastException if the source's model is not a Microgrid.
        Me.New(copy, CType(copy.Model, Microgrid), copyUID)
    End Sub

#End Region

End Class

''' <summary>
''' A battery suboption whose Specification chooses a BatterySpec. Its references resolve against
''' the driver's BatterySpecifications table.
''' </summary>
Public Class BatterySpecSuboption
    Inherits SpecificationSuboption(Of BatterySpec)

#Region "Public Interface"

#Region "IEntityOption Members"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New BatterySpecSuboption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        ' The new suboption is attached to the cast option, and that option's Model is passed in
        ' as its outer time provider.
        Dim ent = UtilFuncs.CastToModelOption(forOpt, True)
        Return New BatterySpecSuboption(Me, ent, ent.Model, copyUID)
    End Function

#End Region

#End Region

#Region "Construction"

    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As BatterySpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Public Sub New(copy As BatterySpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub

    Public Sub New(copy As BatterySpecSuboption, Optional copyUID As Boolean = False)
        ' Reusing the source's option and time provider keeps the copy attached to the same option
        ' as the original.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub

#End Region

#Region "ResolvedReferences"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If _resDat IsNot Nothing Then
            Dim spec As BatterySpec = Nothing
            ' If the SpecID is not in the driver's table, _resDat is left in place so that
            ' VerifyAllReferencesResolved reports the failure.
            If Driver.INSTANCE.BatterySpecifications.TryGetItem(_resDat.SpecID, spec) Then

                SetSpecification(spec)
                _resDat = Nothing
            End If
        End If

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' Adds an error to whatever log the base class returned. When resolution succeeded, the
        ' base log is returned unchanged.
        If _resDat IsNot Nothing Then _
            errLog.AddEntry(LogCategories.Error, $"{Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString)} failed to resolve specification with ID {_resDat.SpecID.ToString}",
                            Nothing)

        Return errLog
    End Function

#End Region

End Class

<TypeName("diesel generator design option")>
Public Class DieselGeneratorOption
    Inherits MicrogridEntityOption(Of DieselGenerator)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
        ' Works like the battery Install, but the lambdas remove the diesel generator from a bus
        ' and set its specification.
        InstallBusEntitySpec(Of DieselGenerator, DieselGeneratorOption, DieselGeneratorSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveDieselGenerator(ent), Sub(b, ent, spec) b.DieselGeneratorSpecification(ent) = spec)
    End Sub


    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        ' Rejects any suboption that does not carry a DieselGeneratorSpec before computing capital
        ' cost.
        Dim bsOpt = TryCast(subOpt, SpecificationSuboption(Of DieselGeneratorSpec))
        If bsOpt Is Nothing Then Throw New ApplicationError($"A DieselGeneratorOption was asked to compute purchase cost for a non SpecificationSuboption(Of DieselGeneratorSpec) (Type was {subOpt.GetType().Name}).")

        Return UtilFuncs.ComputeCapitalCost(Entity, bsOpt.Specification)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New DieselGeneratorOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim newGrid As Microgrid = TryCast(forModel, Microgrid)
        ' A model that is not a Microgrid is rejected before any copying happens.
        If newGrid Is Nothing Then Throw New ApplicationError($"Attempt made to clone {GetTypeAndIDString()} for {forModel.GetTypeAndIDString()} which is not a Microgrid")
        Return New DieselGeneratorOption(Me, newGrid, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If _resDat IsNot Nothing Then
            Dim d As DieselGenerator = Nothing

            ' Searches the busses in order and takes the first match. An ID that is not found
            ' leaves _resDat set.
            For Each bus In Microgrid.Busses
                If bus.DieselGenerators.TryGetItem(_resDat.EntityID, d) Then
                    SetEntity(d)
                    _resDat = Nothing
                    Exit Sub
                End If
            Next
        End If

    End Sub

#Region "Constructors"
    ''' <summary>
    ''' Starts with no generator. Entity stays Nothing until SetEntity is called.
    ''' </summary>
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing)
    End Sub

    Public Sub New(forGrid As Microgrid, forGen As DieselGenerator)
        MyBase.New(forGrid, forGen)
    End Sub

    Public Sub New(copy As DieselGeneratorOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    Public Sub New(copy As DieselGeneratorOption, Optional copyUID As Boolean = True)
        ' The copy stays on the source's model, which must be a Microgrid or the CType fails.
        Me.New(copy, CType(copy.Model, Microgrid), copyUID)
    End Sub
#End Region

End Class

''' <summary>
''' A diesel generator suboption whose Specification comes from the driver's
''' DieselGeneratorSpecifications table.
''' </summary>
Public Class DieselGeneratorSpecSuboption
    Inherits SpecificationSuboption(Of DieselGeneratorSpec)

#Region "Public Interface"

#Region "IEntityOption Members"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New DieselGeneratorSpecSuboption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim forMod As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
        ' The cast option's Model becomes the clone's outer time provider, as in the battery
        ' suboption.
        Return New DieselGeneratorSpecSuboption(Me, forMod, forMod.Model, copyUID)
    End Function

#End Region

#End Region

#Region "Construction"
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As DieselGeneratorSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Public Sub New(copy As DieselGeneratorSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub

    Public Sub New(copy As DieselGeneratorSpecSuboption, Optional copyUID As Boolean = False)
        ' Reuses the source's option and time provider, so the copy belongs to the same option.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub

#End Region

#Region "ResolvedReferences"
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If _resDat IsNot Nothing Then
            Dim spec As DieselGeneratorSpec = Nothing
            ' A spec that is missing from the driver's table leaves _resDat set for the
            ' verification step to report.
            If Driver.INSTANCE.DieselGeneratorSpecifications.TryGetItem(_resDat.SpecID, spec) Then

                SetSpecification(spec)
                _resDat = Nothing
            End If
        End If

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' Once resolution has cleared _resDat, nothing is added beyond the base class's entries.
        If _resDat Is Nothing Then Return errLog

        errLog.AddEntry(LogCategories.Error, $"{Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString)} failed to resolve specification with ID {_resDat.SpecID.ToString}",
                            Nothing)

        Return errLog
    End Function

#End Region

End Class
