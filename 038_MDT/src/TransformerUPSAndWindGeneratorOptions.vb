' Defines design options and specification suboptions for three microgrid technologies:
' transformers, UPS units and wind generators. Each option wraps one existing grid entity, and its
' paired suboption carries a specification taken from the driver's global catalog. Install passes
' the option, its entity and a suboption to a shared helper, together with two callbacks: one
' removes the entity from the realization and the other assigns it a specification.
' ComputePurchaseCost prices the entity with the suboption's specification. After loading,
' references are held only as IDs in _resDat until ResolveAllReferences finds the real objects and
' clears it.
Imports DRANONO

<Common.Util.TypeNameAttribute("transformer design option")>
Public Class TransformerOption
    Inherits MicrogridEntityOption(Of Transformer)

#Region "Properties"
    ''' <summary>
    ''' A string that indicates what type of option this is.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            ' Delegates to the shared helper with this instance and the member name "Name"; the
            ' three option classes differ here only in the type argument.
            Return Common.Util.UtilFuncs.GetTypeName(Of TransformerOption)(Me, "Name")
        End Get
    End Property
#End Region

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
        ' Uses the microgrid-level helper because transformers sit directly in the grid's
        ' Transformers collection, not on a bus. The callbacks act on the realization builder b:
        ' the first removes the entity, the second sets its specification. Whether either runs,
        ' and when, is decided by the helper.
        InstallMicrogridEntitySpec(Of Transformer, TransformerOption, TransformerSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveTransformer(ent), Sub(b, ent, spec) b.TransformerSpecification(ent) = spec)
    End Sub
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        ' TryCast yields Nothing for any suboption that is not a transformer specification
        ' suboption, which turns a mismatched pairing into an ApplicationError naming the actual
        ' type.
        Dim s = TryCast(subOpt, SpecificationSuboption(Of TransformerSpec))
        If s Is Nothing Then Throw New Common.Exceptions.ApplicationError(
            "A TransformerOption was asked to compute purchase cost for a " &
            "non SpecificationSuboption(Of TransformerSpec) (Type was " &
            subOpt.GetType.Name & ").")
        ' Cost depends on both the entity this option wraps and the specification chosen by the
        ' suboption, so the same spec can price differently for different transformers.
        Return UtilFuncs.ComputeCapitalCost(Entity, s.Specification)
    End Function

#Region "Cloning"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' Passes copyUID explicitly, so the copy constructor's default of True never applies here;
        ' the copy stays attached to this option's own model.
        Return New TransformerOption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim grid = TryCast(forModel, Microgrid)
        ' Only a Microgrid can own this option, because entity lookup during resolution goes
        ' through the grid's collections.
        If grid Is Nothing Then Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
        Return New TransformerOption(Me, grid, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' _resDat is non-null only while the entity ID is still unresolved; base resolution runs
        ' first so shared references are in place before the lookup.
        If _resDat IsNot Nothing Then
            Dim trans As Transformer = Nothing
            ' Both statements after Then belong to the single-line If, so _resDat is cleared only
            ' on a successful lookup. If the ID is not found, _resDat is kept and a later call can
            ' retry.
            If Microgrid.Transformers.TryGetItem(_resDat.EntityID, trans) Then SetEntity(trans) : _resDat = Nothing
        End If
    End Sub
#End Region

#Region "Construction"
    ''' <summary>
    ''' No entity is supplied; the second and third base arguments are both Nothing.
    ''' </summary>
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Wraps the given transformer directly, so no ID resolution is needed for it.
    ''' </summary>
    Public Sub New(forGrid As Microgrid, forTrans As Transformer)
        MyBase.New(forGrid, forTrans, Nothing)
    End Sub
    ''' <summary>
    ''' Copies into the given grid, which may differ from the source's model.
    ''' </summary>
    Public Sub New(copy As TransformerOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub
    Public Sub New(copy As TransformerOption, Optional copyUID As Boolean = True)
        ' Copies into the same model the source belongs to.
        Me.New(copy, copy.Model, copyUID)
    End Sub
#End Region
End Class

''' <summary>
''' Suboption whose value is a transformer specification; it supplies the spec that
''' TransformerOption prices and installs.
''' </summary>
Public Class TransformerSpecSuboption
    Inherits SpecificationSuboption(Of TransformerSpec)

#Region "Methods"
    ''' <summary>
    ''' Creates and returns a copy of this TransformerSpecSuboption
    ''' </summary>
    ''' <param name="copyUID">True to give the copy the same UID as this one; false (default) to have the copy receive a new UID.</param>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' The copy keeps the source's model option and time provider.
        Return New TransformerSpecSuboption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        ' The target option is converted to a model option, and its Model is then passed as the
        ' outer time provider, so the copy follows the new owner's timeframe.
        Dim mopt = UtilFuncs.CastToModelOption(forOpt, True)
        Return New TransformerSpecSuboption(Me, mopt, mopt.Model, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim ts As TransformerSpec = Nothing
            ' Specifications are looked up in the driver-wide catalog by SpecID rather than in the
            ' microgrid. As with entities, _resDat is cleared only if the ID is found.
            If Driver.INSTANCE.TransformerSpecifications.TryGetItem(_resDat.SpecID, ts) Then SetSpecification(ts) : _resDat = Nothing
        End If
    End Sub
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' errLog is replaced by whatever the base returns before it is used, so a caller may omit
        ' it and still receive a log with the base entries.
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' An unresolved specification is recorded as a warning, not thrown, so loading can go on
        ' and the caller decides how to react.
        If _resDat IsNot Nothing Then errLog.AddEntry(Common.Logging.LogCategories.Warning, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function
#End Region

#Region "Construction"
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As TransformerSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub
    Public Sub New(copy As TransformerSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub
    Public Sub New(copy As TransformerSpecSuboption, Optional copyUID As Boolean = False)
        ' Reuses the source's owning option and time provider, so the copy sits alongside the
        ' original.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub
#End Region
End Class

''' <summary>
''' Option for a UPS entity; unlike transformers, UPS units are held by individual busses.
''' </summary>
<Common.Util.TypeNameAttribute("UPS design option")>
Public Class UPSOption
    Inherits MicrogridEntityOption(Of UninterruptiblePowerSupply)

#Region "Properties"
    ''' <summary>
    ''' A string that indicates what type of option this is.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of UPSOption)(Me, "Name")
        End Get
    End Property
