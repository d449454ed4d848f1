' Declares the contract for objects that hold a keyed collection of failure modes and raise an
' event group for each add, remove and move. Each event passes the IUnreliable owner as sender.
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Databinding
Imports Common.Identified

Public Interface IUnreliable
    Inherits IStringAndUniquelyIdentified

#Region "FailureModeTypes"
    'Correct: adding and removing failure modes should be undoable/redoable => with undo
    Event AddingFailureMode As EventHandler(Of IUnreliable, ModifyingListEventArgs(Of FailureMode))
    Event AfterAddingFailureMode As EventHandler(Of IUnreliable, ModifyingListEventArgs(Of FailureMode))
    ''' <summary>
    ''' Unlike the Adding and AfterAdding events, this one carries undo-aware arguments.
    ''' </summary>
    Event AddedFailureMode As EventHandler(Of IUnreliable, ModifiedListWithUndoEventArgs(Of FailureMode))
    Event AddFailureModeCanceled As EventHandler(Of IUnreliable, ModifyListCanceledEventArgs(Of FailureMode))
    Event RemovingFailureMode As EventHandler(Of IUnreliable, ModifyingListEventArgs(Of FailureMode))
    Event AfterRemovingFailureMode As EventHandler(Of IUnreliable, ModifyingListEventArgs(Of FailureMode))
    Event RemovedFailureMode As EventHandler(Of IUnreliable, ModifiedListWithUndoEventArgs(Of FailureMode))
    Event RemoveFailureModeCanceled As EventHandler(Of IUnreliable, ModifyListCanceledEventArgs(Of FailureMode))

    ''' <summary>
    ''' Moves reorder an existing item, so they use list-item arguments rather than the modify-list
    ''' ones.
    ''' </summary>
    Event MovingFailureMode As EventHandler(Of IUnreliable, MovingListItemEventArgs(Of FailureMode))
    Event AfterMovingFailureMode As EventHandler(Of IUnreliable, MovingListItemEventArgs(Of FailureMode))
    Event MovedFailureMode As EventHandler(Of IUnreliable, MovedListItemWithUndoEventArgs(Of FailureMode))
    Event MoveFailureModeCanceled As EventHandler(Of IUnreliable, MoveListItemCanceledEventArgs(Of FailureMode))
    ''' <summary>
    ''' Failure modes are keyed by Guid, and the collection type is undo-aware.
    ''' </summary>
    ReadOnly Property FailureModes As IKeyedCollectionWithUndo(Of Guid, FailureMode)

#End Region

End Interface
