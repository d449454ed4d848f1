Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections.Generic

Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Partial Public MustInherit Class SOLLENIXInterface
  Inherits SolverInterface
  Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader,
             SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader,
             SOLLENIX.FrontEnd.Managed.MEvaluationFunctor


  '***************************************************************************
  '*
  '* Interface Definition
  '*
  '***************************************************************************

#Region " Property Definitions "

  '***************************************************************************
  '* Property Definitions
  '***************************************************************************

  ''' <summary>
  ''' Tests a value for the history length property for problems.
  ''' </summary>
  ''' <param name="potential">
  ''' The potential value to test.
  ''' </param>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function TestHistoryLength(ByVal potential As Integer,
          Optional ByVal errLog As Log = Nothing) As Log

    ' ValidateLog supplies a Log when errLog is Nothing, so every later AddEntry call and the
    ' returned value have a log to work on.
    Call ValidateLog(errLog)
    ' -1 is the only value below 1 that is accepted, because it means all data is stored. It has
    ' to return here before the general lower-bound test, which would otherwise flag it.
    If (potential = -1) Then Return errLog

    ' Any other value of 0 or less is a problem. For example, 0 and -2 are both logged, while 1
    ' and -1 pass.
    If (potential < 1) Then
      Call errLog.AddEntry(LogCategories.Error,
                           "The history length value must be greater than 0 " _
                           & "or equal to -1 to indicate storing of all data.",
                           Nothing)
    End If

    Return errLog
  End Function


