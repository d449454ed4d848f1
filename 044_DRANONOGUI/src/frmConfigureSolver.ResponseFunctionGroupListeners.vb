Imports Common.Events

Partial Public Class frmConfigureSolver

    ''' <summary>
    ''' The solver being configured; its response function groups are listed in the group grid.
    ''' </summary>
    Private WithEvents mySolver As SolverInterface

    Private Sub AddRFGroupListeners(ByVal rfGroup As ResponseFunctionGroup)
        AddHandler rfGroup.AddedResponseFunction, AddressOf rfGroup_AddedResponseFunction
        AddHandler rfGroup.RemovedResponseFunction, AddressOf rfGroup_RemovedResponseFunction
    End Sub

    Private Sub RemoveRFGroupListeners(ByVal rfGroup As ResponseFunctionGroup)
        RemoveHandler rfGroup.AddedResponseFunction, AddressOf rfGroup_AddedResponseFunction
        RemoveHandler rfGroup.RemovedResponseFunction, AddressOf rfGroup_RemovedResponseFunction
    End Sub

    ''' <summary>
    ''' A new group is followed like the others; the addition can be undone from this form.
    ''' </summary>
    Private Sub mySolver_AddedResponseFunctionGroup(ByVal sender As SolverInterface, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)) _
        Handles mySolver.AddedResponseFunctionGroup
        AddRFGroupListeners(args.Item)
        Me.NeedsChecks(False, True, True, False) = True
        myUndoStack.Push(args.UndoPack)
        ManageMoveButtons()
    End Sub

    ''' <summary>
    ''' The functions of a removed group are unused again, so the unused list is reloaded.
    ''' </summary>
    Private Sub mySolver_RemovedResponseFunctionGroup(ByVal sender As SolverInterface, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)) _
        Handles mySolver.RemovedResponseFunctionGroup
        RemoveRFGroupListeners(args.Item)
        RefreshUnusedRFGrid()
        Me.NeedsChecks(False, True, True, False) = True
        myUndoStack.Push(args.UndoPack)
        ManageMoveButtons()
    End Sub

End Class
