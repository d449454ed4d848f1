' Runs a discrete steepest-descent search over the upgrade choices of one model inside a system of
' systems. Setup maps the model's design space, starts a fresh result set and empties the stored
' position. Each StepOne expands that position into a full coordinate list, asks MakeNextStep for
' the best neighbour and keeps the new position. It then records the chosen configuration and its
' fitness. MakeNextStep moves points with VectorAdd, which rounds and clamps them, and scores them
' with Evaluate, which builds an upgrade configuration and runs the model's evaluator and fitness
' assessor on it.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports System.IO
Imports System.Numerics

<TypeName("steepest descent model optimizer")>
Public Class SteepestDescentModelOptimizer
	Inherits SteepestDescent
	Implements IModelSolver

	''' <summary>
	''' Cached design space. Setup, StepOne, ReadInitialFile and VectorAdd fill it when it is
	''' Nothing, while GetDesignSpace maps a fresh one without caching it.
	''' </summary>
	Private _dSpace As DesignSpace

	''' <summary>
	''' One entry is added per step, holding that step's chosen configuration and its fitness.
	''' </summary>
	Private _solutions As NewIterationDataSet

	Protected WithEvents myModel As Model

	Private Property ModelEvaluator As ModelEvaluator

	''' <summary>
	''' The setter goes through the overriding Evaluator property, so the type check and the change
	''' notification run for interface callers too.
	''' </summary>
	Private Property IModelSolver_Evaluator As ModelEvaluator Implements IModelSolver.Evaluator
		Get
			Return ModelEvaluator
		End Get
		Set(value As ModelEvaluator)
			Evaluator = value
		End Set
	End Property

	Private Property ModelFitnessAssessor As ModelFitnessAssessor Implements IModelSolver.FitnessAssessor

	''' <summary>
	''' Current position stored sparsely: the key is a coordinate index and the value is a choice
	''' index, and zero coordinates are left out. For example, {0, 2, 0, 1} is stored as {1→2, 3→1}.
	''' </summary>
	Private _X As Dictionary(Of Integer, Double)

	Public Overrides ReadOnly Property TypeName As String
		Get
			Return Common.Util.UtilFuncs.GetTypeName(Of SteepestDescentModelOptimizer)(Me, "Name")
		End Get
	End Property

	Public ReadOnly Property Model As Model Implements IModelEntity.Model
		Get
			Return myModel
		End Get
	End Property

	Public Overrides ReadOnly Property AllData As IterationDataSet
		Get
			Return _solutions
		End Get
	End Property

	Public Overrides Sub RemoveCurrentData()
		' Only the results are cleared; the stored position and the cached design space stay.
		_solutions.Clear()
	End Sub

	Public Overrides Property Evaluator As Evaluator
		Get
			Return ModelEvaluator
		End Get
		Set(value As Evaluator)
			' Nothing passes the check and clears the evaluator; any non-Nothing value that is not
			' a ModelEvaluator throws.
			Dim modEval As ModelEvaluator = TryCast(value, ModelEvaluator)
			If value IsNot Nothing AndAlso modEval Is Nothing Then
				Throw New ApplicationError("A " & GetTypeAndIDString() & " requires a ModelEvaluator.  One of type """ &
										   value.GetType.Name & """ has been supplied.")
			End If
			' The old value is kept so OnChangedEvaluator receives it after the new one is in
			' place.
			Dim previous As ModelEvaluator = ModelEvaluator
			ModelEvaluator = modEval
			OnChangedEvaluator(previous)
		End Set
	End Property

	Public Overrides Property FitnessAssessor As FitnessAssessor
		Get
			Return ModelFitnessAssessor
		End Get
		Set(value As FitnessAssessor)
			Dim modFitAsr As ModelFitnessAssessor = TryCast(value, ModelFitnessAssessor)
			If value IsNot Nothing AndAlso modFitAsr Is Nothing Then
				Throw New ApplicationError("A " & GetTypeAndIDString() & " requires a ModelFitnessAssessor.  One of type """ &
										   value.GetType.Name & """ has been supplied.")
			End If
			Dim previous As ModelFitnessAssessor = ModelFitnessAssessor
			ModelFitnessAssessor = modFitAsr
			OnChangedFitnessAssessor(previous)
		End Set
	End Property

	Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New SteepestDescentModelOptimizer(Me, copyUID)
	End Function

	Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
		Return New SteepestDescentModelOptimizer(Me, forModel, copyUID)
	End Function

	Public Overloads Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
		' The model is found in the target system by resolving this model's GUID there.
		Dim forModel As Model = forSOS.Models(forSOS.ResolveID(myModel.GUID))
		Return New SteepestDescentModelOptimizer(Me, forModel, copyUID)
	End Function

	Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
		Return CheckAllResponseFunctionsInGroups(myModel, errLog)
	End Function

	''' <summary>A clone's groups find their functions again through this model's IDs.</summary>
	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()
		Dim m As Model = myModel
		' The base references are resolved first, then each of the three group collections against
		' the model's own ID lookup.
		ResolveResponseFunctionGroupReferences(m.Constraints, AddressOf m.ResolveID)
		ResolveResponseFunctionGroupReferences(m.NecessitationSuboptionDependencies, AddressOf m.ResolveID)
		ResolveResponseFunctionGroupReferences(m.ObviationSuboptionDependencies, AddressOf m.ResolveID)
	End Sub

	Public Overrides Function Setup(Optional errLog As Log = Nothing) As Log
		'Update run log configuration
		RunLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
		' Reset and Start run before the before-setup event, so handlers see a reset, started run.
		Reset()
		Start()
		RaiseBeforeSetupEvent()
		' CREATE SPACE OF POSSIBLE DECISIONS
		_dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)

		' Each setup replaces earlier results with a new set named after this optimizer's ID and
		' the current time.
		_solutions = New NewIterationDataSet(mySOS, $"Results of {StringID} @ {Date.Now}")
		Try
			' The descent starts at the first choice of every variable.
			_X = New Dictionary(Of Integer, Double)
		Catch ex As Exception
			errLog.AddEntry(LogCategories.Error, $"An exception of type ""{ex.GetType.FullName}"" was caught while setting up the " &
									   $"Steepest descent optimization problem.  The exception reads: " &
									   Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False), Nothing)
			' A failure here cancels the run instead of propagating the exception.
			SetCanceled()
		End Try

		RaiseAfterSetupEvent()
		' RunLog is set only for the duration of setup.
		RunLog = Nothing
		Return errLog
	End Function

	Protected Overrides Function StepOne(ByVal errLog As Log) As Boolean
		Dim dSpace = _dSpace
		If dSpace Is Nothing Then
			_dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
		End If
		' Dense vector of TotalVariables zeros, overlaid below with the sparse entries from _X.
		Dim startLoc As New List(Of Double)(dSpace.TotalVariables)
		For i As Integer = 0 To dSpace.TotalVariables - 1
			startLoc.Add(0)
		Next
		For Each upg In _X
			startLoc(upg.Key) = upg.Value
		Next
		Dim srtWithUC = MakeNextStep(startLoc)

		' Second holds the coordinates of the chosen point; First holds its evaluated
		' configuration.
		Dim srtLoc = srtWithUC.Second
		' _X is rebuilt from the chosen point, so the next step starts where this one ended.
		_X.Clear()
		For i As Integer = 0 To srtLoc.Count - 1
			If srtLoc(i) = 0 Then
				Continue For
			Else
				_X.Add(i, srtLoc(i))
			End If
		Next

		' When no neighbour wins, this is the fitness of the unchanged current point.
		Dim fitness = FitnessOf(srtWithUC.First)

		Dim newData As New NewIterationData(mySOS, CurrentStep, fitness)
		newData.AddConfiguration(srtWithUC.First)
		_solutions.Add(newData)
		' The descent ends once no neighbouring design improves on the current one.
		Return MyBase.StepOne(errLog) AndAlso Not srtLoc.SequenceEqual(startLoc)
	End Function


	''' <summary> The size of the solution space as an integer </summary>
	Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
		Dim desMap = _dSpace
		' A missing cache is filled with a fresh map that is not stored.
		If desMap Is Nothing Then desMap = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
		Return desMap.ComputeSizeOfSearchSpace()
	End Function


	Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
		' Indexing the design space by the model yields this model's map.
		Return GetDesignSpace()(myModel)
	End Function

	Public Overrides Function GetDesignSpace() As DesignSpace
		Dim dSpace = _dSpace
		If dSpace Is Nothing Then
			Return ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
		Else
			Return dSpace
		End If
	End Function

	Public Overrides Function CreateUpgradeConfig(extractor As IVariableExtractor, Optional desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
		Dim newSOSConfig As New SOSUpgradeConfiguration(mySOS)
		If desMap Is Nothing Then desMap = GetDesignSpace()
		newSOSConfig(myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration(extractor,
																					 desMap.TotalVariables,
																					 myModel,
																					 newSOSConfig.SharedUpgrades,
																					 desMap(myModel))

		Return newSOSConfig
	End Function

	Public Overloads Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
												  forVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)
		' Only the model's GUID is written here; Deserialize resolves it back to the model.
		into.AddGuid("ModelID", myModel.GUID)
		Return errLog
	End Function

	Public Overloads Overrides Function Deserialize(ByVal typeTag As Object, [from] As IInputArchiveNode,
													forVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, [from], forVersion, errLog)

		'Deserialize the model
		Dim solvingModelID = Common.Serialization.UtilFuncs.ExtractGuid([from], "ModelID", StringID)
		' The model is resolved before the evaluator and assessor, because both are deserialized
		' against myModel.
		UtilFuncs.ResolveReference(mySOS.Models, solvingModelID, myModel, Me)

		Dim evaluatorNode = [from].FirstChildOfType(GetType(Evaluator), False)
		' Assignment goes through the Evaluator property, so the type check and the change
		' notification apply.
		If evaluatorNode IsNot Nothing Then Evaluator = evaluatorNode.Deserialize(Of Evaluator)(typeTag, errLog, myModel).First

		Dim fitnessAsrNode = [from].FirstChildOfType(GetType(FitnessAssessor), False)
		If fitnessAsrNode IsNot Nothing Then FitnessAssessor = fitnessAsrNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, myModel).First

		Return errLog
	End Function

	''' <summary>
	''' One step of a discrete steepest descent: every variable is moved one choice down and one up,
	''' and the neighbour of highest fitness is taken if it beats <paramref name="from"/>.
	''' </summary>
	Protected Overridable Function MakeNextStep(ByVal from As List(Of Double)) As Pair(Of SOSUpgradeConfiguration, List(Of Double))
		' The current point is scored first, so a neighbour replaces it only with strictly higher
		' fitness. Each candidate is compared with the running best, so the result is the best
		' neighbour, and among ties the first one found.
		Dim best = Evaluate(from)
		Dim bestLoc = from
		For i As Integer = 0 To from.Count - 1
			' Unit vector along coordinate i. For example, i = 1 with three coordinates gives {0,
			' 1, 0}.
			Dim unit As New List(Of Double)(from.Count)
			For j As Integer = 0 To from.Count - 1
				unit.Add(If(i = j, 1.0, 0.0))
			Next
			For Each alpha In {-1.0, 1.0}
				Dim nextLoc = VectorAdd(from, unit, alpha)
				' Points that clamping leaves unchanged are skipped. For example, a coordinate at
				' 0 moved by −1 rounds to −1, is clamped back to 0 and equals from. Coordinates
				' outside this model's bounds are never moved, so they are skipped too.
				If nextLoc.SequenceEqual(from) Then Continue For
				Dim nextConfig = Evaluate(nextLoc)
				If FitnessOf(nextConfig) > FitnessOf(best) Then
					best = nextConfig
					bestLoc = nextLoc
				End If
			Next
		Next
		Return New Pair(Of SOSUpgradeConfiguration, List(Of Double))(best, bestLoc)
	End Function

	Protected Overridable Function BuildUpgradeConfiguration(ByVal upgList As IReadOnlyList(Of Double)) As SOSUpgradeConfiguration
		'Creates a new SOSUpgradeConfig and fills it with this model's upgrades
		Dim newSos As New SOSUpgradeConfiguration(mySOS)
		' The extractor reads the coordinates, and bounds First and Second give this model's index
		' range within the full list.
		Dim extractor = New ListExtractor(upgList)
		Dim dSpaceMap = GetDesignSpace()
		Dim bounds = dSpaceMap.Bounds(myModel)
		Dim modUpgConfig = ModelConfigurationFormulator.GetUpgradeConfiguration(
																 extractor, bounds.First, bounds.Second, myModel,
																 newSos.SharedUpgrades, GetDesignSpaceMap(), Nothing)
		newSos(myModel) = modUpgConfig
		Return newSos
	End Function

	Protected Overridable Function Evaluate(ByVal at As List(Of Double)) As SOSUpgradeConfiguration
		Dim sosUpgConfig = BuildUpgradeConfiguration(at)
		' Responses are computed before fitness is assessed, and both act on the same
		' configuration object, which is then returned.
		Evaluator.ComputeAllResponses(sosUpgConfig, RunLog)
		FitnessAssessor.AssessFitness(sosUpgConfig, ResponseFunctionGroups, RunLog)
		Return sosUpgConfig
	End Function

	Protected Function FitnessOf(ByVal sosConfig As SOSUpgradeConfiguration) As Double
		' Reads the value stored under "Overall Fitness" in the configuration.
		Return sosConfig($"Overall Fitness")
	End Function

	Protected Function ReadInitialFile(ByVal ifName As String) As List(Of Double)
		Dim returnMe As New List(Of Double)
		' Only the first line is used. Nothing is returned for a missing file, an empty file, or a
		' line with fewer fields than the model's variables.
		If Not File.Exists(ifName) Then Return Nothing

		If _dSpace Is Nothing Then
			_dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
		End If
		Dim desMap = GetDesignSpaceMap()
		Dim sr As New StreamReader(ifName)
		Dim firstLine As String = sr.ReadLine
		sr.Close()
		If firstLine Is Nothing Then Return Nothing

		' Split with no separator breaks on whitespace, so repeated spaces give empty fields.
		' Those count in the length check but are skipped when parsing. For example, "2  0 1"
		' gives [2, 0, 1].
		Dim splitLine() As String = firstLine.Split
		If splitLine.Length < desMap.NumVariables Then Return Nothing

		For Each element In splitLine
			If String.IsNullOrEmpty(element) Then Continue For
			' Double.Parse throws on a field that is not numeric.
			returnMe.Add(Double.Parse(element))
		Next

		Return returnMe
	End Function

	Private Function Derivative(ByVal at As List(Of Double), ByVal grad As List(Of Double), ByVal alpha As Double, Optional ByVal delta As Double = 0.0001) As Double
		' Central difference along grad at step alpha: (f(at+(α+δ)·grad) − f(at+(α−δ)·grad)) /
		' (2δ), with each point passed through VectorAdd's rounding and clamping.
		Dim PLUS = FitnessOf(Evaluate(VectorAdd(at, grad, alpha + delta)))
		Dim minus = FitnessOf(Evaluate(VectorAdd(at, grad, alpha - delta)))
		Return (PLUS - minus) / (2 * delta)
	End Function

	Private Function VectorAdd(ByVal from As List(Of Double), ByVal grad As List(Of Double), ByVal alpha As Double) As List(Of Double)
		Dim dSpace = _dSpace
		If dSpace Is Nothing Then
			_dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)
		End If
		Dim desMap = GetDesignSpaceMap()
		' Each of this model's coordinates is rounded to a choice index and kept within its
		' variable's choices; the other models' coordinates stay as they are.
		Dim bounds = GetDesignSpace().Bounds(myModel)
		Dim sum As New List(Of Double)(from)
		' The loop includes both ends of this model's range; j is the position within the model.
		For i As Integer = bounds.First To bounds.Second
			Dim j = i - bounds.First
			Dim numChoices = If(j < desMap.NumSingleChangeOptionVariables, desMap.TotalSingleOptionChoiceIndices(j), desMap.TotalMultiOptionChoiceIndices(j))
			' Math.Round rounds halves to even. Example: from(i)=2, alpha=1, grad(i)=1 with 3
			' choices gives round(3)=3, which is clamped to 2.
			sum(i) = Math.Min(Math.Max(Math.Round(from(i) + alpha * grad(i)), 0), numChoices - 1)
		Next
		Return sum

	End Function

	Private ReadOnly Property IModelEntity_SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
		Get
			Return mySOS
		End Get
	End Property

#Region "Construction"
	Public Sub New(ByVal forSOS As SystemOfSystems)
		MyBase.New("Steepest Descent Model Optimizer", forSOS)
		' This constructor sets no model, evaluator or fitness assessor.
		_solutions = New NewIterationDataSet(mySOS)
	End Sub

	Public Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
		MyBase.New(name, forSOS)
		_solutions = New NewIterationDataSet(mySOS)
	End Sub

	Public Sub New(ByVal forModel As Model)
		Me.New("Steepest Descent Model Optimizer", forModel)
	End Sub

	Public Sub New(name As String, ByVal forModel As Model)
		MyBase.New(name, forModel.SystemOfSystems)
		myModel = forModel
		_solutions = New NewIterationDataSet(mySOS)
		' Defaults are assigned through the properties, so their type checks and change
		' notifications run.
		Evaluator = New BasicModelEvaluator(forModel)
		FitnessAssessor = New SummingModelFitnessAssessor(forModel, DefaultNormalizer)
	End Sub

	Public Sub New(ByVal copy As SteepestDescentModelOptimizer, ByVal forModel As Model, Optional copyUID As Boolean = True)
		MyBase.New(copy, forModel.SystemOfSystems, copyUID)
		myModel = forModel

		' Results, evaluator and fitness assessor are cloned for the target model. They are
		' assigned to the backing properties directly, so no change notification is raised.
		If copy._solutions IsNot Nothing Then _solutions = copy._solutions.Clone(mySOS, copyUID)

		If copy.ModelEvaluator IsNot Nothing Then ModelEvaluator = copy.ModelEvaluator.Clone(myModel, copyUID)
		If copy.ModelFitnessAssessor IsNot Nothing Then ModelFitnessAssessor = copy.ModelFitnessAssessor.Clone(myModel, copyUID)
	End Sub

	Public Sub New(ByVal copy As SteepestDescentModelOptimizer, Optional copyUID As Boolean = False)
		' Copies for the same model and defaults copyUID to False, unlike the overload it calls,
		' which defaults to True.
		Me.New(copy, copy.myModel, copyUID)
	End Sub

#End Region
End Class
