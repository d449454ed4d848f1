Imports System.Numerics
Imports Common.Entities
Imports Common.Logging
Imports SOLLENIX.FrontEnd.Managed
Imports SOLLENIX.FrontEnd.Managed.MGeneticAlgorithm
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Util
Imports Common.Events
Imports Common.Undoing

' Partial class definition for the SOLLENIX_Generic solver.
Partial Public MustInherit Class SOLLENIXInterface
  Inherits SolverInterface
  Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader, SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader, SOLLENIX.FrontEnd.Managed.MEvaluationFunctor

#Region "Events"

  Public Event ChangeLocalSearchStartIterationCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyValueCanceledEventArgs(Of Integer))

  Public Event ChangingLocalSearchProbability As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of Double))

  Public Event AfterChangingLocalSearchProbability As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyingValueEventArgs(Of Double))

  Public Event ChangedLocalSearchProbability As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))

  Public Event ChangeLocalSearchProbabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, Common.Events.ModifyValueCanceledEventArgs(Of Double))

#End Region ' Events

#Region "Type Strings and Options"

  ''' <summary>
  ''' Gets/sets whether the SOLLENIX random number generator is re-seeded
  ''' during setup.
  ''' </summary>
  Protected Property DoReSeed As Boolean

#Region "SOLLENIX Type Strings"

  ''' <summary>
  ''' Gets the type strings of SOLLENIX's native type that will correspond to
  ''' TMO_Variables when SOLLENIX calls the evaluation function.
  ''' </summary>
  Public Shared ReadOnly Property SOLLENIXVariableType As String
    Get
      Return MDriver.GetXType()
    End Get
  End Property

  ''' <summary>
  ''' Gets the SOLLENIX type that corresponds to TMO_Objectives and their
  ''' values as they are passed to SOLLENIX.
  ''' </summary>
  Public Shared ReadOnly Property SOLLENIXObjectiveType As String
    Get
      Return MDriver.GetFType()
    End Get
  End Property

  ''' <summary>
  ''' Gets the SOLLENIX type that corresponds to TMO_Constraints and their
  ''' values as they are passed to SOLLENIX.
  ''' </summary>
  Public Shared ReadOnly Property SOLLENIXConstraintType As String
    Get
      Return MDriver.GetGType()
    End Get
  End Property

#End Region ' SOLLENIX Type Strings

