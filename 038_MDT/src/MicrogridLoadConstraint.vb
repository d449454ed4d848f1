Imports Microsoft.VisualBasic.CompilerServices
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Util
Imports Common.Entities
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Logging
Imports Common.Events
Imports Common.Units

Imports TMO.DeviceObjective.Metric

Imports System.Reflection
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Forms.Design

Imports DRANONO

''' <summary>
''' This is the base class for load metrics. Subclasses decide which phases are allowed and which
''' phase is the default when a stored value is missing.
''' </summary>
<TypeName("microgrid load metric")>
Public MustInherit Class MicrogridLoadConstraint
    Inherits MicrogridConstraint

    '''<summary>Enumerates the different phase in which to apply the constraint</summary>
    Public Enum PHASE_ENUM
        <Display(Name:="Post Startup Only")>
        POST_STARTUP
        <Display(Name:="Startup Only")>
        STARTUP
        <Display(Name:="Overall")>
        OVERALL
        ''' <summary>
        ''' N_A is the initial value of _phase for a new constraint, and it is also what a
        ''' constraint stays at until a phase is set.
        ''' </summary>
        <Display(Name:="N/A")>
        N_A
    End Enum

    ''' <summary>A helper private class for resolving post deserialization.</summary>
    Private Class ResolveData
