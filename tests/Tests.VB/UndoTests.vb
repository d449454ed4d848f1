Imports Common.Undoing
Imports Common.Serialization
Imports DRANONO

Public Class UndoTests
    ' Each step inserts "a" at the front of a list that already holds it.
    Private Shared Function AddA(list As List(Of String)) As UndoableListInsert(Of String)
        ' Each call makes a step that inserts "a" at index 0 of the given list.
        Return New UndoableListInsert(Of String)(list, "a", 0, "add a")
    End Function

    <Fact>
    Public Sub AMergedRedoCannotBePushedTwice()
        Dim u = AddA(New List(Of String)({"a"}))
        Dim other As New UndoStack(), main As New UndoStack()
        ' Undone in other, u sits on that stack's redo side; after the merge, main's Redo applies
        ' it, then pushing the same step again is refused and main keeps a single undo.
        other.Push(u) : other.Undo()
        main.Merge(other)
        Assert.True(main.Redo())
        Assert.False(main.Push(u))
        Assert.Single(main.Undos)
    End Sub

    <Fact>
    Public Sub AfterRollingBackAnUndoAnUndoAndItsRedoLeaveNothingToCancel()
        Dim list As New List(Of String)({"a"}), u = AddA(list)
        Dim stack As New UndoStack()
        stack.Push(u)
        ' The cancel stack is made after the push; after Rollback the list must hold one "a" with
        ' nothing left to cancel, and a later Undo then Redo on the main stack must add nothing
        ' for it to cancel.
        Dim cancel As New UndoOnCancelStack(stack)
        stack.Undo()
        Assert.Empty(cancel.Rollback())
        Assert.Equal({"a"}, list)
        Assert.Equal(0, cancel.Count)
        stack.Undo() : stack.Redo()
        Assert.Equal(0, cancel.Count)
    End Sub

    <Fact>
    Public Sub DescriptionsStopAtTheLineCap() ' a pack holding a pack of two steps, capped at one line
        ' outer holds inner, which holds two steps; with maxSubUndos 1 the line count returned in
        ' Second must be 1 for both HTML and plain text.
        Dim list As New List(Of String)({"a", "a"}), inner As New UndoPack("inner"), outer As New UndoPack("outer")
        inner.Add(AddA(list)) : inner.Add(AddA(list)) : outer.Add(inner)
        For Each asHTML In {True, False}
            Assert.Equal(1, Common.Undoing.UtilFuncs.LoadAllDescriptions(outer, asHTML, maxSubUndos:=1).Second)
        Next
    End Sub

    ' A file can hold a model option's baseline suboption unticked; ticking it takes, unticking it again does not.
    <Fact>
    Public Sub AnUnselectedBaselineSuboptionCanBeSelectedAgain()
        Dim sos As New SystemOfSystems(), m As New Model(sos, "Site") : sos.Models.Add(m)
        Dim opt As New ModelTechnologyOption(m, "Radar") : m.LocalTechnologyOptions.Add(opt)
        Dim baseline = opt.MaintainBaselineSuboption, v As New Version(1, 0)
        Dim node = New Archive(v).AddEmptyNode(GetType(ModelTechnologySuboption), baseline.GUID.ToString())
        ' IsSelected is added as False after Serialize, so deserializing yields an unticked
        ' baseline; then setting True must take while setting False again leaves it selected.
        baseline.Serialize(GetType(ModelTechnologySuboption), node, v) : node.AddBoolean("IsSelected", False)
        baseline.Deserialize(GetType(ModelTechnologySuboption), DirectCast(node, IInputArchiveNode), v)
        Assert.False(baseline.IsSelected)
        baseline.IsSelected = True
        Assert.True(baseline.IsSelected)
        baseline.IsSelected = False
        Assert.True(baseline.IsSelected)
    End Sub
End Class
