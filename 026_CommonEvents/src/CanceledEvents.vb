Imports Common.Logging

''' <summary>
''' Similar to ModifyingValueEventArgs(Of T)'s Cancel method
''' but one step after that.  This is used when the reasons
''' for Canceling are due to a Changing event for the Item we
''' are modifying in the List.
''' </summary>
''' <typeparam name="T">The type of the Item being modified.</typeparam>
Public Class ModifyListCanceledEventArgs(Of T)
  Inherits ReasonedCancelEventArgs

  ''' <summary> Generates a Copy of the given ModifyListCanceledEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyListCanceledEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyListCanceledEventArgs(Of DT)
  ) As ModifyListCanceledEventArgs(Of T)
    ' Carries only Index, Item and Context. Unlike the copy constructor, the result starts with
    ' Cancel False and its own empty log.
    Return New ModifyListCanceledEventArgs(Of T)(copy.Index, copy.Item, copy.Context)
  End Function ' MakeCopy ( ModifyListCanceledEventArgs ) As ModifyListCanceledEventArgs

  ''' <summary> What element in the list are we setting? </summary>
  Private _Index As Integer
  ''' <summary> The value that was canceled. </summary>
  Private _Item As T

  ''' <summary> The value that was canceled. </summary>
  Public ReadOnly Property Item() As T
    Get
      ' This is the proposed value that was refused, not the value left in the list.
      Return _Item
    End Get
  End Property ' Item

  ''' <summary> What element in the list are we setting? </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary>
  ''' Constructor that generates a context string for the arguments.
  ''' </summary>
  ''' <param name="index">The element in the list which was going to be modified.</param>
  ''' <param name="item">The new value that was suggested.</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  Public Sub New(ByVal index As Integer, ByVal item As T,
                Optional ByVal context As String = "")
    ' Starts with Cancel False even though these args describe a canceled change. Readers see
    ' False unless it is set afterwards.
    MyBase.New(context, False)

    _Index = index
    _Item = item
  End Sub ' New ( index, Item (, as string-opt ) )

  ''' <summary> A copy constructor for the modify canceled event. </summary>
  ''' <param name="canceledArgs">the args of the cancel event we are recording.</param>
  Public Sub New(ByVal canceledArgs As ModifyingListEventArgs(Of T))
    ' Carries the source's Cancel flag and shares its reason log, so handlers of this event see
    ' every reason the changing handlers added.
    MyBase.New(CType(canceledArgs, ReasonedCancelEventArgs))

    _Index = canceledArgs.Index
    _Item = canceledArgs.Item
  End Sub ' New ( DoublyIndexedList.ModifyingListEventArgs(Of T) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyListCanceledEventArgs(Of T))
    ' The log is shared, so reasons added after the copy appear in both args.
    MyBase.New(CType(copy, ReasonedCancelEventArgs))

    _Index = copy.Index
    _Item = copy.Item
  End Sub ' New ( ModifyListCanceledEventArgs(Of T) )

End Class ' ModifyListCanceledEventArgs

#Region " ModifyValueCanceledEventArgs Bound to same type as List event "

''' <summary>
''' Similar to ModifyingValueEventArgs(Of T)'s Cancel method
''' but one step after that.  This is used when the reasons
''' for Canceling are due to a Changing event for the Item we
''' are modifying in the List.  Extends the value version by
''' adding in an index for the item being replaced.
''' </summary>
''' <typeparam name="T">The type of the Item being modified.</typeparam>
Public Class ModifyListValueCanceledEventArgs(Of T)
  Inherits ModifyValueCanceledEventArgs(Of T)

  ''' <summary> Generates a Copy of the given ModifyListValueCanceledEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyListValueCanceledEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyListValueCanceledEventArgs(Of DT)
  ) As ModifyListValueCanceledEventArgs(Of T)
    ' Passes the source's log, creating it on the source if absent, but not its Cancel flag. The
    ' copy therefore starts with Cancel False.
    Return New ModifyListValueCanceledEventArgs(Of T)(copy.Log, copy.Index,
                                                      copy.CurrentValue, copy.RejectedValue,
                                                      copy.Context
                                                     )
  End Function ' MakeCopy ( ModifyListValueCanceledEventArgs ) As ModifyListValueCanceledEventArgs

  ''' <summary> What element in the list are we setting? </summary>
  Private _Index As Integer

  ''' <summary> What element in the list are we setting? </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

  ''' <summary>
  ''' Constructor that generates a context string for the arguments.
  ''' </summary>
  ''' <param name="index">The element in the list which was going to be modified.</param>
  ''' <param name="currVal">The current value of the element.</param>
  ''' <param name="rejected">The value that was suggested.</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  Public Sub New(
      ByVal index As Integer, ByVal currVal As T, ByVal rejected As T,
      Optional ByVal context As String = ""
  )
    ' No log exists until the first reason is added, and Cancel starts False.
    MyBase.New(currVal, rejected, context)

    _Index = index
  End Sub ' New ( index, current value, new value (, as string-opt ) )

  ''' <summary>
  ''' Constructor that uses the given Log as the reason log and optionally
  ''' generates a context string for the arguments.
  ''' </summary>
  ''' <param name="l">The log as to why we're creating these args</param>
  ''' <param name="index">The element in the list which was going to be modified.</param>
  ''' <param name="currVal">The current value of the element.</param>
  ''' <param name="rejected">The value that was suggested.</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  Public Sub New(
      ByVal l As Log, ByVal index As Integer,
      ByVal currVal As T, ByVal rejected As T,
      Optional ByVal context As String = ""
  )
    ' Shares the given log, but Cancel still starts False.
    MyBase.New(l, currVal, rejected, context)

    _Index = index
  End Sub ' New ( Log, index, current value, new value (, as string-opt ) )

  ''' <summary> A copy constructor for the modify value canceled event. </summary>
  ''' <param name="canceledArgs">the args of the cancel event we are recording.</param>
  Public Sub New(ByVal canceledArgs As ModifyingListValueEventArgs(Of T))
    ' Goes through the value-level conversion: NewValue becomes RejectedValue, Cancel and
    ' Context are copied, and the log is shared.
    MyBase.New(CType(canceledArgs, ModifyingValueEventArgs(Of T)))

    _Index = canceledArgs.Index
  End Sub ' New ( ModifyingListValueEventArgs(Of T) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyListValueCanceledEventArgs(Of T))
    ' Copies Cancel and Context and shares the log, as the base copy does.
    MyBase.New(CType(copy, ModifyValueCanceledEventArgs(Of T)))

    _Index = copy.Index
  End Sub ' New ( ModifyListValueCanceledEventArgs(Of T) )

End Class ' ModifyListValueCanceledEventArgs
#End Region  ' ModifyValueCanceledEventArgs Bound to same type as List event