#Region "Auto-Implemented"
        ''' <summary>
        ''' Guid.Empty means the saved constraint had no tier.
        ''' </summary>
        Public Property LoadTierID As Guid
#End Region
    End Class

    ''' <summary>Indicates all of the different errors that can occur with this class.</summary>
    Private Enum ERRS
        ''' <summary>Indicates that there is no load tier assigned to the constraint.</summary>
        NO_TIER
        ''' <summary>Indicates that the phase assigned to the constraint is not allowed.</summary>
        INVALID_PHASE
        ''' <summary>Indicates that the load tier assigned to the constraint is not used in the microgrid.</summary>
        TIER_NOT_USED_IN_MG
        ''' <summary>Indicates that the load tier cannot be deserialized.</summary>
        URESOLVED_LOAD_TIER
    End Enum

    ''' <summary>Tracks how specific log entries for this type of constraint.</summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MicrogridLoadConstraint), False)

    ''' <summary>Stores the property object for the tier property</summary>
    Public Shared ReadOnly TIER_PROP As PropertyInfo = GetType(MicrogridLoadConstraint).GetProperty("LoadTier", Type.EmptyTypes)
    ''' <summary>Stores the property object for the phase property</summary>
    Public Shared ReadOnly PHASE_PROP As PropertyInfo = GetType(MicrogridLoadConstraint).GetProperty(PHASE_TAG, Type.EmptyTypes)

    '''<summary>The tag used to save the load tier ID of this constraint.</summary>
    Private Const LOAD_TIER_ID_TAG As String = "LoadTierID"
    '''<summary>The tag used to save the phase of this constraint.</summary>
    Private Const PHASE_TAG As String = "Phase"

    '''<summary>Stores the tier of interest.</summary>
    Private _tier As LoadTier = Nothing
    '''<summary>Stores the phase of interest.</summary>
    Private _phase As PHASE_ENUM = PHASE_ENUM.N_A

    '''<summary>Holds data to resolve when deserializing.</summary>
    Private _resDat As ResolveData = Nothing

    '''<summary>Returns the description of LoadTier of the class.</summary>
    Public Shared ReadOnly Property LoadTierDescription As String
        Get
            ' The display text is found by the property name string, so renaming LoadTier requires
            ' updating this literal.
            Return GetDisplayValue(GetType(MicrogridLoadConstraint), "LoadTier")
        End Get
    End Property
    '''<summary>Returns the description of Phase of the class.</summary>
    Public Shared ReadOnly Property PhaseDescription As String
        Get
            Return GetDisplayValue(GetType(MicrogridLoadConstraint), PHASE_TAG)
        End Get
    End Property

    '''<summary>The phases to which the constraint is applicable.</summary>
    Public MustOverride ReadOnly Property AllowedPhases As IReadOnlyCollection(Of PHASE_ENUM)
    '''<summary>Indicates the default phase to which the constraint is asigned.</summary>
    Public MustOverride ReadOnly Property DefaultPhase As PHASE_ENUM

    '''<summary>The used driver instance.</summary>
    Private WithEvents myDriver As Driver = Driver.INSTANCE

#Region "Events"

    '''<summary>Raised before the load tier is changed.</summary>
    Public Event ChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyingValueEventArgs(Of LoadTier))
    '''<summary>Raised after the load tier has been changed but before the change is finalized.</summary>
    Public Event AfterChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyingValueEventArgs(Of LoadTier))
    '''<summary>Raised when the load tier has been changed.</summary>
    Public Event ChangedLoadTier As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifiedValueWithUndoEventArgs(Of LoadTier))
    '''<summary>Raised when a change of the load tier has been canceled.</summary>
    Public Event ChangeLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyValueCanceledEventArgs(Of LoadTier))

    '''<summary>Raised before the phase is changed.</summary>
    Public Event ChangingPhase As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyingValueEventArgs(Of PHASE_ENUM))
    '''<summary>Raised after the phase has been changed but before the change is finalized.</summary>
    Public Event AfterChangingPhase As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyingValueEventArgs(Of PHASE_ENUM))
    '''<summary>Raised when the phase has been changed.</summary>
    Public Event ChangedPhase As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifiedValueWithUndoEventArgs(Of PHASE_ENUM))
    '''<summary>Raised when a change of the phase has been canceled.</summary>
    Public Event ChangePhaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridLoadConstraint, ModifyValueCanceledEventArgs(Of PHASE_ENUM))

#End Region

#Region "Constructors"

    '''<summary>Creates a new load constraint for the given microgrid.</summary>
    '''<param name="forMG">The microgrid that owns this constraint.</param>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    '''<summary>Creates a new load constraint with the given name and units for the given microgrid.</summary>
    '''<param name="forMG">The microgrid that owns this constraint.</param>
    '''<param name="name">The name of this constraint.</param>
    '''<param name="units">The units of this constraint.</param>
    Public Sub New(ByVal forMG As Microgrid, ByVal name As String, Optional ByVal units As String = "")
        MyBase.New(forMG, name, units)
    End Sub

    '''<summary>Creates a new load constraint from the given prototype for the given microgrid.</summary>
    '''<param name="forProto">The prototype from which to build this constraint.</param>
    '''<param name="forMG">The microgrid that owns this constraint.</param>
    Public Sub New(ByVal forProto As MicrogridConstraint.Prototype, ByVal forMG As Microgrid)
        MyBase.New(forProto, forMG)
    End Sub

#End Region

