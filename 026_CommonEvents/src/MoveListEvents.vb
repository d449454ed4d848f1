Imports Common.Events
Imports Common.Logging
Imports Common.Undoing

' The move events are named by their callers in Common.Databinding, beside the observable lists
' that raise them.
Namespace Global.Common.Databinding

#Region " MovingListItemEventArgs "

  ''' <summary>
  ''' EventArgs used to indicate that an Item of a list is about to be moved to another index.
  ''' This is sent before the move to allow listeners to veto it.
  ''' </summary>
  ''' <typeparam name="T">The type of the Item being moved.</typeparam>
  Public Class MovingListItemEventArgs(Of T)
    Inherits ReasonedCancelEventArgs

    ''' <summary> Generates a Copy of the given MovingListItemEventArgs (DT) </summary>
    ''' <typeparam name="DT">The type held within the original event</typeparam>
    ''' <param name="copy">What to Copy </param>
    ''' <returns>A new MovingListItemEventArgs(T) </returns>
    ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
    Public Shared Function MakeCopy(Of DT As T)(
        ByVal copy As MovingListItemEventArgs(Of DT)
    ) As MovingListItemEventArgs(Of T)
      ' Reading copy.Log creates the source's log if it had none, so both args share one log.
      ' Cancel and Context carry over.
      Return New MovingListItemEventArgs(Of T)(copy.Log, copy.Index, copy.NewIndex, copy.Item,
                                               copy.Context, copy.Cancel)
    End Function ' MakeCopy ( MovingListItemEventArgs ) As MovingListItemEventArgs

#Region " Data Held "

    ''' <summary> The index the item is at before the move </summary>
    Private _Index As Integer
    ''' <summary> The index the item will be at after the move </summary>
    Private _NewIndex As Integer
    ''' <summary> The item being moved </summary>
    Private _Item As T

    ''' <summary> The index the item is at before the move </summary>
    Public ReadOnly Property Index() As Integer
      Get
        Return _Index
      End Get
    End Property ' Index

    ''' <summary> The index the item will be at after the move </summary>
    Public ReadOnly Property NewIndex() As Integer
      Get
        Return _NewIndex
      End Get
    End Property ' NewIndex

    ''' <summary> The item being moved </summary>
    Public ReadOnly Property Item() As T
      Get
        Return _Item
      End Get
    End Property ' Item

#End Region  ' Data Held

#Region " Construction "

    ''' <summary>
    ''' Constructor that takes the indexes and the item, passing the other values in as they are.
    ''' </summary>
    ''' <param name="index">The index the item is at</param>
    ''' <param name="newIndex">The index the item is moved to</param>
    ''' <param name="item">The item being moved</param>
    ''' <param name="context">[""(default)|any string] what are we canceling</param>
    ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
    ''' false to not.</param>
    Public Sub New(
        ByVal index As Integer, ByVal newIndex As Integer, ByVal item As T,
        Optional ByVal context As String = "",
        Optional ByVal initCanceled As Boolean = False
    )
      MyBase.New(context, initCanceled)

      _Index = index
      _NewIndex = newIndex
      _Item = item
    End Sub ' New ( index, new index, item (, as string-opt ) )

    ''' <summary>
    ''' Constructor that uses the given Log as the reason log, passing
    ''' everything else along as it is given.
    ''' </summary>
    ''' <param name="l">The Log containing reasons</param>
    ''' <param name="index">The index the item is at</param>
    ''' <param name="newIndex">The index the item is moved to</param>
    ''' <param name="item">The item being moved</param>
    ''' <param name="context">[""(default)|any string] what are we canceling</param>
    ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
    ''' false to not.</param>
    Public Sub New(
        ByVal l As Log, ByVal index As Integer, ByVal newIndex As Integer, ByVal item As T,
        Optional ByVal context As String = "",
        Optional ByVal initCanceled As Boolean = False
    )
      MyBase.New(l, context, initCanceled)

      _Index = index
      _NewIndex = newIndex
      _Item = item
    End Sub ' New ( Log, index, new index, item (, as string-opt ) )

    ''' <summary>
    ''' Copy constructor, this creates a reference to the original event
    ''' arg's reason log, so be careful to copy from a non-canceled event
    ''' args and to not modify the log after you have made the copy.
    ''' </summary>
    ''' <param name="copy">What are we copying?</param>
    Public Sub New(ByVal copy As MovingListItemEventArgs(Of T))
      MyBase.New(CType(copy, ReasonedCancelEventArgs))

      _Index = copy.Index
      _NewIndex = copy.NewIndex
      _Item = copy.Item
    End Sub ' New ( MovingListItemEventArgs(T) )

#End Region  ' Construction

  End Class ' MovingListItemEventArgs

#End Region  ' MovingListItemEventArgs

#Region " MovedListItemEventArgs "

  ''' <summary>
  ''' EventArgs used to indicate that an Item of a list was moved to another index.
  ''' </summary>
  ''' <typeparam name="T">The type of the Item that was moved.</typeparam>
  Public Class MovedListItemEventArgs(Of T) : Inherits EventArgs

    ''' <summary> Generates a Copy of the given MovedListItemEventArgs (DT) </summary>
    ''' <typeparam name="DT">The type held within the original event</typeparam>
    ''' <param name="copy">What to Copy </param>
    ''' <returns>A new MovedListItemEventArgs(T) </returns>
    ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
    Public Shared Function MakeCopy(Of DT As T)(
        ByVal copy As MovedListItemEventArgs(Of DT)
    ) As MovedListItemEventArgs(Of T)
      Return New MovedListItemEventArgs(Of T)(copy.Index, copy.OldIndex, copy.Item)
    End Function ' MakeCopy ( MovedListItemEventArgs ) As MovedListItemEventArgs

    ''' <summary> The index the item is at now </summary>
    Private _Index As Integer
    ''' <summary> The index the item was at before the move </summary>
    Private _OldIndex As Integer
    ''' <summary> The item that was moved </summary>
    Private _Item As T

    ''' <summary> The index the item is at now </summary>
    Public ReadOnly Property Index() As Integer
      Get
        Return _Index
      End Get
    End Property ' Index

    ''' <summary> The index the item was at before the move </summary>
    Public ReadOnly Property OldIndex() As Integer
      Get
        Return _OldIndex
      End Get
    End Property ' OldIndex

    ''' <summary> The item that was moved </summary>
    Public ReadOnly Property Item() As T
      Get
        Return _Item
      End Get
    End Property ' Item

    ''' <summary>
    ''' Constructor that takes the new and old indexes and the item moved.
    ''' </summary>
    ''' <param name="index">The index the item is at now</param>
    ''' <param name="oldIndex">The index the item was at before the move</param>
    ''' <param name="item">The item that was moved</param>
    Public Sub New(ByVal index As Integer, ByVal oldIndex As Integer, ByVal item As T)
      _Index = index
      _OldIndex = oldIndex
      _Item = item
    End Sub ' New ( index, old index, item )

    ''' <summary>
    ''' An event's args may be less aware of a value once an derived version
    ''' has been created.
    ''' </summary>
    ''' <param name="copy">The event to copy the values from</param>
    Public Sub New(ByVal copy As MovedListItemEventArgs(Of T))
      _Index = copy.Index
      _OldIndex = copy.OldIndex
      _Item = copy.Item
    End Sub ' New ( MovedListItemEventArgs(T) )

  End Class ' MovedListItemEventArgs

