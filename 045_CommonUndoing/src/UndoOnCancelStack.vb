Imports Common.Exceptions

''' <summary>
''' Represents a stack that assists in undoing previous 'undo' and 'redo' operations on the UndoStack
''' itself.  The UndoStack uses practices that allow for undoing and redoing operations such that through
''' this process no new operations are added to the UndoStack and no operations are removed.  If an
''' undo or redo process is canceled part way through, then the UndoStack is left in an unstable state.
''' An UndoOnCancelStack is used to return the UndoStack to a stable state in the event a cancel
''' occurs in the middle of an undo or redo process.
''' </summary>
''' <remarks>
''' To use, The <see cref="UndoStack" /> property should be set to the UndoStack on which undo cancel 
''' operations can be applied.
''' </remarks>
Public Class UndoOnCancelStack
  Inherits Progress.BasicProgressMonitorable

#Region " Properties "

  ''' <summary>
  ''' Gets or sets the <see cref="UndoStack"/> to which undo and redo cancel operations should
  ''' be tracked.
  ''' </summary>
  ''' <remarks>
  ''' When set, the <see cref="UndoOnCancelStack"/> clears all entries to cancel undoable operations.
  ''' </remarks>
  Public Property UndoStack As UndoStack
    Get
      Return myUndoStack
    End Get
    Set(value As UndoStack)
      ' Assigning the same stack keeps pending entries. A different stack clears them first,
      ' because entries refer to the old stack's steps.
      If value Is myUndoStack Then
        Return
      End If
      Clear()
      myUndoStack = value
    End Set
  End Property

  Private WithEvents myUndoStack As UndoStack

#Region " Public Stack Properties "

  ''' <summary>
  ''' Gets the number of elements currently contained in this UndoOnCancelStack.
  ''' </summary>
  Public ReadOnly Property Count As Integer
    Get
      Return _guts.Count
    End Get
  End Property

#End Region

#End Region

#Region " Public Stack Methods "

  ''' <summary>
  ''' Removes all pending cancel operations.
  ''' </summary>
  Public Sub Clear()
    _guts.Clear()
    ' Max tracks the entry count, so every change to the count raises OnMaxChanged.
    OnMaxChanged()
  End Sub

#Region " Public Push/Pop methods "

  ''' <summary>
  ''' Pushes an UndoOnCancelStack.Entry to this stack.
  ''' </summary>
  Public Sub Push(e As Entry)
    _guts.Push(e)
    OnMaxChanged()
  End Sub

  ''' <summary>
  ''' Pushes a new Entry onto this stack.
  ''' </summary>
  ''' <param name="undoable">The <see cref="IUndoable"/> that, when undone or redone, will need to
  ''' be completed the <paramref name="forUndo"/> value times.</param>
  ''' <param name="forUndo">Indicates whether the Entry will need to be undone or redone.</param>
  Public Sub Push(undoable As IUndoable, forUndo As Boolean)
    Push(New Entry(undoable, forUndo))
  End Sub

  ''' <summary>
  ''' Pops the most recently added Entry from the stack and returns it to the caller.
  ''' </summary>
  Public Function Pop() As Entry
    Dim retVal As Entry = _guts.Pop()
    OnMaxChanged()
    Return retVal
  End Function

  ''' <summary>
  ''' Retrieves the most recently added Entry object on this stack.
  ''' </summary>
  Public Function Peek() As Entry
    Return _guts.Peek()
  End Function

#End Region

#End Region

