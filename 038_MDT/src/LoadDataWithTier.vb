Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' A data set of load values 
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("load data with tier")>
Public Class LoadDataWithTier
    Inherits RegularPeriodDataEntity

#Region "Events"

    ''' <summary>
    ''' Notifies that the value profile on this data set is about to change.
    ''' </summary>
    ''' <remarks>This notifier does NOT implement cancellation</remarks>
    Public Event ChangingStoredConfiguration As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyingValueEventArgs(Of StoredTierLoadConfiguration))

    ''' <summary>
    ''' Notifies that the value profile on this data set will be changed
    ''' </summary>
    ''' <remarks>Cancelling this event will cancel the change of the stored configurtion.
    ''' This event will not be raised when this object's stored profile is reset, nor when this object is deleted</remarks>
    Public Event AfterChangingStoredConfiguration As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyingValueEventArgs(Of StoredTierLoadConfiguration))


    ''' <summary>
    ''' Notifies that the stored profile has been changed.
    ''' </summary>
    ''' <remarks>This event will not be raised when this object's stored profile is reset, nor when this object is deleted</remarks>
    Public Event ChangedStoredConfiguration As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifiedValueWithUndoEventArgs(Of StoredTierLoadConfiguration))

    ''' <summary>
    ''' Notifies that an attempt to change the stored value profile was cancelled.
    ''' </summary>
    ''' <remarks>Based upon the the sender's reasoned cancel event data.</remarks>
    Public Event ChangeStoredConfigurationCanceled As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyValueCanceledEventArgs(Of StoredTierLoadConfiguration))

    ''' <summary>
    ''' Notifies that the load tier is about to change.
    ''' </summary>
    ''' <remarks>Does not implement cancellation.</remarks>
    Public Event ChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyingValueEventArgs(Of LoadTier))

    ''' <summary>
    ''' Notifies that the load tier will be changed
    ''' </summary>
    ''' <remarks>Cancellation of this event will cancel the change of the variable.
    ''' This event will not raised if the object's tier is set to nothing 
    ''' as the result of the deletion or reset of the object it points to.</remarks>
    Public Event AfterChangingLoadTier As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyingValueEventArgs(Of LoadTier))
    ''' <summary>
    ''' Notifies that the load tier was set.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangedLoadTier As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifiedValueWithUndoEventArgs(Of LoadTier))

    ''' <summary>
    ''' Notifies that an attempt to change the load tier has been canceled.
    ''' </summary>
    ''' <remarks>Based upon the sender's reasoned cancel event data.</remarks>
    Public Event ChangeLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of LoadDataWithTier, ModifyValueCanceledEventArgs(Of LoadTier))

#End Region 'Events

    ' the single instance of the system
    Protected WithEvents myDriver As Driver

    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(LoadDataWithTier), False)

#Region "Private Data"
    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless property. The write-only overload taking an
    ''' IUndoPack shares the name, so a lookup by name alone would be ambiguous.
    ''' </summary>
    Private Shared ReadOnly LOAD_TIER_PROP As PropertyInfo = GetType(LoadDataWithTier).GetProperty("LoadTier", Type.EmptyTypes)

    ''' <summary>
    ''' Same reason as LOAD_TIER_PROP: the undo-pack overload must not be picked.
    ''' </summary>
    Private Shared ReadOnly STORED_CONFIG_PROP As PropertyInfo = GetType(LoadDataWithTier).GetProperty("StoredConfiguration", Type.EmptyTypes)

    Private Const LOAD_TIER_ID_TAG As String = "LoadTierID"

    ' the stored data set that directly supplies this data set - can be nothing
    Private _storedProfile As StoredTierLoadConfiguration
    ' the tier of load to which this data set applies - should not be nothing
    Private _tierType As LoadTier

    Private _resDat As ResolveData

    Private Class ResolveData
        Public Property LoadTierID As Guid

    End Class


#End Region 'Private Data

