Imports System.Collections
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' A list with databinding support that also has support for the observable and
''' undoable list components.
''' </summary>

<Serializable>
Public Class ObservableBindingListWithUndo(Of T)
  Inherits ObservableBindingList(Of T)
  Implements IListWithUndo(Of T), ISortableList(Of T)

  ''' <summary>
  ''' This is implemented in ObservableBindingList.
  ''' </summary>
  ''' <param name="item"></param>
  ''' <param name="undos"></param>
  ''' <returns></returns>
  Public Overloads Function Remove(item As T, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).Remove
    ' The pack is held only for the length of the base call, so change handlers raised during the
    ' call can read it from LastUndoPack.
    _lastUndos = undos
    Try
      Remove = Remove(item)
    Finally
      _lastUndos = Nothing
    End Try
  End Function

  ''' <summary>
  ''' This is implemented in ObservableBindingList.
  ''' </summary>
  ''' <param name="index"></param>
  ''' <param name="undos"></param>
  Public Overloads Function RemoveAt(index As Integer, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).RemoveAt
    _lastUndos = undos
    Try
      RemoveAt = RemoveAt(index)
    Finally
      _lastUndos = Nothing
    End Try
  End Function

  ''' <summary>
  ''' This is provided via ObservableBindingList.
  ''' </summary>
  ''' <param name="fromIndex"></param>
  ''' <param name="toIndex"></param>
  ''' <param name="undos"></param>
  Public Overloads Sub Move(fromIndex As Integer, toIndex As Integer, undos As IUndoPack) Implements IListWithUndo(Of T).Move
    _lastUndos = undos
    Try
      Move(fromIndex, toIndex)
    Finally
      _lastUndos = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' This is provided via ObservableBindingList.
  ''' </summary>
  ''' <param name="item"></param>
  ''' <param name="undos"></param>
  ''' <returns></returns>
  Public Overloads Function Add(item As T, undos As IUndoPack) As Integer Implements IListWithUndo(Of T).Add
    _lastUndos = undos
    Try
      Add = Add(item)
    Finally
      _lastUndos = Nothing
    End Try
  End Function

  ''' <summary>
  ''' This is provided via ObservableBindingList.
  ''' </summary>
  ''' <param name="index"></param>
  ''' <param name="item"></param>
  ''' <param name="undos"></param>
  Public Overloads Function Insert(index As Integer, item As T, undos As IUndoPack) As Boolean Implements IListWithUndo(Of T).Insert
    _lastUndos = undos
    Try
      Insert = Insert(index, item)
    Finally
      _lastUndos = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Item property accessor.
  ''' </summary>
  ''' <param name="index"></param>
  ''' <returns></returns>
  Public Overrides Property Item(index As Integer) As T
    Get
      Item = MyBase.Item(index)
    End Get
    Set(value As T)
      ' Writes made through the plain indexer, such as those from a bound grid, still take the
      ' undo path. They are recorded in a new, unnamed pack.
      Item(index, New UndoPack("")) = value
    End Set
  End Property

  Public Overridable Overloads Property Item(index As Integer, undos As IUndoPack) As T Implements IListWithUndo(Of T).Item
    Get
      Item = MyBase.Item(index)
    End Get
    Set(value As T)
      _lastUndos = undos
      ' This writes through MyBase so that it does not go back into the single-argument Item
      ' setter. That setter calls this property, so writing through it would recurse without end.
      Try
        MyBase.Item(index) = value
      Finally
        _lastUndos = Nothing
      End Try
    End Set
  End Property

  Public Overloads Sub Clear(undos As IUndoPack) Implements IListWithUndo(Of T).Clear
    ' must use compound undoable in case item in list does 'clear all' so that individual undos for each object don't kill it.
    Dim mixed As Boolean = False

    ' Grouping is needed only when two or more items are removed. An empty list adds nothing, and
    ' if the caller's pack is already Sequential it is used as it stands. When Count is above
    ' 1, undos must not be Nothing.
    If Count > 1 AndAlso undos.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
      Dim cu As New UndoPack("Clear all items from the list.", ICompoundUndoable.BehaviorType.Sequential)
      undos.Add(cu)
      undos.PushLoadPack(cu)

      mixed = True
    End If

    ' Removing from the end keeps every index that has not yet been visited valid. For example,
    ' with 3 items it removes index 2, then 1, then 0.
    For i As Integer = Count - 1 To 0 Step -1
      RemoveAt(i, undos)
    Next

    ' The pack is popped only when this call pushed it, so the caller's load stack stays balanced.
    If mixed Then
      undos.PopLoadPack()
    End If

  End Sub

  ''' <summary>
  ''' This is implemented in ObservableBindingList and is
  ''' listed here simply as a reminder of where to put 
  ''' undo handling if it ever changes to support undos.
  ''' </summary>
  ''' <param name="prop"></param>
  ''' <param name="direction"></param>
  ''' <param name="undos"></param>
  Public Overridable Overloads Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection, undos As IUndoPack) Implements ISortableList(Of T).ApplySort
    _lastUndos = undos
    Try
      MyBase.ApplySort(prop, direction)
    Finally
      _lastUndos = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' This is implemented in ObservableBindingList and is
  ''' listed here simply as a reminder of where to put 
  ''' undo handling if it ever changes to support undos.
  ''' </summary>
  ''' <param name="comparer"></param>
  ''' <param name="undos"></param>
  Public Overridable Overloads Sub ApplySort(comparer As IComparer(Of T), undos As IUndoPack) Implements ISortableList(Of T).ApplySort
    ' Without a sort type, this overload sorts with SortType.Quick.
    ApplySort(comparer, SortType.Quick, undos)
  End Sub

  ''' <summary>
  ''' This is implemented in ObservableBindingList and is
  ''' listed here simply as a reminder of where to put 
  ''' undo handling if it ever changes to support undos.
  ''' </summary>
  ''' <param name="comparer"></param>
  ''' <param name="type"></param>
  ''' <param name="undos"></param>
  Public Overridable Overloads Sub ApplySort(comparer As IComparer(Of T), type As SortType, undos As IUndoPack) Implements ISortableList(Of T).ApplySort
    _lastUndos = undos
    Try
      MyBase.Sort(comparer, type)
    Finally
      _lastUndos = Nothing
    End Try
  End Sub

  ' Track the last used undos so that observable operations are
  ' handled with the correct undos.
  Public Property LastUndoPack As IUndoPack Implements IListWithUndo(Of T).LastUndoPack
    Get
      Return _lastUndos
    End Get
    Protected Set(value As IUndoPack)
      _lastUndos = value
    End Set
  End Property

  ''' <summary>
  ''' Outside the overloads that take a pack, this field is Nothing.
  ''' </summary>
  Private _lastUndos As IUndoPack = Nothing


