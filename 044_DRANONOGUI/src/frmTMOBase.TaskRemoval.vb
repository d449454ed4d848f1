Imports Common.Logging

Partial Public Class frmTMOBase

    ''' <summary>
    ''' Removes the tasks selected in the task grid from the notes of the entities that own them
    ''' (one undo step for all of them) and from the task list.
    ''' </summary>
    Private Sub RemoveSelectedTasks()
        Dim ents As Common.Collections.IReadOnlyCollection(Of LogEntry) =
            C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of LogEntry)(legTasks, False)
        If ents.Count = 0 Then Exit Sub

        Dim up As New Common.Undoing.UndoPack(
            "Remove " & Common.Util.UtilFuncs.MakePluralPhrase("selected task", ents.Count, False, True),
            Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
        For Each ent As LogEntry In ents
            Dim owner As Common.Entities.Entity = TryCast(ent.Tag, Common.Entities.Entity)
            If owner IsNot Nothing AndAlso owner.RemoveToDo(ent, up, True) Then myTaskLog.RemoveEntry(ent)
        Next
        If Me.UndoStack IsNot Nothing Then Me.UndoStack.Push(up)
        NeedsTaskCheck = True
    End Sub

End Class
