Imports Common.Undoing

#Region " ModifiedValueEventArgs "

''' <summary>
''' EventArgs used to indicate that a value was changed.
''' </summary>
''' <typeparam name="T">The type of the value that was changed.</typeparam>
Public Class ModifiedValueEventArgs(Of T) : Inherits EventArgs

  ''' <summary> Generates a Copy of the given ModifiedValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedValueEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedValueEventArgs(Of DT)
  ) As ModifiedValueEventArgs(Of T)
    Return New ModifiedValueEventArgs(Of T)(copy.OldValue, copy.NewValue)
  End Function ' MakeCopy ( ModifiedValueEventArgs ) As ModifiedValueEventArgs

  ''' <summary> The value before the change </summary>
  Private _OldValue As T
  ''' <summary> The value after the change </summary>
  Private _NewValue As T

  ''' <summary> The value before the change </summary>
  Public ReadOnly Property OldValue() As T
    Get
      Return _OldValue
    End Get
  End Property ' OldValue

  ''' <summary> The value after the change </summary>
  Public ReadOnly Property NewValue() As T
    Get
      Return _NewValue
    End Get
  End Property ' NewValue

  ''' <summary>
  ''' Constructor that takes the values before and after the change.
  ''' </summary>
  ''' <param name="oldVal">The value before the change</param>
  ''' <param name="newVal">The value after the change</param>
  Public Sub New(ByVal oldVal As T, ByVal newVal As T)
    _OldValue = oldVal
    _NewValue = newVal
  End Sub ' New ( T, T )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedValueEventArgs(Of T))
    _OldValue = copy.OldValue
    _NewValue = copy.NewValue
  End Sub ' New ( ModifiedValueEventArgs(T) )

End Class ' ModifiedValueEventArgs

#End Region  ' ModifiedValueEventArgs

#Region " ModifiedValueWithUndoEventArgs "

''' <summary>
''' EventArgs used to indicate that a value was changed, along with the undo pack that holds the
''' undo of that change.  Listeners add the undo of whatever they do in response to the same pack.
''' </summary>
''' <typeparam name="T">The type of the value that was changed.</typeparam>
Public Class ModifiedValueWithUndoEventArgs(Of T) : Inherits UndoPackEventArgs

  ''' <summary> Generates a Copy of the given ModifiedValueWithUndoEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedValueWithUndoEventArgs(Of DT)
  ) As ModifiedValueWithUndoEventArgs(Of T)
    ' Shares the source's undo pack along with the values.
    Return New ModifiedValueWithUndoEventArgs(Of T)(copy.OldValue, copy.NewValue, copy.UndoPack)
  End Function ' MakeCopy ( ModifiedValueWithUndoEventArgs ) As ModifiedValueWithUndoEventArgs

  ''' <summary> Generates a Copy of the given ModifiedValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <param name="undos">The undo pack to add in with the values </param>
  ''' <returns>A new ModifiedValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This converts from a ModifiedValueEventArgs(DT) to a ModifiedValueWithUndoEventArgs(T).</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedValueEventArgs(Of DT), ByVal undos As IUndoPack
  ) As ModifiedValueWithUndoEventArgs(Of T)
    Return New ModifiedValueWithUndoEventArgs(Of T)(copy.OldValue, copy.NewValue, undos)
  End Function ' MakeCopy ( ModifiedValueEventArgs, IUndoPack ) As ModifiedValueWithUndoEventArgs

  ''' <summary> The value before the change </summary>
  Private _OldValue As T
  ''' <summary> The value after the change </summary>
  Private _NewValue As T

  ''' <summary> The value before the change </summary>
  Public ReadOnly Property OldValue() As T
    Get
      Return _OldValue
    End Get
  End Property ' OldValue

  ''' <summary> The value after the change </summary>
  Public ReadOnly Property NewValue() As T
    Get
      Return _NewValue
    End Get
  End Property ' NewValue

  ''' <summary>
  ''' Constructor that takes the values before and after the change and the undo pack.
  ''' </summary>
  ''' <param name="oldVal">The value before the change</param>
  ''' <param name="newVal">The value after the change</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal oldVal As T, ByVal newVal As T, ByVal undos As IUndoPack)
    ' A Nothing pack is replaced by a new one in the base constructor.
    MyBase.New(undos)
    _OldValue = oldVal
    _NewValue = newVal
  End Sub ' New ( T, T, IUndoPack )

  ''' <summary>
  ''' Adds the undo pack to the args of a completed change.
  ''' </summary>
  ''' <param name="args">The change that took place</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifiedValueEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(undos)
    _OldValue = args.OldValue
    _NewValue = args.NewValue
  End Sub ' New ( ModifiedValueEventArgs(T), IUndoPack )

  ''' <summary>
  ''' Builds the args of a completed change from the args that announced it.
  ''' </summary>
  ''' <param name="args">The args of the change before it took place; its current value
  ''' becomes the old value.</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifyingValueEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(undos)
    _OldValue = args.CurrentValue
    _NewValue = args.NewValue
  End Sub ' New ( ModifyingValueEventArgs(T), IUndoPack )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedValueWithUndoEventArgs(Of T))
    ' Shares the source's pack, so undo actions land in one place for both args.
    MyBase.New(copy)
    _OldValue = copy.OldValue
    _NewValue = copy.NewValue
  End Sub ' New ( ModifiedValueWithUndoEventArgs(T) )

