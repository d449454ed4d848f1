' Defines two abstract water-network constraint bases, one for cost metrics and one for demand
' metrics, both built on WaterNetworkConstraint. The cost base adds only its own type name,
' type-gated equality and constructors that pass straight to the base. The demand base also holds
' a load tier. The tier is set through an undoable property, checked during usability
' verification, and written to the archive as a GUID. After reading, the call order is Deserialize
' (keeps the ID in _resDat), then ResolveAllReferences (looks the ID up in the driver's tier
' list), then VerifyAllReferencesResolved (logs any ID still unmatched). The tier is cleared
' automatically when the shared driver reports that the tier was removed.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports Common
Imports Common.Categories
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports DRANONO

<TypeNameAttribute("water network cost metric")>
Public MustInherit Class WaterNetworkCostConstraint
      Inherits WaterNetworkConstraint

#Region "Properties, Indexers, Events"

      Public Overrides ReadOnly Property TypeName As String
          Get
              Return GetTypeName(Of WaterNetworkCostConstraint)(Me, "Name")
          End Get
      End Property

#End Region ' Properties, Indexers, Events

#Region "Logging"


#End Region ' Logging

#Region "Validation"

#End Region ' Validation

#Region "Equality, Comparison, and Copy"

      ''' <summary>
      ''' Equality override.
      ''' </summary>
      ''' <param name="obj"></param>
      ''' <returns></returns>
      Public Overrides Function Equals(obj As Object) As Boolean
          ' A reference match returns at once; otherwise TryCast yields Nothing for any object
          ' that is not a cost constraint, so those compare unequal without reaching the operator.
          If obj Is Me Then Return True
          Dim o2 As WaterNetworkCostConstraint = TryCast(obj, WaterNetworkCostConstraint)
          ' Uses this class's = operator, which in turn compares the two objects as Constraint.
          Return (o2 IsNot Nothing AndAlso Me = o2)
      End Function
      ''' <summary>
      ''' GUID Equality override.
      ''' </summary>
      ''' <param name="other"></param>
      ''' <returns></returns>
      Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
          If other Is Me Then Return True
          ' The type gate keeps a cost constraint from matching a non-cost constraint whose base
          ' fields happen to agree; only then is the base GUID-mapped comparison run.
          If Not TypeOf other Is WaterNetworkCostConstraint Then Return False
          Return MyBase.Equals(other, idMap)
      End Function
      ''' <summary>
      ''' Non-GUID Equality Override.
      ''' </summary>
      ''' <param name="other"></param>
      ''' <returns></returns>
      Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
          If other Is Me Then Return True
          ' Same type gate as the GUID-mapped Equals, applied before the base field-only
          ' comparison.
          If Not TypeOf other Is WaterNetworkCostConstraint Then Return False
          Return MyBase.NonGUIDEquals(other)
      End Function
      ''' <summary>
      ''' Implicit equality operator
      ''' </summary>
      ''' <param name="o1"></param>
      ''' <param name="o2"></param>
      ''' <returns></returns>
      Public Shared Operator =(o1 As WaterNetworkCostConstraint, o2 As WaterNetworkCostConstraint) As Boolean
          ' Covers two Nothing operands and the same instance without casting.
          If o1 Is o2 Then Return True
          ' Casting both to Constraint makes VB pick Constraint's = operator, so equality is
          ' whatever that operator compares; this class adds no fields of its own.
          Return CType(o1, Constraint) = CType(o2, Constraint)
      End Operator
      ''' <summary>
      ''' Inequality operator.
      ''' </summary>
      ''' <param name="o1"></param>
      ''' <param name="o2"></param>
      ''' <returns></returns>
      Public Shared Operator <>(o1 As WaterNetworkCostConstraint, o2 As WaterNetworkCostConstraint) As Boolean
          ' Defined as the exact negation of =, so the two operators can never both be true.
          Return Not o1 = o2
  End Operator

      ''' <summary>
      ''' Basic Constructor
      ''' </summary>
      ''' <param name="forWN"></param>
      Public Sub New(forWN As WaterNetwork)
          ' These constructors add nothing and pass their arguments to WaterNetworkConstraint
          ' unchanged.
          MyBase.New(forWN)
      End Sub
      ''' <summary>
      ''' String constructor
      ''' </summary>
      ''' <param name="name"></param>
      ''' <param name="units"></param>
      Public Sub New(forWN As WaterNetwork, name As String, Optional units As String = "")
          MyBase.New(forWN, name, units)
      End Sub
