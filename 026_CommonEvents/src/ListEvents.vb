Imports Common.Logging
Imports Common.Undoing

#Region " ModifyingListEventArgs "

''' <summary>
''' EventArgs used to indicate that an Item is about to be added to or removed from a list.
''' This is sent before the change to allow listeners to veto it.
''' </summary>
''' <typeparam name="T">The type of the Item being added or removed.</typeparam>
Public Class ModifyingListEventArgs(Of T)
  Inherits ReasonedCancelEventArgs

  ''' <summary> Generates a Copy of the given ModifyingListEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyingListEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyingListEventArgs(Of DT)
  ) As ModifyingListEventArgs(Of T)
    ' Reading copy.Log creates the source's log if it had none, so reasons added to the copy show
    ' in the source as well. Cancel and Context carry over.
    Return New ModifyingListEventArgs(Of T)(copy.Log, copy.Index, copy.Item,
                                            copy.Context, copy.Cancel)
  End Function ' MakeCopy ( ModifyingListEventArgs ) As ModifyingListEventArgs

#Region " Data Held "

  ''' <summary> What element of the list is being added or removed </summary>
  Private _Index As Integer
  ''' <summary> The item being added or removed </summary>
  Private _Item As T

  ''' <summary> What element of the list is being added or removed </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary> The item being added or removed </summary>
  Public ReadOnly Property Item() As T
    Get
      Return _Item
    End Get
  End Property ' Item

#End Region  ' Data Held

#Region " Construction "

  ''' <summary>
  ''' Constructor that takes the index and item, passing the other values in as they are.
  ''' </summary>
  ''' <param name="index">Where in the list the item is added or removed</param>
  ''' <param name="item">The item being added or removed</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal index As Integer, ByVal item As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    ' No log exists yet. It is created when the first reason is added or Log is read.
    MyBase.New(context, initCanceled)

    _Index = index
    _Item = item
  End Sub ' New ( index, item (, as string-opt ) )

  ''' <summary>
  ''' Constructor that uses the given Log as the reason log, passing
  ''' everything else along as it is given.
  ''' </summary>
  ''' <param name="l">The Log containing reasons</param>
  ''' <param name="index">Where in the list the item is added or removed</param>
  ''' <param name="item">The item being added or removed</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal l As Log, ByVal index As Integer, ByVal item As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    MyBase.New(l, context, initCanceled)

    _Index = index
    _Item = item
  End Sub ' New ( Log, index, item (, as string-opt ) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyingListEventArgs(Of T))
    MyBase.New(CType(copy, ReasonedCancelEventArgs))

    _Index = copy.Index
    _Item = copy.Item
  End Sub ' New ( ModifyingListEventArgs(T) )

#End Region  ' Construction

End Class ' ModifyingListEventArgs

#End Region  ' ModifyingListEventArgs

#Region " ModifiedListEventArgs "

''' <summary>
''' EventArgs used to indicate that an Item was added to or removed from a list.
''' </summary>
''' <typeparam name="T">The type of the Item that was added or removed.</typeparam>
Public Class ModifiedListEventArgs(Of T) : Inherits EventArgs

  ''' <summary> Generates a Copy of the given ModifiedListEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedListEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListEventArgs(Of DT)
  ) As ModifiedListEventArgs(Of T)
    Return New ModifiedListEventArgs(Of T)(copy.Index, copy.Item)
  End Function ' MakeCopy ( ModifiedListEventArgs ) As ModifiedListEventArgs

  ''' <summary> Where in the list the item was added or removed </summary>
  Private _Index As Integer
  ''' <summary> The item that was added or removed </summary>
  Private _Item As T

  ''' <summary> Where in the list the item was added or removed </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary> The item that was added or removed </summary>
  Public ReadOnly Property Item() As T
    Get
      Return _Item
    End Get
  End Property ' Item

  ''' <summary>
  ''' Constructor that takes the index and the item of the change.
  ''' </summary>
  ''' <param name="index">Where in the list the item was added or removed</param>
  ''' <param name="item">The item that was added or removed</param>
  Public Sub New(ByVal index As Integer, ByVal item As T)
    _Index = index
    _Item = item
  End Sub ' New ( index, item )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedListEventArgs(Of T))
    _Index = copy.Index
    _Item = copy.Item
  End Sub ' New ( ModifiedListEventArgs(T) )

