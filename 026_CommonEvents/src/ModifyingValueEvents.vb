Imports Common.Logging

''' <summary>
''' EventArgs used to indicate that a value is being changed. 
''' </summary>
''' <typeparam name="T">The type of the value that is being modified.</typeparam>
Public Class ModifyingValueEventArgs(Of T)
  Inherits ReasonedCancelEventArgs

  ''' <summary> Generates a Copy of the given ModifyingValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyingValueEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyingValueEventArgs(Of DT)
  ) As ModifyingValueEventArgs(Of T)
    ' Reading copy.Log creates the source's log if it had none, so the copy always shares one
    ' log with the source. Cancel and Context carry over too. DT As T lets args of a narrower
    ' value type widen, for example args of String becoming args of Object.
    Return New ModifyingValueEventArgs(Of T)(copy.Log,
                                             copy.CurrentValue, copy.NewValue,
                                             copy.Context, copy.Cancel)
  End Function ' MakeCopy ( ModifyingValueEventArgs ) As ModifyingValueEventArgs

#Region " Data Held "

  ''' <summary> What is the current value </summary>
  Private _CurrentValue As T
  ''' <summary> The requested value. </summary>
  Private _NewValue As T
  ''' <summary> The current value, on cancel (since there is nothing set in this object) </summary>
  Public ReadOnly Property CurrentValue() As T
    Get
      ' Set only at construction, so handlers see the value in place before the change but
      ' cannot alter it.
      Return _CurrentValue
    End Get
  End Property ' CurrentValue

  ''' <summary> The requested value, used in a cancel. </summary>
  Public ReadOnly Property NewValue() As T
    Get
      ' Read-only, so handlers can accept or cancel the requested value but not replace it with
      ' another.
      Return _NewValue
    End Get
  End Property ' NewValue

#End Region  ' Data Held

#Region " Construction "

  ''' <summary>
  ''' Constructor that generates a context string for the arguments.  And
  ''' passes the other values in as they are.
  ''' </summary>
  ''' <param name="currVal">The value to change</param>
  ''' <param name="newVal">What the value will be changed to</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal currVal As T, ByVal newVal As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    ' No log exists yet. It is created when the first reason is added or Log is read.
    MyBase.New(context, initCanceled)

    _CurrentValue = currVal
    _NewValue = newVal
  End Sub ' New ( T, T (, as string-opt ) )

  ''' <summary>
  ''' Constructor that uses the given Log as the reason log, passing
  ''' everything else along as it is given.
  ''' </summary>
  ''' <param name="l">The Log containing reasons</param>
  ''' <param name="currVal">The value to change</param>
  ''' <param name="newVal">What the value will be changed to</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal l As Log, ByVal currVal As T, ByVal newVal As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    ' The given log is shared. Cancel and the log are independent, so passing a log that already
    ' holds entries does not set Cancel.
    MyBase.New(l, context, initCanceled)

    _CurrentValue = currVal
    _NewValue = newVal
  End Sub ' New ( Log, T, T (, as string-opt ) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyingValueEventArgs(Of T))
    ' The cast selects the base copy constructor, which copies Cancel and Context and shares the
    ' log reference.
    MyBase.New(CType(copy, ReasonedCancelEventArgs))

    _CurrentValue = copy.CurrentValue
    _NewValue = copy.NewValue
  End Sub ' New ( ModifyingValueEventArgs(T) )

#End Region  ' Construction

End Class ' ModifyingValueEventArgs

#Region " ModifyingValueEventArgs bound to same type as list event "

''' <summary>
''' EventArgs used to indicate that an Item in a DoublyIndexedList is
''' being replaced with a new one.  This is sent as a sort of before the 
''' event to allow for listeners to decide of the Value is acceptable.
''' </summary>
''' <typeparam name="T">The type of the Item being modified.</typeparam>
Public Class ModifyingListValueEventArgs(Of T)
  Inherits ModifyingValueEventArgs(Of T)

  ''' <summary> Generates a Copy of the given ModifyingListValueEventArgs (DT) </summary>
  ''' <typeparam name="DT">The type held within the original event</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifyingListValueEventArgs(T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DT As T)(
      ByVal copy As ModifyingListValueEventArgs(Of DT)
  ) As ModifyingListValueEventArgs(Of T)
    ' The log is shared the same way as the value copy, and Index carries over unchanged.
    Return New ModifyingListValueEventArgs(Of T)(
                                                  copy.Log, copy.Index,
                                                                                                  copy.CurrentValue, copy.NewValue,
                                                  copy.Context, copy.Cancel
               )
  End Function ' MakeCopy ( ModifyingListValueEventArgs ) As ModifyingListValueEventArgs

  ''' <summary>
  ''' Constructor that generates a context string for the arguments.  And
  ''' passes the other values in as they are.
  ''' </summary>
  ''' <param name="index">What element of the list is being modified</param>
  ''' <param name="currVal">The value to change</param>
  ''' <param name="newVal">What the value will be changed to</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal index As Integer, ByVal currVal As T, ByVal newVal As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    ' Index is stored as given and is not checked against any bounds.
    MyBase.New(currVal, newVal, context, initCanceled)

    _Index = index
  End Sub ' New ( int, replaced item, new item (, as string-opt ) )

  ''' <summary>
  ''' Constructor that uses the given Log as the reason log, passing
  ''' everything else along as it is given.
  ''' </summary>
  ''' <param name="l">The Log containing reasons</param>
  ''' <param name="index">What element of the list is being modified</param>
  ''' <param name="currVal">The value to change</param>
  ''' <param name="newVal">What the value will be changed to</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal l As Log, ByVal index As Integer, ByVal currVal As T, ByVal newVal As T,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    MyBase.New(l, currVal, newVal, context, initCanceled)

    _Index = index
  End Sub ' New ( Log, index, Old Item, New Item (, as string-opt ) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyingListValueEventArgs(Of T))
    ' Through the value-level copy, so Cancel and Context are copied, the log is shared and both
    ' values are carried.
    MyBase.New(CType(copy, ModifyingValueEventArgs(Of T)))

    _Index = copy.Index
  End Sub ' New ( ModifyingListValueEventArgs )

  ''' <summary> The element in the list to be modified </summary>
  Private _Index As Integer

  ''' <summary> What element in the list are we setting? </summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return _Index
    End Get
  End Property ' Index

End Class ' ModifyingListValueEventArgs
#End Region  ' ModifyingValueEventArgs bound to same type as list event
