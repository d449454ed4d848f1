''' <summary>
''' Resource implemented by a Model's ModelTechnologyOptions
''' </summary>
<Common.Util.TypeName("model resource")>
Public Class ModelResource
    Inherits Resource
    Implements IModelEntity

#Region "Properties"
    ''' <summary>
    ''' Set by every constructor and cleared by Detach; declared WithEvents so its events can be
    ''' handled in this class or subclasses.
    ''' </summary>
    Protected WithEvents myModel As Model
    Public ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property
    ''' <summary>
    ''' Never passed in: always taken from myModel.SystemOfSystems when the object is built.
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Evaluate"
    Public Overrides Function Evaluate(Optional sosConfig As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' Resources need a configuration to evaluate, so a missing one throws; otherwise the
        ' model's own config is picked from it.
        If sosConfig Is Nothing Then Throw New Common.Exceptions.ApplicationError("Resources cannot be evaluated without an upgrade configuration.")
        Dim modConfig As ModelUpgradeConfiguration = sosConfig(myModel)
        Return Evaluate(modConfig, installResp)
    End Function
    ''' <summary>
    ''' Gets the map from each technology option to its date-range map of suboptions, turns it into
    ''' a Response through the base generic Evaluate, and stores the result in this model config if
    ''' asked.
    ''' </summary>
    Public Overridable Overloads Function Evaluate(modConfig As ModelUpgradeConfiguration, Optional installResp As Boolean = True) As Response
        'get the maps 
        Dim upgradeMaps As Common.Collections.IReadOnlyDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) = modConfig.GetUpgradeMaps()
        'evaluate the maps based on this response function to create the response 
        Dim Response As Response = MyBase.Evaluate(Of ModelTechnologyOption, ModelTechnologySuboption)(upgradeMaps)
        'install the response 
        If installResp Then
            ' Stored under this resource in the model config, where the model's other entries keep
            ' their responses.
            modConfig.Response(Me) = Response
        End If
        Return Response
    End Function
#End Region

#Region "Equals / Clone"
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New ModelResource(Me, copyUID)
    End Function
    Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New ModelResource(Me, forModel, copyUID)
    End Function
    ''' <summary>
    ''' Drops both model links before the base detaches the rest.
    ''' </summary>
    Public Overrides Sub Detach()
        myModel = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As ModelResource = TryCast(obj, ModelResource)
        If other Is Nothing Then Return False
        Return Me = other
    End Function
    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim func As ModelResource = TryCast(other, ModelResource)
        If func Is Nothing Then Return False
        Return MyBase.Equals(other, idMap)
    End Function
    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim func As ModelResource = TryCast(other, ModelResource)
        If func Is Nothing Then Return False
        Return MyBase.NonGUIDEquals(other)
    End Function
#End Region

#End Region

#Region "Constructors"
    ''' <summary>
    ''' standard constructor, only allowed a forModel. 
    ''' </summary>
    Public Sub New(forModel As Model)
        ' Starts with an empty name and empty units.
        Me.New(forModel, String.Empty, "")
    End Sub

    Public Sub New(forModel As Model, name As String, Optional units As String = "")
        ' The base gets forModel in both owner arguments; the model links and defaults are set
        ' only after it returns.
        MyBase.New(forModel, forModel, name, units)
        myModel = forModel
        ' Needs forModel to be non-null, because the SOS link is read from it.
        mySOS = myModel.SystemOfSystems
        ' Runs last, once both links are in place.
        InstallAllDefaultResponseData()
    End Sub

    ''' <summary>
    ''' copy constructor that links the copy to the model passed in.
    ''' </summary>
    Public Sub New(copy As ModelResource, forModel As Model, Optional copyUID As Boolean = True)
        MyBase.New(copy, forModel, forModel, copyUID)
        myModel = forModel
        mySOS = myModel.SystemOfSystems
    End Sub
    ''' <summary>
    ''' Alternate copy constructor for use in protos where functions are not localized. 
    ''' </summary>
    Public Sub New(copy As ModelResource, Optional copyUID As Boolean = False)
        ' Reuses the source's model, so the copy stays linked to the same model as the original.
        Me.New(copy, copy.myModel, copyUID)
    End Sub
#End Region

End Class

''' <summary>
''' Implementation of IResponseSetExtractor to extract the resource response set from a model technology option
''' </summary>
Public Class ModelResponseSetExtractor
    Implements IResponseSetExtractor

    ''' <summary>
    ''' The model whose entry ResponseSet returns; the constructor can leave it Nothing, so set it
    ''' before reading ResponseSet.
    ''' </summary>
    Public Property Model As Model
#Region "ResponseSetExtractors"
    Public ReadOnly Property ResponseSet(sosConfig As SOSUpgradeConfiguration, Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
        Get
            ' The result depends only on Model and sosConfig; forRespFunc plays no part.
            Return sosConfig(Model)
        End Get
    End Property
#End Region

    Public Sub New(Optional m As Model = Nothing)
        Model = m
    End Sub


End Class
