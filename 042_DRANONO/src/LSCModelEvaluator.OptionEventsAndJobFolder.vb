' Declares the change events of LSCModelEvaluator for the alternate file name and the
' auto-detect-dependencies option, plus a server-connection event, and exposes the job folder with
' undo support. Each option gets four events: before the change, after it, a final notice carrying
' undo data, and a cancel notice. The getter reads the backing field, and plain assignment goes
' through the undoable overload.
Imports Common.Databinding
Imports Common.Events

Partial Public Class LSCModelEvaluator
  Inherits BasicModelEvaluator

#Region "Events"

  ''' <summary>
  ''' The Changing and AfterChanging events share ModifyingValueEventArgs, while Changed carries
  ''' undo data.
  ''' </summary>
  Public Event ChangingAlternateFileName As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))
  Public Event AfterChangingAlternateFileName As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of String))
  Public Event ChangedAlternateFileName As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifiedValueWithUndoEventArgs(Of String))
  Public Event ChangeAlternateFileNameCanceled As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of String))

  Public Event ChangingAutoDetectDependencies As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of Boolean))
  Public Event AfterChangingAutoDetectDependencies As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyingValueEventArgs(Of Boolean))
  Public Event ChangedAutoDetectDependencies As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifiedValueWithUndoEventArgs(Of Boolean))
  Public Event ChangeAutoDetectDependenciesCanceled As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifyValueCanceledEventArgs(Of Boolean))

  ''' <summary>
  ''' This event carries no undo data and has no changing or cancel counterparts.
  ''' </summary>
  Public Event ChangedServerConnection As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, ModifiedValueEventArgs(Of Boolean))

#End Region

#Region "Fields"

#End Region

#Region "Properties"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  Public Property JobFolder As String
    Get
      Return _jobFolder
    End Get
    Set(value As String)
      ' The pack captures the current field value beside the new one, so it must be built before
      ' the write.
      Dim undoPack = Common.Entities.UtilFuncs.BuildChangeUndoPack("job folder", Me, _jobFolder, value)
      ' The value is handed to the undoable JobFolder overload with the undo pack rather than written to
      ' _jobFolder; a direct assignment would skip the pack.
      JobFolder(undoPack) = value
    End Set
  End Property

#End Region

End Class
