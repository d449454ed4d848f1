''' <summary>
''' A compound undoable that collects children through Add and Rescind, and pushes and pops nested
''' load packs.
''' </summary>
Public Interface IUndoPack
    Inherits ICompoundUndoable

#Region "Add and Rescind"

    Sub Add(toUndo As IUndoable)

    Function Rescind() As IUndoable

#End Region 'Add and Rescind

#Region "Load Pack"

    Sub PushLoadPack(pack As IUndoPack)
    Function PopLoadPack() As IUndoPack

#End Region 'Load Pack

End Interface
