' Searches one model's design space of discrete technology options by greedy coordinate
' improvement, recording the best configuration of each step. Setup must run first. It maps and
' caches the design space, counts the choices per option variable, seeds the random generator, and
' builds, evaluates and records a starting solution taken from a warm-start file or chosen at
' random. Each StepOne then visits the variables in shuffled order and tries every other choice
' for each one. It scores candidates with the model evaluator and fitness assessor, keeps the
' best, and reports whether the current choice vector changed. The current vector, step counter
' and results set are state carried between these calls, and serialization stores the model by
' GUID so Deserialize can re-link it before reading the evaluator and assessor.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Numeric

''' <summary>
''' Models solve a TransitionTechnologySOS in general form by optimizing on a staged effort solution space.
''' </summary>
<TypeNameAttribute("stackelberg enumerative model solver")>
Public Class StackelbergEnumerativeModelSolver
    Inherits StackelbergEnumerativeSolver
    Implements IModelSolver

#Region "Protected Members"

#End Region

#Region "Properties"

#Region "Public Properties"

    ''' <summary>
    ''' The model whose design space is searched; the model-based constructors and Deserialize set
    ''' it, while the constructors taking only a system of systems leave it unset.
    ''' </summary>
    Protected WithEvents myModel As Model

    Public ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property

    ''' <summary>
    ''' Backing store for the evaluator; only the Evaluator setter assigns it, so it holds either
    ''' Nothing or a ModelEvaluator.
    ''' </summary>
    Private Property ModelEvaluator As ModelEvaluator

    Private Property IModelSolver_Evaluator As ModelEvaluator Implements IModelSolver.Evaluator
        Get
            Return ModelEvaluator
        End Get
        Set(value As ModelEvaluator)
            ' Routes the interface setter through Evaluator so the same type check and change
            ' notification apply.
            Evaluator = value
        End Set
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Returns the set that RecordSolution appends to; Setup replaces it with a fresh named set.
    ''' </summary>
    Public Overrides ReadOnly Property AllData As IterationDataSet
        Get
            Return _solutions
        End Get
    End Property

    Public Overrides Sub RemoveCurrentData()
        ' Clears the same set object in place, so anything holding AllData sees it emptied.
        _solutions.Clear()
    End Sub

    Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New StackelbergEnumerativeModelSolver(Me, copyUID)
    End Function

    Public Overridable Overloads Function Clone(ByVal forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New StackelbergEnumerativeModelSolver(Me, forModel, copyUID)
    End Function

    Public Overloads Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        ' The copy's model is found by translating this model's GUID through the target system's
        ' ID resolution, so the target must contain a counterpart of this model.
        Dim targetModel As Model = forSOS.Models(forSOS.ResolveID(myModel.GUID))
        Return New StackelbergEnumerativeModelSolver(Me, targetModel, copyUID)
    End Function

    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        ' Uses the design space cached by Setup when present; otherwise it maps the model's
        ' complete design space afresh without caching it.
        Dim desMap As DesignSpace = _dSpace
        If desMap Is Nothing Then desMap = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
        Return desMap.ComputeSizeOfSearchSpace()
    End Function
    Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
        ' Indexes the design space by the model to get this model's own map, which supplies the
        ' variable counts used by Setup, StepOne and the parsers.
        Return GetDesignSpace()(myModel)
    End Function

    Public Overrides Function GetDesignSpace() As DesignSpace
        Dim desMap As DesignSpace = _dSpace
        If desMap Is Nothing Then desMap = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
        Return desMap
    End Function
    Public Overrides Function CreateUpgradeConfig(extractor As IVariableExtractor, Optional desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
        Dim sosConfig As New SOSUpgradeConfiguration(mySOS)
        If desMap Is Nothing Then desMap = GetDesignSpace()
        ' The extractor is read across the design space's total variable count, and the resulting
        ' model configuration is stored in a new system configuration whose SharedUpgrades it
        ' receives.
        sosConfig(myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, desMap.TotalVariables, myModel, sosConfig.SharedUpgrades, desMap(myModel))
        Return sosConfig
    End Function

    Public Overrides ReadOnly Property CurrentStep As Integer
        Get
            Return _currStep
        End Get
    End Property

    Public Overrides Property FitnessAssessor As FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As FitnessAssessor)
            Dim mFA As ModelFitnessAssessor = TryCast(value, ModelFitnessAssessor)
            ' Nothing is accepted and clears the assessor; any type other than
            ' ModelFitnessAssessor throws before the field changes, so a failed assignment leaves
            ' the old assessor in place.
            If Not value Is Nothing AndAlso mFA Is Nothing Then
                Throw New ApplicationError($"A {GetTypeAndIDString()} requires a {NameOf(ModelFitnessAssessor)}.  One of type ""{value.GetType().Name}"" has been supplied.")
            End If
            ' The previous value is captured before overwriting so the change handler receives it.
            Dim oldVal As ModelFitnessAssessor = _ftnsAssessor
            _ftnsAssessor = mFA
            OnChangedFitnessAssessor(oldVal)
        End Set
    End Property

    Private Property IModelSolver_FitnessAssessor As ModelFitnessAssessor Implements IModelSolver.FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As ModelFitnessAssessor)
            ' Delegates to FitnessAssessor so the interface setter shares its validation and
            ' notification.
            FitnessAssessor = value
        End Set
    End Property

