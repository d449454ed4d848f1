' Ties a water pump option to one WaterPumpSpec held in Driver.INSTANCE.WaterPumpSpecifications.
' The Clone overloads build copies through the constructors, either in place or for another
' technology option, and leave the specification itself to the base class. A deserialized instance
' carries only the spec ID in _resDat, which ResolveAllReferences swaps for the actual spec.
' VerifyAllReferencesResolved, run after it, turns any ID still unresolved into an error entry.
Imports Common
Imports Common.Logging
Imports DRANONO

''' <summary>
''' SpecificationSuboption dealing with Specs
''' </summary>
''' <remarks></remarks>
Public Class WaterPumpSpecSuboption
  Inherits SpecificationSuboption(Of WaterPumpSpec)

  ''' <summary>
  ''' Override to clone the WaterPumpSpecSuboption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterPumpSpecSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim option_ As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
    ' option_.Model is handed in as the copy's outer timeframe provider.
    Return New WaterPumpSpecSuboption(Me, option_, option_.Model, copyUID)
  End Function

  ''' <summary>
  ''' Override resolving the specification.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim spec As WaterPumpSpec = Nothing
      ' Clearing _resDat only after a successful lookup is what lets the verification step detect
      ' an unknown ID.
      If Driver.INSTANCE.WaterPumpSpecifications.TryGetItem(_resDat.SpecID, spec) Then
        Me.SetSpecification(spec)
        _resDat = Nothing
      End If
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    If _resDat Is Nothing Then
      Return errLog
    Else
      ' Reached only when resolution found no WaterPumpSpec for the stored ID.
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
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As WaterPumpSpec)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  Public Sub New(copy As WaterPumpSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterPumpSpecSuboption, Optional copyUID As Boolean = False)
    ' Defaults copyUID to False and keeps the source's technology option and timeframe provider.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

End Class
