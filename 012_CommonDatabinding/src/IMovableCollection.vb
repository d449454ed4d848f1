Imports Common.Events.UtilFuncs

''' <summary>
''' A collection whose items can be moved to another index; a move raises MovingItem,
''' AfterMovingItem (same args, whose Cancel decides), then MovedItem or MoveItemCanceled.
''' </summary>
Public Interface IMovableCollection(Of T)

    Event MovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T))
    Event AfterMovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T))
    Event MovedItem As EventHandler(Of Object, MovedListItemEventArgs(Of T))
    Event MoveItemCanceled As EventHandler(Of Object, MoveListItemCanceledEventArgs(Of T))

    ''' <summary>newIndex counts positions in the list after the item was taken out.</summary>
    Sub Move(currIndex As Integer, newIndex As Integer)

End Interface