#Region "Constructors"

    ''' <summary>
    ''' Message prototypes are registered once per type, keyed by ERRS, before any instance can
    ''' log NO_TIER or UNRESOLVED_TIER.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_TIER) = MakePrototype(LogCategories.Error, "{0} does not have an assigned tier.",
                                                          "A load configuration must have a tier assigned for the purposes of accounting power reliability.",
                                                          New String() {"The type and name of this load configuration."})
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_TIER) = MakePrototype(LogCategories.Information, "{0} was unable to resolve its load tier. The ID not found is {1}",
                                                                  "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved load tier is available.  Please contact the developers with this issue.  In the meantime, you will have to reassign the resource to this generator.",
                                                                  New String() {"The type and name of this load configuration.", "The unique identifier of the load tier that cannot be found."})
        LOGENTMGR.AssertEntityType(GetType(LoadDataWithTier))
    End Sub

    ''' <summary>
    ''' Creates a new instance of a data set of load time values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(Optional owner As ILoadContainer = Nothing, Optional defaultVal As Double = 0.0)
        MyBase.New(owner, defaultVal)

        ' make sure that the driver reference is set up 
        Me.myDriver = Driver.INSTANCE
        ' Nothing means no tier reference is waiting to be resolved.
        _resDat = Nothing
    End Sub

    ''' <summary>
    ''' Creates a new instance of a data set of load time values.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="numDPts"></param>
    ''' <param name="defaultVal"></param>
    ''' <remarks></remarks>
    Public Sub New(name As String, Optional numDPts As Integer = 0, Optional defaultVal As Double = 0.0)
        MyBase.New(name, numDPts, defaultVal)

        ' make sure that the driver reference is set up 
        Me.myDriver = Driver.INSTANCE
        _resDat = Nothing
    End Sub

    ''' <summary>
    ''' Creates a new instance of a data set of load time values.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="owner"></param>
    ''' <param name="defaultVal"></param>
    ''' <remarks></remarks>
    Public Sub New(name As String, owner As ILoadContainer, Optional defaultVal As Double = 0.0)
        MyBase.New(name, owner, defaultVal)

        ' make sure that the driver reference is set up 
        Me.myDriver = Driver.INSTANCE
        _resDat = Nothing
    End Sub

    ''' <summary>
    ''' copy constructor
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Public Sub New(copy As LoadDataWithTier, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Owner, copyUID)

        Me._tierType = copy._tierType
    End Sub

    ''' <summary>
    ''' a copy constructor
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forOwner"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Public Sub New(copy As LoadDataWithTier, forOwner As ILoadContainer, Optional copyUID As Boolean = False)

        MyBase.New(copy, forOwner, copyUID)

        ' make sure that the driver is set up 
        Me.myDriver = Driver.INSTANCE
        _resDat = Nothing

        Me._tierType = copy._tierType
        ' The profile is cloned with the same copyUID, while the tier is shared by reference.
        ' This keeps the reference comparison of tiers true between copy and source.
        If copy._storedProfile IsNot Nothing Then Me._storedProfile = DirectCast(copy._storedProfile.Clone(copyUID), StoredTierLoadConfiguration)

    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>Gets the default type name for this object - overrideen so that derived classes do not 
    ''' default to this class</summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of LoadDataWithTier)(Me, "Name")
        End Get
    End Property
