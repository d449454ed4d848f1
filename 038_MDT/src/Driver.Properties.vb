' Holds the Driver's model-level state and the accessors around it. The state covers the site, the
' solvers, the parameter-study, MSC and PRM settings, the Guid-keyed specification lists and the
' load tiers. Replacing one of the top-level objects raises a Changed… event that carries the old
' and new instances. Each Mark…Serialized call records a snapshot, and the matching
' HasUnserialized…Changes test compares the live object against it. The Discard… methods rebuild
' those objects from the current site and then mark them serialized. Shared helpers build
' per-category data directories and timestamped backup file names.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports MDT.DER.DieselGeneratorSpec
Imports MDT.DER.HydroGeneratorSpec
Imports MDT.DER.PropaneGeneratorSpec
Imports MDT.DER.SolarGeneratorSpec
Imports MDT.DER.WindGeneratorSpec
Imports MDT.Result.View
Imports DRANONO
Imports Common
Imports Common.Util
Imports Common.Entities
Imports Common.Databinding

Partial Public NotInheritable Class Driver
  Inherits Common.Entities.Entity

#Region "Property Backing Fields"

  '' WATER SYSTEM
  ' a lot is inherited from TMO

  Private WithEvents myWtrPipeSpecs As UIDObservableKeyedBindingListWithUndo(Of WaterPipeSpec)
  ''' <summary>
  ''' Because these fields are declared WithEvents, any Handles clauses in other parts of Driver
  ''' stay bound to whichever list instance is currently assigned. Reassigning a field detaches the
  ''' old list and attaches the new one.
  ''' </summary>
  Private WithEvents myWtrValveSpecs As UIDObservableKeyedBindingListWithUndo(Of WaterValveSpec)

  ''' <summary>
  ''' Load tiers are keyed by Guid, like the specification lists. FindTier, the min/max properties,
  ''' CheckLoadTiers and the to-do scan all read this single list.
  ''' </summary>
  Private WithEvents myLoadTiers As UIDObservableKeyedBindingListWithUndo(Of LoadTier)

#End Region

#Region "Properties"

  Public Property StoreResolveErrors As Boolean

  Public Property [Interface] As InterfaceEnum
    Get
      Return _Interface
    End Get
    Set(value As InterfaceEnum)
      _Interface = value
    End Set
  End Property

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Driver)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' True only when Interface is exactly InterfaceEnum.PyMDT. Any other value yields False.
  ''' </summary>
  Public ReadOnly Property IsPyMDT As Boolean
    Get
      Return ([Interface] = InterfaceEnum.PyMDT)
    End Get
  End Property

  ''' <summary>
  ''' Linear scan that returns the first tier in list order whose Priority matches, or Nothing when
  ''' none does. If two tiers share a priority, only the earlier one can be found this way.
  ''' </summary>
  Public Function FindTier(ByVal priority As Integer) As LoadTier
    Return myLoadTiers.FirstOrDefault(Function(tp) tp.Priority = priority)
  End Function

  ''' <summary>
  ''' Matches on StringID with the = operator and returns the first hit or Nothing. An unknown name
  ''' is not an error.
  ''' </summary>
  Public Function FindTier(ByVal name As String) As LoadTier
    Return myLoadTiers.FirstOrDefault(Function(tp) tp.StringID = name)
  End Function

  ''' <summary>
  ''' Returns the backing field itself rather than a copy, so callers that add or remove views
  ''' change what the Driver holds.
  ''' </summary>
  Public ReadOnly Property OutputDataToSave As Common.Collections.ICollection(Of ResultViewManager)
    Get
      Return _output2Save
    End Get
  End Property

  Public ReadOnly Property SolverRunInfos As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo)
    Get
      Return myRunInfos
    End Get
  End Property

  Public ReadOnly Property ResultViewManagers As IKeyedCollectionWithUndo(Of Guid, ResultViewManager)
    Get
      Return myViewManagers
    End Get
  End Property

  Public ReadOnly Property DBVersion As Version
    Get
      Return _dbVersion
    End Get
  End Property

#End Region

