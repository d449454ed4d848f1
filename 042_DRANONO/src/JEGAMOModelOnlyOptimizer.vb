' Adapts the SOLLENIX multi-objective genetic optimizer to a single model. It maps the model's
' design space, turns each design vector into an upgrade configuration, and evaluates and scores
' that configuration. It then writes the objectives and constraint values back into the design and
' records populations into an iteration dataset. The abstract base holds the model reference, its
' model-specific evaluator and fitness assessor, and the model's serialization. The derived class
' adds caching of the design space, batch evaluation, injection of extra designs produced during
' evaluation, and healing of dependency violations. Setup must run before optimization, because it
' fills the cached space and resets the results dataset.
Option Strict On
Imports TMO.MathFuncs
Imports Common.MathFuncs


#If TMO Then
Imports Common.Collections
Imports SOLLENIXWrap.IterativeLambdaExpressions
Imports SOLLENIX.FrontEnd.Managed
Imports Common
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Serialization.xml
Imports Common.Util


Imports SOLLENIXWrap
Imports SOLLENIX.Framework
Imports SOLLENIX.Algorithms.Implementations
Imports SOLLENIX.FrontEnd.Managed.MSolution

<TypeNameAttribute("SOLLENIX multi-objective model only optimizer")>
Public Class JEGAMOModelOnlyOptimizer
	Inherits JEGAMOModelOptimizer


	Public Overrides ReadOnly Property TypeName As String
		Get
			Return GetTypeName(Me, "Name")
		End Get
	End Property

	Public Overrides Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
		Return New JEGAMOModelOnlyOptimizer(Me, forModel, copyUID:=copyUID)
	End Function

	''' <summary>
	''' The copy is bound to whichever model in the target system of systems resolves from this
	''' optimizer's model GUID, so the clone works on the counterpart model rather than on the
	''' original.
	''' </summary>
	Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
		Dim realModel As Model
		realModel = forSOS.Models(forSOS.ResolveID(Model.GUID))
		Return New JEGAMOModelOnlyOptimizer(Me, realModel, copyUID:=copyUID)
	End Function


	''' <summary>
	''' Uses the cached space after Setup; before Setup it maps the complete space on the fly
	''' without storing it, so repeated calls remap each time.
	''' </summary>
	Public Overrides Function ComputeSolutionSpaceSize() As System.Numerics.BigInteger

		Dim dSpace As DesignSpace = _dSpace
		If dSpace Is Nothing Then dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)

		Return dSpace.ComputeSizeOfSearchSpace()

	End Function

	''' <summary>
	''' Returns the cached space when Setup has run; otherwise it maps a fresh complete space for
	''' the model on every call and does not keep it.
	''' </summary>
	Public Overrides Function GetDesignSpace() As DesignSpace

		Dim dSpace As DesignSpace = _dSpace
		If dSpace Is Nothing Then
			dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(Me.myModel)
		End If

		Return dSpace

	End Function

	''' <summary>
	''' Builds a system-wide configuration holding only this model's entry, decoded from the
	''' extractor using the total variable count and this model's slice of the given or default
	''' design space.
	''' </summary>
	Public Overrides Function CreateUpgradeConfig(ByVal extractor As IVariableExtractor, Optional ByVal desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
		Dim soscfg As New SOSUpgradeConfiguration(MySOS)
		If desMap Is Nothing Then desMap = GetDesignSpace()
		soscfg(MyModel) = TMO.ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, desMap.TotalVariables, MyModel, soscfg.SharedUpgrades, desMap(MyModel))
		Return soscfg
	End Function

	''' <summary>
	''' Order matters here: the design space is cached first so that later reads of _dSpace (for
	''' example in LoadProblemConfiguration) see it. The results dataset is replaced by a new,
	''' timestamp-named one, so earlier results are dropped. History length is copied across because
	''' a new dataset does not inherit it.
	''' </summary>
	Public Overrides Function Setup(Optional errLog As Log = Nothing) As Log
		_dSpace = ModelConfigurationFormulator.MapCompleteDesignSpace(Me.myModel)
		_Solutions = New NewIterationDataSet(MySOS, "Results of " & StringID & " @ " & Date.Now.ToString())
		_Solutions.HistoryLength = HistoryLength
		Return MyBase.Setup(errLog)
	End Function

#Region "Optimize Methods And Helpers"

	''' <summary>
	'''     overridden sollenix evaluation function in order to give extra details if an error occurs
	''' </summary>
	''' <param name="des"> The design to evaluate. </param>
	''' <returns> true if successful, false if re-evaluation is desired. </returns>
	''' <remarks> </remarks>
       Public Overrides Function Evaluate(ByVal des As MDesign, ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean
           ' A tag already on the design means it was evaluated before, so the whole response
           ' block is skipped and only local search runs.
           Dim isoscfg As SOSUpgradeConfiguration = TryCast(des.GetTag(), SOSUpgradeConfiguration)
           Try
               If isoscfg Is Nothing Then
                   Dim rfs As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = ResponseFunctionGroups
                   ' Unpacks the design's variables into this model's upgrade configuration;
                   ' ComputeAllResponses returns a pair whose Second member lists extra
                   ' configurations spawned during evaluation.
                   isoscfg = BuildUpgradeConfiguration(des)
                   Dim newSols As Common.Collections.List(Of SOSUpgradeConfiguration) = Evaluator.ComputeAllResponses(isoscfg, RunLog).Second
                   FitnessAssessor.AssessFitness(isoscfg, rfs, RunLog)
                   des.SetTag(isoscfg)
                   ' Objective index i matches the i-th response function group, the same order in
                   ' which LoadProblemConfiguration registers the objectives.
                   For i As Integer = 0 To rfs.Count - 1
                       des.SetObjective(CUInt(i), isoscfg(rfs(i).GetTypeAndIDString()))
                   Next
                   SOLLENIXInterface.RecordConValues(myModel, des, isoscfg(myModel), 0, _hardConCt)
                   If Not newSols Is Nothing Then
                       ' Works as a queue: each extra configuration is taken from the front, and
                       ' any further configurations it spawns are appended, so chains of spawned
                       ' solutions are all evaluated before the loop ends.
                       While newSols.Count > 0
                           Dim sol As SOSUpgradeConfiguration = newSols(0)
                           newSols.RemoveAt(0)
                           Dim further As Common.Collections.List(Of SOSUpgradeConfiguration) = Evaluator.ComputeAllResponses(sol, RunLog).Second
                           If Not further Is Nothing Then newSols.AddRange(further)
                           FitnessAssessor.AssessFitness(sol, ResponseFunctionGroups, RunLog)
                           ' Each spawned configuration becomes a new design cloned from the
                           ' current one, with its variables overwritten in order from the
                           ' configuration's upgrade list, starting at index 0. It is then handed
                           ' to SOLLENIX through the injections list.
                           Dim newdes As MDesign = MDesign.Create(des)
                           Dim upgrds As Common.Collections.IList(Of Double) = SOSConfigurationFormulator.GetUpgradeList(sol, GetDesignSpace(), Nothing)
                           Dim index As UInt64 = 0
                           For Each itm As Double In upgrds
                               newdes.SetVariable(index, itm)
                               index += 1UL
                           Next
                           newdes.SetTag(sol)
                           For i As Integer = 0 To rfs.Count - 1
                               newdes.SetObjective(CUInt(i), sol(rfs(i).GetTypeAndIDString()))
                           Next
                           SOLLENIXInterface.RecordConValues(myModel, newdes, sol(myModel), 0, _hardConCt)
                           injections.Add(newdes)
                       End While
                   End If
               End If
               ' Runs for every design that gets here, whether it was evaluated just now or
               ' carried a tag from before.
               Me.PerformLocalSearch(isoscfg, des, GetDesignSpaceMap(), injections, _hardConCt)
               Return True
           Catch ex As Exception
               Dim entry As LogEntry = RunLog.AddEntry(LogCategories.Error, "Exception of type " & ex.GetType().FullName & " was caught while evaluating design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True) & """" & Environment.NewLine & "The associated design will be considered ill-conditioned by SOLLENIX and discarded.", Nothing)
               ' Attaches the design's index list and the configuration, which may be Nothing if
               ' decoding failed, to the log entry so the failing design can be inspected.
               ' Returning False makes SOLLENIX treat the design as ill-conditioned.
               entry.UserData = MakePair(SOLLENIXInterface.BuildIndexList(des), isoscfg)
               Return False
           End Try
       End Function

       Public Overridable Sub HealSolution(ByVal des As MDesign, ByVal toHeal As SOSUpgradeConfiguration, ByVal injections As System.Collections.Generic.List(Of MDesign))
           ' Returns at once when the configuration has no suboption dependency violations, so
           ' healing costs nothing for valid designs.
           If Not toHeal.HasSuboptionDependencyViolations(False, True) Then Return
           ' The healer is created on first use and reused afterwards, so its random seed and
           ' design space are fixed by the first call.
           If _healer Is Nothing Then
               _healer = New BinExpressionTreeHealer(RandomSeed, SystemOfSystems, GetDesignSpace())
           End If
           Dim fixed As SOSUpgradeConfiguration = _healer.Heal(toHeal)
           ' A healer result of Nothing, or the same instance back, means no repair was produced,
           ' and nothing is injected.
           If fixed Is Nothing OrElse fixed Is toHeal Then Return
           Dim rfs As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = ResponseFunctionGroups
           Dim newSols As Common.Collections.List(Of SOSUpgradeConfiguration) = Evaluator.ComputeAllResponses(fixed, RunLog).Second
           FitnessAssessor.AssessFitness(fixed, rfs, RunLog)
           Dim upgrds As Common.Collections.IList(Of Double) = SOSConfigurationFormulator.GetUpgradeList(fixed, GetDesignSpace(), Nothing)
           ' The repaired configuration is encoded into a new design the same way as in Evaluate,
           ' then injected and locally searched.
           Dim newdes As MDesign = MDesign.Create(des)
           Dim index As UInt64 = 0
           For Each itm As Double In upgrds
               newdes.SetVariable(index, itm)
               index += 1UL
           Next
           newdes.SetTag(fixed)
           For i As Integer = 0 To rfs.Count - 1
               newdes.SetObjective(CUInt(i), fixed(rfs(i).GetTypeAndIDString()))
           Next
           SOLLENIXInterface.RecordConValues(Me.myModel, newdes, fixed(Me.myModel), 0, Me.HardConstraintCount)
           injections.Add(newdes)
           Me.PerformLocalSearch(fixed, newdes, Me.GetDesignSpaceMap(), injections, Me.HardConstraintCount)
           ' Because newdes already carries its tag, this call skips response computation in
           ' Evaluate and goes straight to another local search on the injected design.
           Me.Evaluate(newdes, injections)
       End Sub

	''' <summary>
	''' 	New sollenix evaluation function which optimizes the evaluations and assessments of multiple designs over what
	''' 	Is available by the single design API
	''' </summary>
	''' <param name="designs"> The list of designs to be evaluated and assessed. </param>
	''' <returns> true if all evaluate successfully.  Designs that cannot be evaluated are flagged as ill conditioned. </returns>
	''' <remarks> </remarks>
       Public Overrides Function SOLLENIXEvaluate(ByVal designs As DesignVector, ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean
           ' Collects only the designs that had no configuration yet, so already-evaluated designs
           ' are not recomputed in the batch call.
           Dim upgrds As New Common.Collections.List(Of SOSUpgradeConfiguration)(designs.Count)
           Try
               Dim ok As Boolean = True
               'Make sure we have evaluated all designs (evaluation is potentially more performance efficient when dealing with many designs)
               For i As Integer = 0 To designs.Count - 1
                   Dim des As MDesign = designs(i)
                   Dim upgrd As SOSUpgradeConfiguration = TryCast(des.GetTag(), SOSUpgradeConfiguration)
                   If upgrd Is Nothing Then
                       'We need to generate the upgrade and perhaps re-evaluate this design.
                       upgrd = BuildUpgradeConfiguration(des)
                       upgrds.Add(upgrd)
                       ' Tagging happens before evaluation so the second pass can read every
                       ' configuration back from its design; the batch computation fills in the
                       ' tagged objects.
                       des.SetTag(upgrd)
                   End If
               Next

               Dim rfgs As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = ResponseFunctionGroups

               ' The batch overloads of ComputeAllResponses and AssessFitness are called once for
               ' all new configurations instead of once per design.
               If upgrds.Count > 0 Then
                   Me.Evaluator.ComputeAllResponses(upgrds, RunLog)
                   FitnessAssessor.AssessFitness(upgrds, rfgs, RunLog)
               End If

               For i As Integer = 0 To designs.Count - 1
                   Dim des As MDesign = designs(i)
                   Dim upgrd As SOSUpgradeConfiguration = TryCast(des.GetTag(), SOSUpgradeConfiguration)
                   ' Every design should carry a tag after the first pass, so a missing one is
                   ' treated as an internal error and ends the whole batch through the catch
                   ' block.
                   If upgrd Is Nothing Then Throw New ApplicationError("Unable to extract upgrade configuration from supposedly evaluated design.")
                   Dim modUpgrd As ModelUpgradeConfiguration = upgrd(Me.myModel)
                   ' A design whose model configuration produced no responses is flagged
                   ' ill-conditioned and makes the method return False, but the loop continues so
                   ' the other designs still get their objectives.
                   If Not modUpgrd.HasResponses() Then
                       des.SetIllconditioned(True)
                       ok = False
                   Else
                       For j As Integer = 0 To rfgs.Count - 1
                           des.SetObjective(CUInt(j), upgrd(rfgs(j).GetTypeAndIDString()))
                       Next
                       SOLLENIXInterface.RecordConValues(Me.myModel, des, modUpgrd, 0, _hardConCt)
                   End If
               Next
               Return ok
           Catch ex As Exception
               Dim entry As LogEntry = RunLog.AddEntry(LogCategories.Error, "Exception of type " & ex.GetType().FullName & " was caught while evaluating design reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, True) & """" & Environment.NewLine & "The associated design will be considered ill-conditioned by SOLLENIX and discarded.", Nothing)
               ' Any exception fails the whole batch; unlike Evaluate, no design data is attached
               ' to the log entry.
               Return False
           End Try
       End Function


#End Region


	Public Overrides ReadOnly Property AllData As IterationDataSet
		Get
			Return _Solutions
		End Get
	End Property

	Public Overrides Sub RemoveCurrentData()
		' Only the recorded iteration data is cleared; the cached design space and the hard
		' constraint count are kept.
		Me._Solutions.Clear()
	End Sub

	Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New JEGAMOModelOnlyOptimizer(Me, copyUID:=copyUID)
	End Function

	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
		' The base checks run first, and this check adds to the same log.
		errLog = MyBase.VerifyUsability(errLog)

		Dim sloppy As Boolean = False
		' The model must have at least one selected local technology option, since those options
		' form the variables being optimized.
		If Me.myModel.SelectedLocalTechnologyOptions.Count = 0 AndAlso Not sloppy Then errLog.AddEntry(LogCategories.Error, Common.Util.UtilFuncs.FirstCharUpper(Me.myModel.GetTypeAndIDString()) & " has no selected technology upgrade options or variables.  Therefore it cannot be optimized.  Please add technology options and try again.", Nothing)

		Return errLog
	End Function


	Protected Overrides Sub Dispose(disposing As Boolean)
		' The dataset is disposed only once and only on an explicit dispose, while the flag is set
		' either way so a later call skips the disposal.
		If Not Me._disposedValue AndAlso disposing Then
			Me._Solutions.Dispose()
		End If
		Me._disposedValue = True
		MyBase.Dispose(disposing)
	End Sub


	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

		Dim snode As IInputArchiveNode
		snode = from.FirstChildOfType(GetType(NewIterationDataSet), True)
		' When the archive holds no iteration dataset node, the dataset built by the constructor
		' is kept. The history length is applied in both cases.
		If Not snode Is Nothing Then _Solutions = snode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, MySOS).First
		_Solutions.HistoryLength = HistoryLength

		Return errLog
	End Function


#Region "Other Methods"


	Protected ReadOnly Property HardConstraintCount As Integer
		Get
			Return _hardConCt
		End Get
	End Property

	''' <summary>
	''' Decodes only this model's slice of the design vector, using the index bounds for the model
	''' in the design space, and stores the result as the model's entry in a new system-wide
	''' configuration.
	''' </summary>
	Protected Overrides Function BuildUpgradeConfiguration(ByVal extractor As IVariableExtractor) As SOSUpgradeConfiguration

		Dim result As New SOSUpgradeConfiguration(MySOS)
		Dim desmap As DesignSpace = GetDesignSpace()

		'Need to just use the static space.
		'Also, if a dynamic space were given, we would otherwise replace it!

		Dim bounds As Pair(Of Integer, Integer) = desmap.Bounds(MyModel)
		Dim modcfg As ModelUpgradeConfiguration = TMO.ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, bounds.First, bounds.Second, MyModel, result.SharedUpgrades, GetDesignSpaceMap(), Nothing)
		result(MyModel) = modcfg

		Return result

	End Function

	''' <summary>
	''' 	Handles loading the design space and the desired response group outputs.
	''' </summary>
	''' <param name="config"> The configuration which is to be loaded up. </param>
	''' <remarks> The average usage will be in loading the design space. </remarks>
	Protected Overrides Function LoadProblemConfiguration(ByVal config As MProblemConfig) As Boolean
		' Each response function group is registered as a maximize objective, in the same order
		' that Evaluate and SOLLENIXEvaluate use when setting objective indices.
		For Each resp As ResponseFunctionGroup In ResponseFunctionGroups
			config.AddNonlinearMaximizeObjective(resp.StringID)
		Next

		'load up the design space.
		LoadVariables(config, _dSpace)
		' The returned count is kept so RecordConValues can tell how many constraint values to
		' write for each design.
		_hardConCt = SOLLENIXInterface.LoadHardConstraints(myModel, config)

		Return MyBase.LoadProblemConfiguration(config)
	End Function

	''' <summary>
	''' 	Loads up the current set of best designs into the solutions dataset
	''' </summary>
	Protected Overrides Sub RecordBests()
		'Only add those designs currently in the population to the iteration data
		RecordSolutions(Algorithm.GetCurrentSolution(), -1)
	End Sub

	''' <summary>
	''' An empty vector records nothing. An iteration of -1 means the current step. Solutions
	''' without a tag are rebuilt and evaluated with no log, and a configuration GUID already added
	''' to this iteration is skipped, so each configuration appears once per iteration.
	''' </summary>
	Protected Sub RecordSolutions(ByVal solVec As SolutionVector, Optional ByVal iteration As Integer = -1)
		If solVec.Count = 0 Then Return
		If iteration = -1 Then iteration = CurrentStep
		'add a new iteration data and set desired engine query parameters
		Dim itrdat As New NewIterationData(MySOS, iteration, 1.0)
		For Each sol As MSolution In solVec
			Dim cfg As SOSUpgradeConfiguration = TryCast(sol.GetTag(), SOSUpgradeConfiguration)
			If cfg Is Nothing Then
				cfg = BuildUpgradeConfiguration(sol)
				Me.Evaluator.ComputeAllResponses(cfg, Nothing)
				FitnessAssessor.AssessFitness(cfg, ResponseFunctionGroups, Nothing)
			End If
			If Not itrdat.Configurations.ContainsKey(cfg.GUID) Then
				itrdat.AddConfiguration(cfg)
			End If
		Next
		' An iteration is appended to the dataset only if it gathered at least one configuration.
		If itrdat.Configurations.Count > 0 Then _Solutions.Add(itrdat)
	End Sub

       Protected Overrides Property FinalSolutions As SolutionVector
           Get
               Return MyBase.FinalSolutions
           End Get
           Set(ByVal value As SolutionVector)
               MyBase.FinalSolutions = value
               ' Final solutions are recorded one step past the current one, so with CurrentStep
               ' at 50 they are stored as iteration 51, after the last population recorded by
               ' RecordBests.
               Me.RecordSolutions(Me.FinalSolutions, Me.CurrentStep + 1)
           End Set
       End Property
#End Region


	Private Sub LoadObjective(ByVal forRF As ResponseFunction, ByVal respData As ResponseData, ByVal into As MProblemConfig)
		LoadObjective(forRF, respData.Objective, into)
	End Sub

	''' <summary>
	''' The objective label joins the owner's and the response function's string IDs with " - ". An
	''' improvement type other than the three handled adds no objective, and the target value is
	''' used only for seek-value objectives.
	''' </summary>
	Private Sub LoadObjective(ByVal forRF As ResponseFunction, ByVal obj As Double, ByVal into As MProblemConfig)
		If forRF.ImprovementType = ImprovementType.MAXIMIZE Then
			into.AddNonlinearMaximizeObjective(forRF.Owner.StringID & " - " & forRF.StringID)
		ElseIf forRF.ImprovementType = ImprovementType.MINIMIZE Then
			into.AddNonlinearMinimizeObjective(forRF.Owner.StringID & " - " & forRF.StringID)
		ElseIf forRF.ImprovementType = ImprovementType.SEEK_VALUE Then
			into.AddNonlinearSeekValueObjective(forRF.Owner.StringID & " - " & forRF.StringID, obj)
		End If
	End Sub

#Region "Member Fields And Properties"
       Private _dSpace As DesignSpace
       Private _solutions As NewIterationDataSet
	''' <summary>
	''' Number of hard constraints loaded into the problem configuration; it stays 0 until
	''' LoadProblemConfiguration runs.
	''' </summary>
	Private _hardConCt As Integer = 0
	Private _healer As BinExpressionTreeHealer = Nothing
	Private _disposedValue As Boolean
#End Region

#Region "Member Event Handlers"
	''' <summary>
	''' Keeps the dataset's history length in step with the optimizer's setting after construction;
	''' Setup and Deserialize set it directly because they replace the dataset.
	''' </summary>
	Private Sub me_ChangedHistoryLength(ByVal sender As SOLLENIXInterface, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Integer)) Handles Me.ChangedHistoryLength
		Me._Solutions.HistoryLength = args.NewValue
	End Sub

#End Region

#Region "Construction Copy and Cloning"

	''' <summary>
	''' Builds an optimizer with no model, evaluator or assessor, for use before deserialization
	''' fills them in.
	''' </summary>
	Public Sub New(ByVal forSOS As SystemOfSystems)
		MyBase.New("SOLLENIX Multi-Objective Model Optimizer", forSOS)
		_solutions = New NewIterationDataSet(MySOS)
	End Sub

       Public Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
           MyBase.New(name, forSOS)
           _solutions = New NewIterationDataSet(MySOS)
       End Sub

       Public Sub New(ByVal forModel As Model)
           Me.New("SOLLENIX Multi-Objective Model Optimizer", forModel)
       End Sub

       ''' <summary>
       ''' A model-bound optimizer gets a basic evaluator and a summing fitness assessor that uses
       ''' the solver's default normalizer.
       ''' </summary>
       Public Sub New(ByVal name As String, ByVal forModel As Model)
           MyBase.New(forModel, name, New BasicModelEvaluator(forModel), New SummingModelFitnessAssessor(forModel, SolverInterface.DefaultNormalizer))
           _solutions = New NewIterationDataSet(MySOS)
       End Sub

	''' <summary>
	'''     Copies another
	'''     JEGAMOModelOnlyOptimizer
	''' </summary>
	''' <param name="copy"> The JEGAMOModelOnlyOptimizer to copy. </param>
	Public Sub New(ByVal copy As JEGAMOModelOnlyOptimizer, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
		MyBase.New(copy, forModel, copyUID)

		' The results dataset is cloned into this instance's system of systems rather than shared
		' with the source.
		_Solutions = CType(copy._Solutions.Clone(MySOS, copyUID), NewIterationDataSet)
	End Sub

       ''' <summary>
       ''' Keeps the source's model, and unlike the model-taking copy constructor it defaults to new
       ''' unique IDs.
       ''' </summary>
       Public Sub New(ByVal copy As JEGAMOModelOnlyOptimizer, Optional ByVal copyUID As Boolean = False)
           Me.New(copy, copy.Model, copyUID:=copyUID)
       End Sub

#End Region

   End Class

   Public MustInherit Class JEGAMOModelOptimizer
       Inherits JEGAMOOptimizer
       Implements IModelSolver

       ''' <summary>
       ''' Each concrete subclass must supply cloning onto another model, which is how
       ''' IModelEntity.Clone is satisfied.
       ''' </summary>
       Public MustOverride Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone

#Region "Member Fields and Properties"
       ''' <summary>
       ''' Declared WithEvents so subclasses can handle the model's events.
       ''' </summary>
       Protected WithEvents myModel As Model = Nothing
#End Region


       Private Property ModelEvaluator As ModelEvaluator

       ''' <summary>
       ''' The interface getter reads the stored evaluator directly, while the setter goes through
       ''' Evaluator so the type check and change notification still apply.
       ''' </summary>
       Private Property IModelSolver_Evaluator As ModelEvaluator Implements IModelSolver.Evaluator
           Get
               Return ModelEvaluator
           End Get
           Set(value As ModelEvaluator)
               Evaluator = value
           End Set
       End Property

       ''' <summary>
       '''     The model with which this objective has to deal.
       ''' </summary>
       Public ReadOnly Property Model As Model Implements IModelSolver.Model
           Get
               Return myModel
           End Get
       End Property

	Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
		' Looks up this model's entry in the design space, which may be mapped fresh if the
		' subclass has not cached one.
		Return Me.GetDesignSpace()(myModel)
	End Function

#Region "IOptimizer Interface Implementation"

	Private _ftnsAssessor As ModelFitnessAssessor = Nothing
	Public Overrides Property FitnessAssessor() As FitnessAssessor
		Get
			Return _ftnsAssessor
		End Get
		Set(value As FitnessAssessor)
               ' Nothing is accepted and clears the assessor, but a non-Nothing assessor that is
               ' not a ModelFitnessAssessor is rejected with an error.
               Dim newAssessor As ModelFitnessAssessor = TryCast(value, ModelFitnessAssessor)
               If Not value Is Nothing AndAlso newAssessor Is Nothing Then Throw New ApplicationError("A " & Me.GetTypeAndIDString() & " requires a ModelFitnessAssessor.  One of type """ & value.GetType().Name & """ has been supplied.")
               Dim oldAssessor As ModelFitnessAssessor = _ftnsAssessor
               _ftnsAssessor = newAssessor
               ' The notification gets the previous assessor after the field already holds the new
               ' one.
               OnChangedFitnessAssessor(oldAssessor)
           End Set
       End Property
       Private Property IModelSolver_FitnessAssessor As ModelFitnessAssessor Implements IModelSolver.FitnessAssessor
           Get
               Return _ftnsAssessor
           End Get
           Set(value As ModelFitnessAssessor)
               Me.FitnessAssessor = value
           End Set
       End Property

	Public Overrides Property Evaluator As Evaluator
           Get
               Return ModelEvaluator
           End Get
           Set(ByVal value As Evaluator)
               Dim newEval As ModelEvaluator = TryCast(value, ModelEvaluator)
               ' The same rule as for the fitness assessor: Nothing clears the evaluator, and any
               ' evaluator that is not a ModelEvaluator is rejected.
               If Not value Is Nothing AndAlso newEval Is Nothing Then Throw New ApplicationError("A " & Me.GetTypeAndIDString() & " requires a ModelEvaluator.  One of type """ & value.GetType().Name & """ has been supplied.")
               Dim oldEval As ModelEvaluator = ModelEvaluator
               ModelEvaluator = newEval
               OnChangedEvaluator(oldEval)
           End Set
       End Property

#End Region

	Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
		Return CheckAllResponseFunctionsInGroups(MySOS, errLog)
	End Function
	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()
		' References in the model's constraints and suboption dependencies are resolved against
		' IDs inside this model, not against the wider system of systems.
		Dim rescó = Function(id As Guid) Me.myModel.ResolveID(id)

		ResolveResponseFunctionGroupReferences(Of ModelConstraint)(myModel.Constraints, rescó)
		ResolveResponseFunctionGroupReferences(Of NecessitationModelSuboptionDependency)(myModel.NecessitationSuboptionDependencies, rescó)
		ResolveResponseFunctionGroupReferences(Of ObviationModelSuboptionDependency)(myModel.ObviationSuboptionDependencies, rescó)
	End Sub

	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		into.AddGuid("ModelID", myModel.GUID)

		Return errLog
	End Function

	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

		' The model must be resolved before the evaluator and assessor are read, because both are
		' deserialized with the model as their context.
		Dim id As Guid = ExtractGuid(from, "ModelID", StringID)
		UtilFuncs.ResolveReference(mySOS.Models, id, myModel, Me)

		' Evaluator and assessor nodes are optional, and when present they are assigned through
		' the checked properties.
		Dim inode As IInputArchiveNode = from.FirstChildOfType(GetType(Evaluator), False)
		If Not inode Is Nothing Then Evaluator = inode.Deserialize(Of Evaluator)(typeTag, errLog, myModel).First
		inode = from.FirstChildOfType(GetType(FitnessAssessor), False)
		If Not inode Is Nothing Then FitnessAssessor = inode.Deserialize(Of FitnessAssessor)(typeTag, errLog, myModel).First

		Return errLog
	End Function

	Protected Overrides ReadOnly Property ResponseSetExtractor As IResponseSetExtractor
		Get
			' A new extractor is built on every access, so it always refers to the current model.
			Return New ModelResponseSetExtractor(myModel)
		End Get
	End Property
	Private ReadOnly Property IModelEntity_SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
		Get
			Return MySOS
		End Get
	End Property


#Region "Construction and Cloning"

	''' <summary>
	''' 	This initializes a SOLLENIX optimizer to be used to optimize a single model.
	''' </summary>
	Protected Sub New(ByVal name As String, ByVal sos As SystemOfSystems)
		MyBase.New(name, sos)
		'_Evaluator is left null in this case. 
		'It doesn't make much sense to allow creation of a generic SOLLENIXModelOptimizer aside from the design/loading of derivatives.
	End Sub

       Protected Sub New(ByVal forModel As Model, ByVal evaler As ModelEvaluator, ByVal ftnsAssessor As ModelFitnessAssessor)
           Me.New(forModel, "SOLLENIX Multi-Objective Model Optimizer", evaler, ftnsAssessor)
       End Sub

       Protected Sub New(ByVal forModel As Model, ByVal name As String, ByVal evaler As ModelEvaluator, ByVal ftnsAssessor As ModelFitnessAssessor)
           ' The evaluator and assessor are stored straight into their backing fields, so no
           ' change notification fires during construction.
           MyBase.New(name, forModel.SystemOfSystems)
           myModel = forModel
           mySOS = forModel.SystemOfSystems
           Me.ModelEvaluator = evaler
           _ftnsAssessor = ftnsAssessor
       End Sub

       ''' <summary>
	'''     Copies a JEGAMOModelOptimizer.
	''' </summary>
	''' <param name="copy"> The JEGAMOModelOptimizer to copy. </param>
	Protected Sub New(ByVal copy As JEGAMOModelOptimizer, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
		MyBase.New(copy, forModel.SystemOfSystems, copyUID)
		Me.myModel = forModel
		' The evaluator and assessor are cloned for the target model when present, so the copy
		' never shares them with the source.
		If Not copy.ModelEvaluator Is Nothing Then ModelEvaluator = CType(copy.ModelEvaluator.Clone(forModel, copyUID), ModelEvaluator)
           If Not copy._ftnsAssessor Is Nothing Then _ftnsAssessor = CType(copy._ftnsAssessor.Clone(forModel, copyUID), ModelFitnessAssessor)
	End Sub

       Protected Sub New(ByVal copy As JEGAMOModelOptimizer, Optional ByVal copyUID As Boolean = True)
           Me.New(copy, copy.Model, copyUID:=copyUID)
       End Sub

#End Region



End Class
#End If
