Option Explicit On
Option Strict On
Option Infer Off



Imports Common
Imports Common.Collections
Imports Common.Collections.TupleListExtensions
Imports Common.Data
Imports c_PV = Common.Data.PrimitiveValues
Imports Common.Data.UnitsNet
Imports tdw = System.Diagnostics.Trace
Imports Common.Evaluator
Imports Common.Entities
Imports Common.Identified
Imports Common.Identified.StringID
Imports Common.ConditionedObservable
Imports Common.Util

Imports Common.Logging
Imports logUtil = Common.Logging.UtilFuncs


''' <summary>
''' An abstract base class for Model-level <see cref="Evaluator">Evaluators</see>.
''' </summary>
''' <remarks><para>	Extends <see cref="Evaluator">SOSEvaluator</see>.  Cannot be directly instantiated.</para>
''' <para>ModelEvaluator overrides ALL Get operations 
''' relating to <see cref="ResponseFunction.EvaluationModeEnum">Evaluation modes</see> for the Model. 
''' SystemOfSystems-level functions are ignored as TMO might not know how to evaluate
''' them.
''' </para></remarks>
<TypeName("model evaluator")>
Public MustInherit Class ModelEvaluator
    Inherits Evaluator
    Implements IModelEntity

#Region "Properties"

    ''' <summary>
    ''' Returns the <see cref="Model">Model</see> of which this is a part.  If it has been 
    ''' <see cref="Entity.Detached">Detached</see>,
    ''' this is <c>Nothing</c> and cannot be set.
    ''' </summary>
    ''' <value>The new Model instance.</value>
    ''' <returns>The set Model or <c>Nothing</c> if not set.</returns>
    ''' <remarks>The Set method of the property will logs a warning if the 
    ''' incoming value represents an instance change.</remarks>
    Public ReadOnly Property Model() As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property
    Protected WithEvents myModel As Model


    Public ReadOnly Property SystemOfSystems() As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property
    Protected WithEvents mySOS As SystemOfSystems

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ModelEvaluator)(Me, "Name")
        End Get
    End Property


