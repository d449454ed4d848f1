''' <summary>
''' Base of the undoables made of other undoables (UndoPack, UndoPair, NullUndoPack). It keeps the
''' Behavior that sets the order in which the parts are undone and redone.
''' </summary>
Public MustInherit Class CompoundUndoable
  Inherits BasicUndoableImpl
  Implements ICompoundUndoable

#Region " Behavior "

  Public ReadOnly Property Behavior As ICompoundUndoable.BehaviorType Implements ICompoundUndoable.Behavior

#End Region

#Region " Constructor "

  Protected Sub New(desc As String, behav As ICompoundUndoable.BehaviorType)
    MyBase.New(desc)
    _Behavior = behav
  End Sub

#End Region

End Class
