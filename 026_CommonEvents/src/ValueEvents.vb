Imports Common.Undoing
Imports Common.Logging

#Region " Single value events and Result value event "

''' <summary>
''' EventArgs used a value was modified. 
''' </summary>
''' <typeparam name="T">The type of the Value that was taking place.</typeparam>
Public Class SingleValueEventArgs(Of T) : Inherits EventArgs

  ''' <summary> Generates a Copy of the given SingleValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new SingleValueEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As SingleValueEventArgs(Of DT)
  ) As SingleValueEventArgs(Of T)
    ' Only the value is copied. DT As T allows widening, for example args of String becoming
    ' args of Object.
    Return New SingleValueEventArgs(Of T)(copy.Value)
  End Function ' MakeCopy ( SingleValueEventArgs ) As SingleValueEventArgs

  ''' <summary>
  ''' The value of the parent attribute changed, causing this to change.
  ''' In other words, the Value that the dependent value got changed too.
  ''' </summary>
  Private _Value As T

  ''' <summary>
  ''' Provides access to the old value that we're modifying.  As well as
  ''' the new value from the parent caused this modification.
  ''' </summary>
  Public ReadOnly Property Value() As T
    Get
      ' Fixed at construction, so every handler of one raise sees the same value.
      Return _Value
    End Get
  End Property ' Value()

  ''' <summary>
  ''' Constructor without a value for the event
  ''' </summary>
  Public Sub New()
    ' nothing to do...
  End Sub ' SingleValueEventArgs

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="value">The value being changed</param>
  Public Sub New(ByVal value As T)
    ' Handlers cannot replace this value; the args carry it one way only.
    _Value = value
  End Sub ' New ( T )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the value from</param>
  Public Sub New(ByVal copy As SingleValueEventArgs(Of T))
    ' A derived instance can be passed here; only the value survives the copy.
    _Value = copy.Value
  End Sub ' New ( SingleValueEventArgs(Of T) )

End Class ' SingleValueEventArgs

#End Region  ' Single value events and Result value event

''' <summary>
''' A class based event args (@Cancel) that also contains a value.  This is used to determine
''' if an event should be stopped and to get a value (a result) from the event handlers.
''' </summary>
''' <typeparam name="T">The type of the Value that was taking place.</typeparam>
Public Class SingleValueCancelEventArgs(Of T) : Inherits ReasonedCancelEventArgs
  ''' <summary> The accumulated value </summary>
  Private _Value As T

  ''' <summary> Generates a Copy of the given SingleValueCancelEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new SingleValueCancelEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As SingleValueCancelEventArgs(Of DT)
  ) As SingleValueCancelEventArgs(Of T)
    ' Only the value carries over. Context becomes empty, Cancel starts False, and the source's
    ' log is not shared.
    Return New SingleValueCancelEventArgs(Of T)(copy.Value, "", False)
  End Function ' MakeCopy ( SingleValueCancelEventArgs ) As SingleValueCancelEventArgs

  Public Sub New(Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
    ' Value stays at the default of T.
    MyBase.New((context), initCanceled)
  End Sub

  ''' <summary>
  ''' Constructor that takes the value for the event and passes the canceled state on.
  ''' </summary>
  ''' <param name="value">The value being changed</param>
  Public Sub New(ByVal value As T, Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
    MyBase.New(context, initCanceled)
    ' Context, cancel state and value are all set; the log stays Nothing until first use.
    _Value = value
  End Sub

  Public Sub New(ByVal l As Log, Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
    ' Value stays at the default of T while the given log is shared.
    MyBase.New(l, context, initCanceled)
  End Sub

  Public Sub New(ByVal value As T, ByVal l As Log, Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
    MyBase.New(l, context, initCanceled)
    ' The log is shared by reference, so reasons added here show in the caller's log.
    _Value = value
  End Sub

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the value from</param>
  Public Sub New(ByVal copy As SingleValueCancelEventArgs(Of T))
    ' Copies Cancel and Context and shares the reason log along with the value.
    MyBase.New(copy)
    _Value = copy.Value
  End Sub

  Public Property Value() As T
    Get
      ' Handlers can read the value and may store a result in it for the raiser.
      Return _Value
    End Get
    Set(ByVal value As T)
      _Value = value
    End Set
  End Property
End Class

#Region " UndoPack and Single Value With Undos combined event "

''' <summary>
''' Provides a standard construct for Event Args objects for classes 
''' that wish to allow others to modify them and the level of undo-ness 
''' they desire.
''' </summary>
Public Class UndoPackEventArgs : Inherits EventArgs

  ''' <summary>
  ''' The set of Undoable actions that were generated by another.
  ''' </summary>
  Private _UndoPack As IUndoPack

  ''' <summary>
  ''' The set of Undoable actions that were generated by another.
  ''' </summary>
  Public ReadOnly Property UndoPack() As IUndoPack
    Get
      ' None of the constructors leave this Nothing, so handlers can add undo actions without
      ' checking.
      Return _UndoPack
    End Get
  End Property

  ''' <summary>
  ''' Constructor that creates an Undo pack if another object 
  ''' is hooked onto this objects event they will have an undo
  ''' pack to store their undo in.
  ''' </summary>
  Public Sub New(Optional ByVal undoDesc As String = "")
    ' Each args gets a fresh pack, and all handlers of one raise add to that same pack.
    _UndoPack = New UndoPack(undoDesc)
  End Sub ' New

  ''' <summary>
  ''' Constructor that creates an Undo pack if another object 
  ''' is hooked onto this objects event they will have an undo
  ''' pack to store their undo in.
  ''' </summary>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal undos As IUndoPack)
    _UndoPack = undos
    ' A Nothing pack is replaced by one with an empty description, so callers may pass Nothing.
    If UndoPack Is Nothing Then
      _UndoPack = New UndoPack("")
    End If
  End Sub ' New

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the value from</param>
  Public Sub New(ByVal copy As UndoPackEventArgs)
    ' The pack reference is shared, so undo actions added through either args land in the same
    ' pack.
    _UndoPack = copy.UndoPack
  End Sub
