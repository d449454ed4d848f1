' Links a water pipe option to a single WaterPipeSpec taken from the WaterPipeSpecifications
' collection of Driver.INSTANCE. Cloning copies the suboption within its current technology option
' or onto another one, and the base class carries the specification over. A deserialized instance
' holds only a spec ID in _resDat until ResolveAllReferences looks it up.
' VerifyAllReferencesResolved, called afterwards, logs an error for any ID that was not found.
Imports Common
Imports Common.Logging
Imports DRANONO

''' <summary>
''' SpecificationSuboption dealing with Specs
''' </summary>
''' <remarks></remarks>
Public Class WaterPipeSpecSuboption
  Inherits SpecificationSuboption(Of WaterPipeSpec)

  ''' <summary>
  ''' Override to clone the WaterPipeSpecSuboption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterPipeSpecSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim option_ As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
    ' The copy is attached to option_, and that option's Model is supplied as its outer timeframe
    ' provider.
    Return New WaterPipeSpecSuboption(Me, option_, option_.Model, copyUID)
  End Function

  ''' <summary>
  ''' Override resolving the specification.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim spec As WaterPipeSpec = Nothing
      ' Resolution is one-shot: a found spec clears _resDat, while an unknown ID leaves it for the
      ' verification step to report.
      If Driver.INSTANCE.WaterPipeSpecifications.TryGetItem(_resDat.SpecID, spec) Then
        Me.SetSpecification(spec)
        _resDat = Nothing
      End If
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    ' With no pending data only the base checks apply. Otherwise one error entry naming the
    ' unresolved spec ID is added.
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
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As WaterPipeSpec)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  Public Sub New(copy As WaterPipeSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterPipeSpecSuboption, Optional copyUID As Boolean = False)
    ' The copy stays under the same technology option and timeframe provider as the source.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

End Class
