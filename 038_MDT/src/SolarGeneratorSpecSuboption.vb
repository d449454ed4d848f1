' Represents a suboption that chooses one solar generator specification for a model technology
' option. Cloning either keeps the source's option and time provider or rebinds to a given option
' and its model. After loading, ResolveAllReferences looks up the stored specification ID in the
' driver's global solar generator specifications. VerifyAllReferencesResolved then logs an error
' if that lookup failed.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports DRANONO

Public Class SolarGeneratorSpecSuboption
    Inherits SpecificationSuboption(Of SolarGeneratorSpec)

#Region "Methods"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New SolarGeneratorSpecSuboption(Me, copyUID)
    End Function
    Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        Dim mOpt As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt)
        ' The clone binds to the given option and uses that option's model as its time
        ' provider. It keeps the UID only when copyUID is true.
        Return New SolarGeneratorSpecSuboption(Me, mOpt, mOpt.Model, copyUID)
    End Function
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        If _resDat IsNot Nothing Then
            Dim spec As SolarGeneratorSpec = Nothing
            ' Looks up the stored ID in the single Driver.INSTANCE specification collection. On a
            ' miss, _resDat is kept so the verify step can report the ID.
            If Driver.INSTANCE.SolarGeneratorSpecifications.TryGetItem(_resDat.SpecID, spec) Then
                SetSpecification(spec)
                _resDat = Nothing
            End If
        End If
    End Sub
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        If _resDat IsNot Nothing Then
            ' A remaining _resDat means the lookup failed, so an error entry is added with the
            ' type-and-ID string, first letter capitalised.
            errLog.AddEntry(LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) & " failed to resolve specification with ID " & _resDat.SpecID.ToString())
        End If
        Return errLog
    End Function
#End Region

#Region "Constructors"
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub
    Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As SolarGeneratorSpec)
        MyBase.New(tecOpt, outerTimeProvider, spec)
    End Sub
    Public Sub New(copy As SolarGeneratorSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    End Sub
    Public Sub New(copy As SolarGeneratorSpecSuboption, Optional copyUID As Boolean = False)
        ' The copy reuses the source's own model option and outer time provider, so it stays bound
        ' to the same option.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub
#End Region

End Class
