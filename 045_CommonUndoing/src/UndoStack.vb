' Keeps an undo history as two stacks of IUndoable items: Push records a new item on the undo
' stack and clears the redo stack, and Undo and Redo move the next item from one stack to the
' other only when the item's own Undo or Redo reports success. During Push, Undo and Redo, Enabled
' is set False and InTransaction True, so any Push, Undo or Redo that handlers or items start
' meanwhile is refused. The Try methods stop at the first failure, while the Forced methods
' rescind each item that fails and return those items. Events report every change to both stacks.
Imports Common.Collections

Public Class UndoStack
    Public Delegate Sub UndoableEventHandler(sender As UndoStack, args As UndoableEventArgs)

    Public Event Changed(sender As UndoStack, args As EventArgs)
    Public Event BeforeUndo As UndoableEventHandler
    Public Event AfterUndo As UndoableEventHandler
    Public Event BeforeRedo As UndoableEventHandler
    Public Event AfterRedo As UndoableEventHandler
    Public Event UndoableAdded As UndoableEventHandler
    Public Event UndoRescinded As UndoableEventHandler
    Public Event RedoRescinded As UndoableEventHandler
    Public Event RedoStackCleared(sender As UndoStack, args As EventArgs)


    Private ReadOnly _undos As New Stack(Of IUndoable)(100)
    Private ReadOnly _redos As New Stack(Of IUndoable)(100)
    ''' <summary>
    ''' True only while Push or Do is running; the finally blocks always reset it.
    ''' </summary>
    Private _inTrans As Boolean = False

    Public Sub New()
        Enabled = True
    End Sub

    ''' <summary>
    ''' Besides being set by callers, this doubles as the reentrancy guard: Push and Do set it False
    ''' during their work and set it back to True in Finally, even if a caller had set it False from
    ''' inside a handler.
    ''' </summary>
    Public Property Enabled As Boolean

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return _inTrans
        End Get
    End Property

    ''' <summary>
    ''' Pushes a newly undoable operation onto the undo stack. Returns success
    ''' </summary>
    ''' <param name="item">The operation to push.</param>
    ''' <returns>success</returns>
    Public Function Push(item As IUndoable) As Boolean
        ' IsStacked stops one item from being on the stacks twice; ClearStack and Rescind reset it
        ' so the item can be pushed again.
        If Not Enabled OrElse item.IsStacked Then
            Return False
        End If
        _inTrans = True
        Enabled = False
        Try
            ' A new action makes the redo history invalid, so the redo stack is emptied before the
            ' push.
            ClearStack(_redos)
            _undos.Push(item)
            item.IsStacked = True
        Finally
            _inTrans = False
            Enabled = True
        End Try
        ' These events are raised after Finally, so handlers see Enabled restored and may push or
        ' undo.
        RaiseEvent UndoableAdded(Me, New UndoableEventArgs(item))
        RaiseEvent Changed(Me, EventArgs.Empty)
        Return True
    End Function
    Public Function Undo() As Boolean
        ' BeforeUndoEvent and AfterUndoEvent are the hidden delegate fields behind the events;
        ' they are Nothing when no handler is attached, and Do checks for that.
        Return [Do](_undos, _redos, Function() CanUndo(), Function(u) u.Undo(), BeforeUndoEvent, AfterUndoEvent)
    End Function
    Public Function Redo() As Boolean
        Return [Do](_redos, _undos, Function() CanRedo(), Function(u) u.Redo(), BeforeRedoEvent, AfterRedoEvent)
    End Function


    Public ReadOnly Property Undos As IReadOnlyStack(Of IUndoable)
        Get
            Return _undos
        End Get
    End Property
    Public ReadOnly Property Redos As IReadOnlyStack(Of IUndoable)
        Get
            Return _redos
        End Get
    End Property

    Public Sub Merge(ByVal other As UndoStack)
        If Not Enabled Then Exit Sub
        If other.Undos.Count > 0 OrElse other.Redos.Count > 0 Then
            ' Since we are going to take on the other's undos....we need to make sure that all our redos
            ' are cleared...otherwise we may end up messing things up as we force over on :the info in
            ' these undos.
            ClearRedos()
        Else
            Return
        End If
        ' The lists are copied before the other stack is cleared, because clearing resets
        ' IsStacked, which Push needs to be False.
        Dim otherUndos = New List(Of IUndoable)(other.Undos)
        Dim otherRedos = New List(Of IUndoable)(other.Redos)
        other.ClearRedos()
        other.ClearUndos()
        ' Walking backwards pushes the list's first element last, so it ends on top here: a list
        ' [c, b, a] is pushed as a, b, c, leaving c next to undo.
        For i = otherUndos.Count - 1 To 0 Step -1
            Push(otherUndos(i))
        Next

        For i = otherRedos.Count - 1 To 0 Step -1
            ' The redos are pushed directly because Push would clear the redo stack again.
            _redos.Push(otherRedos(i))
            otherRedos(i).IsStacked = True
        Next
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Public Function TryUndoUntil(until As IUndoable) As Boolean
        If Not Enabled Then Return False
        Dim canContinue As Boolean = True
        Dim found As Boolean = False
        While canContinue
            Dim nxtu As IUndoable = NextForUndo()
            If nxtu Is Nothing Then
                ' someone cleared stack
                Exit While
            End If
            ' The check below comes after the undo, so the until item is itself undone.
            canContinue = canContinue And Undo()
            If nxtu Is until Then
                found = True
                Exit While
            End If
        End While
        ' True only if until was reached and every undo succeeded; for example, stack [x, until,
        ' y] with x failing returns False, and with until not on the stack everything is undone
        ' and False is returned.
        Return If(canContinue, found, False)
    End Function
    Public Function TryUndoAll() As Boolean
        If Not Enabled Then Return False
        Dim canContinue As Boolean = True
        ' An empty stack returns True at once; a failed undo stops the loop with the failed item
        ' still on top.
        While canContinue AndAlso NextForUndo() IsNot Nothing
            canContinue = canContinue And Undo()
        End While
        Return canContinue
    End Function
    Public Function TryRedoUntil(until As IUndoable) As Boolean
        If Not Enabled Then Return False
        Dim canContinue As Boolean = True
        Dim found As Boolean = False
        While canContinue
            Dim nxtr As IUndoable = NextForRedo()
            If nxtr Is Nothing Then
                ' someone cleared stack
                Exit While
            End If
            canContinue = canContinue And Redo()
            If nxtr Is until Then
                found = True
                Exit While
            End If
        End While
        Return If(canContinue, found, False)
    End Function
    Public Function TryRedoAll() As Boolean
        If Not Enabled Then Return False
        Dim canContinue As Boolean = True
        While canContinue AndAlso NextForRedo() IsNot Nothing
            canContinue = canContinue And Redo()
        End While
        Return canContinue
    End Function
    Public Function ForcedUndoUntil(ByVal until As IUndoable) As IReadOnlyCollection(Of IUndoable)
        Dim ret = New LinkedList(Of IUndoable)()
        If Not Enabled Then Return ret
        Dim nxtu As IUndoable = NextForUndo()
        While nxtu IsNot Nothing
            ' A failed Undo leaves the item on top, so RescindUndo pops exactly that item; this
            ' lets the loop go on to the one beneath it.
            If Not Undo() Then
                ret.AddLast(RescindUndo())
            End If
            ' The until item counts as reached even when it failed and was rescinded.
            If nxtu Is until Then
                Exit While
            End If
            nxtu = NextForUndo()
        End While
        Return ret
    End Function
    Public Function ForcedUndoAll() As IReadOnlyCollection(Of IUndoable)
        If Not Enabled Then Return New List(Of IUndoable)()
        ' Items are returned in the order they failed, most recent first.
        Dim ret = New List(Of IUndoable)(_undos.Count)
        Dim nxtu As IUndoable = NextForUndo()
        While nxtu IsNot Nothing
            If Not Undo() Then
                ret.Add(RescindUndo())
            End If
            nxtu = NextForUndo()
        End While
        Return ret
    End Function
    Public Function ForcedRedoUntil(until As IUndoable) As IReadOnlyCollection(Of IUndoable)
        If Not Enabled Then Return New List(Of IUndoable)()
        Dim ret = New List(Of IUndoable)(_undos.Count)
        Dim nxtr As IUndoable = NextForRedo()
        While nxtr IsNot Nothing
            ' As with undos, a failed redo is popped off the redo stack and returned instead of
            ' blocking the rest.
            If Not Redo() Then
                ret.Add(RescindRedo())
            End If
            If nxtr Is until Then
                Exit While
            End If
            nxtr = NextForRedo()
        End While
        Return ret
    End Function
    Public Function ForcedRedoAll() As IReadOnlyCollection(Of IUndoable)
        If Not Enabled Then Return New List(Of IUndoable)()
        Dim ret = New List(Of IUndoable)(_undos.Count)
        Dim nxtr As IUndoable = NextForRedo()
        While nxtr IsNot Nothing
            If Not Redo() Then
                ret.Add(RescindRedo())
            End If
            nxtr = NextForRedo()
        End While
        Return ret
    End Function

    Public Function RescindUndo() As IUndoable
        Return Rescind(_undos, UndoRescindedEvent)
    End Function
    Public Function RescindRedo() As IUndoable
        Return Rescind(_redos, RedoRescindedEvent)
    End Function
    Public Function NextForUndo() As IUndoable
        Return [Next](_undos)
    End Function
    Public Function NextForRedo() As IUndoable
        Return [Next](_redos)
    End Function
    ''' <summary>
    ''' Returns False while a Push or Do is in progress, because Enabled is False then.
    ''' </summary>
    Public Function CanUndo() As Boolean
        If Not Enabled Then Return False
        Dim item = NextForUndo()
        Return item IsNot Nothing AndAlso item.CanUndo
    End Function
    Public Function CanRedo() As Boolean
        If Not Enabled Then Return False
        Dim item = NextForRedo()
        Return item IsNot Nothing AndAlso item.CanRedo
    End Function
    Public Sub ClearRedos()
        ClearStack(_redos)
    End Sub
    Public Sub ClearUndos()
        ClearStack(_undos)
    End Sub
    Protected Sub ClearStack(stack As Stack(Of IUndoable))
        ' An empty stack raises no events.
        If stack.Count = 0 Then Exit Sub
        For Each item In stack
            ' No need to save the tracking info for them again...they
            ' will never be undone now.
            item.IsStacked = False
        Next
        stack.Clear()
        ' Only clearing the redo stack raises RedoStackCleared; both stacks raise Changed.
        If stack Is _redos Then RaiseEvent RedoStackCleared(Me, EventArgs.Empty)
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

