' Extends the base run info with two optional payloads, a PRMSettings and a
' MicrogridSizingCapability. Each is written as a child node named by its GUID, and read back
' after the base data. Deserialization requires at least one of the two nodes. Copies get their
' own clones of both payloads and resolve them again. The Site-based helpers act only when the
' owning system of systems is a Site, and otherwise do nothing.
Imports Common
Imports Common.Entities
Imports Common.Serialization
Imports Common.Collections
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Logging

Public Class SolverRunInfo
  Inherits DRANONO.SolverRunInfo

  ''' <summary>
  ''' CType fails when the underlying system of systems is some other type, so members here that
  ''' cannot assume a Site use TryCast instead.
  ''' </summary>
  Public Shadows ReadOnly Property Site() As Site
    Get
      Return CType(MyBase.SystemOfSystems, Site)
    End Get
  End Property

  Private _prmSettings As PRMSettings
  Public ReadOnly Property MicrogridSizingCapability() As MicrogridSizingCapability
    Get
      Return _msc
    End Get
  End Property

  Public ReadOnly Property PRMSettings() As PRMSettings
    Get
      Return _prmSettings
    End Get
  End Property
  Private _msc As MicrogridSizingCapability

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    Return New SolverRunInfo(Me, copyUID)
  End Function

  Public Overrides Function Clone(ByVal forSolver As DRANONO.SolverInterface, Optional ByVal copyUID As Boolean = False) As DRANONO.SolverRunInfo
    Return New SolverRunInfo(Me, forSolver, copyUID)
  End Function

  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log

    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Nothing payloads are skipped, so a run info holding neither payload cannot be read back,
    ' because Deserialize throws when both child nodes are missing.
    If _prmSettings IsNot Nothing Then into.AddChild(_prmSettings, typeTag, _prmSettings.GUID.ToString, errLog)

    If _msc IsNot Nothing Then into.AddChild(_msc, typeTag, _msc.GUID.ToString, errLog)

    Return errLog
  End Function

  Public Overrides Function Deserialize( _
              ByVal typeTag As Object, _
              ByVal from As IInputArchiveNode, _
              ByVal forAppVersion As Version, _
              Optional ByVal errLog As Log = Nothing) As Log

    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    'this code is not backward-compatible -- probably not entirely forward-compatible either

    Dim prmNode As IInputArchiveNode = from.FirstChildOfType(GetType(PRMSettings), False)

    ' PRM settings load only under a Site owner; the node is skipped for any other system, and
    ' First keeps only the first object deserialized.
    If prmNode IsNot Nothing Then

      If TypeOf MyBase.SystemOfSystems Is Site Then
        _prmSettings = prmNode.Deserialize(Of PRMSettings)(typeTag, errLog, Me.Site).First
        _prmSettings.ResolveAllReferences()
      End If

    End If

    Dim mscNode As IInputArchiveNode = from.FirstChildOfType(GetType(MicrogridSizingCapability), False)

    If mscNode IsNot Nothing Then
      ' A sizing run's system is the capability's internal one, not a Site; the capability then
      ' takes the driver's site, which its ResolveAllReferences sets in any case.
      _msc = mscNode.Deserialize(Of MicrogridSizingCapability)(typeTag, errLog, If(TryCast(MyBase.SystemOfSystems, Site), Driver.INSTANCE.Site)).First
      _msc.ResolveAllReferences()
    End If

    ' A PRM node that was skipped because the owner is not a Site still counts as present here, so
    ' no exception is thrown in that case.
    If prmNode Is Nothing AndAlso mscNode Is Nothing Then
      Throw New ApplicationError("Neither an Islanded Simulator Settings object nor a Microgrid Sizing Settings object were found in the Solver Run Info node while loading data of type " & If(typeTag Is Nothing, "Unknown", typeTag.ToString))
    End If

    Return errLog

  End Function

  Public Sub ClearStoreSpecificationCaches()
    Dim swSite As Site = TryCast(MyBase.SystemOfSystems, Site)
    ' With a non-Site owner this does nothing.
    If swSite IsNot Nothing Then
      swSite.ClearStoreSpecificationCaches()
    End If
  End Sub

  Public Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing _
                                        ) As IReadOnlyList(Of UnresolvedSpecInfo)
    ' Without a list, a new one is made with room for 24 entries; any list passed in is extended
    ' and returned, so callers can collect entries across several run infos.
    If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
    Dim swSite As Site = TryCast(MyBase.SystemOfSystems, Site)
    If swSite IsNot Nothing Then
      swSite.GatherUnresolvedSpecifications(specList)
    End If

    Return specList
  End Function

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal s As DRANONO.SolverInterface, ByVal prmSets As PRMSettings, ByVal msc As MicrogridSizingCapability)
    ' The base gets Nothing as its second argument, and both payloads are stored as given.
    MyBase.New(s, Nothing)
    _prmSettings = prmSets
    _msc = msc
  End Sub

  Public Sub New(ByVal copy As SolverRunInfo, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.Solver, copyUID)
  End Sub

  ''' <summary>
  ''' Each payload is cloned with the same copyUID flag and its references are resolved again, so
  ''' the copy does not hold the source's payload objects.
  ''' </summary>
  Public Sub New(ByVal copy As SolverRunInfo, ByVal forSolver As DRANONO.SolverInterface, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forSolver, copyUID)

    If copy._prmSettings IsNot Nothing Then
      _prmSettings = CType(copy._prmSettings.Clone(copyUID), PRMSettings)
      _prmSettings.ResolveAllReferences()
    End If

    If copy._msc IsNot Nothing Then
      _msc = CType(copy._msc.Clone(copyUID), MicrogridSizingCapability)
      _msc.ResolveAllReferences()
    End If
  End Sub


End Class