#Region "Indirect Response Evaluator configuration"

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO indirect responses.</remarks>
    Public Overrides Function TestIndirectParameterFilePattern(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Without indirect responses the base test is not run. errLog comes back with no hints
        ' added, so any value is accepted. myModel must be set: after Detach this line throws
        ' NullReferenceException.
        If Not myModel.HasIndirectResponses Then Return errLog

        Return MyBase.TestIndirectParameterFilePattern(potential, errLog)

    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO indirect responses.</remarks>
    Public Overrides Function TestIndirectResultFilePattern(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestIndirectParameterFilePattern when the model has no indirect
        ' responses.
        If Not myModel.HasIndirectResponses Then Return errLog

        Return MyBase.TestIndirectResultFilePattern(potential, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO indirect responses.</remarks>
    Public Overrides Function TestIndirectEvaluationDriver(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestIndirectParameterFilePattern when the model has no indirect
        ' responses.
        If Not myModel.HasIndirectResponses Then Return errLog

        Return MyBase.TestIndirectEvaluationDriver(potential, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO indirect responses.</remarks>
    Public Overrides Function TestIndirectFileDirectory(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestIndirectParameterFilePattern when the model has no indirect
        ' responses.
        If Not myModel.HasIndirectResponses Then Return errLog

        Return MyBase.TestIndirectFileDirectory(potential, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow any change when the model has NO indirect responses.</remarks>
    Public Overrides Function TestPurgeIndirectFiles(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return for the purge flag: with no indirect responses, either value is
        ' accepted.
        If Not myModel.HasIndirectResponses Then Return errLog

        Return MyBase.TestPurgeIndirectFiles(potential, errLog)
    End Function

#End Region  ' Indirect Response Evaluator configuration

#Region "Direct Response Evaluator configuration"

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestAllAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Without direct responses the base test is skipped, and the log comes back with no hints
        ' added from here.
        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAllAssemblies(errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestAssembly(ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestAllAssemblies when the model has no direct responses.
        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAssembly(assm, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow setting the default value when the model has NO direct responses.</remarks>
    Public Overrides Function TestHasAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestHasAssemblies(errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>
    ''' <para>Uses the Testers to test the arguments for proper values</para>
    ''' <para>Changes state when the result is <c>True</c> <b>and</b> argument <paramref name="assm"/>
    ''' is different than the current value.</para>
    ''' <para>Returns <c>True</c> if the Model has no direct responses.</para></remarks>
    Public Overrides Function TestAllAssemblyMappings(Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestAllAssemblies. A model without direct responses gets no mapping
        ' hints.
        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAllAssemblyMappings(errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>
    ''' <para>Uses the shared Testers to test the arguments for proper values.</para>
    ''' <para>Changes state when the result is <c>True</c> <b>and</b> argument <paramref name="assm"/>
    ''' is different than the current value.</para>
    ''' <para>Returns <c>True</c> if the Model has no direct responses.</para></remarks>
    Public Overrides Function TestAssemblyMapping(ByVal respFunc As ResponseFunction, _
                                                  ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestAllAssemblies. The respFunc and assm values are not looked at
        ' when the model has no direct responses.
        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAssemblyMapping(respFunc, assm, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestAllEvaluatorMappings(Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAllEvaluatorMappings(errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestEvaluatorMapping(ByVal respFunc As ResponseFunction, _
                                                   ByVal assm As String, Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestEvaluatorMapping(respFunc, assm, errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestAllResponseFunctionDirectInput(Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        ' Same early return as TestAllAssemblies when the model has no direct responses.
        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestAllResponseFunctionDirectInput(errLog)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Overridden to disallow changes when the model has NO direct responses.</remarks>
    Public Overrides Function TestResponseFunctionDirectInput(ByVal respFunc As ResponseFunction, _
                                                              Optional ByVal errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)

        If Not myModel.HasDirectResponses Then Return errLog

        Return MyBase.TestResponseFunctionDirectInput(respFunc, errLog)
    End Function

#End Region  ' Direct Response Evaluator configuration

#End Region  ' PROPERTIES

#Region "Protected METHODS"

    ''' <inheritdoc/>
    ''' <remarks>For a <c>ModelEvaluator</c> this includes ALL <see cref="ResponseFunction"/> instances managed by the
    ''' <see cref="Model.Constraints">Constraints</see>.</remarks>
    Public Overrides Function GetAllIndirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' Collects the model's constraints and its necessitation and obviation dependencies.
        ' System-of-systems level functions are not collected here.
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.Indirect)
    End Function
    ''' <inheritdoc/>
    ''' <remarks>For a <c>ModelEvaluator</c> this includes ALL <see cref="ResponseFunction"/> instances managed by the
    ''' <see cref="Model.Constraints">Constraints</see>.</remarks>
    Public Overrides Function GetAllDirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.Direct)
    End Function

    ''' <summary>
    ''' Collects the constraints and suboption dependencies of the Model that use a
    ''' specified evaluation mode.
    ''' </summary>
    ''' <param name="ofType">The evaluation mode to look for.</param>
    ''' <returns>The matching response functions keyed by their UIDs.</returns>
    Protected Function GetAllResponses(ByVal ofType As ResponseFunction.EvaluationModeEnum) As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' Always returns a collection, which is empty when nothing matches. Constraints are added
        ' first, then necessitation dependencies, then obviation dependencies.
        Dim result As New Databinding.UIDKeyedCollection(Of ResponseFunction)()
        Dim mdl As Model = myModel

        ' The Count checks only skip enumerating empty collections; the result is the same without
        ' them.
        If mdl.Constraints.Count > 0 Then
            For Each constr As ModelConstraint In mdl.Constraints
                If constr.EvaluationMode = ofType Then result.Add(constr)
            Next
        End If

        If mdl.NecessitationSuboptionDependencies.Count > 0 Then
            For Each necDep As NecessitationModelSuboptionDependency In mdl.NecessitationSuboptionDependencies
                If necDep.EvaluationMode = ofType Then result.Add(necDep)
            Next
        End If

        If mdl.ObviationSuboptionDependencies.Count > 0 Then
            For Each obvDep As ObviationModelSuboptionDependency In mdl.ObviationSuboptionDependencies
                If obvDep.EvaluationMode = ofType Then result.Add(obvDep)
            Next
        End If

        Return result
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub ResolveAllReferences()

        ' IDs are resolved against the owning model only. This requires an attached evaluator,
        ' since myModel is Nothing after Detach.
        MyBase.ResolveAllReferences(Function(id As Guid) myModel.ResolveID(id))

    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Detach()
        ' Own references are cleared before the base Detach. Afterwards Model and SystemOfSystems
        ' return Nothing, and the Test overrides, which read myModel, throw
        ' NullReferenceException.
        myModel = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub

#End Region  ' PROTECTED METHODS

#Region "Equality"

    ''' <inheritdoc/>
    ''' <remarks>Overridden to follow defined equality of the base type <see cref="Evaluator"/>.</remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim other As ModelEvaluator = TryCast(obj, ModelEvaluator)
        ' The type test comes first, so anything that is not a ModelEvaluator gives False before
        ' the = operator defined for a base type is used.
        Return other IsNot Nothing AndAlso Me = other
    End Function

    ''' <inheritdoc/>
    ''' <remarks>This override call the base implementation.</remarks>
    Public Overrides Function Equals(ByVal other As IEntity, _
                                     ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        ' The type test comes before the base comparison, so a different evaluator type never
        ' compares equal.
        Dim otherAsEval As ModelEvaluator = TryCast(other, ModelEvaluator)
        If otherAsEval Is Nothing Then Return False

        Return MyBase.Equals(other, idMap)
    End Function

    ''' <inheritdoc/>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        ' Nothing, or any other identified type, fails this cast and gives False.
        Dim otherAsEval As ModelEvaluator = TryCast(other, ModelEvaluator)
        If otherAsEval Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

#End Region  ' Equality

#Region "Constructors"
    ''' <summary>
    ''' Creates a new default <see cref="ModelEvaluator"/> that has no
    ''' <see cref=" ModelEvaluator.Name"/> and is associated
    ''' with the specified Model, and initialized to default values.
    ''' </summary>
    ''' <param name="forModel">The <c>Model</c> 
    ''' containing this <c>ModelEvaluator</c>.  Cannot be <c>Nothing</c>.</param>
    ''' <remarks>The click-by-click progress Text Format is by default the Name and Operation 
    ''' expressed simply as "Name (Operation)" with no additional information. </remarks>
    Protected Sub New(ByVal forModel As Model)
        ' Starts with an empty name.
        Me.New(forModel, "")
    End Sub

    ''' <summary>
    ''' Creates a new default <see cref="ModelEvaluator"/> having a specified name
    ''' and belonging to the specified Confguration, and initialized to 
    ''' default values.
    ''' </summary>
    ''' <param name="forModel">The <c>Model</c> 
    ''' containing this <c>ModelEvaluator</c>.  Cannot be <c>Nothing</c>.</param>
    ''' <param name="name">The name of the Evaluator.</param>
    ''' <remarks>The click-by-click progress Text Format is by default the Name and Operation 
    ''' expressed simply as "Name (Operation)" with no additional information. </remarks>
    Protected Sub New(ByVal forModel As Model, ByVal name As String)
        MyBase.New(name)
        ' mySOS is read from forModel, so forModel must not be Nothing. The base constructor has
        ' already run by the time that access fails.
        myModel = forModel
        mySOS = myModel.SystemOfSystems

    End Sub

    ''' <summary>
    ''' Copy constructor for a <c>ModelEvaluator</c> being added to a specific
    ''' <see cref="Model"/>, optionally specifying whether 
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.
    ''' </summary>
    ''' <param name="copy">The <c>ModelEvaluator</c> instance to copy.</param>                             
    ''' <param name="forModel">The <see cref="Model"/>
    ''' containing this Evaluator. Cannot be <b>Nothing</b>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.  DO NOT CALL THIS DIRECTLY.  It is
    ''' called as needed from the Model Add method for implementing cross model copies of SOS-level 
    ''' Entities.</remarks>
    Protected Sub New(ByVal copy As SOSEvaluator, _
                      ByVal forModel As Model, _
                      Optional ByVal copyUID As Boolean = True)

        ' NOTE: Base class copy, does *NOT* cause sharing of status with Configuration, Time or Cost Vectors.
        ' These have owner references to the source copy affected by changes to them.
        MyBase.New(copy, copyUID)

        ' Copies a system-of-systems level evaluator into a model. Base state comes from copy,
        ' while the model and system of systems come from forModel.
        myModel = forModel
        mySOS = myModel.SystemOfSystems

    End Sub

    ''' <summary>
    ''' Copy constructor for a <c>ModelEvaluator</c>, optionally specifying whether 
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.
    ''' </summary>
    ''' <param name="copy">The <c>ModelEvaluator</c> instance to copy.</param>
    ''' <param name="forModel">The <see cref="Model"/>
    ''' containing this Evaluator. Cannot be <b>Nothing</b>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.</remarks>
    Protected Sub New(ByVal copy As ModelEvaluator, _
                        ByVal forModel As Model, _
                        Optional ByVal copyUID As Boolean = True)

        ' NOTE: Base class copy, does *NOT* cause sharing of status with Configuration, Time or Cost Vectors.
        ' These have owner references to the source copy affected by changes to them.
        MyBase.New(copy, copyUID)

        ' The model and system of systems come from forModel, not from copy, so the result belongs
        ' to the target model.
        myModel = forModel
        mySOS = myModel.SystemOfSystems

    End Sub

    ''' <summary>
    ''' Copy constructor allowing optional copy of <see cref="GUIDKeyedEntity.UID"/>.
    ''' </summary>
    ''' <param name="copy">The <c>ModelEvaluator</c> instance to copy.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.  This includes the member RUN_ID values.</param>
    ''' <remarks>Does NOT copy any state.  See <see cref="Detach">Detach</see>
    ''' for the semantic for the <c>ModelEvaluator</c> type.</remarks>
    Protected Sub New(ByVal copy As ModelEvaluator, _
                      Optional ByVal copyUID As Boolean = False)
        ' Keeps the source's model, so the copy belongs to the same Model as copy. A detached
        ' source passes Nothing, and the chained constructor then throws.
        Me.New(copy, copy.myModel, copyUID)
    End Sub

#End Region  ' Constructors

#Region "Clone methods"

    ''' <summary>
    ''' Creates a copy of this ModelEvaluator associated
    ''' with a <see cref="ModelEntity.Model">Model</see>.
    ''' </summary>
    ''' <param name="forModel">The new containing Model.  Cannot be <c>Nothing</c>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <returns>An independent <c>ModelEvaluator</c>.</returns>
    ''' <remarks>Paired with the Constructor to implement cloneability.</remarks>
    Public MustOverride Overloads Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone

#End Region  ' Clone methods

End Class  ' ModelEvaluator : Evaluator