End Class ' ModifiedValueWithUndoEventArgs

#End Region  ' ModifiedValueWithUndoEventArgs

#Region " ModifiedValueEventArgs bound to same type as list event "

''' <summary>
''' EventArgs used to indicate that an Item in a list was replaced with a new one.
''' </summary>
''' <typeparam name="T">The type of the Item that was replaced.</typeparam>
Public Class ModifiedListValueEventArgs(Of T)
  Inherits ModifiedValueEventArgs(Of T)

  ''' <summary> Generates a Copy of the given ModifiedListValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedListValueEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListValueEventArgs(Of DT)
  ) As ModifiedListValueEventArgs(Of T)
    Return New ModifiedListValueEventArgs(Of T)(copy.Index, copy.OldValue, copy.NewValue)
  End Function ' MakeCopy ( ModifiedListValueEventArgs ) As ModifiedListValueEventArgs

  ''' <summary> The element in the list that was replaced </summary>
  Private _Index As Integer

  ''' <summary> What element in the list was set? </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary>
  ''' Constructor that takes the index and the values before and after the change.
  ''' </summary>
  ''' <param name="index">What element of the list was replaced</param>
  ''' <param name="oldVal">The item before the change</param>
  ''' <param name="newVal">The item after the change</param>
  Public Sub New(ByVal index As Integer, ByVal oldVal As T, ByVal newVal As T)
    MyBase.New(oldVal, newVal)
    _Index = index
  End Sub ' New ( index, T, T )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedListValueEventArgs(Of T))
    MyBase.New(CType(copy, ModifiedValueEventArgs(Of T)))
    _Index = copy.Index
  End Sub ' New ( ModifiedListValueEventArgs(T) )

End Class ' ModifiedListValueEventArgs

''' <summary>
''' EventArgs used to indicate that an Item in a list was replaced with a new one, along with the
''' undo pack that holds the undo of that change.
''' </summary>
''' <typeparam name="T">The type of the Item that was replaced.</typeparam>
Public Class ModifiedListValueWithUndoEventArgs(Of T)
  Inherits ModifiedValueWithUndoEventArgs(Of T)

  ''' <summary> Generates a Copy of the given ModifiedListValueWithUndoEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedListValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListValueWithUndoEventArgs(Of DT)
  ) As ModifiedListValueWithUndoEventArgs(Of T)
    Return New ModifiedListValueWithUndoEventArgs(Of T)(copy.Index, copy.OldValue, copy.NewValue,
                                                        copy.UndoPack)
  End Function ' MakeCopy ( ModifiedListValueWithUndoEventArgs ) As ModifiedListValueWithUndoEventArgs

  ''' <summary> Generates a Copy of the given ModifiedListValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <param name="undos">The undo pack to add in with the values </param>
  ''' <returns>A new ModifiedListValueWithUndoEventArgs(T) </returns>
  ''' <remarks>This converts from a ModifiedListValueEventArgs(DT) to a ModifiedListValueWithUndoEventArgs(T).</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListValueEventArgs(Of DT), ByVal undos As IUndoPack
  ) As ModifiedListValueWithUndoEventArgs(Of T)
    Return New ModifiedListValueWithUndoEventArgs(Of T)(copy.Index, copy.OldValue, copy.NewValue,
                                                        undos)
  End Function ' MakeCopy ( ModifiedListValueEventArgs, IUndoPack ) As ModifiedListValueWithUndoEventArgs

  ''' <summary> The element in the list that was replaced </summary>
  Private _Index As Integer

  ''' <summary> What element in the list was set? </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary>
  ''' Constructor that takes the index, the values before and after the change and the undo
  ''' pack.
  ''' </summary>
  ''' <param name="index">What element of the list was replaced</param>
  ''' <param name="oldVal">The item before the change</param>
  ''' <param name="newVal">The item after the change</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal index As Integer, ByVal oldVal As T, ByVal newVal As T,
                 ByVal undos As IUndoPack)
    MyBase.New(oldVal, newVal, undos)
    _Index = index
  End Sub ' New ( index, T, T, IUndoPack )

  ''' <summary>
  ''' Adds the undo pack to the args of a completed replacement.
  ''' </summary>
  ''' <param name="args">The replacement that took place</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifiedListValueEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(CType(args, ModifiedValueEventArgs(Of T)), undos)
    _Index = args.Index
  End Sub ' New ( ModifiedListValueEventArgs(T), IUndoPack )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedListValueWithUndoEventArgs(Of T))
    MyBase.New(CType(copy, ModifiedValueWithUndoEventArgs(Of T)))
    _Index = copy.Index
  End Sub ' New ( ModifiedListValueWithUndoEventArgs(T) )

End Class ' ModifiedListValueWithUndoEventArgs

#End Region  ' ModifiedValueEventArgs bound to same type as list event
