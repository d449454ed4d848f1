' Totals the volume of the technology options chosen for a microgrid and reports it as a metric to
' be minimized. Each evaluation path walks options paired with date-range maps of suboptions. It
' casts each option to the project's ModelTechnologyOption and adds that option's ComputeVolume
' result into one number. The configuration-based Evaluate also stores its response on the model's
' upgrade configuration, while the roadmap overload and GetRelevantEffects only return values. A
' shared log-entry manager holds one warning, which CheckImprovementType raises when the goal is
' Maximize.
#Region "Imports"
Imports Common
Imports Common.Logging
#End Region

''' <summary>
''' The volume metric, so-named with display name "Volume", defaulted to Cubic Feet units.
''' </summary>
<System.ComponentModel.DisplayName("Volume"), Util.TypeName("volume metric")>
Public Class VolumeConstraint
  Inherits MicrogridFootprintConstraint

#Region "Overrides" 'Properties, functions, types, and values that override base class
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of VolumeConstraint)(Me, "Name")
    End Get
  End Property

  Public Overrides ReadOnly Property PreferredFormat As String
    Get
      ' Thousands separators and at most two decimals, so 1234.567 shows as 1,234.57 and 42.5
      ' shows as 42.5.
      Return "#,##0.##"
    End Get
  End Property
#Region "Log" 'What can be logged
  Private Enum ERRS As Integer
    UNUSUAL_IMP_TYPE = 0
  End Enum
  ''' <summary>
  ''' The base checks run first so their entries share the log, and the volume warning is then added
  ''' only for Maximize. Callers must keep the returned log, because errLog is replaced by whatever
  ''' the base call returns.
  ''' </summary>
  Public Overrides Function CheckImprovementType(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.CheckImprovementType(errLog)
    If ImprovementType = DRANONO.ImprovementType.Maximize Then
      ' The two strings fill placeholders {0} and {1}: first this metric's type and ID, then its
      ' owning model's, each with its first letter capitalized.
      LOGENTMGR.AddEntryIf(ERRS.UNUSUAL_IMP_TYPE, errLog, Me, Driver.LogEntryRegistry,
                           Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString), Util.UtilFuncs.FirstCharUpper(myModel.GetTypeAndIDString))
    End If
    Return errLog
  End Function
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub
  ''' <summary>
  ''' Shared field initializers run before the Shared Sub New body, so the manager already exists
  ''' when its prototype is filled in.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(VolumeConstraint), False)
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.UNUSUAL_IMP_TYPE) = Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} has an unusual improvement type for a volume metric.",
      "This metric has an expected improvement type.  Maximizing volume is usually undesirable. If you indeed do want to use the unexpected improvement type, then this warning can be safely ignored.",
      {"The type and name of this metric.", "The type and name of the owner of this metric."})
    LOGENTMGR.AssertEntityType(GetType(VolumeConstraint))
  End Sub
  ''' <summary>
  ''' Because this is Shared and Shadows, the version that runs depends on the class named at the
  ''' call, not on an instance. The general Constraint entries are registered before this class's.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As Logging.LogEntryRegistry(Of Integer, String))
    DRANONO.Constraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub
