' Represents one tier's load inside a load section: it holds a load tier, one load value per hour
' of the section and, optionally, a stored profile that supplies all of these. Every property
' change goes through the base undo manager, which raises this class's changing, after-changing,
' changed and canceled events. The class handles its own events so the stored profile stays
' consistent: editing the tier or the data drops the profile, and assigning a profile copies its
' tier, notes, name and data in. Deserialize either loads a stored profile or keeps a tier GUID in
' ResolveData, which ResolveAllReferences later looks up in the driver's tier list.
' VerifyAllReferencesResolved reports any GUID still unresolved. Load statistics are computed
' lazily, cached, and cleared when the data or the profile changes.
#Region "Imports"

Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Time
Imports DRANONO

#End Region

Public Class TierLoadConfiguration 
  Inherits Entity

#Region "Events"

  Public Shadows Event ChangingLoadTier As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of LoadTier))
  Public Shadows Event AfterChangingLoadTier As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of LoadTier))
  Public Shadows Event ChangedLoadTier As EventHandler(Of TierLoadConfiguration, ModifiedValueWithUndoEventArgs(Of LoadTier))
  Public Shadows Event ChangeLoadTierCanceled As EventHandler(Of TierLoadConfiguration, ModifyValueCanceledEventArgs(Of LoadTier))
  Public Event ChangedLoadDataList As EventHandler(Of TierLoadConfiguration, ModifiedValueWithUndoEventArgs(Of ObservableBindingListWithUndo(Of Double)))
  Public Event AfterChangingLoadDataList As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of ObservableBindingListWithUndo(Of Double)))
  Public Event ChangeLoadDataListCanceled As EventHandler(Of TierLoadConfiguration, ModifyValueCanceledEventArgs(Of ObservableBindingListWithUndo(Of Double)))
  Public Event ChangingLoadDataList As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of ObservableBindingListWithUndo(Of Double)))
  Public Event ChangingLoadDataListItem As EventHandler(Of TierLoadConfiguration, ModifyingListValueEventArgs(Of Double))
  Public Event AfterChangingLoadDataListItem As EventHandler(Of TierLoadConfiguration, ModifyingListValueEventArgs(Of Double))
  Public Event ChangedLoadDataListItem As EventHandler(Of TierLoadConfiguration, ModifiedListValueWithUndoEventArgs(Of Double))
  Public Event ChangeLoadDataListItemCanceled As EventHandler(Of TierLoadConfiguration, ModifyListValueCanceledEventArgs(Of Double))
  Public Shadows Event ChangingStoredConfiguration As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of StoredTierLoadConfiguration))
  Public Shadows Event AfterChangingStoredConfiguration As EventHandler(Of TierLoadConfiguration, ModifyingValueEventArgs(Of StoredTierLoadConfiguration))
  Public Shadows Event ChangedStoredConfiguration As EventHandler(Of TierLoadConfiguration, ModifiedValueWithUndoEventArgs(Of StoredTierLoadConfiguration))
  Public Shadows Event ChangeStoredConfigurationCanceled As EventHandler(Of TierLoadConfiguration, ModifyValueCanceledEventArgs(Of StoredTierLoadConfiguration))

#End Region 'Events

