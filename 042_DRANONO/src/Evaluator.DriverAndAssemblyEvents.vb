' Declares the events through which the evaluator reports changes to three things: a string-valued
' indirect evaluation driver, a Boolean purge-indirect-files setting, and a list of direct
' assembly strings that entries are added to or removed from. Every handler receives the Evaluator
' as sender, plus arguments typed to the changed value, so subscribers need no casts.
Partial Public MustInherit Class Evaluator
    Inherits Common.Entities.Entity

#Region "Direct Assembly Events"

    ''' <summary>
    ''' The two in-progress stages share ModifyingValueEventArgs, while the completed stage carries
    ''' undo-capable arguments and the canceled stage its own type, letting handlers tell a finished
    ''' change from an abandoned one.
    ''' </summary>
    Public Event ChangingIndirectEvaluationDriver As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of String))
    Public Event AfterChangingIndirectEvaluationDriver As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of String))
    Public Event ChangedIndirectEvaluationDriver As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifiedValueWithUndoEventArgs(Of String))
    Public Event ChangeIndirectEvaluationDriverCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' This follows the same four-stage shape as the driver events, typed to Boolean.
    ''' </summary>
    Public Event ChangingPurgeIndirectFiles As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingPurgeIndirectFiles As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedPurgeIndirectFiles As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangePurgeIndirectFilesCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' The list events use list argument types of String; adding spans four stages, and removing
    ''' uses the two in-progress stages below.
    ''' </summary>
    Public Event AddingDirectAssembly As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AfterAddingDirectAssembly As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AddedDirectAssembly As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Public Event AddDirectAssemblyCanceled As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyListCanceledEventArgs(Of String))
    Public Event RemovingDirectAssembly As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingListEventArgs(Of String))
    Public Event AfterRemovingDirectAssembly As Common.Events.UtilFuncs.EventHandler(Of Evaluator, Common.Events.ModifyingListEventArgs(Of String))

#End Region

End Class
