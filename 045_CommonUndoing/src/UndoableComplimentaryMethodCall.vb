Imports Common.Exceptions
Imports System.Reflection

''' <summary>
''' Undoes and redoes a change by calling a pair of complementary methods on Target by reflection:
''' UndoMethod with UndoArguments on undo, RedoMethod with RedoArguments on redo (e.g. Remove
''' and Add, or Move with the two indices swapped). Both may be the same method.
''' </summary>
''' <remarks>
''' Optional parameters left out of the argument arrays get their default values. A method that
''' returns a Boolean reports success with it; any other method succeeds by returning.
''' </remarks>
Public Class UndoableComplimentaryMethodCall
  Inherits BasicUndoableImpl

#Region " Properties "

  ''' <summary>
  ''' The object the methods are called on; ignored for a Shared method.
  ''' </summary>
  Public ReadOnly Property Target As Object

  Public ReadOnly Property UndoMethod As MethodInfo
  Public ReadOnly Property RedoMethod As MethodInfo

  Public ReadOnly Property UndoArguments As Object()
  Public ReadOnly Property RedoArguments As Object()

#End Region

#Region " Undo/Redo "

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      Return CallMethod(UndoMethod, UndoArguments) AndAlso OnSuccessfulUndo()
    End If
  End Function

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return CallMethod(RedoMethod, RedoArguments) AndAlso OnSuccessfulRedo()
    End If
  End Function

  Private Function CallMethod(meth As MethodInfo, args As Object()) As Boolean
    Dim params As ParameterInfo() = meth.GetParameters()
    Dim callArgs As Object() = If(args, New Object() {})
    If callArgs.Length < params.Length Then
      ' Trailing optional parameters take their declared defaults.
      Dim full(params.Length - 1) As Object
      Array.Copy(callArgs, full, callArgs.Length)
      For i As Integer = callArgs.Length To params.Length - 1
        full(i) = If(params(i).IsOptional, params(i).DefaultValue, Type.Missing)
      Next
      callArgs = full
    End If
    Dim result As Object = meth.Invoke(If(meth.IsStatic, Nothing, Target), callArgs)
    If meth.ReturnType Is GetType(Boolean) Then Return CBool(result)
    Return True
  End Function

#End Region

#Region " Constructors "

  Sub New(who As Object, undoMeth As MethodInfo, redoMeth As MethodInfo, _
    undoArgs As Object(), redoArgs As Object(), Optional desc As String = "")

    MyBase.New(desc)
    If undoMeth Is Nothing OrElse redoMeth Is Nothing Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoableComplimentaryMethodCall object with a null method.")
    End If
    _Target = who
    _UndoMethod = undoMeth
    _RedoMethod = redoMeth
    _UndoArguments = undoArgs
    _RedoArguments = redoArgs
  End Sub

#End Region

End Class
