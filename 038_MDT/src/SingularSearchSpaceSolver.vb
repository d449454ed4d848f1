' Provides an abstract solver base for a system of systems whose search space is reported as
' exactly one candidate. It holds an SOS evaluator and an SOS fitness assessor, and it rejects
' evaluators and assessors of any other type. Setup resets the step counter, creates a new results
' set, starts the base, and maps the design space between the before-setup and after-setup events.
' TakeDown runs the matching events and then finishes the base. Subclasses record their progress
' through Solutions and SetCurrentStep. Serialization adds the random seed, and deserialization
' also restores a results set if the archive holds one.
Option Explicit On

Imports DRANONO
Imports Numerics = System.Numerics
Imports Common.Logging
Imports Common.Serialization
Imports Common.Exceptions

<Common.Util.TypeName("singular search space solver")>
Public MustInherit Class SingularSearchSpaceSolver
  Inherits SolverInterface
  Implements ISOSSolver, IMDTSolver

  ''' <summary>
  ''' Archive key for RandomSeed; Serialize and Deserialize must use the same tag or the seed reads
  ''' back as its default of 0.
  ''' </summary>
  Private Const RNG_TAG = "RandomSeed"

  ''' <summary>
  ''' Stays Nothing until Setup or Deserialize assigns it, so RemoveCurrentData and AllData assume
  ''' one of those has run.
  ''' </summary>
  Private _solutions As NewIterationDataSet
  ''' <summary>
  ''' Setup resets this to 0, and only SetCurrentStep changes it afterwards.
  ''' </summary>
  Private _currStep As Integer = 0
  Public Property RandomSeed As UInteger = 0
  ''' <summary>
  ''' Only GetDesignSpace assigns this, so the mapping is computed once per instance and then
  ''' reused.
  ''' </summary>
  Private _dSpace As DRANONO.DesignSpace = Nothing

  ''' <summary>
  ''' The base-typed properties and the ISOSSolver properties share these backing fields.
  ''' </summary>
  Private _evaluator As SOSEvaluator
  Private _ftnsAssessor As SOSFitnessAssessor

  Protected Enum ERRS
    SPACE_NOT_SINGULAR
  End Enum

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SingularSearchSpaceSolver)(Me, "Name")
    End Get
  End Property

  Public Overrides ReadOnly Property AllData As IterationDataSet
    Get
      Return _solutions
    End Get
  End Property

  Public Overrides Sub RemoveCurrentData()
    _solutions.Clear()
  End Sub

  Public Overrides Property Evaluator As Evaluator
    Set(value As Evaluator)
      Dim neweval = TryCast(value, SOSEvaluator)
      ' TryCast gives Nothing for a wrong type, so the error is raised only when a non-null value
      ' fails the cast; assigning Nothing is allowed and clears the evaluator.
      If value IsNot Nothing AndAlso
         neweval Is Nothing Then
        Throw New ApplicationError("A " & GetTypeAndIDString() & " requires an SOSEvaluator.  One of type """ & value.GetType().Name & """ has been supplied.")
      End If

      Dim previous As SOSEvaluator = _evaluator
      _evaluator = neweval

      ' Runs after the field is replaced, passing the old evaluator, including when the new value
      ' is Nothing.
      OnChangedEvaluator(previous)
    End Set
    Get
      Return _evaluator
    End Get
  End Property

  Public Overrides Property FitnessAssessor As FitnessAssessor
    Set(value As FitnessAssessor)
      Dim newFA = TryCast(value, SOSFitnessAssessor)
      If value IsNot Nothing AndAlso
         newFA Is Nothing Then
        Throw New ApplicationError("A " & GetTypeAndIDString() & " requires an SOSFitnessAssessor.  One of type """ & value.GetType().Name & """ has been supplied.")
      End If

      Dim previous As SOSFitnessAssessor = _ftnsAssessor
      _ftnsAssessor = newFA

      OnChangedFitnessAssessor(previous)
    End Set
    Get
      Return _ftnsAssessor
    End Get

  End Property

  Private Property ISOSSolver_Evaluator As SOSEvaluator Implements ISOSSolver.Evaluator
    Set(value As SOSEvaluator)
      ' Goes through the public setter so the type check and the change notification still run.
      Evaluator = value
    End Set
    Get
      Return _evaluator
    End Get
  End Property

  Private Property ISOSSolver_FitnessAssessor As SOSFitnessAssessor Implements ISOSSolver.FitnessAssessor
    Set(value As SOSFitnessAssessor)
      FitnessAssessor = value
    End Set
    Get
      Return _ftnsAssessor
    End Get
  End Property

  Public Overrides Function ComputeSolutionSpaceSize() As Numerics.BigInteger
    Return 1
  End Function

  Public Overrides Function GetDesignSpace() As DRANONO.DesignSpace
    ' mySOS comes from the base class and must be set before the first call.
    If _dSpace Is Nothing Then _dSpace = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
    Return _dSpace
  End Function

  Public Overloads Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
    Return MyBase.CheckAllResponseFunctionsInGroups(mySOS, errLog)
  End Function

  Public Overrides ReadOnly Property CurrentStep As Integer
    Get
      Return _currStep
    End Get
  End Property

  Public Overrides Function Setup(Optional errLog As Log = Nothing) As Log
    _currStep = 0

    ' Each Setup discards earlier results; the new set's label combines StringID and the current
    ' local time.
    _solutions = New NewIterationDataSet(mySOS,
                                      "Results of " & Me.StringID & " @ " & DateTime.Now.ToString())

    MyBase.Reset()
    MyBase.Start()

    RaiseBeforeSetupEvent()
    ' Mapping here, between the two events, means handlers of the after-setup event see a
    ' populated design space.
    GetDesignSpace()
    RaiseAfterSetupEvent()

    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  Public Overrides Function TakeDown(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.TakeDown(errLog)

    ' Captured once so both take-down events receive the same step value.
    Dim currStep = Me.CurrentStep

    RaiseBeforeTakeDownEvent(currStep)
    RaiseAfterTakeDownEvent(currStep)

    ' Finish is called last, after the base TakeDown and both events.
    MyBase.Finish()
    Return errLog
  End Function

  Public Sub LoadTechnologyOptions(intoSite As Site) Implements IMDTSolver.LoadTechnologyOptions
    MDT.UtilFuncs.LoadAllTechnologyOptions(intoSite)
  End Sub

  Public Sub LoadDependencies(intoSite As Site) Implements IMDTSolver.LoadDependencies
    MDT.UtilFuncs.LoadAllDependencies(intoSite)
  End Sub

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)

    into.AddUInt32(RNG_TAG, RandomSeed)

    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

    ' A missing seed falls back to 0 rather than failing.
    RandomSeed = Common.Serialization.UtilFuncs.ExtractUInt32(from, RNG_TAG, 0, errLog, GUID.ToString(), "")

    ' When no results node exists, _solutions keeps its current value; when one exists, only the
    ' first deserialized set is used.
    Dim dataNode As IInputArchiveNode = from.FirstChildOfType(GetType(NewIterationDataSet), True)
    If dataNode IsNot Nothing Then
      _solutions = dataNode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, mySOS).First
    End If

    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    ' The SOS constraint groups resolve IDs against the SOS itself, while each selected model's
    ' groups resolve against that model.
    Me.ResolveResponseFunctionGroupReferences(mySOS.Constraints, AddressOf mySOS.ResolveID)

    For Each mdl As Model In mySOS.SelectedModels
      Me.ResolveResponseFunctionGroupReferences(mdl.Constraints, AddressOf mdl.ResolveID)
    Next
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    'If the superclass reported an error, then certainly the base SOS class's references resolved, as it has higher scope.

    Return errLog
  End Function

  Protected ReadOnly Property Solutions As NewIterationDataSet
    Get
      Return _solutions
    End Get
  End Property

  Protected Sub SetCurrentStep(value As Integer)
    _currStep = value
  End Sub

#Region " Constructors "

  Protected Sub New(forSOS As SystemOfSystems)
    ' Uses a basic evaluator and a summing fitness assessor with the default normalizer.
    Me.New(forSOS,
           New BasicSOSEvaluator(forSOS),
           New SummingFlatSOSFitnessAssessor(forSOS, SolverInterface.DefaultNormalizer))
  End Sub

  Protected Sub New(forSOS As SystemOfSystems, evaler As Evaluator, ftnsAssessor As FitnessAssessor)
    MyBase.New("Singular Search Space Solver", forSOS)

    ' Assigned through the properties so the type checks and the change callbacks apply.
    Me.Evaluator = evaler
    Me.FitnessAssessor = ftnsAssessor
  End Sub

  'Copy Constructor
  Protected Sub New(copy As SingularSearchSpaceSolver, Optional copyUID As Boolean = False)
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub

  Protected Sub New(copy As SingularSearchSpaceSolver, forSOS As SystemOfSystems, Optional copyUID As Boolean = False)
    MyBase.New(copy, forSOS, copyUID)

    ' The copy clones the evaluator and assessor for the target SOS and sets the fields directly,
    ' so no change callbacks run; the results, step, design space and RandomSeed are not copied
    ' here.
    If copy._evaluator IsNot Nothing Then
      _evaluator = copy._evaluator.Clone(forSOS, copyUID)
    End If
    If copy._ftnsAssessor IsNot Nothing Then
      _ftnsAssessor = copy._ftnsAssessor.Clone(forSOS, copyUID)
    End If
  End Sub

#End Region 'Constructors

End Class
