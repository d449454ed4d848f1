Imports Common.Events
Imports Common.Events.UtilFuncs

''' <summary>
''' A mutable list whose items can also be replaced in place through the indexer; a replacement
''' raises the Changing/AfterChanging/Changed/ChangeCanceled events in the same order as an add.
''' </summary>
Public Interface IModifiableList(Of T)
    Inherits IMutableList(Of T)

    Event ChangingItem As EventHandler(Of Object, ModifyingListValueEventArgs(Of T))
    Event AfterChangingItem As EventHandler(Of Object, ModifyingListValueEventArgs(Of T))
    Event ChangedItem As EventHandler(Of Object, ModifiedListValueEventArgs(Of T))
    Event ChangeItemCanceled As EventHandler(Of Object, ModifyListValueCanceledEventArgs(Of T))

    Property Capacity As Integer

End Interface
