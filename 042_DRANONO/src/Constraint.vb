Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Base class for any constraint.  Constraints differ from Dependencies in that they put a stop to 
''' anything below any given level of current options whereas dependencies will affect all options currently
''' considered irrespective of whether they provide the right level for the current option selection.
''' Bringing a new technology online can help meet a shortfall / goal.  
''' New technologies cannot meet the need for a dependency
''' if the change on the dependent value is less than the maximum effect of suboptions of currently selected
''' options.  A dependency can be met only by a technology already meeting this requirement.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("constraint")>
Public MustInherit Class Constraint
  Inherits ResponseFunction

  ''' <summary>
  ''' Provides constants for indicating which of three basic calculations are to be performed on the compound effect of suboptions on 
  ''' this constraint
  ''' </summary>
  Public Enum CALCULATION_COMPONENTS
    NONE = 0      'No basic component
    IMPLEMENTATION = 1   'Basic component of implementation cost calculation
    SUSTAINMENT = 2      'Basic component of ongoing sustainment cost calculation
    SALVAGE = 4     'Basic component of decommissioning or salvage cost calculation
    ''' <summary>
    ''' Each component is its own bit, and 7 is 1 Or 2 Or 4. Callers combine components with Or,
    ''' and the evaluators test each one with And.
    ''' </summary>
    ALL = 7 'Combination of all components
  End Enum