#Region "Implementation"
    Private Function [Next](inStack As Stack(Of IUndoable)) As IUndoable
        ' Do relies on this returning the same element that Pop removes, so that the item moved is
        ' the item that was checked.
        Return Collections.UtilFuncs.First(inStack)
    End Function

    Private Function Rescind(fromStack As Stack(Of IUndoable), rescindEvt As UndoableEventHandler) As IUndoable
        ' Returns Nothing when disabled or empty; the popped item gets IsStacked False so it can
        ' be pushed again later.
        If Not Enabled OrElse fromStack.Count = 0 Then Return Nothing

        Dim lastItem = fromStack.Pop()
        If lastItem Is Nothing Then Return Nothing
        lastItem.IsStacked = False
        If rescindEvt IsNot Nothing Then rescindEvt.Invoke(Me, New UndoableEventArgs(lastItem))
        RaiseEvent Changed(Me, EventArgs.Empty)
        Return lastItem
    End Function

    Private Function [Do](fromStack As Stack(Of IUndoable), toStack As Stack(Of IUndoable), canFunc As Func(Of Boolean), doFunc As Func(Of IUndoable, Boolean),
        beforeDoEvt As UndoableEventHandler, afterDoEvt As UndoableEventHandler) As Boolean
        ' canFunc checks the next item's own CanUndo or CanRedo before anything changes.
        If Not Enabled OrElse Not canFunc() Then Return False
        _inTrans = True
        Enabled = False

        Try
            Dim undoable = [Next](fromStack)
            If undoable Is Nothing Then Return False
            ' The event arguments are only built when a before or after handler is attached.
            Dim args As UndoableEventArgs = If(beforeDoEvt IsNot Nothing OrElse afterDoEvt IsNot Nothing, New UndoableEventArgs(undoable), Nothing)
            If beforeDoEvt IsNot Nothing Then beforeDoEvt.Invoke(Me, args)
            ' The before handler has already run even if doFunc fails; on failure the item stays
            ' on its stack and no after or Changed event is raised.
            If doFunc(undoable) Then
                ' The push onto the target stack comes before the pop from the source stack, and
                ' the item keeps IsStacked True.
                toStack.Push(undoable)
                fromStack.Pop()

                If afterDoEvt IsNot Nothing Then afterDoEvt.Invoke(Me, args)
                RaiseEvent Changed(Me, EventArgs.Empty)
                Return True
            End If
        Finally
            _inTrans = False
            Enabled = True
        End Try
        Return False
    End Function
#End Region
End Class


''' <summary>
''' Carries the undoable item an event refers to; the copy constructor takes the same item reference
''' from another instance, and the optional parameter leaves Undoable as Nothing when omitted.
''' </summary>
Public Class UndoableEventArgs
    Inherits EventArgs
    Public ReadOnly Property Undoable() As IUndoable
    Public Sub New(Optional ByVal undoable As IUndoable = Nothing)
        Me.Undoable = undoable
    End Sub

    Public Sub New(ByVal copy As UndoableEventArgs)
        Undoable = copy.Undoable
    End Sub
End Class