#Region "Properties Requiring Marking As Serialized before they can be Marked as having Unserialized Changes"

  ''' <summary>
  ''' Each Mark…Serialized routine passes the same live field(s) that the corresponding
  ''' HasUnserialized…Changes test compares against its _lastSerialized… snapshot. Call it right
  ''' after a save or a reset, or the next test keeps reporting changes.
  ''' </summary>
  Public Sub MarkSiteSerialized()
    ResetLastSerializedSite(mySite)
  End Sub

  Public Sub MarkSolverSerialized()
    ResetLastSerializedSolver(mySolver)
  End Sub

  ''' <summary>
  ''' MSC tracking spans two objects, the capability and its solver, so both are handed over
  ''' together. HasUnserializedMSCChanges checks both of them.
  ''' </summary>
  Public Sub MarkMSCSerialized()
    ResetLastSerializedMSC(myMSC, myMSCSolver)
  End Sub

  Public Sub MarkParamStudySerialized()
    ResetLastSerializedParamStudy(myParamStudySolver)
  End Sub

  Public Sub MarkPRMSerialized()
    ResetLastSerializedPRM(myPRMSettings)
  End Sub

  Public Sub MarkWNTRSerialized()
  End Sub

#End Region

#Region "NULL Properties"

  ''' <summary>
  ''' Every Null…Spec getter hands its matching spec list and the matching AddNull…ToDB routine to
  ''' the shared GetNullSpec helper. When adding a new spec type, pair its list with its own AddNull
  ''' routine the same way.
  ''' </summary>
  Public ReadOnly Property NullLineSpec As LineSpec
    Get
      Return GetNullSpec(Of LineSpec)(myLineSpecs, AddressOf AddNullLineSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullSwitchSpec As SwitchSpec
    Get
      Return GetNullSpec(Of SwitchSpec)(mySwitchSpecs, AddressOf AddNullSwitchSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullDieselGeneratorSpec As DieselGeneratorSpec
    Get
      Return GetNullSpec(Of DieselGeneratorSpec)(myDGenSpecs, AddressOf AddNullDieselGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullDieselTankSpec As DieselTankSpec
    Get
      Return GetNullSpec(Of DieselTankSpec)(myDTankSpecs, AddressOf AddNullDieselTankSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullPropaneTankSpec As PropaneTankSpec
    Get
      Return GetNullSpec(Of PropaneTankSpec)(myPTankSpecs, AddressOf AddNullPropaneTankSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullNaturalGasGeneratorSpec As NaturalGasGeneratorSpec
    Get
      Return GetNullSpec(Of NaturalGasGeneratorSpec)(myNGGenSpecs, AddressOf AddNullNaturalGasGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullPropaneGeneratorSpec As PropaneGeneratorSpec
    Get
      Return GetNullSpec(Of PropaneGeneratorSpec)(myPGenSpecs, AddressOf AddNullPropaneGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullSolarGeneratorSpec As SolarGeneratorSpec
    Get
      Return GetNullSpec(Of SolarGeneratorSpec)(mySGenSpecs, AddressOf AddNullSolarGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullWindGeneratorSpec As WindGeneratorSpec
    Get
      Return GetNullSpec(Of WindGeneratorSpec)(myWGenSpecs, AddressOf AddNullWindGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullHydroGeneratorSpec As HydroGeneratorSpec
    Get
      Return GetNullSpec(Of HydroGeneratorSpec)(myHGenSpecs, AddressOf AddNullHydroGeneratorSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullBatterySpec As BatterySpec
    Get
      Return GetNullSpec(Of BatterySpec)(myBatSpecs, AddressOf AddNullBatterySpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullInverterSpec As InverterSpec
    Get
      Return GetNullSpec(Of InverterSpec)(myInvSpecs, AddressOf AddNullInverterSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullUPSSpec As UPSSpec
    Get
      Return GetNullSpec(Of UPSSpec)(myUPSSpecs, AddressOf AddNullUPSSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullTransformerSpec As TransformerSpec
    Get
      Return GetNullSpec(Of TransformerSpec)(myTransSpecs, AddressOf AddNullTransformerSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullWaterPumpSpec As WaterPumpSpec
    Get
      Return GetNullSpec(Of WaterPumpSpec)(myWtrPumpSpecs, AddressOf AddNullWaterPumpSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullWaterTankSpec As WaterStorageTankSpec
    Get
      Return GetNullSpec(Of WaterStorageTankSpec)(myWtrTankSpecs, AddressOf AddNullWaterTankSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullWaterPipeSpec As WaterPipeSpec
    Get
      Return GetNullSpec(Of WaterPipeSpec)(myWtrPipeSpecs, AddressOf AddNullWaterPipeSpecToDB)
    End Get
  End Property

  Public ReadOnly Property NullWaterValveSpec As WaterValveSpec
    Get
      Return GetNullSpec(Of WaterValveSpec)(myWtrValveSpecs, AddressOf AddNullWaterValveSpecToDB)
    End Get
  End Property

#End Region

#Region "External System Interface Properties"

  Public ReadOnly Property IncludesWNTR As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Object Has Unserialized Changes Tests"

  ''' <summary>
  ''' Reports a change whenever EqualsMaybeNull says the live PRM settings differ from the snapshot
  ''' recorded by MarkPRMSerialized. Replacing the settings through PRMSettings without re-marking
  ''' therefore shows up here.
  ''' </summary>
  Public Function HasUnserializedPRMChanges() As Boolean
    Return Not EqualsMaybeNull(myPRMSettings, _lastSerializedPRM)
  End Function

  Public Function HasUnserializedWNTRChanges() As Boolean
    Return False
  End Function

  Public Function HasUnserializedMSCChanges() As Boolean
    ' Either half differing is enough. A new MSCSolver with an unchanged capability still counts
    ' as an unserialized MSC change.
    Return Not EqualsMaybeNull(myMSC, _lastSerializedMSC) OrElse Not EqualsMaybeNull(myMSCSolver, _lastSerializedMSCSolver)
  End Function

  Public Function HasUnserializedParamStudyChanges() As Boolean
    Return Not EqualsMaybeNull(myParamStudySolver, _lastSerializedParamStudySolver)
  End Function

  Public Function HasUnserializedSiteChanges() As Boolean
    Return Not EqualsMaybeNull(mySite, _lastSerializedSite)
  End Function

  Public Function HasUnserializedSolverChanges() As Boolean
    Return Not EqualsMaybeNull(mySolver, _lastSerializedSolver)
  End Function

#End Region

#Region "Temporary Data Directory"

  ''' <summary>
  ''' Each Make…Directory helper is Shared, so it works without a Driver instance. The helpers
  ''' differ only in the fixed subfolder name they pass to MakeDataDirectory.
  ''' </summary>
  Public Shared Function MakeDemandDataDirectory() As String
    Return MakeDataDirectory("Demand")
  End Function

  Public Shared Function MakeReservoirDataDirectory() As String
    Return MakeDataDirectory("Reservoirs")
  End Function

  Public Shared Function MakeLoadDataDirectory() As String
    Return MakeDataDirectory("Load")
  End Function

  Public Shared Function MakeThermalLoadDataDirectory() As String
    Return MakeDataDirectory("Thermal")
  End Function

  Public Shared Function MakeSolarDataDirectory() As String
    Return MakeDataDirectory("Solar")
  End Function

  Public Shared Function MakeWindDataDirectory() As String
    Return MakeDataDirectory("Wind")
  End Function

  Public Shared Function MakeHydroDataDirectory() As String
    Return MakeDataDirectory("Hydro")
  End Function

  Public Shared Function MakeBackupDataDirectory() As String
    Return MakeDataDirectory("Backup")
  End Function

  Public Shared Function MakeTempDirectory() As String
    Return MakeDataDirectory("Temp")
  End Function

  Public Shared Function MakeGlobalPluginDirectory() As String
    Return MakeDataDirectory("Plugins")
  End Function

#Region "Backup/Restore Infrastructure"

  ''' <summary>
  ''' The name is the MakeBackupFileNameHash value for the source path, then " - ", then the
  ''' timestamp, then the source's extension. For source a.xml and timestamp 1234 the result is
  ''' "&lt;head&gt; - 1234.xml". Backups of one source therefore share a prefix and differ only by
  ''' timestamp.
  ''' </summary>
  Public Shared Function MakeBackupFileName(ByVal fromFullPath As String, ByVal lastWriteTime As Long) As String
    Return MakeBackupFileNameHash(fromFullPath) & " - " & lastWriteTime.ToString & IO.Path.GetExtension(fromFullPath)
  End Function

  ''' <summary>
  ''' The timestamp is the file's last write time as a UTC file-time tick count. A rewrite of the
  ''' source therefore produces a different backup name instead of overwriting the older backup.
  ''' </summary>
  Public Shared Function MakeFullBackupFileName(ByVal fromFullPath As String) As String
    Dim fi As New FileInfo(fromFullPath)
    Dim d As Long = fi.LastWriteTime.ToFileTimeUtc
    Return IO.Path.Combine(MakeBackupDataDirectory, MakeBackupFileName(fromFullPath, d))
  End Function

  ''' <summary>
  ''' A null or empty path returns False before the backup directory is touched. Otherwise the
  ''' return value says whether at least one file was deleted, not how many.
  ''' </summary>
  Public Shared Function ClearBackupFiles(ByVal fromFullPath As String) As Boolean
    If String.IsNullOrEmpty(fromFullPath) Then Return False
    Dim backupFileNameHead As String = MakeBackupFileNameHash(fromFullPath)
    Dim backupDir As String = MakeBackupDataDirectory()
    Dim result As Boolean = False

    ' Every file whose name starts with the head for this source is deleted, so all timestamped
    ' backups of it go at once. The prefix test is case-sensitive. An exception from File.Delete
    ' ends the loop and leaves later matches in place.
    For Each nextFile As String In Directory.GetFiles(backupDir)
      Dim nextFileName As String = IO.Path.GetFileName(nextFile)
      If nextFileName.StartsWith(backupFileNameHead) Then
        result = True
        File.Delete(nextFile)
      End If
    Next

    Return result

  End Function

#End Region

#End Region

#Region "Changed Events"

  ''' <summary>
  ''' Each setter in this region compares by reference and returns silently when given the current
  ''' instance. Otherwise it stores the value first and then raises its Changed… event with the old
  ''' and new instances, so handlers already see the new value through the getter. Assigning Nothing
  ''' also raises the event.
  ''' </summary>
  Public Property Site As Site
    Get
      Return mySite
    End Get
    Set(value As Site)
      If value Is mySite Then Return
      Dim _old As Site = mySite
      mySite = value
      RaiseEvent ChangedSite(Me, New Common.Events.ModifiedValueEventArgs(Of Site)(_old, mySite))
    End Set
  End Property

  Public Property Solver As SolverInterface
    Get
      Return mySolver
    End Get
    Set(value As SolverInterface)
      If value Is mySolver Then Return
      Dim _old As SolverInterface = mySolver
      mySolver = value
      RaiseEvent ChangedSolver(Me, New Common.Events.ModifiedValueEventArgs(Of SolverInterface)(_old, mySolver))
    End Set
  End Property

  Public Property ParameterStudyConfiguration As ParameterStudyConfig
    Get
      Return myParamStudyConfig
    End Get
    Set(value As ParameterStudyConfig)
      If value Is myParamStudyConfig Then Return
      Dim _old As ParameterStudyConfig = myParamStudyConfig
      myParamStudyConfig = value
      RaiseEvent ChangedParameterStudyConfig(Me, New Common.Events.ModifiedValueEventArgs(Of ParameterStudyConfig)(_old, myParamStudyConfig))
    End Set
  End Property

  Public Property ParameterStudySolver As SolverInterface
    Get
      Return myParamStudySolver
    End Get
    Set(value As SolverInterface)
      If value Is myParamStudySolver Then Return
      Dim _old As SolverInterface = myParamStudySolver
      myParamStudySolver = value
      RaiseEvent ChangedParameterStudySolver(Me, New Common.Events.ModifiedValueEventArgs(Of SolverInterface)(_old, myParamStudySolver))
    End Set
  End Property

  Public Property MSCSolver As MicrogridSizingSolver
    Get
      Return myMSCSolver
    End Get
    Set(value As MicrogridSizingSolver)
      If value Is myMSCSolver Then Return
      Dim _old As MicrogridSizingSolver = myMSCSolver
      myMSCSolver = value
      RaiseEvent ChangedMSCSolver(Me, New Common.Events.ModifiedValueEventArgs(Of MicrogridSizingSolver)(_old, myMSCSolver))
    End Set
  End Property

  Public Property MicrogridSizingCapability As MicrogridSizingCapability
    Get
      Return myMSC
    End Get
    Set(value As MicrogridSizingCapability)
      If value Is myMSC Then Return
      Dim _old As MicrogridSizingCapability = myMSC
      myMSC = value
      RaiseEvent ChangedMSC(Me, New Common.Events.ModifiedValueEventArgs(Of MicrogridSizingCapability)(_old, myMSC))
    End Set
  End Property

  Public Property PRMSettings As PRMSettings
    Get
      Return myPRMSettings
    End Get
    Set(value As PRMSettings)
      If value Is myPRMSettings Then Return
      Dim _old As PRMSettings = myPRMSettings
      myPRMSettings = value
      RaiseEvent ChangedPRMSettings(Me, New Common.Events.ModifiedValueEventArgs(Of PRMSettings)(_old, myPRMSettings))
    End Set
  End Property

#End Region

#Region "Specification LUTs"

  ''' <summary>
  ''' These getters return the live Guid-keyed collections typed as IKeyedCollectionWithUndo. Edits
  ''' made through them act directly on the Driver's lists.
  ''' </summary>
  Public ReadOnly Property LineSpecifications As IKeyedCollectionWithUndo(Of Guid, LineSpec)
    Get
      Return myLineSpecs
    End Get
  End Property

  Public ReadOnly Property SwitchSpecifications As IKeyedCollectionWithUndo(Of Guid, SwitchSpec)
    Get
      Return mySwitchSpecs
    End Get
  End Property

  Public ReadOnly Property DieselGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, DieselGeneratorSpec)
    Get
      Return myDGenSpecs
    End Get
  End Property

  Public ReadOnly Property DieselTankSpecifications As IKeyedCollectionWithUndo(Of Guid, DieselTankSpec)
    Get
      Return myDTankSpecs
    End Get
  End Property

  Public ReadOnly Property PropaneTankSpecifications As IKeyedCollectionWithUndo(Of Guid, PropaneTankSpec)
    Get
      Return myPTankSpecs
    End Get
  End Property

  Public ReadOnly Property NaturalGasGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec)
    Get
      Return myNGGenSpecs
    End Get
  End Property

  Public ReadOnly Property PropaneGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, PropaneGeneratorSpec)
    Get
      Return myPGenSpecs
    End Get
  End Property

  Public ReadOnly Property SolarGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, SolarGeneratorSpec)
    Get
      Return mySGenSpecs
    End Get
  End Property

  Public ReadOnly Property WindGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec)
    Get
      Return myWGenSpecs
    End Get
  End Property

  Public ReadOnly Property HydroGeneratorSpecifications As IKeyedCollectionWithUndo(Of Guid, HydroGeneratorSpec)
    Get
      Return myHGenSpecs
    End Get
  End Property

  Public ReadOnly Property BatterySpecifications As IKeyedCollectionWithUndo(Of Guid, BatterySpec)
    Get
      Return myBatSpecs
    End Get
  End Property

  Public ReadOnly Property InverterSpecifications As IKeyedCollectionWithUndo(Of Guid, InverterSpec)
    Get
      Return myInvSpecs
    End Get
  End Property

  Public ReadOnly Property UninterruptiblePowerSupplySpecifications As IKeyedCollectionWithUndo(Of Guid, UPSSpec)
    Get
      Return myUPSSpecs
    End Get
  End Property

  Public ReadOnly Property TransformerSpecifications As IKeyedCollectionWithUndo(Of Guid, TransformerSpec)
    Get
      Return myTransSpecs
    End Get
  End Property

  Public ReadOnly Property WaterTankSpecifications As IKeyedCollectionWithUndo(Of Guid, WaterStorageTankSpec)
    Get
      Return myWtrTankSpecs
    End Get
  End Property

  Public ReadOnly Property WaterPipeSpecifications As IKeyedCollectionWithUndo(Of Guid, WaterPipeSpec)
    Get
      Return Me.myWtrPipeSpecs
    End Get
  End Property

  Public ReadOnly Property WaterPumpSpecifications As IKeyedCollectionWithUndo(Of Guid, WaterPumpSpec)
    Get
      Return myWtrPumpSpecs
    End Get
  End Property

  Public ReadOnly Property WaterValveSpecifications As IKeyedCollectionWithUndo(Of Guid, WaterValveSpec)
    Get
      Return myWtrValveSpecs
    End Get
  End Property

#End Region

#Region "LoadTiers"

  Public ReadOnly Property LoadTiers As IKeyedCollectionWithUndo(Of Guid, LoadTier)
    Get
      Return myLoadTiers
    End Get
  End Property

  ''' <summary>
  ''' The comparator orders tiers by Priority. With priorities 3, 1 and 2 the minimum is the tier
  ''' with priority 1 and the maximum the one with 3, whichever list positions they occupy.
  ''' </summary>
  Public ReadOnly Property MinimumPriorityLoadTier As LoadTier
    Get
      Return Common.Numeric.MathExt.Min(Of LoadTier)(myLoadTiers, Function(x, y) x.Priority.CompareTo(y.Priority))
    End Get
  End Property

  Public ReadOnly Property MaximumPriorityLoadTier As LoadTier
    Get
      Return Common.Numeric.MathExt.Max(Of LoadTier)(myLoadTiers, Function(x, y) x.Priority.CompareTo(y.Priority))
    End Get
  End Property

  ''' <summary>
  ''' Each Check…NotesForToDos wrapper forwards the optional log and the case flag to that list's
  ''' own CheckNotesForToDos. Passing an existing log lets several scans accumulate into it.
  ''' </summary>
  Public Function CheckLoadTierNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myLoadTiers.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckLineSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myLineSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckSwitchSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return mySwitchSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckDieselGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myDGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckDieselTankSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myDTankSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckPropaneTankSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myPTankSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckNaturalGasGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myNGGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckPropaneGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myPGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckSolarGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return mySGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckWindGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myWGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckHydroGeneratorSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myHGenSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckBatterySpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myBatSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckInverterSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myInvSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckUPSSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myUPSSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckTransformerSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myTransSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckWaterPumpSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myWtrPumpSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckWaterTankSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myWtrTankSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Function CheckWaterValveSpecNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    Return myWtrValveSpecs.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

  Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Logging.Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    ' Only the top-level objects are null-checked. The spec and load-tier lists are dereferenced
    ' unconditionally, so they must be non-Nothing when this runs.
    If mySite IsNot Nothing Then mySite.CheckNotesForToDos(toDoLog, ignoreCase)
    If mySolver IsNot Nothing Then mySolver.CheckNotesForToDos(toDoLog, ignoreCase)
    If myParamStudySolver IsNot Nothing Then myParamStudySolver.CheckNotesForToDos(toDoLog, ignoreCase)
    If myPRMSettings IsNot Nothing Then myPRMSettings.CheckNotesForToDos(toDoLog, ignoreCase)
    If myMSCSolver IsNot Nothing Then myMSCSolver.CheckNotesForToDos(toDoLog, ignoreCase)
    If myMSC IsNot Nothing Then myMSC.CheckNotesForToDos(toDoLog, ignoreCase)
    CheckLineSpecNotesForToDos(toDoLog, ignoreCase)
    CheckSwitchSpecNotesForToDos(toDoLog, ignoreCase)
    CheckLoadTierNotesForToDos(toDoLog, ignoreCase)
    CheckDieselGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckNaturalGasGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckPropaneGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckWindGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckHydroGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckSolarGeneratorSpecNotesForToDos(toDoLog, ignoreCase)
    CheckBatterySpecNotesForToDos(toDoLog, ignoreCase)
    CheckInverterSpecNotesForToDos(toDoLog, ignoreCase)
    CheckUPSSpecNotesForToDos(toDoLog, ignoreCase)
    CheckTransformerSpecNotesForToDos(toDoLog, ignoreCase)
    CheckDieselTankSpecNotesForToDos(toDoLog, ignoreCase)
    CheckPropaneTankSpecNotesForToDos(toDoLog, ignoreCase)
    CheckWaterPumpSpecNotesForToDos(toDoLog, ignoreCase)
    CheckWaterTankSpecNotesForToDos(toDoLog, ignoreCase)
    CheckWaterValveSpecNotesForToDos(toDoLog, ignoreCase)
    Return toDoLog
  End Function

#End Region

#Region "Cloning"

  ''' <summary>
  ''' The MDT application driver is a singleton; not copyable.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns>Throws an exception</returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    ' Generic code that clones entities through IEntity must exclude the Driver, because this
    ' override always throws.
    Throw New Exceptions.ApplicationError("The MDT Application Driver is a non-copyable singleton class.")
  End Function

#End Region

#Region "Reset Solution Caches"

  ''' <summary>
  ''' Goes through the Site property, so ChangedSite fires. The snapshot is then reset so the fresh
  ''' site does not count as unsaved. Call this before the other Discard methods, because they build
  ''' from mySite.
  ''' </summary>
  Public Sub DiscardSite()
    Site = New Site()
    MarkSiteSerialized()
  End Sub

  Public Sub DiscardParameterStudy()
    ' Assigns the fields directly rather than through their properties, so neither
    ' ChangedParameterStudySolver nor ChangedParameterStudyConfig is raised. The solver is built
    ' from mySite before the new config exists.
    myParamStudySolver = New ParameterStudySolver(mySite)
    MarkParamStudySerialized()
    myParamStudyConfig = New ParameterStudyConfig
  End Sub

  Public Sub DiscardSolvers()

    ' Solver and MSCSolver go through their properties and raise change events. MSCSolver is built
    ' from the current myMSC, so a fresh MSC needs DiscardMSC to run first.
    Solver = New Solver(mySite)
    MSCSolver = New MicrogridSizingSolver(myMSC)
    ' Clearing the field without its property raises no ChangedParameterStudyConfig. The solver
    ' built next receives Nothing as its config.
    myParamStudyConfig = Nothing
    ParameterStudySolver = New ParameterStudySolver(mySite, myParamStudyConfig)

    ' MarkMSCSerialized is not called here. HasUnserializedMSCChanges therefore still compares the
    ' new MSCSolver against the previous snapshot.
    MarkSolverSerialized()
    MarkParamStudySerialized()

  End Sub

  Public Sub DiscardPRMSettings()
    ' Built from the current mySite and raises ChangedPRMSettings. It is then marked so it does
    ' not read as unsaved.
    PRMSettings = New PRMSettings(mySite)
    MarkPRMSerialized()
  End Sub

  Public Sub DiscardMSC()
    ' Uses the current mySite and raises ChangedMSC. MarkMSCSerialized then snapshots both the
    ' capability and whatever MSCSolver currently holds.
    MicrogridSizingCapability = New MicrogridSizingCapability(mySite)
    MarkMSCSerialized()
  End Sub

  Public Sub ResetLoggingTabooLists()
    ' Clearing comes first, so any taboos added at run time are dropped and only those registered
    ' by LoadDefaultTaboos remain.
    LogEntryRegistry.ClearAllTaboos()
    LoadDefaultTaboos()
  End Sub

#End Region

#Region "Model Verification"

  Public Function CheckLoadTiers(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    ' Verification of every tier is delegated to VerifyEntities. Passing an existing errLog lets
    ' the results join other checks.
    Return Common.Entities.UtilFuncs.VerifyEntities(myLoadTiers, errLog)
  End Function

#End Region

End Class