#End Region

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
        ' Uses the bus-level helper, since UPS units belong to busses; the callbacks remove the
        ' UPS from the builder or set its specification.
        InstallBusEntitySpec(Of UninterruptiblePowerSupply, UPSOption, UPSSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveUPS(ent), Sub(b, ent, spec) b.UPSSpecification(ent) = spec)
    End Sub
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        ' Rejects any suboption that is not a UPS specification suboption, reporting the actual
        ' type in the error.
        Dim s = TryCast(subOpt, SpecificationSuboption(Of UPSSpec))
        If s Is Nothing Then Throw New Common.Exceptions.ApplicationError(
            "A UPSOption was asked to compute purchase cost for a " &
            "non SpecificationSuboption(Of UPSSpec) (Type was " &
            subOpt.GetType.Name & ").")
        Return UtilFuncs.ComputeCapitalCost(Entity, s.Specification)
    End Function

#Region "Cloning"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New UPSOption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim grid = TryCast(forModel, Microgrid)
        ' Only a Microgrid is accepted, since resolution walks that grid's busses.
        If grid Is Nothing Then Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
        Return New UPSOption(Me, grid, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim ups As UninterruptiblePowerSupply = Nothing
            ' Busses are searched in enumeration order, and the loop stops at the first bus
            ' holding the ID. If no bus matches, _resDat stays set for a later retry.
            For Each b In Microgrid.Busses
                If b.UninterruptiblePowerSupplies.TryGetItem(_resDat.EntityID, ups) Then SetEntity(ups) : _resDat = Nothing : Exit For
            Next
        End If
    End Sub
#End Region

#Region "Construction"
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing, Nothing)
    End Sub
    Public Sub New(forGrid As Microgrid, forUPS As UninterruptiblePowerSupply)
        MyBase.New(forGrid, forUPS, Nothing)
    End Sub
    ''' <summary>
    ''' Copies into the given grid; the UID is kept unless the caller passes False.
    ''' </summary>
    Public Sub New(copy As UPSOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub
    Public Sub New(copy As UPSOption, Optional copyUID As Boolean = True)
        Me.New(copy, copy.Model, copyUID)
    End Sub
#End Region
End Class

''' <summary>
''' Suboption carrying a UPS specification for UPSOption to price and install.
''' </summary>
Public Class UPSSpecSuboption
    Inherits SpecificationSuboption(Of UPSSpec)

