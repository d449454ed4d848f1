' Base for performance measures owned by a ModelFunction, holding the function, its model and that
' model's SOS; all three are set at construction and cleared by Detach. Evaluation against a
' system-of-systems configuration narrows to this model's configuration and hands off to the
' subclass's model-level Evaluate. Cloning must go through the ModelFunction overload: the
' model-only overload throws, and the Function overload accepts only a ModelFunction. The creating
' constructor installs default response data once the owner fields are set.
Imports Common
Imports Common.Logging
Imports Common.Exceptions

''' <summary>
''' A ModelPerformanceMeasure provides the details on how a model element's 
''' performance can be measured by asserting values for a reliability and MOP vector
''' and/or a availability function for a given confidence.
''' </summary>
''' <remarks></remarks>
<Util.TypeName("model performance measure")>
Public MustInherit Class ModelPerformanceMeasure
  Inherits PerformanceMeasure
  Implements IModelEntity


#Region "Properties"
  ''' <summary>
  ''' Returns the name of this type of object
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of ModelPerformanceMeasure)(Me, "Name")
    End Get
  End Property
#Region "Data Properties"
  Protected WithEvents myModel As Model
  Protected WithEvents mySOS As SystemOfSystems

  Public ReadOnly Property Model As Model Implements IModelEntity.Model
    Get
      Return myModel
    End Get
  End Property

  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  ''' <summary>
  ''' Access to the model function to which this measure belongs
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property ModelFunction As ModelFunction
    Get
      Return myModelFunc
    End Get
  End Property
  ''' <summary>
  ''' Owning function; it is the source of myModel in every constructor.
  ''' </summary>
  Protected WithEvents myModelFunc As ModelFunction
#End Region
#End Region 'Properties

  ''' <summary>
  ''' A null sosConfig throws ApplicationError. Otherwise the model configuration is looked up by
  ''' this measure's model, and installResp passes through unchanged.
  ''' </summary>
  Public Overrides Function Evaluate(Optional sosConfig As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
    If sosConfig Is Nothing Then Throw New ApplicationError("Performance measures cannot be evaluated without an upgrade configuration.")
    Dim modConfig = sosConfig(myModel)
    Return Me.Evaluate(modConfig, installResp)

  End Function

  Public MustOverride Overloads Function Evaluate(ByVal config As ModelUpgradeConfiguration, Optional installResp As Boolean = True) As Response


#Region "Cloning"
  ''' <summary>
  ''' Always throws, because a model alone does not identify the owning function.
  ''' </summary>
  Public Overridable Overloads Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
    Throw New ApplicationError("Model reliability measures cannot be cloned using the Clone(Model) method because they require knowledge of their owning " +
                               "ModelFunction.  Please use the overload Clone(ModelFunction)")
  End Function

  ''' <summary>
  ''' A parent that is not a ModelFunction is rejected, with its type name in the message; a
  ''' ModelFunction goes to the subclass's Clone(ModelFunction).
  ''' </summary>
  Public Overrides Function Clone(ByVal forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
    If TryCast(forFunc, ModelFunction) Is Nothing Then Throw New ApplicationError("A model performance measure can only be cloned if supplied a ModelFunction parent.  " + _
                                                                             "Received a """ + forFunc.GetType().Name + """.")
    Return Me.Clone(CType(forFunc, ModelFunction), copyUID)
  End Function


  Public MustOverride Overloads Function Clone(ByVal forModFunc As ModelFunction, Optional ByVal copyUID As Boolean = False) As ModelPerformanceMeasure

#End Region

#Region "Identity"
  ''' <summary>
  ''' Clears all three owner references before the base detach.
  ''' </summary>
  Public Overrides Sub Detach()
    '' Call general detach
    myModel = Nothing
    myModelFunc = Nothing
    mySOS = Nothing
    MyBase.Detach()
  End Sub

  ''' <summary>
  ''' Same type gate before the = operator as in the subclasses, so only ModelPerformanceMeasure
  ''' instances can be equal.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim casted = TryCast(obj, ModelPerformanceMeasure)
    If casted Is Nothing Then Return False
    Return Me = casted
  End Function

  Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, ModelPerformanceMeasure)
    If (casted Is Nothing) Then Return False
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, ModelPerformanceMeasure)
    If (casted Is Nothing) Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function

#End Region 'identity

#Region "Construction"
  ''' <summary>
  ''' Creating a ModelPerformanceMeasure with no name, units and a default constraint type (typically inherited from the more general performance measure)
  ''' </summary>
  Protected Sub New(ByVal modFunc As ModelFunction)
    ' Defaults are no name, no units, MINIMIZE, period, cumulative and single value all on, and
    ' internal evaluation.
    Me.New(modFunc, String.Empty, "", ImprovementType.MINIMIZE, True, True, True, EvaluationModeEnum.Internal)
  End Sub
  
  Protected Sub New(ByVal forFunc As ModelFunction, ByVal name As String,
                    Optional ByVal units As String = "", Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                    Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = True,
                    Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
    ' The model comes from forFunc, so forFunc must not be Nothing and must have a model.
    MyBase.New(forFunc, forFunc.Model, name, units, impType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
    Me.myModelFunc = forFunc
    Me.myModel = myModelFunc.Model
    Me.mySOS = Me.myModel.SystemOfSystems
    ' Runs last, after the function, model and SOS fields are set, so overrides that read them see
    ' their values.
    InstallAllDefaultResponseData()

  End Sub


  ''' <summary>
  ''' Unlike the creating constructor, this installs no default response data; copyUID defaults to
  ''' True.
  ''' </summary>
  Protected Sub New(ByVal copy As ModelPerformanceMeasure, ByVal forFunc As ModelFunction, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, forFunc, forFunc.Model, copyUID)
    Me.myModelFunc = forFunc
    Me.myModel = myModelFunc.Model
    Me.mySOS = Me.myModel.SystemOfSystems

  End Sub 'New

  ''' <summary>
  ''' Clones a model performance measure
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID"></param>
  ''' <remarks></remarks>
  Protected Sub New(ByVal copy As ModelPerformanceMeasure, Optional ByVal copyUID As Boolean = False)
    ' Keeps the original's owning function and, through it, that function's model.
    Me.New(copy, copy.myModelFunc, copyUID)
  End Sub
#End Region 'construction

End Class 'ModelPerformanceMeasure
