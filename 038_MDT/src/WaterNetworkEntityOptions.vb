Imports [Common]
Imports [Common].Entities
Imports [Common].Exceptions
Imports [Common].Identified
Imports [Common].Undoing
Imports [Common].Logging
Imports [Common].Util
Imports [Common].Serialization
Imports [TMO]

Public Class WaterStorageTankOption
    Inherits WaterNetworkEntityOption(Of WaterStorageTank)

#Region "Public Member Functions"

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As WaterNetworkRealization)
        ' The two lambdas give the shared helper the tank-specific steps: one removes the tank
        ' from the realization and the other assigns the tank's specification.
        ' WaterValveOption passes the valve versions of the same two steps.
        ModelEntityOptionBase.InstallWaterNetworkEntitySpec(Of WaterStorageTank, WaterStorageTankOption, WaterStorageTankSpec)(Entity, Me, subOpt, into, Sub(n As WaterNetworkRealization, ent As WaterStorageTank) n.RemoveTank(ent), Sub(n As WaterNetworkRealization, ent As WaterStorageTank, spec As WaterStorageTankSpec) n.TankSpecification(ent) = spec)
    End Sub

    ''' <summary>
    ''' ComputePurchaseCost is a function for computing how much it will take to install new technology
    ''' on this option.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal

        ' Only a SpecificationSuboption(Of WaterStorageTankSpec) carries a tank specification
        ' to price. Any other suboption type raises ApplicationError.
        Dim pair As SpecificationSuboption(Of WaterStorageTankSpec) = TryCast(subOpt, SpecificationSuboption(Of WaterStorageTankSpec))
        If (pair Is Nothing) Then
            Throw New ApplicationError("A WaterStorageTankOption was asked to compute purchase cost for a non SpecificationSuboption(Of WaterStorageTankSpec) (Type was " & subOpt.GetType.Name & ").")
        End If
        ' The cost depends on both the tank this option targets and the chosen specification.
        Return UtilFuncs.ComputeCapitalCost(Entity, pair.Specification)

    End Function

    ''' <summary>
    ''' Returns a clone of this option pointing to the same model.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Clone defaults copyUID to False, so a clone gets a fresh UID unless asked otherwise.
        ' The copy constructor defaults copyUID to True.
        Return New WaterStorageTankOption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Returns a clone of this option pointing to another model
    ''' </summary>
    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim forWN As WaterNetwork = TryCast(forModel, WaterNetwork)
        ' A tank option can only belong to a WaterNetwork, because reference resolution reads
        ' WaterNetwork.Tanks.
        If (forWN Is Nothing) Then Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & DirectCast(forModel, Entity).GetTypeAndIDString & " which is not a WaterNetwork")
        Return New WaterStorageTankOption(Me, forWN, copyUID)
    End Function

#End Region

#Region "Resolveable"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If Not _resDat Is Nothing Then
            Dim tank As WaterStorageTank = Nothing
            ' _resDat is cleared only when the tank ID is found in WaterNetwork.Tanks.
            ' Otherwise it stays, so a later call can retry the lookup.
            If Me.WaterNetwork.Tanks.TryGetItem(_resDat.EntityID, tank) Then
                SetEntity(tank)
                _resDat = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new option for the given tank.
    ''' </summary>
    ''' <param name="forWN"></param>
    ''' <param name="forTank"></param>
    ''' <remarks></remarks>
    Sub New(forWN As WaterNetwork, forTank As WaterStorageTank)
        MyBase.New(forWN, forTank, ModelEntityOptionBase.MakeWaterNetworkOptionStringID(forTank))
    End Sub

    ''' <summary>
    ''' Copies the given option
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Sub New(copy As WaterStorageTankOption, Optional copyUID As Boolean = True)
        ' The copy stays in the same water network as the source.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' Copies the given option but for a new water network.
    ''' </summary>
    ''' <param name="forWN"></param>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Sub New(copy As WaterStorageTankOption, forWN As WaterNetwork, Optional copyUID As Boolean = True)
        MyBase.New(copy, forWN, copyUID)
    End Sub

#End Region


End Class

''' <summary>
''' Pairs a tank option with one WaterStorageTankSpec. Its clone, resolution and verification
''' logic mirror WaterValveSpecSuboption.
''' </summary>
Public Class WaterStorageTankSpecSuboption
    Inherits SpecificationSuboption(Of WaterStorageTankSpec)

