Imports Common.Exceptions

''' <summary>
''' Base for undoable changes of one dictionary entry, given by Key and Value.
''' </summary>
Public MustInherit Class UndoableDictionaryItemOperation(Of KeyT, T)
  Inherits BasicUndoableImpl

#Region " Properties "

  Public ReadOnly Property Dictionary As IDictionary(Of KeyT, T)

  Public ReadOnly Property Key As KeyT

  Public ReadOnly Property Value As T

#End Region

#Region " Add and Remove "

  ''' <summary>
  ''' Adds the entry; True if the dictionary grew.
  ''' </summary>
  Protected Function AddEntry() As Boolean
    Dim previousCount As Integer = Dictionary.Count
    Dictionary.Add(Key, Value)
    Return previousCount < Dictionary.Count
  End Function

  ''' <summary>
  ''' Removes the entry under Key; True if there was one.
  ''' </summary>
  Protected Function RemoveEntry() As Boolean
    Return Dictionary.Remove(Key)
  End Function

#End Region

#Region " Constructors "

  Sub New(dict As IDictionary(Of KeyT, T), key As KeyT, value As T, Optional desc As String = "")
    MyBase.New(desc)
    _Dictionary = dict
    If Dictionary Is Nothing Then
      Throw New ApplicationError( _
        "An attempt was made to create an undoable dictionary operation with a null IDictionary.")
    End If
    _Key = key
    _Value = value
  End Sub

#End Region

End Class

''' <summary>
''' Records the addition of Value under Key: Redo adds the entry again, Undo removes it.
''' </summary>
Public Class UndoableDictionaryAdd(Of KeyT, T)
  Inherits UndoableDictionaryItemOperation(Of KeyT, T)

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return AddEntry() AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      Return RemoveEntry() AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(dict As IDictionary(Of KeyT, T), key As KeyT, value As T, Optional desc As String = "")
    MyBase.New(dict, key, value, desc)
  End Sub

#End Region

End Class

''' <summary>
''' Records the removal of the entry Key/Value: Redo removes it again, Undo puts it back.
''' </summary>
Public Class UndoableDictionaryRemove(Of KeyT, T)
  Inherits UndoableDictionaryItemOperation(Of KeyT, T)

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Return RemoveEntry() AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      Return AddEntry() AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(dict As IDictionary(Of KeyT, T), key As KeyT, value As T, Optional desc As String = "")
    MyBase.New(dict, key, value, desc)
  End Sub

#End Region

End Class
