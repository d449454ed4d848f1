' Represents a design option that installs, prices and resolves one solar generator on a microgrid
' bus. Install passes the shared bus-entity routine two lambdas: one removes the generator from a
' bus, the other assigns a specification to it. ComputePurchaseCost accepts only a specification
' suboption for solar generators and derives the capital cost from it. After loading,
' ResolveAllReferences finds the generator by its stored ID across the microgrid's busses.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports DRANONO

<TypeName("solar generator design option")>
Public Class SolarGeneratorOption
    Inherits MicrogridEntityOption(Of SolarGenerator)

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SolarGeneratorOption)(Me)
        End Get
    End Property
    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
        ' The first lambda removes the generator from bus b. The second sets the bus's
        ' SolarGeneratorSpecification for that generator to the given spec.
        InstallBusEntitySpec(Of SolarGenerator, SolarGeneratorOption, SolarGeneratorSpec)(Me.Entity, Me, subOpt, into,
                                                                                         Sub(b, gen) b.RemoveSolarGenerator(gen),
                                                                                          Sub(b, gen, spec) b.SolarGeneratorSpecification(gen) = spec)
    End Sub
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        Dim ss As SpecificationSuboption(Of SolarGeneratorSpec) = TryCast(subOpt, SpecificationSuboption(Of SolarGeneratorSpec))
        ' Any other suboption type raises ApplicationError, and the message names the actual type.
        If ss Is Nothing Then Throw New ApplicationError("A SolarGeneratorOption was asked to compute purchase cost for a non SpecificationSuboption(Of SolarGeneratorSpec) " &
                                                         "(Type was " & subOpt.GetType.Name & ").")
        ' The cost comes from this option's generator and the suboption's specification.
        Return UtilFuncs.ComputeCapitalCost(Entity, ss.Specification)
    End Function
#End Region

#Region "Methods"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New SolarGeneratorOption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim forGrid As Microgrid = TryCast(forModel, Microgrid)
        ' Cloning for a model requires a Microgrid, because the new option is bound to that grid.
        If forGrid Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
        Return New SolarGeneratorOption(Me, forGrid, copyUID)
    End Function
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Resolve Bus ID
        If _resDat IsNot Nothing Then
            Dim gen As SolarGenerator = Nothing
            ' The busses are searched in order and the first one holding the stored ID wins. If
            ' none holds it, _resDat stays set and the entity stays unresolved.
            For Each bus As Bus In Microgrid.Busses
                If bus.SolarGenerators.TryGetItem(_resDat.EntityID, gen) Then
                    SetEntity(gen)
                    _resDat = Nothing
                    Return
                End If
            Next bus
        End If
    End Sub
#End Region

#Region "Constructors"
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing)
    End Sub
    Public Sub New(forGrid As Microgrid, forGen As SolarGenerator)
        MyBase.New(forGrid, forGen)
    End Sub
    Public Sub New(copy As SolarGeneratorOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub
    Public Sub New(copy As SolarGeneratorOption, Optional copyUID As Boolean = True)
        ' The copy's own model is reused, and DirectCast requires it to be a Microgrid.
        Me.New(copy, DirectCast(copy.Model, Microgrid), copyUID)
    End Sub
#End Region

End Class