End Class ' UndoPackEventArgs

''' <summary>
''' EventArgs used a value was modified. 
''' </summary>
''' <typeparam name="T">The type of the Value that was taking place.</typeparam>
Public Class SingleValueWithUndoEventArgs(Of T) : Inherits UndoPackEventArgs
  ''' <summary>
  ''' The value of the parent attribute changed, causing this to change.
  ''' In other words, the Value that the dependent value got changed too.
  ''' </summary>
  Private _Value As T

  ''' <summary> Generates a Copy of the given SingleValueWithUndoEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new SingleValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As SingleValueWithUndoEventArgs(Of DT)
  ) As SingleValueWithUndoEventArgs(Of T)
    ' Shares the source's undo pack along with the value.
    Return New SingleValueWithUndoEventArgs(Of T)(copy.Value, copy.UndoPack)
  End Function ' MakeCopy ( SingleValueWithUndoEventArgs ) As SingleValueWithUndoEventArgs

  ''' <summary> Generates a Copy of the given SingleValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <param name="undos">The undo pack to add in with the value </param>
  ''' <returns>A new SingleValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This converts from a SingleValueEventArgs(DT) to a SingleValueWithUndoEventArgs(T).</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As SingleValueEventArgs(Of DT), ByVal undos As IUndoPack
  ) As SingleValueWithUndoEventArgs(Of T)
    ' A Nothing undos is replaced by a fresh empty pack in the base constructor.
    Return New SingleValueWithUndoEventArgs(Of T)(copy.Value, undos)
  End Function ' MakeCopy ( SingleValueEventArgs, IUndoPack ) As SingleValueWithUndoEventArgs

  ''' <summary>
  ''' Provides access to the old value that we're modifying.  As well as
  ''' the new value from the parent caused this modification.
  ''' </summary>
  Public ReadOnly Property Value() As T
    Get
      Return _Value
    End Get
  End Property

  Public Sub New(Optional ByVal undoDesc As String = "")
    ' Value stays at the default of T.
    MyBase.New(undoDesc)
  End Sub

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="value">The value being changed</param>
  Public Sub New(ByVal value As T, Optional ByVal undoDesc As String = "")
    MyBase.New(undoDesc)
    ' The pack is new here, so it holds no actions from earlier events.
    _Value = value
  End Sub

  Public Sub New(ByVal undos As IUndoPack)
    ' Value stays at the default of T; a Nothing pack is replaced by a new one.
    MyBase.New(undos)
  End Sub

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="value">The value being changed</param>
  Public Sub New(ByVal value As T, ByVal undos As IUndoPack)
    MyBase.New(undos)
    _Value = value
  End Sub

  Public Sub New(ByVal copy As SingleValueCancelEventArgs(Of T), Optional ByVal undoDesc As String = "")
    MyBase.New(undoDesc)
    ' Only the value is taken. The source's Cancel state, Context and reason log are dropped,
    ' and a new pack is created.
    _Value = copy.Value
  End Sub

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal copy As SingleValueCancelEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(undos)
    ' Only the value is taken from the source. The given pack is used, or a new one when it is
    ' Nothing.
    _Value = copy.Value
  End Sub

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the value from</param>
  Public Sub New(ByVal copy As SingleValueWithUndoEventArgs(Of T))
    MyBase.New(copy)
    ' Shares the source's pack, so undo actions land in one place for both args.
    _Value = copy.Value
  End Sub
End Class ' SingleValueWithUndoEventArgs

#End Region  ' UndoPack and Single Value With Undos combined event