#Region "Constants"

  ''' <summary>
  ''' Keys of the log entry prototypes registered in the shared constructor; each key is paired with
  ''' one prototype.
  ''' </summary>
  Private Enum ERRS
    NO_TIER
    UNRESOLVED_TIER
    NEGATIVE_LOAD_VALUES
  End Enum

  ''' <summary>
  ''' Shared by all instances; it builds the log entries for the checks below and lists their
  ''' prototypes for registration.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(TierLoadConfiguration), False)

  Private Const TYPE_NAME As String = "tier load configuration"

  ''' <summary>
  ''' Property metadata passed to the undo manager with each undoable change; the names must match
  ''' the public properties or GetProperty returns Nothing.
  ''' </summary>
  Private Shared ReadOnly TIER_TYPE_PROP As System.Reflection.PropertyInfo = GetType(TierLoadConfiguration).GetProperty("TierType", Type.EmptyTypes)
  Private Shared ReadOnly LOADDATA_PROP As System.Reflection.PropertyInfo = GetType(TierLoadConfiguration).GetProperty("LoadData", Type.EmptyTypes)
  Private Shared ReadOnly STORED_CONFIG_PROP As System.Reflection.PropertyInfo = GetType(TierLoadConfiguration).GetProperty("StoredConfiguration", Type.EmptyTypes)

  ''' <summary>
  ''' Archive tags written by Serialize and read by Deserialize, used only when no stored profile is
  ''' present.
  ''' </summary>
  Private Const LOAD_TIER_ID_TAG As String = "LoadTierID"
  Private Const DATA_TAG As String = "Data"

#End Region 'Constants

#Region "Fields"

  Private _tierType As LoadTier
  ''' <summary>
  ''' Non-Nothing only between Deserialize and a successful ResolveLoadTier; while set, it marks a
  ''' tier reference that is still pending.
  ''' </summary>
  Private _resDat As ResolveData

#End Region 'Fields

#Region "Constructors"

  Shared Sub New()
    ' Each prototype's {n} placeholders are filled in order by the arguments passed to AddEntryIf
    ' in the check methods, for example the type-and-ID string and then the section's string.
    LOGENTMGR.Prototype(ERRS.NO_TIER) = MakePrototype(LogCategories.Critical, "{0} of {1} does not have an assigned tier.", "A load configuration must have a tier assigned for the purposes of accounting power reliability.", New String() {"The type and name of this load configuration.", "The load section to which this load configuration belongs."})
    LOGENTMGR.Prototype(ERRS.UNRESOLVED_TIER) = MakePrototype(LogCategories.Warning, "{0} of {1} was unable to resolve its load tier. The ID not found is {2}", "This issue can only be the result of a bug in the application.  Unfortunately, beyond the unique identifier, no other information about the unresolved load tier is available.  Please contact the developers with this issue.  In the meantime, you will have to reassign the resource to this generator.", New String() {"The type and name of this load configuration.", "The load section to which this load configuration belongs.", "The unique identifier of the load tier that cannot be found."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_LOAD_VALUES) = MakePrototype(LogCategories.Critical, "{0} of {1} has negative load values in it.", "Negative load is not permitted in the simulation. If other load sections exist and the result is an overall negative load at any given time, the simulation would crash.  To avoid this, negative loads are not allowed at any level.", New String() {"The type and name of this load configuration.", "The load section to which this load configuration belongs."})
  End Sub

  Public Sub New(forLS As LoadSection)
    Me.New(forLS, String.Empty)
  End Sub

  ''' <summary>
  ''' Starts with one zero per hour of the section, so a section spanning 24 hours begins with 24
  ''' zero values. The tier is left Nothing until it is assigned or resolved.
  ''' </summary>
  Public Sub New(forLS As LoadSection, name As String)
    MyBase.New(name)
    _resDat = Nothing
    myDriver = Driver.INSTANCE
    _lStatCache = Nothing
    myLoadSection = forLS
    Dim numDpts As Int32 = forLS.NumTimePeriods(TimeAccumulation.Units.HOURS)
    Dim initData As New ObservableBindingListWithUndo(Of Double)(numDpts, SortType.UNSORTED)
    For i As Int32 = 0 To numDpts - 1
      initData.Add(0)
    Next
    myLoadData = initData
  End Sub

  Public Sub New(copy As TierLoadConfiguration, Optional copyUID As Boolean = False)
    Me.New(copy, copy.LoadSection, copyUID)
  End Sub

  ''' <summary>
  ''' The copy shares the source's LoadTier reference, but its data goes into a new list object
  ''' built from the source's values. The stored profile is not carried over, and the section may be
  ''' a different one than the source's.
  ''' </summary>
  Public Sub New(copy As TierLoadConfiguration, forLS As LoadSection, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    _resDat = Nothing
    myDriver = Driver.INSTANCE
    _lStatCache = Nothing
    _tierType = copy._tierType
    myLoadSection = forLS
    myLoadData = New ObservableBindingListWithUndo(Of Double)(copy.myLoadData, SortType.UNSORTED)
  End Sub

#End Region 'Constructors

#Region "Properties"

  ''' <summary>
  ''' WithEvents fields: the driver reports tier removals, the data list reports per-item edits, and
  ''' the section is compared with stored profiles.
  ''' </summary>
  Private WithEvents myDriver As Driver
  Private WithEvents myLoadData As ObservableBindingListWithUndo(Of Double)
  Private WithEvents myLoadSection As LoadSection

#Region "Descriptive Properties"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return TYPE_NAME
    End Get
  End Property

#End Region 'Descriptive Properties

#Region "Configuration Properties"

  <Description("The tier of load assigned to this load segment.")>
  Public Property TierType As LoadTier
    Get
      Return _tierType
    End Get
    Set(value As LoadTier)
      Dim undos As New UndoPack("")
      TierType(undos) = value
    End Set
  End Property
  ''' <summary>
  ''' TierType(undos) = tier sets the tier inside the given undo pack. The parameterless
  ''' setter uses a new empty pack.
  ''' </summary>
  Public WriteOnly Property TierType(undos As IUndoPack) As LoadTier
    Set(value As LoadTier)
      ' The undo manager raises the tier events in order, so the handlers below can warn about,
      ' cancel, or react to the change, and it records the change in the given pack.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, "TierType", _tierType, value, ChangingLoadTierEvent, AfterChangingLoadTierEvent, ChangedLoadTierEvent, ChangeLoadTierCanceledEvent, AddressOf MyBase.RaisePropertyChanged, TIER_TYPE_PROP, "tier type change", Common.Entities.UtilFuncs.BuildChangeDescription("Tier Type", Me, _tierType, value), undos, Nothing)
    End Set
  End Property

  Public Shared ReadOnly Property TierTypeDescription As String
    Get
      Return UtilFuncs.GetDisplayValue(GetType(TierLoadConfiguration), "TierType")
    End Get
  End Property

  Public ReadOnly Property LoadSection As LoadSection
    Get
      Return myLoadSection
    End Get
  End Property

  ''' <summary>
  ''' Uses reference identity, not GUID equality, and returns True for Nothing when no tier is
  ''' assigned.
  ''' </summary>
  Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean
    Get
      Return tier Is _tierType
    End Get
  End Property

  Public Property LoadData As ObservableBindingListWithUndo(Of Double)
    Get
      Return myLoadData
    End Get
    Set(value As ObservableBindingListWithUndo(Of Double))
      LoadData(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property LoadData(undos As IUndoPack) As ObservableBindingListWithUndo(Of Double)
    Set(value As ObservableBindingListWithUndo(Of Double))
      ' Replaces the whole list through the undo manager; per-item edits instead reach the
      ' myLoadData handlers further down.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, "LoadData", myLoadData, value, ChangingLoadDataListEvent, AfterChangingLoadDataListEvent, ChangedLoadDataListEvent, ChangeLoadDataListCanceledEvent, AddressOf MyBase.RaisePropertyChanged, LOADDATA_PROP, "load data change", Common.Entities.UtilFuncs.BuildChangeDescription("Load data", Me, myLoadData, value), undos, Nothing)
    End Set
  End Property

  ''' <summary>
  ''' Cached result of ComputeLoadStats. It is cleared on list replacement, on item changes that
  ''' obtained an undo pack, and on profile changes, but not on tier changes.
  ''' </summary>
  Private _lStatCache As Tuple(Of Double, Double, Double)
  Public ReadOnly Property LoadValues As Tuple(Of Double, Double, Double)
    Get
      If _lStatCache IsNot Nothing Then Return _lStatCache
      _lStatCache = ComputeLoadStats(Me)
      Return _lStatCache
    End Get
  End Property

  Private _storedProfile As StoredTierLoadConfiguration
  Public Property StoredConfiguration As StoredTierLoadConfiguration
    Get
      Return _storedProfile
    End Get
    Set(value As StoredTierLoadConfiguration)
      StoredConfiguration(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property StoredConfiguration(undos As IUndoPack) As StoredTierLoadConfiguration
    Set(value As StoredTierLoadConfiguration)
      ' A non-Nothing value can be cancelled by me_ChangingStoredConfiguration. Once accepted,
      ' me_ChangedStoredConfiguration copies the profile's contents into this configuration.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Me, "StoredConfiguration", _storedProfile, value, ChangingStoredConfigurationEvent, AfterChangingStoredConfigurationEvent, ChangedStoredConfigurationEvent, ChangeStoredConfigurationCanceledEvent, AddressOf MyBase.RaisePropertyChanged, STORED_CONFIG_PROP, "stored configuration change", Common.Entities.UtilFuncs.BuildChangeDescription("Stored configuration", Me, _storedProfile, value), undos, Nothing)
    End Set
  End Property

#End Region  'Configuration Properties

#End Region 'Properties

#Region "Methods"

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New TierLoadConfiguration(Me, copyUID)
  End Function

  Public Overloads Function Clone(forLS As LoadSection, Optional copyUID As Boolean = False) As Entity
    Return New TierLoadConfiguration(Me, forLS, copyUID)
  End Function

  ''' <summary>
  ''' Logs NO_TIER when no tier is assigned. After an unresolved deserialized tier, _tierType is
  ''' still Nothing, so this entry appears here as well.
  ''' </summary>
  Public Overridable Function CheckHasLoadTier(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If _tierType Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_TIER, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), LoadSection.GetTypeAndIDString)

    Return errLog
  End Function

  ''' <summary>
  ''' Runs the tier's own usability checks only when a tier exists, so a missing tier is reported
  ''' once, by CheckHasLoadTier.
  ''' </summary>
  Public Overridable Function CheckLoadTier(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    CheckHasLoadTier(errLog)
    If _tierType IsNot Nothing Then _tierType.VerifyUsability(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Compares the first element of the cached statistics tuple with zero; this computes and caches
  ''' the statistics if they are not cached yet.
  ''' </summary>
  Public Overridable Function CheckForNegativeLoad(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If LoadValues.First < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_LOAD_VALUES, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), LoadSection.GetTypeAndIDString)
    Return errLog
  End Function

  ''' <summary>
  ''' Without a profile, there is nothing to verify here and the log is simply validated and
  ''' returned.
  ''' </summary>
  Public Overridable Function CheckStoredProfile(Optional errLog As Log = Nothing) As Log
    If _storedProfile IsNot Nothing Then
      Return DirectCast(_storedProfile, StoredTimePeriodDataSet).VerifyUsability(errLog)
    Else
      Return ValidateLog(errLog)
    End If
  End Function


  Public Overrides Sub GetEntryPrototypes(into As Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  ''' <summary>
  ''' Order of checks: base entity, stored profile, negative load, then tier. All of them append to
  ''' the same log.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    CheckStoredProfile(errLog)
    CheckForNegativeLoad(errLog)
    Return CheckLoadTier(errLog)
  End Function

  ''' <summary>
  ''' Returns a list of exactly ndp values but does not assign it; the caller must store it.
  ''' Example: with 5 values and ndp 3, the first 3 are kept; with ndp 7, two zeros are appended;
  ''' when the count already equals ndp, the current list instance itself is returned.
  ''' </summary>
  Public Function ResizeDataList(ndp As Int32) As ObservableBindingListWithUndo(Of Double)
    Dim retData As ObservableBindingListWithUndo(Of Double) = myLoadData
    If myLoadData Is Nothing Then
      retData = New ObservableBindingListWithUndo(Of Double)(ndp, SortType.UNSORTED)
      For i As Int32 = 0 To ndp - 1
        retData.Add(0)
      Next
      Return retData
    End If
    If myLoadData.Count > ndp Then
      Dim vals As New List(Of Double)(myLoadData)
      vals.RemoveRange(ndp, vals.Count - ndp)
      retData = New ObservableBindingListWithUndo(Of Double)(vals, 0, SortType.UNSORTED)
    ElseIf myLoadData.Count < ndp Then
      Dim vals As New List(Of Double)(myLoadData)
      Do While vals.Count < ndp
        vals.Add(0)
      Loop
      retData = New ObservableBindingListWithUndo(Of Double)(vals, 0, SortType.UNSORTED)
    End If
    Return retData
  End Function

  ''' <summary>
  ''' With a stored profile, only the profile is written, as a child carrying this configuration's
  ''' notes; the tier ID and data are omitted because the profile supplies them on load.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    If _storedProfile IsNot Nothing Then
      _storedProfile.Notes = Notes
      into.AddChild(_storedProfile, typeTag, _storedProfile.GUID.ToString, errLog)
    Else
      ' An unassigned tier is written as Guid.Empty, which VerifyAllReferencesResolved later
      ' leaves unreported.
      into.AddGuid(LOAD_TIER_ID_TAG, If(_tierType Is Nothing, Guid.Empty, _tierType.GUID))
      into.AddObject(DATA_TAG, LoadData.ToList)
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Mirrors Serialize. If a stored profile child is found, its data is loaded first, and the
  ''' profile is assigned only when that load logged nothing at Warning level or above.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Dim storedTLCs As New List(Of StoredTierLoadConfiguration)(1)
    Common.Entities.UtilFuncs.DeserializeEntities(Of StoredTierLoadConfiguration)(typeTag, from, errLog, storedTLCs, False)
    If storedTLCs.Count > 0 Then
      Dim vLog As Log = storedTLCs(0).LoadConfigurationData(Nothing, False)
      errLog.Merge(vLog)
      If vLog.MostSeriousEntryCategory >= LogCategories.Warning Then Return errLog
      ' Assigning through the property runs the change handlers, which copy the profile's tier,
      ' notes, name and data into this configuration.
      StoredConfiguration = storedTLCs(0)
      Return errLog
    End If

    ' Only the tier GUID is kept for now; the LoadTier object is found later by
    ' ResolveAllReferences, once the driver's tiers exist.
    _resDat = New ResolveData
    With _resDat
      .LoadTierID = ExtractGuid(from, LOAD_TIER_ID_TAG, Guid.Empty, errLog, StringID, "Unassigned Load Tier")
    End With

    If forAppVersion > New Version(1, 1, 968, 0) Then
      Dim ld As System.Collections.Generic.List(Of Double) = ExtractObject(from, DATA_TAG, New System.Collections.Generic.List(Of Double), Nothing, "", "")
      myLoadData = New ObservableBindingListWithUndo(Of Double)(ld, 0, SortType.UNSORTED)
    End If
    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' ResolveData is discarded only when resolution succeeds, so a failed lookup stays visible to
    ' VerifyAllReferencesResolved.
    If ResolveLoadTier() Then _resDat = Nothing
  End Sub

  ''' <summary>
  ''' Returns True when there is nothing pending or the GUID is found in the driver's LoadTiers; it
  ''' returns False and leaves the tier unchanged otherwise.
  ''' </summary>
  Public Overridable Function ResolveLoadTier() As Boolean
    If _resDat Is Nothing Then Return True
    Dim tT As LoadTier = Nothing
    If myDriver.LoadTiers.TryGetItem(_resDat.LoadTierID, tT) Then
      _tierType = tT
      Return True
    End If
    Return False
  End Function

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    If _resDat Is Nothing Then Return errLog
    ' An Empty GUID means no tier was stored, so it is not logged as unresolved; CheckHasLoadTier
    ' reports it as a missing tier instead.
    If _resDat.LoadTierID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TIER, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), LoadSection.GetTypeAndIDString(), _resDat.LoadTierID.ToString)
    Return errLog
  End Function

  ''' <summary>
  ''' The description is built only when someone subscribes. Index 0 is described with ToOrdinal(1),
  ''' so ordinals count from one.
  ''' </summary>
  Private Sub myLoadData_ChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myLoadData.ChangingItem
    If ChangingLoadDataListItemEvent Is Nothing Then Return
    args.Context = "Change of " & ToOrdinal(args.Index + 1) & " data value in " & GetTypeAndIDString() & " from " & args.CurrentValue.ToString & " to " & args.NewValue.ToString & "."
    RaiseEvent ChangingLoadDataListItem(Me, args)
  End Sub

  Private Sub myLoadData_AfterChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myLoadData.AfterChangingItem
    RaiseEvent AfterChangingLoadDataListItem(Me, args)
  End Sub

  Private Sub myLoadData_ChangedItem(sender As Object, args As ModifiedListValueEventArgs(Of Double)) Handles myLoadData.ChangedItem
    RaisePropertyChanged("LoadData")
    ' If no undo pack is obtained, the method returns before raising ChangedLoadDataListItem, so
    ' the cache clearing and profile removal in that event's handler run only when a pack exists.
    Dim undo As IUndoPack = ResolveUndoPack(Of Double)(myLoadData, ChangedLoadDataListItemEvent)
    If undo Is Nothing Then Return
    undo.Add(New UndoableListValueChange(Of Double)(myLoadData, args.OldValue, args.NewValue, args.Index, "Change of " & ToOrdinal(args.Index + 1) & " data value in " & GetTypeAndIDString() & " from " & args.OldValue.ToString & " to " & args.NewValue.ToString & "."))
    RaiseEvent ChangedLoadDataListItem(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undo))
  End Sub
  Private Sub myLoadData_ChangeItemCanceled(sender As Object, args As ModifyListValueCanceledEventArgs(Of Double)) Handles myLoadData.ChangeItemCanceled
    RaiseEvent ChangeLoadDataListItemCanceled(Me, args)
  End Sub

  Private Sub ClearLoadStatCache()
    _lStatCache = Nothing
  End Sub

  ''' <summary>
  ''' True only when all four match: interval, interval units, period and period units.
  ''' </summary>
  Private Function LoadSectionMatchesTLC(stlc As StoredTierLoadConfiguration) As Boolean
    Return myLoadSection.Interval = stlc.Interval AndAlso
           myLoadSection.IntervalUnits = stlc.IntervalUnits AndAlso
           myLoadSection.Period = stlc.Period AndAlso
           myLoadSection.PeriodUnits = stlc.PeriodUnits
  End Function

  ''' <summary>
  ''' Tiers are matched by GUID. The tier is cleared inside the removal's own undo pack, and
  ''' clearing it also raises ChangedLoadTier, which drops the stored profile in that same pack.
  ''' </summary>
  Private Sub myDriver_RemovedLoadTier(sender As Driver, args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.RemovedLoadTier
    If _tierType Is Nothing Then Return
    If Not args.Item.GUIDEquals(_tierType) Then Return
    TierType(args.UndoPack) = Nothing
  End Sub


  Private Sub me_ChangingLoadTier(sender As TierLoadConfiguration, args As ModifyingValueEventArgs(Of LoadTier)) Handles Me.ChangingLoadTier
    If _storedProfile Is Nothing Then Return
    ' Adds a warning to the pending change's log only; it does not cancel the change.
    args.Log.AddEntry(LogCategories.Warning, "Modifying this load tier will remove the stored profile setting.  You do have the option of saving over the current profile if you wish.  Do you wish to continue?", Nothing)
  End Sub

  Private Sub me_ChangedLoadTier(sender As TierLoadConfiguration, args As ModifiedValueWithUndoEventArgs(Of LoadTier)) Handles Me.ChangedLoadTier
    ' Any tier change drops the profile. me_ChangedStoredConfiguration detaches this handler while
    ' it copies the profile's tier, so that the profile it just set is not dropped.
    StoredConfiguration(args.UndoPack) = Nothing
  End Sub

  ''' <summary>
  ''' Clearing the profile (Nothing) is always allowed, and so is any profile while the section has
  ''' no configurations or when its interval and period already match.
  ''' </summary>
  Private Sub me_ChangingStoredConfiguration(sender As TierLoadConfiguration, args As ModifyingValueEventArgs(Of StoredTierLoadConfiguration)) Handles Me.ChangingStoredConfiguration
    If args.NewValue Is Nothing Then Return
    Dim nStP As StoredTierLoadConfiguration = args.NewValue
    If myLoadSection.LoadConfigurations.Count = 0 Then Return
    If LoadSectionMatchesTLC(nStP) Then Return
    ' The only configuration of the section may take a profile with a different interval or
    ' period. Any other one is cancelled with a SEVERE reason.
    If myLoadSection.LoadConfigurations.Count = 1 AndAlso myLoadSection.LoadConfigurations(0) Is Me Then Return
    args.CancelWithReason("Failed to match stored load data in " & nStP.StringID & " to the interval and period of " & myLoadSection.GetTypeAndIDString() & " which has other load tiers defined.", LogCategories.Critical)
  End Sub

  ''' <summary>
  ''' Copies the new profile's tier, notes, name and data into this configuration. Section data
  ''' resizing is suspended for the duration and resumed in Finally, even if an exception is thrown.
  ''' </summary>
  Private Sub me_ChangedStoredConfiguration(sender As TierLoadConfiguration, args As ModifiedValueWithUndoEventArgs(Of StoredTierLoadConfiguration)) Handles Me.ChangedStoredConfiguration
    ClearLoadStatCache()
    If args.NewValue Is Nothing Then Return
    Dim tlc As StoredTierLoadConfiguration = args.NewValue
    Dim undo As IUndoPack
    If args.OldValue Is Nothing Then  'must be the initial configuration setup... don't muck this up
      undo = args.UndoPack
    Else
      ' When an existing profile is replaced, the follow-up changes go into a separate
      ' NullUndoPack instead of the event's pack.
      undo = New NullUndoPack("", True)
    End If
    myLoadSection.SuspendDataResizing()
    Try
      ' A mismatch is accepted only when this configuration is the only one in the section or the
      ' section has none; the section then takes on the profile's period and interval. Otherwise
      ' an exception is thrown, as a second guard behind the Changing handler.
      If Not LoadSectionMatchesTLC(tlc) Then
        Dim lss As IKeyedCollectionWithUndo(Of Guid, TierLoadConfiguration) = myLoadSection.LoadConfigurations
        If lss.Count = 0 OrElse (lss.Count = 1 AndAlso lss(0) Is Me) Then
          tlc.GivePeriodAndInterval(myLoadSection, undo, False)
        Else
          Throw New ApplicationError("Failed to match stored load data in " & tlc.StringID & " to the interval and period of " & myLoadSection.GetTypeAndIDString() & " which has other load tiers defined.")
        End If
      End If
      ' The tier handlers are detached so that copying the profile's tier neither warns nor drops
      ' the profile being set.
      RemoveHandler ChangingLoadTier, AddressOf me_ChangingLoadTier
      RemoveHandler ChangedLoadTier, AddressOf me_ChangedLoadTier
      TierType(undo) = tlc.TierType
      AddHandler ChangingLoadTier, AddressOf me_ChangingLoadTier
      AddHandler ChangedLoadTier, AddressOf me_ChangedLoadTier
      Notes(undo) = tlc.Notes
      ' The name is adopted only when it is empty or still equals the old profile's name. For
      ' example, a configuration named after profile A takes profile B's name, while a name the
      ' user changed is kept.
      If String.IsNullOrEmpty(StringID) OrElse (args.OldValue IsNot Nothing AndAlso StringID.Equals(args.OldValue.StringID)) Then StringID(undo) = tlc.StringID
      ' The data replacement is recorded in this special pack, whose undo and redo keep the
      ' profile from being dropped.
      Dim repList As New DetachedLoadDataReset(Me)
      undo.Add(repList)
      ' Detached so that loading the profile's data neither raises the warning nor clears the
      ' profile that was just assigned.
      RemoveHandler ChangedLoadDataList, AddressOf me_ChangedLoadDataList
      RemoveHandler ChangingLoadDataList, AddressOf me_ChangingLoadDataList
      LoadData(repList) = New ObservableBindingListWithUndo(Of Double)(tlc.LoadData, 0, SortType.UNSORTED)
      AddHandler ChangingLoadDataList, AddressOf me_ChangingLoadDataList
      AddHandler ChangedLoadDataList, AddressOf me_ChangedLoadDataList
    Finally
      myLoadSection.ResumeDataResizing(False)
    End Try
  End Sub

  Private Sub me_ChangingLoadDataList(sender As TierLoadConfiguration, args As ModifyingValueEventArgs(Of ObservableBindingListWithUndo(Of Double))) Handles Me.ChangingLoadDataList
    If _storedProfile Is Nothing Then Return
    args.Log.AddEntry(LogCategories.Warning, "Modifying this data set will remove the stored profile setting.  You do have the option of saving over the current profile if you wish.  Do you wish to continue?", Nothing)
  End Sub

  Private Sub me_ChangingLoadDataListItem(sender As TierLoadConfiguration, args As ModifyingListValueEventArgs(Of Double)) Handles Me.ChangingLoadDataListItem
    If _storedProfile Is Nothing Then Return
    args.Log.AddEntry(LogCategories.Warning, "Modifying this data set will remove the stored profile setting.  You do have the option of saving over the current profile if you wish.  Do you wish to continue?", Nothing)
  End Sub

  ''' <summary>
  ''' Replacing the whole list invalidates the statistics and drops the profile in the same undo
  ''' pack.
  ''' </summary>
  Private Sub me_ChangedLoadDataList(sender As TierLoadConfiguration, args As ModifiedValueWithUndoEventArgs(Of ObservableBindingListWithUndo(Of Double))) Handles Me.ChangedLoadDataList
    ClearLoadStatCache()
    StoredConfiguration(args.UndoPack) = Nothing
  End Sub

  Private Sub me_ChangedLoadDataListItem(sender As TierLoadConfiguration, args As ModifiedListValueWithUndoEventArgs(Of Double)) Handles Me.ChangedLoadDataListItem
    ClearLoadStatCache()
    StoredConfiguration(args.UndoPack) = Nothing
  End Sub

#End Region 'Methods

#Region "Classes"

  ''' <summary>
  ''' Holds the deserialized tier GUID until ResolveLoadTier finds the matching LoadTier.
  ''' </summary>
  Private Class ResolveData
    Public Property LoadTierID As Guid
  End Class

  ''' <summary>
  ''' An undo pack that detaches me_ChangedLoadDataList while it undoes or redoes, so restoring data
  ''' copied from a profile does not also clear the profile.
  ''' </summary>
  Private Class DetachedLoadDataReset
    Inherits UndoPack

    Private ReadOnly _tlc As TierLoadConfiguration

    ''' <summary>
    ''' The handler is reattached after the base undo returns; if the base undo throws, it is not
    ''' reattached.
    ''' </summary>
    Public Overrides Function Undo() As Boolean
      RemoveHandler _tlc.ChangedLoadDataList, AddressOf _tlc.me_ChangedLoadDataList
      Dim ret As Boolean = MyBase.Undo()
      AddHandler _tlc.ChangedLoadDataList, AddressOf _tlc.me_ChangedLoadDataList
      Return ret
    End Function

    Public Overrides Function Redo() As Boolean
      RemoveHandler _tlc.ChangedLoadDataList, AddressOf _tlc.me_ChangedLoadDataList
      Dim ret As Boolean = MyBase.Redo()
      AddHandler _tlc.ChangedLoadDataList, AddressOf _tlc.me_ChangedLoadDataList
      Return ret
    End Function

    Public Sub New(tlc As TierLoadConfiguration)
      MyBase.New("")
      _tlc = tlc
    End Sub

  End Class

#End Region 'Classes

End Class
