' Assesses the fitness of one model's response functions within a system-of-systems upgrade
' configuration, writing the results into that configuration instead of returning them. The list
' overload runs the single-group overload for each group. It reads each group total back under the
' group's type-and-ID key and stores their sum under OVERALL_FITNESS_TAG. The owning model, fixed
' at construction, selects which model configuration supplies the responses, so assessment needs
' the model still attached.
Imports Common
Imports Common.Logging

''' <summary>
''' A ModelFitnessAssessor assesses the fitness associated with the 
''' responses for a particular model.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ModelFitnessAssessor
  Inherits FitnessAssessor
  Implements IModelEntity


#Region "Properties"
#Region "Data Properties"
  ''' <summary>
  ''' Set by every constructor, with mySOS taken from the model's SystemOfSystems; Detach clears
  ''' both.
  ''' </summary>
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
#End Region 'Data properties
#End Region 'Properties

  Public Overloads MustOverride Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone

  Public Overrides Sub Detach()
    '' Call general detach
    myModel = Nothing
    mySOS = Nothing
    MyBase.Detach()
  End Sub

  ''' <summary>
  ''' Group totals are read back from sosConfig rather than returned, so the per-group call must
  ''' come before the read. Example: groups totalling 1.5 and 2.0 give an overall fitness of 3.5; an
  ''' empty group list stores 0.
  ''' </summary>
  Public Overrides Function AssessFitness(ByVal sosConfig As SOSUpgradeConfiguration, ByVal rfGroups As Collections.IReadOnlyList(Of ResponseFunctionGroup), Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Dim sosFit = 0.0#
    For Each rfGroup As ResponseFunctionGroup In rfGroups
      AssessFitness(sosConfig, rfGroup, errLog)
      Dim grpFit = sosConfig(rfGroup.GetTypeAndIDString())
      sosFit += grpFit
    Next rfGroup
    sosConfig(OVERALL_FITNESS_TAG) = sosFit
    Return errLog
  End Function 'AssessFitness


  ''' <summary>
  ''' Sums fitness over selected response functions only, each scored against its response in this
  ''' model's configuration; a group with none selected stores 0. When InstallIndividualRFFitnesses
  ''' is set, each function's value is also stored in the model configuration under its type-and-ID
  ''' key.
  ''' </summary>
  Public Overrides Function AssessFitness(ByVal sosConfig As SOSUpgradeConfiguration, ByVal rfGroup As ResponseFunctionGroup, Optional ByVal errLog As Log = Nothing) As Log
    Dim rfGroupVal = 0.0#
    Dim saveFits = Me.InstallIndividualRFFitnesses
    Dim modConfig = sosConfig(myModel)
    For Each rf In rfGroup.ResponseFunctions
      If Not rf.IsSelected Then Continue For
      Dim fitness = Me.AssessFitness(rf, modConfig.Response(rf))
      rfGroupVal += fitness
      If (saveFits) Then modConfig(rf.GetTypeAndIDString()) = fitness
    Next
    sosConfig(rfGroup.GetTypeAndIDString()) = rfGroupVal
    ' The log is validated only here, after the loop, and then returned.
    Return ValidateLog(errLog)
  End Function 'AssessFitness


#Region "Identity"
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim casted = TryCast(obj, ModelFitnessAssessor)
    If casted Is Nothing Then Return False
    Return Me = casted
  End Function

  Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, ModelFitnessAssessor)
    If (casted Is Nothing) Then Return False
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim casted = TryCast(other, ModelFitnessAssessor)
    If (casted Is Nothing) Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function
#End Region 'Identity


#Region "Construction"
  Protected Sub New(ByVal forModel As Model)
    Me.New(forModel, String.Empty, Nothing)
  End Sub 'New

  Protected Sub New(ByVal forModel As Model, ByVal norm As Normalizer)
    Me.New(forModel, String.Empty, norm)
  End Sub

  Protected Sub New(ByVal forModel As Model, ByVal name As String, Optional ByVal norm As Normalizer = Nothing)
    MyBase.new(name, norm)
    myModel = forModel
    mySOS = myModel.SystemOfSystems
  End Sub

  ''' <summary>
  ''' Builds a model-level assessor from a SOSFitnessAssessor's base data and binds it to forModel.
  ''' forModel must not be Nothing, since its SystemOfSystems is read.
  ''' </summary>
  Public Sub New(ByVal copy As SOSFitnessAssessor, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, copyUID)
    myModel = forModel
    mySOS = myModel.SystemOfSystems
  End Sub 'New 

  Protected Sub New(ByVal copy As ModelFitnessAssessor, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, copyUID)
    myModel = forModel
    mySOS = myModel.SystemOfSystems
  End Sub 'New

  ''' <summary>
  ''' Keeps the original's model.
  ''' </summary>
  Protected Sub New(ByVal copy As ModelFitnessAssessor, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.myModel, copyUID)
  End Sub
#End Region 'Constrution

End Class 'ModelFitnessAssessor
