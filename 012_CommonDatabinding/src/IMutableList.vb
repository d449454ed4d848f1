Imports Common.Collections
Imports Common.Events
Imports Common.Events.UtilFuncs

''' <summary>
''' A list whose additions and removals can be vetoed by listeners. Each change raises, in order,
''' the "-ing" event, the "After..." event (both with the same args, whose Cancel decides), then
''' either the "-ed" or the "...Canceled" event.
''' </summary>
Public Interface IMutableList(Of T)
    Inherits IList(Of T)

    Event AddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T))
    Event AfterAddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T))
    Event AddedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T))
    Event AddItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T))

    Event RemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T))
    Event AfterRemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T))
    Event RemovedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T))
    Event RemoveItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T))

    ''' <summary>Returns the index the item went to, or -1 when a listener canceled the add.</summary>
    Overloads Function Add(item As T) As Integer

    ''' <summary>Returns False when the item was not found or a listener canceled the removal.</summary>
    Overloads Function Remove(item As T) As Boolean

    ''' <summary>Returns False when a listener canceled the removal.</summary>
    Overloads Function RemoveAt(index As Integer) As Boolean

    ''' <summary>Returns False when a listener canceled the insertion.</summary>
    Overloads Function Insert(index As Integer, item As T) As Boolean

    ''' <summary>The equality used by Contains, IndexOf and Remove.</summary>
    ReadOnly Property ItemComparer As IEqualityComparer(Of T)

End Interface
