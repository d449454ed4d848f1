' Adds up the weight of the technology options selected for a microgrid upgrade and exposes the
' sum as a metric that is minimized by default. Both Evaluate overloads and GetRelevantEffects
' iterate options together with their date-range maps of suboptions. Each option must be the
' project's ModelTechnologyOption, and its ComputeWeight results are accumulated. Only the
' configuration-based Evaluate writes its response back into the model's upgrade configuration. A
' shared LogEntryManager, filled in the shared constructor, supplies the warning that
' CheckImprovementType adds for a Maximize goal.
#Region "Imports"
Imports Common
Imports Common.Logging
#End Region

''' <summary>
''' The weight metric, so-named with display name "Weight", defaulted to Pound Force units.
''' </summary>
<System.ComponentModel.DisplayName("Weight"), Util.TypeName("weight metric")>
Public Class WeightConstraint
  Inherits MicrogridFootprintConstraint

#Region "Overrides" 'Properties, functions, types, and values that override base class
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of WeightConstraint)(Me, "Name")
    End Get
  End Property

  Public Overrides ReadOnly Property PreferredFormat As String
    Get
      ' Grouping with up to two decimals, for example 2500.456 is shown as 2,500.46.
      Return "#,##0.##"
    End Get
  End Property
#Region "Log" 'What can be logged
  ''' <summary>
  ''' Enum values are the keys under which the prototype is stored in LOGENTMGR and later looked up.
  ''' </summary>
  Private Enum ERRS As Integer
    UNUSUAL_IMP_TYPE = 0
  End Enum
  Public Overrides Function CheckImprovementType(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.CheckImprovementType(errLog)
    ' Minimize, which the constructors set, and any other type besides Maximize add nothing here.
    If ImprovementType = DRANONO.ImprovementType.Maximize Then
      LOGENTMGR.AddEntryIf(ERRS.UNUSUAL_IMP_TYPE, errLog, Me, Driver.LogEntryRegistry,
                           Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString), Util.UtilFuncs.FirstCharUpper(myModel.GetTypeAndIDString))
    End If
    Return errLog
  End Function
  ''' <summary>
  ''' The inherited prototypes are appended first and the single weight warning last, so the
  ''' caller's list grows in that order.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WeightConstraint), False)
  ''' <summary>
  ''' The prototype is set before AssertEntityType is called, so the manager is checked against this
  ''' class with its table already filled.
  ''' </summary>
  Shared Sub New()
    ' The placeholder descriptions are given in the same order as the values that
    ' CheckImprovementType passes.
    LOGENTMGR.Prototype(ERRS.UNUSUAL_IMP_TYPE) = Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} has an unusual improvement type for a weight metric.",
      "This metric has an expected improvement type.  Maximizing weight is usually undesirable. If you indeed do want to use the unexpected improvement type, then this warning can be safely ignored.",
      {"The type and name of this metric.", "The type and name of the owner of this metric."})
    LOGENTMGR.AssertEntityType(GetType(WeightConstraint))
  End Sub
  Public Shared Shadows Sub RegisterAllLogEntries(reg As Logging.LogEntryRegistry(Of Integer, String))
    DRANONO.Constraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub
#End Region

  ''' <summary>
  ''' The cast to Microgrid is checked, so a wrong model type fails with a descriptive
  ''' ApplicationError instead of a later null reference.
  ''' </summary>
  Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As DRANONO.IModelEntity
    If forModel Is Nothing Then Throw New Exceptions.ApplicationError("Attempt to clone " & GetTypeAndIDString() & " for a null Microgrid model.")
    Dim mg As Microgrid = TryCast(forModel, Microgrid)
    If mg Is Nothing Then Throw New Exceptions.ApplicationError("Attempt to clone " & GetTypeAndIDString() & " without providing a Microgrid model.  Received " & forModel.GetTypeAndIDString().MakeAorAnPhrase(False))
    Return New WeightConstraint(Me, mg, copyUID)
  End Function
  ''' <summary>
  ''' No checks are made here; the microgrid is passed straight to the copy constructor.
  ''' </summary>
  Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
    Return New WeightConstraint(Me, forMG, copyUID)
  End Function

  ''' <summary>
  ''' For example, options weighing 100 and 250.5 give a totWeight of 350.5. That Response is
  ''' recorded for this metric on the model's upgrade configuration only when installResp is True,
  ''' and it is returned either way. A missing configuration yields Nothing.
  ''' </summary>
  Public Overrides Function Evaluate(Optional config As DRANONO.SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As DRANONO.Response
    If config Is Nothing Then Return Nothing
    Dim mguc = config.ModelUpgradeConfig(myModel)
    If mguc Is Nothing Then Throw New Exceptions.ApplicationError("Unable to extract upgrade configuration for " & myModel.GetTypeAndIDString & " from site upgrade configuration.")
    Dim upgradeMaps As Common.Collections.IReadOnlyDictionary(Of DRANONO.ModelTechnologyOption, DRANONO.IReadOnlyDateRangeMap(Of DRANONO.ModelTechnologySuboption)) = mguc.GetUpgradeMaps
    Dim totWeight As Double = 0
    For Each upgradeMapEntry In upgradeMaps
      Dim opt As ModelTechnologyOption = TryCast(upgradeMapEntry.Key, ModelTechnologyOption)
      If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
      ' Only the first date-range entry's suboption is read, so later entries for the same option
      ' do not change the total.
      Dim so As DRANONO.ModelTechnologySuboption = upgradeMapEntry.Value.FirstOrDefault.Value
      If so Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
      totWeight += opt.ComputeWeight(so)
    Next
    Dim resp As New DRANONO.Response(totWeight)
    If installResp Then mguc.Response(Me) = resp
    Return resp
  End Function
  ''' <summary>
  ''' Weight counts only under the IMPLEMENTATION component, so a request lacking it gets a zero
  ''' response. This overload never stores its result.
  ''' </summary>
  Public Overrides Function Evaluate(Of TechOptT As DRANONO.TechnologyOption, SuboptT As DRANONO.TechnologySuboption)(
                     roadmaps As Common.Collections.IReadOnlyDictionary(Of TechOptT, DRANONO.IReadOnlyDateRangeMap(Of SuboptT)),
                     Optional calcs As DRANONO.Constraint.CALCULATION_COMPONENTS = DRANONO.Constraint.CALCULATION_COMPONENTS.ALL
                   ) As DRANONO.Response
    Dim c As Double = 0
    ' Any calcs combination that contains the IMPLEMENTATION bit runs the sum.
    If CBool(calcs And DRANONO.Constraint.CALCULATION_COMPONENTS.IMPLEMENTATION) Then
      For Each optSubMap In roadmaps
        Dim opt As ModelTechnologyOption = TryCast(optSubMap.Key, ModelTechnologyOption)
        If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
        ' Casting the suboption means a value of the wrong type raises the same error as a missing
        ' one.
        Dim so As DRANONO.ModelTechnologySuboption = TryCast(optSubMap.Value.FirstOrDefault.Value, DRANONO.ModelTechnologySuboption)
        If so Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
        c += opt.ComputeWeight(so)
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
    ' Even without IMPLEMENTATION the full range gets a value, zero, so callers never receive an empty
    ' map.
    If Not operating Then
      result.AddLastNoConflict(ft, 0.0, False)
      Return result
    End If
    Dim totWeight As Double = 0
    ' Every suboption in soSels is counted, with its option read from the suboption itself,
    ' whereas the Evaluate overloads take one suboption per option key.
    For Each suboptSel In soSels.Values()
      Dim opt As ModelTechnologyOption = TryCast(suboptSel.Option, ModelTechnologyOption)
      If opt Is Nothing Then Throw New Exceptions.ApplicationError("Technology option of other than MDT.ModelTechnologyOption was encountered by the MDT Solver.")
      Dim subopt As DRANONO.ModelTechnologySuboption = TryCast(suboptSel, DRANONO.ModelTechnologySuboption)
      If subopt Is Nothing Then Throw New Exceptions.ApplicationError("Null technology suboption was encountered by the MDT Solver for option " & opt.GetTypeAndIDString & ".")
      totWeight += opt.ComputeWeight(subopt)
    Next
    ' One entry covering the whole site date range carries the total, so the result has no
    ' per-period variation.
    result.AddLastNoConflict(ft, totWeight, False)
    Return result
  End Function
#End Region '################################################################### End overrides

#Region "Construct/Copy/Init"
  Public Sub New(forMG As Microgrid)
    ' Uses the name "Weight" with pound-force unit text, then applies the settings of the next
    ' constructor.
    MyClass.New(forMG, "Weight", Driver.Units.PoundForce.ToUnitString)
  End Sub
  Public Sub New(forMG As Microgrid, name As String, Optional units As String = "")
    MyBase.New(forMG, name, units)
    ' The metric is evaluated internally and minimized, and it produces one value rather than
    ' cumulative or per-period responses.
    EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal
    ImprovementType = DRANONO.ImprovementType.Minimize
    UseCumulativeResponses = False
    UsePeriodResponses = False
    UseSingleValueResponse = True
  End Sub
  Public Sub New(forProto As Prototype, forMG As Microgrid)
    MyBase.New(forProto, forMG)
    EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal
    ImprovementType = DRANONO.ImprovementType.Minimize
    UseCumulativeResponses = False
    UsePeriodResponses = False
    UseSingleValueResponse = True
  End Sub
  Public Sub New(copy As WeightConstraint, Optional copyUID As Boolean = False)
    MyClass.New(copy, copy.Microgrid, copyUID:=copyUID)
  End Sub
  ''' <summary>
  ''' Sets no evaluation settings itself. copyUID defaults to True here, unlike Clone and the
  ''' single-argument copy constructor, which default to False.
  ''' </summary>
  Public Sub New(copy As WeightConstraint, forMG As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forMG, copyUID:=copyUID)
  End Sub
#End Region '################################################################ End construct/copy/init

End Class
