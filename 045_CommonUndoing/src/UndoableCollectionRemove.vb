Imports Common.Exceptions

''' <summary>
''' Records the removal of Item from a collection: Redo removes it again, Undo adds it back.
''' </summary>
Public Class UndoableCollectionRemove(Of T)
  Inherits BasicUndoableImpl

#Region " Properties "

  Public ReadOnly Property Collection As ICollection(Of T)

  Public ReadOnly Property Item As T

#End Region

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      ' Remove reports whether the item was there to remove.
      Return Collection.Remove(Item) AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      Dim previousCount As Integer = Collection.Count
      ' Where the item goes is up to the collection; success requires it to have grown.
      Collection.Add(Item)
      Return previousCount < Collection.Count AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(toCol As ICollection(Of T), item As T, Optional desc As String = "")
    MyBase.New(desc)
    _Collection = toCol
    If Collection Is Nothing Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoableCollectionRemove object with a null ICollection.")
    End If
    _Item = item
  End Sub

#End Region

End Class
