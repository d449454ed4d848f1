Imports Common.Logging
Imports Common.Serialization

Public MustInherit Class JEGASOModelOptimizer
  Inherits JEGASOOptimizer
  Implements IModelSolver

#Region "Properties"

#Region "Solver Implementation"

  Protected WithEvents myModel As Model

  Private _ftnsAssessor As ModelFitnessAssessor

  ''' <summary>
  ''' Typed storage for Evaluator. Setting it directly skips
  ''' OnChangedEvaluator.
  ''' </summary>
  Private Property ModelEvaluator As ModelEvaluator

  Private Property IModelSolver_Evaluator() As ModelEvaluator Implements IModelSolver.Evaluator
    Get
      Return ModelEvaluator
    End Get
    Set(ByVal value As ModelEvaluator)
      ' This goes through the public setter so the type check and change handler run.
      Evaluator = value
    End Set
  End Property

  Public Overrides Property FitnessAssessor() As FitnessAssessor
    Get
      Return _ftnsAssessor
    End Get
    Set(ByVal value As FitnessAssessor)
      Dim modelfa As ModelFitnessAssessor = TryCast(value, ModelFitnessAssessor)
      ' Nothing clears the assessor. Any type that is not a ModelFitnessAssessor throws before any
      ' state changes.
      If value IsNot Nothing AndAlso modelfa Is Nothing Then _
          Throw New Common.Exceptions.ApplicationError( _
              "A " & GetTypeAndIDString() & " requires a " & _
              "ModelFitnessAssessor.  One of type """ & _
              value.GetType().Name & """ has been " & _
              "supplied.")
      ' This is kept so the change handler receives the previous assessor.
      Dim oldFtnsAssessor As ModelFitnessAssessor = _ftnsAssessor
      _ftnsAssessor = modelfa
      OnChangedFitnessAssessor(oldFtnsAssessor)
    End Set
  End Property

  Private Property IModelSolver_FitnessAssessor() As ModelFitnessAssessor Implements IModelSolver.FitnessAssessor
    Get
      Return _ftnsAssessor
    End Get
    Set(ByVal value As ModelFitnessAssessor)
      ' This goes through the public setter so the type check and change handler run.
      FitnessAssessor = value
    End Set
  End Property

  Public Overrides Property Evaluator() As Evaluator
    Get
      Return ModelEvaluator
    End Get
    Set(ByVal value As Evaluator)
      Dim modelEvaler As ModelEvaluator = TryCast(value, ModelEvaluator)
      If value IsNot Nothing AndAlso modelEvaler Is Nothing Then _
          Throw New Common.Exceptions.ApplicationError( _
              "A " & GetTypeAndIDString() & " requires a " & _
              "ModelEvaluator.  One of type """ & _
              value.GetType().Name & """ has been " & _
              "supplied.")
      Dim oldEvaler As ModelEvaluator = ModelEvaluator
      ModelEvaluator = modelEvaler
      OnChangedEvaluator(oldEvaler)
    End Set
  End Property

#End Region

#End Region

#Region "Methods"

  ''' <summary>
  ''' Performs resolution of references.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub ResolveAllReferences()

    MyBase.ResolveAllReferences()
    Dim resolver As Converter(Of Guid, Guid) = _
        Function(id As Guid) As Guid
          ' Only this model's constraints and suboption dependencies are resolved here, each
          ' against the model's own IDs.
          Return myModel.ResolveID(id)
        End Function

    ResolveResponseFunctionGroupReferences(Of ModelConstraint)( _
        myModel.Constraints, resolver)

    ' suboption dependencies
    ResolveResponseFunctionGroupReferences(Of NecessitationModelSuboptionDependency)( _
        myModel.NecessitationSuboptionDependencies, resolver)
    ResolveResponseFunctionGroupReferences(Of ObviationModelSuboptionDependency)( _
        myModel.ObviationSuboptionDependencies, resolver)

  End Sub

  Public Overrides Function Serialize(ByVal typeTag As Object, _
                                      ByVal into As IOutputArchiveNode, _
                                      ByVal forVersion As Version, _
                                      Optional ByVal errLog As Log = Nothing) _
                                      As Log

    errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)
    ' Only the model's GUID is written, and Deserialize finds the model again by that ID among
    ' mySOS.Models. myModel must be set before saving.
    into.AddGuid("ModelID", myModel.GUID)
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                        ByVal from As IInputArchiveNode, _
                                        ByVal forVersion As Version, _
                                        Optional ByVal errLog As Log = Nothing) _
                                        As Log

    errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

    Dim mid As Guid = Common.Serialization.UtilFuncs.ExtractGuid(from, "ModelID", StringID)
    ' The model must be resolved before the evaluator and fitness assessor below, because they are
    ' deserialized against myModel.
    UtilFuncs.ResolveReference(mySOS.Models, mid, myModel, Me)

    Dim evalNode As IInputArchiveNode = from.FirstChildOfType(GetType(Evaluator), False)
    If evalNode IsNot Nothing Then _
      Evaluator = evalNode.Deserialize(Of Evaluator)(typeTag, errLog, myModel).First

    Dim ftnsAssessorNode As IInputArchiveNode = from.FirstChildOfType(GetType(FitnessAssessor), False)
    If ftnsAssessorNode IsNot Nothing Then _
      FitnessAssessor = ftnsAssessorNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, myModel).First

    Return errLog
  End Function

#End Region

  Protected Overrides ReadOnly Property ResponseSetExtractor() As IResponseSetExtractor
    Get
      ' This is built fresh on each access and bound to the current model.
      Return New ModelResponseSetExtractor(myModel)
    End Get
  End Property

#Region "IModelOptimizer Implementation"

  Public ReadOnly Property Model() As Model Implements IModelEntity.Model
    Get
      Return myModel
    End Get
  End Property

  Private ReadOnly Property IModelEntity_SystemOfSystems() As SystemOfSystems Implements IModelEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  Public Overloads MustOverride Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone

  Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap

    Return GetDesignSpace()(myModel)

  End Function

#End Region

#Region "Constructors"
  ''' <summary>
  ''' Protected constructor for use by derived classes.
  ''' </summary>
  ''' <param name="name">The name of the derived solver.</param>
  ''' <param name="sos">The SystemOfSystems to which this algorithm will belong.
  ''' Algorithms can only solve for <seealso cref="Model">models</seealso> which
  ''' belong to the same <seealso cref="SystemOfSystems">SOS</seealso> as that
  ''' processed by the algorithm.
  ''' </param>
  ''' <remarks>Overriding Notes: Overriding to access to this constructor
  ''' should be limited and used only when it makes sense for the new derived
  ''' type to use the default values for all properties of this algorithm.</remarks>
  Protected Sub New(ByVal name As String, ByVal sos As SystemOfSystems)
    MyBase.New(name, sos)
    ' This form has no model. One must be supplied, for example by Deserialize, before
    ' ResolveAllReferences, Serialize or ResponseSetExtractor use it.
    myModel = Nothing
    ModelEvaluator = Nothing
    _ftnsAssessor = Nothing
  End Sub

  ''' <summary>
  ''' Protected constructor for use by derived classes.
  ''' </summary>
  ''' <param name="forModel">The <see cref="Model">Model</see> for which the derived
  ''' class will work.</param>
  ''' <param name="evaler">The evaluator.</param>
  ''' <param name="ftnsAssessor">The fitness assessor to use for this algorithm.
  ''' </param>
  ''' <remarks>Overriding Notes: This constructor will request a name for this
  ''' solver by calling the default name.  No automatic naming scheme will be
  ''' provided for algorithms.  It is up to the user to decide upon and specify a
  ''' solver name.  We should add a naming method to this class to handle this
  ''' eventually.</remarks>
  Protected Sub New( _
      ByVal forModel As Model, _
      ByVal evaler As ModelEvaluator, _
      ByVal ftnsAssessor As ModelFitnessAssessor)

    Me.New(forModel, "SOLLENIX Single Objective Model Optimizer", evaler, ftnsAssessor)

  End Sub

  ''' <summary>
  ''' Protected constructor for use by derived classes.
  ''' </summary>
  ''' <param name="forModel">The <see cref="Model">Model</see> for which the derived
  ''' class will work.</param>
  ''' <param name="name">The name of the solver.</param>
  ''' <param name="evaler">The evaluator.</param>
  ''' <param name="ftnsAssessor">The fitness assessor to use for this algorithm.
  ''' </param>
  Protected Sub New( _
      ByVal forModel As Model, _
      ByVal name As String, _
      ByVal evaler As ModelEvaluator, _
      ByVal ftnsAssessor As ModelFitnessAssessor)

    ' The SOS is taken from the model, so forModel must not be Nothing.
    MyBase.New(name, forModel.SystemOfSystems)
    myModel = forModel
    ' Set directly, so no change handlers run during construction.
    ModelEvaluator = evaler
    _ftnsAssessor = ftnsAssessor

  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="forModel">A new <see cref="Model">Model</see> to use, if desired.
  ''' </param>
  ''' <param name="copyUID">If True, the resultant copy will have the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise, a new one will be
  ''' generated for it.</param>
  ''' <remarks>This constructor is to be called by child class' copy
  ''' constructors.</remarks>
  Protected Sub New(ByVal copy As JEGASOModelOptimizer, _
             ByVal forModel As Model, _
             Optional ByVal copyUID As Boolean = True)

    ' The SOS comes from the target model, which may differ from the copy's.
    MyBase.New(copy, forModel.SystemOfSystems, copyUID)

    myModel = forModel

    ' Both are cleared first so a Nothing in the original stays Nothing. The others are cloned
    ' against forModel, not the original's model.
    ModelEvaluator = Nothing
    _ftnsAssessor = Nothing

    If copy.ModelEvaluator IsNot Nothing Then _
        ModelEvaluator = DirectCast(copy.ModelEvaluator.Clone(forModel, copyUID), ModelEvaluator)

    If copy._ftnsAssessor IsNot Nothing Then _
        _ftnsAssessor = DirectCast(copy._ftnsAssessor.Clone(forModel, copyUID), ModelFitnessAssessor)
  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="copyUID">If True, the resultant copy will have the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise, a new one will be
  ''' generated for it.</param>
  ''' <remarks>This constructor is to be called by child class' copy
  ''' constructors.</remarks>
  Protected Sub New(ByVal copy As JEGASOModelOptimizer, Optional ByVal copyUID As Boolean = True)

    ' The copy keeps the original's model.
    Me.New(copy, copy.myModel, copyUID)

  End Sub
#End Region

End Class