#End Region  ' MovedListItemEventArgs

#Region " MovedListItemWithUndoEventArgs "

  ''' <summary>
  ''' EventArgs used to indicate that an Item of a list was moved, along with the undo pack
  ''' that holds the undo of that move.
  ''' </summary>
  ''' <typeparam name="T">The type of the Item that was moved.</typeparam>
  Public Class MovedListItemWithUndoEventArgs(Of T) : Inherits UndoPackEventArgs

    ''' <summary> Generates a Copy of the given MovedListItemWithUndoEventArgs (DT) </summary>
    ''' <typeparam name="DT">The type held within the original event</typeparam>
    ''' <param name="copy">What to Copy </param>
    ''' <returns>A new MovedListItemWithUndoEventArgs(T) </returns>
    ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
    Public Shared Function MakeCopy(Of DT As T)(
        ByVal copy As MovedListItemWithUndoEventArgs(Of DT)
    ) As MovedListItemWithUndoEventArgs(Of T)
      ' Shares the source's undo pack.
      Return New MovedListItemWithUndoEventArgs(Of T)(copy.Index, copy.OldIndex, copy.Item,
                                                      copy.UndoPack)
    End Function ' MakeCopy ( MovedListItemWithUndoEventArgs ) As MovedListItemWithUndoEventArgs

    ''' <summary> Generates a Copy of the given MovedListItemEventArgs (DT) </summary>
    ''' <typeparam name="DT">The type held within the original event</typeparam>
    ''' <param name="copy">What to Copy </param>
    ''' <param name="undos">The undo pack to add in with the values </param>
    ''' <returns>A new MovedListItemWithUndoEventArgs(T) </returns>
    ''' <remarks>This converts from a MovedListItemEventArgs(DT) to a MovedListItemWithUndoEventArgs(T).</remarks>
    Public Shared Function MakeCopy(Of DT As T)(
        ByVal copy As MovedListItemEventArgs(Of DT), ByVal undos As IUndoPack
    ) As MovedListItemWithUndoEventArgs(Of T)
      Return New MovedListItemWithUndoEventArgs(Of T)(copy.Index, copy.OldIndex, copy.Item, undos)
    End Function ' MakeCopy ( MovedListItemEventArgs, IUndoPack ) As MovedListItemWithUndoEventArgs

    ''' <summary> The index the item is at now </summary>
    Private _Index As Integer
    ''' <summary> The index the item was at before the move </summary>
    Private _OldIndex As Integer
    ''' <summary> The item that was moved </summary>
    Private _Item As T

    ''' <summary> The index the item is at now </summary>
    Public ReadOnly Property Index() As Integer
      Get
        Return _Index
      End Get
    End Property ' Index

    ''' <summary> The index the item was at before the move </summary>
    Public ReadOnly Property OldIndex() As Integer
      Get
        Return _OldIndex
      End Get
    End Property ' OldIndex

    ''' <summary> The item that was moved </summary>
    Public ReadOnly Property Item() As T
      Get
        Return _Item
      End Get
    End Property ' Item

    ''' <summary>
    ''' Constructor that takes the indexes, the item moved and the undo pack.
    ''' </summary>
    ''' <param name="index">The index the item is at now</param>
    ''' <param name="oldIndex">The index the item was at before the move</param>
    ''' <param name="item">The item that was moved</param>
    ''' <param name="undos">The undo pack to use in this event</param>
    Public Sub New(ByVal index As Integer, ByVal oldIndex As Integer, ByVal item As T,
                   ByVal undos As IUndoPack)
      MyBase.New(undos)
      _Index = index
      _OldIndex = oldIndex
      _Item = item
    End Sub ' New ( index, old index, item, IUndoPack )

    ''' <summary>
    ''' Adds the undo pack to the args of a completed move.
    ''' </summary>
    ''' <param name="args">The move that took place</param>
    ''' <param name="undos">The undo pack to use in this event</param>
    Public Sub New(ByVal args As MovedListItemEventArgs(Of T), ByVal undos As IUndoPack)
      MyBase.New(undos)
      _Index = args.Index
      _OldIndex = args.OldIndex
      _Item = args.Item
    End Sub ' New ( MovedListItemEventArgs(T), IUndoPack )

    ''' <summary>
    ''' An event's args may be less aware of a value once an derived version
    ''' has been created.
    ''' </summary>
    ''' <param name="copy">The event to copy the values from</param>
    Public Sub New(ByVal copy As MovedListItemWithUndoEventArgs(Of T))
      ' Shares the source's pack.
      MyBase.New(copy)
      _Index = copy.Index
      _OldIndex = copy.OldIndex
      _Item = copy.Item
    End Sub ' New ( MovedListItemWithUndoEventArgs(T) )

  End Class ' MovedListItemWithUndoEventArgs