#Region "Shallow copy"

    '''<summary>Creates a new constraint with the same parameters as the given one.</summary>
    '''<param name="copy">The constraint to copy the basic parameters from to this new one.</param>
    ''' <param name="copyUID">True if the unique ID should be preserved in the copy, false to generate
    ''' a new unique ID.  [default = false]</param>
    Public Sub New(ByVal copy As MicrogridLoadConstraint, Optional ByVal copyUID As Boolean = False)
        ' This overload keeps the copy's microgrid and defaults to a new unique ID. The overload
        ' that takes a microgrid defaults to keeping the ID.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    '''<summary>Creates a new constraint with the same parameters as the given one.</summary>
    '''<param name="copy">The constraint to copy the basic parameters from to this new one.</param>
    ''' <param name="copyUID">True if the unique ID should be preserved in the copy, false to generate
    ''' a new unique ID.  [default = true]</param>
    Public Sub New(ByVal copy As MicrogridLoadConstraint, ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forMG, copyUID)

        ' The copy shares the same LoadTier instance and is not given its own. Because equality
        ' compares tiers by reference, the copy still compares equal on tier. Pending
        ' deserialization data is not copied.
        Me._tier = copy._tier
        Me._phase = copy._phase
    End Sub

#End Region

#Region "Properties"

    '''<inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of MicrogridLoadConstraint)(Me, "Name")
        End Get
    End Property

    '''<inheritdoc/>
    Public Overrides ReadOnly Property Summary(Optional ByVal inHTML As Boolean = True) As String
        Get
            Dim singleLimit As String = SingleValueLimit.ToString(PreferredFormat)
            Dim singleObj As String = SingleValueObjective.ToString(PreferredFormat)

            ' For example, the second line reads "T1, Startup Only", or only "Startup Only" when
            ' no tier is set. The tier part is bold when HTML is requested.
            Dim tierPart As String = HTML.Bold(If(_tier Is Nothing, String.Empty, _tier.StringID & ", "), inHTML)

            ' The phase is shown by its Display name, not by its enum member name.
            Return (If(inHTML, "<html>", "")) & "Limit " & singleLimit & ", Objective " & singleObj &
                   HTML.Newline(inHTML, 1) & tierPart & GetEnumDisplayValue(_phase, "Name") &
                   (If(inHTML, "</html>", ""))
        End Get
    End Property

    '''<summary>The simulation phase to which to apply this metric.</summary>
    <EventAffiliatedValue()>
    <Description("The simulation phase to which to apply this metric.")>
    Public Property Phase() As PHASE_ENUM
        Get
            Return _phase
        End Get
        Set(ByVal value As PHASE_ENUM)
            ' A plain assignment gets its own new UndoPack. Use the indexed overload to group this
            ' change with others into one undo step.
            Phase(New UndoPack("")) = value
        End Set
    End Property

    '''<inheritdoc cref="Phase"/>
    Public WriteOnly Property Phase(ByVal undos As IUndoPack) As PHASE_ENUM
        Set(ByVal value As PHASE_ENUM)
            ' Assigning the current value does nothing: no events are raised and no undo entry is
            ' recorded.
            If value <> _phase Then
                UndoManager.ExecuteUndoablePropertyChange(Me,
                                               Me.StringID,
                                               PHASE_TAG,
                                               _phase,
                                               value,
                                               Sub(v) ResetPhase(v),
                                               ChangingPhaseEvent, AfterChangingPhaseEvent,
                                               ChangedPhaseEvent,
                                               ChangePhaseCanceledEvent,
                                               Sub(s) RaisePropertyChanged(s),
                                               PHASE_PROP,
                                               PHASE_TAG,
                                               Common.Entities.UtilFuncs.BuildChangeDescription(Of PHASE_ENUM)("phase", Me, Me.Phase, value),
                                               undos,
                                               Nothing,
                                               True)
            End If
        End Set
    End Property

    '''<summary>The steady state tier of load to which this metric should be applied.</summary>
    <EventAffiliatedValue()>
    <Description("The tier of load to which this metric should be applied.")>
    Public Property LoadTier() As LoadTier
        Get
            Return _tier
        End Get
        Set(ByVal value As LoadTier)
            ' A plain assignment gets its own new UndoPack. Use the indexed overload to group the
            ' change with others.
            LoadTier(New UndoPack("")) = value
        End Set
    End Property

    '''<inheritdoc cref="LoadTier"/>
    Public WriteOnly Property LoadTier(ByVal undos As IUndoPack) As LoadTier
        Set(ByVal value As LoadTier)
            ' This is a reference comparison, so a different instance with the same GUID still
            ' counts as a change and raises events.
            If value IsNot _tier Then
                UndoManager.ExecuteUndoablePropertyChange(Me,
                                               Me.StringID,
                                               "LoadTier",
                                               _tier,
                                               value,
                                               Sub(v) ResetLoadTier(v),
                                               ChangingLoadTierEvent, AfterChangingLoadTierEvent,
                                               ChangedLoadTierEvent,
                                               ChangeLoadTierCanceledEvent,
                                               Sub(s) RaisePropertyChanged(s),
                                               TIER_PROP,
                                               "Load Tier",
                                               Common.Entities.UtilFuncs.BuildChangeDescription(Of LoadTier)("load tier", Me, Me.LoadTier, value),
                                               undos,
                                               Nothing,
                                               True)
            End If
        End Set
    End Property

#End Region

#Region "Functions"

    '''<summary>Checks to make sure this constraint's phase is applicable.</summary>
    '''<param name="errLog">Holds any errors that occur while attempting to check the assigned phase.</param>
    '''<returns>A reference to the error log that was passed in.</returns>
    Public Overridable Function CheckPhase(Optional ByVal errLog As Log = Nothing) As Log
        errLog = ValidateLog(errLog)

        ' The allowed set comes from the subclass. The initial N_A phase is rejected unless the
        ' subclass lists it.
        If Not AllowedPhases.Contains(_phase) Then
            LOGENTMGR.AddEntryIf(ERRS.INVALID_PHASE, errLog, Me, Driver.LOGENTRYREGISTRY,
                FirstCharUpper(GetTypeAndIDString()),
                FirstCharUpper(Microgrid.GetTypeAndIDString()),
                GetEnumDisplayValue(_phase, "Name"))
        End If

        Return errLog
    End Function

    '''<summary>Checks to make sure this constraint has a load tier defined.</summary>
    '''<param name="errLog">Holds any errors that occur while attempting to check the assigned load tier.</param>
    '''<returns>A reference to the error log that was passed in.</returns>
    Public Overridable Function CheckHasLoadTier(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If _tier Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_TIER, errLog, Me, Driver.LOGENTRYREGISTRY,
                FirstCharUpper(GetTypeAndIDString()),
                FirstCharUpper(Microgrid.GetTypeAndIDString()))
        End If

        Return errLog
    End Function

    '''<summary>Checks to make sure the defined load is used in the microgrid.</summary>
    '''<param name="errLog">Holds any errors that occur while attempting to check the assigned tier usage.</param>
    '''<returns>A reference to the error log that was passed in.</returns>
    Public Overridable Function CheckLoadTierUsable(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' With no tier there is nothing to look up. The missing tier is reported by
        ' CheckHasLoadTier instead, so it is not logged twice.
        If _tier Is Nothing Then Return errLog

        ' The tier must appear among the tiers the microgrid reports as used, or the constraint
        ' would control a load that is never present.
        If Not Microgrid.UsedLoadTiers(True).Contains(_tier) Then
            LOGENTMGR.AddEntryIf(ERRS.TIER_NOT_USED_IN_MG, errLog, Me, Driver.LOGENTRYREGISTRY,
                FirstCharUpper(GetTypeAndIDString()),
                FirstCharUpper(Microgrid.GetTypeAndIDString()),
                FirstCharUpper(_tier.GetTypeAndIDString()))
        End If

        Return errLog
    End Function

#End Region

#Region "Logging"

    ''' <summary>Sets up the log entry prototypes for this type of constraint.</summary>
    Shared Sub New()
        ' The argument lists passed to AddEntryIf must match these placeholders in order: {0} is
        ' the constraint, {1} is its microgrid, and {2} is the phase, tier or GUID.
        LOGENTMGR.Prototype(ERRS.NO_TIER) = MakePrototype(LogCategories.Error,
            "{0} of {1} does not have an assigned load tier.",
            "Load related metrics must be targeted at specific tiers of load and a tier has not been assigned to this one.",
            New String() {"The type and name of this metric.", "The type and name of the owner of this metric."})
        LOGENTMGR.Prototype(ERRS.INVALID_PHASE) = MakePrototype(LogCategories.Error,
            "{0} of {1} does not allow use of phase {2}",
            "Different load metrics may allow application of a limited subset of possible simulation phases.  This one does not allow the one specified.",
            New String() {"The type and name of this metric.", "The type and name of the owner of this metric.", "The phase that is not allowed by this load metric."})
        LOGENTMGR.Prototype(ERRS.TIER_NOT_USED_IN_MG) = MakePrototype(LogCategories.Error,
            "{0} of {1} has {2} assigned as the load tier which is not used in the Microgrid.",
            "Inspection of all loads in the indicated microgrid has shown that the currently assigned tier is not present.  Because of this, it is an error to assign a metric to control it.",
            New String() {"The type and name of this metric.", "The type and name of the owner of this metric.", "The type and name of the assigned load tier."})
        ' This entry is raised only from VerifyAllReferencesResolved, after ResolveAllReferences
        ' could not find the saved ID.
        LOGENTMGR.Prototype(ERRS.URESOLVED_LOAD_TIER) = MakePrototype(LogCategories.Error,
            "{0} of {1} was unable to resolve the load tier using the current load tier list.  The ID not found is {2}.",
            "This issue occurs when changes are made to the load tier list such that a previously used tier is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing tier is available.  It is recommended that you re-assess the tier for this constraint and create any needed tiers anew.",
            New String() {"The type and name of this load constraint.", "The type and name of the microgrid owner of this load constraint.", "The unique identifier of the tier that cannot be found."})
        LOGENTMGR.AssertEntityType(GetType(MicrogridLoadConstraint))
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' The base prototypes come first, so a listing shows the inherited entries before the
        ' load-specific ones.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>This registers all of the log entries for a microgrid load constraint.</summary>
    ''' <param name="reg">The registry in which to register the log entries.</param>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' The base Constraint entries are registered too, because this constraint can raise them
        ' through its base checks.
        DRANONO.Constraint.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    '''<summary>Verifys that the properties assigned to this metric are sufficient for simulation.</summary>
    ''' <param name="errLog">Holds the list of problems encountered in checking.</param>
    ''' <returns>A reference to the error log  passed in.</returns>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' The base checks run first, then tier usage, phase and tier presence. All of them append
        ' to the same log.
        errLog = MyBase.VerifyUsability(errLog)

        CheckLoadTierUsable(errLog)
        CheckPhase(errLog)

        Return CheckHasLoadTier(errLog)
    End Function

#End Region

#Region "Equality"

    ''' <inheritdoc/>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim o As MicrogridLoadConstraint = TryCast(obj, MicrogridLoadConstraint)
        If o Is Nothing Then Return False

        ' This delegates to the shared = operator, which compares the base Constraint state, tier
        ' identity and phase.
        Return Me = o
    End Function

    '<inheritdoc/>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim o As MicrogridLoadConstraint = TryCast(other, MicrogridLoadConstraint)
        If o Is Nothing Then Return False

        If Not MyBase.Equals(other, idMap) Then Return False

        ' The idMap only reaches the base comparison. The tier is compared by reference identity
        ' and is not mapped through the idMap.
        Return o._tier Is _tier AndAlso o._phase = _phase
    End Function

    '<inheritdoc/>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim o As MicrogridLoadConstraint = TryCast(other, MicrogridLoadConstraint)
        If o Is Nothing Then Return False

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Return o._tier Is _tier AndAlso o._phase = _phase
    End Function

    Public Overloads Shared Operator =(ByVal o1 As MicrogridLoadConstraint, ByVal o2 As MicrogridLoadConstraint) As Boolean
        ' This covers the same instance and both operands being Nothing.
        If o1 Is o2 Then Return True
        ' The cast selects the base Constraint operator. Comparing as MicrogridLoadConstraint here
        ' would call this operator again.
        If Not DirectCast(o1, DRANONO.Constraint) = DirectCast(o2, DRANONO.Constraint) Then Return False

        Return o1._tier Is o2._tier AndAlso
               o1._phase = o2._phase
    End Operator
    Public Overloads Shared Operator <>(ByVal o1 As MicrogridLoadConstraint, ByVal o2 As MicrogridLoadConstraint) As Boolean
        ' This is defined through = so the two operators can never disagree.
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    '<inheritdoc/>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Guid.Empty stands for "no tier", and Deserialize uses the same empty default, so a
        ' constraint without a tier round-trips as one without a tier.
        into.AddGuid(LOAD_TIER_ID_TAG, If(_tier Is Nothing, Guid.Empty, _tier.GUID))
        ' The phase is stored as its Int32 ordinal (POST_STARTUP=0, STARTUP=1, OVERALL=2, N_A=3).
        ' Reordering or inserting enum members changes the meaning of saved files.
        into.AddInt32(PHASE_TAG, _phase)

        Return errLog
    End Function

    '<inheritdoc/>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _resDat = New ResolveData With {
            .LoadTierID = ExtractGuid(from, LOAD_TIER_ID_TAG, Guid.Empty, errLog, StringID, "No Load Tier Assigned")
        }

        Dim defPhse As PHASE_ENUM = DefaultPhase() ' Retrieving DefaultPhase outside of ExtractInt32 call because ExtractInt() is not an instance method.
        ' A missing phase falls back to the subclass DefaultPhase. A stored integer is cast
        ' without a range or AllowedPhases check, so a bad value surfaces only through CheckPhase.
        _phase = DirectCast(ExtractInt32(from, PHASE_TAG, defPhse, errLog, StringID, GetEnumDisplayValue(defPhse, "Name")), PHASE_ENUM)

        Return errLog
    End Function

    '<inheritdoc/>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' _resDat is Nothing when the constraint was not deserialized or has already resolved, so
        ' repeating this call changes nothing.
        If _resDat IsNot Nothing Then
            ' TryGetItem fills _tier through its ByRef argument, and the ID is cleared only on a
            ' successful lookup. An unfound ID stays in _resDat so VerifyAllReferencesResolved can
            ' report it.
            If _resDat.LoadTierID <> Guid.Empty AndAlso myDriver.LoadTiers.TryGetItem(_resDat.LoadTierID, _tier) Then _resDat.LoadTierID = Guid.Empty

            ' _resDat is kept only while an unresolved ID remains. An empty ID means no tier was
            ' saved, so there is nothing to resolve and the helper is dropped.
            If _resDat.LoadTierID = Guid.Empty Then _resDat = Nothing
        End If
    End Sub

    '<inheritdoc/>
    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If _resDat Is Nothing Then Return errLog

        ' For a Guid, comparing with Nothing is the same as comparing with Guid.Empty.
        If _resDat.LoadTierID <> Nothing Then LOGENTMGR.AddEntryIf(ERRS.URESOLVED_LOAD_TIER, errLog, Me, Driver.LOGENTRYREGISTRY,
            FirstCharUpper(GetTypeAndIDString()),
            FirstCharUpper(Microgrid.GetTypeAndIDString()), _resDat.LoadTierID.ToString())

        Return errLog
    End Function

#End Region

#Region "Event Handlers"

    '''<summary>Resets the load tier for this constraint without triggering events.</summary>
    ''' <param name="tier">The new load tier</param>
    Public Sub ResetLoadTier(ByVal tier As LoadTier)
        _tier = tier
    End Sub

    '''<summary>Resets the phase for this constraint without triggering events.</summary>
    ''' <param name="phse">The new phase</param>
    Public Sub ResetPhase(ByVal phse As PHASE_ENUM)
        _phase = phse
    End Sub

    '''<summary>Handles checking this constraint when a tier is removed from the dependent network.</summary>
    Public Sub myDriver_RemovedLoadTier(sender As Driver, args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.RemovedLoadTier
        ' The match is by GUID rather than by reference, so a different instance of the removed
        ' tier still clears this constraint. Passing the removal's undo pack lets undoing the
        ' removal restore the tier in the same step.
        If _tier IsNot Nothing AndAlso args.Item.GUIDEquals(_tier) Then LoadTier(args.UndoPack) = Nothing
    End Sub

#End Region

End Class