#End Region

  ''' <summary>
  ''' A null or non-Microgrid model is rejected with ApplicationError naming what was received.
  ''' Otherwise this metric is copied onto that microgrid, and the UID is copied only when copyUID
  ''' is True.
  ''' </summary>
  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As DRANONO.IModelEntity
    If forModel Is Nothing Then Throw New Exceptions.ApplicationError("Attempt to clone " & GetTypeAndIDString() & " for a null Microgrid model.")
    Dim mg As Microgrid = TryCast(forModel, Microgrid)
    If mg Is Nothing Then Throw New Exceptions.ApplicationError("Attempt to clone " & GetTypeAndIDString() & " without providing a Microgrid model.  Received " & forModel.GetTypeAndIDString().MakeAorAnPhrase(False))
    Return New VolumeConstraint(Me, mg, copyUID)
  End Function
  Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
    Return New VolumeConstraint(Me, forMG, copyUID)
  End Function

  ''' <summary>
  ''' Returns Nothing, not a zero response, when no configuration is given. Only the first entry of
  ''' each option's suboption map is read. For example, options whose ComputeVolume gives 12.5 and
  ''' 30 yield a Response of 42.5, which is stored under this metric in the model's upgrade
  ''' configuration when installResp is True.
  ''' </summary>
  Public Overrides Function Evaluate(Optional config As DRANONO.SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As DRANONO.Response
    If config Is Nothing Then Return Nothing
    Dim mguc = config.ModelUpgradeConfig(myModel)
    If mguc Is Nothing Then Throw New Exceptions.ApplicationError("Unable to extract upgrade configuration for " & myModel.GetTypeAndIDString & " from site upgrade configuration.")
    Dim upgradeMaps As Common.Collections.IReadOnlyDictionary(Of DRANONO.ModelTechnologyOption, DRANONO.IReadOnlyDateRangeMap(Of DRANONO.ModelTechnologySuboption)) = mguc.GetUpgradeMaps
    Dim totVol As Double = 0
    For Each upgradeMapEntry In upgradeMaps
      Dim opt As ModelTechnologyOption = TryCast(upgradeMapEntry.Key, ModelTechnologyOption)
      If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
      Dim so As DRANONO.ModelTechnologySuboption = upgradeMapEntry.Value.FirstOrDefault.Value
      If so Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
      totVol += opt.ComputeVolume(so)
    Next
    Dim resp As New DRANONO.Response(totVol)
    If installResp Then mguc.Response(Me) = resp
    Return resp
  End Function
  ''' <summary>
  ''' Only the IMPLEMENTATION component counts toward volume, so a request without it returns a zero
  ''' response. Unlike the overload above, this one never stores its result.
  ''' </summary>
  Public Overrides Function Evaluate(Of TechOptT As DRANONO.TechnologyOption, SuboptT As DRANONO.TechnologySuboption)(
                     roadmaps As Common.Collections.IReadOnlyDictionary(Of TechOptT, DRANONO.IReadOnlyDateRangeMap(Of SuboptT)),
                     Optional calcs As DRANONO.Constraint.CALCULATION_COMPONENTS = DRANONO.Constraint.CALCULATION_COMPONENTS.ALL
                   ) As DRANONO.Response
    Dim c As Double = 0
    If CBool(calcs And DRANONO.Constraint.CALCULATION_COMPONENTS.IMPLEMENTATION) Then
      For Each optSubMap In roadmaps
        Dim opt As ModelTechnologyOption = TryCast(optSubMap.Key, ModelTechnologyOption)
        If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
        ' The suboption is cast too, so a suboption of another type fails with the same error as a
        ' missing one.
        Dim so As DRANONO.ModelTechnologySuboption = TryCast(optSubMap.Value.FirstOrDefault.Value, DRANONO.ModelTechnologySuboption)
        If so Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
        c += opt.ComputeVolume(so)
      Next
    End If
    Return New DRANONO.Response(c)
  End Function

  Public Overrides Function GetRelevantEffects(Of SuboptT As DRANONO.TechnologySuboption)(soSels As DRANONO.IReadOnlyDateRangeMap(Of SuboptT),
                                                                                      so As SuboptT,
                                                                                      Optional calcs As DRANONO.Constraint.CALCULATION_COMPONENTS = DRANONO.Constraint.CALCULATION_COMPONENTS.ALL) _
                                                        As DRANONO.IReadOnlyDateRangeMap(Of Double)
    Dim operating As Boolean = CBool(calcs And DRANONO.Constraint.CALCULATION_COMPONENTS.IMPLEMENTATION)
    Dim ft As DRANONO.DateRange = Site.DateRange
    Dim result As New DRANONO.DateRangeMap(Of Double)(1, True)
    ' Without IMPLEMENTATION the range is still filled, with zero, so callers always get a value for
    ' the whole span.
    If Not operating Then
      result.AddLastNoConflict(ft, 0.0, False)
      Return result
    End If
    Dim totVol As Double = 0
    ' Unlike the Evaluate overloads, this sums every suboption value in soSels, and it takes each
    ' option from its suboption rather than from a map key.
    For Each suboptSel In soSels.Values()
      Dim opt As ModelTechnologyOption = TryCast(suboptSel.Option, ModelTechnologyOption)
      If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
      Dim subopt As DRANONO.ModelTechnologySuboption = TryCast(suboptSel, DRANONO.ModelTechnologySuboption)
      If subopt Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
      totVol += opt.ComputeVolume(subopt)
    Next
    ' The total goes into one entry spanning the site's date range, so the map holds a single
    ' constant value.
    result.AddLastNoConflict(ft, totVol, False)
    Return result
  End Function
#End Region '################################################################### End overrides

#Region "Construct/Copy/Init"
  Public Sub New(forMG As Microgrid)
    MyClass.New(forMG, "Volume", Driver.Units.CubicFoot.ToUnitString)
  End Sub
  Public Sub New(forMG As Microgrid, name As String, Optional units As String = "")
    MyBase.New(forMG, name, units)
    ' Only a single value response is enabled, matching the one total the Evaluate methods
    ' produce, so cumulative and per-period responses are off.
    EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal
    ImprovementType = DRANONO.ImprovementType.Minimize
    UseCumulativeResponses = False
    UsePeriodResponses = False
    UseSingleValueResponse = True
  End Sub
  ''' <summary>
  ''' These settings follow the base call, so they override any values set during base construction.
  ''' </summary>
  Public Sub New(forProto As Prototype, forMG As Microgrid)
    MyBase.New(forProto, forMG)
    EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal
    ImprovementType = DRANONO.ImprovementType.Minimize
    UseCumulativeResponses = False
    UsePeriodResponses = False
    UseSingleValueResponse = True
  End Sub
  ''' <summary>
  ''' Copies onto the source's own microgrid. copyUID defaults to False here, while the overload it
  ''' calls defaults to True, so the value is passed explicitly.
  ''' </summary>
  Public Sub New(copy As VolumeConstraint, Optional copyUID As Boolean = False)
    MyClass.New(copy, copy.Microgrid, copyUID:=copyUID)
  End Sub
  Public Sub New(copy As VolumeConstraint, forMG As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forMG, copyUID:=copyUID)
  End Sub
#End Region '################################################################ End construct/copy/init

End Class
