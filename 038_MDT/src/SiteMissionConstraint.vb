' An abstract site constraint whose limit and objective apply to one mission belonging to its
' site. Assigning a mission goes through the undo manager, which raises the changing,
' after-changing, changed and canceled events. When the site removes that mission, the same
' undoable path clears it. A mission reference is stored only as a GUID: Deserialize, or a copy
' onto another site, saves the ID in _resDat. ResolveAllReferences then looks the ID up in
' Site.Missions, and VerifyAllReferencesResolved logs any ID still pending, so resolving has to
' happen after the site's missions exist and before verification.
#Region "Imports"
Imports Common.Entities
Imports Common.Events
Imports DRANONO
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Serialization
Imports System.Reflection
Imports System.ComponentModel
Imports Common.Util
#End Region ' Imports

<TypeName("site mission metric")>
Public MustInherit Class SiteMissionConstraint
  Inherits SiteConstraint

#Region "Changed Events"

  ''' <summary>
  ''' These events are raised only from ExecuteUndoablePropertyChange in the undoable Mission
  ''' setter, which is handed their backing delegates.
  ''' </summary>
  Public Event ChangingMission As EventHandler(Of SiteMissionConstraint, ModifyingValueEventArgs(Of Mission))

  Public Event AfterChangingMission As EventHandler(Of SiteMissionConstraint, ModifyingValueEventArgs(Of Mission))

  Public Event ChangedMission As EventHandler(Of SiteMissionConstraint, ModifiedValueWithUndoEventArgs(Of Mission))

  Public Event ChangeMissionCanceled As EventHandler(Of SiteMissionConstraint, ModifyValueCanceledEventArgs(Of Mission))

#End Region ' Changed Events

#Region "Properties"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of SiteMissionConstraint)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Gives two lines: the limit and objective formatted with PreferredFormat, then the mission. For
  ''' limit 5, objective 3 and mission "M1", the text is "Limit 5, Objective 3", then "M1, " passed
  ''' through HTML.Bold, all wrapped in html tags when inHTML is True.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
    Get
      Dim limit As String = MyBase.SingleValueLimit.ToString(PreferredFormat)
      Dim obj As String = MyBase.SingleValueObjective.ToString(PreferredFormat)
      ' With no mission, an empty string is bolded, so the second line is blank.
      Dim mName As String = HTML.Bold(If(_mission Is Nothing, String.Empty, _mission.StringID & ", "), inHTML)
      Return If(inHTML, "<html>", "") & "Limit " & limit & ", Objective " & obj & HTML.Newline(inHTML, 1) & mName & If(inHTML, "</html>", "")
    End Get
  End Property

  ''' <summary>
  ''' Nothing means no mission is assigned. It is written directly by ResetMission, the copy
  ''' constructor and ResolveAllReferences, where TryGetItem fills it by reference.
  ''' </summary>
  Private _mission As Mission
  <Description("The mission that this metric measures."), EventAffiliatedValue()>
  Public Overloads Property Mission As Mission
    Get
      Return _mission
    End Get
    Set(value As Mission)
      ' Routes plain assignment through the undoable overload with a fresh UndoPack, so every
      ' change raises the same events and records an undo.
      Me.Mission(New UndoPack("")) = value
    End Set
  End Property
  Public Overloads WriteOnly Property Mission(undos As IUndoPack) As Mission
    Set(value As Mission)
      ' Reference check: assigning the mission already held raises no events and records nothing.
      If value Is _mission Then Return
      ' ResetMission is the raw setter the undo manager uses to apply and revert the value.
      ' MISSION_PROP names the property for change notification, and the description is built from
      ' the current and new missions.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SiteMissionConstraint, Mission)(Me, StringID, NameOf(Mission), _mission, value, AddressOf ResetMission, ChangingMissionEvent, AfterChangingMissionEvent, ChangedMissionEvent, ChangeMissionCanceledEvent, AddressOf MyBase.RaisePropertyChanged, MISSION_PROP, "mission change", Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(Mission), Me, Mission, value), undos, Nothing, True)
    End Set
  End Property

  Public Shared ReadOnly Property MissionDescription As String
    Get
      Return GetDisplayValue(GetType(SiteMissionConstraint), NameOf(Mission))
    End Get
  End Property

  ''' <summary>
  ''' Writes the field with no events or undo record; calling it directly bypasses the notification
  ''' done by the Mission setter.
  ''' </summary>
  Public Sub ResetMission(m As Mission)
    _mission = m
  End Sub

#End Region ' Properties

