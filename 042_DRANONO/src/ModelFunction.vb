Imports Common
Imports Common.Logging

''' <summary>
''' A ModelFunction is a general realization of a 
''' <see cref="ModelElement"></see> provided by the <see cref="Model"></see>.
''' </summary>
''' <remarks></remarks>
<Util.TypeName("model function")>
Public Class ModelFunction
  Inherits [Function]
  Implements IModelEntity
  

#Region "Properties"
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
#End Region 'Data properties


  ''' <summary>
  ''' Returns the name of this type of object
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' The type name comes from the class's TypeName attribute, "model function".
      Return Util.UtilFuncs.GetTypeName(Of ModelFunction)(Me, "Name")
    End Get
  End Property


  ''' <summary>
  ''' Time ranges for this function come from its owning model.
  ''' </summary>
  Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider
    Get
      Return myModel
    End Get
  End Property
#End Region 'Properties

#Region "Verification"
  ''' <summary>
  ''' Adds an INCONSISTENT_STATE entry saying the function needs at least one selected performance
  ''' or reliability measure. It writes to the same log that VerifyUsability passes along.
  ''' </summary>
  Public Overridable Function CheckHasFunctionMeasures(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    errLog.AddEntry(LogCategories.Error, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " of " + myModel.GetTypeAndIDString() + " must have at least 1 performance " + _
                      "or reliability measure defined and selected.", Nothing)
    Return errLog

  End Function

  ''' <summary>
  ''' The base checks run first, and their log is passed on so that all entries build up in one log.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    Me.CheckHasFunctionMeasures(errLog)
    Return errLog
  End Function
#End Region

#Region "Cloning"

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity

    ' Keeps the source's model. Use the Clone(Model) overload to move the copy to another model.
    Return New ModelFunction(Me, copyUID)

  End Function


  Public Overloads Overridable Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
    ' The copy belongs to forModel, and its system of systems is taken from that model.
    Return New ModelFunction(Me, forModel, copyUID)
  End Function
#End Region 'Cloning

#Region "Reference resolution"
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Return errLog
  End Function

  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()
  End Sub
#End Region
  Public Overrides Sub Detach()
    '' Call general detach
    myModel = Nothing
    mySOS = Nothing
    ' The model links are cleared before the general detach, so the object no longer points at its
    ' model.
    MyBase.Detach()
  End Sub

#Region "Identity"
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim casted = TryCast(obj, ModelFunction)
    If casted Is Nothing Then Return False
    ' Uses the ModelFunction = operator below, which compares the two as [Function].
    Return Me = casted
  End Function

  Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The general entity comparison runs first, and only then the type check.
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim casted = TryCast(other, ModelFunction)
    If casted Is Nothing Then Return False
    Return True
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim casted = TryCast(other, ModelFunction)
    If casted Is Nothing Then Return False
    Return True
  End Function

  Public Shared Operator =(ByVal o1 As ModelFunction, ByVal o2 As ModelFunction) As Boolean
    ' Also true when both are Nothing.
    If (o1 Is o2) Then Return True
    ' Only the [Function] comparison decides equality. No field declared in this class, including
    ' the model, is compared.
    If Not (CType(o1, [Function]) = CType(o2, [Function])) Then Return False
    Return True
  End Operator

  Public Shared Operator <>(ByVal o1 As ModelFunction, ByVal o2 As ModelFunction) As Boolean
    Return Not (o1 = o2)
  End Operator
#End Region 'Identity

#Region "Serialization"
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    ' No data of its own is written or read; both directions defer to [Function].
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As Version,
                          Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Return errLog
  End Function
#End Region 'Serialization

#Region "Old content"
#Region "Verification"
  ''' <summary>
  ''' Warns if the component is used in the provided list of terms.  Removal will result in its deletion from the function list of the model and that
  ''' may not be desired by the user
  ''' </summary>
  ''' <param name="toComp"></param>
  ''' <param name="inTerms"></param>
  ''' <param name="errLog"></param>
  ''' <remarks></remarks>
  Private Sub WarnOfReferences(Of CutsetT As Cutset)(ByVal toComp As ModelComponent, ByVal inTerms As Collections.IList(Of CutsetT), ByVal errLog As Log)
    ' Logs one warning for each term that contains the component, so a component found in several
    ' terms gives several warnings.
    For Each term In inTerms
      Dim foundInTerm = term.ContainsTerm(toComp)
      If (foundInTerm) Then errLog.AddEntry(LogCategories.Warning, _
                            Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " references " + toComp.GetTypeAndIDString() + " in " + term.GetTypeAndIDString() + _
                            ".  Removing the component will result in its removal from the function.", Nothing)
    Next
  End Sub
#End Region
#End Region 'old content

#Region "Construction"
  Public Sub New(ByVal model As Model)
    Me.New(model, String.Empty)
  End Sub
  ''' <summary>
  ''' Creates a new model function for model with the provided name and baseline value and 
  ''' measurement of performance units
  ''' </summary>
  ''' <param name="name">a unique name (if not provided a unique name is auto-generated)</param>
  ''' <param name="baseline">a non-negative value assuming a value not provided</param>
  ''' <param name="mopUnits">the units to assign to every MOP added to the function</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal model As Model, ByVal name As String, Optional ByVal baseline As Double = 0.0#, Optional ByVal mopUnits As String = "")
    ' The model must not be Nothing, since its system of systems is read right after.
    MyBase.New(model, name, baseline, mopUnits)
    Me.myModel = model
    Me.mySOS = Me.myModel.SystemOfSystems
  End Sub 'New

  Public Sub New(ByVal copy As ModelFunction, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, forModel, copyUID)
    Me.myModel = forModel
    Me.mySOS = Me.myModel.SystemOfSystems
  End Sub 'New

  Public Sub New(ByVal copy As ModelFunction, Optional ByVal copyUID As Boolean = False)
    ' The copy stays on the source's model.
    Me.New(copy, copy.myModel, copyUID)
  End Sub

#End Region 'Construction

End Class 'ModelFunction