#Region " Rollback "

  ''' <summary>
  ''' Returns a Progress value from 1 to the number of entries that existed when this method was
  ''' called.
  ''' </summary>
  Public Overrides ReadOnly Property Max As Double
    Get
      If _rollbackMax >= 0 Then Return _rollbackMax
      Return _guts.Count
    End Get
  End Property

  Private _rollbackMax As Integer = -1

  ''' <summary>
  ''' Setting a WithEvents field to Nothing also unhooks its Handles methods, so no further
  ''' entries are recorded.
  ''' </summary>
  Public Sub Detach()
    Clear()
    myUndoStack = Nothing
  End Sub

  ''' <summary>
  ''' This method performs an undo/redo on the UndoStack in order to bring the UndoStack back to
  ''' the state it was before an UndoableUndoStack was begun.
  ''' </summary>
  ''' <returns>A ReadOnlyCollection of IUndoable objects that did not 'undo-roll-back' correctly.</returns>
  Public Function Rollback() As Collections.IReadOnlyCollection(Of IUndoable)
    Dim retVal As New Collections.LinkedList(Of IUndoable)
    ' Progress starts at 0 and rises by one per popped entry. With 5 entries, after 2 pops it is
    ' 5 - 3 = 2.
    _rollbackMax = _guts.Count
    OnMaxChanged()
    SetCurrent(0, Nothing, True)
    Dim stack As UndoStack = myUndoStack
    Dim initCount As Integer = _guts.Count
    Try
    ' Entries replay newest first, so the most recent change is reversed before the older ones.
    While _guts.Count > 0
      Dim e As Entry = _guts.Pop()
      Dim undoble As IUndoable = e.Undoable
      Dim succ As Boolean = False
      If e.IsUndo Then
        ' With no stack attached, the undoable is undone directly.
        If stack Is Nothing Then
          succ = undoble.Undo()
        Else
          ' With a stack attached, the entry must be the stack's next step, or an exception is
          ' thrown before anything changes.
          If undoble IsNot stack.NextForUndo Then
            Throw New ApplicationError("The cancel stack is not in sync with its " & _
              "corresponding undo stack.  Detected while undoing """ & undoble.Description & _
              """ but expecting to undo """ & stack.NextForUndo.Description & _
              """.")
          End If
          ' AfterUndo is unhooked around the call so this rollback undo is not recorded as a new
          ' entry.
          RemoveHandler stack.AfterUndo, AddressOf myUndoStack_AfterUndo
          succ = stack.Undo()
          AddHandler stack.AfterUndo, AddressOf myUndoStack_AfterUndo
        End If
      Else
        If stack Is Nothing Then
          succ = undoble.Redo()
        Else
          If undoble IsNot stack.NextForRedo Then
            Throw New ApplicationError("The cancel stack is not in sync with its " & _
              "corresponding undo stack.  Detected while redoing """ & undoble.Description & _
              """ but expecting to redo """ & stack.NextForRedo.Description & _
              """.")
          End If
          ' Likewise AfterRedo is unhooked, so this rollback redo is not recorded as a new undo
          ' entry that the loop would then undo again.
          RemoveHandler stack.AfterRedo, AddressOf myUndoStack_UndoableAdded
          succ = stack.Redo()
          AddHandler stack.AfterRedo, AddressOf myUndoStack_UndoableAdded
        End If
      End If

      ' Failures are collected rather than stopping the loop, so the remaining entries still
      ' roll back.
      If Not succ Then retVal.AddLast(undoble)
      SetCurrent(initCount - _guts.Count, Nothing, True) 'using a subtraction of initial-final useful for nested progress
    End While
    Finally
      _rollbackMax = -1
      OnMaxChanged()
    End Try

    Return retVal
  End Function

#End Region

#Region " Undo-Stack Event Handlers "

  ''' <summary>
  ''' An undo is cancelled by redoing it. If the top entry is the same undoable marked for undo,
  ''' the two cancel and the top is popped instead.
  ''' </summary>
  Private Sub myUndoStack_AfterUndo(stack As UndoStack, e As UndoableEventArgs) _
    Handles myUndoStack.AfterUndo
    Dim newEntry As New Entry(e.Undoable, False)
    If _guts.Count = 0 Then
      _guts.Push(newEntry)
      'the next two handlers test to also account for the possibility that one
      'undo causes a rescind to occur just before the undo of that rescind.  In this
      'case, the two will cancel.
    ElseIf IsOppositeOperation(_guts.Peek(), newEntry) Then
      _guts.Pop()
    Else
      _guts.Push(newEntry)
    End If
  End Sub

  ''' <summary>
  ''' Only the top entry is compared; a rescinded undoable found there is dropped.
  ''' </summary>
  Private Sub myUndoStack_UndoRescinded(who As UndoStack, e As UndoableEventArgs) Handles myUndoStack.UndoRescinded
    ''this could happen if a rescind happens just after an undo.  These two operations cancel.
    If _guts.Count = 0 Then Return
    If e.Undoable Is _guts.Peek().Undoable Then
      'we can discard the 'redo' from the top of the stack because we should 
      'never cancel from an undo/redo, so the only place we could find the
      'rescinded undoable is at the top.
      _guts.Pop()
    End If
  End Sub

  ''' <summary>
  ''' A newly added or redone step is cancelled by undoing it, so an undo entry is recorded.
  ''' </summary>
  Private Sub myUndoStack_UndoableAdded(who As UndoStack, e As UndoableEventArgs) _
    Handles myUndoStack.UndoableAdded, myUndoStack.AfterRedo
    AddCancelOpIf(e.Undoable, True)
  End Sub

  ''' <summary>
  ''' When a new operation is added to the UndoStack, we store an operation that we can undo to 
  ''' get back to where we started.
  ''' </summary>
  Private Function AddCancelOpIf(undoable As IUndoable, undo As Boolean) As Boolean
    ' Returns False when the new entry cancelled the top entry instead of being pushed.
    Dim e As New Entry(undoable, undo)
    If _guts.Count = 0 Then
      _guts.Push(e)
      Return True
    Else
      Dim cancel As Boolean = IsOppositeOperation(_guts.Peek(), e)
      If Not cancel Then
        _guts.Push(e)
      Else
        ' if cancel is true, the opposite operation was added,
        'like an undo canceling out a redo
        _guts.Pop()
      End If
      Return Not cancel
    End If
  End Function

  ''' <summary>
  ''' Opposite means the same undoable instance in the other direction.
  ''' </summary>
  Private Function IsOppositeOperation(ent1 As Entry, ent2 As Entry) As Boolean
    Return ent1.Undoable Is ent2.Undoable AndAlso ent1.IsUndo <> ent2.IsUndo
  End Function

  Private Function IsOppositeOperation(ent1 As Entry, undoable As IUndoable, undo As Boolean) As Boolean
    Return ent1.Undoable Is undoable AndAlso ent1.IsUndo <> undo
  End Function

#End Region

#Region " Constructor "

  Public Sub New(stack As UndoStack)
    ' Assigning the WithEvents field hooks the handlers directly; no Clear is needed since the
    ' stack starts empty.
    MyBase.New(0, 1, 0, True)
    myUndoStack = stack
  End Sub

#End Region

  ''' <summary>
  ''' Names an undoable and whether rollback must undo it (True) or redo it (False).
  ''' </summary>
  Public Class Entry
    Public Sub New(undoable As IUndoable, forUndo As Boolean)
      Me.Undoable = undoable
      Me.IsUndo = forUndo
    End Sub

    Public ReadOnly Property Undoable As IUndoable
    Public ReadOnly Property IsUndo As Boolean
  End Class

  Private _guts As New Common.Collections.Stack(Of Entry)

End Class