#Region "Check Logic"

  ''' <summary>
  ''' Adds a NO_MISSION entry when no mission is set, filling {0} and {1} with this metric's and its
  ''' site's type-and-ID strings, and returns the log it was given.
  ''' </summary>
  Public Overridable Function CheckHasMission(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If _mission Is Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NO_MISSION, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(Site.GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Base checks run first, then the mission check appends to the same log.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    Return CheckHasMission(errLog)
  End Function

#End Region ' Check Logic

#Region "Log Entries"

  ''' <summary>
  ''' Keys for the log prototypes registered in the shared constructor. URESOLVED_MISSION is used as
  ''' spelled.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_MISSION = 0
    INVALID_PHASE
    URESOLVED_MISSION
  End Enum
  ''' <summary>
  ''' Archive key under which Serialize writes, and Deserialize reads, the mission GUID.
  ''' </summary>
  Private Const MISSION_ID_TAG As String = "MissionID"
  Private Const PHASE_TAG As String = "Phase"
  ''' <summary>
  ''' VB runs shared field initializers before this body, so LOGENTMGR exists here even though it is
  ''' declared further down. Placeholders {0}, {1} and {2} are filled in order by the arguments of
  ''' each AddEntryIf call.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_MISSION) = MakePrototype(LogCategories.Error, _
        "{0} of {1} does not have an assigned mission.", _
        "Mission related metrics must be targeted at specific missions and a mission has not been assigned to this one.", _
        {"The type and name of this metric.", "The type and name of the owner of this metric."})
    LOGENTMGR.Prototype(ERRS.INVALID_PHASE) = MakePrototype(LogCategories.Error, _
        "{0} of {1} does not allow use of phase {2}", _
        "Different mission metrics may allow application of a limited subset of possible simulation phases.  This one does not allow the one specified.", _
        {"The type and name of this metric.", "The type and name of the owner of this metric.", "The phase that is not allowed by this mission metric."})
    LOGENTMGR.Prototype(ERRS.URESOLVED_MISSION) = MakePrototype(LogCategories.Error, _
        "{0} of {1} was unable to resolve the mission using the current mission list.  The ID not found is {2}.", _
        "This issue occurs when one or more of the missions that existed when this metric was created can no longer be found.  Unfortunately, beyond the unique identifier, no other information about the missing mission is available.  It is recommended that you re-assess the mission for this constraint and create any needed missions anew.", _
        {"The type and name of this mission constraint.", "The type and name of the site owner of this mission constraint.", "The unique identifier of the mission that cannot be found."})
    LOGENTMGR.AssertEntityType(GetType(SiteMissionConstraint))
  End Sub
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SiteMissionConstraint), False)
  ''' <summary>
  ''' Passing Type.EmptyTypes selects the parameterless Mission property instead of the overload
  ''' indexed by IUndoPack; a lookup by name alone would be ambiguous.
  ''' </summary>
  Private Shared ReadOnly MISSION_PROP As PropertyInfo = GetType(SiteMissionConstraint).GetProperty( _
    NameOf(Mission), Type.EmptyTypes)
  Private Shared ReadOnly PHASE_PROP As PropertyInfo = GetType(SiteMissionConstraint).GetProperty( _
    PHASE_TAG, System.Type.EmptyTypes)

  ''' <summary>
  ''' Base prototypes come first, then this class's.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shadows the base method; registers SOSConstraint's entries before this class's.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    SOSConstraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub
#End Region ' Log Entries

