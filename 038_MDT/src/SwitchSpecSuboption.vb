' Is the switch-specific specification suboption. It resolves its specification ID against the
' global switch specification registry and reports an error if that lookup never succeeded. Its
' clones reuse the base copy constructors.
Option Explicit On

Imports DRANONO
Imports MDT.UtilFuncs
Imports Common.Entities

Public Class SwitchSpecSuboption
  Inherits SpecificationSuboption(Of SwitchSpec)

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New SwitchSpecSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim modelOpt = CastToModelOption(forOpt, True)
    ' The target option's model is passed as the time provider.
    Return New SwitchSpecSuboption(Me, modelOpt, modelOpt.Model, copyUID)
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' Only runs after deserialization has set _resDat; success clears it, so a later call does
    ' nothing.
    If _resDat IsNot Nothing Then
      Dim spec As SwitchSpec = Nothing
      ' Looks the ID up in the application-wide Driver.INSTANCE registry instead of the owning
      ' model.
      If Driver.INSTANCE.SwitchSpecifications.TryGetItem(_resDat.SpecID, spec) Then
        SetSpecification(spec)
        _resDat = Nothing
      End If
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    ' Run after ResolveAllReferences; a leftover _resDat means the ID was not found, including an
    ' ID of Guid.Empty.
    If _resDat IsNot Nothing Then
      errLog.AddEntry(Common.Logging.LogCategories.ERROR,
                      Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) &
                      " failed to resolve specification with ID " & _resDat.SpecID.ToString(), Nothing)
    End If
    Return errLog
  End Function

#Region " Constructors "

  Public Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
    MyBase.New(tecOpt, outerTimeProvider)
  End Sub

  Public Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As SwitchSpec)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  'Copy constructor
  Public Sub New(copy As SwitchSpecSuboption, forTecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  'Copy constructor
  Public Sub New(copy As SwitchSpecSuboption, Optional copyUID As Boolean = False)
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

#End Region 'Constructors

End Class
