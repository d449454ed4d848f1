Imports Common.Sets
Imports System.IO
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Collections
Imports Common.Entities
Imports Common.Mathematics
Imports Common.Util
Imports Common.Undoing
Imports Common.Events
Imports Common.Logging
Imports Common.Exceptions
Imports System.Reflection
Imports Common.Time
Imports Common.Progress

''' <summary>Generalized driver for supporting the control and viewing of TMO data.</summary>
<TypeName("TMO driver")> _
Partial Public Class TMODriver
  Inherits Entity

#Region " Evaluation Currency "

#Region " Private Class "

  ''' <summary>
  ''' Keys configurations by their evaluation number. The number must not change while a
  ''' configuration is in the collection.
  ''' </summary>
  Private Class EvalKeyedCollection
    Inherits KeyedCollection(Of Integer, SOSUpgradeConfiguration)

    Protected Overrides Function GetKeyForItem(
    ByVal item As SOSUpgradeConfiguration
) As Integer
      Return item.EvaluationNumber
    End Function

  End Class

#End Region

#Region " Fields "

  Private ReadOnly _currEvals As IKeyedCollection(Of Integer, SOSUpgradeConfiguration)

#End Region

#Region " Properties "

  ''' <summary>Get a read-only collection of the evaluations currently in progress, keyed by evaluation number.</summary>
  Public ReadOnly Property CurrentEvaluations() As IReadOnlyKeyedCollection(Of Integer, SOSUpgradeConfiguration)
    Get
      ' This returns the same object that the methods below lock on.
      Return _currEvals
    End Get
  End Property

#End Region

#Region " Methods "

  ''' <summary>
  ''' Configurations are keyed by EvaluationNumber, so only one configuration per number can be in
  ''' progress at a time. Begin and end may come from different threads, so all three methods lock
  ''' the collection.
  ''' </summary>
  Public Sub OnBeginEvaluation(ByVal config As SOSUpgradeConfiguration)
    SyncLock _currEvals
      _currEvals.Add(config)
    End SyncLock
  End Sub

  Public Sub OnEndEvaluation(ByVal config As SOSUpgradeConfiguration)
    SyncLock _currEvals
      ' The entry is removed by evaluation number, not by reference. Any configuration with the
      ' same number that is still in the collection is removed.
      _currEvals.Remove(config.EvaluationNumber)
    End SyncLock
  End Sub

  Public Function FindCurrentEvaluationConfig(ByVal evalID As Integer) As SOSUpgradeConfiguration
    SyncLock _currEvals
      Dim config As SOSUpgradeConfiguration = Nothing
      ' Returns Nothing when no evaluation with this number is in progress.
      _currEvals.TryGetItem(evalID, config)
      Return config
    End SyncLock
  End Function

#End Region

#End Region

#Region " Static Constructor "

  Shared Sub New()
    ' This ensures that contact information is placed in any error information
    ApplicationError.ContactInfo = "Technical Support (support@mail.example)"

    Dim binFileFmt As FileFormat = New FileFormat("TMO Binary File", ".tbf")
    Dim binFormatGroup As FileFormatGroup = New FileFormatGroup("TMO Binary Files", binFileFmt)
    Dim xmlFileFmt As FileFormat = New FileFormat("TMO XML File", ".xml")
    Dim xmlFormatGroup As FileFormatGroup = New FileFormatGroup("TMO XML Files", xmlFileFmt)
    Dim tmoFmtGrp As FileFormatGroup = New FileFormatGroup("TMO Files", binFileFmt, xmlFileFmt)

    ' Each key is one file dialog purpose, and the groups under a key are offered in the order
    ' added. The open keys list the combined binary and XML group first.
    FILE_FMT_MGR.AddGroup("SAVE INPUT", binFormatGroup)
    FILE_FMT_MGR.AddGroup("SAVE INPUT", xmlFormatGroup)

    FILE_FMT_MGR.AddGroup("OPEN INPUT", tmoFmtGrp)
    FILE_FMT_MGR.AddGroup("OPEN INPUT", binFormatGroup)
    FILE_FMT_MGR.AddGroup("OPEN INPUT", xmlFormatGroup)

    FILE_FMT_MGR.AddGroup("SAVE OUTPUT", binFormatGroup)
    FILE_FMT_MGR.AddGroup("SAVE OUTPUT", xmlFormatGroup)

    FILE_FMT_MGR.AddGroup("OPEN OUTPUT", tmoFmtGrp)
    FILE_FMT_MGR.AddGroup("OPEN OUTPUT", binFormatGroup)
    FILE_FMT_MGR.AddGroup("OPEN OUTPUT", xmlFormatGroup)

    ' The legacy Access (.mdb/.accdb) importer (MSTMDBImporter) is not part of this code, so no
    ' "INPUT" group is registered for it.

    ' Every format registered under a save or open key needs a serializer registered under the
    ' same key. Both binary and XML are registered for all four keys.
    RegisterSerializer("SAVE INPUT", binFileFmt, GetType(BinaryDispatcher))
    RegisterSerializer("SAVE OUTPUT", binFileFmt, GetType(BinaryDispatcher))

    RegisterSerializer("OPEN INPUT", binFileFmt, GetType(BinaryDispatcher))
    RegisterSerializer("OPEN OUTPUT", binFileFmt, GetType(BinaryDispatcher))

    RegisterSerializer("OPEN INPUT", xmlFileFmt, GetType(XMLDispatcher))
    RegisterSerializer("OPEN OUTPUT", xmlFileFmt, GetType(XMLDispatcher))

    RegisterSerializer("SAVE INPUT", xmlFileFmt, GetType(XMLDispatcher))
    RegisterSerializer("SAVE OUTPUT", xmlFileFmt, GetType(XMLDispatcher))

    RegisterAllLogEntries(LOGENTREG)

    ' INSTANCE is created last, after the formats, serializers, importers and log entries above
    ' are registered. Shared field initializers such as FILE_FMT_MGR and LOGENTREG have already
    ' run at this point.
    INSTANCE = New TMODriver()
  End Sub

#End Region

#Region " Constructor "
  Private Sub New()
    MyBase.New("Driver", True, True)

    myRunInfos = New UIDObservableKeyedBindingListWithUndo(Of SolverRunInfo)(8, SortType.Default)
    myViewManagers = New UIDObservableKeyedBindingListWithUndo(Of ResultViewManager)(8, SortType.Default)
    _output2Save = New UIDHashSet(Of ResultViewManager)()
    _currEvals = New EvalKeyedCollection()

    PrimarySOS = New SystemOfSystems()
    ' Taking snapshots right after creating the empty SOS and while no solver is set means a
    ' fresh driver reports no unsaved changes.
    MarkSOSSerialized()
    MarkSolverSerialized()
  End Sub
#End Region

#Region " Events "

  ''' <summary>Notifies that the solver is about to change, providing the opportunity to cancel the change.</summary>
  ''' <remarks>The after changing event is automatically raised after the changing event.  When
  ''' subscribing to this event, you will 
  ''' also want to subscribe to the <see cref="AfterChangingSolver">after changing</see> event to be guaranteed
  ''' that your code will only execute when an actual change occurs.</remarks>
  Public Event ChangingSolver As EventHandler(Of TMODriver, ModifyingValueEventArgs(Of SolverInterface))

  ''' <summary>Notifies that the solver change is about to be executed.</summary>
  ''' <remarks>This event situates itself between the <see cref="ChangingSolver">changing</see> and
  ''' <see cref="ChangedSolver">changed</see> events.</remarks>
  Public Event AfterChangingSolver As EventHandler(Of TMODriver, ModifyingValueEventArgs(Of SolverInterface))

  ''' <summary>Notifies that the solver has successfully changed.</summary>
  ''' <remarks>The changed event is automatically raised after the changing and after changing events.  When
  ''' subscribing to this event, you will not 
  ''' need to subscribe to the changing or after changing events unless you want to be given the opportunity
  ''' to terminate a change before it occurs or provide some special behavior immediately before the
  ''' change occurs.</remarks>
  Public Event ChangedSolver As EventHandler(Of TMODriver, ModifiedValueWithUndoEventArgs(Of SolverInterface))

  ''' <summary>Notifies that an attempt to change the solver has been canceled by one of the modifying event
  ''' handlers.</summary>
  ''' <remarks>If one of the modifying events sets the Cancel member of the event argument to true, this
  ''' event is raised to broadcast the fact that the modification did not occur.</remarks>
  Public Event ChangeSolverCanceled As EventHandler(Of TMODriver, ModifyValueCanceledEventArgs(Of SolverInterface))

  ''' <summary>Raised after the SystemOfSystems has changed.</summary>
  Public Event ChangedSOS As EventHandler(Of TMODriver, ModifiedValueEventArgs(Of SystemOfSystems))

  ''' <summary>Raised when a new run info is added to the driver.</summary>
  Public Event AddedRunInfo As EventHandler(Of TMODriver, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

  ''' <summary>Raised when a run info is removed from the driver.</summary>
  Public Event RemovedRunInfo As EventHandler(Of TMODriver, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

  ''' <summary>Raised when a viewer is added to the driver.</summary>
  Public Event AddedResultViewer As EventHandler(Of TMODriver, ModifiedListWithUndoEventArgs(Of ResultViewManager))

  ''' <summary>Raised when a viewer is removed from the driver.</summary>
  Public Event RemovedResultViewer As EventHandler(Of TMODriver, ModifiedListWithUndoEventArgs(Of ResultViewManager))

#End Region

#Region " Fields "

#Region " Input-Related Fields "

  ' The variables holding the application's important information
  Private Shared FILE_FMT_MGR As New FileFormatManager()

  Private Shared ReadOnly SOLVER_PROP As PropertyInfo = GetType(TMODriver).GetProperty("Solver", Type.EmptyTypes)
  Public Shared ReadOnly INSTANCE As TMODriver

#End Region

#Region " Logging-related Fields "

  Private Shared LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(TMODriver), False)
  Private Shared LOGENTREG As StringLogEntryRegistry(Of Integer) = New StringLogEntryRegistry(Of Integer)()