#End Region

#Region "Private Properties"

#End Region

#End Region

#Region "Constructors"

#End Region

#Region "Methods"

#Region "Public Methods"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' After the base class resolves its own references, each group's references are resolved
        ' against this model's IDs rather than the system's.
        Dim modelIDResolverToReturn = Function(id As Guid) myModel.ResolveID(id)
        ResolveResponseFunctionGroupReferences(Of ModelConstraint)(myModel.Constraints, modelIDResolverToReturn)
        ResolveResponseFunctionGroupReferences(Of NecessitationModelSuboptionDependency)(myModel.NecessitationSuboptionDependencies, modelIDResolverToReturn)
        ResolveResponseFunctionGroupReferences(Of ObviationModelSuboptionDependency)(myModel.ObviationSuboptionDependencies, modelIDResolverToReturn)
    End Sub

    Public Overrides Property Evaluator As Evaluator
        Get
            Return ModelEvaluator
        End Get
        Set(value As Evaluator)
            Dim mEval As ModelEvaluator = TryCast(value, ModelEvaluator)
            ' Same rule as the fitness assessor: Nothing clears the evaluator, and a non-model
            ' evaluator throws before anything changes.
            If Not value Is Nothing AndAlso mEval Is Nothing Then Throw New ApplicationError($"A {GetTypeAndIDString()} requires a {NameOf(ModelEvaluator)}.  One of type ""{value.GetType().Name}"" has been supplied.")
            Dim oldVal As ModelEvaluator = ModelEvaluator
            ModelEvaluator = mEval
            OnChangedEvaluator(oldVal)
        End Set
    End Property

    ''' <summary>
    ''' Set up the solver to work with this system of systems. 
    ''' </summary>
    ''' <param name="errLog">Problems are reported to this Log.  If this is Nothing then a log is automatically created.</param>
    ''' <returns>The Log provided, or the one automatically created.</returns>
    Overrides Function Setup(Optional errLog As Log = Nothing) As Log
        ' Validated first so the exception handler below always has a log to write into.
        ValidateLog(errLog)
        ' Mapping and caching the design space here lets later GetDesignSpace calls reuse it
        ' instead of remapping.
        _dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
        ' A fresh results set named after this solver and the current time replaces any earlier
        ' run's data.
        _solutions = New NewIterationDataSet(mySOS, $"Results of {StringID} @ {Date.Now.ToString()}")
        _currStep = 0
        Reset()
        Start()
        RaiseBeforeSetupEvent()
        Try
            Dim desMap As DesignSpaceMap = GetDesignSpaceMap()
            _hasHardLims = myModel.HasHardLimits
            ' A seed of 0 means no fixed seed: clock ticks masked to a non-negative value that
            ' fits CInt make each run differ, while any other seed repeats the same random start
            ' and shuffles.
            If RandomSeed <> 0 Then _rng = New Random(RandomSeed) Else _rng = New Random(CInt(Date.Now.Ticks And Integer.MaxValue))
            ' One choice count per option variable, single-choice variables first and then
            ' multi-choice ones; CreateInitialSolution and StepOne index variables in this order.
            ' For example, single-choice variables with 3 and 2 choices followed by a multi-choice
            ' variable with 4 give 3, 2, 4.
            _ncs = New List(Of Integer)(desMap.NumOptionVariables)
            With desMap.SingleChoiceOptionDesignSpaceMap
                For i As Integer = 0 To .NumVariables - 1
                    _ncs.Add(.TotalOptionChoiceIndices(i))
                Next i
            End With
            With desMap.MultiChoiceOptionDesignSpaceMap
                For i As Integer = 0 To .NumVariables - 1
                    _ncs.Add(.TotalOptionChoiceIndices(i))
                Next i
            End With
            ' The start is evaluated, scored and recorded as step 0, so the first StepOne records
            ' step 1.
            Dim solCfg As SOSUpgradeConfiguration = CreateInitialSolution()
            Evaluator.ComputeAllResponses(solCfg, errLog)
            FitnessAssessor.AssessFitness(solCfg, ResponseFunctionGroups, errLog)
            RecordSolution(solCfg, _currStep)
            _currStep += 1
        Catch e As Exception
            ' Any failure during setup is logged and cancels the run, yet the after-setup event is
            ' still raised below and the log returned.
            errLog.AddEntry(LogCategories.Error, $"An exception of type ""{e.GetType().FullName}"" was caught while setting up the enumerative solver problem.  The exception reads: {ExtractFullMessage(e, True, False)}", Nothing)
            SetCanceled()
        End Try
        RaiseAfterSetupEvent()
        Return errLog
    End Function

    Protected Overrides Function StepOne(errLog As Log) As Boolean
        'go through all the variables and check each option replacement
        Dim currentSol As New List(Of Double)(_currVars)
        ' The loop runs over the model map's variables, while _ncs supplies each one's choice
        ' count by the same index.
        Dim numVariables As Integer = GetDesignSpaceMap().NumVariables
        Dim varList As New List(Of Integer)(numVariables)
        For i As Integer = 0 To numVariables - 1
            varList.Add(i)
        Next
        ' The seeded generator varies the visiting order from step to step; because accepted
        ' changes stay in currentSol, earlier variables in the order change what later ones are
        ' compared against.
        RandomShuffle(varList, 1, _rng)
        ' The unchanged current solution is scored first; its fitness and hard-limit violation are
        ' the bars a candidate must beat.
        Dim solSOS As SOSUpgradeConfiguration = BuildUpgradeConfiguration(currentSol)
        Evaluator.ComputeAllResponses(solSOS, errLog)
        FitnessAssessor.AssessFitness(solSOS, ResponseFunctionGroups, errLog)
        Dim val As Double = solSOS("Overall Fitness")
        Dim bestFitness As Double = val
        Dim bestSOS As SOSUpgradeConfiguration = solSOS
        Dim bestViolation As Double = solSOS(myModel).CumulativeViolation(True, True)
        For ii As Integer = 0 To numVariables - 1
            'for each variable...
            Dim i As Integer = varList(ii)
            'To prevent unneccesary evaluations, we only test what differs from the current.
            Dim bestj As Integer = CInt(currentSol(i))
            Dim origj As Integer = bestj
            ' Every other choice from 0 to _ncs(i)-1 is tried while all other variables hold their
            ' current values.
            For j As Integer = 0 To _ncs(i) - 1
                'and each possible value...
                If j = origj Then Continue For
                currentSol(i) = j
                solSOS = BuildUpgradeConfiguration(currentSol)
                Evaluator.ComputeAllResponses(solSOS, errLog)
                'quickly check if the current upgrade has hard limit violations (ie, infeasibility)
                Dim maxViol As Double = 0
                If _hasHardLims Then
                    maxViol = solSOS(myModel).CumulativeViolation(True, True)
                    ' With hard limits, a candidate whose cumulative violation exceeds the best so
                    ' far is dropped before the costlier fitness assessment; an equal violation
                    ' still goes on to scoring.
                    If maxViol > bestViolation Then Continue For
                End If
                'if it does not violate any design rules, THEN we compute the fitness (can be a bit more costly)
                FitnessAssessor.AssessFitness(solSOS, ResponseFunctionGroups, errLog)
                val = solSOS("Overall Fitness")
                ' Only a strictly higher fitness is accepted, so ties keep the earlier choice.
                ' bestFitness carries across variables: if the baseline scores 0.5 and variable
                ' 2's choice 1 reaches 0.6, then every later candidate in this step needs more
                ' than 0.6.
                If val > bestFitness Then
                    bestFitness = val
                    bestj = j
                    bestSOS = solSOS
                    bestViolation = maxViol
                End If
            Next j
            ' Fixes the variable at its best choice, or restores the original when nothing
            ' improved, before the next variable is tried.
            currentSol(i) = bestj
        Next ii
        ' A step with no accepted improvement returns False, telling the caller the solution did
        ' not move.
        Dim changed As Boolean = Not ItemListEquality(currentSol, _currVars, Nothing)
        _currVars = currentSol
        ' The best configuration found is recorded under the current step number, and the counter
        ' then advances.
        RecordSolution(bestSOS, _currStep)
        _currStep += 1
        Return changed
    End Function

    Public Overrides Function TakeDown(Optional errLog As Log = Nothing) As Log
        ' Base teardown runs first, then both takedown events fire with the step count reached,
        ' and Finish comes last.
        errLog = MyBase.TakeDown(errLog)
        Dim cs As Integer = CurrentStep
        RaiseBeforeTakeDownEvent(cs)
        RaiseAfterTakeDownEvent(cs)
        Finish()
        Return errLog
    End Function

    Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
        Return CheckAllResponseFunctionsInGroups(myModel, errLog)
    End Function
    Public Overridable Function CheckHasOptionVariables(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim desMap As DesignSpaceMap = GetDesignSpaceMap()
        ' A design space with no option variables leaves nothing to enumerate, so this is logged
        ' as an error rather than thrown.
        If desMap.NumOptionVariables = 0 Then errLog.AddEntry(LogCategories.Error, $"{FirstCharUpper(GetTypeAndIDString())} cannot be used on a problem with no technology options.", Nothing)
        Return errLog
    End Function
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' Adds the option-variable check to the base usability checks on the same log.
        CheckHasOptionVariables(errLog)
        Return errLog
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim otherSolver As StackelbergEnumerativeModelSolver = TryCast(obj, StackelbergEnumerativeModelSolver)
        ' Value equality is defined by the = operator below.
        Return Not otherSolver Is Nothing AndAlso Me = otherSolver
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        Dim otherSolver As StackelbergEnumerativeModelSolver = TryCast(other, StackelbergEnumerativeModelSolver)
        ' Requires the other entity to be this same solver type before deferring to the base
        ' comparison under the ID map.
        Return Not otherSolver Is Nothing AndAlso MyBase.Equals(other, idMap)
    End Function


    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherSolver As StackelbergEnumerativeModelSolver = TryCast(other, StackelbergEnumerativeModelSolver)
        Return Not otherSolver Is Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

    Public Shared Operator =(o1 As StackelbergEnumerativeModelSolver, o2 As StackelbergEnumerativeModelSolver) As Boolean
        If o1 Is o2 Then Return True
        ' Casting both operands to the base type selects the base class operator rather than
        ' recursing into this one.
        Return CType(o1, StackelbergEnumerativeSolver) = CType(o2, StackelbergEnumerativeSolver)
    End Operator
    Public Shared Operator <>(o1 As StackelbergEnumerativeModelSolver, o2 As StackelbergEnumerativeModelSolver) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Serialize the object to the writer provided along with its type marker.
    ''' </summary>
    ''' <param name="typeTag">The system object that identifies the type.</param>
    ''' <param name="into">The node into which this item should be serialized.</param>
    ''' <param name="errLog">Problems should be reported to this Log.  If Nothing, a log should be created automatically.</param>
    ''' <returns>The log used (same as that provided, or created internally)</returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Only the model's GUID is written; Deserialize uses it to find the model in the system of
        ' systems.
        into.AddGuid("ModelID", myModel.GUID)
        Return errLog
    End Function

    ''' <summary>
    ''' De-serializes an item of the provided type from the data.
    ''' </summary>
    ''' <param name="typeTag">Identifies the title of the node.</param>
    ''' <param name="from">The uosNode containing the data for the object to accumulate.</param>
    ''' <param name="forVersion">The version of the application that serialized this (or close)</param>
    ''' <param name="errLog">Any problems are reported to this Log.   If Nothing, a log is created automatically.</param>
    ''' <returns>The errLog provided or created.</returns>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim modelID As Guid = ExtractGuid(from, "ModelID", StringID)
        ' The model must be resolved before the sub-objects below, because they are deserialized
        ' with myModel as context.
        ResolveReference(mySOS.Models, modelID, myModel, Me)
        'Handle sub-objects
        Dim node As IInputArchiveNode = from.FirstChildOfType(GetType(Evaluator), False)
        ' Assigning through the properties applies their type checks, so a serialized evaluator or
        ' assessor of the wrong kind throws.
        If Not node Is Nothing Then Evaluator = node.Deserialize(Of Evaluator)(typeTag, errLog, {myModel}).First
        node = from.FirstChildOfType(GetType(FitnessAssessor), False)
        If Not node Is Nothing Then FitnessAssessor = node.Deserialize(Of FitnessAssessor)(typeTag, errLog, {myModel}).First
        ' The recorded steps belong to the system of systems, so they are read against mySOS.
        node = from.FirstChildOfType(GetType(NewIterationDataSet), True)
        If Not node Is Nothing Then _solutions = node.Deserialize(Of NewIterationDataSet)(typeTag, errLog, mySOS).First
        Return errLog
    End Function