''' <summary>
''' Prototype constructor
''' </summary>
''' <param name="forProto"></param>
''' <param name="forWN"></param>
Public Sub New(forProto As WaterNetworkConstraint.Prototype, forWN As WaterNetwork)
  MyBase.New(forProto, forWN)
End Sub
''' <summary>
''' Copy constructor.
''' </summary>
''' <param name="copy"></param>
''' <param name="copyUID"></param>
Public Sub New(copy As WaterNetworkCostConstraint, Optional copyUID As Boolean = False)
          ' The short copy form keeps the source's network and defaults copyUID to False, while
          ' the full form defaults it to True, so omitting the flag gives different identity
          ' behaviour in the two forms.
          Me.New(copy, copy.WaterNetwork, copyUID)
      End Sub
      ''' <summary>
      ''' Full copy constructor.
      ''' </summary>
      ''' <param name="copy"></param>
      ''' <param name="forWN"></param>
      ''' <param name="copyUID"></param>
      Public Sub New(copy As WaterNetworkCostConstraint, forWN As WaterNetwork,
               Optional copyUID As Boolean = True)
    MyBase.New(copy, forWN, copyUID)
  End Sub

#End Region ' Equality, Comparison, and Copy

#Region "Cloning"

#End Region ' Cloning

#Region "Serialization"

#End Region ' Serialization

#Region "IDeserializationResolution"

#End Region ' IDeserializationResolution

#Region "Setup"

#End Region ' Setup

End Class

<TypeNameAttribute("water network demand metric")>
Public MustInherit Class WaterNetworkDemandConstraint
  Inherits WaterNetworkConstraint

#Region "Supporting Types"

  ''' <summary>
  ''' Each Display name is the label shown for that phase value.
  ''' </summary>
  Public Enum PHASE_ENUM
    <Display(Name:="Post Startup Only")> POST_STARTUP
    <Display(Name:="Startup Only")> STARTUP
    <Display(Name:="Overall")> OVERALL
    <Display(Name:="N/A")> N_A
  End Enum

#End Region ' Supporting Types

#Region "Properties, Indexers, Events"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of WaterNetworkDemandConstraint)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Builds a two-line summary: limit and objective formatted with PreferredFormat, then the bold
  ''' tier ID. For example, limit 5, objective 3 and tier "T1" in HTML mode yield "&lt;html&gt;Limit
  ''' 5, Objective 3", a newline, bold "T1, ", then "&lt;/html&gt;".
  ''' </summary>
  Public Overrides ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
    Get
      Dim lim As String = SingleValueLimit.ToString(PreferredFormat)
      Dim obj As String = SingleValueObjective.ToString(PreferredFormat)
      ' A missing tier produces an empty bold part rather than failing; inHTML is passed on so
      ' HTML.Bold can honour plain-text mode.
      Dim tier As String = HTML.Bold(If(_tier Is Nothing, String.Empty, _tier.StringID & ", "), inHTML)
      Return (If(inHTML, "<html>", "")) & "Limit " & lim & ", Objective " & obj & HTML.Newline(inHTML, 1) & tier &
             If(inHTML, "</html>", "")
    End Get
  End Property

