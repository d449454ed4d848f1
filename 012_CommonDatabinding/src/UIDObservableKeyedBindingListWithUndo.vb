Imports Common.Collections
Imports Common.Identified

''' <summary>
''' Undo-tracking keyed list whose key for each item is its GUID. Like the list without undo, it has
''' no parameterless constructor and no constructor that takes only items.
''' </summary>
<Serializable()>
Public Class UIDObservableKeyedBindingListWithUndo(Of T As IUniquelyIdentified)
    Inherits ObservableKeyedBindingListWithUndo(Of Guid, T)

    ''' <summary>
    ''' The key is read from GUID on every call and is not stored here. If item is Nothing, reading
    ''' GUID throws.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As T) As Guid
        Return item.GUID
    End Function

    ''' <summary>
    ''' threshold defaults to 0 and sortType to Quicksort. Both pass to the base unchanged, as in
    ''' every constructor here.
    ''' </summary>
    Public Sub New(keyCompare As IEqualityComparer(Of Guid), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(keyCompare, threshold, sortType)
    End Sub

    Public Sub New(itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(itemCompare, threshold, sortType)
    End Sub

    Public Sub New(keyCompare As IEqualityComparer(Of Guid), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(keyCompare, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), keyCompare As IEqualityComparer(Of Guid), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, keyCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), keyCompare As IEqualityComparer(Of Guid), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, keyCompare, itemCompare, threshold, sortType)
    End Sub

    ''' <summary>
    ''' The source only has to be a plain ObservableKeyedBindingList with Guid keys, so a list
    ''' without undo can seed one with undo.
    ''' </summary>
    Public Sub New(copy As ObservableKeyedBindingList(Of Guid, T), keyCompare As IEqualityComparer(Of Guid), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, keyCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As ObservableKeyedBindingList(Of Guid, T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As ObservableKeyedBindingList(Of Guid, T), keyCompare As IEqualityComparer(Of Guid), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Quicksort)
        MyBase.New(copy, keyCompare, itemCompare, threshold, sortType)
    End Sub
End Class