End Class ' ModifiedListEventArgs

#End Region  ' ModifiedListEventArgs

#Region " ModifiedListWithUndoEventArgs "

''' <summary>
''' EventArgs used to indicate that an Item was added to or removed from a list, along with the
''' undo pack that holds the undo of that change.  Listeners add the undo of whatever they do in
''' response to the same pack.
''' </summary>
''' <typeparam name="T">The type of the Item that was added or removed.</typeparam>
Public Class ModifiedListWithUndoEventArgs(Of T) : Inherits UndoPackEventArgs

  ''' <summary> Generates a Copy of the given ModifiedListWithUndoEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedListWithUndoEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListWithUndoEventArgs(Of DT)
  ) As ModifiedListWithUndoEventArgs(Of T)
    ' Shares the source's undo pack along with the index and item.
    Return New ModifiedListWithUndoEventArgs(Of T)(copy.Index, copy.Item, copy.UndoPack)
  End Function ' MakeCopy ( ModifiedListWithUndoEventArgs ) As ModifiedListWithUndoEventArgs

  ''' <summary> Generates a Copy of the given ModifiedListEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <param name="undos">The undo pack to add in with the values </param>
  ''' <returns>A new ModifiedListWithUndoEventArgs(T) </returns>
  ''' <remarks>This converts from a ModifiedListEventArgs(DT) to a ModifiedListWithUndoEventArgs(T).</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifiedListEventArgs(Of DT), ByVal undos As IUndoPack
  ) As ModifiedListWithUndoEventArgs(Of T)
    ' A Nothing undos is replaced by a fresh empty pack in the base constructor.
    Return New ModifiedListWithUndoEventArgs(Of T)(copy.Index, copy.Item, undos)
  End Function ' MakeCopy ( ModifiedListEventArgs, IUndoPack ) As ModifiedListWithUndoEventArgs

  ''' <summary> Where in the list the item was added or removed </summary>
  Private _Index As Integer
  ''' <summary> The item that was added or removed </summary>
  Private _Item As T

  ''' <summary> Where in the list the item was added or removed </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary> The item that was added or removed </summary>
  Public ReadOnly Property Item() As T
    Get
      Return _Item
    End Get
  End Property ' Item

  ''' <summary>
  ''' Constructor that takes the index, the item and the undo pack of the change.
  ''' </summary>
  ''' <param name="index">Where in the list the item was added or removed</param>
  ''' <param name="item">The item that was added or removed</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal index As Integer, ByVal item As T, ByVal undos As IUndoPack)
    MyBase.New(undos)
    _Index = index
    _Item = item
  End Sub ' New ( index, item, IUndoPack )

  ''' <summary>
  ''' Adds the undo pack to the args of a completed list change.
  ''' </summary>
  ''' <param name="args">The list change that took place</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifiedListEventArgs(Of T), ByVal undos As IUndoPack)
    MyBase.New(undos)
    _Index = args.Index
    _Item = args.Item
  End Sub ' New ( ModifiedListEventArgs(T), IUndoPack )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedListWithUndoEventArgs(Of T))
    ' Shares the source's pack, so undo actions land in one place for both args.
    MyBase.New(copy)
    _Index = copy.Index
    _Item = copy.Item
  End Sub ' New ( ModifiedListWithUndoEventArgs(T) )

End Class ' ModifiedListWithUndoEventArgs

#End Region  ' ModifiedListWithUndoEventArgs
