''' <summary>
''' Suboption that fixes which DieselTankSpec a diesel tank option is priced and installed with.
''' </summary>
Public Class DieselTankSpecSuboption
    Inherits SpecificationSuboption(Of DieselTankSpec)

#Region "Cloning and Copying"

    ''' <summary>
    ''' Creates a deep copy of this object. UID is copied only if copyUID is true.
    ''' </summary>
    ''' <returns>The deep copy</returns>
    ''' <param name="copyUID">True if this entity's UID should be copied by this clone function</param>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New DieselTankSpecSuboption(Me, copyUID)
    End Function

    Public Overrides Function Clone(forOpt As DRANONO.TechnologyOption, Optional copyUID As Boolean = False) As DRANONO.TechnologySuboption
        Dim modelOpt = UtilFuncs.CastToModelOption(forOpt, True)
        ' copyUID is passed on, so the UID is copied only if requested.
        ' The target option's model serves as the outer time provider.
        Return New DieselTankSpecSuboption(Me, modelOpt, modelOpt.Model, copyUID)
    End Function

    ''' <summary>
    ''' Resolves any type(s) of data which were not serialized, so could not be resolved
    ''' by the deserialization process.  DeserializadData should be set to null in the end.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If Me._resDat IsNot Nothing Then
            ' Find the spec in the list for the appropriate type of specs, then set the Specification for it if we find it.
            Dim spec As DieselTankSpec = Nothing
            ' Specs come from the global Driver.INSTANCE list, not from the grid, so this only
            ' succeeds once that list holds the saved SpecID.
            If Driver.INSTANCE.DieselTankSpecifications.TryGetItem(Me._resDat.SpecID, spec) Then
                Me.SetSpecification(spec)
                ' This indicates that there are no unresolved references left in this object
                Me._resDat = Nothing
            End If
        End If
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' Make sure all serialized data has been cleared from this object.
        If Me._resDat IsNot Nothing Then
            errLog.AddEntry(Common.Logging.LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()) & " failed to resolve specification with ID " &
                            Me._resDat.SpecID.ToString(), Nothing)
        End If

        Return errLog
    End Function

    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider, spec As DieselTankSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub

    Public Sub New(copy As DieselTankSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub


    Public Sub New(copy As DieselTankSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy keeps the source's option and time provider, so both copies belong to the same
        ' option.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub

#End Region


End Class
