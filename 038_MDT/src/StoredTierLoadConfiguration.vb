' Holds a stored time-period data set together with the load tier it belongs to. The tier is held
' as an object reference but archived only as the tier's GUID. On load, the base data is read
' first, then the GUID is resolved against the driver's load tier collection; on save, the base
' data is written, then the GUID. MakeLoadDataWithTier turns the stored configuration into a
' LoadDataWithTier that carries a new observable list built from LoadData, the tier, and a
' reference back to this configuration. Cloning and the equality checks build on the base class
' and add a reference comparison of the tier.
Imports Common.Collections
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
<TypeNameAttribute("stored tier load configuration")>
Public Class StoredTierLoadConfiguration
  Inherits StoredTimePeriodDataSet
#Region "Serialization Tags"
  Const LOAD_TIER_ID_TAG As String = "LoadTierID"
#End Region

  Public Property LoadTier As LoadTier

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of StoredTierLoadConfiguration)(Me, "Name")
    End Get
  End Property

  ''' <summary>Makes a new LoadDataWithTier using the given loadtierfactory function or default to so one if the factory function is null. The LoadDataWithTier is given the LoadTier and LoadData</summary>
  Public Function MakeLoadDataWithTier(Of ContainerT As ILoadContainer)(ByVal forLC As ContainerT, Optional ltMaker As Func(Of ContainerT, LoadDataWithTier) = Nothing, Optional undos As IUndoPack = Nothing) As LoadDataWithTier
    ' With no factory given, the default builds a plain LoadDataWithTier from the container cast
    ' to ILoadContainer.
    If ltMaker Is Nothing Then _
      ltMaker = Function(lc As ContainerT) New LoadDataWithTier(CType(lc, ILoadContainer))
    Dim l As LoadDataWithTier = ltMaker(forLC)
    l.LoadDataList = New ObservableBindingListWithUndo(Of Double)(LoadData)
    ' With an undo pack, the tier and back-reference are set through the setters that take the
    ' pack; without one, they are assigned directly.
    If undos Is Nothing Then
      l.LoadTier = LoadTier
      l.StoredConfiguration = Me
    Else
      l.LoadTier(undos) = LoadTier
      l.StoredConfiguration(undos) = Me
    End If
    Return l
  End Function

#Region "Cloning and Equality Testing"
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
    Return New StoredTierLoadConfiguration(Me, copyUID)
  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim tlc As StoredTierLoadConfiguration = TryCast(obj, StoredTierLoadConfiguration)
    Return tlc IsNot Nothing AndAlso Me = tlc
  End Function

  Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim tlc As StoredTierLoadConfiguration = TryCast(other, StoredTierLoadConfiguration)
    If tlc Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    ' Tiers are compared by reference and not through idMap, so two configurations pointing at
    ' equal but distinct tier objects compare unequal.
    If LoadTier IsNot tlc.LoadTier Then Return False
    Return True
  End Function

  Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim tlc As StoredTierLoadConfiguration = TryCast(other, StoredTierLoadConfiguration)
    If tlc Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    If LoadTier IsNot tlc.LoadTier Then Return False
    Return True
  End Function

  Public Shared Operator =(ByVal o1 As StoredTierLoadConfiguration, ByVal o2 As StoredTierLoadConfiguration) As Boolean
    ' The inherited data is compared through the base operator first, then both sides must hold
    ' the very same tier object.
    If Not CType(o1, StoredTimePeriodDataSet) = o2 Then Return False
    If Not o1.LoadTier Is o2.LoadTier Then Return False
    Return True
  End Operator

  Public Shared Operator <>(ByVal o1 As StoredTierLoadConfiguration, ByVal o2 As StoredTierLoadConfiguration) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Archiving"
  Public Overrides Function LoadConfigurationData(from As Common.Serialization.IInputArchiveNode, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.LoadConfigurationData(from, errLog) 'Need to call this first so we know the guid of the id that was given the in serialization.
    ' The defaults given here yield Guid.Empty when the tag is absent, reported under this
    ' entity's StringID as an unassigned load tier.
    Dim tid As Guid = from.ExtractGuid(LOAD_TIER_ID_TAG, Guid.Empty, errLog, StringID, "Unassigned Load Tier")
    ' Clearing the tier first means an earlier tier cannot survive when the archive holds no tier
    ' ID.
    LoadTier = Nothing
    If tid <> Guid.Empty Then LoadTier = ResolveLoadTier(tid, errLog)
    Return errLog
  End Function

  Public Overrides Function SaveConfigurationData(into As Common.Serialization.IOutputArchiveNode, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.SaveConfigurationData(into, errLog)
    ' Guid.Empty marks "no tier", matching the check made on load.
    into.AddGuid(LOAD_TIER_ID_TAG, If(LoadTier Is Nothing, Guid.Empty, LoadTier.GUID))
    Return errLog
  End Function

  ''' <summary>
  ''' Looks the ID up in Driver.INSTANCE.LoadTiers; on a miss it logs an error and returns Nothing,
  ''' so the caller ends with no tier. Overridable so subclasses can resolve IDs differently.
  ''' </summary>
  Public Overridable Function ResolveLoadTier(tierID As Guid, errLog As Log) As LoadTier
    Dim tl As LoadTier = Nothing
    If Driver.INSTANCE.LoadTiers.TryGetItem(tierID, tl) Then
      Return tl
    Else
      errLog.AddEntry(LogCategories.Error, "Failed to resolve load tier with ID " & tierID.ToString, Nothing)
      Return tl
    End If
  End Function
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(ByVal fPath As String)
    MyBase.New(fPath)
  End Sub
  Public Sub New(ByVal copy As StoredTierLoadConfiguration, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    ' The copy shares the same tier object rather than a cloned one.
    LoadTier = copy.LoadTier
  End Sub
#End Region

End Class