#Region "Methods"
    ''' <summary>
    ''' Creates and returns a copy of this UPSSpecSuboption
    ''' </summary>
    ''' <param name="copyUID">True to give the copy the same UID as this one; false (default) to have the copy receive a new UID.</param>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New UPSSpecSuboption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim mopt = UtilFuncs.CastToModelOption(forOpt, True)
        ' The new owner's Model becomes the copy's time provider.
        Return New UPSSpecSuboption(Me, mopt, mopt.Model, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim us As UPSSpec = Nothing
            ' Resolves SpecID against the driver's UPS specification catalog; on failure _resDat
            ' remains set and the next method reports it.
            If Driver.INSTANCE.UninterruptiblePowerSupplySpecifications.TryGetItem(_resDat.SpecID, us) Then SetSpecification(us) : _resDat = Nothing
        End If
    End Sub
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' Logs a warning naming this suboption and the unresolved SpecID; nothing is thrown.
        If _resDat IsNot Nothing Then errLog.AddEntry(Common.Logging.LogCategories.Warning, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function
#End Region

#Region "Construction"
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As UPSSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub
    Public Sub New(copy As UPSSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub
    Public Sub New(copy As UPSSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy shares the source's model option and outer time provider.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub
#End Region
End Class

''' <summary>
''' Option for a wind generator entity, which, like a UPS, is held by a bus.
''' </summary>
<Common.Util.TypeNameAttribute("wind generator design option")>
Public Class WindGeneratorOption
    Inherits MicrogridEntityOption(Of WindGenerator)

#Region "Properties"
    ''' <summary>
    ''' A string that indicates what type of option this is.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of WindGeneratorOption)(Me, "Name")
        End Get
    End Property
#End Region

    Public Overrides Sub Install(subOpt As ModelTechnologySuboption, into As MicrogridRealization)
        ' Bus-level helper, with callbacks that remove the generator from the builder or set its
        ' specification.
        InstallBusEntitySpec(Of WindGenerator, WindGeneratorOption, WindGeneratorSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveWindGenerator(ent), Sub(b, ent, spec) b.WindGeneratorSpecification(ent) = spec)
    End Sub
    Public Overrides Function ComputePurchaseCost(subOpt As ModelTechnologySuboption) As Decimal
        ' Any suboption not carrying a wind generator specification causes an ApplicationError
        ' naming its type.
        Dim s = TryCast(subOpt, SpecificationSuboption(Of WindGeneratorSpec))
        If s Is Nothing Then Throw New Common.Exceptions.ApplicationError(
            "A WindGeneratorOption was asked to compute purchase cost for a " &
            "non SpecificationSuboption(Of WindGeneratorSpec) (Type was " &
            subOpt.GetType.Name & ").")
        ' Price comes from the wrapped generator combined with the chosen specification.
        Return UtilFuncs.ComputeCapitalCost(Entity, s.Specification)
    End Function

#Region "Cloning"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New WindGeneratorOption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim grid = TryCast(forModel, Microgrid)
        ' Rejects non-Microgrid models, since generator lookup needs the grid's busses.
        If grid Is Nothing Then Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a Microgrid")
        Return New WindGeneratorOption(Me, grid, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim wg As WindGenerator = Nothing
            For Each b In Microgrid.Busses
                ' Stops at the first bus containing the ID, so a generator is bound at most once
                ' per call; an unmatched ID leaves _resDat set.
                If b.WindGenerators.TryGetItem(_resDat.EntityID, wg) Then SetEntity(wg) : _resDat = Nothing : Exit For
            Next
        End If
    End Sub
#End Region

#Region "Construction"
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing, Nothing)
    End Sub
    Public Sub New(forGrid As Microgrid, forGen As WindGenerator)
        MyBase.New(forGrid, forGen, Nothing)
    End Sub
    Public Sub New(copy As WindGeneratorOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub
    Public Sub New(copy As WindGeneratorOption, Optional copyUID As Boolean = True)
        ' Copies into the source's own model.
        Me.New(copy, copy.Model, copyUID)
    End Sub
#End Region
End Class

''' <summary>
''' Suboption carrying a wind generator specification for WindGeneratorOption.
''' </summary>
Public Class WindGeneratorSpecSuboption
    Inherits SpecificationSuboption(Of WindGeneratorSpec)

#Region "Methods"
    ''' <summary>
    ''' Creates and returns a copy of this WindGeneratorSpecSuboption
    ''' </summary>
    ''' <param name="copyUID">True to give the copy the same UID as this one; false (default) to have the copy receive a new UID.</param>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New WindGeneratorSpecSuboption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim mopt = UtilFuncs.CastToModelOption(forOpt, True)
        ' The owner option is converted to a model option, whose Model supplies the copy's
        ' timeframe.
        Return New WindGeneratorSpecSuboption(Me, mopt, mopt.Model, copyUID)
    End Function
#End Region

#Region "Resolving IDs"
    ''' <summary>
    ''' Resolve all references to other entities in this entity by ID; to be overridden by derived classes
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim ws As WindGeneratorSpec = Nothing
            ' Looks up SpecID in the driver's wind generator catalog and clears _resDat only when
            ' it is found.
            If Driver.INSTANCE.WindGeneratorSpecifications.TryGetItem(_resDat.SpecID, ws) Then SetSpecification(ws) : _resDat = Nothing
        End If
    End Sub
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' A still-unresolved specification becomes a warning entry in the returned log.
        If _resDat IsNot Nothing Then errLog.AddEntry(Common.Logging.LogCategories.Warning, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function
#End Region

#Region "Construction"
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As WindGeneratorSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub
    Public Sub New(copy As WindGeneratorSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub
    Public Sub New(copy As WindGeneratorSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy keeps the source's model option and time provider.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub
#End Region
End Class
