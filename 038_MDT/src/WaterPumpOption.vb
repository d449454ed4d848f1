' Treats a water pump as a technology option within a water network model. Installing it applies a
' pump specification to a network realization, and its purchase cost is computed from the pump and
' the specification carried by the suboption. Cloning can keep the option's network or move it to
' another WaterNetwork. After loading, ResolveAllReferences binds the pump by its stored ID from
' the network's pump collection.
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports DRANONO

Public Class WaterPumpOption
    Inherits WaterNetworkEntityOption(Of WaterPump)

    Public Overrides Sub Install(ByVal subOpt As ModelTechnologySuboption, ByVal into As WaterNetworkRealization)
        ' Passes the shared install helper two pump-specific delegates: one removes the pump from
        ' a network, and the other assigns the pump's specification.
        InstallWaterNetworkEntitySpec(Of WaterPump, WaterPumpOption, WaterPumpSpec)(Entity, _
                                                                                      Me, _
                                                                                      subOpt, _
                                                                                      into, _
                                                                                      Sub(n, ent) n.RemovePump(ent), _
                                                                                      Sub(n, ent, spec) n.PumpSpecification(ent) = spec)
    End Sub

    Public Overrides Function ComputePurchaseCost(ByVal subOpt As ModelTechnologySuboption) As Decimal

        Dim specSO As SpecificationSuboption(Of WaterPumpSpec) = TryCast(subOpt, SpecificationSuboption(Of WaterPumpSpec))
        ' Any suboption that is not a SpecificationSuboption(Of WaterPumpSpec) is rejected,
        ' because the cost needs a concrete pump specification.
        If specSO Is Nothing Then _
            Throw New ApplicationError("A WaterPumpOption was asked to compute purchase cost for a non SpecificationSuboption(Of WaterPumpSpec) (Type was " & subOpt.GetType.Name & ").")

        Return ComputeCapitalCost(Entity, specSO.Specification)

    End Function

#Region " Cloning "

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity

        Return New WaterPumpOption(Me, copyUID)

    End Function

    Public Overrides Function Clone(forModel As Model, Optional ByVal copyUID As Boolean = False) _
    As IModelEntity

        Dim wn As WaterNetwork = TryCast(forModel, WaterNetwork)
        ' Only a WaterNetwork can own this option, so cloning for any other model type throws.
        If wn Is Nothing Then _
            Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " &
                                       forModel.GetTypeAndIDString() & " which is not a WaterNetwork")
        Return New WaterPumpOption(Me, wn, copyUID)

    End Function

#End Region

#Region " Resolve References "

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        If _resDat IsNot Nothing Then
            Dim reach As WaterPump = Nothing
            ' If the ID is not yet in the network's pumps, _resDat is kept so a later call can
            ' retry the binding.
            If DirectCast(WaterNetwork.Pumps, IReadOnlyKeyedCollection(Of Guid, WaterPump)).TryGetItem(_resDat.EntityID, reach) Then
                SetEntity(reach)
                _resDat = Nothing
            End If
        End If

    End Sub

#End Region

    Public Sub New(ByVal forWN As WaterNetwork, ByVal forPump As WaterPump)
        MyBase.New(forWN, forPump, MakeWaterNetworkOptionStringID(forPump))
    End Sub

    Public Sub New(ByVal copy As WaterPumpOption, Optional ByVal copyUID As Boolean = True)
        ' These constructors copy the UID by default, unlike Clone, which defaults to a new UID.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    Public Sub New(ByVal copy As WaterPumpOption, ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forWN, copyUID)
    End Sub

End Class
