Imports Common.Databinding
Imports Common.Undoing

Public Class ListEventsTests
    <Fact>
    Public Sub ListChangeRaisesItsEventsInOrderAndUndoRedoRestoresIt()
        ' The AddedItem handler is the only code here that puts an UndoableListInsert into an undo
        ' pack. It does so only when LastUndoPack is set, and the later Undo and Redo asserts rely
        ' on these inserts.
        Dim list As New ObservableBindingListWithUndo(Of String)
        Dim seen As New List(Of String)
        AddHandler list.AddingItem, Sub(s, e) seen.Add("Adding " & e.Item)
        AddHandler list.AfterAddingItem, Sub(s, e) seen.Add("AfterAdding " & e.Item)
        AddHandler list.AddedItem, Sub(s, e)
                                       seen.Add("Added " & e.Item)
                                       If list.LastUndoPack IsNot Nothing Then list.LastUndoPack.Add(New UndoableListInsert(Of String)(list, e.Item, e.Index, "add " & e.Item))
                                   End Sub
        Dim stack As New UndoStack()
        ' The pack is Sequential. Undoing it must take both inserts back and leave the list empty,
        ' and redoing it must restore "a" then "b" in that order.
        Dim pack As New UndoPack("add two", ICompoundUndoable.BehaviorType.Sequential)
        list.Add("a", pack)
        list.Add("b", pack)
        stack.Push(pack)
        ' Each item raises Adding, AfterAdding and Added in that order, and it finishes all three
        ' before the next item's events begin.
        Assert.Equal({"Adding a", "AfterAdding a", "Added a", "Adding b", "AfterAdding b", "Added b"}, seen)
        Assert.True(stack.Undo())
        Assert.Empty(list)
        Assert.True(stack.Redo())
        Assert.Equal({"a", "b"}, list)
    End Sub

    <Fact>
    Public Sub CanceledChangeLeavesTheListAsItWas()
        Dim list As New ObservableBindingListWithUndo(Of String)({"a", "b"})
        Dim canceled As Integer = 0
        ' Every removal is canceled. Remove must return False, leave the list unchanged, raise
        ' RemoveItemCanceled exactly once and add nothing to the pack.
        AddHandler list.RemovingItem, Sub(s, e) e.Cancel = True
        AddHandler list.RemoveItemCanceled, Sub(s, e) canceled += 1
        Dim pack As New UndoPack()
        Assert.False(list.Remove("a", pack))
        Assert.Equal({"a", "b"}, list)
        Assert.Equal(1, canceled)
        Assert.Empty(pack.Undoables)
    End Sub

    ' A bound grid writes through the non-generic indexer; the change must be raised as any other is.
    <Fact>
    Public Sub NonGenericIndexerWriteRaisesTheChangeEvents()
        Dim list As New ObservableBindingListWithUndo(Of String)({"a", "b"})
        Dim seen As New List(Of String)
        ' A write through the IList indexer at index 1 must raise exactly one ItemChanged. It must
        ' then report the old and new values as "b>c".
        AddHandler list.ListChanged, Sub(s, e) seen.Add(e.ListChangedType.ToString())
        AddHandler list.ChangedItem, Sub(s, e) seen.Add(e.OldValue & ">" & e.NewValue)
        DirectCast(list, System.Collections.IList)(1) = "c"
        Assert.Equal({"ItemChanged", "b>c"}, seen)
    End Sub

    ' A grid sorts its list when it binds, before any item is there; later adds must land in order.
    <Fact>
    Public Sub KeyedListSortedWhileEmptyPlacesLaterAddsInOrder()
        Dim list As New KeyIsValueObservableKeyedBindingList(Of Integer)()
        ' The sort happens while the list is empty. Adding 5, 1 and 3 afterwards must still give
        ' 1, 3, 5, so the sorted state outlasts the empty list.
        list.Sort(Comparer(Of Integer).Default)
        For Each v In {5, 1, 3} : list.Add(v) : Next
        Assert.Equal({1, 3, 5}, list)
    End Sub

    ' Data binding adds through the non-generic list; the child must not appear under every other leaf.
    <Fact>
    Public Sub NonGenericAddToALeafNodeStaysInThatNode()
        ' The second node is a separate, empty node. Its count staying at 0 shows that the
        ' non-generic Add changed only the leaf.
        Dim leaf As New ObservableTreeNode(Of String)(), other As New ObservableTreeNode(Of String)()
        DirectCast(leaf, System.Collections.IList).Add(New ObservableTreeNode(Of String)())
        Assert.Equal(1, leaf.Count)
        Assert.Equal(0, other.Count)
    End Sub
End Class
