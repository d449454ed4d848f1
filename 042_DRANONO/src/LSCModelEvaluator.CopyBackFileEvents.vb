' Declares the events LSCModelEvaluator exposes for edits to its copy-file and copy-back-file
' lists and to its LSC connection string. Each event takes the evaluator as sender and a
' string-typed args class. Option Strict Off allows late binding and implicit narrowing
' conversions across the class.
Option Strict Off
Option Explicit On

Partial Public Class LSCModelEvaluator
Inherits BasicModelEvaluator
    ''' <summary>
    ''' For the copy-file list, only the Removed and RemoveCanceled events are declared.
    ''' </summary>
    Public Event RemovedCopyFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Public Event RemoveCopyFileCanceled As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyListCanceledEventArgs(Of String))
    ''' <summary>
    ''' Adding and AfterAdding share ModifyingListEventArgs, while Added uses the WithUndo args type
    ''' and the Canceled event uses ModifyListCanceledEventArgs.
    ''' </summary>
    Public Event AddingCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AfterAddingCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AddedCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Public Event AddCopyBackFileCanceled As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyListCanceledEventArgs(Of String))
    Public Event RemovingCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AfterRemovingCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event RemovedCopyBackFile As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Public Event RemoveCopyBackFileCanceled As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyListCanceledEventArgs(Of String))

    ''' <summary>
    ''' Changing and AfterChanging share ModifyingValueEventArgs; only Changed carries WithUndo
    ''' args, and no cancel event exists for the connection string.
    ''' </summary>
    Public Event ChangingLSCConnectionString As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingValueEventArgs(Of String))
    Public Event AfterChangingLSCConnectionString As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifyingValueEventArgs(Of String))
    Public Event ChangedLSCConnectionString As Common.Events.UtilFuncs.EventHandler(Of LSCModelEvaluator, Common.Events.ModifiedValueWithUndoEventArgs(Of String))

End Class
