Imports Common
Imports Common.Logging
Imports DRANONO

''' <summary>
''' SpecificationSuboption dealing with PropaneGeneratorSpecs - defined here because of recursive
''' even though PropaneGeneratorSpec lives in Energy
''' </summary>
''' <remarks></remarks>
Public Class PropaneGeneratorSpecSuboption
  Inherits SpecificationSuboption(Of PropaneGeneratorSpec)

  ''' <summary>
  ''' Override to clone the PropaneGeneratorSpecSuboption
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New PropaneGeneratorSpecSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim option_ As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
    Return New PropaneGeneratorSpecSuboption(Me, option_, option_.Model, copyUID)
  End Function

  ''' <summary>
  ''' Override resolving the specification.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()
    ' Base references are resolved first. The specification lookup below runs only while resolve
    ' data is still pending.
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim spec As PropaneGeneratorSpec = Nothing
      ' The spec is looked up by ID in the driver-wide catalog, not in the model. On a miss
      ' _resDat stays set, so a later call retries the lookup and VerifyAllReferencesResolved
      ' reports the ID.
      If Driver.INSTANCE.PropaneGeneratorSpecifications.TryGetItem(_resDat.SpecID, spec) Then
        Me.SetSpecification(spec)
        _resDat = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' A non-null _resDat here means the spec ID never matched. This is logged as a model error on
  ''' the log returned by the base check, so all entries collect in one log.
  ''' </summary>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    If _resDat Is Nothing Then
      Return errLog
    Else
      errLog.AddEntry(LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()) & " failed to resolve specification with ID " & _resDat.SpecID.ToString(), Nothing)
      Return errLog
    End If

  End Function

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="tecOpt"></param>
  ''' <remarks></remarks>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
    MyBase.New(tecOpt, outerTimeProvider)
  End Sub

  ''' <summary>
  ''' Constructor with Specification.
  ''' NOTE: Doesn't call SetSpecification.
  ''' </summary>
  ''' <param name="tecOpt"></param>
  ''' <param name="Spec"></param>
  ''' <remarks></remarks>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As PropaneGeneratorSpec)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  Public Sub New(copy As PropaneGeneratorSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As PropaneGeneratorSpecSuboption, Optional copyUID As Boolean = False)
    ' The copy keeps the source's option and time provider.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

End Class