#Region "Load Properties"

  ' CUSTOM Name-sake Constants:
  Private Shared ReadOnly TIER_PROP As PropertyInfo = GetType(WaterNetworkDemandConstraint).GetProperty(NameOf(LoadTier), Type.EmptyTypes)

  ''' <summary>
  ''' Backing field for the tier; Nothing means no tier is assigned. Only ResetLoadTier, the full
  ''' copy constructor and ResolveAllReferences write it directly, and those writes bypass undo and
  ''' events.
  ''' </summary>
  Private _tier As LoadTier

  ''' <summary>
  ''' These four events are passed to UndoManager by the undoable setter, which raises them around a
  ''' tier change, including on cancellation.
  ''' </summary>
  Public Event ChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDemandConstraint, ModifyingValueEventArgs(Of LoadTier))
  Public Event AfterChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDemandConstraint, ModifyingValueEventArgs(Of LoadTier))
  Public Event ChangedLoadTier As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDemandConstraint, ModifiedValueWithUndoEventArgs(Of LoadTier))
  Public Event ChangeLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDemandConstraint, ModifyValueCanceledEventArgs(Of LoadTier))

  <EventAffiliatedValue>
  <Description("The tier of load to which this metric should be applied.")>
  Public Property LoadTier As LoadTier
    Get
      Return _tier
    End Get
    Set(ByVal value As LoadTier)
      ' The plain setter wraps every assignment in a fresh UndoPack with an empty description, so
      ' even simple assignments go through the recorded, event-raising path.
      Me.LoadTier(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' LoadTier.  If value is already assigned, no changes will be recorded.
  ''' </summary>
  ''' <param name="undos"></param>
  Public WriteOnly Property LoadTier(undos As IUndoPack) As LoadTier
    Set(ByVal value As LoadTier)
      ' The check is by reference, so assigning the same instance records nothing and raises no
      ' events. A different instance with the same GUID still counts as a change.
      If value Is _tier Then Exit Property

      ' The current and new tiers, the apply callback, the four events, the property-changed
      ' raiser, the reflected property and the label are handed to the undo manager. The change
      ' description is evaluated before the call, while Me.LoadTier still returns the old tier.
      UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(LoadTier), _tier, value,
    Sub(v As LoadTier)
      ' Applies through ResetLoadTier instead of the property, so applying or undoing never
      ' re-enters this setter and never records a second change.
      ResetLoadTier(v)
    End Sub,
    ChangingLoadTierEvent, AfterChangingLoadTierEvent, ChangedLoadTierEvent, ChangeLoadTierCanceledEvent,
    Sub(s As String) RaisePropertyChanged(s), TIER_PROP, "Load Tier",
    Common.Entities.UtilFuncs.BuildChangeDescription(Of LoadTier)("load tier", Me, Me.LoadTier, value), undos, Nothing, True)
    End Set
  End Property
  ''' <summary>
  ''' String prompt for LoadTier
  ''' </summary>
  ''' <returns></returns>
  Public Shared ReadOnly Property LoadTierDescription As String
    Get
      Return GetDisplayValue(GetType(WaterNetworkDemandConstraint), NameOf(LoadTier))
    End Get
  End Property

  ''' <summary>
  ''' Assigns the tier without recording any change.
  ''' </summary>
  ''' <param name="tier"></param>
  Public Sub ResetLoadTier(tier As LoadTier)
    ' Raw assignment with no events and no undo record; it serves as the apply callback for the
    ' undoable setter.
    _tier = tier
  End Sub

  ''' <summary>
  ''' Warns when the tier = null.
  ''' </summary>
  ''' <returns>The error log</returns>
  Public Overridable Function CheckHasLoadTier(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If _tier Is Nothing Then
      ' Adds a NO_TIER entry with this metric's text as {0} and the owning network's as {1},
      ' matching that prototype's placeholders.
      LOGENTMGR.AddEntryIf(ERRS.NO_TIER, errLog, Me, Driver.LogEntryRegistry,
                           FirstCharUpper(Me.GetTypeAndIDString()),
                           FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString()))
    End If

    Return errLog
  End Function
  ''' <summary>
  ''' Checks that the _tier is assigned to WN.UsedLoadTiers.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overridable Function CheckLoadTierUsable(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A missing tier returns early, so that case is reported only by CheckHasLoadTier and not
    ' twice.
    If _tier Is Nothing Then Return errLog

    ' Membership is decided by the network's UsedLoadTiers collection. A tier that exists in the
    ' driver but that no load in this network uses is still an error.
    If Not WaterNetwork.UsedLoadTiers.Contains(_tier) Then
      LOGENTMGR.AddEntryIf(ERRS.TIER_NOT_USED_IN_WN, errLog, Me, Driver.LogEntryRegistry,
                           FirstCharUpper(Me.GetTypeAndIDString()),
                           FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString()),
                           FirstCharUpper(_tier.GetTypeAndIDString()))
    End If

    Return errLog
  End Function

#End Region ' Load Properties

#End Region ' Properties, Indexers, Events

#Region "Logging"

  ''' <summary>
  ''' One manager shared by every demand constraint, keyed by the integer value of ERRS.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterNetworkDemandConstraint), False)

  ''' <summary>
  ''' Error codes returned when verifying item.
  ''' </summary>
  Private Enum ERRS
    ''' <summary>
    ''' The enum values are the integer keys under which the prototypes below are stored and looked
    ''' up.
    ''' </summary>
    NO_TIER
    TIER_NOT_USED_IN_WN
    URESOLVED_LOAD_TIER
  End Enum

  ''' <summary>
  ''' The shared constructor runs once before the type is first used, so the prototypes exist before
  ''' any Check method or resolution step adds an entry.
  ''' </summary>
  Shared Sub New()
    ' The {0}/{1}/{2} placeholders line up with the argument order used by CheckHasLoadTier,
    ' CheckLoadTierUsable and VerifyAllReferencesResolved.
    LOGENTMGR.Prototype(ERRS.NO_TIER) = MakePrototype(LogCategories.Error,
      "{0} of {1} does not have an assigned load tier.",
      "Load related metrics must be targeted at specific tiers of load and a tier has not been assigned to this one.",
      New String() {"The type and name of this metric.", "The type and name of the owner of this metric."})
    LOGENTMGR.Prototype(ERRS.TIER_NOT_USED_IN_WN) = MakePrototype(LogCategories.Error,
      "{0} of {1} has {2} assigned as the load tier which is not used in the water network.",
      "Inspection of all loads in the indicated water network has shown that the currently assigned tier is not present.  Because of this, it is an error to assign a metric to control it.",
      New String() {"The type and name of this metric.", "The type and name of the owner of this metric.", "The type and name of the assigned load tier."})
    LOGENTMGR.Prototype(ERRS.URESOLVED_LOAD_TIER) = MakePrototype(LogCategories.Error,
      "{0} of {1} was unable to resolve the load tier using the current load tier list.  The ID not found is {2}.",
      "This issue occurs when changes are made to the load tier list such that a previously used tier is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing tier is available.  It is recommended that you re-assess the tier for this constraint and create any needed tiers anew.",
      New String() {"The type and name of this load constraint.", "The type and name of the microgrid owner of this load constraint.", "The unique identifier of the tier that cannot be found."})
    ' Asserts the entity type the manager works with, here WaterNetworkConstraint.
    LOGENTMGR.AssertEntityType(GetType(WaterNetworkConstraint))
  End Sub

  ''' <summary>
  ''' Add the log entry prototypes for this entity.
  ''' </summary>
  ''' <param name="into"></param>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    ' Base prototypes go in first, then this class's own, so the caller gets the whole inheritance
    ' chain in a single list.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Provides order for registering log entries for this class and all parent classes.
  ''' </summary>
  ''' <param name="reg"></param>
  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Registration order is Constraint's entries first, then this class's.
    Constraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region ' Logging