#End Region

#Region " Instance Fields "

  Private _primarySOS As SystemOfSystems
  Private _primarySolver As SolverInterface
  Private _lastSerializedSOS As SystemOfSystems
  Private _lastSerializedSolver As SolverInterface
  Private WithEvents myRunInfos As UIDObservableKeyedBindingListWithUndo(Of SolverRunInfo)
  Private WithEvents myViewManagers As UIDObservableKeyedBindingListWithUndo(Of ResultViewManager)

#End Region

#End Region

#Region " Properties "

  ''' <summary>Get or set the log entry registry to be used when generating log entries.</summary>
  Public Shared Property LogEntryRegistry() As StringLogEntryRegistry(Of Integer)
    Get
      Return LOGENTREG
    End Get
    Set(ByVal value As StringLogEntryRegistry(Of Integer))
      ' Replacing the registry does not copy any entries into it. RegisterAllLogEntries must be
      ' called on the new registry for the driver's entries to be present.
      LOGENTREG = value
    End Set
  End Property

  ''' <summary>Get the file format manager used by the driver.</summary>
  Public Shared ReadOnly Property FileFormatManager() As FileFormatManager
    Get
      Return FILE_FMT_MGR
    End Get
  End Property

  ''' <summary>
  ''' Get or set the system of systems to which the driver will attempt to optimize upgrades.
  ''' </summary>
  ''' <remarks>Any time a new solver is loaded, the solver will be seeded with a deep copy of this SOS.</remarks>
  Public Property SystemOfSystems() As SystemOfSystems
    Get
      Return _primarySOS
    End Get
    Set(ByVal value As SystemOfSystems)
      PrimarySOS = value
    End Set
  End Property

  ''' <summary>Get a read-only collection of all the result viewers managed by this driver.</summary>
  Public ReadOnly Property AllRunInfo() As IReadOnlyCollection(Of ResultViewManager)
    Get
      Return myViewManagers
    End Get
  End Property

#End Region

#Region " Methods "

#Region " General "

  ''' <summary>Discard the primary SOS and start anew.</summary>
  Public Sub DiscardSOS()
    ' After the reset, the new empty SOS is the baseline, so HasUnserializedSOSChanges is False
    ' until it is edited.
    PrimarySOS = New SystemOfSystems()
    MarkSOSSerialized()
  End Sub

  ''' <summary>Discard the solver and start anew.</summary>
  Public Sub DiscardSolver()
    ' This goes through the undoable setter, so the removal can be undone. The Nothing snapshot
    ' that follows makes HasUnserializedSolverChanges False.
    Solver = Nothing
    MarkSolverSerialized()
  End Sub

  ''' <summary>
  ''' Returns a new solver run info object built from deep copies of the current system of systems
  ''' and the current solver.
  ''' </summary>
  Public Function GetCurrentRunInfo() As SolverRunInfo
    ' Clone(False) gives the copy new identifiers, so the run is a separate entity from the live
    ' SOS. The solver is cloned against the copied SOS so its references point into the copy
    ' rather than the live model. A solver must be assigned, because _primarySolver is
    ' dereferenced here.
    Dim clonedSOS As SystemOfSystems = CType(_primarySOS.Clone(False), SystemOfSystems)
    clonedSOS.ResolveAllReferences()
    Dim clonedSolv As SolverInterface = CType(_primarySolver.Clone(clonedSOS, False), SolverInterface)
    clonedSolv.ResolveAllReferences()
    ' ID maps are cleared only after both copies have resolved their references, since the
    ' solver resolves against the SOS copy's maps.
    clonedSOS.ClearIDMaps()
    clonedSolv.ClearIDMaps()
    Return New SolverRunInfo(clonedSolv, Nothing)
  End Function

  ''' <summary>
  ''' Mark the driver as containing only serialized (native C# object) data.  Any modification of the SOS after
  ''' this call should be taken as a signal to save the driver if changes are not wanted in the loss.
  ''' </summary>
  Public Sub MarkSOSSerialized()
    ResetLastSerializedSOS(_primarySOS)
  End Sub

  ''' <summary>
  ''' Mark the driver as containing only serialized (native C# object) data.  Any modification of the solver after
  ''' this call should be taken as a signal to save the driver if changes are not wanted in the loss.
  ''' </summary>
  Public Sub MarkSolverSerialized()
    ResetLastSerializedSolver(_primarySolver)
  End Sub

  ''' <summary>
  ''' Validate that the <see cref="SystemOfSystems">SOS</see> is ready to be processed by one of the
  ''' solution methods.  
  ''' </summary>
  ''' <param name="errLog">If specified, the log to which all warnings and errors will be written.</param>
  ''' <returns>The log to which all warnings and errors were written, will return null if no errors
  ''' were detected and no log was specified.</returns>
  Public Function ValidateSOS(Optional ByVal errLog As Log = Nothing) As Log
    Return _primarySOS.VerifyUsability(errLog)
  End Function

  ''' <summary>
  ''' Validate that the <see cref="Solver">solver</see> is ready to be processed by one of the
  ''' solution methods.
  ''' </summary>
  ''' <param name="errLog">If specified, the log to which all warnings and errors will be written.</param>
  ''' <returns>The log to which all warnings and errors were written, will return null if no errors
  ''' were detected and no log was specified.</returns>
  Public Function ValidateSolver(Optional ByVal errLog As Log = Nothing) As Log
    If Not _primarySolver Is Nothing Then
      Return _primarySolver.VerifyUsability(errLog)
    Else
      ' A missing solver is reported as a rudimentary error rather than raising an exception.
      ValidateLog(errLog).AddEntry(LogCategories.Error, "A solver has not yet been assigned " & _
                                   "and configured for the problem.  No analysis can be run until a " & _
                                   "solver is assigned.", Nothing)
      Return errLog
    End If
  End Function

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The same log is passed through the base, SOS and solver checks, so all their entries are
    ' collected together.
    errLog = MyBase.VerifyUsability(errLog)
    ValidateSOS(errLog)
    ValidateSolver(errLog)
    Return errLog
  End Function

#End Region

#Region " Input-Related "

  ''' <summary>Return true if changes have occurred in the SOS since an input save or input load</summary>
  Public Function HasUnserializedSOSChanges() As Boolean
    ' No snapshot at all counts as unsaved changes. Otherwise the live SOS is compared with the
    ' copy taken at the last save or load.
    Return _lastSerializedSOS Is Nothing OrElse _
           Not _lastSerializedSOS.Equals(_primarySOS)
  End Function

  ''' <summary>Return true if changes have occurred in the solver since an input save or input load</summary>
  Public Function HasUnserializedSolverChanges() As Boolean
    ' Three cases are possible. Both Nothing means there are no changes. A snapshot of Nothing
    ' alongside an assigned solver means there are changes. Otherwise the snapshot is compared
    ' with the live solver.
    If _lastSerializedSolver Is Nothing AndAlso _primarySolver Is Nothing Then
      Return False
    ElseIf _lastSerializedSolver Is Nothing Then
      Return True
    Else
      Return Not _lastSerializedSolver.Equals(_primarySolver)
    End If
  End Function

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    ' The driver exists only as INSTANCE, because the constructor is private. Copying it is
    ' refused.
    Throw New ApplicationError("The TMO class is a singleton and the Clone method " & _
                               "is therefore not supported.")
  End Function

#End Region

#Region " Output Related "

  ''' <summary>Accumulate the data to save when save output is invoked.</summary>
  Private ReadOnly _output2Save As UIDHashSet(Of ResultViewManager)

  Public ReadOnly Property OutputDataToSave() As Common.Collections.ICollection(Of ResultViewManager)
    Get
      Return _output2Save
    End Get
  End Property