#Region "CONSTRUCTORS"

  ''' <summary>
  ''' Default constructor.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(initCap As Integer, Optional sortType As SortType = SortType.Stable)
    MyBase.New(initCap, sortType)
  End Sub

  Public Sub New(itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Stable)
    MyBase.New(itemCompare, initCap, sortType)
  End Sub

  ''' <summary>
  ''' Copy initialization, will enumerate the copy and populate new list
  ''' with objects in that one.
  ''' </summary>
  ''' <param name="copy">the list to copy from</param>
  Public Sub New(copy As IEnumerable(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Stable)
    MyBase.New(copy, initCap, sortType)
  End Sub

  Public Sub New(copy As ObservableBindingListWithUndo(Of T), Optional sortType As SortType = SortType.Stable)
    ' The cast selects the base constructor that copies an ObservableBindingList, rather than the
    ' one taking an IEnumerable.
    MyBase.New(CType(copy, ObservableBindingList(Of T)), sortType)
  End Sub

  Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Stable)
    MyBase.New(copy, itemCompare, initCap, sortType)
  End Sub

  Public Sub New(copy As ObservableBindingListWithUndo(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Stable)
    MyBase.New(CType(copy, ObservableBindingList(Of T)), itemCompare, initCap, sortType)
  End Sub

#End Region

End Class