#End Region

#Region "Protected Methods"

    Protected Overridable Function CreateInitialSolution() As SOSUpgradeConfiguration
        ' The warm-start file is looked for in the data directory after environment variables in
        ' its path are expanded.
        Dim pth As String = ResolveEnvironmentVariables(DataDirectory)
        Dim solFile As String = Path.Combine(pth, "warm_start_stackelberg.dat")
        If File.Exists(solFile) Then
            Using stReader As New StreamReader(solFile)
                Dim solCfg As SOSUpgradeConfiguration = Nothing
                ' Lines are tried in order until one parses; a file with no usable line falls
                ' through to the random start.
                Do While solCfg Is Nothing AndAlso Not stReader.EndOfStream
                    Dim solTxt As String = stReader.ReadLine()
                    solCfg = ParseSolution(solTxt)
                Loop
                ' ParseSolution has already set _currVars to the parsed choices, so StepOne starts
                ' from them.
                If Not solCfg Is Nothing Then Return solCfg
            End Using
        End If
        Dim numVars As Integer = GetDesignSpaceMap().NumOptionVariables
        _currVars = New List(Of Double)(numVars)
        For i As Integer = 0 To numVars - 1
            ' Each variable gets a random choice from 0 to _ncs(i)-1 because the upper bound of
            ' Next is exclusive; a count of 3 yields 0, 1 or 2.
            _currVars.Add(_rng.Next(0, _ncs(i)))
        Next
        Return BuildUpgradeConfiguration(_currVars)
    End Function

    Protected Overridable Function ParseSolution(solTxt As String) As SOSUpgradeConfiguration
        Dim numVars As Integer = GetDesignSpaceMap().NumVariables
        solTxt = solTxt.Trim()
        'First go to the right part of the string -- the first term that isn't purely numeric or from the LEGIT_CHARS string
        Dim numGoodFrom As Double = 0
        Dim sep As String = ""
        ' Advances while each character is a digit or in LEGIT_CHARS and the prefix still parses
        ' as a Double, then takes the run up to the next such character as the separator. In
        ' "2;0;1" the prefix "2;" fails to parse at index 1, the inner loop stops at "0", and the
        ' separator becomes ";".
        For i As Integer = 0 To solTxt.Length - 1
            Dim c As Char = solTxt(i)
            If (Char.IsDigit(c) OrElse LEGIT_CHARS.IndexOf(c) <> -1) AndAlso Double.TryParse(solTxt.Substring(0, i + 1), numGoodFrom) Then Continue For
            'if we get here we're good to parse the string for the values; find the seperator, too.
            For j As Integer = i + 1 To solTxt.Length - 1
                c = solTxt(j)
                If Not Char.IsDigit(c) AndAlso LEGIT_CHARS.IndexOf(c) = -1 Then Continue For
                'if we get here then we just found the end of the seperator
                sep = solTxt.Substring(i, j - i)
                Exit For
            Next
            Exit For
        Next
        ' If no separator was found the line stays one piece, which fails the length check
        ' whenever more than one variable is expected; pieces beyond numVars are ignored.
        Dim vars As String() = solTxt.Split({sep}, StringSplitOptions.None)
        If vars.Length < numVars Then
            Return Nothing
        Else
            _currVars = New List(Of Double)(numVars)
            For i As Integer = 0 To numVars - 1
                Dim t As Integer = 0
                ' Each piece must parse as an Integer choice index, and one bad piece rejects the
                ' whole line.
                If Not Integer.TryParse(vars(i), t) Then Return Nothing Else _currVars.Add(CDbl(t))
            Next
            Return BuildUpgradeConfiguration(_currVars)
        End If
    End Function

    Protected Sub RecordSolution(ByVal sol As SOSUpgradeConfiguration, ByVal iteration As Integer)
        ' Each recorded step becomes one iteration entry holding a single configuration.
        Dim itData As New NewIterationData(mySOS, iteration, 1.0)
        itData.AddConfiguration(sol)
        _solutions.Add(itData)
    End Sub
    Protected Overridable Function BuildUpgradeConfiguration(upgList As IReadOnlyList(Of Double)) As SOSUpgradeConfiguration
        ' Builds a new system configuration on every call, so configurations kept in bestSOS or
        ' the results set are separate objects from later candidates.
        Dim upgConfig As SOSUpgradeConfiguration = New SOSUpgradeConfiguration(mySOS)
        Dim lstEx As New ListExtractor(upgList)
        ' The list holds this model's own variables alone, from 0 (Setup counts their choices in the
        ' model's map), not the range the model occupies among the whole design space's variables.
        Dim bounds As Pair(Of Integer, Integer) = MakePair(0, upgList.Count - 1)
        Dim cfg As ModelUpgradeConfiguration = ModelConfigurationFormulator.GetUpgradeConfiguration(lstEx, bounds.First, bounds.Second, myModel, upgConfig.SharedUpgrades, GetDesignSpaceMap(), Nothing)
        upgConfig(myModel) = cfg
        Return upgConfig
    End Function