#Region "SOLLENIX Options"

  ''' <summary>
  ''' Gets a value indicating the last completed step (generation) number.
  ''' </summary>
  Public Overrides ReadOnly Property CurrentStep() As Integer
    Get
      ' While there is no algorithm, this returns the step last stored by ResetFinalStep: 0
      ' after Setup, and the last generation after TakeDown.
      Return If(Me.Algorithm Is Nothing, _
                Me._finalStep, _
                CInt((Me.Algorithm.GetGenerationNumber())))
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX initializers.
  ''' </summary>
  Public Shared ReadOnly Property AllowedInitializerTypes() As Common.Collections.IReadOnlyList(Of String)
    Get
      ' Exposing the mapping keys keeps the offered choices identical to what
      ' TestInitializerName accepts.
      Return INIT_METH_MAPPINGS.ReadOnlyKeys
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX convergers.
  ''' </summary>
  Public Shared ReadOnly Property AllowedConvergenceTypes() As Common.Collections.IReadOnlyList(Of String)
    Get
      ' Exposing the mapping keys keeps the offered choices identical to what TestConvergerName
      ' accepts.
      Return CONV_METH_MAPPINGS.ReadOnlyKeys
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX logging levels.
  ''' </summary>
  Public Shared ReadOnly Property AllowedLoggingLevels() As Common.Collections.IReadOnlyList(Of String)
    Get
      Return LOG_LEVELS
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX log behavior settings.
  ''' </summary>
  Public Shared ReadOnly Property AllowedLogBehaviors() As Common.Collections.IReadOnlyList(Of String)
    Get
      Return LOG_BEHAVIORS
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX mutators.
  ''' </summary>
  Public Shared ReadOnly Property AllowedMutationTypes() As Common.Collections.IReadOnlyList(Of String)
    Get
      Return MUT_METH_MAPPINGS.ReadOnlyKeys
    End Get
  End Property

  ''' <summary>
  ''' Gets a list of all of the SOLLENIX crossover operators.
  ''' </summary>
  Public Shared ReadOnly Property AllowedCrossoverTypes() As Common.Collections.IReadOnlyList(Of String)
    Get
      Return CROSS_METH_MAPPINGS.ReadOnlyKeys
    End Get
  End Property

#End Region ' SOLLENIX Options

#End Region ' Type Strings and Options

#Region "Setup and TakeDown"

  ''' <summary>
  ''' Re-seeds the SOLLENIX random number generator if requested and sets up
  ''' the SOLLENIX optimization problem.
  ''' </summary>
  ''' <param name="errLog">
  ''' The <see cref="Common.Logging.Log"/> to which to write any entries or
  ''' errors encountered during this step.
  ''' </param>
  ''' <returns>
  ''' The log to which to write entries.
  ''' </returns>
  Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As log
    ' _runLog holds the validated log only for the length of this call and is cleared before
    ' returning.
    _runLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Reset and Start run before the before-setup event, so handlers see the solver in its
    ' freshly started state.
    Me.Reset()

    ' Resetting the final step to 0 makes CurrentStep report 0 until an algorithm is available.
    Me.ResetFinalStep(0)

    Me.Start()

    Me.RaiseBeforeSetupEvent()
    Try

      If Me.DoReSeed Then
        MDriver.ReSeed(Me.RandomSeed)
        ' RandomSeed is overwritten with the seed the generator reports after re-seeding, so the
        ' stored property matches the seed this run actually used.
        Me.RandomSeed = MDriver.GetRandomSeed()
      End If

      ' The algorithm config is created around _evaler, so the evaluator must exist before
      ' setup.
      _algConfig = New MAlgorithmConfig(_evaler)
      Me.LoadAlgorithmConfiguration(_algConfig, _algConfig.GetParameterDB())

      _probConfig = New MProblemConfig()
      Me.LoadProblemConfiguration(_probConfig)
      ' Each product is converted to UInteger on its own, so each is rounded half-to-even before
      ' the two are added. For example, 50 × 0.75 = 37.5 becomes 38 and 50 × 0.1 = 5 stays 5,
      ' giving 43. A negative product makes CUInt throw, which the Catch below logs before
      ' cancelling.
      _probConfig.SetMaxGuffSize(CUInt(Me.PopulationSize * Me.CrossoverRate) _
                                 + CUInt(Me.PopulationSize * Me.MutationRate))

      ' The driver is built from the already loaded problem config. The algorithm is then
      ' initialized through that driver, so this order of steps cannot be swapped.
      _driver = New MDriver(_probConfig)

      ' Now, re-initialize SOLLENIX.
      _genAlg = _driver.InitializeAlgorithm(_algConfig)

    Catch e As Exception

      errLog.AddEntry(LogCategories.Error, "An exception of type " & _
                      e.GetType.FullName & " was caught while setting up " & _
                      "the SOLLENIX optimization problem.  The exception reads: " & _
                      Common.Exceptions.UtilFuncs.ExtractFullMessage(e, True, False), Nothing)
      ' On any setup failure the run is cancelled rather than the exception escaping, and the
      ' after-setup event below is still raised.
      SetCanceled()
    End Try

    ' This is raised whether or not setup succeeded, so handlers must not assume a configured
    ' algorithm.
    Me.RaiseAfterSetupEvent()

    _runLog = Nothing
    Return errLog
  End Function

  ''' <summary>
  ''' Runs the optimization process.  See remarks.
  ''' </summary>
  ''' <remarks>NOTE:
  ''' The base class for this handles tracking convergence and cancellations
  ''' coming from outside the solver to cancel the solving process.
  ''' </remarks>
  ''' <returns>
  ''' The log to which entries were written.
  ''' </returns>
  ''' <param name="errLog">
  ''' The <see cref="Common.Logging.Log"/> to which to write any entries or
  ''' errors encountered during this step.
  ''' </param>
  Public Overrides Function Run(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' The base class drives the iteration loop, convergence and external cancellation. _runLog
    ' is set only while it runs.
    _runLog = Common.Logging.UtilFuncs.ValidateLog(errLog)

    MyBase.Run(errLog)

    _runLog = Nothing
    Return errLog
  End Function

  ''' <summary>
  ''' Runs 1 iteration of the optimization algorithm.  See remarks.
  ''' </summary>
  ''' <remarks>NOTE:
  ''' The base class for this handles tracking convergence and cancellations
  ''' coming from outside the solver to cancel the solving process.
  ''' </remarks>
  ''' <param name="errLog">
  ''' The <see cref="Common.Logging.Log"/> to which to write any entries or
  ''' errors encountered during this step.
  ''' </param>
  Protected Overrides Function StepOne(ByVal errLog As Common.Logging.Log) As Boolean
    Dim ret As Boolean = _driver.PerformNextIteration(_genAlg)

    ' Bests are recorded after every iteration, including the one that reports the run is done,
    ' before the result is returned.
    Me.RecordBests()

    Return ret
  End Function

  ''' <summary>
  ''' Finalizes the SOLLENIX algorithm and stores its final solutions.
  ''' </summary>
  ''' <param name="errLog">
  ''' The <see cref="Common.Logging.Log"/> to which to write any entries or
  ''' errors encountered during this step.
  ''' </param>
  ''' <remarks>NOTE:
  ''' The base class for this handles cleaning up conditions that the base
  ''' class handles.
  ''' </remarks>
  ''' <returns>
  ''' The log to which entries were written.
  ''' </returns>
  Public Overrides Function TakeDown(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' The base class cleans up first, and this class's own takedown events follow.
    errLog = MyBase.TakeDown(errLog)

    Dim step_ As Integer = Me.CurrentStep()
    Me.RaiseBeforeTakeDownEvent(step_)

    ' The final step is recorded before _genAlg is cleared and finalized, so CurrentStep keeps
    ' reporting the last generation afterwards.
    Me.ResetFinalStep(Me.CurrentStep())
    Dim GenAlg As MGeneticAlgorithm = _genAlg
    ' The field is cleared before FinalizeAlgorithm runs, so it never keeps referring to an
    ' algorithm handed off for finalization, even if that call throws.
    _genAlg = Nothing
    Me.FinalSolutions = Me.Driver.FinalizeAlgorithm(GenAlg)

    ' SOLLENIX's global log output is flushed before the after-takedown event, so handlers see
    ' complete logs.
    MDriver.FlushGlobalLogStreams()

    Me.RaiseAfterTakeDownEvent(step_)
    Me.Finish()

    Return errLog
  End Function

#End Region ' Setup and TakeDown

#Region "Checks"

  ''' <summary>
  ''' The minimum space size we will deem acceptible for optimization is 2.
  ''' </summary>
  ''' <remarks>
  ''' This is extremely similar to the code in Custom as well but it does not
  ''' perform a check on the composite object structure, just the fixed number
  ''' of options in the space.
  ''' </remarks>
  Public Overridable Function CheckSpaceSize( _
      Optional ByVal errLog as Log = Nothing) As Log

    ' Only errors for sizes 0 and 1 are added, and the same log is returned so it can be chained
    ' with the other checks.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim spaceSize As BigInteger = Me.ComputeSolutionSpaceSize()

    ' Both 0 and 1 are errors. Only a space of more than one solution passes, and larger sizes
    ' are not checked further.
    If spaceSize = 0L Then
      errLog.AddEntry(LogCategories.Error, _
                      "The current solution space size is 0.  Therefore " & _
                      "there are no possible solutions and no " & _
                      "optimization can be run.  In order to change " & _
                      "this, you must edit the system, not the solver.", Nothing)
    End If
    If spaceSize = 1L Then
      errLog.AddEntry(LogCategories.Error, _
                      "The current solution space size is 1.  This " & _
                      "indicates that all options and variables in the " & _
                      "space are constants and there is therefore only 1 " & _
                      "possible solution. In order to change this, you " & _
                      "must edit the system, not the solver.", Nothing)
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Computes a bunch of child checks, one for each parameter, etc.
  ''' </summary>
  Public Overrides Function VerifyUsability( _
     Optional ByVal errLog As Log = Nothing) As Log

    ' Every check appends to the same log and none stops early, so all problems are reported in
    ' one pass.
    errLog = MyBase.VerifyUsability(errLog)

    Me.CheckAlgorithmName(errLog)
    Me.CheckInitializerName(errLog)
    Me.CheckInitializationFile(errLog)
    Me.CheckConvergerName(errLog)
    Me.CheckCrosserName(errLog)
    Me.CheckCrossoverRate(errLog)
    Me.CheckEvaluationConcurrency(errLog)
    Me.CheckEnumerativeTimeout(errLog)
    Me.CheckLogBehavior(errLog)
    Me.CheckLogFilename(errLog)
    Me.CheckLoggingLevel(errLog)
    Me.CheckMaxEvaluations(errLog)
    Me.CheckMaxGenerations(errLog)
    Me.CheckMaxTime(errLog)
    Me.CheckMutationRate(errLog)
    Me.CheckMutatorName(errLog)
    Me.CheckPrintEachPop(errLog)
    Me.CheckStoreDiscards(errLog)
    Me.CheckMaxStoredDiscards(errLog)
    Me.CheckNumCrossoverPoints(errLog)
    Me.CheckPopulationSize(errLog)
    Me.CheckNumTrackedGenerations(errLog)
    Me.CheckTrackedPercentChange(errLog)
    Me.CheckHistoryLength(errLog)

    'NOTE: There can be quite a few options in the space and we don't want
    '      to have to do combinatorial testing.  So, see if there is at
    '      least more than 1 option.  If there is not, there is no point
    '      in continuing.
    Me.CheckSpaceSize(errLog)

    Return errLog
  End Function

#End Region ' Checks

#Region "Properties"

  ''' <summary>
  ''' Gets/sets the name of SOLLENIX algorithm to run.  This will determine
  ''' the overall high-level behavior of optimization process.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property AlgorithmName() As String
    Get
      Return _algName
    End Get
    Set(ByVal value As String)
      ' VB string equality treats Nothing and "" as equal, so switching between them raises no
      ' change and adds no undo entry.
      If value = _algName Then
        Return
      End If

      ' Without a caller-supplied pack, the change is still routed through the undo manager
      ' using a fresh, unnamed pack.
      Me.AlgorithmName(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the name of SOLLENIX algorithm to run, recording the change in the
  ''' supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property AlgorithmName(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' This overload repeats the equality check because it can be called directly, without
      ' going through the plain setter.
      If value = _algName Then
        Return
      End If

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
        Me, "AlgorithmName", _algName, value, _
        ChangingAlgorithmNameEvent, AfterChangingAlgorithmNameEvent, _
        ChangedAlgorithmNameEvent, ChangeAlgorithmNameCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        ALG_NAME_PROP, "Algorithm name change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("AlgorithmName", Me, _algName, value), _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the name of the SOLLENIX converger to be invoked by this optimizer.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property ConvergerName() As String
    Get
      Return _convergerName
    End Get
    Set(ByVal value As String)
      If (value = _convergerName) Then
        Return
      End If

      ' Without a caller-supplied pack, a fresh unnamed pack is used so the change remains
      ' undoable.
      Me.ConvergerName(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the name of the SOLLENIX converger, recording the change in the
  ''' supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property ConvergerName(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      If value = _convergerName Then
        Return
      End If

      ' The old and new names go into the change description, so undo history shows both values.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
        Me, "ConvergerName", _convergerName, value, _
        ChangingConvergerNameEvent, AfterChangingConvergerNameEvent, _
        ChangedConvergerNameEvent, ChangeConvergerNameCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        CONV_NAME_PROP, "Converger change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("ConvergerName", Me, _convergerName, value), _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the name of the SOLLENIX initializer to be invoked by this optimizer.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property InitializerName() As String
    Get
      Return _initializerName
    End Get
    Set(ByVal value As String)
      If (value = _initializerName) Then
        Return
      End If

      ' Without a caller-supplied pack, a fresh unnamed pack is used so the change remains
      ' undoable.
      Me.InitializerName(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the name of the SOLLENIX initializer, recording the change in the
  ''' supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property InitializerName(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      If value = _initializerName Then
        Return
      End If

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
        Me, "InitializerName", _initializerName, value, _
        ChangingInitializerNameEvent, AfterChangingInitializerNameEvent, _
        ChangedInitializerNameEvent, ChangeInitializerNameCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        INIT_NAME_PROP, "Initializer name change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("InitializerName", Me, _initializerName, value), _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the name of the file from which SOLLENIX will load an
  ''' initial population.  If the value is null or empty this means SOLLENIX
  ''' will not use a file for initialization.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property InitializationFile() As String
    Get
      Return _initFile
    End Get
    Set(ByVal value As String)
      If (value = _initFile) Then
        Return
      End If

      Me.InitializationFile(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the name of the SOLLENIX initialization file, recording the change
  ''' in the supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property InitializationFile(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      If value = _initFile Then
        Return
      End If

      ' Empty or null paths are not resolved and display as empty.
      Dim oldResolved As String = If(String.IsNullOrEmpty(_initFile), _
                                     String.Empty, _
                                     Common.Util.UtilFuncs.ResolveEnvironmentVariables(_initFile))
      Dim newResolved As String = If(String.IsNullOrEmpty(value), _
                                     String.Empty, _
                                     Common.Util.UtilFuncs.ResolveEnvironmentVariables(value))
      ' The resolved path is shown in parentheses only when environment variable expansion
      ' changes the text. For example, "%DIR%\pop.dat" displays as "%DIR%\pop.dat (expanded
      ' path)", while a literal path displays once.
      Dim oldDisp As String = _initFile & _
                              If(oldResolved = _initFile, _
                                 String.Empty, _
                                 " (" & oldResolved & ")")
      Dim newDisp As String = value & _
                              If(newResolved = value, _
                                 String.Empty, _
                                 " (" & newResolved & ")")
      Dim desc As String = "Change of initializer file name for " & _
                           Me.GetTypeAndIDString() & " from """ & oldDisp & _
                           """ to """ & newDisp & """"

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
        Me, "InitializationFile", _initFile, value, _
        ChangingInitializationFileEvent, AfterChangingInitializationFileEvent, _
        ChangedInitializationFileEvent, ChangeInitializationFileCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        INIT_FILE_PROP, "Initialization file name change", desc, _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the value indicating how many function evaluations the
  ''' optimization process is allowed before it aborts and does its
  ''' termination behavior.
  ''' </summary>
  '''<remarks>
  '''NOTE: This is used to set the MOEAParameters::NumMOEvals property,
  '''      which according to SOLLENIX helper reps is not actually a max but
  '''      just the number of functions evaluations that you want the
  '''      optimization run.
  '''      the total number of F-Evals that should happen.
  '''
  ''' The maximum number of function evaluations the optimization process
  ''' will run before terminating.
  ''' It turns out that SOLLENIX does not do any decision-making with this value.
  ''' It, essentially, determines the termination criteria for SOLLENIX.  Once,
  ''' that many evaluations has been performed, we terminate.
  ''' 20080320
  '''</remarks>
  <EventAffiliatedValue()> _
  Public Overloads Property MaxEvaluations() As UInteger
    Get
      Return _maxEvals
    End Get
    Set(ByVal value As UInteger)
      If value = _maxEvals Then
        Return
      End If

      ' Without a caller-supplied pack, a fresh unnamed pack is used so the change remains
      ' undoable.
      Me.MaxEvaluations(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the maximum number of evaluations, recording the change in the
  ''' supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property MaxEvaluations(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      If value = _maxEvals Then
        Return
      End If

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
        Me, "MaxEvaluations", _maxEvals, value, _
        ChangingMaxEvaluationsEvent, AfterChangingMaxEvaluationsEvent, _
        ChangedMaxEvaluationsEvent, ChangeMaxEvaluationsCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        MAX_EVAL_PROP, "Max evaluations change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of UInteger)("MaxEvaluations", Me, _maxEvals, value), _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the value indicating how many generation the
  ''' optimization process is allowed before it aborts and does its
  ''' termination behavior.  If 0, the SOLLENIX optimizer ignores this condition.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property MaxGenerations() As UInteger
    Get
      Return _maxGens
    End Get
    Set(ByVal value As UInteger)
      If value = _maxGens Then
        Return
      End If

      ' Without a caller-supplied pack, a fresh unnamed pack is used so the change remains
      ' undoable.
      Me.MaxGenerations(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the maximum number of generations, recording the change in the
  ''' supplied undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property MaxGenerations(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      If value = _maxGens Then
        Return
      End If

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
        Me, "MaxGenerations", _maxGens, value, _
        ChangingMaxGenerationsEvent, AfterChangingMaxGenerationsEvent, _
        ChangedMaxGenerationsEvent, ChangeMaxGenerationsCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        MAX_GENS_PROP, "Max generations change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of UInteger)("MaxGenerations", Me, _maxGens, value), _
        undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the max amount of time that SOLLENIX is allowed to take before
  ''' it aborts and does its termination behavior.  If 0 or less, this
  ''' condition is ignored by SOLLENIX.
  ''' </summary>
  <EventAffiliatedValue()> _
  Public Overloads Property MaxTime() As Double
    Get
      Return _maxTime
    End Get
    Set(ByVal value As Double)
      ' A NaN never equals itself, so assigning NaN always passes this early return and goes to
      ' the undo manager.
      If value = _maxTime Then
        Return
      End If

      Me.MaxTime(New UndoPack(String.Empty)) = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the max amount of time, recording the change in the supplied
  ''' undo pack.
  ''' </summary>
  Public Overloads WriteOnly Property MaxTime(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      If value = _maxTime Then
        Return
      End If

      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Double)( _
        Me, "MaxTime", _maxTime, value, _
        ChangingMaxTimeEvent, AfterChangingMaxTimeEvent, _
        ChangedMaxTimeEvent, ChangeMaxTimeCanceledEvent, _
        New Common.Util.UtilFuncs.UnarySub(Of String)(Sub(s As String) MyBase.RaisePropertyChanged(s)), _
        MAX_TIME_PROP, "Max time change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("MaxTime", Me, _maxTime, value), _
        undos, Nothing, True)
    End Set
  End Property

#Region "Property Checks"

  ''' <summary>
  ''' Each Check function tests the current property value through its matching Test function. The
  ''' Test form lets a candidate value be validated before it is assigned.
  ''' </summary>
  Public Overridable Function CheckAlgorithmName( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestAlgorithmName(Me.AlgorithmName, errLog)
  End Function

  Public Overridable Function TestAlgorithmName( _
      ByVal potential As String, _
      Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The algorithm name is only required to be non-empty. It is not matched against any list
    ' here.
    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX algorithm name cannot be an empty string", Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function CheckInitializerName( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestInitializerName(Me.InitializerName, errLog)
  End Function

  Public Overridable Function TestInitializerName( _
      ByVal potential As String, _
      Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Valid initializer names are exactly the keys of INIT_METH_MAPPINGS, the same list
    ' AllowedInitializerTypes exposes.
    If Not SOLLENIXInterface.INIT_METH_MAPPINGS.ContainsKey(potential) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized " & _
                      "initializer for the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function CheckInitializationFile( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestInitializationFile(Me.InitializationFile, errLog)
  End Function

  Public Overridable Function TestInitializationFile( _
      ByVal potential As String, _
      Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' If not using the Warm Start option.
    If Me.InitializerName <> "Warm Start + Random" Then
      ' The file is only validated for the "Warm Start + Random" initializer, compared as an
      ' exact string. Every other initializer ignores this property, so any value passes.
      Return errLog
    End If

    If String.IsNullOrEmpty(potential) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX initialization file name cannot be an " & _
                      "empty string when using the warm starting " & _
                      "initializer.", Nothing)
    Else
      Dim resolved As String = Common.Util.UtilFuncs.ResolveEnvironmentVariables(potential)

      ' Existence is tested on the resolved path, and the message shows both forms when they
      ' differ.
      If Not System.IO.File.Exists(resolved) Then
        Dim disp As String = potential & _
                             If(resolved <> potential, _
                                " (" & resolved & ")", _
                                String.Empty)
        errLog.AddEntry(LogCategories.Error, _
                        "The specified SOLLENIX initialization file """ & _
                        disp & """ does not exist.", Nothing)
      End If
    End If

    Return errLog
  End Function

  Public Overridable Function CheckConvergerName( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestConvergerName(Me.ConvergerName, errLog)
  End Function

  Public Overridable Function TestConvergerName( _
      ByVal potential As String, _
      Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Valid converger names are exactly the keys of CONV_METH_MAPPINGS, the same list
    ' AllowedConvergenceTypes exposes.
    If Not SOLLENIXInterface.CONV_METH_MAPPINGS.ContainsKey(potential) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized " & _
                      "converger for the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function CheckMaxEvaluations( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestMaxEvaluations(Me.MaxEvaluations, errLog)
  End Function

  ''' <summary>
  ''' Tests the SOLLENIX maximum number of evaluations property.
  ''' </summary>
  Public Overridable Function TestMaxEvaluations( _
      ByVal potential As UInteger, _
      Optional ByVal errLog As Log = Nothing) As Log

    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Zero is the only rejected value, since an unsigned type cannot be negative.
    If (potential = 0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX maximum number of evaluations must be " & _
                      "greater than 0.", Nothing)
    End If

    Return errLog
  End Function

  Public Overridable Function CheckMaxGenerations( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestMaxGenerations(Me.MaxGenerations, errLog)
  End Function

  ''' <summary>
  ''' Every value is accepted, including 0, which the property describes as disabling the
  ''' generation limit.
  ''' </summary>
  Public Overridable Function TestMaxGenerations( _
      ByVal potential As UInteger, _
      Optional ByVal errLog As Log = Nothing) As Log

    ' Currently there is no check for this property.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  Public Overridable Function CheckMaxTime( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return Me.TestMaxTime(Me.MaxTime, errLog)
  End Function

#End Region ' Property Checks

#End Region ' Properties

End Class
