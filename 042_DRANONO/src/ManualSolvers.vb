' Manual solvers in which the caller supplies each upgrade configuration and the solver only
' evaluates it, assesses its fitness and records it, instead of searching the design space itself.
' ManualSolver holds the shared state: a cached design space, the results data set, a step
' counter, and evaluator and fitness assessor fields. ManualSOSSolver and ManualModelSolver narrow
' the evaluator and assessor to whole-system or single-model types and scope the design space and
' upgrade configurations to that target. The expected order is Setup, which caches the design
' space and starts a fresh results set, then one Step per supplied configuration, then TakeDown.
' After loading, ResolveAllReferences rewrites response-function group references through ID
' resolvers for each scope.
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Databinding
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Logging
Imports Common.Exceptions
Imports System.Numerics

''' <summary>
''' Defines the manual system of systems solver
''' </summary>
<TypeName("manual system of systems solver")>
Public Class ManualSOSSolver
    Inherits ManualSolver
    Implements ISOSSolver

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#Region "Solution Space"

    ''' <summary>
    ''' Indexes the design space by the system of systems to get its map; before Setup this builds a
    ''' complete design space on every call.
    ''' </summary>
    Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
        Return GetDesignSpace()(mySOS)
    End Function

#End Region 'Solution Space

#Region "Duplication"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New ManualSOSSolver(Me, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New ManualSOSSolver(Me, forSOS, copyUID)
    End Function

#End Region 'Duplication

#Region "Evaluation & Feedback"


    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        ' Uses the design space cached by Setup when present; otherwise maps the complete design
        ' space again for this single call without caching it.
        Return If(_dSpace, SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)).ComputeSizeOfSearchSpace()
    End Function

    Public Overrides Function GetDesignSpace() As DesignSpace
        Return If(_dSpace, SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS))
    End Function

    ''' <summary>
    ''' A null desMap falls back to GetDesignSpace, so the cached space from Setup is used when
    ''' available; the system's timeframe ranges are passed through unchanged.
    ''' </summary>
    Public Overrides Function CreateUpgradeConfig(extractor As IVariableExtractor, Optional desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
        If desMap Is Nothing Then desMap = GetDesignSpace()
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, desMap, mySOS.EnumerateTimeframeRanges)
    End Function

#Region "Evaluators & Fitness Assessors"

    ''' <summary>
    ''' Typed copies of the evaluator and assessor; the setters below also pass each value to the
    ''' base class, so both levels hold the same object.
    ''' </summary>
    Private _evaluator As SOSEvaluator
    Private _ftnsAssessor As SOSFitnessAssessor

    Public Overrides Property Evaluator As Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As Evaluator)
            ' Nothing is accepted and clears the evaluator; a non-null evaluator of the wrong type
            ' throws before any field is touched, so a rejected value leaves the solver unchanged.
            Dim asSOS = TryCast(value, SOSEvaluator)
            If value IsNot Nothing AndAlso asSOS Is Nothing Then
                Throw New ApplicationError("A " + GetTypeAndIDString() + " requires a " + GetType(SOSEvaluator).Name + ".  One of type """ + value.GetType.Name + """ has been supplied.")
            End If
            _evaluator = asSOS
            ' Passing the value on to the base lets it fire the evaluator-changed notification
            ' with the previous value.
            MyBase.Evaluator = value
        End Set
    End Property
    ''' <summary>
    ''' The interface property routes through the public setter so that the type check and the base
    ''' notification run on this path too.
    ''' </summary>
    Private Property ISOSSolver_Evaluator As SOSEvaluator Implements ISOSSolver.Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As SOSEvaluator)
            Me.Evaluator = value
        End Set
    End Property

    Public Overrides Property FitnessAssessor As FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As FitnessAssessor)
            ' Same rule as the evaluator: Nothing clears the assessor, and any other type than
            ' SOSFitnessAssessor throws without changing state.
            Dim asSOS = TryCast(value, SOSFitnessAssessor)
            If value IsNot Nothing AndAlso asSOS Is Nothing Then
                Throw New ApplicationError("A " + GetTypeAndIDString() + " requires a " + GetType(SOSFitnessAssessor).Name + ".  One of type """ + value.GetType.Name + """ has been supplied.")
            End If
            _ftnsAssessor = asSOS
            MyBase.FitnessAssessor = value
        End Set
    End Property
    Private Property ISOSSolver_FitnessAssessor As SOSFitnessAssessor Implements ISOSSolver.FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As SOSFitnessAssessor)
            Me.FitnessAssessor = value
        End Set
    End Property

#End Region 'Evaluators & Fitness Assessors

#End Region 'Evaluation & Feedback

#Region "User Feedback"

    Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
        ' Runs the base check with the whole system of systems as its scope.
        Return MyBase.CheckAllResponseFunctionsInGroups(mySOS, errLog)
    End Function

#End Region 'User Feedback

#Region "Serialization"

    ''' <summary>
    ''' After the base pass, rewrites group references at three levels, each with a resolver bound
    ''' to the owning scope: the system's own constraints and suboption dependencies, then each
    ''' model's with that model's ResolveID, then the echelon tree.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Dim resolver As Converter(Of Guid, Guid) = Function(id As Guid) mySOS.ResolveID(id)
        ResolveResponseFunctionGroupReferences(mySOS.Constraints, resolver)
        ResolveResponseFunctionGroupReferences(mySOS.NecessitationSuboptionDependencies, resolver)
        ResolveResponseFunctionGroupReferences(mySOS.ObviationSuboptionDependencies, resolver)
        For Each mdl As Model In mySOS.Models
            Dim mdlResolver As Converter(Of Guid, Guid) = Function(id As Guid) mdl.ResolveID(id)
            ResolveResponseFunctionGroupReferences(mdl.Constraints, mdlResolver)
            ResolveResponseFunctionGroupReferences(mdl.NecessitationSuboptionDependencies, mdlResolver)
            ResolveResponseFunctionGroupReferences(mdl.ObviationSuboptionDependencies, mdlResolver)
        Next
        For Each ech In mySOS.Subechelons
            ResolveEchelonGroupEntries(ech)
        Next
    End Sub

    ''' <summary>
    ''' Base data is read first; then the evaluator, the assessor and the saved solutions are each
    ''' read only if their node exists, so a missing node keeps whatever the constructor set. Only
    ''' the first deserialized item of each node is used.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim evalerNode = from.FirstChildOfType(GetType(Evaluator))
        If evalerNode IsNot Nothing Then
            ' Assigning through the property applies the type check, so a stored evaluator that is
            ' not an SOSEvaluator throws here.
            Evaluator = evalerNode.Deserialize(Of Evaluator)(typeTag, errLog, mySOS).First
        End If
        Dim ftnsAssesserNode = from.FirstChildOfType(GetType(FitnessAssessor))
        If ftnsAssesserNode IsNot Nothing Then
            FitnessAssessor = ftnsAssesserNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, mySOS).First
        End If
        Dim solnsNode = from.FirstChildOfType(GetType(NewIterationDataSet), True)
        If solnsNode IsNot Nothing Then
            _solutions = solnsNode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, mySOS).First
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Recurses depth first through the echelon tree, resolving each echelon's constraints with
    ''' that echelon's own ResolveID; at this level only constraints are resolved.
    ''' </summary>
    Private Sub ResolveEchelonGroupEntries(forEch As Echelon)
        ResolveResponseFunctionGroupReferences(forEch.Constraints, Function(id) forEch.ResolveID(id))
        For Each ech In forEch.Subechelons
            ResolveEchelonGroupEntries(ech)
        Next
    End Sub

#End Region

    Public Sub New(forSOS As SystemOfSystems)
        Me.New("Manual SOS Solver", forSOS)
    End Sub

    Public Sub New(name As String, forSOS As SystemOfSystems)
        ' Defaults to a BasicSOSEvaluator and a SummingFlatSOSFitnessAssessor that uses
        ' DefaultNormalizer.
        MyClass.New(name, forSOS, New BasicSOSEvaluator(forSOS), New SummingFlatSOSFitnessAssessor(forSOS, DefaultNormalizer))
    End Sub

    Public Sub New(name As String, forSOS As SystemOfSystems, evaler As SOSEvaluator, ftnsAssessor As SOSFitnessAssessor)
        ' The base receives forSOS.SystemOfSystems, and mySOS is then set to forSOS itself; the
        ' evaluator and assessor are set through the properties afterwards so their type checks
        ' and change notifications run.
        MyBase.New(name, forSOS.SystemOfSystems)
        mySOS = forSOS
        Evaluator = evaler
        FitnessAssessor = ftnsAssessor
    End Sub

    ''' <summary>
    ''' For duplicates
    ''' </summary>
    Public Sub New(copy As ManualSOSSolver, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' The evaluator and assessor are cloned into the target system rather than shared, and are
        ' left unset when the source has none. This overload defaults copyUID to True, while the
        ' one-argument overload and Clone default it to False.
        MyBase.New(copy, forSOS.SystemOfSystems, copyUID)
        Me.mySOS = forSOS
        If copy._ftnsAssessor IsNot Nothing Then
            FitnessAssessor = DirectCast(copy._ftnsAssessor.Clone(forSOS, copyUID), SOSFitnessAssessor)
        End If
        If copy._evaluator IsNot Nothing Then
            Evaluator = DirectCast(copy._evaluator.Clone(forSOS, copyUID), SOSEvaluator)
        End If
    End Sub

    Public Sub New(copy As ManualSOSSolver, Optional copyUID As Boolean = False)
        ' Copies into the same system of systems as the source.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

End Class

''' <summary>
''' Defines the manual model solver
''' </summary>
<TypeName("manual model solver")>
Public Class ManualModelSolver
    Inherits ManualSolver
    Implements IModelSolver

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    Public ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property
    ''' <summary>
    ''' Set by the model constructors and by the copy constructor; the constructors that take only a
    ''' system leave it Nothing until Deserialize resolves the stored model ID.
    ''' </summary>
    Protected WithEvents myModel As Model

    Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap
        ' Indexes the design space by this model to get the model's own map.
        Return GetDesignSpace()(myModel)
    End Function

#Region "Duplication"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New ManualModelSolver(Me, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        ' Finds the counterpart model in the target system by resolving this model's GUID through
        ' forSOS.ResolveID, then indexing its Models collection.
        Dim mdl = forSOS.Models(forSOS.ResolveID(myModel.GUID))
        Return New ManualModelSolver(Me, mdl, copyUID)
    End Function

    Public Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New ManualModelSolver(Me, forModel, copyUID)
    End Function
#End Region 'Duplication

#Region "Evaluation & Feedback"


    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        ' Same caching rule as the system solver, but only this model's complete design space is
        ' mapped.
        Return If(_dSpace, ModelConfigurationFormulator.MapCompleteDesignSpace(myModel)).ComputeSizeOfSearchSpace()
    End Function

    Public Overrides Function GetDesignSpace() As DesignSpace
        Return If(_dSpace, ModelConfigurationFormulator.MapCompleteDesignSpace(myModel))
    End Function

    ''' <summary>
    ''' Wraps a single model's configuration in a system-level one: only this model's entry is
    ''' filled, built from the design space's total variable count, the wrapper's shared upgrades
    ''' and the model's map, so the result can go to the shared Step method.
    ''' </summary>
    Public Overrides Function CreateUpgradeConfig(extractor As IVariableExtractor, Optional desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
        Dim sosUpCfg = New SOSUpgradeConfiguration(mySOS)
        If desMap Is Nothing Then desMap = GetDesignSpace()
        sosUpCfg(myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration(extractor, desMap.TotalVariables, myModel, sosUpCfg.SharedUpgrades, desMap(myModel))
        Return sosUpCfg
    End Function

#Region "Evaluators & Fitness Assessors"


    Private _evaluator As ModelEvaluator
    Private _ftnsAssessor As ModelFitnessAssessor

    Public Overrides Property Evaluator As Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As Evaluator)
            ' Nothing clears the evaluator; anything that is not a ModelEvaluator throws before
            ' state changes, then the base receives the value and notifies.
            Dim asMdl = TryCast(value, ModelEvaluator)
            If value IsNot Nothing AndAlso asMdl Is Nothing Then
                Throw New ApplicationError("A " + GetTypeAndIDString() + " requires a " + GetType(ModelEvaluator).Name + ".  One of type """ + value.GetType.Name + """ has been supplied.")
            End If
            _evaluator = asMdl
            MyBase.Evaluator = value
        End Set
    End Property
    Private Property IModelSolver_Evaluator As ModelEvaluator Implements IModelSolver.Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As ModelEvaluator)
            Me.Evaluator = value
        End Set
    End Property

    Public Overrides Property FitnessAssessor As FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As FitnessAssessor)
            ' Same rule for the assessor: only a ModelFitnessAssessor or Nothing is accepted.
            Dim asMdl = TryCast(value, ModelFitnessAssessor)
            If value IsNot Nothing AndAlso asMdl Is Nothing Then
                Throw New ApplicationError("A " + GetTypeAndIDString() + " requires a " + GetType(ModelFitnessAssessor).Name + ".  One of type """ + value.GetType.Name + """ has been supplied.")
            End If
            _ftnsAssessor = asMdl
            MyBase.FitnessAssessor = value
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

#End Region 'Evaluators & Fitness Assessors

#End Region 'Evaluation & Feedback

#Region "User Feedback"

    Public Overrides Function CheckAllResponseFunctionsInGroups(Optional errLog As Log = Nothing) As Log
        ' Runs the base check scoped to this model only.
        Return MyBase.CheckAllResponseFunctionsInGroups(myModel, errLog)
    End Function

#End Region 'User Feedback


#Region "Serialization"

    ''' <summary>
    ''' Resolves only this model's constraints and suboption dependencies through the model's
    ''' ResolveID; no echelons are visited here.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Dim resolver As Converter(Of Guid, Guid) = Function(id As Guid) myModel.ResolveID(id)
        ResolveResponseFunctionGroupReferences(myModel.Constraints, resolver)
        ResolveResponseFunctionGroupReferences(myModel.NecessitationSuboptionDependencies, resolver)
        ResolveResponseFunctionGroupReferences(myModel.ObviationSuboptionDependencies, resolver)
    End Sub

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)
        ' The model's GUID is written under "ModelID" so that Deserialize can find the model again
        ' in the system.
        into.AddGuid("ModelID", myModel.GUID)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        ' The model must be resolved before the evaluator and assessor are read, because both are
        ' deserialized with myModel as their context; the solutions still use the system of
        ' systems as context.
        Dim id = ExtractGuid(from, "ModelID", StringID)
        ResolveReference(mySOS.Models, id, myModel, Me)
        Dim evalerNode = from.FirstChildOfType(GetType(Evaluator))
        If evalerNode IsNot Nothing Then
            Evaluator = evalerNode.Deserialize(Of Evaluator)(typeTag, errLog, myModel).First
        End If
        Dim ftnsAssesserNode = from.FirstChildOfType(GetType(FitnessAssessor))
        If ftnsAssesserNode IsNot Nothing Then
            FitnessAssessor = ftnsAssesserNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, myModel).First
        End If
        Dim solnsNode = from.FirstChildOfType(GetType(NewIterationDataSet), True)
        If solnsNode IsNot Nothing Then
            _solutions = solnsNode.Deserialize(Of NewIterationDataSet)(typeTag, errLog, mySOS).First
        End If
        Return errLog
    End Function

    Private ReadOnly Property IModelEntity_SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

#End Region

    ''' <summary>
    ''' This constructor exists solely for serialization
    ''' </summary>
    Public Sub New(forSOS As SystemOfSystems)
        ' Leaves myModel, the evaluator and the assessor unset; Deserialize fills them in.
        Me.New("Manual Model Solver", forSOS)
    End Sub

    Public Sub New(name As String, forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
    End Sub

    ''' <summary>
    ''' This constructor exists solely for serialization
    ''' </summary>
    Public Sub New(forModel As Model)
        Me.New("Manual Model Solver", forModel)
    End Sub

    Public Sub New(name As String, forModel As Model)
        ' Defaults to a BasicModelEvaluator and a SummingModelFitnessAssessor that uses
        ' DefaultNormalizer.
        MyClass.New(name, forModel, New BasicModelEvaluator(forModel), New SummingModelFitnessAssessor(forModel, DefaultNormalizer))
    End Sub

    Public Sub New(name As String, forModel As Model, evaler As ModelEvaluator, ftnsAssessor As ModelFitnessAssessor)
        ' The base is built with the model's owning system, so mySOS and myModel stay consistent.
        MyBase.New(name, forModel.SystemOfSystems)
        myModel = forModel
        Evaluator = evaler
        FitnessAssessor = ftnsAssessor
    End Sub

    ''' <summary>
    ''' For duplicates
    ''' </summary>
    Public Sub New(copy As ManualModelSolver, forModel As Model, Optional copyUID As Boolean = True)
        ' Evaluator and assessor are cloned for the target model when present; copyUID defaults to
        ' True here but to False in the one-argument overload.
        MyBase.New(copy, forModel.SystemOfSystems, copyUID)
        Me.myModel = forModel
        If copy._ftnsAssessor IsNot Nothing Then
            FitnessAssessor = DirectCast(copy._ftnsAssessor.Clone(forModel, copyUID), ModelFitnessAssessor)
        End If
        If copy._evaluator IsNot Nothing Then
            Evaluator = DirectCast(copy._evaluator.Clone(forModel, copyUID), ModelEvaluator)
        End If
    End Sub

    Public Sub New(copy As ManualModelSolver, Optional copyUID As Boolean = False)
        ' Copies onto the same model as the source.
        Me.New(copy, copy.myModel, copyUID)
    End Sub
End Class

''' <summary>
''' Defines an interface for manual model and manual system of systems solvers
''' </summary>
<TypeName("manual solver")>
Public MustInherit Class ManualSolver
    Inherits SolverInterface

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#Region "Solution Space & Data"

#Region "Declarations"

    ''' <summary>
    ''' Nothing until Setup; while set, GetDesignSpace in both derived classes returns this instead
    ''' of remapping.
    ''' </summary>
    Protected _dSpace As DesignSpace
    ''' <summary>
    ''' Created empty by the constructors, replaced with a labelled set in Setup, and possibly
    ''' replaced by Deserialize.
    ''' </summary>
    Protected _solutions As NewIterationDataSet
    ''' <summary>
    ''' Counts new iterations created by Step; a value of 0 makes Step raise the started-stepping
    ''' event.
    ''' </summary>
    Protected _currStep As Integer = 0

#End Region 'Declarations

#Region "Properties & Methods"

    Public Overrides ReadOnly Property AllData() As IterationDataSet
        Get
            Return _solutions
        End Get
    End Property

    Public Overrides Sub RemoveCurrentData()
        ' Empties the existing set in place rather than replacing it, so a reference already taken
        ' from AllData stays current.
        _solutions.Clear()
    End Sub

#End Region 'Properties & Methods

#End Region 'Solution Space & Data

#Region "Evaluation & Feedback"

    Public Overrides ReadOnly Property CurrentStep As Integer
        Get
            Return _currStep
        End Get
    End Property

#Region "Evaluators & Fitness Assessors"

    ''' <summary>
    ''' Derived classes override the properties but also assign here through MyBase, so these fields
    ''' stay in step with their typed fields.
    ''' </summary>
    Private _evaluator As Evaluator
    Private _ftnsAssessor As FitnessAssessor

    Public Overrides Property Evaluator As Evaluator
        Get
            Return _evaluator
        End Get
        Set(value As Evaluator)
            ' The previous value is captured before the swap so the change handler receives it;
            ' there is no equality check, so setting the same object notifies again.
            Dim oldEvaler = _evaluator
            _evaluator = value
            OnChangedEvaluator(oldEvaler)
        End Set
    End Property

    Public Overrides Property FitnessAssessor As FitnessAssessor
        Get
            Return _ftnsAssessor
        End Get
        Set(value As FitnessAssessor)
            Dim oldFtnsAssessor = _ftnsAssessor
            _ftnsAssessor = value
            OnChangedFitnessAssessor(oldFtnsAssessor)
        End Set
    End Property

#End Region 'Evaluators & Fitness Assessors

#Region "Setup, Step and TakeDown"

    ''' <summary>
    ''' Builds a fresh design space and results set, resets and starts the solver, then raises the
    ''' setup events in before and after order. The results set is labelled with StringID and the
    ''' current time.
    ''' </summary>
    Public Overrides Function Setup(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Clearing the cache first is needed because the derived GetDesignSpace returns _dSpace
        ' whenever it is set, which would otherwise keep the previous run's space.
        _dSpace = Nothing
        _dSpace = GetDesignSpace()
        _solutions = New NewIterationDataSet(mySOS, "Results of " + StringID + " @ " + Date.Now.ToString)
        Reset()
        Start()

        'fire Setup event
        RaiseBeforeSetupEvent()
        'fire SetupComplete event
        RaiseAfterSetupEvent()

        Return errLog
    End Function

    Protected Overrides Function StepOne(errLog As Log) As Boolean
        ' A manual solver has no configuration of its own to try, so the parameterless step always
        ' fails.
        Throw New ApplicationError("The no-argument version of the Step method of the " + TypeName + " class cannot be called.  Please use the overload that takes an upgrade configuration instead.")
    End Function

    ''' <summary>
    ''' Applies the upgrade configuration to generate a solution candidate data package
    ''' </summary>
    Public Overridable Function [Step](newConfig As SOSUpgradeConfiguration, Optional newIteration As Boolean = True) As Boolean
        ' Evaluates and scores the supplied configuration, then records it. The evaluator and the
        ' assessor must both be set before the first call.
        If CurrentStep = 0 Then
            RaiseStartedSteppingEvent()
        End If

        'fire the Before Stepped event
        RaiseBeforeSteppedEvent(-1)

        'Evaluate the CURRENT configuration rather than everywhere, because the design space
        ' might not permit this, so the user can manually cycle through solution space.
        _evaluator.ComputeAllResponses(newConfig, Nothing)

        'assess fitness here, add fitness to data item config class instance
        _ftnsAssessor.AssessFitness(newConfig, ResponseFunctionGroups, Nothing)

        Dim thisStep = CurrentStep
        Dim iterData As NewIterationData = Nothing
        Dim iterations = _solutions.Iterations
        ' A first call always starts a new iteration, even if newIteration is False. Example:
        ' first call creates step 0 and the counter becomes 1; a call with False appends to that
        ' same data item and the counter stays 1; the next default call creates step 1 and the
        ' counter becomes 2.
        newIteration = newIteration OrElse iterations.Count = 0
        If newIteration Then
            ' A new entry is stamped with the current step and starts with the lowest possible
            ' Double value.
            iterData = New NewIterationData(mySOS, thisStep, Double.MinValue)
            _solutions.Add(iterData)
        Else
            ' When appending, the last data item of the last iteration receives the configuration.
            Dim dataSets = _solutions.DataItems(iterations.Last)
            If dataSets Is Nothing Then Throw New Exception("Empty iteration data set list encountered in Manual model solver Step method.")
            iterData = DirectCast(dataSets.Last, NewIterationData)
        End If

        'Weighted sum fitness of each falls into iterations because each step 
        'results in a new solution data set
        iterData.SetUserData(newConfig("Overall Fitness"))
        iterData.AddConfiguration(newConfig)
        ' The counter advances only when an iteration was created, so appending steps share one
        ' step number.
        If newIteration Then _currStep += 1

        'fire the After Stepped event
        RaiseAfterSteppedEvent(-1)
        Return True
    End Function

    Public Overrides Function TakeDown(Optional errLog As Log = Nothing) As Log
        ' The base take-down runs first; both events then receive the same step count, and Finish
        ' runs last.
        errLog = MyBase.TakeDown(errLog)

        Dim breakStep As Integer = CurrentStep
        RaiseBeforeTakeDownEvent(breakStep)

        RaiseAfterTakeDownEvent(breakStep)

        Finish()

        Return errLog
    End Function

#End Region 'Setup, Step and TakeDown

#End Region 'Evaluation & Feedback

#Region "User Feedback"

#End Region 'User Feedback

#Region "Serialization"

#End Region 'Serialization

    Public Sub New(forSOS As SystemOfSystems)
        Me.New("Manual Solver", forSOS)
    End Sub

    Public Sub New(name As String, forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
        ' Starts with an empty results set tied to the system, so AllData is not Nothing before
        ' Setup.
        _solutions = New NewIterationDataSet(mySOS)
    End Sub

    ''' <summary>
    ''' Assigns the fields directly, bypassing the property setters, so no change notification fires
    ''' for these initial values.
    ''' </summary>
    Public Sub New(name As String, forSOS As SystemOfSystems, evaler As Evaluator, ftnsAssessor As FitnessAssessor)
        MyBase.New(name, forSOS)
        _evaluator = evaler
        _ftnsAssessor = ftnsAssessor
        _solutions = New NewIterationDataSet(mySOS)
    End Sub

    Public Sub New(copy As ManualSolver, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
        ' The results are cloned into the system given to the base, not shared with the source;
        ' the evaluator and assessor are not copied at this level.
        _solutions = DirectCast(copy._solutions.Clone(mySOS, copyUID), NewIterationDataSet)
    End Sub

    Public Sub New(copy As ManualSolver, Optional copyUID As Boolean = False)
        ' Copies into the same system of systems as the source.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

End Class
