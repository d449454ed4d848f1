Imports System.ComponentModel, System.Reflection
Imports System.ComponentModel.DataAnnotations
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified, TMO
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

<TypeNameAttribute("site mission function metric")>
Public MustInherit Class SiteMissionFunctionConstraint
    Inherits SiteConstraint

#Region "Enumerations"
    ''' <summary>
    ''' These members are archived as their Int32 values (POST_STARTUP = 0, STARTUP = 1, OVERALL =
    ''' 2, N_A = 3), so reordering them or inserting one ahead of another changes the meaning of
    ''' phases already saved.
    ''' </summary>
    Public Enum PHASE_ENUM
        <Display(Name:="Post Startup Only")> POST_STARTUP
        <Display(Name:="Startup Only")>      STARTUP
        <Display(Name:="Overall")>           OVERALL
        <Display(Name:="N/A")>               N_A
    End Enum
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised prior to changing a metric's treated mission function.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangingMissionFunction As EventHandler(Of SiteMissionFunctionConstraint, ModifyingValueEventArgs(Of MissionFunction))
    ''' <summary>
    ''' Raised after changing a metric's treated mission function but prior to raising ChangedMissionFunction.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event AfterChangingMissionFunction As EventHandler(Of SiteMissionFunctionConstraint, ModifyingValueEventArgs(Of MissionFunction))
    ''' <summary>
    ''' Raised after changing a metric's treated mission function.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangedMissionFunction As EventHandler(Of SiteMissionFunctionConstraint, ModifiedValueWithUndoEventArgs(Of MissionFunction))
    ''' <summary>
    ''' Raised if a mission function change was canceled.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangeMissionFunctionCanceled As EventHandler(Of SiteMissionFunctionConstraint, ModifyValueCanceledEventArgs(Of MissionFunction))

    ''' <summary>
    ''' Raised prior to changing a metric's phase.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangingPhase As EventHandler(Of SiteMissionFunctionConstraint, ModifyingValueEventArgs(Of PHASE_ENUM))
    ''' <summary>
    ''' Raised after changing a metric's phase but prior to raising ChangedPhase.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event AfterChangingPhase As EventHandler(Of SiteMissionFunctionConstraint, ModifyingValueEventArgs(Of PHASE_ENUM))
    ''' <summary>
    ''' Raised after changing a metric's phase.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangedPhase As EventHandler(Of SiteMissionFunctionConstraint, ModifiedValueWithUndoEventArgs(Of PHASE_ENUM))
    ''' <summary>
    ''' Raised if change canceled.
    ''' </summary>
    ''' <remarks>
    ''' Sender is this object.
    ''' </remarks>
    Public Event ChangePhaseCanceled As EventHandler(Of SiteMissionFunctionConstraint, ModifyValueCanceledEventArgs(Of PHASE_ENUM))
#End Region

#Region "Fields/Constants"
    ''' <summary>
    ''' Enumerates the different errors that may be encountered when verifying usability.
    ''' </summary>
    Private Enum ERRS
        ''' <summary>
        ''' Each member is a key into LOGENTMGR and must have a prototype assigned in the shared
        ''' constructor before it can be logged.
        ''' </summary>
        NO_MISSION_FUNC
        INVALID_PHASE
        URESOLVED_MISSION_FUNC
    End Enum
    ''' <summary>
    ''' Used to construct log entires specific to this class.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SiteMissionFunctionConstraint), False)

    ''' <summary>
    ''' Stores the property information for the mission function.
    ''' </summary>
    Private Shared ReadOnly MISSION_FUNC_PROP As PropertyInfo = GetType(SiteMissionFunctionConstraint).GetProperty(NameOf(MissionFunction), Type.EmptyTypes)
    ''' <summary>
    ''' Stores the property information for the simulation phase.
    ''' </summary>
    Private Shared ReadOnly PHASE_PROP As PropertyInfo = GetType(SiteMissionFunctionConstraint).GetProperty(PHASE_TAG, Type.EmptyTypes)
    ''' <summary>
    ''' The tag used to identify the mission function ID when archiving to XML.
    ''' </summary>
    Private Const MISSION_FUNC_ID_TAG As String = "MissionFunctionID"
    ''' <summary>
    ''' The tag used to identify the simulation phase when archiving to XML.
    ''' </summary>
    Private Const PHASE_TAG As String = "Phase"

    ''' <summary>
    ''' Stores the value of the mission function for which metrics are to be considered
    ''' </summary>
    Private _missFunc As MissionFunction
    ''' <summary>
    ''' Stores the value of the simulation phase to which to apply this metric
    ''' </summary>
    Private _phase As PHASE_ENUM = PHASE_ENUM.N_A
    ''' <summary>
    ''' A data storage mechanism used during the deserialization process to store the data needed to resolve data references.
    ''' </summary>
    Private _resDat As ResolveData
#End Region

#Region "Properties"
    ''' <summary>
    ''' Overrides Name to return the name of the actual metric's type.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SiteMissionFunctionConstraint)(Me, "Name")
        End Get
    End Property
    ''' <summary>
    ''' Gets a string summarizing this metric.
    ''' </summary>
    ''' <param name="inHTML">Flag indicating if the summary should be prepared in HTML format or not.</param>
    ''' <returns>The summary of this metric in the requested format.</returns>
    Public Overrides ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
        Get
            Dim lim As String = SingleValueLimit.ToString(PreferredFormat)
            Dim obj As String = SingleValueObjective.ToString(PreferredFormat)
            ' With no mission function, this part of the summary is empty. Otherwise it is the
            ' function's StringID followed by ", ", in bold when inHTML is set.
            Dim func As String = HTML.Bold(If(_missFunc Is Nothing, String.Empty, _missFunc.StringID & ", "), inHTML)

            ' For example, a limit of 5 and an objective of 3 give "Limit 5, Objective 3", then a
            ' line break, then the mission function part. The whole string is wrapped in html tags
            ' only when inHTML is set.
            Return (If(inHTML, "<html>", "")) & "Limit " & lim & ", Objective " & obj & HTML.Newline(inHTML, 1) & func & (If(inHTML, "</html>", ""))
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the phase of the simulation to which this metric should be applied.
    ''' </summary>
    <EventAffiliatedValue(), Description("The simulation phase to which to apply this metric.")>
    Public Property Phase() As PHASE_ENUM
        Get
            Return _phase
        End Get
        Set(ByVal value As PHASE_ENUM)
            ' The plain setter wraps the change in its own new undo pack, so each such assignment
            ' is a separate undo step.
            Phase(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the phase to which to apply this metric.
    ''' </summary>
    ''' <param name="value">The new phase to use.</param>
    ''' <param name="undos">The undo pack to which to add this change.</param>
    Public WriteOnly Property Phase(ByVal undos As IUndoPack) As PHASE_ENUM
        Set(ByVal value As PHASE_ENUM)
            ' An unchanged value returns early, so no events fire and no undo entry is added.
            If (value = _phase) Then Return

            'else
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SiteMissionFunctionConstraint, PHASE_ENUM)(Me,
                                                                                                          Me.StringID,
                                                                                                          PHASE_TAG,
                                                                                                          _phase,
                                                                                                          value,
                                                                                                          Sub(v As PHASE_ENUM) ResetPhase(v),
                                                                                                          ChangingPhaseEvent,
                                                                                                          AfterChangingPhaseEvent,
                                                                                                          ChangedPhaseEvent,
                                                                                                          ChangePhaseCanceledEvent,
                                                                                                          AddressOf MyBase.RaisePropertyChanged,
                                                                                                          PHASE_PROP,
                                                                                                          PHASE_TAG,
                                                                                                          Common.Entities.UtilFuncs.BuildChangeDescription("phase", Me, Phase, value),
                                                                                                          undos,
                                                                                                          Nothing,
                                                                                                          True)
        End Set
    End Property
    ''' <summary>
    ''' Description to apply to the phase to which to apply this metric.
    ''' </summary>
    Public Shared ReadOnly Property PhaseDescription As String
        Get
            ' PHASE_TAG serves both as the archive tag and as the member name looked up here and
            ' in PHASE_PROP, so it must stay equal to the name of the Phase property. Because
            ' Phase is also declared with an undo-pack parameter, PHASE_PROP passes
            ' Type.EmptyTypes to pick the parameterless Phase.
            Return GetDisplayValue(GetType(SiteMissionFunctionConstraint), PHASE_TAG)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the mission function to which this metric should be applied.
    ''' </summary>
    <EventAffiliatedValue(), Description("The tier of mission function to which this metric should be applied.")>
    Public Property MissionFunction() As MissionFunction
        Get
            Return _missFunc
        End Get
        Set(value As MissionFunction)
            ' The plain setter wraps the change in its own new undo pack, so each such assignment
            ' is a separate undo step.
            MissionFunction(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the mission function to which this metric should be applied.
    ''' </summary>
    ''' <param name="value">The mission function to assign.</param>
    ''' <param name="undos">The undo pack to which to add this change.</param>
    Public WriteOnly Property MissionFunction(ByVal undos As IUndoPack) As MissionFunction
        Set(ByVal value As MissionFunction)
            ' The comparison is by reference, so assigning the same instance does nothing. A
            ' different instance always goes through the undoable change, even when it compares
            ' equal.
            If (value Is _missFunc) Then Return

            'else
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SiteMissionFunctionConstraint, MissionFunction)(Me,
                                                                                                               Me.StringID,
                                                                                                               "Mission",
                                                                                                               _missFunc,
                                                                                                               value,
                                                                                                               Sub(v As MissionFunction) ResetMissionFunction(v),
                                                                                                               ChangingMissionFunctionEvent,
                                                                                                               AfterChangingMissionFunctionEvent,
                                                                                                               ChangedMissionFunctionEvent,
                                                                                                               ChangeMissionFunctionCanceledEvent,
                                                                                                               AddressOf MyBase.RaisePropertyChanged,
                                                                                                               MISSION_FUNC_PROP,
                                                                                                               "Mission Function",
                                                                                                               Common.Entities.UtilFuncs.BuildChangeDescription("mission function", Me, Me.MissionFunction, value),
                                                                                                               undos,
                                                                                                               Nothing,
                                                                                                               True)
        End Set
    End Property
    ''' <summary>
    ''' Description to apply to the mission function to which to apply this metric.
    ''' </summary>
    Public Shared ReadOnly Property MissionFunctionDescription As String
        Get
            ' This literal must match the MissionFunction property's name for the display lookup
            ' to find it.
            Return GetDisplayValue(GetType(SiteMissionFunctionConstraint), "MissionFunction")
        End Get
    End Property

    ''' <summary>
    ''' Gets the default phase in which to apply this metric.
    ''' </summary>
    Public MustOverride ReadOnly Property DefaultPhase As PHASE_ENUM
    ''' <summary>
    ''' Gets the set of allowed phases for this metric.
    ''' </summary>
    Public MustOverride ReadOnly Property AllowedPhases As IReadOnlyCollection(Of PHASE_ENUM)
#End Region

#Region "Validation"
    ''' <summary>
    ''' Verifies that an assigned mission function exists.
    ''' </summary>
    ''' <param name="errLog">The log to which to write any errors.  If null, a log is created.</param>
    ''' <returns>errLog, or a new log if errLog was null.</returns>
    Public Overridable Function CheckHasMission(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If (_missFunc Is Nothing) Then
            ' The two arguments fill {0} (this metric) and {1} (its site) of the NO_MISSION_FUNC
            ' prototype.
            LOGENTMGR.AddEntryIf(ERRS.NO_MISSION_FUNC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(Me.Site.GetTypeAndIDString))
        End If

        Return errLog
    End Function
    ''' <summary>
    ''' Verifies that an assigned phase is among the allowed phases.
    ''' </summary>
    ''' <param name="errLog">The log to which to write any errors.  If null, a log is created.</param>
    ''' <returns>errLog, or a new log if errLog was null.</returns>
    Public Overridable Function CheckPhase(Optional ByVal errLog As Log = Nothing) As Log
        ' The result is assigned back, so a null errLog is replaced by the log that is created and
        ' returned.
        errLog = ValidateLog(errLog)

        ' The field starts at N_A, and the constructors leave it there instead of using
        ' DefaultPhase. A derived metric whose AllowedPhases excludes N_A therefore fails this
        ' check until a phase is assigned.
        If (Not Me.AllowedPhases.Contains(Me._phase)) Then
            ' The third argument fills {2} with the phase's display name. For example, N_A is
            ' shown as "N/A".
            LOGENTMGR.AddEntryIf(ERRS.INVALID_PHASE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(Me.Site.GetTypeAndIDString), GetEnumDisplayValue(Me._phase, "Name"))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Gets the entry prototypes for this mission function constraint.
    ''' </summary>
    ''' <param name="into">The collection to which to append any found entry prototypes.</param>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' The base prototypes are appended first, then this class's, so the list covers the whole
        ' hierarchy.
        MyBase.GetEntryPrototypes(into)

        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    ''' <summary>
    ''' Registers all log entries associated with the class and all of its bases into the given registry.
    ''' </summary>
    ''' <param name="reg">The registry into which to save the log entries.</param>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Entries are registered for TMO.SOSConstraint and its bases before this class's own
        ' entries are added.
        TMO.SOSConstraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
    ''' <summary>
    ''' Verifies if this metric is usable in computing metric values.  Ensures that the phase is 
    ''' allowed and that a mission function is assigned.
    ''' </summary>
    ''' <param name="errLog">The log to which to write any errors.  If null, a log is automatically created.</param>
    ''' <returns>The log to which errors were written.</returns>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        'Do usability check for base.  
        errLog = MyBase.VerifyUsability(errLog)

        'Now do additional checks and output log to pass back
        CheckPhase(errLog)
        ' Both checks append to the log returned by the base check. The phase is checked before
        ' the mission function.
        Return CheckHasMission(errLog)
    End Function
#End Region

#Region "Implementing IEquatable"
    ''' <summary>
    ''' Tests if two metrics are the same instance.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns>Result of Me == [is other metric instance].</returns>
    ''' <remarks>
    ''' This overrides the base and is implemented to more efficiently check if two metrics are the same, 
    ''' as opposed to relying on comparing unique identifiers (which is much slower).
    ''' </remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then Return True

        'else, try to cast case to a metric and, if successful, compare
        Dim met As SiteMissionFunctionConstraint = TryCast(obj, SiteMissionFunctionConstraint)
        If (CObj(met) Is Nothing) Then Return False

        'else, can try to compare
        Return (Me = met)
    End Function
    ''' <summary>
    ''' Compares this metric to a given other metric and determines if they are meaningfully equal.
    ''' </summary>
    ''' <param name="other">The other metric to which to compare.</param>
    ''' <param name="idMap"></param>
    ''' <returns></returns>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If (CObj(other) Is Me) Then Return True

        Dim met As SiteMissionFunctionConstraint = TryCast(other, SiteMissionFunctionConstraint)
        If ((met) Is Nothing) Then Return False

        ' The inherited values are compared first, so a mismatch there skips the mission function
        ' comparison.
        If Not MyBase.Equals(other, idMap) Then Return False

        ' The mission functions are compared through idMap, so functions with different GUIDs can
        ' still count as equal when the map relates them. Two Nothing values also compare equal.
        Return (Me._phase = met._phase) AndAlso Common.Entities.UtilFuncs.EqualsMaybeNull(Of MissionFunction, MissionFunction)(Me._missFunc, met._missFunc, idMap)
    End Function
    ''' <summary>
    ''' Compares this metric for equality to another, not including any unique identifiers explicitly or implicitly.
    ''' </summary>
    ''' <param name="other">The other object against which to test equality.</param>
    ''' <returns>True if are equal, excluding unique identifiers, false otherwise.</returns>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If (CObj(other) Is Me) Then Return True

        Dim met As SiteMissionFunctionConstraint = TryCast(other, SiteMissionFunctionConstraint)
        If ((met) Is Nothing) Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        ' The mission functions are compared without GUIDs, so two metrics that differ only in
        ' their functions' identifiers compare equal.
        Return (Me._phase = met._phase) AndAlso NonGUIDEqualsMaybeNull(Me._missFunc, met._missFunc)
    End Function
    ''' <summary>
    ''' Overloads the equivalence operator to determine if two metric objects are meaningfully equal.
    ''' </summary>
    ''' <param name="o1">A metric object.</param>
    ''' <param name="o2">A metric object.</param>
    ''' <returns>True if the objects are meaningfully equal.  False, otherwise.</returns>
    Public Overloads Shared Operator =(ByVal o1 As SiteMissionFunctionConstraint, ByVal o2 As SiteMissionFunctionConstraint) As Boolean
        ' Reference identity short-circuits the comparison, including when both operands are
        ' Nothing.
        If (CObj(o1) Is CObj(o2)) Then Return True

        ' Casting both sides to TMO.SOSConstraint selects the base type's equality operator for
        ' the inherited values; comparing the operands as this type would call this operator again
        ' and recurse without end.
        If Not CType(o1, TMO.SOSConstraint) = CType(o2, TMO.SOSConstraint) Then Return False

        ' No ID map is passed, so the mission functions are compared without GUID remapping,
        ' unlike the Equals overload that takes an idMap.
        Return (o1._phase = o2._phase) AndAlso (Common.Util.UtilFuncs.EqualsMaybeNull(Of MissionFunction, MissionFunction)(o1._missFunc, o2._missFunc, Nothing))
    End Operator
    ''' <summary>
    ''' Overloads the inequality operator to determine if two metric objects are not meaningfully equal.
    ''' </summary>
    ''' <param name="o1">A metric object.</param>
    ''' <param name="o2">A metric object.</param>
    ''' <returns>True if the objects are not meaningfully equal.  False if they are.</returns>
    Public Overloads Shared Operator <>(ByVal o1 As SiteMissionFunctionConstraint, ByVal o2 As SiteMissionFunctionConstraint) As Boolean
        ' Defining inequality as the negation of = keeps the two operators consistent.
        Return Not (o1 = o2)
    End Operator
#End Region

#Region "Implementing IArchivable"
    ''' <summary>
    ''' Archives this object to XML.
    ''' </summary>
    ''' <param name="typeTag">The tag to be applied to the type.</param>
    ''' <param name="into">The serialization node into which to add this object's values.</param>
    ''' <param name="forAppVersion">The version of the application for which the data is being serialized.</param>
    ''' <param name="errLog">The log to which to record any errors that may occur.  If null, a log will be automatically generated.</param>
    ''' <returns>The error log to which any issues were recorded.</returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        'first serialize type and base object properties
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        'now serialize members 
        into.AddGuid(MISSION_FUNC_ID_TAG, If(_missFunc Is Nothing, Guid.Empty, _missFunc.GUID))
        ' The phase is stored as its numeric enum value, for example STARTUP is written as 1.
        into.AddInt32(PHASE_TAG, _phase)

        'output log to pass back
        Return errLog
    End Function
    ''' <summary>
    ''' Populates data into this object based on the data contained within XML.
    ''' </summary>
    ''' <param name="typeTag">The tag used to identify the type of this object.</param>
    ''' <param name="from">The serialization node from which this object's values should be populated.</param>
    ''' <param name="forAppVersion">The version of the application for which the data is being deserialized.</param>
    ''' <param name="errLog">The log to which to record any errors that may occur.  If null, a log will be automatically generated.</param>
    ''' <returns>The error log to which any issues were recorded.</returns>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        'First do base-metric deserialization
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'now do local object deserialization
        'extract ID of resource
        _resDat = New ResolveData With {.MissionFunctionID = ExtractGuid(from, MISSION_FUNC_ID_TAG, Guid.Empty, errLog, Me.StringID, "No Mission Function Assigned")}

        'extract phase
        Dim phseDef As PHASE_ENUM = Me.DefaultPhase
        ' DefaultPhase is used only when the archive has no phase entry. A stored number that is
        ' not one of this metric's AllowedPhases is accepted here and reported later by
        ' CheckPhase.
        _phase = ExtractInt32(from, PHASE_TAG, phseDef, errLog, Me.StringID, GetEnumDisplayValue(phseDef, "Name"))

        'output log to pass back
        Return errLog
    End Function

    ''' <summary>
    ''' Resolves all references stored during deserialization
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        'do base actions
        MyBase.ResolveAllReferences()

        'then resolve own data
        If (_resDat Is Nothing) Then Return

        ' The site's list is searched with the ID mapped through Site.ResolveID, not the archived
        ' ID directly. On a hit, TryGetItem writes the match into _missFunc and the pending ID is
        ' cleared. On a miss, the ID is kept so that VerifyAllReferencesResolved can report it.
        If (_resDat.MissionFunctionID <> Guid.Empty) AndAlso (Me.Site.MissionFunctions.TryGetItem(Me.Site.ResolveID(_resDat.MissionFunctionID), Me._missFunc)) Then _resDat.MissionFunctionID = Guid.Empty
        ' An empty ID means either nothing was archived or the lookup succeeded. Either way there
        ' is nothing left to resolve, so the pending data is dropped and
        ' VerifyAllReferencesResolved logs nothing.
        If (_resDat.MissionFunctionID = Guid.Empty) Then _resDat = Nothing
    End Sub
    ''' <summary>
    ''' Verifies that all references have been successfully resolved following a call to ResolveAllReferences.
    ''' </summary>
    ''' <param name="errLog">The error log to which to note any resolution errors.  If null, a new log will be created.</param>
    ''' <returns>The error log to which any resolution errors were noted.</returns>
    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' No pending data means the mission function either resolved or was never archived, so
        ' there is nothing further to report.
        If (_resDat Is Nothing) Then Return errLog

        'log notification as needed
        If (_resDat.MissionFunctionID <> Guid.Empty) Then LOGENTMGR.AddEntryIf(ERRS.URESOLVED_MISSION_FUNC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), FirstCharUpper(Me.Site.GetTypeAndIDString), _resDat.MissionFunctionID.ToString)

        Return errLog
    End Function
