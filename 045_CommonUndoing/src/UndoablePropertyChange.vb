Imports Common.Exceptions
Imports Common.Reflection
Imports System.Reflection

''' <summary>
''' Records a property assignment made through reflection, on an instance or a static property and
''' with optional index arguments. Redo writes NewValue and Undo writes OldValue, both through one
''' shared helper. The constructor overloads all end in one constructor that rejects a missing or
''' read-only property, a wrong index-argument count, and a target that does not match the setter's
''' static or instance kind. When checkEquals is on, each write is read back and compared, so a
''' setter that alters or ignores the value makes the operation return False.
''' </summary>
Public Class UndoablePropertyChange
  Inherits BasicUndoableImpl

#Region " Properties "

  Public Property Target As Object

  Public Property [Property] As PropertyInfo

  Public Property NewValue As Object
  Public Property OldValue As Object

  Public Property Arguments As Object()

#End Region

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    Return [Do](NewValue, IUndoable.Action.Redo, AddressOf VerifyCanRedo, AddressOf OnSuccessfulRedo)
  End Function

  Public Overrides Function Undo() As Boolean
    Return [Do](OldValue, IUndoable.Action.Undo, AddressOf VerifyCanUndo, AddressOf OnSuccessfulUndo)
  End Function

  Private Function [Do](toVal As Object, act As IUndoable.Action, _
    verifyFunc As Common.Util.UtilFuncs.NullarySub, successFunc As Common.Util.UtilFuncs.NullaryFunction(Of Boolean)) As Boolean

    If Disabled(act) Then
      Return successFunc()
    Else
      verifyFunc()
      [Property].SetValue(Target, toVal, Arguments)

      ' The read-back is skipped when checking is off, when the property has no getter, or when
      ' the target is null but the getter is an instance method; in those cases the write alone
      ' counts as success.
      If Not _checkEquals OrElse Not [Property].CanRead OrElse ( _
        Target Is Nothing AndAlso Not [Property].GetGetMethod(True).IsStatic ) Then
        Return successFunc()
      End If

      ' Example: writing 5 to a setter that clamps to 3 reads back 3, DoCompare returns False and
      ' successFunc is never called, so the result is False.
      Dim curVal As Object = [Property].GetValue(Target, Arguments)
      If curVal Is Nothing Then
        ' A null read-back matches only a null written value.
        Return toVal Is Nothing AndAlso successFunc()
      Else
        Return DoCompare(curVal, toVal) AndAlso successFunc()
      End If
    End If
  End Function

  Private Function DoCompare(x As Object, y As Object) As Boolean
    If x Is Nothing Then
      If y Is Nothing Then Return True
      Common.Util.UtilFuncs.Swap(x, y)
    End If

    ' Reference identity is tried first, then Equals on the non-null side.
    Return x Is y OrElse x.Equals(y)
  End Function

#End Region

#Region " Constructors "

  Sub New(who As Object, propInfo As PropertyInfo, oldVal As Object, _
    newVal As Object, ParamArray args As Object())

    ' Supplies String.Empty as the description; the overload it reaches then turns checking on.
    Me.New(who, propInfo, oldVal, newVal, String.Empty, args)
  End Sub

  Sub New(who As Object, propInfo As PropertyInfo, oldVal As Object, _
    newVal As Object, checkEquals As Boolean, ParamArray args As Object())

    Me.New(who, propInfo, oldVal, newVal, String.Empty, checkEquals, args)
  End Sub

  Sub New(who As Object, propInfo As PropertyInfo, oldVal As Object, _
    newVal As Object, desc As String, ParamArray args As Object())

    Me.New(who, propInfo, oldVal, newVal, desc, True, args)
  End Sub

  Sub New(who As Object, propInfo As PropertyInfo, oldVal As Object, _
    newVal As Object, desc As String, checkEquals As Boolean, ParamArray args As Object())

    MyBase.New(desc)
    [Property] = propInfo

    If [Property] Is Nothing Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object with a null PropertyInfo."
      )
    ElseIf Not [Property].CanWrite Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object with a read-only property."
        )
    End If

    ' Target is set before the checks below because they compare it with the setter's static or
    ' instance kind and with the declaring type.
    Target = who

    ' An explicit Nothing for args is allowed only for a non-indexed property; otherwise the array
    ' length must equal the property's index parameter count.
    If args Is Nothing AndAlso [Property].GetIndexParameters().Length > 0 Then
      Throw New ApplicationError(
        "An attempt was made to create an UndoablePropertyChange object without " & _
        "the proper number of indexing arguments."
      )

    ElseIf args IsNot Nothing AndAlso [Property].GetIndexParameters().Length <> args.Length Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object without " & _
        "the proper number of indexing arguments."
      )

    ElseIf Target Is Nothing AndAlso Not [Property].GetSetMethod(True).IsStatic Then
      ' The static or instance kind is taken from the setter, the method used on every undo and
      ' redo: a null target is required for a static setter and forbidden for an instance one.
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object with a " & _
        "non-static property and a null Object on  which to effect the property."
        )

    ElseIf Target IsNot Nothing AndAlso [Property].GetSetMethod(True).IsStatic Then
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object with a " & _
        "static property and a non-null Object on  which to effect the property."
        )

    ElseIf Target IsNot Nothing AndAlso Not [Property].GetSetMethod(True).IsStatic AndAlso _
      Not Common.Reflection.UtilFuncs.IsA(Target.GetType(), [Property].DeclaringType, False) Then

      ' An instance target must pass the IsA test against the property's declaring type before
      ' SetValue is ever called on it.
      Throw New ApplicationError( _
        "An attempt was made to create an UndoablePropertyChange object with " & _
        "an object that is not of the type that declares the property provided."
        )
    End If

    NewValue = newVal
    OldValue = oldVal
    Arguments = args
    _checkEquals = checkEquals
  End Sub

  Private _checkEquals As Boolean

#End Region

End Class