#Region "Logging"

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Constraint), False)

  ''' <summary>
  ''' Provides access to type name, similar to VB.NET GetType function (which returns the base class, despite its name).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>For this class, to uniquely identify this function as constraint</remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Constraint)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Adds the messages for every valid log entry number of this class and its ancestors to the argument.
  ''' </summary>
  ''' <param name="into">A datastructure into which to add the prototypes to be constructed.</param>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    ' Ancestor prototypes are added first, then this class's.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all log messages into the given registry. Note that this must be explicitly called to ensure
  ''' the ConsolidatedLogEntryMessage objects are built.  Those objects provide the constant log entry numbers, 
  ''' with ONLY the variable message-specific parameters and category to be supplied upon creations of 
  ''' log entry objects.
  ''' </summary>
  ''' <remarks>This is a template to be conformed to as best as possible in derived classes of this class.</remarks>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    'Register entries for all ancestor classes
    ResponseFunction.RegisterAllLogEntries(reg)
    'Now register entries for this class
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  ''' Members take the values 0, 1 and 2 in declaration order and serve as LOGENTMGR's integer
  ''' entry numbers. Reordering or inserting a member renumbers the existing entries.
  ''' </summary>
  Private Enum ERRS

    ''' <summary>
    ''' A constraint cannot use both the single value response and cumulative responses if it is set to 
    ''' "internally" evaluated.  Cumulative responses and single value responses have redundant information
    ''' though presented differently. One is just the sum of resultant values while the other is the final accumulated
    ''' value and the natural response used to check constraint feasibility.  The accumulated final value in an
    ''' accumulated impact response is equal to the sum of the resultant values in a cumulative response.
    ''' </summary>
    CANT_USE_CUMUL_AND_SING_VAL 'internally evaluated constraints

    ''' <summary>
    ''' Indicates that a constraint that is setup for internal evaluation is currently not responds to any 
    ''' suboptions of currently selected options.  Therefore, its current value cannot change via any internal calculation.
    ''' </summary>
    UNEFFECTED

    ''' <summary>
    ''' As an external constraint, upon switching from internal, the particular computation of a single value response
    ''' used for internal evaluation is removed.  This is more destructive than simply switching evaluated modes.
    ''' </summary>
    CHNG_EVAL_MODE_REMOVE_SVR
  End Enum

#Region "Static classes"
#End Region 'Static classes

#End Region 'Logging

#Region "Fields"
#End Region 'Fields

#Region "Properties"
#End Region 'Properties

#Region "Methods"

#Region "Evaluation"

  ''' <summary>
  ''' Returns the per-timeframe effect on this constraint of the single suboption so as it appears
  ''' in the roadmap soSels. Segments of other suboptions add nothing, but they become the
  ''' previous state, so a later return to so can be priced as a change of technology.
  ''' </summary>
  Public Overridable Function GetRelevantEffects(Of SuboptT As TechnologySuboption)(soSels As IReadOnlyDateRangeMap(Of SuboptT),
                                                                        so As SuboptT,
                                      Optional calcs As CALCULATION_COMPONENTS = CALCULATION_COMPONENTS.ALL) As IReadOnlyDateRangeMap(Of Double)

    Dim ProviderLoc As ITimeframeProvider = TimeframeProvider
    Dim NumProvTimeFrames As IReadOnlySortedIndexSet(Of DateRange) = ProviderLoc.EnumerateTimeframeRanges
    Dim ReturnRespMap As New DateRangeMap(Of Double)(NumProvTimeFrames.Count, True)

    ' A single zero entry spans the provider's whole date range. It is also the result when no
    ' component is requested.
    ReturnRespMap.AddLastNoConflict(ProviderLoc.DateRange, 0, False)

    ' For example, calcs = 5 (IMPLEMENTATION Or SALVAGE) sets doImplementation and doSalvage and
    ' clears doSustainment.
    Dim doImplementation As Boolean = (calcs And CALCULATION_COMPONENTS.IMPLEMENTATION) > 0
    Dim doSustainment As Boolean = (calcs And CALCULATION_COMPONENTS.SUSTAINMENT) > 0
    Dim doSalvage As Boolean = (calcs And CALCULATION_COMPONENTS.SALVAGE) > 0
    ' NONE, or a value with none of the three bits set, returns the zero map.
    If Not doImplementation AndAlso Not doSustainment AndAlso Not doSalvage Then Return ReturnRespMap
    Dim CurDate As Date = ProviderLoc.StartDate
    ' The walk starts from the option's baseline suboption. A first segment of the same
    ' technology as the baseline therefore adds no implementation or salvage.
    Dim PrevSo As TechnologyOption = so.Option
    Dim PrevBaseSo As TechnologySuboption = PrevSo.BaselineSuboption
    Dim PrevEff As TechnologySuboption.EffectMatrix(Of Constraint, Double) = PrevBaseSo.ConstraintEffects(Me)
    Dim PrevEndDate As Date = CurDate
    For Each ThisDRPair As KeyValuePair(Of DateRange, SuboptT) In soSels
      Dim ThisSo As SuboptT = ThisDRPair.Value
      Dim ThisStartDate As Date = ThisDRPair.Key.Lower
      Dim ThisEndDate As Date = ThisDRPair.Key.Upper
      ' The matrix is reused when the suboption is the same object as the previous one, saving a
      ' second lookup.
      Dim TheseEffs As TechnologySuboption.EffectMatrix(Of Constraint, Double) =
        If(ThisSo Is PrevBaseSo, PrevEff, ThisSo.ConstraintEffects(Me))

      ' Segments of other suboptions contribute nothing here; they only replace the previous
      ' state.
      If ThisSo IsNot so Then
        PrevEndDate = ThisStartDate
        PrevEff = TheseEffs
        PrevBaseSo = ThisSo
      Else
        ' DiffSoGroup is true only when salvage or implementation is requested and this
        ' suboption is a different technology from the previous one. Staying on the same object
        ' or the same technology is treated as one continuing group, so it adds no salvage and
        ' no new implementation cost.
        Dim DiffSoGroup As Boolean = (doSalvage OrElse doImplementation) AndAlso ThisSo IsNot PrevBaseSo AndAlso
                                     Not PrevBaseSo.IsSameTechnology(ThisSo)

        'Changes in all cases of an effect end the effect of salvage on the previous effect matrix
        If doSalvage AndAlso
                 DiffSoGroup AndAlso
                 PrevEff IsNot Nothing Then _
              ReturnRespMap(New DateRange(ThisStartDate, ProviderLoc.IncrementDate(ThisStartDate, 1) - DateRange.MARGIN, True)) -= PrevEff.SalvageEffect(PrevEndDate, ThisStartDate)

        If doImplementation OrElse doSustainment Then
          'New impact for implementation and suotainment end the effect of current, like salvage,                        
          If Not TheseEffs Is Nothing Then
            If doImplementation AndAlso DiffSoGroup Then
              'Beginning of new impact functions (unless its the same suboption group): 
              'Apply implementation cost at beginning of impact functions
              For Each kvp As KeyValuePair(Of Date, Double) In TheseEffs.ImplementationEffects(ThisStartDate)
                ' Each amount fills one timeframe, from its date up to just before the next
                ' increment. Subtracting MARGIN keeps the range from touching the next period's
                ' start.
                ReturnRespMap(New DateRange(kvp.Key, ProviderLoc.IncrementDate(kvp.Key, 1) - DateRange.MARGIN, True)) += kvp.Value
              Next
            End If

            If doSustainment Then
              For Each kvp As KeyValuePair(Of Date, Double) In TheseEffs.SustainmentEffects(ThisStartDate)
                'FQ 3
                'States that impacts will be applied for the time period in which sustainment is set. At the same time it states
                ' that the sustainment will be in effect until the ending time period. Ending period is exclusive, so when 
                ' Sustainment is 1, impact amount will be applied as many times as the length of di. Here starting period index 
                'is used and after ++i it gets incremented by one. Instead of doing that, ending period of the series can be used.

                If kvp.Key >= ThisEndDate Then Exit For
                If kvp.Key >= ThisStartDate Then
                  ReturnRespMap(New DateRange(kvp.Key, ProviderLoc.IncrementDate(kvp.Key, 1) - DateRange.MARGIN, True)) += kvp.Value
                End If
              Next
            End If
          End If
        End If
        PrevEndDate = ThisStartDate
        PrevEff = TheseEffs
        PrevBaseSo = ThisSo
      End If
    Next

    Return ReturnRespMap
  End Function

  ''' <summary>
  ''' Evaluates the cumulative value of response resulting from suboptions of a given set of options
  ''' </summary>
  ''' <returns>A Response object containing the resultant cumulative response of this function</returns>
  ''' <remarks></remarks>
  Public Overridable Overloads Function Evaluate(Of TechOptT As TechnologyOption,
                                           SuboptT As TechnologySuboption)(roadmaps As Common.Collections.IReadOnlyDictionary(Of TechOptT, IReadOnlyDateRangeMap(Of SuboptT)),
                                                                           Optional calcs As CALCULATION_COMPONENTS = CALCULATION_COMPONENTS.ALL) As Response
    Dim AllEffMap As EffectMap = BuildEffectMap(roadmaps, calcs, Nothing)

    'Iterate over all time frames taking sums til this point
    Dim DateRanges As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges()
    Dim NumDRs As Integer = AllEffMap.Count

    Dim CumulRespMap As New DateRangeMap(Of Double)(NumDRs, True),
                   PeriodRespMap As New DateRangeMap(Of Double)(NumDRs, True)

    Dim CumulTotal As Double = 0
    For Each ThisDR As DateRange In DateRanges
      ' The lookup is keyed on each timeframe's lower bound. An effect counts only if it was
      ' recorded on exactly a timeframe start date, and dates with no entry read as 0.
      Dim ValDtLoc As Double = AllEffMap(ThisDR.Lower)
      PeriodRespMap.AddLastNoConflict(ThisDR, ValDtLoc, False)
      ' Period values 5, -2 and 3 give cumulative values 5, 3 and 6, and CumulTotal ends at 6.
      ' That final cumulative value is what an internal single value response also holds.
      CumulTotal += ValDtLoc
      CumulRespMap.AddLastNoConflict(ThisDR, CumulTotal, False)
    Next

    'Gather cumulative responses into a single response
    Return New Response(CumulRespMap, PeriodRespMap, CumulTotal)
  End Function

#End Region 'Evaluation

#Region "Equality"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    ' The = operator compares the two as ResponseFunction once the type check has passed.
    Dim c As Constraint = TryCast(obj, Constraint)
    Return c IsNot Nothing AndAlso Me = c
  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim c As Constraint = TryCast(other, Constraint)
    ' Requiring a Constraint means an object of another ResponseFunction type never compares
    ' equal, even with identical base state.
    Return c IsNot Nothing AndAlso MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim c As Constraint = TryCast(other, Constraint)
    Return c IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
  End Function

  Public Shared Operator =(o1 As Constraint, o2 As Constraint) As Boolean
    ' Is covers the same instance and both being Nothing. Everything else is compared as
    ' ResponseFunction.
    If o1 Is o2 Then Return True
    Return CType(o1, ResponseFunction) = CType(o2, ResponseFunction)
  End Operator

  Public Shared Operator <>(o1 As Constraint, o2 As Constraint) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region 'Equality

#Region "Info flow"

  Public Overrides Function CheckHasResponses(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' An unselected constraint returns before both this check and the base class check.
    If Not IsSelected Then Return errLog
    ' Only internal evaluation forbids using both responses at once. External and direct modes
    ' pass this check.
    If EvaluationMode = EvaluationModeEnum.Internal AndAlso UseCumulativeResponses AndAlso UseSingleValueResponse Then
      LOGENTMGR.AddEntryIf(ERRS.CANT_USE_CUMUL_AND_SING_VAL, errLog, Me,
                           TMODriver.LogEntryRegistry,
                           Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
    End If
    Return MyBase.CheckHasResponses(errLog)
  End Function

  ''' <summary>
  ''' Returns at the first suboption of a selected option that affects this constraint. If there
  ''' is none, including when tecOpts is empty, a warning is logged.
  ''' </summary>
  Protected Overridable Function CheckIsEffected(Of OptionT As TechnologyOption)(tecOpts As Common.Collections.IReadOnlyCollection(Of OptionT),
           Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    If Not IsSelected Then Return errLog
    ' Only internally evaluated constraints depend on suboption effects.
    If EvaluationMode <> EvaluationModeEnum.Internal Then Return errLog

    For Each ThisOpt In tecOpts
      If Not ThisOpt.IsSelected Then Continue For

      For Each ThisSo As TechnologySuboption In ThisOpt.Suboptions
        If ThisSo.EffectsConstraint(Me) Then Return errLog
      Next
    Next

    ' Supplies two arguments, matching the {0} and {1} of the UNEFFECTED prototype.
    LOGENTMGR.AddEntryIf(ERRS.UNEFFECTED, errLog, Me,
                         TMODriver.LogEntryRegistry,
                         Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString), Owner.GetTypeAndIDString)
    Return errLog
  End Function

  ''' <summary>
  ''' Evaluates the cumulative value of response resulting from suboptions of a given set of options for an arbitrary
  ''' time granularity
  ''' </summary>
  ''' <returns>A Response object containing the resultant cumulative response of this function</returns>
  ''' <remarks></remarks>
  Private Function BuildEffectMap(Of TechOptT As TechnologyOption,
                                     SuboptT As TechnologySuboption)(roadmaps As Common.Collections.IReadOnlyDictionary(Of TechOptT, IReadOnlyDateRangeMap(Of SuboptT)),
                                                                     calcs As CALCULATION_COMPONENTS,
                                                                     Optional into As EffectMap = Nothing) As EffectMap
    ' The default value is 0, so dates that never receive an effect read as 0.
    If into Is Nothing Then into = New EffectMap(myTimeProvider.NumTimeIntervals, 0)

    ' NONE returns into unchanged, which is an empty map when none was passed in.
    If calcs = CALCULATION_COMPONENTS.NONE Then Return into

    Dim doImplementation As Boolean = (calcs And CALCULATION_COMPONENTS.IMPLEMENTATION) > 0
    Dim doSustainment As Boolean = (calcs And CALCULATION_COMPONENTS.SUSTAINMENT) > 0
    Dim doSalvage As Boolean = (calcs And CALCULATION_COMPONENTS.SALVAGE) > 0

    'Iterate over roadmaps of each option
    Dim CurDate As Date = myTimeProvider.StartDate
    For Each OptRMLoc In roadmaps
      Dim PrevOpt As TechOptT = OptRMLoc.Key
      ' Each option's roadmap is walked separately from that option's baseline suboption. Unlike
      ' GetRelevantEffects, every segment contributes here.
      Dim BaseSO As TechnologySuboption = PrevOpt.BaselineSuboption
      Dim PrevEff As TechnologySuboption.EffectMatrix(Of Constraint, Double) = BaseSO.ConstraintEffects(Me)
      Dim PrevEndDate As Date = CurDate
      For Each ThisDRPair As KeyValuePair(Of DateRange, SuboptT) In OptRMLoc.Value
        Dim ThisSo As TechnologySuboption = ThisDRPair.Value
        Dim ThisEff As TechnologySuboption.EffectMatrix(Of Constraint, Double) =
                If(ThisSo Is BaseSO, PrevEff, ThisSo.ConstraintEffects(Me))

        Dim ThisStartDate As Date = ThisDRPair.Key.Lower

        ' With no matrix before or after, there is nothing to salvage or apply. PrevEff is
        ' already Nothing and matches ThisEff.
        If PrevEff Is Nothing AndAlso ThisEff Is Nothing Then
          PrevEndDate = ThisStartDate
          BaseSO = ThisSo
          Continue For
        End If

        Dim ThisEndDate As Date = ThisDRPair.Key.Upper

        ' Works like GetRelevantEffects: a change within one technology group adds no salvage
        ' and no implementation cost, and only sustainment continues.
        Dim DiffSoGroup As Boolean = ThisSo IsNot BaseSO AndAlso (doSalvage OrElse doImplementation) AndAlso
                                     Not BaseSO.IsSameTechnology(ThisSo)

        'Changes in all cases of an effect end the effect of salvage on the previous effect matrix
        If doSalvage AndAlso DiffSoGroup AndAlso Not PrevEff Is Nothing Then
          Dim SalvageEffect As Double = PrevEff.SalvageEffect(PrevEndDate, ThisStartDate)
          ' Zero results are skipped so that no entries are written for them.
          If SalvageEffect <> 0 Then into(ThisStartDate) -= SalvageEffect
        End If

        ' A salvage-only request stops here after moving the previous state forward.
        If Not (doImplementation OrElse doSustainment) Then
          PrevEndDate = ThisStartDate
          PrevEff = ThisEff
          BaseSO = ThisSo
          Continue For
        End If

        'A new effect starts impacts for all categories other than salvage if this suboption starts a new group (i.e. is not baseline)            
        If Not ThisEff Is Nothing Then
          If doImplementation AndAlso DiffSoGroup Then
            'Beginning of new impact functions (unless its the same suboption group): 
            'Apply implementation cost at beginning of impact functions
            For Each ImpDt As KeyValuePair(Of Date, Double) In ThisEff.ImplementationEffects(ThisStartDate)
              If ImpDt.Value <> 0 Then _
                        into(ImpDt.Key) += ImpDt.Value
            Next
          End If
          If doSustainment Then
            For Each kvp As KeyValuePair(Of Date, Double) In ThisEff.SustainmentEffects(ThisStartDate) 'FQ 3
              ' Same cutoff as in GetRelevantEffects: sustainment is applied only within this
              ' segment's range.
              If kvp.Key >= ThisEndDate Then Exit For
              If kvp.Value <> 0 AndAlso kvp.Key >= ThisStartDate Then
                into(kvp.Key) += kvp.Value
              End If
            Next

          End If
        End If
        PrevEndDate = ThisStartDate
        PrevEff = ThisEff
        BaseSO = ThisSo
      Next
    Next

    Return into
  End Function

#End Region 'Info flow

#Region "Events"

  ''' <summary>
  ''' Runs before the switch to Internal. It only warns here, and me_ChangedEvaluationMode then
  ''' drops the single value response.
  ''' </summary>
  Private Sub me_ChangingEvaluationMode(sender As ResponseFunction, args As ModifyingValueEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangingEvaluationMode
    If args.NewValue = EvaluationModeEnum.Internal AndAlso UseSingleValueResponse AndAlso UseCumulativeResponses Then
      'This cannot be done as cumulative and single value responses contain redundant information and using both leads to double-counting the final
      '   value.  Since the final period value using cumulative responses is equal to the single value response for the same function, using cumulative
      '   responses as well as the single response in the optimization results in double-weighting the final cumulative resposne.
      'Users can get around this by multiplying/dividing the single response by number of time periods to get the same type of response as 
      '   cumulative response but results in weighting them equally.
      LOGENTMGR.AddEntryIf(ERRS.CHNG_EVAL_MODE_REMOVE_SVR, args.Log, Me, TMODriver.LogEntryRegistry)
    End If
  End Sub

  ''' <summary>
  ''' The single value response is turned off through the undo pack, so undoing the mode change
  ''' restores it. This completes the removal warned of in me_ChangingEvaluationMode.
  ''' </summary>
  Private Sub me_ChangedEvaluationMode(sender As ResponseFunction, args As ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles Me.ChangedEvaluationMode
    If args.NewValue = EvaluationModeEnum.Internal AndAlso UseSingleValueResponse AndAlso UseCumulativeResponses Then
      'set the single value response false to match the evaluation mode change.
      UseSingleValueResponse(args.UndoPack) = False
    End If
  End Sub

  ''' <summary>
  ''' Cancelling the change keeps cumulative and single value responses from both being on while
  ''' Internal. The check is skipped in other evaluation modes.
  ''' </summary>
  Private Sub me_ChangingUseCumulativeResponses(sender As ResponseFunction, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseCumulativeResponses
    'Check if trying to turn on cumulative responses though already using single value response.
    If args.NewValue AndAlso UseSingleValueResponse AndAlso EvaluationMode = EvaluationModeEnum.Internal Then
      args.CancelWithReason(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString) & " is set to use single value limits and therefore " &
         "cannot be set to use cumulative also since the single value of a constraint is the final accumulated value when " &
         "evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any " &
         "optimization.  If you want to use cumulative responses, first disable the single value response.  Note that this " &
         "restriction does not hold for non-internally evaluated responses.", LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' This is the mirror check of me_ChangingUseCumulativeResponses.
  ''' </summary>
  Private Sub me_ChangingUseSingleValueResponse(sender As ResponseFunction, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseSingleValueResponse
    'Check if trying to turn on use of single value response though already using cumulative responses.
    If args.NewValue AndAlso UseCumulativeResponses AndAlso EvaluationMode = EvaluationModeEnum.Internal Then
      args.CancelWithReason(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString) & " is set to use cumulative value limits and therefore " &
        "cannot be set to use single value also since the single value of a constraint is the final accumulated value when " &
        "evaluated internally.  The result would be ""double counting"" that final value thus placing an undo emphasis on it in any " &
        "optimization.  If you want to use the single value response, first disable the cumulative value responses.  Note that this " &
        "restriction does not hold for non-internally evaluated responses.", LogCategories.Error)
    End If
  End Sub