#Region "Public Member Functions"

    ''' <summary>
    ''' Creates a copy of this that is parented by the model structured for the same outer time provider, but does not reside in any of the model's collections.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New WaterStorageTankSpecSuboption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a copy of this that is parented by the given option (which should be a clone of this one's option).
    ''' </summary>
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim mForOpt As ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
        ' The new option's model serves as the outer time provider of the copy.
        Return New WaterStorageTankSpecSuboption(Me, mForOpt, mForOpt.Model, copyUID)
    End Function

#End Region

#Region "Resolveable"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If Not _resDat Is Nothing Then
            Dim spec As WaterStorageTankSpec = Nothing
            ' The specification is looked up in the driver's tank specification collection,
            ' not in the water network.
            If Driver.INSTANCE.WaterTankSpecifications.TryGetItem(_resDat.SpecID, spec) Then
                SetSpecification(spec)
                _resDat = Nothing
            End If
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' A _resDat still set here means ResolveAllReferences never found the spec, and that
        ' is logged as an error on the log returned by the base check.
        If _resDat Is Nothing Then Return errLog
        errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function

#End Region


#Region "Constructors"

    Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As WaterStorageTankSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Sub New(copy As WaterStorageTankSpecSuboption, forTecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub

    Sub New(copy As WaterStorageTankSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy keeps the source's parent option and outer time provider.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub


#End Region


End Class

''' <summary>
''' This is the valve counterpart of WaterStorageTankOption. It differs only in the entity type,
''' the spec type and the use of the Valves collection.
''' </summary>
Public Class WaterValveOption
    Inherits WaterNetworkEntityOption(Of WaterValve)

#Region "Public Member Functions"

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As WaterNetworkRealization)
        ModelEntityOptionBase.InstallWaterNetworkEntitySpec(Of WaterValve, WaterValveOption, WaterValveSpec)(Entity, Me, subOpt, into, Sub(n As WaterNetworkRealization, ent As WaterValve) n.RemoveValve(ent), Sub(n As WaterNetworkRealization, ent As WaterValve, spec As WaterValveSpec) n.ValveSpecification(ent) = spec)
    End Sub

    ''' <summary>
    ''' ComputePurchaseCost is a function for computing how much it will take to install new technology
    ''' on this option.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal

        ' Only a SpecificationSuboption(Of WaterValveSpec) carries a valve specification to
        ' price. Any other type raises ApplicationError.
        Dim pair As SpecificationSuboption(Of WaterValveSpec) = TryCast(subOpt, SpecificationSuboption(Of WaterValveSpec))
        If (pair Is Nothing) Then
            Throw New ApplicationError("A WaterValveOption was asked to compute purchase cost for a non SpecificationSuboption(Of WaterValveSpec) (Type was " & subOpt.GetType.Name & ").")
        End If
        Return UtilFuncs.ComputeCapitalCost(Entity, pair.Specification)

    End Function

    ''' <summary>
    ''' Returns a clone of this option pointing to the same model.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Clone defaults copyUID to False, while the copy constructor defaults it to True.
        Return New WaterValveOption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Returns a clone of this option pointing to another model
    ''' </summary>
    Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim forWN As WaterNetwork = TryCast(forModel, WaterNetwork)
        ' A valve option can only belong to a WaterNetwork, because resolution reads
        ' WaterNetwork.Valves.
        If (forWN Is Nothing) Then Throw New ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & DirectCast(forModel, Entity).GetTypeAndIDString & " which is not a WaterNetwork")
        Return New WaterValveOption(Me, forWN, copyUID)
    End Function

#End Region

#Region "Resolveable"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If Not _resDat Is Nothing Then
            Dim valve As WaterValve = Nothing
            ' _resDat stays set when the valve ID is not found, so a later call can retry.
            If Me.WaterNetwork.Valves.TryGetItem(_resDat.EntityID, valve) Then
                SetEntity(valve)
                _resDat = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new option for the given valve.
    ''' </summary>
    ''' <param name="forWN"></param>
    ''' <param name="forValve"></param>
    ''' <remarks></remarks>
    Sub New(forWN As WaterNetwork, forValve As WaterValve)
        MyBase.New(forWN, forValve, ModelEntityOptionBase.MakeWaterNetworkOptionStringID(forValve))
    End Sub

    ''' <summary>
    ''' Copies the given option
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Sub New(copy As WaterValveOption, Optional copyUID As Boolean = True)
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' Copies the given option but for a new water network.
    ''' </summary>
    ''' <param name="forWN"></param>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Sub New(copy As WaterValveOption, forWN As WaterNetwork, Optional copyUID As Boolean = True)
        MyBase.New(copy, forWN, copyUID)
    End Sub

#End Region

End Class

Public Class WaterValveSpecSuboption
    Inherits SpecificationSuboption(Of WaterValveSpec)

#Region "Public Member Functions"

    ''' <summary>
    ''' Creates a copy of this that is parented by the model structured for the same outer time provider, but does not reside in any of the model's collections.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New WaterValveSpecSuboption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a copy of this that is parented by the given option (which should be a clone of this one's option).
    ''' </summary>
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim mForOpt As ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
        Return New WaterValveSpecSuboption(Me, mForOpt, mForOpt.Model, copyUID)
    End Function

#End Region

#Region "Resolveable"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If Not _resDat Is Nothing Then
            Dim spec As WaterValveSpec = Nothing
            ' Valve specifications come from the driver's collection, not from the water
            ' network.
            If Driver.INSTANCE.WaterValveSpecifications.TryGetItem(_resDat.SpecID, spec) Then
                SetSpecification(spec)
                _resDat = Nothing
            End If
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' An unresolved specification ID left after resolution is logged as an error.
        If _resDat Is Nothing Then Return errLog
        errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function

#End Region


#Region "Constructors"

    Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As WaterValveSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Sub New(copy As WaterValveSpecSuboption, forTecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub

    Sub New(copy As WaterValveSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy keeps the source's parent option and outer time provider.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub


#End Region


End Class
