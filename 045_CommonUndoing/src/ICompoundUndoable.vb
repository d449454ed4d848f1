' Declares a compound undoable whose read-only Behavior sets the order of its children. UtilFuncs
' lists descriptions backwards only for Sequential packs, and only when asked for undo order.
Imports System.ComponentModel.DataAnnotations

Public Interface ICompoundUndoable
    Inherits IUndoable

#Region "BehaviorType"
    Enum BehaviorType As Byte
        <Display(Name:="Causal", Description:="Regardless of undo or redo, the operations will be executed in the order in which they were added to this undoable.")>
        Causal
        <Display(Name:="Sequential", Description:="The undo operations are performed in reverse order from that in which they were received and the redo operation is performed in the original order.")>
        Sequential
    End Enum
#End Region 'BehaviorType

#Region "Behavior"
    ReadOnly Property Behavior As BehaviorType
#End Region 'Behavior

End Interface