#Region "Validation"

  ''' <summary>
  ''' Begin verification of item usability.
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Base checks run first. With no tier, CheckLoadTierUsable returns early and only
    ' CheckHasLoadTier adds an entry; with a tier, only the membership test can add one.
    errLog = MyBase.VerifyUsability(errLog)
    CheckLoadTierUsable(errLog)
    Return CheckHasLoadTier(errLog)
  End Function

#End Region ' Validation

#Region "Equality, Comparison, and Copy"

  ''' <summary>
  ''' Equality override.
  ''' </summary>
  ''' <param name="obj"></param>
  ''' <returns></returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim o2 As WaterNetworkDemandConstraint = TryCast(obj, WaterNetworkDemandConstraint)
    Return (o2 IsNot Nothing AndAlso Me = o2)
  End Function
  ''' <summary>
  ''' GUID Equality override.
  ''' </summary>
  ''' <param name="other"></param>
  ''' <returns></returns>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not TypeOf other Is WaterNetworkDemandConstraint Then Return False
    Return MyBase.Equals(other, idMap)
  End Function
  ''' <summary>
  ''' Non-GUID Equality Override.
  ''' </summary>
  ''' <param name="other"></param>
  ''' <returns></returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not TypeOf other Is WaterNetworkDemandConstraint Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function
  ''' <summary>
  ''' Implicit equality operator
  ''' </summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <returns></returns>
  Public Shared Operator =(o1 As WaterNetworkDemandConstraint, o2 As WaterNetworkDemandConstraint) As Boolean
    If o1 Is o2 Then Return True
    Return CType(o1, Constraint) = CType(o2, Constraint)
  End Operator
  ''' <summary>
  ''' Inequality operator.
  ''' </summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <returns></returns>
  Public Shared Operator <>(o1 As WaterNetworkDemandConstraint, o2 As WaterNetworkDemandConstraint) As Boolean
    Return Not o1 = o2
  End Operator

#End Region ' Equality, Comparison, and Copy

#Region "Cloning"

#End Region ' Cloning

#Region "Serialization"

  ''' <summary>
  ''' Archive key under which the tier's GUID is written and read back.
  ''' </summary>
  Private Const LOAD_TIER_ID_TAG As String = "LoadTierID"
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                      Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Guid.Empty stands for no tier. Deserialize uses the same value as its default, so an
    ' unassigned tier round-trips as unassigned.
    into.AddGuid(LOAD_TIER_ID_TAG, If(_tier Is Nothing, Guid.Empty, _tier.GUID))

    Return errLog
  End Function

#Region "ResolveData"

  ''' <summary>
  ''' Holds the tier ID between Deserialize and ResolveAllReferences, because the tier list may not
  ''' be loaded when this object is read.
  ''' </summary>
  Private Class ResolveData
    Public Property LoadTierID As Guid
  End Class

  ''' <summary>
  ''' Non-Nothing while a tier ID is still pending; VerifyAllReferencesResolved uses this to detect
  ''' an unresolved reference.
  ''' </summary>
  Private _resDat As ResolveData

