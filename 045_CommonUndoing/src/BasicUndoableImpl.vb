Imports Common.Exceptions

''' <summary>
''' Base of the undoable steps. A step is made once its change is done, so it starts able to
''' undo; a successful Undo makes it able to redo, and a successful Redo able to undo again.
''' </summary>
''' <remarks>
''' Subclasses write Undo and Redo as: if Disabled for the action, return the success hook;
''' else verify, make the change, and end with OnSuccessfulUndo or OnSuccessfulRedo.
''' </remarks>
Public MustInherit Class BasicUndoableImpl
  Implements IUndoable

#Region " Description, Tag and IsStacked "

  ''' <summary>
  ''' Never Nothing: a null description is kept as an empty string.
  ''' </summary>
  Public Overridable Property Description As String Implements IUndoable.Description
    Get
      Return _desc
    End Get
    Set(value As String)
      _desc = If(value, String.Empty)
    End Set
  End Property

  Private _desc As String

  Public Property Tag As Object Implements IUndoable.Tag

  Public Property IsStacked As Boolean Implements IUndoable.IsStacked

#End Region

#Region " Can Undo/Redo "

  Public Overridable ReadOnly Property CanUndo As Boolean Implements IUndoable.CanUndo
    Get
      Return Not _undone
    End Get
  End Property

  Public Overridable ReadOnly Property CanRedo As Boolean Implements IUndoable.CanRedo
    Get
      Return _undone
    End Get
  End Property

  ''' <summary>
  ''' True once the step has been undone and not redone since.
  ''' </summary>
  Private _undone As Boolean = False

  ''' <summary>
  ''' Throws when the step cannot be undone now, e.g. because it was already undone.
  ''' </summary>
  Protected Sub VerifyCanUndo()
    If Not CanUndo Then
      Throw New ApplicationError("An attempt was made to undo """ & Description & _
        """, which cannot be undone in its current state.")
    End If
  End Sub

  ''' <summary>
  ''' Throws when the step cannot be redone now, e.g. because it was never undone.
  ''' </summary>
  Protected Sub VerifyCanRedo()
    If Not CanRedo Then
      Throw New ApplicationError("An attempt was made to redo """ & Description & _
        """, which cannot be redone in its current state.")
    End If
  End Sub

#End Region

#Region " Disabled "

  ''' <summary>
  ''' Whether running the given action skips the change (the step still reports success and
  ''' moves to the other state).
  ''' </summary>
  Public Overloads Property Disabled(act As IUndoable.Action) As Boolean Implements IUndoable.Disabled
    Get
      Return _disabled(CInt(act))
    End Get
    Set(value As Boolean)
      _disabled(CInt(act)) = value
    End Set
  End Property

  ''' <summary>
  ''' Disabled for both undo and redo. Setting it sets both.
  ''' </summary>
  Public Overloads Property Disabled As Boolean
    Get
      Return Disabled(IUndoable.Action.Undo) AndAlso Disabled(IUndoable.Action.Redo)
    End Get
    Set(value As Boolean)
      Disabled(IUndoable.Action.Undo) = value
      Disabled(IUndoable.Action.Redo) = value
    End Set
  End Property

  ''' <summary>
  ''' Indexed by IUndoable.Action: Undo is 0 and Redo is 1.
  ''' </summary>
  Private ReadOnly _disabled(1) As Boolean

#End Region

#Region " Undo/Redo "

  Public MustOverride Function Undo() As Boolean Implements IUndoable.Undo

  Public MustOverride Function Redo() As Boolean Implements IUndoable.Redo

  ''' <summary>
  ''' Marks the step undone and returns True.
  ''' </summary>
  Protected Function OnSuccessfulUndo() As Boolean
    OnUndo(True)
    Return True
  End Function

  ''' <summary>
  ''' Marks the step done again and returns True.
  ''' </summary>
  Protected Function OnSuccessfulRedo() As Boolean
    _undone = False
    Return True
  End Function

  ''' <summary>
  ''' Records the outcome of an undo: a success leaves the step undone (able to redo); a failure
  ''' leaves the state as it was.
  ''' </summary>
  Protected Sub OnUndo(succeeded As Boolean)
    If succeeded Then _undone = True
  End Sub

#End Region

#Region " Constructor "

  Protected Sub New(Optional desc As String = "")
    _desc = If(desc, String.Empty)
  End Sub

#End Region

End Class
