' Builds a keyed, observable binding list in which every item serves as its own key. The only
' override returns the item as its key, and each constructor forwards to the base class. Overloads
' that take a single comparer pass it as both the key comparer and the item comparer.
Imports Common.Collections

<Serializable>
Public Class KeyIsValueObservableKeyedBindingList(Of T) : Inherits ObservableKeyedBindingList(Of T, T)
    ''' <summary>
    ''' The key is the item itself, so a key lookup and an item match rely on the same values. Only
    ''' the comparers can make them differ.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As T) As T
        Return item
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The one comparer is passed twice. Key equality and item equality therefore stay consistent,
    ''' which fits because key and item are identical here.
    ''' </summary>
    Public Sub New(itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(itemCompare, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(keyCompare As IEqualityComparer(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(keyCompare, itemCompare, threshold, sortType)
    End Sub

    ''' <summary>
    ''' Threshold and sort type are forwarded unchanged.
    ''' </summary>
    Public Sub New(copy As IEnumerable(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, threshold, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, itemCompare, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), keyCompare As IEqualityComparer(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, keyCompare, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As ObservableKeyedBindingList(Of T, T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, threshold, sortType)
    End Sub

    ''' <summary>
    ''' Accepts another list that has T as both its key and its item type. The given comparer fills
    ''' both comparer slots.
    ''' </summary>
    Public Sub New(copy As ObservableKeyedBindingList(Of T, T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, itemCompare, itemCompare, threshold, sortType)
    End Sub

    Public Sub New(copy As ObservableKeyedBindingList(Of T, T), keyCompare As IEqualityComparer(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.Stable)
        MyBase.New(copy, keyCompare, itemCompare, threshold, sortType)
    End Sub
End Class
