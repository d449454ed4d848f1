' Binds a propane tank option to one PropaneTankSpec from the catalogue held by Driver.INSTANCE.
' Clones and copy constructors leave the specification to the base class and can place the copy
' under another technology option. After deserialization, ResolveAllReferences turns the stored
' spec ID into the actual PropaneTankSpec. VerifyAllReferencesResolved has to follow that call,
' since it reports any ID still pending.
Imports Common
Imports Common.Logging
Imports DRANONO

''' <summary>
''' SpecificationSuboption dealing with Specs
''' </summary>
''' <remarks></remarks>
Public Class PropaneTankSpecSuboption
  Inherits SpecificationSuboption(Of PropaneTankSpec)

  ''' <summary>
  ''' Override to clone the PropaneTankSpecSuboption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New PropaneTankSpecSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim option_ As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
    ' The target option's Model is supplied as the copy's outer timeframe provider.
    Return New PropaneTankSpecSuboption(Me, option_, option_.Model, copyUID)
  End Function

  ''' <summary>
  ''' Override resolving the specification.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat IsNot Nothing Then
      Dim spec As PropaneTankSpec = Nothing
      ' On a miss, _resDat is kept so that VerifyAllReferencesResolved can log the ID. On a hit it
      ' is cleared, so calling this again skips the lookup.
      If Driver.INSTANCE.PropaneTankSpecifications.TryGetItem(_resDat.SpecID, spec) Then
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
      ' A non-Nothing _resDat means the lookup failed. The entry names this suboption and the
      ' missing spec ID.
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
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As PropaneTankSpec)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  Public Sub New(copy As PropaneTankSpecSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As PropaneTankSpecSuboption, Optional copyUID As Boolean = False)
    ' Reuses the source's own technology option and timeframe provider, so the copy belongs to the
    ' same option.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

End Class