#Region "LoadTier"
    ''' <summary>Gets or sets the tier type that this load data is associated with</summary>
    ''' <remarks>this cannot be null</remarks>
    <EventAffiliatedValueAttribute("LoadTier"), Description("The tier of load assigned to this load segment.")>
    Public Property LoadTier As LoadTier
        Get
            Return _tierType
        End Get
        Set(value As LoadTier)

            ' execute the set within an undo pack
            Me.LoadTier(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>Sets the tier of this load segment</summary>
    Public WriteOnly Property LoadTier(undos As IUndoPack) As LoadTier
        Set(value As LoadTier)

            ' The four event delegates let the undo manager raise the tier events around the
            ' change. The handlers at the end of the class rely on them to drop the stored
            ' profile.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, "LoadTier",
                                                        _tierType, value,
                                                        ChangingLoadTierEvent, AfterChangingLoadTierEvent, ChangedLoadTierEvent, ChangeLoadTierCanceledEvent,
                                                        AddressOf MyBase.RaisePropertyChanged,
                                                        LOAD_TIER_PROP, "tier type change",
                                                        Common.Entities.UtilFuncs.BuildChangeDescription(Of LoadTier)("Tier Type", Me, _tierType, value),
                                                        undos, Nothing, True)
        End Set
    End Property
    ''' <summary>Returns the description of this property</summary>
    Public Shared ReadOnly Property LoadTierDescription() As String
        Get
            Return GetDisplayValue(GetType(LoadDataWithTier), "LoadTier")
        End Get
    End Property

    ''' <summary>Checks whether this load profile has an assigned tier</summary>
    ''' <param name="errLog"></param>
    ''' <returns>The log holding any issues found.</returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckHasLoadTier(Optional errLog As Log = Nothing) As Log

        ' validate the log
        ValidateLog(errLog)

        ' make sure a tier is set
        If _tierType Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_TIER, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString().FirstCharUpper())
        End If

        Return errLog
    End Function

    ''' <summary>Checks if all the settings for load tier are acceptable and safe for running the program.</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckLoadTier(Optional errLog As Log = Nothing) As Log

        errLog = MyBase.VerifyUsability(errLog)

        CheckHasLoadTier(errLog)

        ' The tier's own usability is checked only when one is set; a missing tier is already
        ' logged above.
        If _tierType IsNot Nothing Then _tierType.VerifyUsability(errLog)

        Return errLog
    End Function


    ''' <summary>Used to determine if this load container has the specified system-defined load type for this segment</summary>
    Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean
        Get
            ' Reference identity, the same rule the equality methods use for tiers.
            Return tier Is _tierType
        End Get
    End Property

#End Region 'LoadTier