#Region "IModelEntity"

    Private ReadOnly Property IModelEntity_SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

#End Region

#End Region

#End Region

#Region "Events"

#End Region

#Region "Private Methods"

#End Region

#Region "Shared Functions"

#End Region

#Region "Members"

    ''' <summary>
    ''' Number of the next step to record; Setup resets it to 0 and records the start there, and
    ''' each StepOne increments it after recording.
    ''' </summary>
    Private _currStep As Integer = 0

    ''' <summary>
    ''' Held as the model-specific type; only the FitnessAssessor setter and the constructors assign
    ''' it.
    ''' </summary>
    Private _ftnsAssessor As ModelFitnessAssessor

    ''' <summary>
    ''' Design space cached by Setup; while it is Nothing, the design space getters map one on
    ''' demand.
    ''' </summary>
    Private _dSpace As DesignSpace

    ''' <summary>
    ''' One entry per recorded step; replaced by Setup, and by Deserialize when the archive holds
    ''' results.
    ''' </summary>
    Private _solutions As NewIterationDataSet

    ''' <summary>
    ''' Current choice index per variable, held as Double to match the list the extractor reads; set
    ''' by the initial solution and replaced by each StepOne.
    ''' </summary>
    Dim _currVars As IList(Of Double)

    ''' <summary>
    ''' Cached by Setup from the model so StepOne computes violations only when hard limits exist.
    ''' </summary>
    Dim _hasHardLims As Boolean

    ''' <summary>
    ''' Source of the random start and the variable shuffles; created in Setup.
    ''' </summary>
    Dim _rng As Random

    ''' <summary>
    ''' Choice count per option variable, in the order Setup builds.
    ''' </summary>
    Dim _ncs As List(Of Integer)

#End Region


    '''<summary>Create a new model-based solver</summary>
    Public Sub New(forSOS As SystemOfSystems)
        ' Constructors taking only a system of systems leave the model, evaluator and assessor
        ' unset, so these must be assigned before Setup.
        MyBase.New("Stackelberg Enumerative Model Solver", forSOS)
        _solutions = New NewIterationDataSet(mySOS)
    End Sub
    Public Sub New(name As String, forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
        _solutions = New NewIterationDataSet(mySOS)
    End Sub
    '''<summary>Create a new model-based solver</summary>
    Public Sub New(forModel As Model)
        Me.New("Stackelberg Enumerative Model Solver", forModel)
    End Sub
    Public Sub New(name As String, forModel As Model)
        MyBase.New(name, forModel.SystemOfSystems)
        myModel = forModel
        ' Defaults: a basic evaluator assigned through the validating property, and a summing
        ' assessor with the default normalizer written to the field directly.
        Evaluator = New BasicModelEvaluator(myModel)
        _ftnsAssessor = New SummingModelFitnessAssessor(myModel, DefaultNormalizer)
        _solutions = New NewIterationDataSet(mySOS)
    End Sub
    Public Sub New(copy As StackelbergEnumerativeModelSolver, forModel As Model, Optional copyUID As Boolean = True)
        MyBase.New(copy, forModel.SystemOfSystems, copyUID)
        myModel = forModel
        ' The evaluator and assessor are cloned against the target model and the recorded steps
        ' against its system, so the copy is bound to forModel.
        If Not copy.Evaluator Is Nothing Then Evaluator = CType(copy.ModelEvaluator.Clone(forModel, copyUID), ModelEvaluator)
        If Not copy.FitnessAssessor Is Nothing Then _ftnsAssessor = CType(copy._ftnsAssessor.Clone(myModel, copyUID), ModelFitnessAssessor)
        _solutions = CType(copy._solutions.Clone(mySOS, copyUID), NewIterationDataSet)
    End Sub
    Public Sub New(copy As StackelbergEnumerativeModelSolver, Optional copyUID As Boolean = False)
        ' Copies onto the original's model; this overload defaults copyUID to False, while the
        ' model overload defaults it to True.
        Me.New(copy, copy.myModel, copyUID)
    End Sub
End Class