#End Region  ' MovedListItemWithUndoEventArgs

#Region " MoveListItemCanceledEventArgs "

  ''' <summary>
  ''' Similar to MovingListItemEventArgs(Of T)'s Cancel method but one step after that.  This
  ''' is sent when a move was vetoed, and holds the reasons given for the veto.
  ''' </summary>
  ''' <typeparam name="T">The type of the Item whose move was canceled.</typeparam>
  Public Class MoveListItemCanceledEventArgs(Of T)
    Inherits ReasonedCancelEventArgs

    ''' <summary> Generates a Copy of the given MoveListItemCanceledEventArgs (DT) </summary>
    ''' <typeparam name="DT">The type held within the original event</typeparam>
    ''' <param name="copy">What to Copy </param>
    ''' <returns>A new MoveListItemCanceledEventArgs(T) </returns>
    ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
    Public Shared Function MakeCopy(Of DT As T)(
        ByVal copy As MoveListItemCanceledEventArgs(Of DT)
    ) As MoveListItemCanceledEventArgs(Of T)
      ' Shares the source's log, creating it on the source if absent, so the reasons for the
      ' veto reach the copy. Cancel is not carried, as with the other canceled args.
      Return New MoveListItemCanceledEventArgs(Of T)(copy.Log, copy.Index, copy.NewIndex,
                                                     copy.Item, copy.Context)
    End Function ' MakeCopy ( MoveListItemCanceledEventArgs ) As MoveListItemCanceledEventArgs

    ''' <summary> The index the item is at </summary>
    Private _Index As Integer
    ''' <summary> The index the item was to be moved to </summary>
    Private _NewIndex As Integer
    ''' <summary> The item whose move was canceled </summary>
    Private _Item As T

    ''' <summary> The index the item is at </summary>
    Public ReadOnly Property Index() As Integer
      Get
        Return _Index
      End Get
    End Property ' Index

    ''' <summary> The index the item was to be moved to </summary>
    Public ReadOnly Property NewIndex() As Integer
      Get
        Return _NewIndex
      End Get
    End Property ' NewIndex

    ''' <summary> The item whose move was canceled </summary>
    Public ReadOnly Property Item() As T
      Get
        Return _Item
      End Get
    End Property ' Item

    ''' <summary>
    ''' Constructor that uses the given Log as the reason log.
    ''' </summary>
    ''' <param name="l">The log as to why we're creating these args</param>
    ''' <param name="index">The index the item is at</param>
    ''' <param name="newIndex">The index the item was to be moved to</param>
    ''' <param name="item">The item whose move was canceled</param>
    ''' <param name="context">[""(default)|any string] what are we canceling</param>
    Public Sub New(ByVal l As Log, ByVal index As Integer, ByVal newIndex As Integer,
                   ByVal item As T, Optional ByVal context As String = "")
      MyBase.New(l, context, False)

      _Index = index
      _NewIndex = newIndex
      _Item = item
    End Sub ' New ( Log, index, new index, item (, as string-opt ) )

    ''' <summary> A copy constructor for the move canceled event. </summary>
    ''' <param name="canceledArgs">the args of the canceled move we are recording.</param>
    Public Sub New(ByVal canceledArgs As MovingListItemEventArgs(Of T))
      ' Carries the source's Cancel flag and shares its reason log, so handlers of this event see
      ' every reason the moving handlers added.
      MyBase.New(CType(canceledArgs, ReasonedCancelEventArgs))

      _Index = canceledArgs.Index
      _NewIndex = canceledArgs.NewIndex
      _Item = canceledArgs.Item
    End Sub ' New ( MovingListItemEventArgs(T) )

    ''' <summary>
    ''' Copy constructor, this creates a reference to the original event
    ''' arg's reason log, so be careful to copy from a non-canceled event
    ''' args and to not modify the log after you have made the copy.
    ''' </summary>
    ''' <param name="copy">What are we copying?</param>
    Public Sub New(ByVal copy As MoveListItemCanceledEventArgs(Of T))
      MyBase.New(CType(copy, ReasonedCancelEventArgs))

      _Index = copy.Index
      _NewIndex = copy.NewIndex
      _Item = copy.Item
    End Sub ' New ( MoveListItemCanceledEventArgs(T) )

  End Class ' MoveListItemCanceledEventArgs

#End Region  ' MoveListItemCanceledEventArgs

End Namespace ' Common.Databinding