#Region "Stored Configuration"

    ''' <summary>Gets or sets the stored configuration from which this data set was linked to a configuration database</summary>
    <EventAffiliatedValue()>
    Public Property StoredConfiguration As StoredTierLoadConfiguration
        Get
            Return _storedProfile
        End Get
        Set(value As StoredTierLoadConfiguration)
            Me.StoredConfiguration(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property StoredConfiguration(undos As IUndoPack) As StoredTierLoadConfiguration
        Set(value As StoredTierLoadConfiguration)

            MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, "StoredConfiguration",
                                                    _storedProfile, value,
                                                    ChangingStoredConfigurationEvent, AfterChangingStoredConfigurationEvent,
                                                    ChangedStoredConfigurationEvent, ChangeStoredConfigurationCanceledEvent,
                                                    AddressOf MyBase.RaisePropertyChanged,
                                                    STORED_CONFIG_PROP, "stored configuration change",
                                                    Common.Entities.UtilFuncs.BuildChangeDescription(Of StoredTierLoadConfiguration)("Stored configuration", Me, _storedProfile, value),
                                                    undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Check if the stored configuration on this object can be used</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckStoredProfile(Optional errLog As Log = Nothing) As Log
        If _storedProfile IsNot Nothing Then
            Return _storedProfile.VerifyUsability(errLog)
        Else
            ' Having no profile is allowed; this only makes sure a log is returned.
            Return ValidateLog(errLog)
        End If
    End Function

#End Region

#End Region 'Properties

#Region "Functions"

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)

        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        RegularPeriodDataEntity.RegisterAllLogEntries(reg)

        LOGENTMGR.RegisterAllEntries(reg)

    End Sub

    ''' <summary>Verifies that the member is ready for use in simulations.
    ''' </summary>
    ''' <param name="errLog">The log to which any issues will be recorded</param>
    ''' <returns>errLog</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' call the base class and test its status
        errLog = MyBase.VerifyUsability(errLog)

        CheckForNegativeLoad(errLog)

        CheckStoredProfile(errLog)

        Return CheckLoadTier(errLog)
    End Function

#Region "Cloning"

    ''' <summary>Creates a copy of this item.</summary>
    ''' <param name="copyUID">Optional - if true, the copy will have the same UID as this member.</param>
    ''' <returns></returns>
    ''' <remarks>This creates a call to the copy constructor.</remarks>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

        Return New LoadDataWithTier(Me, copyUID)

    End Function

#End Region 'Cloning

#Region "Equality"

    ''' <summary>Tests equality between objects.</summary>
    ''' <param name="obj">The object to test.</param>
    ''' <returns>True if both this and other are LoadDataWithTier and are equivalent.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim oLDWT As LoadDataWithTier = TryCast(obj, LoadDataWithTier)
            Return oLDWT IsNot Nothing AndAlso Me = oLDWT
        End If
    End Function

    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        ' try to cast it
        Dim oLDWT As LoadDataWithTier = TryCast(other, LoadDataWithTier)
        If oLDWT Is Nothing Then Return False

        ' check if the shared data sets are equal
        Dim sharedSame As Boolean? = CheckSharedDataEquality(Me, oLDWT)
        If sharedSame.HasValue AndAlso Not sharedSame.Value Then Return False

        ' check if the tier types are the same - test refernce equality on the tiers
        If _tierType IsNot oLDWT._tierType Then Return False

        Return MyBase.Equals(other, idMap)
    End Function

    Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        ' test reference equality
        If other Is Me Then Return True

        ' try to cast it
        Dim oLDWT As LoadDataWithTier = TryCast(other, LoadDataWithTier)
        If oLDWT Is Nothing Then Return False

        ' check if the shared data sets are equal
        Dim sharedSame As Boolean? = CheckSharedDataEquality(Me, oLDWT)
        If sharedSame.HasValue AndAlso Not sharedSame.Value Then Return False

        ' check if the tier types are the same - test refernce equality on the tiers
        If _tierType IsNot oLDWT._tierType Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>Tests equality between this and another object.</summary>
    ''' <param name="o1">The first object to test.</param>
    ''' <param name="o2">The second object to test.</param>
    ''' <returns>True if the two are equivalent.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator =(o1 As LoadDataWithTier, o2 As LoadDataWithTier) As Boolean
        ' check if the shared data sets are equal
        Dim sharedSame As Boolean? = CheckSharedDataEquality(o1, o2)
        If sharedSame.HasValue AndAlso Not sharedSame.Value Then Return False

        ' check if the tier types are the same - test refernce equality on the tiers
        If o1._tierType IsNot o2._tierType Then Return False

        ' Casting to the base type calls the base operator; comparing as LoadDataWithTier
        ' would recurse into this operator.
        Return CType(o1, RegularPeriodDataEntity) = CType(o2, RegularPeriodDataEntity)
    End Operator

    ''' <summary>Tests inquality between this and another object.</summary>
    ''' <param name="o1">The first object to test.</param>
    ''' <param name="o2">The second object to test.</param>
    ''' <returns>True if the two are not equivalent.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <>(o1 As LoadDataWithTier, o2 As LoadDataWithTier) As Boolean

        Return Not (o1 = o2)

    End Operator

#End Region

#End Region 'Methods

#Region "IXMLSerializable Interface"

    ''' <summary>Serializes this data to an XML node
    ''' </summary>
    ''' <param name="typeTag">An arbitrary object to associate as an enumeration of the data element.
    ''' May be a string or an enum type.  Pass nothing/null to use a default.</param>
    ''' <param name="into">The data node to which this item is to be added.</param>
    ''' <param name="forAppVersion"></param>
    ''' <param name="errLog">Accumulates error messages if something fails to serialize</param>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Either the profile or the tier ID is written, never both. With a profile, the tier
        ' is restored from the profile when it is assigned on load. A missing tier is written
        ' as Guid.Empty.
        If _storedProfile IsNot Nothing Then
            ' This copies the set's notes onto the profile object before writing it, so the
            ' profile itself is changed by serializing.
            _storedProfile.Notes = Me.Notes
            ' serialize the stored profile
            into.AddChild(_storedProfile, typeTag, _storedProfile.GUID.ToString(), errLog)

        Else
            ' add information about the tier
            into.AddGuid(LOAD_TIER_ID_TAG, If(_tierType Is Nothing, Guid.Empty, _tierType.GUID))
        End If

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        Dim sTiers As New List(Of StoredTierLoadConfiguration)(1)
        ' Only the first stored configuration read is used; any further ones are ignored.
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, sTiers, False)

        If sTiers.Count > 0 Then
            ' The profile loads its own data into a separate log, which is merged into errLog.
            Dim subLog As Log = sTiers(0).LoadConfigurationData(Nothing, False)

            errLog.Merge(subLog)

            ' Assigning through the property runs the changed handler, which copies tier,
            ' notes, name and values from the profile into this set, under a fresh undo pack.
            Me.StoredConfiguration = sTiers(0)

        Else
            ' did not read the stored profile from this item
            _resDat = New ResolveData With {.LoadTierID = ExtractGuid(from, LOAD_TIER_ID_TAG, Guid.Empty, errLog, Me.StringID, "Unassigned Load Tier")}

        End If

        Return errLog
    End Function

    ''' <summary>Resolves any references made in this object to other, global objects, 
    ''' replacing the stand-in items with references to the global items.  
    ''' </summary>
    ''' <remarks>Any global object that is to be referenced by this object must be added to 
    ''' the global set before this method is called.</remarks>
    Public Overrides Sub ResolveAllReferences()

        ' resolve the references in super types
        Call MyBase.ResolveAllReferences()

        ' resolve the load tier reference
        If ResolveLoadTier() Then _resDat = Nothing
    End Sub

    ''' <summary>Attempts to resolve the assigned load tier for this load data point</summary>
    ''' <returns>True if the assigned load tier was resolved or did not need to be resolved, false if it was 
    ''' not assigned yet.</returns>
    Public Overridable Function ResolveLoadTier() As Boolean
        ' Nothing pending means the tier was set in memory, restored through a profile, or
        ' already resolved.
        If _resDat Is Nothing Then Return True

        ' this needs to find the assigned load tier
        Dim tier As LoadTier = Nothing

        ' look for it
        If myDriver.LoadTiers.TryGetItem(_resDat.LoadTierID, tier) Then
            ' assign it
            _tierType = tier
            Return True
        Else
            ' not yet resolved
            Return False
        End If

    End Function


    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' A pending Guid.Empty is not reported as unresolved; the missing tier shows up as
        ' NO_TIER from CheckHasLoadTier instead.
        If _resDat Is Nothing Then Return errLog

        ' test to see if the load tier has been resolved
        If _resDat.LoadTierID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TIER, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString().FirstCharUpper(), _resDat.LoadTierID.ToString())

        Return errLog
    End Function