#End Region ' ResolveData

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' A missing tag falls back to Guid.Empty, which ResolveAllReferences treats as no tier.
    _resDat = New ResolveData() With {.LoadTierID = ExtractGuid(from, LOAD_TIER_ID_TAG, Guid.Empty, errLog, StringID, "No Load Tier Assigned")}

    Return errLog
  End Function

#End Region ' Serialization

#Region "IDeserializationResolution"

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    If _resDat IsNot Nothing Then

      ' For a non-empty ID found in the driver's list, TryGetItem stores the tier in _tier and the
      ' pending ID is cleared. If the ID is not found, it stays pending so it can be reported
      ' later.
      If (_resDat.LoadTierID <> Guid.Empty) AndAlso myDriver.LoadTiers.TryGetItem(_resDat.LoadTierID, _tier) Then
        _resDat.LoadTierID = Guid.Empty
      End If

      ' Pending data is dropped after a successful lookup and also when the archive held no tier
      ' at all. It is kept only for an unmatched ID, and a later call will try the lookup again.
      If _resDat.LoadTierID = Guid.Empty Then
        _resDat = Nothing
      End If
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    ' Nothing pending means the tier was resolved or never assigned, so there is nothing to
    ' report.
    If _resDat Is Nothing Then Return errLog

    If _resDat.LoadTierID <> Guid.Empty Then
      ' The unresolved GUID is logged as {2}, because the ID is the only information left about
      ' the missing tier.
      LOGENTMGR.AddEntryIf(ERRS.URESOLVED_LOAD_TIER, errLog, Me, Driver.LogEntryRegistry,
                           FirstCharUpper(Me.GetTypeAndIDString()),
                           FirstCharUpper(Me.WaterNetwork.GetTypeAndIDString()),
                           _resDat.LoadTierID.ToString())
    End If

    Return errLog
  End Function

#End Region ' IDeserializationResolution

#Region "Setup"

  ''' <summary>
  ''' Basic Constructor
  ''' </summary>
  ''' <param name="forWN"></param>
  Public Sub New(forWN As WaterNetwork)
    MyBase.New(forWN)
    ' Each constructor binds myDriver to the shared driver instance so the RemovedLoadTier handler
    ' below is attached to every demand constraint.
    myDriver = Driver.INSTANCE
  End Sub
  ''' <summary>
  ''' String constructor
  ''' </summary>
  ''' <param name="name"></param>
  ''' <param name="units"></param>
  Public Sub New(forWN As WaterNetwork, name As String, Optional units As String = "")
    MyBase.New(forWN, name, units)
    myDriver = Driver.INSTANCE
  End Sub
  ''' <summary>
  ''' Prototype constructor
  ''' </summary>
  ''' <param name="forProto"></param>
  ''' <param name="forWN"></param>
  Public Sub New(forProto As WaterNetworkConstraint.Prototype, forWN As WaterNetwork)
    MyBase.New(forProto, forWN)
    myDriver = Driver.INSTANCE
  End Sub
  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID"></param>
  Public Sub New(copy As WaterNetworkDemandConstraint, Optional copyUID As Boolean = False)
    ' Reuses the full copy constructor on the source's own network; copyUID defaults to False
    ' here.
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub
  ''' <summary>
  ''' Full copy constructor.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="forWN"></param>
  ''' <param name="copyUID"></param>
  Public Sub New(copy As WaterNetworkDemandConstraint, forWN As WaterNetwork,
                 Optional copyUID As Boolean = True)
    MyBase.New(copy, forWN, copyUID)
    myDriver = Driver.INSTANCE

    ' The copy refers to the same tier instance as the source. It is assigned directly, so the
    ' copy records no undo and raises no events.
    _tier = copy._tier
  End Sub

  ''' <summary>
  ''' Declared WithEvents so that assigning it in the constructors hooks up the Handles clause
  ''' below.
  ''' </summary>
  Private WithEvents myDriver As Driver

  Public Sub myDriver_RemovedLoadTier(sender As Driver, args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.RemovedLoadTier
    ' The match is by GUID rather than by reference, so a removed tier that is an equal but
    ' separate instance still clears this assignment.
    If _tier IsNot Nothing AndAlso args.Item.GUIDEquals(_tier) Then
      ' Clears the tier through the undoable setter using the removal's own undo pack, so the
      ' clearing is recorded alongside the removal.
      Me.LoadTier(args.UndoPack) = Nothing
    End If
  End Sub

#End Region ' Setup

End Class
