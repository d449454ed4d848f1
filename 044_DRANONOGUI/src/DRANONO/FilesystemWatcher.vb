Imports System.IO

Namespace Global.DRANONO

''' <summary>
''' A <see cref="FileSystemWatcher"/> that tracks whether one file or directory exists: it raises
''' <see cref="ExistenceChanged"/> when that item is created, deleted or renamed to or from its
''' name.
''' </summary>
Public Class FilesystemWatcher
  Inherits System.IO.FileSystemWatcher

  ''' <summary>
  ''' Raised when the watched item appears or disappears.
  ''' </summary>
  Public Event ExistenceChanged As FileSystemEventHandler

  Private _existPath As String = String.Empty

  ''' <summary>
  ''' Gets or sets the full path of the file or directory whose existence is tracked. Setting it
  ''' watches the item's directory for that name when the directory exists; otherwise
  ''' <see cref="FileSystemWatcher.Path"/> stays empty.
  ''' </summary>
  Public Property ExistenceWatchPath As String
    Get
      Return _existPath
    End Get
    Set(value As String)
      _existPath = System.IO.Path.GetFullPath(value)
      Dim dir As String = System.IO.Path.GetDirectoryName(_existPath)
      If Not String.IsNullOrEmpty(dir) AndAlso Directory.Exists(dir) Then Me.Path = dir
      Me.Filter = System.IO.Path.GetFileName(_existPath)
      Me.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName
    End Set
  End Property

  Private Sub me_ExistenceEvent(sender As Object, e As FileSystemEventArgs) Handles Me.Created, Me.Deleted, Me.Renamed
    RaiseEvent ExistenceChanged(Me, e)
  End Sub

End Class

End Namespace