#Region " Result Viewer Management "

  Private Sub me_RemovedResultViewer(ByVal sender As TMODriver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager)) Handles Me.RemovedResultViewer
    ' A viewer that is removed from the driver is also dropped from the save selection, so saved
    ' output never refers to a viewer that is gone.
    _output2Save.Remove(args.Item)
  End Sub

#End Region

#End Region


#Region " Solver Specific "

  ''' <summary>Set or get the current solver.</summary>
  Public Property Solver() As SolverInterface
    Get
      Return _primarySolver
    End Get
    Set(ByVal value As SolverInterface)
      Dim oldSolName As String = If(_primarySolver Is Nothing, "No Solver", _primarySolver.StringID)
      Dim newSolName As String = If(value Is Nothing, "No Solver", value.StringID)
      ' "No Solver" stands in for Nothing on either side of the change, so the undo description
      ' always has both names.
      Solver(BuildChangeUndoPack(Of String)("primary solver", Me, oldSolName, newSolName, ICompoundUndoable.BehaviorType.Sequential)) = value
    End Set
  End Property

#End Region

#End Region

#Region " IEntity and IUndoRedo Overrides "

  ''' <summary>
  ''' Performs the same action as the set method, but instead allows the caller to define the macro and
  ''' property marked undos.  This is primarily intended to make the property pane undos more meaningful.
  ''' </summary>
  Public WriteOnly Property [Solver](ByVal undos As IUndoPack) As SolverInterface
    Set(ByVal value As SolverInterface)
      ' Change the property and store the returned undo
      UndoManager.ExecuteUndoablePropertyChange(Of TMODriver, SolverInterface)(Me, "Solver", _primarySolver, value, ChangingSolverEvent, AfterChangingSolverEvent, ChangedSolverEvent, _
                                                                   ChangeSolverCanceledEvent, AddressOf MyBase.RaisePropertyChanged, SOLVER_PROP, "Primary solver change", String.Empty, undos, Common.Util.UtilFuncs.FalseEqualsTester(Of SolverInterface).INSTANCE, True)
    End Set
  End Property

  ''' <summary>Get the name of this type.</summary>
  ''' <value>The name associated with this type.</value>
  ''' <remarks>If not overridden, this method will return the name associated with the type of
  ''' &quot;this&quot; object.  If this is abstract or otherwise not necessary to be identified
  ''' with sub-types, it may be overridden to return a generic name for use in error messages
  ''' and property pane headers.</remarks>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName(Of TMODriver)(Me, "Name")
    End Get
  End Property

#End Region

#Region " Serialization "

  ''' <summary>
  ''' Save the data contained in this solver to the supplied node in its native file format.  If
  ''' data is dependent on other data within this solver, it is acceptable to save all the data
  ''' here.  Therefore, this method does not guarantee that the node created will be loadable as
  ''' a stand-alone component.
  ''' </summary>
  ''' <param name="into">The node to which all the information defining this solver will be saved.</param>
  ''' <param name="asAppVersion">The version of the application to use when
  '''   saving structures.  If you do not specify the version of your assembly, it
  '''   will be found automatically.  This should generally be done to the current
  '''   assembly.  However, if you want to save something to a previous version, it is
  '''   possible to do so by passing in the version of the assembly you are trying to
  '''   emulate</param>
  ''' <param name="errLog">If specified, the log to which all warnings and errors will be
  '''   written.</param>
  ''' <returns>The log to which all warnings and errors were written.  If no log was
  '''   specified or passed in, the system will specify one.  If serialization is done
  '''   within a larger routine, it is nice to re-use the same log file to keep
  '''   everything together.  This allows you to specify the initial log and get that same
  '''   log returned to you after serializing each of the sub- components.  Care should
  '''   be taken to check if the returned log needs to be disposed when you are done
  '''   with it.</returns>
  Public Function SaveOutputData(ByVal into As IOutputArchiveNode, ByVal asAppVersion As Version, _
                                 Optional ByVal errLog As Log = Nothing) As Log

    ' Make sure we have a log class to store warning and errors while writing
    ValidateLog(errLog)

    ' An empty selection is logged as an error, but the base data is still written and the
    ' method still returns normally.
    If _output2Save.Count = 0 Then
      errLog.AddEntry(LogCategories.Error, "A request was received to save output data but none has been specified for saving.", Nothing)
    End If

    ' Assume it is proper to save these values
    MyBase.Serialize("OUTPUT", into, asAppVersion, errLog)

    ' Create a hashset to avoid saving duplicate children (these children cannot be broken apart and separated
    ' because they depend on each other.
    ' I chose to create a UID hashset here because it is possible (though unlikely) that another object will
    ' create a NEW object instance IDENTICAL to the one currently existing--but then treat the IDENTICAL object
    ' instance as though it is a different object.  This is a strange case, but anything is possible.  This
    ' is still a REAL danger and cannot be easily detected or rectified otherwise.
    Dim savedObjects As UIDHashSet(Of SolverRunInfo) = _
      New UIDHashSet(Of SolverRunInfo)(myRunInfos.Count)
    ' Go through each viewer
    For Each viewer As ResultViewManager In _output2Save
      ' Go through each run info and store it there if it has not already been stored
      For Each sri As SolverRunInfo In viewer.SolverRunInfos
        ' A run info shared by several viewers is written only once. The set compares by UID, so
        ' two distinct objects that happen to be equal are still both written.
        If savedObjects.Contains(sri) Then Continue For
        ' Add the run info
        Dim child As IOutputArchiveNode = into.AddEmptyChildNode(sri.GetType(), sri.GUID.ToString())
        sri.Serialize("OUTPUT", child, asAppVersion, errLog)
        savedObjects.Add(sri)
      Next
    Next
    ' All run infos are written before any viewer, the same order in which LoadOutput reads them
    ' back. For example, viewers A {r1, r2} and B {r2, r3} are written as r1, r2, r3, A, B, with
    ' r2 stored once.
    For Each viewer As ResultViewManager In _output2Save
      ' Add the viewer
      Dim child As IOutputArchiveNode = into.AddEmptyChildNode(viewer.GetType(), viewer.GUID.ToString())
      viewer.Serialize("OUTPUT", child, asAppVersion, errLog)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' Restore the data written in this solver's native file format from the supplied node.
  ''' </summary>
  ''' <param name="from">The node containing the archived data that represents this object.</param>
  ''' <param name="asAppVersion">The version of the application to use when
  '''   loading structures.  If you do not specify the version of your assembly, it
  '''   will be found automatically.  This should generally be done to the current
  '''   assembly.  However, if you are loading a file saved with a previous version,
  '''   it is possible to do so by passing in the version of the original file.</param>
  ''' <param name="errLog">If specified, the log to which all warnings and errors will
  '''   be written.</param>
  ''' <returns>The log to which all warnings and errors were written.  If no log was specified
  '''   or passed in, the system will specify one.  If serialization is done within a larger
  '''   routine, it is nice to re-use the same log file to keep everything together.  This
  '''   allows you to specify the initial log and get that same log returned to you after
  '''   serializing each of the sub- components.  Care should be taken to check if the returned
  '''   log needs to be disposed when you are done with it.</returns>
  Public Function LoadOutput(ByVal from As IInputArchiveNode, ByVal asAppVersion As Version, _
                             Optional ByVal errLog As Log = Nothing) As Log

    ' Make sure we have a log class to store warning and errors while writing
    ValidateLog(errLog)
    ' get all the children of run information type
    Dim runinfos = from.ChildrenOfType(GetType(SolverRunInfo), False)
    ' Files written by builds from this version on have their run-info list events suspended
    ' during the load and resumed afterwards. Files from older builds raise an add event per run
    ' info. Per the handlers below, each of those events creates an undo entry.
    Dim springOutVersion As Version = New Version(1, 2, 2168, 0)
    ' Files from builds up to and including this version keep the overall fitness and the group
    ' responses on the model configurations. Those are moved up to the configuration level
    ' before the run is used.
    Dim addedResData As Version = New Version(1, 2, 2245, 0)

    ' De-serialize all the solver, then resolve them in context of SOS
    If asAppVersion >= springOutVersion Then _
      myRunInfos.SuspendEvents()
    Try
    For Each runInfoNode In runinfos
      ' Deserialize the solver run info and place into the list  - children along with it
      Dim runInfoPair = runInfoNode.Deserialize(Of SolverRunInfo)("OUTPUT", errLog)
      Dim currSOS As SystemOfSystems = runInfoPair.First.SystemOfSystems
      ' Associate the solver with the run info and have them resolved in context of the SOS loaded
      Dim solver As SolverInterface = runInfoPair.First.Solver
      ' Mark that this has been canceled
      solver.SetCanceled()

      ' Promote each of the Response Function Group and Overall Fitnesses
      If asAppVersion <= addedResData Then _
        PromoteResponseGroupAndOverallFitnesses(solver)

      ' Write a warning out if the two do not EXACTLY match
      If Not currSOS.NonGUIDEquals(SystemOfSystems) Then
        errLog.AddEntry(LogCategories.Warning, System.String.Concat("The input associated with the results of """, solver.StringID, """ does not exactly match the current input.  The results can still be viewed but you should be aware that they may or may not agree with results obtained using the current input depending on the nature of the differences."), Nothing)
      End If
      ' Add the SolverRunInfo class to the list of infoas long as it isn't already being managed
      If myRunInfos.Contains(runInfoPair.First) Then
        errLog.AddEntry(LogCategories.Warning, System.String.Concat("The result set of """, solver.StringID, """ exactly matches by GUID an existing result set.  While " & _
                                                                    "this does not strictly guarantee that they are the exact same results, it is almost " & _
                                                                    "certain.  The result is that the new result set cannot be loaded."), Nothing)
      Else
        myRunInfos.Add(runInfoPair.First)
      End If
    Next
    Finally
    If asAppVersion >= springOutVersion Then _
      myRunInfos.ResumeEvents()
    End Try

    ' get all the children of run information type
    Dim viewnodes = from.ChildrenOfType(GetType(ResultViewManager), False)

    ' De-serialize all the solver, then resolve them in context of SOS
    For Each viewNode In viewnodes
      ' Deserialize the solver run info and place into the list  - children along with it
      Dim viewPair = viewNode.Deserialize(Of ResultViewManager)("OUTPUT", errLog)
      ' Viewers are read only after every run info in the file has been added. That way their
      ' references to run infos can be resolved against the list.
      viewPair.First.ResolveAllReferences()
      viewPair.First.VerifyAllReferencesResolved(errLog)

      ' Add the SolverRunInfo class to the list of infoas long as it isn't already being managed
      If myViewManagers.Contains(viewPair.First) Then
        errLog.AddEntry(LogCategories.Warning, System.String.Concat("The result view manager """, viewPair.First.StringID, """ " & _
                                                                    "exactly matches by GUID an existing result view manager.  While " & _
                                                                    "this does not strictly guarantee that they are the exact same view " & _
                                                                    "managers, it is almost certain.  The result is that the new view " & _
                                                                    "manager cannot be loaded."), Nothing)
      Else
        myViewManagers.Add(viewPair.First)
      End If
    Next

    ' Check to make sure that all run infos have been associated with a view manager
    For Each info In myRunInfos
      ' Initially assume that the run info is not being managed.  If it is determined 
      ' to be managed, set the flag to true and report an error if the flag is not true
      ' after all managers have been checked
      Dim managed As Boolean = False
      For Each view As ResultViewManager In myViewManagers
        If view.SolverRunInfos.Contains(info) Then
          managed = True
          Exit For
        End If
      Next
      If Not managed Then
        Dim newView As ResultViewManager = New ResultViewManager()
        newView.SolverRunInfos.Add(info)
        myViewManagers.Add(newView)
        errLog.AddEntry(LogCategories.Information, System.String.Concat("The solver run information object """, info.StringID, """ was not assigned to a result view manager.  Therefore, one has been created for it."), Nothing)
      End If
    Next


    Return errLog
  End Function

  Public Overrides Sub ClearIDMaps()
    MyBase.ClearIDMaps()
    If _primarySOS IsNot Nothing Then _primarySOS.ClearIDMaps()
    If _primarySolver IsNot Nothing Then _primarySolver.ClearIDMaps()
    ' Only the run infos are cleared here. The viewers' maps are left untouched.
    ClearAllIDMaps(New IEnumerable(Of IEntity)() {myRunInfos})
  End Sub

  Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Common.Logging.Log = Nothing, _
                                               Optional ByVal ignoreCase As Boolean = True) As Common.Logging.Log
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    If Not _primarySOS Is Nothing Then _primarySOS.CheckNotesForToDos(toDoLog, ignoreCase)
    If Not _primarySolver Is Nothing Then _primarySolver.CheckNotesForToDos(toDoLog, ignoreCase)
    Common.Entities.UtilFuncs.CheckNotesForToDos(myRunInfos, toDoLog, ignoreCase)
    Return toDoLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _primarySOS IsNot Nothing Then _primarySOS.ResolveAllReferences()
    If _primarySolver IsNot Nothing Then _primarySolver.ResolveAllReferences()

    ' Run infos are resolved before viewers, because viewers refer to run infos.
    For Each runInfo As SolverRunInfo In myRunInfos
      runInfo.ResolveAllReferences()
    Next

    For Each views As ResultViewManager In myViewManagers
      views.ResolveAllReferences()
    Next

  End Sub

  ''' <summary>Get a read-only collection of all the run infos associated with driver's problems and upgrade sets.</summary>
  Public ReadOnly Property SolverRunInfos() As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo)
    Get
      Return myRunInfos
    End Get
  End Property

  ''' <summary>Get a read-only collection of result viewers managed by this driver.</summary>
  Public ReadOnly Property ResultViewManagers() As IKeyedCollectionWithUndo(Of Guid, ResultViewManager)
    Get
      Return myViewManagers
    End Get
  End Property

#Region " Log Entries "

  Public Shared Sub RegisterAllLogEntries(ByVal intoReg As LogEntryRegistry(Of Integer, String))
    ' This is called from the shared constructor with LOGENTREG. Calling it again on the same
    ' registry registers every entry again.
    LOGENTMGR.RegisterAllEntries(intoReg)
    Model.RegisterAllLogEntries(intoReg)
    [Function].RegisterAllLogEntries(intoReg)
    Entity.RegisterAllLogEntries(intoReg)
    ModelCostConstraint.RegisterAllLogEntries(intoReg)
    ModelProbabilityConstraint.RegisterAllLogEntries(intoReg)
    ResponseFunction.RegisterAllLogEntries(intoReg)
    TechnologyOption.RegisterAllLogEntries(intoReg)
    ModelTechnologySuboption.RegisterAllLogEntries(intoReg)
    NecessitationModelSuboptionDependency.RegisterAllLogEntries(intoReg)
    ObviationModelSuboptionDependency.RegisterAllLogEntries(intoReg)
    SystemOfSystems.RegisterAllLogEntries(intoReg)
    SuboptionDependencyTerm.RegisterAllLogEntries(intoReg)
    ResponseFunctionGroup.RegisterAllLogEntries(intoReg)
    EchelonCostConstraint.RegisterAllLogEntries(intoReg)
    EchelonProbabilityConstraint.RegisterAllLogEntries(intoReg)
    CompoundCutset.RegisterAllLogEntries(intoReg)
    CompoundCutset.RegisterAllLogEntries(intoReg)
    SimpleCutset.RegisterAllLogEntries(intoReg)
    TechnologySuboption.RegisterAllLogEntries(intoReg)
    MofNNode.RegisterAllLogEntries(intoReg)
    Evaluator.RegisterAllLogEntries(intoReg)
  End Sub

#End Region


  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
                                      ByVal forAppVersion As Version, _
                                      Optional ByVal errLog As Log = Nothing) As Log
    ' The tag must be exactly "INPUT" or "OUTPUT". Any other tag throws instead of writing
    ' partial data.
    If typeTag.Equals("INPUT") Then
      Return SaveInputData(into, forAppVersion, errLog)
    ElseIf typeTag.Equals("OUTPUT") Then
      Return SaveOutputData(into, forAppVersion, errLog)
    Else
      Throw New ApplicationError("TMODriver.Serialize: unrecognized data type """ & _
                                 typeTag.ToString() & """.")
    End If
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
                                        ByVal forAppVersion As Version, _
                                        Optional ByVal errLog As Log = Nothing) As Log
    ' Uses the same tags as Serialize. Input and output are read from different archive layouts.
    If typeTag.Equals("INPUT") Then
      Return LoadInput(from, forAppVersion, errLog)
    ElseIf typeTag.Equals("OUTPUT") Then
      Return LoadOutput(from, forAppVersion, errLog)
    Else
      Throw New ApplicationError("TMODriver.Deserialize: unrecognized data type """ & _
                                 typeTag.ToString() & """.")
    End If
  End Function

  Public Overridable Function SaveInputData(ByVal into As Common.Serialization.IOutputArchiveNode, _
                                             ByVal forAppVersion As System.Version, _
                                             Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.Serialize("INPUT", into, forAppVersion, errLog)

    ' Save the SOS
    into.AddChild(_primarySOS, "INPUT", _primarySOS.GUID.ToString(), errLog)

    ' Save the solver assuming it exists
    If Not _primarySolver Is Nothing Then
      into.AddChild(_primarySolver, "INPUT", _primarySolver.GUID.ToString(), errLog)
    End If

    Return errLog
  End Function

  Public Overridable Function LoadInput(ByVal from As Common.Serialization.IInputArchiveNode, _
                                        ByVal forAppVersion As System.Version, _
                                        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' Check for a null log and make one if needed
    errLog = MyBase.Deserialize("INPUT", from, forAppVersion, errLog)

    ' Find the system of system node
    Dim sosNode As IInputArchiveNode = from.FirstChildOfType(GetType(SystemOfSystems), True)
    ' Without an SOS node, the load stops here. The current SOS and solver are left untouched.
    If sosNode Is Nothing Then
      errLog.AddEntry(LogCategories.Error, "Unable to find primary system of systems " & _
                                                      "node in the supplied application archive " & _
                                                      "node. Cannot load data.", Nothing)
      Return errLog
    End If

    Dim sosPair As Pair(Of SystemOfSystems, Log) = sosNode.Deserialize(Of SystemOfSystems)("INPUT", errLog)
    If Not sosPair.First Is Nothing Then
      sosPair.First.ResolveAllReferences()
      sosPair.First.VerifyAllReferencesResolved(errLog)
    End If
    PrimarySOS = sosPair.First

    ' Assess if the SOS's input properties have changed and react accordingly
    If sosPair.Second.Count = 0 Then MarkSOSSerialized()

    ' Find the solver node - the solver is not required
    Dim solverNode As IInputArchiveNode = from.FirstChildOfType(GetType(SolverInterface), False)
    If solverNode Is Nothing Then
      ' Consider the solver to have been changed and set it to nothing
      Solver = Nothing
      Return errLog
    End If

    ' The solver is deserialized in the context of the SOS loaded just above. PrimarySOS must
    ' therefore be assigned before this call.
    Dim solverPair As Pair(Of SolverInterface, Log) = solverNode.Deserialize(Of SolverInterface)("INPUT", errLog, _primarySOS)
    If Not solverPair.First Is Nothing Then
      solverPair.First.ResolveAllReferences()
      solverPair.First.VerifyAllReferencesResolved(errLog)
    End If
    Solver = solverPair.First

    ' Assess if the solver's input properties have changed and react accordingly
    If solverPair.Second.Count = 0 Then MarkSolverSerialized()

    Return errLog

  End Function

#End Region

#Region " Protected Methods "

  ''' <summary>Get or set the primary system of systems.</summary>
  Protected Property PrimarySOS() As SystemOfSystems
    Get
      Return _primarySOS
    End Get
    Set(ByVal value As SystemOfSystems)
      ' The new value is compared by reference only. Assigning the same instance raises no
      ' ChangedSOS, while an equal but different instance does. No undo is recorded for this
      ' change.
      If value Is _primarySOS Then Return
      Dim oldValue As SystemOfSystems = _primarySOS
      _primarySOS = value
      RaiseEvent ChangedSOS(Me, New ModifiedValueEventArgs(Of SystemOfSystems)(oldValue, value))
    End Set
  End Property

  Protected Sub ResetLastSerializedSOS(ByVal toSOS As SystemOfSystems)
    ' Clone(True) keeps the identifiers, so the snapshot can be compared with Equals against the
    ' live SOS. toSOS must not be Nothing.
    _lastSerializedSOS = CType(toSOS.Clone(True), SystemOfSystems)
    _lastSerializedSOS.ResolveAllReferences()
    _lastSerializedSOS.ClearIDMaps()
  End Sub

  Protected Sub ResetLastSerializedSolver(ByVal toSolver As SolverInterface)
    If toSolver Is Nothing Then
      _lastSerializedSolver = Nothing
    Else
      ' A Nothing solver gives a Nothing snapshot. HasUnserializedSolverChanges then reports a
      ' change only if a solver is assigned later.
      _lastSerializedSolver = CType(CType(toSolver, Entity).Clone(True), SolverInterface)
      _lastSerializedSolver.ResolveAllReferences()
      _lastSerializedSolver.ClearIDMaps()
    End If
  End Sub

  ''' <summary>
  ''' Given a solver run info object, determine the result view manager to which is has been assigned.
  ''' </summary>
  ''' <param name="forSRI">The SRI for which the viewer is to be found.</param>
  ''' <returns>The viewer, if found, and null if the SRI is not assigned to a viewer.</returns>
  Protected Function FindResultViewManager(ByVal forSRI As SolverRunInfo) As ResultViewManager
    For Each view As ResultViewManager In myViewManagers
      If view.SolverRunInfos.Contains(forSRI) Then Return view
    Next
    Return Nothing
  End Function

#End Region

#Region " Private Methods "

#Region " Base Classes "

#Region " Event Handler "

#Region " Solver Run Info "
  Private Sub myRunInfos_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SolverRunInfo)) Handles myRunInfos.AddedItem
    ' Indicate that the solver run info has changed
    RaisePropertyChanged("SolverRunInfos")

    ' Check for a valid undo
    Dim undo As IUndoPack = CreateUndoableListInsert(myRunInfos, AddedRunInfoEvent, args, _
                       Me, String.Empty)

    ' If the undo exists, then raise the changed event
    If Not undo Is Nothing Then
      RaiseEvent AddedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, undo))
    End If
  End Sub

  Private Sub myRunInfos_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SolverRunInfo)) Handles myRunInfos.RemovedItem
    ' Indicate that the solver has changed
    RaisePropertyChanged("SolverRunInfos")

    ' Check for a valid undo
    Dim undo As IUndoPack = CreateCheckedUndoableListRemove(myRunInfos, RemovedRunInfoEvent, args, _
                                     Me, String.Empty)

    ' Raise the associated changed event
    If Not undo Is Nothing Then
      RaiseEvent RemovedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, undo))
    End If
  End Sub

  Private Sub me_RemovedRunInfo(ByVal sender As TMODriver, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles Me.RemovedRunInfo
    ' remove the solver run info form the solver
    If Not args.Item.Solver Is Nothing Then args.Item.Solver.RemoveCurrentData()
  End Sub

#End Region

#Region " Viewers "
  Private Sub myViewManagers_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ResultViewManager)) Handles myViewManagers.AddedItem
    ' Indicate that the solver run info has changed
    RaisePropertyChanged("ViewManagers")

    ' Check for a valid undo
    Dim undo As IUndoPack = CreateUndoableListInsert(myViewManagers, AddedResultViewerEvent, args, _
                       Me, String.Empty)

    ' If the undo exists, then raise the changed event
    If Not undo Is Nothing Then
      RaiseEvent AddedResultViewer(Me, New ModifiedListWithUndoEventArgs(Of ResultViewManager)(args, undo))
    End If
  End Sub

  Private Sub myViewManagers_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ResultViewManager)) Handles myViewManagers.RemovedItem
    ' Indicate that the solver has changed
    RaisePropertyChanged("ViewManagers")

    ' Check for a valid undo
    Dim undo As IUndoPack = CreateCheckedUndoableListRemove(myViewManagers, RemovedResultViewerEvent, args, _
                                     Me, String.Empty)

    ' Raise the associated changed event
    If Not undo Is Nothing Then
      RaiseEvent RemovedResultViewer(Me, New ModifiedListWithUndoEventArgs(Of ResultViewManager)(args, undo))
    End If
  End Sub
#End Region


#End Region

  ''' <summary>For saved output files, the response function groups were not promoted to be overall
  ''' fitnesses.  For backwards compatibility, this information was not available in the loaded 
  ''' solution configurations.  To promote them, it is necessary to use the older format and take 
  ''' all the responses found there and promote them.</summary>
  Private Sub PromoteResponseGroupAndOverallFitnesses(ByVal forSolver As SolverInterface)
    ' This visits every configuration of every iteration held by the solver, and each one is
    ' promoted independently.
    Dim overallIterDataSet As IterationDataSet = forSolver.AllData
    Dim groups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup) = _
      forSolver.ResponseFunctionGroups
    For Each itList As Common.Collections.List(Of IterationData) In overallIterDataSet.AllData
      For Each idta As IterationData In itList
        For Each cfg As SOSUpgradeConfiguration In idta.Configurations
          PromoteResponseGroupAndOverallFitnesses(cfg, groups)
        Next
      Next
    Next
  End Sub

  ''' <summary>For saved output files, the response function groups were not promoted to be overall
  ''' fitnesses.  For backwards compatibility, this information was not available in the loaded 
  ''' solution configurations.  To promote them, it is necessary to use the older format and take 
  ''' all the responses found there and promote them.</summary>
  Private Sub PromoteResponseGroupAndOverallFitnesses(ByVal forConfig As SOSUpgradeConfiguration, _
                                                      ByVal forGroups As IReadOnlyCollection(Of ResponseFunctionGroup))

    ' First--promote the old Overall Fitness - this was the only solver output key
    Dim foundOne As Boolean = False
    ' The first model configuration that holds "Overall Fitness" supplies the value, and the
    ' value is removed from that model. Any later copies stay on their models.
    For Each modelCfg As ModelUpgradeConfiguration In forConfig.ModelUpgradeConfigs.Values
      Dim fitness As Double = 0.0
      If modelCfg.TryGetTransformedResponse("Overall Fitness", fitness) Then
        ' We found the old Overall Fitness - use it as the real one
        forConfig("Overall Fitness") = fitness

        ' Remove the Overall Fitness from the model and stop checking for other Overall Fitness's
        modelCfg.RemoveTransformedResponse("Overall Fitness")
        foundOne = True
        Exit For
      End If
    Next
    ' Throw an exception if we don't find a value for the Overall Fitness in any configuration
    If Not foundOne Then _
      Throw New ApplicationError("Unable to find a fitness response for ""Overall Fitness"" in the loaded solution sets.")

    ' Finally, migrate all old responses to overall fitnesses

    ' for every group, find its value(s) in the configuration and promote it to overall fitness
    For Each grp In forGroups

      ' Get the key for the group
      Dim grpKey As String = grp.GetTypeAndIDString()

      ' If the value already exists, then forget about it
      Dim fitness As Double = 0.0
      ' A group value already at the configuration level is kept. The model copies are then left
      ' in place.
      If forConfig.TryGetTransformedResponse(grpKey, fitness) Then
        Continue For
      End If

      ' we didn't find it above, we will now assume that each constituents is present and promoable
      foundOne = False

      ' Look in each model upgrade configuration and try to locate the response
      For Each modelCfg As ModelUpgradeConfiguration In forConfig.ModelUpgradeConfigs.Values

        ' if we find the response, then promote it to --- response
        Dim resp As Double = 0.0
        ' As with the overall fitness, the first model holding the group's key supplies the
        ' value and loses it.
        If modelCfg.TryGetTransformedResponse(grpKey, resp) Then
          forConfig(grpKey) = resp

          ' Remove the response from the model and stop checking for others
          modelCfg.RemoveTransformedResponse(grpKey)
          foundOne = True
          Exit For
        End If
      Next

      ' Throw the exception if we didn't find the response
      If Not foundOne Then _
        Throw New ApplicationError(String.Concat("Unable to find a fitness response for ", grp.GetTypeAndIDString, " in the loaded solution sets."))
    Next

  End Sub


#End Region

#End Region

End Class
#Region " Serializers "

#Region " Binary "
Partial Public Class TMODriver
  Private Class BinaryDispatcher
    Inherits VersionDispatchSerializer
    Public Sub New(Optional ByVal fileName As String = "")
      MyBase.New(fileName)
    End Sub

    Public Sub New(ByVal strm As Stream, Optional ByVal fileName As String = "")
      MyBase.New(fileName)
      _stream = strm
    End Sub

    Private _stream As Stream = Nothing

    Protected Overrides Function CreateNativeRepresentation( _
      ByVal typeTag As Object, _
      ByVal ar As Archive, _
      Optional ByVal errLog As Log = Nothing _
    ) As Pair(Of Object, Log)
      ' Returns no native object, only a log, creating one if none was given.
      Return MakePair(Of Object, Log)(Nothing, ValidateLog(errLog))
    End Function

    Protected Overrides Function DetermineFileVersion( _
      ByVal typeTag As Object, _
      ByVal native As Object, _
      Optional ByVal errLog As Log = Nothing _
    ) As Version
      Dim archive As Archive
      archive = TryCast(native, Archive)
      If archive Is Nothing Then
        ' Only a native Archive carries its own version. Any other object falls back to the base
        ' class's version detection.
        Return MyBase.DetermineFileVersion(typeTag, native, errLog)
      Else
        Return archive.Version
      End If
    End Function


    Friend Class MyBinSer
      Inherits BinarySerializer
      ''' <summary>
      ''' Makes the protected base extraction callable from the dispatcher.
      ''' </summary>
      Public Function ExposeExtractNativeRepresentation( _
        ByVal typeTag As Object, _
        Optional ByVal errLog As Log = Nothing _
      ) As Pair(Of Object, Log)
        Return MyBase.ExtractNativeRepresentation(typeTag, errLog)
      End Function


      Public Sub New(ByVal strm As Stream, ByVal fName As String)
        MyBase.New(strm, 4000)
        Filename = fName
        SetMax(100, False)
      End Sub

      Public Sub New(ByVal fName As String)
        MyBase.New(fName)
        SetMax(100, False)
      End Sub
    End Class

    Protected Overrides Function ExtractNativeRepresentation( _
      ByVal typeTag As Object, _
      Optional ByVal errLog As Log = Nothing _
    ) As Pair(Of Object, Log)
      Dim serializer As MyBinSer
      ' A supplied stream takes precedence over the file name. The file name is still passed on
      ' for messages.
      If _stream Is Nothing Then
        serializer = New MyBinSer(Filename)
      Else
        serializer = New MyBinSer(_stream, Filename)
      End If
      ' The serializer's progress is reported through this dispatcher while it reads, and the
      ' binding is released afterwards.
      Dim binding As SubMonitorableBinder = BindSubMonitorable(serializer, 60, True)
      Dim result As Pair(Of Object, Log)
      Try
        result = serializer.ExposeExtractNativeRepresentation(typeTag, errLog)
      Finally
        binding.Detach()
      End Try
      Return result
    End Function

    Public Overrides Sub LoadAllSerializers()
      MyBase.LoadAllSerializers()
      ' These are the binary file versions this dispatcher registers, each paired with its
      ' serializer type.
      AddSerializer(New Version(1, 2, 1849, 0), GetType(BinarySerializer))
      AddSerializer(New Version(1, 2, 1850, 0), GetType(BinarySerializer1218500))

      ' If the version is higher than the current one, we can't help it, but we can provide
      ' feedback on how to fix the issue
      AllowVersionOverage = True
    End Sub

  End Class
End Class

#End Region

#Region " XML "
Partial Public Class TMODriver
  Private Class XMLDispatcher
    Inherits VersionDispatchSerializer
    Protected Overrides Function DetermineFileVersion( _
    ByVal typeTag As System.Object, ByVal native As System.Object, _
    Optional ByVal errLog As Common.Logging.Log = Nothing) As System.Version
      ' The native object must be an XmlDocument, or DirectCast throws.
      Dim doc As System.Xml.XmlDocument = DirectCast(native, System.Xml.XmlDocument)
      ' The version comes from the ApplicationVersion attribute of the TMOFile root element, for
      ' example "1.2.2168.0". Nothing is returned when the element, the attribute or a parseable
      ' value is missing.
      Dim root As System.Xml.XmlElement = doc("TMOFile")

      If root Is Nothing Then
        errLog.AddEntry(LogCategories.Error, "Unable to find a node named ""TMOFile"" in " & _
                        "the file " & Filename & ".", Nothing)
        Return Nothing
      End If

      Dim attr As System.Xml.XmlAttribute = root.Attributes("ApplicationVersion")
      If attr Is Nothing Then
        errLog.AddEntry(LogCategories.Error, "Unable to find an attribute named " & _
                        """ApplicationVersion"" in the ""TMOFile"" node of file " & _
                        Filename & ".", Nothing)
        Return Nothing
      End If

      ' System.Version throws on a malformed string. The exception is caught and logged here
      ' rather than passed to the caller.
      Try
        Return New System.Version(attr.Value)
      Catch excp As Exception
        errLog.AddEntry(LogCategories.Error, "An exception was caught while parsing the " & _
                        "string """ & attr.Value & " to a Version class object.  The exception type" & _
                        " is " & excp.GetType().Name & " and reads """ & _
                        ExtractFullMessage(excp, True, False) & """.", Nothing)
        Return Nothing
      End Try


    End Function

    Public Overrides Sub LoadAllSerializers()
      MyBase.LoadAllSerializers()
      AddSerializer(New Version(1, 2, 1849, 0), GetType(XMLSerializer))
      AddSerializer(New Version(1, 2, 1850, 0), GetType(XMLSerializer1218500))
      ' XML files have one more format than binary files, and each version is paired with its
      ' own serializer type.
      AddSerializer(New Version(1, 2, 2134, 0), GetType(XMLSerializer1221340))

      ' If the version is higher than the current one, we can't help it, but we can provide
      ' feedback on how to fix the issue
      AllowVersionOverage = True
    End Sub

    Protected Overrides Function CreateNativeRepresentation(ByVal typeTag As Object, _
      ByVal ar As Archive, Optional ByVal errLog As Log = Nothing _
    ) As Pair(Of Object, Log)
      Return MakePair(Of Object, Log)(Nothing, ValidateLog(errLog))
    End Function

    Protected Overrides Function ExtractNativeRepresentation(ByVal typeTag As Object, _
      Optional ByVal errLog As Log = Nothing) As Pair(Of Object, Log)

      ' XML is always read from the file name. This dispatcher does not accept a stream.
      Dim serializer As New MyXMLSer(Filename)
      Dim binding As SubMonitorableBinder = BindSubMonitorable(serializer, 60, True)
      Dim result As Pair(Of Object, Log)
      Try
        result = serializer.ExposeExtractNativeRepresentation(typeTag, errLog)
      Finally
        binding.Detach()
      End Try
      Return result
    End Function

    Friend Class MyXMLSer
      Inherits XMLSerializer
      ''' <summary>
      ''' Makes the protected base extraction callable from the dispatcher.
      ''' </summary>
      Public Function ExposeExtractNativeRepresentation( _
        ByVal typeTag As Object, _
        Optional ByVal errLog As Log = Nothing _
      ) As Pair(Of Object, Log)
        Return MyBase.ExtractNativeRepresentation(typeTag, errLog)
      End Function

      Public Sub New(ByVal fName As String)
        MyBase.New(fName)
      End Sub
    End Class

    Public Sub New(Optional ByVal fileName As String = "")
      MyBase.New(fileName)
    End Sub

  End Class
End Class
#End Region

#End Region
