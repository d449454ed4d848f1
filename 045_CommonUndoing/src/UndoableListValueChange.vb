''' <summary>
''' Records replacing the element at Index. The base Item holds the old value; Redo writes NewValue
''' and Undo writes Item back, both through one helper that skips the write when that action is
''' disabled.
''' </summary>
Public Class UndoableListValueChange(Of T)
  Inherits UndoableListItemOperation(Of T)

#Region " Properties "

  Public ReadOnly Property NewValue As T

  ''' <summary>
  ''' Alias for the base Item, which is why the constructor passes oldValue in Item's place.
  ''' </summary>
  Public ReadOnly Property OldValue As T
    Get
      Return Item
    End Get
  End Property

#End Region

#Region " Constructors "

  Sub New(list As IList(Of T), oldValue As T, newValue As T, index As Integer, _
    Optional desc As String = "")

    MyBase.New(list, oldValue, index, desc)
    _NewValue = newValue
  End Sub

#End Region

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    Return [Do](IUndoable.Action.Redo, AddressOf OnSuccessfulRedo, _
      AddressOf VerifyCanRedo, _
      Sub()
        List(Index) = NewValue
      End Sub)
  End Function

  Public Overrides Function Undo() As Boolean
    Return [Do](IUndoable.Action.Undo, AddressOf OnSuccessfulUndo, _
      AddressOf VerifyCanUndo, _
      Sub()
        List(Index) = Item
      End Sub)
  End Function

  ''' <summary>
  ''' Unlike insert and remove, no count or read-back check is made, so after the write the success
  ''' callback alone decides the result.
  ''' </summary>
  Private Function [Do](act As IUndoable.Action, succFunc As Func(Of Boolean), verifyFunc As Action, doSub As Action) As Boolean
    If Disabled(act) Then
      Return succFunc()
    Else
      verifyFunc()
      doSub()
      Return succFunc()
    End If
  End Function

#End Region

End Class