#End Region

#Region "Enums and Nested Structures"

    ''' <summary>
    ''' specification of error codes used here
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum ERRS As Integer

        NO_TIER
        UNRESOLVED_TIER
    End Enum

#End Region 'Enums and Nested Structures

#Region "Event Handlers"

    ''' <summary>Clears the stored profile upon the sure that the list is changing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Protected Sub me_ChangedLoadDataList(ByVal sender As Object, ByVal args As ModifiedValueWithUndoEventArgs(Of IListWithUndo(Of Double))) _
    Handles Me.ChangedLoadDataList
        ' tell the load feature object that should change
        ClearLoadStatCache()

        ' make sure that there is no stored profile
        Me.StoredConfiguration(args.UndoPack) = Nothing
    End Sub

    ''' <summary>
    ''' Tests equality of the shared all have the same stored configuration.
    ''' </summary>
    ''' <param name="o1"></param>
    ''' <param name="o2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CheckSharedDataEquality(o1 As LoadDataWithTier,
                                                    o2 As LoadDataWithTier) As Boolean?
        ' Nothing means undecided: with no profile on either side, the tier and base
        ' comparisons decide. Callers stop only on a definite False.
        If o1.StoredConfiguration Is Nothing AndAlso o2.StoredConfiguration Is Nothing Then
            Return Nothing
        Else
            Return EqualsMaybeNull(Of StoredTierLoadConfiguration, StoredTierLoadConfiguration)(o1.StoredConfiguration, o2.StoredConfiguration, Nothing)
        End If

    End Function

    ''' <summary>
    ''' Remove the tier from this if it was removed from the driver.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub myDriver_RemovedLoadTier(sender As Driver, args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.RemovedLoadTier
        ' Tiers are matched by GUID, not by reference. Setting the tier to Nothing in the
        ' removal's undo pack also fires me_ChangedLoadTier, which clears the stored profile
        ' in the same pack.
        If _tierType IsNot Nothing AndAlso args.Item.GUIDEquals(_tierType) Then
            ' this needs to be reset
            Me.LoadTier(args.UndoPack) = Nothing

        End If

    End Sub

    Private Sub me_ChangingLoadTier(sender As LoadDataWithTier, args As ModifyingValueEventArgs(Of LoadTier)) Handles Me.ChangingLoadTier

        ' ChangingLoadTier cannot cancel, so this only adds a confirmation message to the
        ' change's log.
        If _storedProfile IsNot Nothing Then args.Log.AddEntry(LogCategories.Information, "Modifying this load tier will remove the stored profile setting.  Do you wish to continue?", Nothing)
    End Sub

    Private Sub me_ChangedLoadTier(sender As LoadDataWithTier, args As ModifiedValueWithUndoEventArgs(Of LoadTier)) Handles Me.ChangedLoadTier
        ' we cannot keep the stored configuration
        Me.StoredConfiguration(args.UndoPack) = Nothing
    End Sub

    Private Sub me_ChangingStoredConfiguration(sender As LoadDataWithTier, args As ModifyingValueEventArgs(Of StoredTierLoadConfiguration)) Handles Me.ChangingStoredConfiguration

        ' Clearing the profile is never checked or cancelled.
        If args.NewValue Is Nothing Then Return

        Dim newProf As StoredTierLoadConfiguration = args.NewValue

        ' check if the period and interval are synchronized with the newProf data
        If Owner.LoadDataSets.Count <> 0 AndAlso Not Owner.TestSynchronicity(newProf) Then
            ' not synchro   , check if there is space for tiers
            If Owner.LoadDataSets.Count > 1 OrElse Owner.LoadDataSets(0) IsNot Me Then
                args.CancelWithReason("Failed to match stored load data in " & newProf.StringID & " to the interval and period of " & Common.Entities.UtilFuncs.GetTypeAndIDString(Owner) & " which has other load tiers defined.", LogCategories.Error)
            End If
        End If
    End Sub

    Private Sub me_ChangedStoredConfiguration(sender As LoadDataWithTier, args As ModifiedValueWithUndoEventArgs(Of StoredTierLoadConfiguration)) Handles Me.ChangedStoredConfiguration

        ' The cache is cleared for every profile change, including clearing, before the early
        ' return below.
        ClearLoadStatCache()

        ' Clearing the profile leaves tier, notes, name and values as they were; only the
        ' statistics cache is reset.
        If args.NewValue Is Nothing Then Return

        Dim newProf As StoredTierLoadConfiguration = args.NewValue

        Dim undos As IUndoPack

        ' When an earlier profile is being replaced, the follow-on changes to tier, notes,
        ' name and values go into a NullUndoPack rather than the event's pack. Only a first
        ' assignment records them in args.UndoPack.
        If args.OldValue IsNot Nothing Then
            undos = New NullUndoPack("", True)
        Else
            undos = args.UndoPack
        End If

        ' check if that is so, if not, make it so
        If Not Owner.TestSynchronicity(newProf) Then

            Dim lds As IKeyedCollectionWithUndo(Of Guid, LoadDataWithTier) = Owner.LoadDataSets
            ' The owner's period and interval may be rewritten only when this is its sole load
            ' set or it has none. If any other set is present, the profile change has already
            ' been applied, so a mismatch throws instead of cancelling.
            If lds.Count = 0 OrElse (lds.Count = 1 AndAlso lds(0) Is Me) Then
                newProf.GivePeriodAndInterval(Owner, undos, False)
            Else
                Throw New ApplicationError("Failed to match stored load data in " & newProf.StringID & vbCrLf _
                                                & "                    to the interval and period of " & Common.Entities.UtilFuncs.GetTypeAndIDString(Owner) _
                                                & " which has other load tiers defined.")
            End If
        End If

        ' set the non-load data fields
        RemoveHandler Me.ChangingLoadTier, AddressOf me_ChangingLoadTier
        RemoveHandler Me.ChangedLoadTier, AddressOf me_ChangedLoadTier
        ' Both tier handlers are detached around this set. Otherwise me_ChangedLoadTier would
        ' clear the stored configuration that is being applied right now, and
        ' me_ChangingLoadTier would warn about losing it.
        Me.LoadTier(undos) = newProf.LoadTier
        AddHandler Me.ChangingLoadTier, AddressOf me_ChangingLoadTier
        AddHandler Me.ChangedLoadTier, AddressOf me_ChangedLoadTier

        ' Notes are always taken from the profile. The name below is replaced only when it is
        ' empty or still equal to the previous profile's name, so a renamed set keeps its
        ' name.
        Me.Notes(undos) = newProf.Notes
        ' only over-write the string ID if it was set by the output 
        If String.IsNullOrEmpty(Me.StringID) OrElse args.OldValue IsNot Nothing AndAlso Me.StringID.Equals(args.OldValue.StringID) Then MyBase.StringID(undos) = newProf.StringID

        ' prepare to store the load values in the profile into this object's value set

        Dim reset2StoredVals As New DetachedLoadDataReset(Me, AddressOf me_ChangedLoadDataList)

        ' The value-list replacement below is recorded in reset2StoredVals, and that pack is
        ' added to undos, so undoing undos also reverts the copied values.
        undos.Add(reset2StoredVals)

        ' remove the reset actions on the value set of this object
        RemoveHandler Me.ChangedLoadDataList, AddressOf me_ChangedLoadDataList
        RemoveHandler Me.ChangingLoadDataList, AddressOf me_ChangingLoadDataList

        ' change the set of load data
        If newProf.LoadData IsNot Nothing Then

            ' The list handlers are detached just above because me_ChangedLoadDataList would
            ' set StoredConfiguration back to Nothing as soon as the profile's values are
            ' copied in. They are reattached right after.
            Me.LoadDataList(reset2StoredVals) = New ObservableBindingListWithUndo(Of Double)(newProf.LoadData, 0, SortType.Unsorted)

        Else

            Me.LoadDataList(reset2StoredVals) = New ObservableBindingListWithUndo(Of Double)()
        End If
        ' reconnect the reset actions on the value set to this object
        AddHandler Me.ChangingLoadDataList, AddressOf me_ChangingLoadDataList
        AddHandler Me.ChangedLoadDataList, AddressOf me_ChangedLoadDataList

    End Sub

    Private Sub me_ChangingLoadDataList(sender As IRegularPeriodData, args As ModifyingValueEventArgs(Of IListWithUndo(Of Double))) _
        Handles Me.ChangingLoadDataList
        ' no more stored profile
        If _storedProfile IsNot Nothing Then
            ' Replacing the whole list warns only while a profile is set; the changed handler
            ' then clears it.
            args.Log.AddEntry(LogCategories.Information, "Modifying this data set will remove the stored profile setting.  Do you wish to continue?", Nothing)
        End If
    End Sub

    Private Sub me_ChangingLoadDataListItem(sender As IRegularPeriodData, args As ModifyingListValueEventArgs(Of Double)) _
        Handles Me.ChangingLoadDataListItem
        ' no more stored profile
        If _storedProfile IsNot Nothing Then
            args.Log.AddEntry(LogCategories.Information, "Modifying this data set will remove the stored profile setting.  Do you wish to continue?", Nothing)
        End If
    End Sub

    Private Sub me_ChangedLoadDataListItem(sender As IRegularPeriodData, args As ModifiedListValueWithUndoEventArgs(Of Double)) _
        Handles Me.ChangedLoadDataListItem

        ' Statistics are invalidated on every value edit, whether or not a profile is set.
        ClearLoadStatCache()

        ' make sure that there is no stored profile
        If Me.StoredConfiguration Is Nothing Then Exit Sub
        ' Any single-value edit drops the stored profile, since the values no longer match it.
        Me.StoredConfiguration(args.UndoPack) = Nothing
    End Sub

#End Region 'Event Handlers

End Class
