' Holds the undo stack plus the optional change saver, change detector, solver runner and saved UI
' configuration in one mutable object. The longer constructors chain to the three-argument one and
' then set their extra properties; anything a constructor does not set stays Nothing, so callers
' must check before use.
Imports Common.Undoing
Imports DRANONO.GUI.TMOForm

Public Class SubformUtilities
    Public Property UndoStack As UndoStack

    Public Property ChangeSaver As IChangeSaver

    Public Property ChangeDetector As IChangeDetector

    Public Property SolverRunner As ISolverRunner

    Public Property UIConfiguration As CustomSavedData


    ''' <summary>
    ''' Only the undo stack is set here.
    ''' </summary>
    Public Sub New(uStack As UndoStack)
        Me.UndoStack = uStack
    End Sub

    Public Sub New(uStack As UndoStack, chngSvr As IChangeSaver, chngDetector As IChangeDetector)
        Me.UndoStack = uStack
        Me.ChangeSaver = chngSvr
        Me.ChangeDetector = chngDetector
    End Sub

    Public Sub New(uStack As UndoStack, chngSvr As IChangeSaver, chngDetector As IChangeDetector, slvrRunner As ISolverRunner)
        Me.New(uStack, chngSvr, chngDetector)
        Me.SolverRunner = slvrRunner
    End Sub

    Public Sub New(uStack As UndoStack, chngSvr As IChangeSaver, chngDetector As IChangeDetector, slvrRunner As ISolverRunner, uiConfig As CustomSavedData)
        Me.New(uStack, chngSvr, chngDetector)
        Me.SolverRunner = slvrRunner
        Me.UIConfiguration = uiConfig
    End Sub

End Class
