''' <summary>
''' Three remove operations whose Redo never changes the collection. When redo is enabled, each Redo
''' runs only the VerifyCanRedo check before reporting success; when it is disabled, it reports
''' success directly. Undo and all state come from the inherited remove classes, and the
''' constructors pass their arguments straight through.
''' </summary>
Public Class UndoOnlyCollectionRemove(Of T)
  Inherits UndoableCollectionRemove(Of T)

#Region " Undo/Redo "

  ''' <summary>
  ''' Both branches return OnSuccessfulRedo, so a redo leaves the collection as it is and only the
  ''' verification step differs.
  ''' </summary>
  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return OnSuccessfulRedo()
    End If
  End Function


#End Region


#Region " Constructors "

  Sub New(toCol As ICollection(Of T), item As T, Optional desc As String = "")
    MyBase.New(toCol, item, desc)
  End Sub

#End Region

End Class

Public Class UndoOnlyDictionaryRemove(Of KeyT, T)
  Inherits UndoableDictionaryRemove(Of KeyT, T)

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return OnSuccessfulRedo()
    End If
  End Function


#End Region

#Region " Constructors "

  Sub New(dict As IDictionary(Of KeyT, T), key As KeyT, value As T, Optional desc As String = "")
    MyBase.New(dict, key, value, desc)
  End Sub

#End Region


End Class


Public Class UndoOnlyListRemove(Of T)
  Inherits UndoableListRemove(Of T)

#Region " Undo/Redo "

  ''' <summary>
  ''' Unlike UndoableListRemove.Redo, this does not call RemoveAt, so the item stays in the list on
  ''' redo while Undo still runs the base reinsert.
  ''' </summary>
  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return OnSuccessfulRedo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(list As IList(Of T), item As T, index As Integer, Optional desc As String = "")
    MyBase.New(list, item, index, desc)
  End Sub


#End Region

End Class
