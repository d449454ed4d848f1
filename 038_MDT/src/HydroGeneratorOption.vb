' Describes hydro generator choices in a microgrid design, along with the specification suboptions
' that pick a catalogue specification for them. An option is tied to one hydro generator found on
' a bus of its microgrid. A suboption is tied to one HydroGeneratorSpec from the driver's
' catalogue. After loading, each class's ResolveAllReferences turns a stored ID into the actual
' object and clears its pending resolution data. Installing an option into a microgrid realization
' and pricing it both go through the suboption chosen for it, and that suboption's specification
' drives the capital cost.
Imports Common
Imports MDT.ModelEntityOptionBase
Imports MDT.UtilFuncs

Imports TMO = DRANONO

''' <summary>
''' A class to represent options for hydro generators in microgrids.
''' </summary>
<Util.TypeName("hydro generator design option")>
Public Class HydroGeneratorOption

    Inherits MicrogridEntityOption(Of HydroGenerator)

#Region "Properties"
    ''' <summary>
    ''' The name of this option type.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Util.UtilFuncs.GetTypeName(Of HydroGeneratorOption)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Installation"

    Public Overrides Sub Install(ByVal subOpt As TMO.ModelTechnologySuboption, ByVal into As MicrogridRealization)
        ' Delegates to the shared bus-entity helper with two callbacks: one removes this generator
        ' and the other assigns the given specification to it.
        InstallBusEntitySpec(Of HydroGenerator, HydroGeneratorOption, HydroGeneratorSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveHydroGenerator(ent), Sub(b, ent, spec) b.HydroGeneratorSpecification(ent) = spec)
    End Sub

#End Region

#Region "Cost"

    Public Overrides Function ComputePurchaseCost(ByVal subOpt As TMO.ModelTechnologySuboption) As Decimal
        ' The generic helper obtains the suboption as a specification suboption, and the capital
        ' cost then comes from this option's generator together with that suboption's spec.
        Dim s As SpecificationSuboption(Of HydroGeneratorSpec) = GetSuboption(Of HydroGeneratorOption, SpecificationSuboption(Of HydroGeneratorSpec))(Me, subOpt)
        Return ComputeCapitalCost(Entity, s.Specification)
    End Function

#End Region

#Region "Cloning and Resolution"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        Return New HydroGeneratorOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forModel As TMO.Model, Optional ByVal copyUID As Boolean = False) As TMO.IModelEntity

        'Have to override this too, since microgrid entity options can only be cloned to a microgrid model

        Dim mgModel As Microgrid = TryCast(forModel, Microgrid)

        ' Options belong to a microgrid, so any other model type is rejected with an error naming
        ' both entities.
        If (mgModel Is Nothing) Then Throw New Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & forModel.GetTypeAndIDString & " which is not a Microgrid")

        Dim newF As New HydroGeneratorOption(Me, mgModel, copyUID)

        Return newF

    End Function

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        ' With no pending resolution data, there is no stored ID left to look up.
        If (_resDat Is Nothing) Then Return

        Dim ht As HydroGenerator = Nothing

        ' Generators are held per bus, so every bus is searched for the stored ID. The first match
        ' sets the entity, clears the pending data and ends the search. With no match, the pending
        ' data stays in place.
        For Each g In Me.Microgrid.Busses
            If g.HydroGenerators.TryGetItem(_resDat.EntityID, ht) Then

                Me.SetEntity(ht)
                _resDat = Nothing

                Return

            End If
        Next

    End Sub

#End Region

#Region "Construction"

    Public Sub New(ByVal forGrid As Microgrid)

        ' No generator is bound yet, and the entity can be set later, for example by
        ' ResolveAllReferences.
        MyBase.New(forGrid, Nothing)

    End Sub

    Public Sub New(ByVal forGrid As Microgrid, ByVal forGen As HydroGenerator)
        MyBase.New(forGrid, forGen)
    End Sub

    Public Sub New(ByVal copy As HydroGeneratorOption, ByVal forGrid As Microgrid, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    ''' <summary>
    ''' Constructs a copy of the input hydro generator option for the same microgrid as the input.
    ''' </summary>
    Public Sub New(ByVal copy As HydroGeneratorOption, Optional copyUID As Boolean = True)
        ' Reuses the source's model, so the copy belongs to the same microgrid. Here copyUID
        ' defaults to True, whereas Clone passes False unless told otherwise.
        Me.New(copy, copy.Model, copyUID)
    End Sub

#End Region

End Class

''' <summary>
''' A specification suboption for hydro generators.
''' </summary>
Public Class HydroGeneratorSpecSuboption

    Inherits SpecificationSuboption(Of HydroGeneratorSpec)

#Region "Cloning and Resolution"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        Return New HydroGeneratorSpecSuboption(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forOpt As TMO.TechnologyOption, Optional ByVal copyUID As Boolean = False) As TMO.TechnologySuboption
        Dim optt As TMO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
        ' The option is converted to a model option first, and its model is passed as the new
        ' suboption's outer timeframe provider.
        Return New HydroGeneratorSpecSuboption(Me, optt, optt.Model, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        If (_resDat Is Nothing) Then Return

        Dim ht As HydroGeneratorSpec = Nothing

        ' Specifications come from the driver instance's catalogue rather than from the model. If
        ' the ID is not found, _resDat stays set and VerifyAllReferencesResolved reports it.
        If (Driver.INSTANCE.HydroGeneratorSpecifications.TryGetItem(_resDat.SpecID, ht)) Then
            Me.SetSpecification(ht)
            _resDat = Nothing
        End If

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Common.Logging.Log = Nothing) As Logging.Log
        'Make sure the base version has initialized the log:
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' A cleared _resDat means resolution succeeded. Otherwise an error entry with the
        ' unresolved spec ID is added, for example when a suboption's spec ID is missing from the
        ' catalogue.
        If (_resDat Is Nothing) Then Return errLog
        errLog.AddEntry(Logging.LogCategories.Error, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString) & " failed to resolve specification with ID " & _resDat.SpecID.ToString, Nothing)
        Return errLog
    End Function

#End Region

#Region "Construction"

    Public Sub New(ByVal tecOpt As TMO.ModelTechnologyOption, ByVal outerTimeProvider As TMO.ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Public Sub New(ByVal tecOpt As TMO.ModelTechnologyOption, ByVal outerTimeProvider As TMO.ITimeframeProvider, ByVal spec As HydroGeneratorSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Public Sub New(ByVal copy As HydroGeneratorSpecSuboption, ByVal forTecOpt As TMO.ModelTechnologyOption, ByVal outerTimeProvider As TMO.ITimeframeProvider, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub

    ''' <summary>
    ''' Constructs a copy of the input hydro generator specification suboption for the same option as the input.
    ''' </summary>
    Public Sub New(ByVal copy As HydroGeneratorSpecSuboption, Optional copyUID As Boolean = False)
        ' Keeps the source's technology option and time provider, so the copy sits beside the
        ' original.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub

#End Region


End Class
