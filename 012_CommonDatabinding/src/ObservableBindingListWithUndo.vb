' Adds undo recording to the observable binding list. Each undo-aware mutator stores the caller's
' IUndoPack in _lastUndos, runs the base list's plain operation, then resets the field to Nothing.
' The pack is therefore exposed through LastUndoPack only while the base call runs. The plain Item
' setter routes through the undo-aware setter with a fresh pack. Clear removes items one by one
' through RemoveAt and can group those removals under one child pack.
Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' Provides an <see cref="ObservableBindingList(Of T)"/> that directly implements the <see cref="IListWithUndo(Of T)"/> interface by adding undo capabilities to the basic list functions. Overloads of the mutator methods specific to undo handling
''' and storage of changes in <see cref="IUndoPack"/> instances are defined for implementing the <see cref="IListWithUndo(Of T)"/> interface and for direct use by internal client code.
''' </summary>
<Serializable>
Public Class ObservableBindingListWithUndo(Of T)
    Inherits ObservableBindingList(Of T)
    Implements IListWithUndo(Of T)

    ''' <summary>
    ''' Holds the pack of the mutator call in progress and is Nothing between calls.
    ''' </summary>
    Private _lastUndos As IUndoPack = Nothing

    Public Overloads Function Remove(item As T, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).Remove
        _lastUndos = undos
        ' With a single argument this resolves to the base overload, not back to this method, so
        ' the call does not recurse.
        Remove = Remove(item)
        _lastUndos = Nothing

    End Function

    Public Overloads Function RemoveAt(index As Integer, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).RemoveAt
        _lastUndos = undos
        RemoveAt = RemoveAt(index)
        _lastUndos = Nothing
    End Function

    Public Overloads Sub Move(fromIndex As Integer, toIndex As Integer, undos As IUndoPack) Implements IListWithUndo(Of T).Move
        _lastUndos = undos
        Move(fromIndex, toIndex)
        _lastUndos = Nothing
    End Sub

    Public Overloads Function Add(item As T, undos As IUndoPack) As Integer Implements IListWithUndo(Of T).Add
        _lastUndos = undos
        Add = Add(item)
        _lastUndos = Nothing
    End Function

    Public Overloads Function Insert(index As Integer, item As T, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).Insert
        _lastUndos = undos
        Insert = Insert(index, item)
        _lastUndos = Nothing
    End Function

    Public Overrides Property Item(index As Integer) As T Implements IListWithUndo(Of T).ReadOnlyItem
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As T)
            ' Ordinary indexer writes still get recorded, into a new unnamed UndoPack that this
            ' code does not keep.
            Me.Item(index, New UndoPack("")) = value
        End Set
    End Property

    Public Overridable Overloads Property Item(index As Integer, undos As IUndoPack) As T Implements IUndoableList(Of T).Item
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As T)
            _lastUndos = undos
            ' This must call MyBase. Assigning through Me.Item(index) would reach the plain setter
            ' above, which calls this setter again without end.
            MyBase.Item(index) = value
            _lastUndos = Nothing
        End Set
    End Property

    Public Overloads Sub Clear(undos As IUndoPack) Implements IUndoableList(Of T).Clear
        Dim isCompound As Boolean = False
        ' A child pack is made only when more than one item will be removed and the outer pack is
        ' not already SaveOnly. With Count = 3 and a normal pack, a SaveOnly "Clear all items"
        ' pack is added to undos and pushed as the load pack before the three removals. With Count
        ' of 0 or 1, the removals go straight into undos.
        If Count > 1 AndAlso undos.Behavior <> ICompoundUndoable.BehaviorType.SaveOnly Then
            Dim cp As New UndoPack("Clear all items from the list.", ICompoundUndoable.BehaviorType.SaveOnly)
            undos.Add(cp)
            undos.PushLoadPack(cp)
            isCompound = True
        End If
        ' Removing from the end keeps the lower indices valid; with Count = 3 this removes indices
        ' 2, 1, 0.
        For i As Integer = Count - 1 To 0 Step -1
            Me.RemoveAt(i, undos)
        Next
        ' Pops only when a pack was pushed above, so PushLoadPack and PopLoadPack stay paired.
        If isCompound Then undos.PopLoadPack()
    End Sub

    Public Overridable Overloads Sub ApplySort(prop As ComponentModel.PropertyDescriptor, direction As ComponentModel.ListSortDirection, undos As IUndoPack) Implements ISortableList.ApplySort
        _lastUndos = undos
        ' Sorting by a property descriptor goes through the base ApplySort while the pack is
        ' exposed.
        MyBase.ApplySort(prop, direction)
        _lastUndos = Nothing
    End Sub

    Public Overridable Overloads Sub ApplySort(comparer As IComparer(Of T), undos As IUndoPack) Implements ISortableList(Of T).ApplySort
        ' Uses SortType.Insertion when no sort type is given.
        ApplySort(comparer, SortType.Insertion, undos)
    End Sub

    Public Overridable Overloads Sub ApplySort(comparer As IComparer(Of T), type As SortType, undos As IUndoPack) Implements ISortableList(Of T).ApplySort
        _lastUndos = undos
        ' The comparer overloads sort through the base Sort rather than ApplySort.
        MyBase.Sort(comparer, type)
        _lastUndos = Nothing
    End Sub

    ''' <summary>
    ''' Derived classes can set this through the protected setter.
    ''' </summary>
    Public Property LastUndoPack As IUndoPack
        Get
            Return _lastUndos
        End Get
        Protected Set
            _lastUndos = Value
        End Set
    End Property

    ''' <summary>
    ''' Each constructor passes its arguments unchanged to the matching base constructor, and
    ''' sortType defaults to SortType.Deferred.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(initCap As Integer, Optional sortType As SortType = SortType.Deferred)
        MyBase.New(initCap, sortType)
    End Sub

    Public Sub New(itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Deferred)
        MyBase.New(itemCompare, initCap, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Deferred)
        MyBase.New(copy, initCap, sortType)
    End Sub

    Public Sub New(copy As ObservableBindingListWithUndo(Of T), Optional sortType As SortType = SortType.Deferred)
        MyBase.New(copy, sortType)
    End Sub

    Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Deferred)
        MyBase.New(copy, itemCompare, initCap, sortType)
    End Sub

    Public Sub New(copy As ObservableBindingListWithUndo(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Deferred)
        MyBase.New(copy, itemCompare, initCap, sortType)
    End Sub
End Class
