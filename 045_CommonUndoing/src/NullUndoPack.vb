''' <summary>
''' An undo pack that records nothing: what is added to it is dropped, so a change made through it
''' cannot be undone from it. Used where a change must not reach any undo history, e.g. inside
''' an undoable that is itself the record of that change.
''' </summary>
Public Class NullUndoPack
  Inherits CompoundUndoable
  Implements IUndoPack

#Region " Add and Rescind "

  ''' <summary>
  ''' Drops <paramref name="toUndo"/>.
  ''' </summary>
  Public Sub Add(toUndo As IUndoable) Implements IUndoPack.Add
  End Sub

  ''' <summary>
  ''' Nothing was kept, so there is nothing to take back.
  ''' </summary>
  Public Function Rescind() As IUndoable Implements IUndoPack.Rescind
    Return Nothing
  End Function

#End Region

#Region " Load Pack "

  ''' <summary>
  ''' Adds still go nowhere; the pack is only kept so PopLoadPack can hand it back.
  ''' </summary>
  Public Sub PushLoadPack(pack As IUndoPack) Implements IUndoPack.PushLoadPack
    _loadPack = pack
  End Sub

  ''' <summary>
  ''' Returns the pack last pushed, or this pack if none was.
  ''' </summary>
  Public Function PopLoadPack() As IUndoPack Implements IUndoPack.PopLoadPack
    Dim old As IUndoPack = If(_loadPack, Me)
    _loadPack = Nothing
    Return old
  End Function

  Private _loadPack As IUndoPack

#End Region

#Region " Undo/Redo "

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then Return OnSuccessfulUndo()
    VerifyCanUndo()
    Return OnSuccessfulUndo()
  End Function

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then Return OnSuccessfulRedo()
    VerifyCanRedo()
    Return OnSuccessfulRedo()
  End Function

#End Region

#Region " Constructor "

  ''' <summary>
  ''' With <paramref name="stacked"/> True the pack starts marked IsStacked, so an UndoStack
  ''' refuses to push it.
  ''' </summary>
  Public Sub New(Optional desc As String = "", Optional stacked As Boolean = False)
    MyBase.New(desc, ICompoundUndoable.BehaviorType.Causal)
    IsStacked = stacked
  End Sub

#End Region

End Class