#Region "Construction"

  Public Sub New(forSite As Site)
    MyBase.New(forSite)
  End Sub

  Public Sub New(forSite As Site, name As String, Optional units As String = "")
    MyBase.New(forSite, name, units)
  End Sub

  Public Sub New(forProto As Prototype, forSite As Site)
    MyBase.New(forProto, forSite)
  End Sub

  ''' <summary>
  ''' Copies onto the source's own site, so the mission reference is shared. Note that copyUID
  ''' defaults to False here but to True in the overload below.
  ''' </summary>
  Public Sub New(copy As SiteMissionConstraint, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Site, copyUID)
  End Sub

  ''' <summary>
  ''' A mission from another site cannot be reused. For a different target site, only its GUID is
  ''' kept, for ResolveAllReferences to find in the new site's list, and _mission stays Nothing
  ''' until then. A source with no mission gives Guid.Empty, which means nothing to resolve.
  ''' </summary>
  Public Sub New(copy As SiteMissionConstraint, forSite As Site, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSite, copyUID)

    ' Deal with mission reference
    If forSite Is copy.Site Then
      _mission = copy._mission
    Else
      Dim mid As Guid = If(copy._mission Is Nothing, Guid.Empty, copy._mission.GUID)
      _resDat = New ResolveData() With {.MissionID = mid}
    End If

  End Sub

#End Region ' Construction 

#Region "Site assignment"

  ''' <summary>
  ''' Holds the mission GUID between copying or deserializing and resolution; _resDat is Nothing
  ''' once nothing is pending.
  ''' </summary>
  Private Class ResolveData
    Public Property MissionID As Guid
  End Class
  Private _resDat As ResolveData

#Region "Event handlers"
  ''' <summary>
  ''' Clears the mission through the undoable setter using the removal's UndoPack, so both changes
  ''' are recorded in one pack.
  ''' </summary>
  Private Sub mySite_RemovedMission(sender As Site, args As ModifiedListWithUndoEventArgs(Of Mission)) Handles mySite.RemovedMission
    If args.Item Is Mission Then Mission(args.UndoPack) = Nothing
  End Sub
#End Region ' Event handlers

#End Region ' Site assignment

#Region "Memberwise equality"

  ''' <summary>
  ''' Delegates to the = operator, which compares the SOSConstraint state and then the missions with
  ''' no ID map.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As SiteMissionConstraint = TryCast(obj, SiteMissionConstraint)
    Return other IsNot Nothing AndAlso Me = other
  End Function
  ''' <summary>
  ''' Compares missions through idMap, so entities whose GUIDs differ but map to each other can
  ''' still compare equal.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim o As SiteMissionConstraint = TryCast(other, SiteMissionConstraint)
    If o Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    Return Common.Entities.UtilFuncs.EqualsMaybeNull(_mission, o._mission, idMap)
  End Function
  ''' <summary>
  ''' Same comparison as above, but ignores unique identifiers at this level and for the mission.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim o As SiteMissionConstraint = TryCast(other, SiteMissionConstraint)
    If o Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Return NonGUIDEqualsMaybeNull(_mission, o._mission)
  End Function
  Public Shared Operator =(o1 As SiteMissionConstraint, o2 As SiteMissionConstraint) As Boolean
    If o1 Is o2 Then Return True
    If Not CType(o1, SOSConstraint) = CType(o2, SOSConstraint) Then Return False
    Return Common.Util.UtilFuncs.EqualsMaybeNull(o1._mission, o2._mission, Nothing)
  End Operator
  Public Shared Operator <>(o1 As SiteMissionConstraint, o2 As SiteMissionConstraint) As Boolean
    Return Not o1 = o2
  End Operator

#End Region ' Memberwise equality

#Region "Serialization"

  ''' <summary>
  ''' Writes Guid.Empty when no mission is assigned.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    Dim missionID As Guid = If(_mission Is Nothing, Guid.Empty, _mission.GUID)
    into.AddGuid(MISSION_ID_TAG, missionID)
    Return errLog
  End Function

  ''' <summary>
  ''' Only the ID is kept, because the site's missions may not be loaded yet; a missing tag yields
  ''' Guid.Empty.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Defer retrieving IDs for subsequent method calls
    _resDat = New ResolveData() With { _
      .MissionID = ExtractGuid(from, MISSION_ID_TAG, Guid.Empty, errLog, StringID, "No Mission Assigned")}

    Return errLog
  End Function

  ''' <summary>
  ''' Example: an ID that Site.ResolveID maps to a listed mission fills _mission, the ID is zeroed,
  ''' and _resDat is dropped. An ID not found keeps _resDat for VerifyAllReferencesResolved to
  ''' report. A stored Guid.Empty just drops _resDat, leaving _mission Nothing, which
  ''' CheckHasMission reports instead.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _resDat Is Nothing Then Return
    If _resDat.MissionID <> Guid.Empty Then
      If Site.Missions.TryGetItem(Site.ResolveID(_resDat.MissionID), _mission) Then
        _resDat.MissionID = Guid.Empty
      End If
    End If
    If _resDat.MissionID = Guid.Empty Then _resDat = Nothing
  End Sub

  ''' <summary>
  ''' Logs URESOLVED_MISSION only while a non-empty ID is still pending, passing the GUID text as
  ''' {2}.
  ''' </summary>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    If _resDat Is Nothing Then Return errLog

    ' Verify mission
    If _resDat.MissionID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.URESOLVED_MISSION, errLog, Me, _
      Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(Site.GetTypeAndIDString()), _resDat.MissionID.ToString())
    Return errLog

  End Function

#End Region ' Serialization

End Class