#End Region

#Region "Object Reset Functions"
    ''' <summary>Resets the mission function to the requested value.</summary>
    ''' <param name="mf">The mission function to assign.</param>
    Public Sub ResetMissionFunction(ByVal mf As MissionFunction)
        ' This assigns the field directly, with no events and no undo entry. It is the apply
        ' callback the undo manager uses in both directions, so it must not route back through the
        ' MissionFunction setter.
        _missFunc = mf
    End Sub
    ''' <summary>Resets the phase to the requested value.</summary>
    ''' <param name="phse">The phase to assign.</param>
    Public Sub ResetPhase(ByVal phse As PHASE_ENUM)
        ' This assigns the field directly, with no events and no undo entry. It is the apply
        ' callback the undo manager uses in both directions, so it must not route back through the
        ' Phase setter.
        _phase = phse
    End Sub
#End Region

#Region "Handlers"
    ''' <summary>
    ''' Reponds to the site removing a mission function by clearing any associated metrics.
    ''' </summary>
    ''' <param name="sender">The owner.</param>
    ''' <param name="args">The arguments.</param>
    Private Sub mySite_RemovedMissionFunction(ByVal sender As Site, ByVal args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles mySite.RemovedMissionFunction
        ' Only a removal of the exact instance this metric targets clears it. The removal's undo
        ' pack is passed so the clearing is recorded in the same pack as the removal itself.
        If (CObj(args.Item) Is MissionFunction) Then Me.MissionFunction(args.UndoPack) = Nothing
    End Sub
#End Region

#Region "ResolveData"
    ''' <summary>
    ''' A data storage mechanism used during the deserialization process to store the data needed to resolve data references.
    ''' </summary>
    Private Class ResolveData
        ''' <summary>
        ''' Storage mechanism for reasource name ID
        ''' </summary>
        Public Property MissionFunctionID As Guid
    End Class
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Sets up the log entry prototypes for this class.
    ''' </summary>
    Shared Sub New()
        ' The shared constructor runs before any instance exists, so every prototype is registered
        ' before the first check can log an entry. The {n} placeholders are filled, in order, by
        ' the trailing arguments passed to AddEntryIf.
        LOGENTMGR.Prototype(ERRS.NO_MISSION_FUNC) = MakePrototype(LogCategories.Error Or LogCategories.Error,
                                                                  "{0} of {1} does not have an assigned mission function.",
                                                                  "Mission function related metrics must be targeted at specific mission functions and a mission function has not been assigned to this one.",
                                                                  New String() {"The type and name of this metric.", "The type and name of the owner of this metric."})
        LOGENTMGR.Prototype(ERRS.INVALID_PHASE) = MakePrototype(LogCategories.Error Or LogCategories.Error,
                                                                "{0} of {1} does not allow use of phase {2}",
                                                                "Different mission function metrics may allow application of a limited subset of possible simulation phases.  This one does not allow the one specified.",
                                                                New String() {"The type and name of this metric.", "The type and name of the owner of this metric.", "The phase that is not allowed by this mission function metric."})
        LOGENTMGR.Prototype(ERRS.URESOLVED_MISSION_FUNC) = MakePrototype(LogCategories.Error,
                                                                         "{0} of {1} was unable to resolve the mission function using the current mission function list.  The ID not found is {2}.",
                                                                         "This issue occurs when one or more of the mission functions that existed when this metric was created can no longer be found.  Unfortunately, beyond the unique identifier, no other information about the missing mission function is available.  It is recommended that you re-assess the mission function for this constraint and create any needed mission functions anew.",
                                                                         New String() {"The type and name of this mission function constraint.", "The type and name of the site owner of this mission function constraint.", "The unique identifier of the mission function that cannot be found."})
        ' This runs after all prototypes are assigned, so it covers every entry this class
        ' defines.
        LOGENTMGR.AssertEntityType(GetType(SiteMissionFunctionConstraint))
    End Sub
    ''' <summary>
    ''' Creates a new metric object.
    ''' </summary>
    ''' <param name="forSite">The site to which this object belongs.</param>
    Public Sub New(ByVal forSite As Site)
        ' The phase starts at N_A here, not at DefaultPhase.
        MyBase.New(forSite)
    End Sub
    ''' <summary>
    ''' Creates a new named metric object.
    ''' </summary>
    ''' <param name="forSite">The site to which this object belongs.</param>
    ''' <param name="name">The name of this metric.</param>
    ''' <param name="units">The units to use.</param>
    Public Sub New(ByVal forSite As Site, ByVal name As String, Optional ByVal units As String = "")
        MyBase.New(forSite, name, units)
    End Sub
    ''' <summary>
    ''' Creates a new metric object from a given prototype.
    ''' </summary>
    ''' <param name="forProto">The prototype from which to build the new metric object.</param>
    ''' <param name="forSite">The site to which this object belongs.</param>
    Public Sub New(ByVal forProto As Prototype, ByVal forSite As Site)
        MyBase.New(forProto, forSite)
    End Sub
    ''' <summary>
    ''' Creates a new metric object from an existing one.
    ''' </summary>
    ''' <param name="copy">The metric to copy.</param>
    ''' <param name="copyUID">Flag to indicate if the unique ID should be copied or not.</param>
    Public Sub New(ByVal copy As SiteMissionFunctionConstraint, Optional ByVal copyUID As Boolean = False)
        ' Unlike the overload that takes a site, this one defaults copyUID to False, so a plain
        ' copy gets its own unique ID unless asked otherwise.
        Me.New(copy, copy.Site, copyUID)
    End Sub
    ''' <summary>
    ''' Creates a new metric object from an existing one.
    ''' </summary>
    ''' <param name="copy">The metric to copy.</param>
    ''' <param name="forSite">The site to which this object belongs.</param>
    ''' <param name="copyUID">Flag to indicate if the unique ID should be copied or not.</param>
    Public Sub New(ByVal copy As SiteMissionFunctionConstraint, ByVal forSite As Site, Optional copyUID As Boolean = True)
        ' The base copy runs first, so the site and inherited values are set before this class's
        ' fields are copied.
        MyBase.New(copy, forSite, copyUID)

        'copy the phase
        _phase = copy._phase

        ' A mission function belongs to its site, so the reference is shared only when the copy
        ' stays on the same site. For another site, only the GUID is kept, and _missFunc remains
        ' Nothing until ResolveAllReferences finds a match in the new site's list.
        If (CObj(forSite) Is copy.Site) Then
            'can copy all information efficiently
            _missFunc = copy._missFunc
        Else
            'Create new resolution data for this
            Dim missFuncID As Guid = If((copy._missFunc Is Nothing), Guid.Empty, copy._missFunc.GUID)
            ' A source with no mission function yields Guid.Empty, which ResolveAllReferences
            ' treats as nothing to resolve.
            _resDat = New ResolveData With {.MissionFunctionID = missFuncID}
        End If
    End Sub
#End Region

End Class
