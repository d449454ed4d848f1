Imports Common.Databinding
Imports Common.Undoing

Public Class ListEventsTests
    <Fact>
    Public Sub ListChangeRaisesItsEventsInOrderAndUndoRedoRestoresIt()
        Dim list As New ObservableBindingListWithUndo(Of String)
        Dim seen As New List(Of String)
        AddHandler list.AddingItem, Sub(s, e) seen.Add("Adding " & e.Item)
        AddHandler list.AfterAddingItem, Sub(s, e) seen.Add("AfterAdding " & e.Item)
        AddHandler list.AddedItem, Sub(s, e)
                                       seen.Add("Added " & e.Item)
                                       If list.LastUndoPack IsNot Nothing Then list.LastUndoPack.Add(New UndoableListInsert(Of String)(list, e.Item, e.Index, "add " & e.Item))
                                   End Sub
        Dim stack As New UndoStack()
        Dim pack As New UndoPack("add two", ICompoundUndoable.BehaviorType.Sequential)
        list.Add("a", pack)
        list.Add("b", pack)
        stack.Push(pack)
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
        AddHandler list.RemovingItem, Sub(s, e) e.Cancel = True
        AddHandler list.RemoveItemCanceled, Sub(s, e) canceled += 1
        Dim pack As New UndoPack()
        Assert.False(list.Remove("a", pack))
        Assert.Equal({"a", "b"}, list)
        Assert.Equal(1, canceled)
        Assert.Empty(pack.Undoables)
    End Sub
End Class
