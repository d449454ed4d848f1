Imports DRANONO.GUI
Imports System.IO
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Filesystem
Imports Common.Util.UtilFuncs

Namespace Global.DRANONO

''' <summary>
''' Contains instances of <see cref="FilesystemWatcher" /> that track the existence files in <see cref="Evaluator" />
''' </summary>
Public Class EvaluatorFileWatcher
  Implements IDisposable

  ''' <summary>
  ''' Represents a collection of <see cref="FilesystemWatcher" /> that are keyed by <see cref="FilesystemWatcher.ExistenceWatchPath" />.
  ''' </summary>
  Private Class WatcherKeyedCollection
    Inherits KeyedCollection(Of String, FilesystemWatcher)

    ''' <summary>
    ''' Overrides <see cref="KeyedCollection(Of String, FilesystemWatcher).GetKeyForItem"/> to return the 
    ''' <see cref="FilesystemWatcher.ExistenceWatchPath" /> of <paramref name="item" />.
    ''' </summary>
    ''' <param name="item">The <see cref="FilesystemWatcher" /> to get the key for.</param>
    ''' <returns>The <see cref="FilesystemWatcher.ExistenceWatchPath" /> of <paramref name="item" />.</returns>
    Protected Overrides Function GetKeyForItem(item As FilesystemWatcher) As String
      ' Keyed by the watched path, so the collection holds at most one watcher per path.
      Return item.ExistenceWatchPath
    End Function
  End Class

  ''' <summary>
  ''' Handles the event that the existence of a file tracked by <me /> has changed.
  ''' </summary>
  ''' <param name="who">The file watcher tracking the file that has changed.</param>
  ''' <param name="args">The type and path of the change.</param>
  Public Event ExistenceChanged(ByVal who As EvaluatorFileWatcher, ByVal args As FileSystemEventArgs)

  ''' <summary>
  ''' Gets or sets the evaluator whose properties are being tracked by this instance of <see cref="EvaluatorFileWatcher"/>.
  ''' </summary>
  Protected WithEvents myEvaluator As Evaluator


  ''' <summary>
  ''' Gets or sets the set of <see cref="FilesystemWatcher" /> objects being used to track the evaluator's files.
  ''' </summary>
  Private ReadOnly _fsWatchers As New WatcherKeyedCollection

  ''' <summary>
  ''' Gets or sets the evaluator being tracked.
  ''' </summary>
  Public Property Evaluator As Evaluator
    Get
      Return myEvaluator
    End Get
    Set(value As Evaluator)
      ' Reassigning the same evaluator keeps its watchers instead of tearing them down and
      ' rebuilding them.
      If myEvaluator Is value Then Exit Property

      ' Watchers must be removed while myEvaluator still refers to the old evaluator, since its
      ' paths are read from it.
      RemoveEvaluatorHandlers()
      myEvaluator = value
      AddEvaluatorHandlers()
    End Set
  End Property

  Private _disposedValue As Boolean = False        ' To detect redundant calls

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean).
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Protected Overridable Sub AddEvaluatorHandlers()
    ' Nothing as the evaluator means no watchers.
    If myEvaluator Is Nothing Then Exit Sub

    For Each fileName In myEvaluator.DirectAssemblies
      AddWatcher(fileName)
    Next

    Dim indEvalDriver = myEvaluator.IndirectEvaluationDriver
    ' Empty driver and directory paths are skipped, because AddWatcher has no such check.
    If Not String.IsNullOrEmpty(indEvalDriver) Then AddWatcher(indEvalDriver)

    Dim indFileDir = myEvaluator.IndirectFileDirectory
    If Not String.IsNullOrEmpty(indFileDir) Then AddWatcher(indFileDir)

  End Sub

  Protected Overridable Sub RemoveEvaluatorHandlers()
    If myEvaluator Is Nothing Then Exit Sub

    For Each fileName In myEvaluator.DirectAssemblies
      RemoveWatcher(fileName)
    Next

    ' RemoveWatcher skips empty paths itself, so no check is needed here.
    RemoveWatcher(myEvaluator.IndirectEvaluationDriver)
    RemoveWatcher(myEvaluator.IndirectFileDirectory)
  End Sub

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me._disposedValue Then
      If disposing Then
        For Each w In _fsWatchers
          w.EnableRaisingEvents = False
          RemoveHandler w.ExistenceChanged, AddressOf watcher_ExistenceChanged
          w.Dispose()
        Next
        ' Setting the WithEvents field to Nothing detaches the Handles-clause handlers of the
        ' evaluator.
        Me.myEvaluator = Nothing
      End If
    End If
    ' Set on every call, so later calls do nothing.
    Me._disposedValue = True
  End Sub

  ''' <summary>
  ''' Resets the watchers that track the indirect evaluation file paths.
  ''' </summary>
  ''' <param name="oldFSItem">The old value tracked by the existence watchers.</param>
  ''' <param name="newFSItem">The new value that is tracked by the existence watchers.</param>
  Private Sub ResetWatcher(ByVal oldFSItem As String, ByVal newFSItem As String)
    ' The old path is removed first. A new empty path leaves no watcher.
    RemoveWatcher(oldFSItem)
    If Not String.IsNullOrEmpty(newFSItem) Then AddWatcher(newFSItem)
  End Sub

  ''' <summary>
  ''' Adds <paramref name="forFSItem" /> as the path tracked by a <see cref="FilesystemWatcher" /> to wait
  ''' for changes and adds it to the internal list of watchers.
  ''' </summary>
  ''' <param name="forFSItem">The full path to a file or directory to track existence changes to.</param>
  Private Sub AddWatcher(ByVal forFSItem As String)
    Dim newWatcher As New FilesystemWatcher()
    newWatcher.ExistenceWatchPath = forFSItem

    ' A path already watched keeps its existing watcher, and the new one is discarded unused.
    If _fsWatchers.ContainsKey(newWatcher.ExistenceWatchPath) Then Exit Sub

    Try
      ' Events are enabled only when the watcher's directory exists. Any failure is ignored, and
      ' the watcher is still stored without raising events.
      If Directory.Exists(newWatcher.Path) Then newWatcher.EnableRaisingEvents = True
    Catch ex As Exception
      'swallow any exceptions associated with this
    End Try

    _fsWatchers.Add(newWatcher)
    AddHandler newWatcher.ExistenceChanged, AddressOf watcher_ExistenceChanged
  End Sub

  ''' <summary>
  ''' Removes the watcher tracking <paramref name="forFSItem" /> from the collection of watchers.
  ''' </summary>
  ''' <param name="forFSItem">The full path to a file or directory to stop tracking.</param>
  Private Sub RemoveWatcher(ByVal forFSItem As String)
    If String.IsNullOrEmpty(forFSItem) Then Exit Sub

    Dim w As FilesystemWatcher = Nothing
    ' The collection is searched by full path, so a relative path is resolved before the lookup.
    Dim fullPath = Path.GetFullPath(forFSItem)
    If _fsWatchers.TryGetItem(fullPath, w) Then
      _fsWatchers.Remove(fullPath)
      ' Events are turned off before the handler is detached.
      w.EnableRaisingEvents = False
      RemoveHandler w.ExistenceChanged, AddressOf watcher_ExistenceChanged
    End If
  End Sub

  ''' <summary>
  ''' Handles the event that an existence change was experienced in one of the watchers. Invokes <see cref="ExistenceChanged" />.
  ''' </summary>
  ''' <param name="who">The watcher that experienced the event.</param>
  ''' <param name="args">The args that describe the event to end users of <see cref="EvaluatorFileWatcher" />.</param>
  Private Sub watcher_ExistenceChanged(who As Object, args As FileSystemEventArgs)
    ' Re-raised with Me as the sender, so subscribers see this watcher set, not the inner watcher.
    RaiseEvent ExistenceChanged(Me, args)
  End Sub

  Private Sub myEvaluator_AddedDirectAssembly(sender As Evaluator, args As ModifiedListWithUndoEventArgs(Of String)) Handles myEvaluator.AddedDirectAssembly
    ' AddWatcher skips an assembly path that is already watched.
    AddWatcher(args.Item)
  End Sub

  Private Sub myEvaluator_ChangedIndirectEvaluationDriver(sender As Evaluator, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myEvaluator.ChangedIndirectEvaluationDriver
    ResetWatcher(args.OldValue, args.NewValue)
  End Sub

  Public Sub New(Optional ByVal evaler As Evaluator = Nothing)
    ' The field is assigned directly because there are no old watchers to remove.
    myEvaluator = evaler
    AddEvaluatorHandlers()
  End Sub

End Class

End Namespace