#End Region 'Events

#Region "Helper functions"
#End Region 'Helper functions

#End Region 'Methods

#Region "Nested classes"

  ''' <summary>
  ''' Maps a value to each date.
  ''' </summary>
  ''' <remarks></remarks>
  Private Class EffectMap
    Private _guts As Common.Collections.Dictionary(Of Date, Double)
    Private _default As Double

    Public ReadOnly Property Count() As Integer
      Get
        Return _guts.Count
      End Get
    End Property

    ''' <summary>
    ''' Collects values for each date.
    ''' </summary>
    Default Public Property Item(key As Date) As Double
      Get
        Dim RetVal As Double = 0
        If _guts.TryGetValue(key, RetVal) Then Return RetVal
        Return _default
      End Get

      Set(value As Double)
        ' Storing the default removes the key, so the map stays sparse and Count counts only
        ' dates whose value differs from the default. A sum that returns to 0 drops its date.
        If value = _default Then
          _guts.Remove(key)
        Else
          _guts(key) = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Creates a new instance with the given initial capacity of number of date entries.
    ''' </summary>
    ''' <param name="initCap"></param>
    Public Sub New(initCap As Integer, Optional ByVal [default] As Double = 0)
      _guts = New Common.Collections.Dictionary(Of Date, Double)(initCap)
      _default = [default]
    End Sub
  End Class

#Region "Log entry manager (LOGENTMGR) support"
#End Region 'LogEntryManager (LOGENTMGR) support

#End Region 'Nested classes

#Region "Constructors"

  ''' <summary>
  ''' The number of arguments at each AddEntryIf call must match its prototype: one for
  ''' CANT_USE_CUMUL_AND_SING_VAL, two for UNEFFECTED and none for CHNG_EVAL_MODE_REMOVE_SVR.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.CANT_USE_CUMUL_AND_SING_VAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} is set to use both single value and cumulative limits and is set for internal evaluation.  Since the single value of a " &
      "constraint using default computation is the final accumulated value, the result would be ""double counting"" that final value " &
      "thus placing an undo emphasis on it in any optimization.",
      "Unless specialized for a particular constraint or using a custom evaluation type (external or direct), it is an error to include " &
      "both cumulative responses and the single value response.  The reason is that the single value response IS the final accumulated " &
      "value.  It is the same number that would result for cumulative responses in the final time period.  If you use both response types " &
      "in the optimization, then you will be putting double emphasis on that final accumulated value.  This is such a bad idea that it is " &
      "simply not allowed.",
      New String() {"The type and name of the constraint."})
    LOGENTMGR.Prototype(ERRS.UNEFFECTED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} is marked for internal evaluation and is not affected by any suboptions of currently selected options.  Therefore its " &
      "value cannot be altered during optimization and no improvement is possible.",
      "The only means of affecting the value of an internally evaluated constraint is via suboption effects.  There are no such effects " &
      "entered for this constraint.  As a result there is no way for the optimizer to change the resultant values.  No optimization of " &
      "this constraint can take place.  If that is your intention, then you can safely ignore this warning.",
      New String() {"The type and name of the constraint.", "The type and name of the owner of the constraint."})
    LOGENTMGR.Prototype(ERRS.CHNG_EVAL_MODE_REMOVE_SVR) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "Since single value and cumulative responses cannot be used at the same time on an internally evaluated constraint, making this " &
      "change will result in removal of the single value response information.",
      "The single value response is the one removed by default.  If instead you would like the cumulative response removed, then cancel " &
      "this change, remove the cumulative response, and then make the evaluation mode change.",
      New String() {})
    LOGENTMGR.AssertEntityType(GetType(Constraint))
  End Sub

  Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider)
    Me.New(owner, timeProvider, String.Empty)
  End Sub

  ''' <summary>
  ''' By default cumulative responses are on and the single value response is off, which is valid
  ''' under the Internal default.
  ''' </summary>
  Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider,
                    name As String,
                    Optional units As String = "",
                    Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                    Optional usePeriodResps As Boolean = True,
                    Optional useCumulativeResps As Boolean = True,
                    Optional useSingleValResps As Boolean = False,
                    Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
    MyBase.New(owner, timeProvider, name, units, impType, usePeriodResps,
               useCumulativeResps, useSingleValResps, evalMode)
  End Sub

  Protected Sub New(copy As Constraint, forOwner As IEntity, forTmProvider As ITimeframeProvider,
                    Optional copyUID As Boolean = True)
    MyBase.New(copy, forOwner, forTmProvider, copyUID)
  End Sub

  'NOTE:  All descendant classes must implement this abstract class in addition to the one above
  '   COPY CONSTRUCTOR MUST BE FULL IMPLEMENTATION AS A STARTING CONSTRUCTOR FOR ANY COPY ARGUMENT
  '   VALUES OF OBJECT VARIABLES MUST BE TYPED VARIABLE LOCAL TO CONSTRUCTOR NOT COPIED FROM COPY ARGUMENT
  '   DO NOT INDIRECTLY REFERENCE ANY OBJECT VARIABLES VIA SHARED SUB-ROUTINES WITHIN THIS CONSTRUCTOR
  ''' <summary>
  ''' Protected copy constructor for infrastructure and defined type use.  To support a using class copy method,
  ''' this constructor must be monolithic, not call insufficient constructors, and initialize all fields.
  ''' </summary>
  ''' <param name="copy">The Constraint to copy from</param>
  ''' <remarks></remarks>
  Protected Sub New(copy As Constraint, Optional copyUID As Boolean = False)
    ' The copy keeps the source's owner and time provider. copyUID defaults to False here but to
    ' True in the overload above.
    Me.New(copy, copy.Owner, copy.TimeframeProvider, copyUID)
  End Sub
#End Region 'Constructors

End Class 'Constraint
