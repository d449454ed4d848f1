Imports System.ComponentModel
Imports Common.Exceptions

' The members of ObservableBindingList that ObservableBindingList.vb uses and does not hold:
' the flag set, the CreateNewItem delegate and, taken over from the other version of the class
' (ObservableBindingList.OtherVersionCopy.vb), the item PropertyChanged handler.
Partial Public Class ObservableBindingList(Of T)

    ''' <summary>
    ''' The flags kept in _bools. The default 31 sets every allowance; EVENTS_SUSPENDED is not in
    ''' it, so a new list raises its events.
    ''' </summary>
    <Flags>
    Private Enum Bools As Byte
        ALLOW_REMOVE = 1
        ALLOW_EDIT = 2
        ALLOW_NEW = 4
        ALLOW_SEARCH = 8
        ALLOW_SORT = 16
        EVENTS_SUSPENDED = 128
    End Enum

    ''' <summary>
    ''' Asks a listener for the new item that AddNew adds; leaving item Nothing adds Nothing.
    ''' </summary>
    Public Delegate Sub CreateNewItemDelegate(sender As ObservableBindingList(Of T), ByRef item As T)

    ''' <summary>
    ''' This is wired to every item's PropertyChanged while the item is in the list.
    ''' </summary>
    Protected Sub OnItemPropertyChanged(item As Object, e As PropertyChangedEventArgs)
        If Not TypeOf item Is T Then
            Throw New ApplicationError("Received an item property changed notification for an item of type """ & item.GetType().Name & """ in an observable list holding items of type """ & GetType(T).Name & """")
        End If

        Dim changedItem As T = DirectCast(item, T)
        ' The second argument makes the name lookup ignore case.
        Dim prop As PropertyDescriptor = T_PROPS.Find(e.PropertyName, True)

        ' The index comes from IndexOf with the item comparer, so it is the first item equal
        ' to the sender, not necessarily the sender itself.
        If prop IsNot Nothing Then OnListChanged(ListChangedType.ItemChanged, IndexOf(changedItem), prop)
    End Sub

End Class
