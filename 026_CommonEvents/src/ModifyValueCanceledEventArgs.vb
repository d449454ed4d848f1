Imports Common.Logging

#Region " ModifiedValueCanceledEventArgs bound to same type as List event "

''' <summary>
''' Similar to ModifyingValueEventArgs(Of T)'s Cancel method
''' but one step after that.  This is used when the reasons
''' for Canceling are due to a Changing event for the Item we
''' are modifying in the List.
''' </summary>
''' <typeparam name="T">The type of the Item being modified.</typeparam>
Public Class ModifyValueCanceledEventArgs(Of T)
  Inherits ReasonedCancelEventArgs

  ''' <summary> Generates a Copy of the given ModifyValueCanceledEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyValueCanceledEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyValueCanceledEventArgs(Of DT)
  ) As ModifyValueCanceledEventArgs(Of T)
    ' Shares the source's log, creating it on the source if absent. Cancel is not carried, so
    ' the copy starts with Cancel False.
    Return New ModifyValueCanceledEventArgs(Of T)(copy.Log,
                                                  copy.CurrentValue, copy.RejectedValue,
                                                  copy.Context
               )
  End Function ' MakeCopy ( ModifyValueCanceledEventArgs ) As ModifyValueCanceledEventArgs

  ''' <summary> The item that we will replace </summary>
  Private _CurrentValue As T
  ''' <summary> The value that was canceled. </summary>
  Private _RejectedValue As T

  ''' <summary> The current value of the element in the list </summary>
  Public ReadOnly Property CurrentValue() As T
    Get
      Return _CurrentValue
    End Get
  End Property ' CurrentValue

  ''' <summary> The item that was Rejected </summary>
  Public ReadOnly Property RejectedValue() As T
    Get
      Return _RejectedValue
    End Get
  End Property ' RejectedValue

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="currVal">The current value </param>
  ''' <param name="rejected">The value that was suggested.</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  Public Sub New(ByVal currVal As T, ByVal rejected As T,
                Optional ByVal context As String = "")
    ' Cancel starts False even though these args describe a rejected change.
    MyBase.New(context, False)

    _CurrentValue = currVal
    _RejectedValue = rejected
  End Sub ' New ( current value, new value (, as string-opt ) )

  ''' <summary>
  ''' Constructor that takes the value for the event
  ''' </summary>
  ''' <param name="l">The log as to why we're creating these args</param>
  ''' <param name="currVal">The current value </param>
  ''' <param name="rejected">The value that was suggested.</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  Public Sub New(
      ByVal l As Log, 
      ByVal currVal As T, ByVal rejected As T,
      Optional ByVal context As String = ""
  )
    ' The given log is shared by reference, and Cancel still starts False.
    MyBase.New(l, context, false)

    _CurrentValue = currVal
    _RejectedValue = rejected
  End Sub ' New ( Log, current value, new value (, as string-opt ) )

  ''' <summary> A copy constructor for the modify canceled event.  </summary>
  ''' <param name="canceledArgs">the args of the cancel event we are recording.</param>
  Public Sub New(ByVal canceledArgs As ModifyingValueEventArgs(Of T))
    ' NewValue becomes RejectedValue. Cancel and Context are copied and the log is shared, so
    ' the canceled handler sees the reasons the changing handlers gave.
    MyBase.New(CType(canceledArgs, ReasonedCancelEventArgs))

    _CurrentValue = canceledArgs.CurrentValue
    _RejectedValue = canceledArgs.NewValue
  End Sub ' New ( ModifyingValueEventArgs(Of T) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyValueCanceledEventArgs(Of T))
    ' The log is shared, so later reasons added to either args appear in both.
    MyBase.New(CType(copy, ReasonedCancelEventArgs))

    _CurrentValue = copy.CurrentValue
    _RejectedValue = copy.RejectedValue
  End Sub ' New ( ModifyValueCanceledEventArgs(Of T) )

End Class ' ModifyValueCanceledEventArgs
#End Region  ' ModifyValueCanceledEventArgs bound to same type as List event