#Region " Control-Flow "

  ''' <summary>
  ''' Gets or sets the flag that indicates whether or not to use
  ''' Enumerative Initialization.
  ''' </summary>
  ''' <value>
  ''' The flag that indicates whether or not to use
  ''' Enumerative Initialization.
  ''' </value>
  <EventAffiliatedValue()>
  Public Property UseEnumerativeInitialization() As Boolean
    Get
      Return _useEnumInit
    End Get
    Set(ByVal value As Boolean)
      ' Skipping an unchanged value means no undo entry is recorded and no change events are
      ' raised for a no-op assignment.
      If (value = _useEnumInit) Then Return
      ' A plain assignment goes through the undo-pack overload with a fresh UndoPack(""). That
      ' way even a direct set is undoable and raises the same events as a set made with a pack.
      UseEnumerativeInitialization(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the flag that indicates whether or not to use
  ''' Enumerative Initialization, recording the change in the given undo pack.
  ''' </summary>
  ''' <param name="undos">
  ''' The undo pack into which the change is recorded.
  ''' </param>
  Public WriteOnly Property UseEnumerativeInitialization(ByVal undos As IUndoPack) As Boolean
    Set(ByVal value As Boolean)
      ' The same equality guard is repeated here because callers can reach this overload
      ' directly with their own pack, bypassing the check in the plain setter.
      If (value = _useEnumInit) Then Return
      ' The field is never assigned directly in this class. The undo manager is given the old
      ' and new values, this property's changing, after-changing, changed and canceled events,
      ' and USE_ENUM_INIT_PROP. Writing _useEnumInit directly would skip both the undo record
      ' and the notifications.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Boolean)(
        Me, "UseEnumerativeInitialization", _useEnumInit, value,
        ChangingUseEnumerativeInitializationEvent,
        AfterChangingUseEnumerativeInitializationEvent,
        ChangedUseEnumerativeInitializationEvent,
        ChangeUseEnumerativeInitializationCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        USE_ENUM_INIT_PROP, "Use enumerative initialization change",
        Common.Entities.UtilFuncs.BuildChangeDescription("UseEnumerativeInitialization", Me, _useEnumInit, value),
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Checks the <see cref="UseEnumerativeInitialization"/> for problems.
  ''' </summary>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function CheckUseEnumerativeInitialization(
          Optional ByVal errLog As Log = Nothing) As Log

    ' This checks the stored field, whereas the Test method can be used to vet a value before it
    ' is assigned.
    Return Me.TestUseEnumerativeInitialization(_useEnumInit, errLog)
  End Function

  ''' <summary>
  ''' Tests a value for the <see cref="UseEnumerativeInitialization"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="potential">
  ''' The potential value to test.
  ''' </param>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function TestUseEnumerativeInitialization(ByVal potential As Boolean,
          Optional ByVal errLog As Log = Nothing) As Log

    ' A Boolean has no invalid values, so this only normalizes the log. It stays Overridable so
    ' subclasses can add rules.
    Call ValidateLog(errLog)
    Return errLog
  End Function

#End Region ' /Control-Flow

#Region " Enumerative Initializer "

  ''' <summary>
  ''' Gets or sets the timeout for enumerative initialization.
  ''' </summary>
  ''' <value>
  ''' The timeout for enumerative initialization.
  ''' </value>
  <EventAffiliatedValue()>
  Public Property EnumerativeTimeout() As TimeSpan
    Get
      Return _enumTimeout
    End Get
    Set(ByVal value As TimeSpan)
      If (value = _enumTimeout) Then Return
      ' A plain assignment is routed through the undo-pack overload with a fresh pack, so it
      ' records an undo entry and raises the change events.
      EnumerativeTimeout(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the timeout for enumerative initialization, recording the
  ''' change in the given undo pack.
  ''' </summary>
  ''' <param name="undos">
  ''' The undo pack into which the change is recorded.
  ''' </param>
  Public WriteOnly Property EnumerativeTimeout(ByVal undos As IUndoPack) As TimeSpan
    Set(ByVal value As TimeSpan)
      If (value = _enumTimeout) Then Return
      ' The change is delegated to the undo manager together with the timeout events and
      ' ENUM_TIMEOUT_PROP, so the undo record and the notifications stay together.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, TimeSpan)(
        Me, "EnumerativeTimeout", _enumTimeout, value,
        ChangingEnumerativeTimeoutEvent,
        AfterChangingEnumerativeTimeoutEvent,
        ChangedEnumerativeTimeoutEvent,
        ChangeEnumerativeTimeoutCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        ENUM_TIMEOUT_PROP, "Enumerative initialization timeout change",
        Common.Entities.UtilFuncs.BuildChangeDescription("EnumerativeTimeout", Me, _enumTimeout, value),
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Checks the <see cref="EnumerativeTimeout"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function CheckEnumerativeTimeout(
         Optional ByVal errLog As Log = Nothing) As Log
    Return Me.TestEnumerativeTimeout(_enumTimeout, errLog)
  End Function

  ''' <summary>
  ''' Tests a value for the <see cref="EnumerativeTimeout"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="potential">
  ''' The potential value to test.
  ''' </param>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function TestEnumerativeTimeout(ByVal potential As TimeSpan,
          Optional ByVal errLog As Log = Nothing) As Log

    Call ValidateLog(errLog)
    ' The timeout is validated only while enumerative initialization is enabled, and the current
    ' property is read, not a candidate value. If both settings are being changed, recheck the
    ' timeout after the flag has been switched on.
    If (Not Me.UseEnumerativeInitialization) Then Return errLog

    ' A negative timeout is a hard problem. Exactly zero is only a recommendation, because per
    ' the message it still allows a single enumerative iteration.
    If (potential.TotalMilliseconds < 0) Then

      Call errLog.AddEntry(LogCategories.Error,
                           "The timeout value for enumerative initialization " _
                           & "of a SOLLENIX solver must be greater than or equal " _
                           & "to 0 and should be strictly greater than.",
                           Nothing)

    ElseIf (potential.TotalMilliseconds = 0.0) Then

      ' Zero falls under Recommendation rather than Problem, so a zero timeout does not block a
      ' run on its own.
      Call errLog.AddEntry(LogCategories.Recommendation,
                           "The timeout value for enumerative initialization " _
                           & "of a SOLLENIX solver should be greater than 0.  A " _
                           & "value of 0 will result in a single enumerative " _
                           & "iteration being performed.",
                           Nothing)
    End If

    Return errLog
  End Function

#End Region ' /Enumerative Initializer

#Region " Local Search "

  ''' <summary>
  ''' Gets or sets the probability of performing a local search.
  ''' </summary>
  ''' <value>
  ''' The probability of performing a local search.
  ''' </value>
  <EventAffiliatedValue()>
  Public Property LocalSearchProbability() As Double
    Get
      Return _locSrchProb
    End Get
    Set(ByVal value As Double)
      If (value = _locSrchProb) Then Return
      ' A plain assignment goes through the undo-pack overload with a fresh pack, so this change
      ' is undoable too.
      LocalSearchProbability(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the probability of performing a local search, recording the
  ''' change in the given undo pack.
  ''' </summary>
  ''' <param name="undos">
  ''' The undo pack into which the change is recorded.
  ''' </param>
  Public WriteOnly Property LocalSearchProbability(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      If (value = _locSrchProb) Then Return
      ' The change is delegated to the undo manager together with the local search probability
      ' events and LOC_SRCH_PROB_PROP.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Double)(
        Me, "LocalSearchProbability", _locSrchProb, value,
        ChangingLocalSearchProbabilityEvent,
        AfterChangingLocalSearchProbabilityEvent,
        ChangedLocalSearchProbabilityEvent,
        ChangeLocalSearchProbabilityCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        LOC_SRCH_PROB_PROP, "Local search probability change",
        Common.Entities.UtilFuncs.BuildChangeDescription("LocalSearchProbability", Me, _locSrchProb, value),
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Checks the <see cref="LocalSearchProbability"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function CheckLocalSearchProbability(
         Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestLocalSearchProbability(_locSrchProb, errLog)
  End Function

  ''' <summary>
  ''' Tests a value for the <see cref="LocalSearchProbability"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="potential">
  ''' The potential value to test.
  ''' </param>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function TestLocalSearchProbability(ByVal potential As Double,
          Optional ByVal errLog As Log = Nothing) As Log

    Call ValidateLog(errLog)

    ' The valid range is 0 to 1 inclusive. Both ends are allowed, for example 0 never searches
    ' and 1 always searches.
    If (potential < 0) Then
      Call errLog.AddEntry(LogCategories.Error,
                           "The probability of performing local search of " _
                           & "a SOLLENIX solver must be greater than or equal to 0.",
                           Nothing)
    ElseIf (potential > 1) Then
      Call errLog.AddEntry(LogCategories.Error,
                           "The probability of performing local search of " _
                           & "a SOLLENIX solver must be less than or equal to 1.",
                           Nothing)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Gets or sets the iteration at which to begin performing local searchs.
  ''' </summary>
  ''' <value>
  ''' The iteration at which local searches should begin.
  ''' </value>
  <EventAffiliatedValue()>
  Public Property LocalSearchStartIteration() As Integer
    Get
      Return _locSrchStartIt
    End Get
    Set(ByVal value As Integer)
      If (value = _locSrchStartIt) Then Return
      ' A plain assignment goes through the undo-pack overload with a fresh pack, so this change
      ' is undoable too.
      LocalSearchStartIteration(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the iteration at which to begin performing local searchs,
  ''' recording the change in the given undo pack.
  ''' </summary>
  ''' <param name="undos">
  ''' The undo pack into which the change is recorded.
  ''' </param>
  Public WriteOnly Property LocalSearchStartIteration(ByVal undos As IUndoPack) As Integer
    Set(ByVal value As Integer)
      If (value = _locSrchStartIt) Then Return
      ' The change is delegated to the undo manager together with the start-iteration events and
      ' LOC_SRCH_IT_PROP.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Integer)(
        Me, "LocalSearchStartIteration", _locSrchStartIt, value,
        ChangingLocalSearchStartIterationEvent,
        AfterChangingLocalSearchStartIterationEvent,
        ChangedLocalSearchStartIterationEvent,
        ChangeLocalSearchStartIterationCanceledEvent,
        Sub(s As String) MyBase.RaisePropertyChanged(s),
        LOC_SRCH_IT_PROP, "Local search start iteration change",
        Common.Entities.UtilFuncs.BuildChangeDescription("LocalSearchStartIteration", Me, _locSrchStartIt, value),
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Checks the <see cref="LocalSearchStartIteration"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function CheckLocalSearchStartIteration(
         Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestLocalSearchStartIteration(_locSrchStartIt, errLog)
  End Function

  ''' <summary>
  ''' Tests a value for the <see cref="LocalSearchStartIteration"/>
  ''' property for problems.
  ''' </summary>
  ''' <param name="potential">
  ''' The potential value to test.
  ''' </param>
  ''' <param name="errLog">
  ''' Any logged problems are appended to this <see cref="Log"/>.  If
  ''' this is <c>Nothing</c>, then one is created automatically.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are appended.  This will be
  ''' the same instance as <paramref name="errLog"/> if it is not <c>Nothing</c>.
  ''' </returns>
  Public Overridable Function TestLocalSearchStartIteration(ByVal potential As Integer,
          Optional ByVal errLog As Log = Nothing) As Log

    Call ValidateLog(errLog)
    ' Zero is accepted, meaning local search may start from the first iteration. Only negative
    ' values are flagged.
    If (potential < 0) Then
      Call errLog.AddEntry(LogCategories.Error,
                           "The starting iteration for performing local " _
                           & "search of a SOLLENIX solver must be greater than " _
                           & "or equal to 0.",
                           Nothing)
    End If

    Return errLog
  End Function

#End Region ' /Local Search

#End Region ' /Property Definitions

  '***************************************************************************
  '*
  '* Implementation
  '*
  '***************************************************************************

#Region " Solver Members "

  ''' <summary>
  ''' Provides a value indicating that the SOLLENIX end user may wish to add
  ''' points to a population during the run.
  ''' </summary>
  ''' <returns>
  ''' True.
  ''' </returns>
  Public Overridable Function MayInjectDesigns() As Boolean Implements SOLLENIX.FrontEnd.Managed.MEvaluationFunctor.MayInjectDesigns
    ' This always returns True in this class. Subclasses override it to refuse injection.
    Return True
  End Function

  ''' <summary>
  ''' Provides a proper condition when considering Batch vs. Sequential
  ''' solving for SOLLENIX.
  ''' </summary>
  ''' <returns>
  ''' True if the evaluator used by this wrapper can do batch evaluations,
  ''' False otherwise.
  ''' </returns>
  Public Overridable Function IsBatchEvaluator() As Boolean Implements SOLLENIX.FrontEnd.Managed.MEvaluationFunctor.IsBatchEvaluator
    ' With no evaluator there is nothing that could batch, so solving is treated as sequential.
    If (Me.Evaluator Is Nothing) Then Return False
    Return Me.Evaluator.IsBatchEvaluator
  End Function

#End Region ' /Solver Members

#Region " SOLLENIX Member Overrides "

  '*************************************************************************
  '* The default behavior of this wrapper is to not implement evaluation
  '* as we use the standard interface for evaluation which is done directly
  '* by SOLLENIX.  To that end the SOLLENIX evaluation method simply returns False.
  '
  '*************************************************************************

  ''' <summary>
  ''' Provides the evaluation method for a wrapper that relies on SOLLENIX
  ''' evaluation of designs.
  ''' </summary>
  ''' <param name="designs">
  ''' The designs to evaluate.
  ''' </param>
  ''' <param name="injections">
  ''' The designs to evaluate in addition to the <paramref name="designs"/>.
  ''' </param>
  ''' <returns>
  ''' False.
  ''' </returns>
  Public Overridable Function SOLLENIXEvaluate(ByVal designs As SOLLENIX.FrontEnd.Managed.DesignVector,
                                           ByVal injections As List(Of SOLLENIX.FrontEnd.Managed.MDesign)) _
                                           As Boolean

    ' False signals that this wrapper does not evaluate designs itself. Subclasses that evaluate
    ' through the functor must override this method.
    Return False
  End Function

  ''' <summary>
  ''' Implements the SOLLENIX evaluation functor by calling out to
  ''' <see cref="SOLLENIXEvaluate"/>.
  ''' </summary>
  ''' <param name="designs">
  ''' The designs to evaluate.
  ''' </param>
  ''' <param name="injections">
  ''' The designs to evaluate in addition to the <paramref name="designs"/>.
  ''' </param>
  ''' <returns>
  ''' The return of <see cref="SOLLENIXEvaluate"/>.
  ''' </returns>
  Private Function Evaluate(ByVal designs As SOLLENIX.FrontEnd.Managed.DesignVector,
                            ByVal injections As List(Of SOLLENIX.FrontEnd.Managed.MDesign)) _
                            As Boolean Implements SOLLENIX.FrontEnd.Managed.MEvaluationFunctor.Evaluate

    ' The functor implementation is Private and only forwards, so behavior changes belong in the
    ' Overridable SOLLENIXEvaluate.
    Return Me.SOLLENIXEvaluate(designs, injections)
  End Function

  ''' <summary>
  ''' Utilizes the operator <c>==</c> for
  ''' <see cref="SOLLENIXInterface"/>s to compare <c>Me</c>
  ''' with the passed value.
  ''' </summary>
  ''' <param name="obj">
  ''' The instance to compare for equivalence.
  ''' </param>
  ''' <returns>
  ''' True if <c>Me</c> and <paramref name="obj"/> are equivalent,
  ''' False otherwise.
  ''' </returns>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean

    ' The same reference is equal without comparing any members.
    If (obj Is Me) Then Return True
    Dim tObj As SOLLENIXInterface = TryCast(obj, SOLLENIXInterface)
    ' Nothing, and objects that are not a SOLLENIXInterface, compare unequal. Everything else is
    ' decided by the = operator.
    Return (tObj IsNot Nothing) AndAlso (Me = tObj)
  End Function

  ''' <summary>
  ''' Checks for equivalence of all member data.  This is done in a method
  ''' so that it can be performed by subclasses.
  ''' </summary>
  ''' <param name="o1">
  ''' The first instance to check.
  ''' </param>
  ''' <param name="o2">
  ''' The second instance to check.
  ''' </param>
  ''' <returns>
  ''' True if <paramref name="o1"/> and <paramref name="o2"/> are
  ''' equivalent, False otherwise.
  ''' </returns>
  Public Shared Operator =(ByVal o1 As SOLLENIXInterface, ByVal o2 As SOLLENIXInterface) As Boolean

    ' This also covers both arguments being the same instance.
    If (o1 Is o2) Then Return True
    ' The base-class members are compared first, so an unequal base short-circuits before any
    ' SOLLENIX field is read.
    If (Not (CType(o1, SolverInterface) = CType(o2, SolverInterface))) Then Return False

    ' Doubles and TimeSpans are compared exactly here. Any new member field must be added to
    ' this chain, or instances that differ only in that field will compare equal.
    Return (o1._algName = o2._algName) _
           AndAlso (o1._initFile = o2._initFile) _
           AndAlso (o1._initializerName = o2._initializerName) _
           AndAlso (o1._convergerName = o2._convergerName) _
           AndAlso (o1._maxEvals = o2._maxEvals) _
           AndAlso (o1._maxGens = o2._maxGens) _
           AndAlso (o1._maxTime = o2._maxTime) _
           AndAlso (o1._numTrackedGens = o2._numTrackedGens) _
           AndAlso (o1._trackedPctChnge = o2._trackedPctChnge) _
           AndAlso (o1._crosserName = o2._crosserName) _
           AndAlso (o1._crossoverRate = o2._crossoverRate) _
           AndAlso (o1._numCrossPts = o2._numCrossPts) _
           AndAlso (o1._mutatorName = o2._mutatorName) _
           AndAlso (o1._mutationRate = o2._mutationRate) _
           AndAlso (o1._evalConcurrency = o2._evalConcurrency) _
           AndAlso (o1._popSize = o2._popSize) _
           AndAlso (o1._logLevel = o2._logLevel) _
           AndAlso (o1._logFile = o2._logFile) _
           AndAlso (o1._logBehav = o2._logBehav) _
           AndAlso (o1._printEachPop = o2._printEachPop) _
           AndAlso (o1._storeDiscards = o2._storeDiscards) _
           AndAlso (o1._maxStoredDiscards = o2._maxStoredDiscards) _
           AndAlso (o1._randSeed = o2._randSeed) _
           AndAlso (o1._histLen = o2._histLen) _
           AndAlso (o1._useEnumInit = o2._useEnumInit) _
           AndAlso (o1._enumTimeout = o2._enumTimeout) _
           AndAlso (o1._locSrchProb = o2._locSrchProb) _
           AndAlso (o1._locSrchStartIt = o2._locSrchStartIt)

  End Operator

  ''' <summary>
  ''' Performs a logical negation on the <see cref="SOLLENIXInterface"/>
  ''' equivalence operator.
  ''' </summary>
  ''' <param name="o1">
  ''' The first instance to check.
  ''' </param>
  ''' <param name="o2">
  ''' The second instance to check.
  ''' </param>
  ''' <returns>
  ''' The negation of the return of the equivalence operator.
  ''' </returns>
  Public Shared Operator <>(ByVal o1 As SOLLENIXInterface, ByVal o2 As SOLLENIXInterface) As Boolean
    ' Defined in terms of =, so the two operators cannot disagree.
    Return Not (o1 = o2)
  End Operator

  ''' <summary>
  ''' Overrides the <see cref="SolverInterface.Serialize"/> method to
  ''' serialize the relevent member data.
  ''' </summary>
  ''' <param name="typeTag">
  ''' An optional class discriminator which can be <c>Nothing</c> to
  ''' indicate that this version of Serialize is being invoked from the most-
  ''' derived class.  This is passed explicitly to foster subclassing.  The
  ''' base implementation just passes this value into serialized variables that
  ''' can be used to discriminate them from variables serialized from other
  ''' classes in the event of multiple inheritance.
  ''' </param>
  ''' <param name="into">
  ''' The <see cref="IOutputArchiveNode"/> instance into which to serialize
  ''' the member data (if any).
  ''' </param>
  ''' <param name="forAppVersion">
  ''' The <see cref="Version"/> of the application for which this
  ''' serialization is being performed.
  ''' </param>
  ''' <param name="errLog">
  ''' The <see cref="Log"/> to which to write any problems that arise during
  ''' serialization.  If this is <c>Nothing</c>, then one should be created.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are written.  If
  ''' <paramref name="errLog"/> is not <c>Nothing</c>, then it is returned.
  ''' </returns>
  Public Overrides Function Serialize(ByVal typeTag As Object,
                                      ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As Version,
                                      Optional ByVal errLog As Log = Nothing) _
                                      As Log

    ' The base members are written first, and Deserialize likewise reads the base members first.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' These key names are the contract with Deserialize, which reads them back by the same
    ' strings. Renaming a key here means archives written earlier no longer supply that value.
    into.AddString("AlgName", _algName)
    into.AddString("Converger", _convergerName)
    into.AddString("Initializer", _initializerName)
    into.AddString("InitializationFile", _initFile)
    into.AddUInt32("MaxEvals", _maxEvals)
    into.AddUInt32("MaxGens", _maxGens)
    into.AddDouble("MaxTime", _maxTime)
    into.AddUInt32("TrackedGens", _numTrackedGens)
    into.AddDouble("TrackedPctChng", _trackedPctChnge)
    into.AddString("Crosser", _crosserName)
    into.AddDouble("CrossRate", _crossoverRate)
    into.AddUInt32("NCrossPts", _numCrossPts)
    into.AddString("Mutator", _mutatorName)
    into.AddDouble("MutRate", _mutationRate)
    into.AddUInt32("EvalConcurr", _evalConcurrency)
    into.AddUInt32("PopSize", _popSize)
    into.AddString("LogLevel", _logLevel)
    into.AddString("LogBehavior", _logBehav)
    into.AddBoolean("PrintEachPop", _printEachPop)
    into.AddBoolean("StoreDiscards", _storeDiscards)
    into.AddUInt32("MaxStoredDiscards", _maxStoredDiscards)
    into.AddUInt32("RandomSeed", _randSeed)
    into.AddInt32("HistoryLength", _histLen)
    into.AddBoolean("EnumerativeInitialization", _useEnumInit)
    into.AddTimeSpan("EnumerativeTimeout", _enumTimeout)
    into.AddInt32("LocalSearchStartIteration", _locSrchStartIt)
    into.AddDouble("LocalSearchProbability", _locSrchProb)

    Return errLog
  End Function

  ''' <summary>
  ''' Overrides the <see cref="SolverInterface.Deserialize"/> method
  ''' to deserialize the relevent member data.
  ''' </summary>
  ''' <param name="typeTag">
  ''' An optional class discriminator which can be <c>Nothing</c> to
  ''' indicate that this version of Deserialize is being invoked from the most-
  ''' derived class.  This is passed explicitly to foster subclassing.  The
  ''' base implementation just passes this value into serialized variables that
  ''' can be used to discriminate them from variables serialized from other
  ''' classes in the event of multiple inheritance.
  ''' </param>
  ''' <param name="from">
  ''' The <see cref="IInputArchiveNode"/> instance from which to deserialize
  ''' the member data (if any).
  ''' </param>
  ''' <param name="forAppVersion">
  ''' The <see cref="Version"/> of the application for which this
  ''' serialization is being performed.
  ''' </param>
  ''' <param name="errLog">
  ''' The <see cref="Log"/> to which to write any problems that arise during
  ''' deserialization.  If this is <c>Nothing</c>, then one should be created.
  ''' </param>
  ''' <returns>
  ''' The <see cref="Log"/> to which problems are written.  If
  ''' <paramref name="errLog"/> is not <c>Nothing</c>, then it is returned.
  ''' </returns>
  Public Overrides Function Deserialize(ByVal typeTag As Object,
                                        ByVal from As IInputArchiveNode,
                                        ByVal forAppVersion As Version,
                                        Optional ByVal errLog As Log = Nothing) _
                                        As Log

    ' The errLog returned by the base call is reused, so problems from both levels end up in one
    ' log.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Reads that pass only a key and StringID supply no fallback value. Reads that pass a
    ' default, an errLog and a display text fall back to that default when the key is absent.
    _algName = ExtractString(from, "AlgName", Me.StringID)
    ' An archive without an initializer loads as "Random", so no initialization file is needed.
    _initializerName = ExtractString(from, "Initializer", "Random", errLog, Me.StringID, "")
    _initFile = ExtractString(from, "InitializationFile", String.Empty, errLog, Me.StringID, "")
    _convergerName = ExtractString(from, "Converger", Me.StringID)
    _maxEvals = ExtractUInt32(from, "MaxEvals", Me.StringID)
    _maxGens = ExtractUInt32(from, "MaxGens", Me.StringID)
    ' If MaxTime is absent it becomes Double.MaxValue, so time alone never ends the run.
    _maxTime = ExtractDouble(from, "MaxTime", Double.MaxValue, errLog, Me.StringID, "")
    _numTrackedGens = ExtractUInt32(from, "TrackedGens", Me.StringID)
    _trackedPctChnge = ExtractDouble(from, "TrackedPctChng", Me.StringID)
    _crosserName = ExtractString(from, "Crosser", Me.StringID)
    _crossoverRate = ExtractDouble(from, "CrossRate", Me.StringID)
    _numCrossPts = ExtractUInt32(from, "NCrossPts", Me.StringID)
    _mutatorName = ExtractString(from, "Mutator", Me.StringID)
    _mutationRate = ExtractDouble(from, "MutRate", Me.StringID)
    _evalConcurrency = ExtractUInt32(from, "EvalConcurr", Me.StringID)
    _popSize = ExtractUInt32(from, "PopSize", Me.StringID)
    _logLevel = ExtractString(from, "LogLevel", Me.StringID)
    _logBehav = ExtractString(from, "LogBehavior", Me.StringID)
    _randSeed = ExtractUInt32(from, "RandomSeed", Me.StringID)
    _printEachPop = ExtractBoolean(from, "PrintEachPop", False, errLog, Me.StringID, "")
    ' Discards are stored by default, with no cap given by the default of UInt32.MaxValue on the
    ' next line.
    _storeDiscards = ExtractBoolean(from, "StoreDiscards", True, errLog, Me.StringID, "")
    _maxStoredDiscards = ExtractUInt32(from, "MaxStoredDiscards", UInt32.MaxValue, errLog, Me.StringID, "")
    ' -1 matches the sentinel that TestHistoryLength accepts for storing all data.
    _histLen = ExtractInt32(from, "HistoryLength", -1, errLog, Me.StringID, "")

    _useEnumInit = ExtractBoolean(from, "EnumerativeInitialization", False, errLog, Me.StringID, "")
    ' The default is 0 hours, 5 minutes, 0 seconds, that is 300 seconds. It is strictly
    ' positive, so the default passes TestEnumerativeTimeout with no recommendation.
    _enumTimeout = ExtractTimeSpan(from, "EnumerativeTimeout", New TimeSpan(0, 5, 0), errLog, Me.StringID, "")
    ' The default 0.15 is shown as "15%" and lies inside the 0 to 1 range that
    ' TestLocalSearchProbability requires.
    _locSrchProb = ExtractDouble(from, "LocalSearchProbability", 0.15, errLog, Me.StringID, "15%")
    ' By default, local search begins at iteration 50.
    _locSrchStartIt = ExtractInt32(from, "LocalSearchStartIteration", 50, errLog, Me.StringID, "")

    Return errLog
  End Function

#End Region ' /SOLLENIX Member Overrides

#Region " Data "

  ''' <summary>
  ''' Gets the <see cref="Log"/> into which logging of the run is performed.
  ''' </summary>
  ''' <value>
  ''' The <see cref="Log"/> into which logging of the run is performed.
  ''' </value>
  Protected ReadOnly Property RunLog() As Log
    Get
      Return _runLog
    End Get
  End Property

  ''' <summary>
  ''' Gets the <see cref="SOLLENIX.FrontEnd.Managed.MGeneticAlgorithm"/> used to solve the problem.
  ''' </summary>
  ''' <value>
  ''' The SOLLENIX <see cref="SOLLENIX.FrontEnd.Managed.MGeneticAlgorithm"/>.
  ''' </value>
  Protected ReadOnly Property Algorithm() As SOLLENIX.FrontEnd.Managed.MGeneticAlgorithm
    Get
      Return _genAlg
    End Get
  End Property

  ''' <summary>
  ''' Gets the <see cref="SOLLENIX.FrontEnd.Managed.MDriver"/> used to solve the problem.
  ''' </summary>
  ''' <value>
  ''' The SOLLENIX <see cref="SOLLENIX.FrontEnd.Managed.MDriver"/>.
  ''' </value>
  Protected ReadOnly Property Driver() As SOLLENIX.FrontEnd.Managed.MDriver
    Get
      Return _driver
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the final solutions.
  ''' </summary>
  ''' <value>
  ''' The final solutions.
  ''' </value>
  Protected Overridable Property FinalSolutions() As SOLLENIX.FrontEnd.Managed.SolutionVector
    Get
      Return _finalSolutions
    End Get
    Set(ByVal value As SOLLENIX.FrontEnd.Managed.SolutionVector)
      _finalSolutions = value
    End Set
  End Property

#End Region ' /Data

#Region " SOLLENIX Configuration "

  ''' <summary>
  ''' This method is implemented to control the loading of configuration
  ''' data into the SOLLENIX <c>MAlgorithmConfig</c> instance via the interface
  ''' defined on this class (via the implementation of
  ''' <see cref="SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader"/>).
  ''' This method sets the algorithm, logging, operator names and the
  ''' parameters of the run from the member data of this solver.
  ''' </summary>
  ''' <param name="config">
  ''' The SOLLENIX <c>MAlgorithmConfig</c> instance whose configuration is to be
  ''' set.
  ''' </param>
  ''' <param name="pdb">
  ''' The <c>MParameterDatabase</c> for the configuration.
  ''' </param>
  ''' <returns>
  ''' True to indicate success, false to indicate failure.  In the event of failure
  ''' the SOLLENIX configuration system will fail to configure and a SOLLENIX error will
  ''' be generated.
  ''' </returns>
  Protected Overridable Function LoadAlgorithmConfiguration(ByVal config As SOLLENIX.FrontEnd.Managed.MAlgorithmConfig,
                                                            ByVal pdb As SOLLENIX.FrontEnd.Managed.MParameterDatabase) _
                                                            As Boolean

    ' Algorithm name.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Call config.SetAlgorithmName(_algName)

    'logging
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Call config.SetLoggingFilename(String.Empty)

    ' _logLevel holds the display name, and LOG_LEVEL_MAPPINGS turns it into the level the
    ' engine understands. The same mapped value is used on the next line.
    Call config.SetDefaultLoggingLevel(LOG_LEVEL_MAPPINGS(_logLevel))
    ' This is a Shared call on MDriver, so it resets the engine's global logging level rather
    ' than anything held by this config.
    SOLLENIX.FrontEnd.Managed.MDriver.ResetGlobalLoggingLevel(LOG_LEVEL_MAPPINGS(_logLevel))

    ' algorithm
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Call config.SetConvergerName(
      CONV_METH_MAPPINGS(_convergerName))
    ' Each operator is stored by display name and translated through its own mapping table
    ' before it is handed to the engine.
    Call config.SetCrosserName(CROSS_METH_MAPPINGS(_crosserName))
    Call config.SetInitializerName(INIT_METH_MAPPINGS(_initializerName))

    ' Only this exact initializer name (case and spacing included) causes the initialization
    ' file to be passed. For every other initializer the flat-file parameters are not added.
    If (_initializerName = "Warm Start + Random") Then

      ' Environment variables in the saved path are expanded at configuration time, so the
      ' stored value can stay portable.
      Dim name As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(_initFile)

      pdb.AddStringParam("method.flat_file", name)
      pdb.AddStringParam("method.sollenix.initializer_delimiter", "")
      pdb.AddStringVectorParam("method.flat_files",
                                              New SOLLENIX.FrontEnd.Managed.StringVector())
    End If

    ' The main loop is fixed to "duplicate_free" whatever the member settings are. No property
    ' selects it.
    Call config.SetMainLoopName("duplicate_free")

    Call config.SetMutatorName(MUT_METH_MAPPINGS(_mutatorName))

    ' The "Replace Local" mutator is the only one that receives the design space summary, via
    ' method.design_space_map.
    If (_mutatorName = "Replace Local") Then
      Dim dsI As String = GetDesignSpace.Summarize
      pdb.AddStringParam("method.design_space_map", dsI)
    End If

    pdb.AddBooleanParam("method.print_each_pop", _printEachPop)
    ' Final data is always printed, and discards never are; _printEachPop is the only
    ' user-controlled print switch.
    pdb.AddBooleanParam("method.print_final_data", True)
    pdb.AddStringParam("method.sollenix.final_data_filename", "finaldata#.dat")
    pdb.AddBooleanParam("method.print_discards", False)
    pdb.AddStringParam("method.sollenix.data_directory", DataDirectory)

    ' The CULng conversions widen the UInteger fields, so they cannot overflow.
    pdb.AddSizeTypeParam("method.sollenix.eval_concurrency", CULng(_evalConcurrency))

    pdb.AddSizeTypeParam("method.population_size", CULng(_popSize))
    ' The minimum number of selections is half the population, rounded by CUInt and never below
    ' 2. CUInt rounds to even, so 100 gives 50, 51 gives 26 (25.5 rounds up to 26), 5 gives 2
    ' (2.5 rounds down to 2), and any population under 4 gives 2.
    pdb.AddSizeTypeParam(
      "method.sollenix.minimum_selections", CULng(Math.Max(CUInt(0.5 * _popSize), 2UI)))
    ' Every crossover always uses two parents and produces two offspring. These are constants,
    ' not member settings.
    pdb.AddSizeTypeParam("method.sollenix.num_offspring", 2UL)
    pdb.AddSizeTypeParam("method.sollenix.num_parents", 2UL)
    pdb.AddDoubleParam("method.mutation_rate", _mutationRate)
    pdb.AddSizeTypeParam("method.max_iterations", CULng(_maxGens))
    pdb.AddSizeTypeParam("method.max_function_evaluations", CULng(_maxEvals))
    pdb.AddDoubleParam("method.max_time", _maxTime)
    pdb.AddDoubleParam("method.sollenix.percent_change", _trackedPctChnge)
    pdb.AddSizeTypeParam("method.sollenix.num_generations", CULng(_numTrackedGens))
    pdb.AddDoubleParam("method.crossover_rate", _crossoverRate)
    pdb.AddSizeTypeParam("method.sollenix.num_cross_points", CULng(_numCrossPts))

    ' This method never returns False. A failure here, such as a name missing from a mapping
    ' table, appears as an exception instead.
    Return True
  End Function

  ''' <summary>
  ''' This method implements the
  ''' <see cref="SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader.LoadConfiguration"/>
  ''' method from the
  ''' <see cref="SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader"/> interface.  This method
  ''' merely calls out to the
  ''' <see cref="LoadAlgorithmConfiguration"/> method and returns its value.
  ''' </summary>
  ''' <param name="config">
  ''' The <c>MAlgorithmConfig</c> instance whose configuration is to be
  ''' set.
  ''' </param>
  ''' <param name="pdb">
  ''' The <c>MParameterDatabase</c> for the configuration.
  ''' </param>
  ''' <returns>
  ''' True to indicate success, false to indicate failure.  In the event of failure
  ''' the SOLLENIX configuration system will fail to configure and a SOLLENIX error will
  ''' be generated.
  ''' </returns>
  Private Function LoadConfiguration(ByVal config As SOLLENIX.FrontEnd.Managed.MAlgorithmConfig,
                                     ByVal pdb As SOLLENIX.FrontEnd.Managed.MParameterDatabase) _
                                     As Boolean Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader.LoadConfiguration

    ' LoadConfiguration is Private and only forwards, so subclasses customize configuration by
    ' overriding LoadAlgorithmConfiguration.
    Return Me.LoadAlgorithmConfiguration(config, pdb)
  End Function

  ''' <summary>
  ''' Called to load the variables into a
  ''' <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> by way of a basic
  ''' <see cref="DesignSpace"/>.
  ''' </summary>
  ''' <param name="config">
  ''' The <c>MProblemConfig</c> instance whose configuration is to be set.
  ''' </param>
  ''' <param name="dsMap">
  ''' The <see cref="DesignSpace"/> instance that contains the variables to load.
  ''' </param>
  ''' <returns>
  ''' An <c>Integer</c> indicating the number of variables added.
  ''' </returns>
  Protected Function LoadVariables(ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig,
                                   ByVal dsMap As DesignSpace) As Integer

    Dim retVal As Integer = 0

    ' Maps are loaded in the order given by OrderOfLoading, and the returned count is the sum
    ' across all maps.
    For Each dv As Common.Identified.IUniquelyIdentified In dsMap.OrderOfLoading
      retVal += LoadVariables(config, dsMap(dv))
    Next

    Return retVal
  End Function

  ''' <summary>
  ''' Called to load the variables into a
  ''' <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> by way of a
  ''' <see cref="DesignSpaceMap"/>.
  ''' </summary>
  ''' <param name="config">
  ''' The <c>MProblemConfig</c> instance whose configuration is to be set.
  ''' </param>
  ''' <param name="dsMap">
  ''' The <see cref="DesignSpaceMap"/> instance that contains the variables to load.
  ''' </param>
  ''' <returns>
  ''' An <c>Integer</c> indicating the number of variables added.
  ''' </returns>
  Protected Function LoadVariables(ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig,
                                   ByVal dsMap As DesignSpaceMap) As Integer
    '
    ' This method iterates the variables in the design space map and adds
    ' each in turn to the config as a continuum integer variable, returning
    ' the number of variables added.
    '

    Dim retVal As Integer = 0

    'add the single variables first
    Dim sDsMap As SingleOptionDesignSpaceMap = dsMap.SingleChoiceOptionDesignSpaceMap
    ' Each single-choice option becomes one integer variable whose value is an index into that
    ' option's choices.
    For so As Integer = 0 To sDsMap.NumVariables - 1
      Dim numChoices As Integer = sDsMap.TotalOptionChoiceIndices(so)
      Dim tOpt As TechnologyOption = sDsMap.GetOption(so)

      ' With no choices the variable's range would be 0 to -1, so formulation stops with an
      ' error that names the option and its owner.
      If (numChoices = 0) Then
        Throw New Common.Exceptions.ApplicationError(Common.Util.UtilFuncs.FirstCharUpper(
                                                tOpt.GetTypeAndIDString) _
                                              & " for " & tOpt.Owner.GetTypeAndIDString _
                                               & " was found to have no possible technology " _
                                               & "choices when formulating the optimization problem.")
      End If

      ' The bounds are inclusive choice indices. For example, 3 choices give the range 0 to 2.
      ' The variable is named by the option's StringID.
      config.AddContinuumIntegerVariable(tOpt.StringID, 0, numChoices - 1)
      retVal += 1
    Next

    'now add the multi variables
    Dim mDsMap As MultiOptionDesignSpaceMap = dsMap.MultiChoiceOptionDesignSpaceMap
    ' Each multi-choice entry is an (option, date) pair, and each pair becomes its own variable.
    For varInd As Integer = 0 To mDsMap.NumVariables - 1
      Dim optAndDate As Pair(Of Integer, DateTime) = mDsMap.GetOptionAndDate(varInd)
      ' The number of choices is taken for this option at this date, so the same option can have
      ' different ranges at different dates.
      Dim numChoices As Integer = mDsMap.TotalOptionChoiceIndices(optAndDate.First, optAndDate.Second)
      Dim tOpt As TechnologyOption = mDsMap.GetOption(optAndDate.First)
      If (numChoices = 0) Then
        Throw New Common.Exceptions.ApplicationError(Common.Util.UtilFuncs.FirstCharUpper(
                                                tOpt.GetTypeAndIDString) _
                                              & " for " & tOpt.Owner.GetTypeAndIDString _
                                              & " was found to have no possible technology " _
                                              & "choices at date " & optAndDate.Second.ToShortDateString() _
                                               & " when formulating the optimization problem.")
      End If

      ' The name adds " @ " and the short date to the StringID. ToShortDateString follows the
      ' current culture, so these names depend on the machine's date format.
      config.AddContinuumIntegerVariable(
        tOpt.StringID & " @ " & optAndDate.Second.ToShortDateString(), 0, numChoices - 1)
      retVal += 1
    Next

    Return retVal
  End Function

#End Region ' /SOLLENIX Configuration

#Region " Constraint Loading "

  ''' <summary>
  ''' Adds any needed constraints for the given <see cref="Model"/>.
  ''' </summary>
  ''' <param name="ofModel">
  ''' The <see cref="Model"/> for which to add constraints.
  ''' </param>
  ''' <param name="config">
  ''' The <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> to which to add the constraints.
  ''' </param>
  ''' <returns>
  ''' The number of constraints added.
  ''' </returns>
  Protected Shared Function LoadHardConstraints(ByVal ofModel As Model,
                                                ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig) _
                                                As Integer

    Dim retVal As Integer = 0

    ' Dependencies are loaded first, then plain constraints. The count is the sum of whatever
    ' each overload reports.
    For Each nsd As NecessitationModelSuboptionDependency In ofModel.NecessitationSuboptionDependencies
      retVal += LoadHardConstraints(nsd, config)
    Next
    For Each ovd As ObviationModelSuboptionDependency In ofModel.ObviationSuboptionDependencies
      retVal += LoadHardConstraints(ovd, config)
    Next
    For Each con As ModelConstraint In ofModel.Constraints
      retVal += LoadHardConstraints(con, config)
    Next

    Return retVal
  End Function

  ''' <summary>
  ''' Adds any needed constraints for the given <see cref="Echelon"/>.
  ''' </summary>
  ''' <param name="ofEch">
  ''' The <see cref="Echelon"/> for which to add constraints.
  ''' </param>
  ''' <param name="config">
  ''' The <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> to which to add the constraints.
  ''' </param>
  ''' <returns>
  ''' The number of constraints added.
  ''' </returns>
  Protected Shared Function LoadHardConstraints(ByVal ofEch As Echelon,
                                                ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig) _
                                                As Integer

    Dim retVal As Integer = 0

    For Each con As EchelonConstraint In ofEch.Constraints
      retVal += LoadHardConstraints(con, config)
    Next
    ' The recursion walks subechelons to any depth, so constraints of nested echelons are
    ' counted as well.
    For Each sd As Echelon In ofEch.Subechelons
      retVal += LoadHardConstraints(sd, config)
    Next

    Return retVal
  End Function

  ''' <summary>
  ''' Adds any needed constraints for the given <see cref="SystemOfSystems"/>.
  ''' </summary>
  ''' <param name="ofSOS">
  ''' The <see cref="SystemOfSystems"/> for which to add constraints.
  ''' </param>
  ''' <param name="config">
  ''' The <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> to which to add the constraints.
  ''' </param>
  ''' <returns>
  ''' The number of constraints added.
  ''' </returns>
  Protected Shared Function LoadHardConstraints(ByVal ofSOS As SystemOfSystems,
                                                ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig) _
                                                As Integer

    Dim retVal As Integer = 0

    For Each nsd As NecessitationSOSSuboptionDependency In ofSOS.NecessitationSuboptionDependencies
      retVal += LoadHardConstraints(nsd, config)
    Next
    For Each ovd As ObviationSOSSuboptionDependency In ofSOS.ObviationSuboptionDependencies
      retVal += LoadHardConstraints(ovd, config)
    Next
    For Each con As SOSConstraint In ofSOS.Constraints
      retVal += LoadHardConstraints(con, config)
    Next
    For Each e As Echelon In ofSOS.Subechelons
      retVal += LoadHardConstraints(e, config)
    Next
    ' Only selected models contribute constraints. Unselected models are skipped entirely.
    For Each m As Model In ofSOS.SelectedModels
      retVal += LoadHardConstraints(m, config)
    Next

    Return retVal
  End Function

  ''' <summary>
  ''' Adds any needed constraints for the given <see cref="ResponseFunction"/>.
  ''' </summary>
  ''' <param name="respFunc">
  ''' The <see cref="ResponseFunction"/> to consider.
  ''' </param>
  ''' <param name="config">
  ''' The <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> to which to add the constraints.
  ''' </param>
  ''' <returns>
  ''' The number of constraints added.
  ''' </returns>
  Protected Shared Function LoadHardConstraints(ByVal respFunc As ResponseFunction,
                                                ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig) _
                                                As Integer

    ' An unselected response function adds nothing, and its response data is not even fetched.
    If (Not respFunc.IsSelected) Then Return 0

    Dim evalResp As ResponseFunction.EvaluationResponseData =
      respFunc.GetEvaluationResponseData
    Dim retVal As Integer = 0

    'loop over every cumulative and add any needed constraints
    For Each kvp As KeyValuePair(Of DateRange, ResponseData) In evalResp.Cumulative
      retVal += LoadHardAccumulatingConstraint(
        respFunc, kvp.Value, kvp.Key, config)
    Next

    'loop again over every period and add any needed constraints

    For Each kvp As KeyValuePair(Of DateRange, ResponseData) In evalResp.Period
      retVal += LoadHardAccumulatingConstraint(
        respFunc, kvp.Value, kvp.Key, config)
    Next

    'singles are whole timeframe so just add it
    If (evalResp.SingleValue IsNot Nothing) Then

      ' A single value covers the function's whole timeframe, so it uses the timeframe
      ' provider's DateRange instead of a per-range key.
      retVal += LoadHardConstraint(
        respFunc, evalResp.SingleValue,
        respFunc.TimeframeProvider.DateRange, config)
    End If

    Return retVal
  End Function

  ''' <summary>
  ''' Adds any needed constraint for the given <see cref="ResponseData"/>
  ''' as (a) part of the <paramref name="respFunc"/> for the given
  ''' <paramref name="dr"/>.
  ''' </summary>
  ''' <param name="respFunc">
  ''' The <see cref="ResponseFunction"/> to which the
  ''' <paramref name="respData"/> belongs.
  ''' </param>
  ''' <param name="respData">
  ''' The <see cref="ResponseData"/> to consider.
  ''' </param>
  ''' <param name="dr">
  ''' The <see cref="DateRange"/> for which the <paramref name="respData"/>
  ''' is to be considered.
  ''' </param>
  ''' <param name="config">
  ''' The <see cref="SOLLENIX.FrontEnd.Managed.MProblemConfig"/> to which to add the constraints.
  ''' </param>
  ''' <returns>
  ''' The number of constraints added.
  ''' </returns>
  Protected Shared Function LoadHardAccumulatingConstraint(ByVal respFunc As ResponseFunction,
                                                  ByVal respData As ResponseData,
                                                  ByVal dr As DateRange,
                                                  ByVal config As SOLLENIX.FrontEnd.Managed.MProblemConfig) _
                                                  As Integer

    ' A constraint is added only for hard data with nonzero relative importance on a selected
    ' function. Selection is rechecked so that direct callers get the same filter as the
    ' ResponseFunction overload.
    If ((Not respData.IsHard) OrElse (respData.RelativeImportance = 0) OrElse _
        (Not respFunc.IsSelected)) Then Return 0

    ' The constraint name combines the function, its owner and the formatted range. The engine's
    ' Boolean result is counted as 1 when the constraint is added and 0 otherwise.
    Return If(config.AddNonlinearInequalityConstraint(
      "Limit cumulative violation of " & respFunc.GetTypeAndIDString _
      & " of " & respFunc.Owner.GetTypeAndIDString _
      & " in range " & dr.ToString(respFunc.DateDisplayFormat), 0.0), 1, 0)
  End Function


#End Region  ' /Constraint Loading

  '***************************************************************************

End Class  ' /class SOLLENIXInterface
