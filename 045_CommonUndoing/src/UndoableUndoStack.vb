''' <summary>
''' Treats a whole UndoStack as one step: undoing this undoes everything on the stack, and redoing
''' it redoes everything.
''' </summary>
Public Class UndoableUndoStack
  Inherits BasicUndoableImpl

#Region " Properties "

  ''' <summary>
  ''' Gets the stack that this undoable should undo or redo.
  ''' </summary>
  Public ReadOnly Property Stack As UndoStack

  ''' <summary>
  ''' Gets a value indicating whether we should 'force' an undo/redo operation on the stack.
  ''' </summary>
  Public ReadOnly Property Forced As Boolean

#End Region

#Region " Undo/Redo "

  Public Overrides Function Undo() As Boolean
    Return ExecuteDo(AddressOf VerifyCanUndo, IUndoable.Action.Undo, AddressOf Stack.ForcedUndoAll, _
      AddressOf Stack.TryUndoAll, AddressOf OnSuccessfulUndo)
  End Function

  Public Overrides Function Redo() As Boolean
    Return ExecuteDo(AddressOf VerifyCanRedo, IUndoable.Action.Redo, AddressOf Stack.ForcedRedoAll, _
      AddressOf Stack.TryRedoAll, AddressOf OnSuccessfulRedo)
  End Function

  Private Function ExecuteDo(verifyFunc As Common.Util.UtilFuncs.NullarySub, _
    act As IUndoable.Action, forceDoFunc As Common.Util.UtilFuncs.NullaryFunction(Of Collections.IReadOnlyCollection(Of IUndoable)), _
    tryDoFunc As Common.Util.UtilFuncs.NullaryFunction(Of Boolean), succFunc As Common.Util.UtilFuncs.NullaryFunction(Of Boolean)) As Boolean

    If Disabled(act) Then
      Return succFunc()
    Else
      verifyFunc()
      ' A forced run succeeds only if the forced call returns an empty collection. A non-forced
      ' run uses the Try call's Boolean directly. Either way, the success hook runs only after
      ' that.
      Return ( ( If(Forced, forceDoFunc().Count = 0, tryDoFunc()) ) AndAlso succFunc() )
    End If
  End Function

#End Region

#Region " Constructor "

  ''' <summary>
  ''' Creates a new UndoableUndoStack
  ''' </summary>
  ''' <param name="toUndo">The UndoStack that 'Undo' or 'Redo' operations 
  ''' will be performed on.</param>
  ''' <param name="force">Indicates whether the undo or redo
  ''' operations will be 'forced'.  In a forced undo or redo operation,
  ''' a failed operation does not lead to an exception, but to a partial, or
  ''' quiescent, undo/redo.  In a non-forced mode, an exception is thrown.</param>
  ''' <param name="desc">Describes the current undo/redo operation to be 
  ''' performed on the passed stack.</param>
  Sub New(toUndo As UndoStack, Optional force As Boolean = False, _
    Optional desc As String = "")

    MyBase.New(desc)
    Stack = toUndo
    Forced = force
  End Sub

#End Region

End Class
