Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified

''' <summary>
''' The interface for defining Failure Modes for an MDT_AC simulated component
''' </summary>
''' <typeparam name="FMT">Must inherit FailureMode</typeparam>
''' <remarks>An Enum must be defined that contains the possible Failure Modes for an MDT_AC Simulated Component</remarks>
Public Interface IUnreliable(Of FMT As FailureMode)
    Inherits IStringAndUniquelyIdentified

#Region " Failure Modes "

    ''' <summary>
    ''' FailureModes changes raise four events each for add, remove and move: before,
    ''' after-changing, completed with undo data, and canceled.
    ''' </summary>
    Event AddingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT))
    Event AfterAddingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT))
    Event AddedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifiedListWithUndoEventArgs(Of FMT))
    Event AddFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyListCanceledEventArgs(Of FMT))

    Event RemovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT))
    Event AfterRemovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyingListEventArgs(Of FMT))
    Event RemovedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifiedListWithUndoEventArgs(Of FMT))
    Event RemoveFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), ModifyListCanceledEventArgs(Of FMT))

    Event MovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovingListItemEventArgs(Of FMT))
    Event AfterMovingFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovingListItemEventArgs(Of FMT))
    Event MovedFailureMode As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MovedListItemWithUndoEventArgs(Of FMT))
    Event MoveFailureModeCanceled As Common.Events.UtilFuncs.EventHandler(Of IUnreliable(Of FMT), MoveListItemCanceledEventArgs(Of FMT))

#End Region


    '''<summary>
    ''' The various FailureModes for a Named Site Component
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property FailureModes As IKeyedCollectionWithUndo(Of Guid, FMT)

    ''' <summary>
    ''' Adds this component's failure mode entries to pe.
    ''' </summary>
    Sub LoadUnreliablePropertyEntries(pe As PropertyEntry)

End Interface
