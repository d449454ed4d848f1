Imports Common.Undoing

''' <summary>
''' EventArgs used to indicate that a value that depends on another object (for example the value
''' held under a key, or the value for a given date) is being changed.
''' </summary>
''' <typeparam name="DepT">The type of the object the value depends on.</typeparam>
''' <typeparam name="T">The type of the value that is being modified.</typeparam>
Public Class ModifyingDependentValueEventArgs(Of DepT, T)
  Inherits ModifyingValueEventArgs(Of T)

  ''' <summary> The object the value belongs to </summary>
  Private _Dependent As DepT

  ''' <summary> The object the value belongs to, such as the key of a dictionary entry </summary>
  Public ReadOnly Property Dependent() As DepT
    Get
      Return _Dependent
    End Get
  End Property ' Dependent

  ''' <summary>
  ''' Constructor that takes the values and the object they depend on, passing the other values
  ''' in as they are.
  ''' </summary>
  ''' <param name="currVal">The value to change</param>
  ''' <param name="newVal">What the value will be changed to</param>
  ''' <param name="dependent">The object the value belongs to</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal currVal As T, ByVal newVal As T, ByVal dependent As DepT,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    MyBase.New(currVal, newVal, context, initCanceled)
    _Dependent = dependent
  End Sub ' New ( T, T, DepT (, as string-opt ) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyingDependentValueEventArgs(Of DepT, T))
    MyBase.New(CType(copy, ModifyingValueEventArgs(Of T)))
    _Dependent = copy.Dependent
  End Sub ' New ( ModifyingDependentValueEventArgs(DepT, T) )

End Class ' ModifyingDependentValueEventArgs

''' <summary>
''' EventArgs used to indicate that a value that depends on another object was changed.
''' </summary>
''' <typeparam name="DepT">The type of the object the value depends on.</typeparam>
''' <typeparam name="T">The type of the value that was modified.</typeparam>
''' <remarks>UtilFuncs.MakeCopy gives the widening copy of these args.</remarks>
Public Class ModifiedDependentValueEventArgs(Of DepT, T)
  Inherits ModifiedValueEventArgs(Of T)

  ''' <summary> The object the value belongs to </summary>
  Private _Dependent As DepT

  ''' <summary> The object the value belongs to, such as the key of a dictionary entry </summary>
  Public ReadOnly Property Dependent() As DepT
    Get
      Return _Dependent
    End Get
  End Property ' Dependent

  ''' <summary>
  ''' Constructor that takes the values before and after the change and the object they depend on.
  ''' </summary>
  ''' <param name="oldVal">The value before the change</param>
  ''' <param name="newVal">The value after the change</param>
  ''' <param name="dependent">The object the value belongs to</param>
  Public Sub New(ByVal oldVal As T, ByVal newVal As T, ByVal dependent As DepT)
    MyBase.New(oldVal, newVal)
    _Dependent = dependent
  End Sub ' New ( T, T, DepT )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedDependentValueEventArgs(Of DepT, T))
    MyBase.New(CType(copy, ModifiedValueEventArgs(Of T)))
    _Dependent = copy.Dependent
  End Sub ' New ( ModifiedDependentValueEventArgs(DepT, T) )

End Class ' ModifiedDependentValueEventArgs

''' <summary>
''' EventArgs used to indicate that a value that depends on another object was changed, along
''' with the undo pack that holds the undo of that change.
''' </summary>
''' <typeparam name="DepT">The type of the object the value depends on.</typeparam>
''' <typeparam name="T">The type of the value that was modified.</typeparam>
Public Class ModifiedDependentValueWithUndoEventArgs(Of DepT, T)
  Inherits ModifiedValueWithUndoEventArgs(Of T)

  ''' <summary> The object the value belongs to </summary>
  Private _Dependent As DepT

  ''' <summary> The object the value belongs to, such as the key of a dictionary entry </summary>
  Public ReadOnly Property Dependent() As DepT
    Get
      Return _Dependent
    End Get
  End Property ' Dependent

  ''' <summary>
  ''' Constructor that takes the values before and after the change, the object they depend on
  ''' and the undo pack.
  ''' </summary>
  ''' <param name="oldVal">The value before the change</param>
  ''' <param name="newVal">The value after the change</param>
  ''' <param name="dependent">The object the value belongs to</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal oldVal As T, ByVal newVal As T, ByVal dependent As DepT,
                 ByVal undos As IUndoPack)
    MyBase.New(oldVal, newVal, undos)
    _Dependent = dependent
  End Sub ' New ( T, T, DepT, IUndoPack )

  ''' <summary>
  ''' Adds the undo pack to the args of a completed change.
  ''' </summary>
  ''' <param name="args">The change that took place</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifiedDependentValueEventArgs(Of DepT, T), ByVal undos As IUndoPack)
    MyBase.New(CType(args, ModifiedValueEventArgs(Of T)), undos)
    _Dependent = args.Dependent
  End Sub ' New ( ModifiedDependentValueEventArgs(DepT, T), IUndoPack )

  ''' <summary>
  ''' Builds the args of a completed change from the args that announced it.
  ''' </summary>
  ''' <param name="args">The args of the change before it took place; its current value
  ''' becomes the old value.</param>
  ''' <param name="undos">The undo pack to use in this event</param>
  Public Sub New(ByVal args As ModifyingDependentValueEventArgs(Of DepT, T), ByVal undos As IUndoPack)
    MyBase.New(CType(args, ModifyingValueEventArgs(Of T)), undos)
    _Dependent = args.Dependent
  End Sub ' New ( ModifyingDependentValueEventArgs(DepT, T), IUndoPack )

  ''' <summary>
  ''' An event's args may be less aware of a value once an derived version
  ''' has been created.
  ''' </summary>
  ''' <param name="copy">The event to copy the values from</param>
  Public Sub New(ByVal copy As ModifiedDependentValueWithUndoEventArgs(Of DepT, T))
    ' Shares the source's pack.
    MyBase.New(CType(copy, ModifiedValueWithUndoEventArgs(Of T)))
    _Dependent = copy.Dependent
  End Sub ' New ( ModifiedDependentValueWithUndoEventArgs(DepT, T) )

End Class ' ModifiedDependentValueWithUndoEventArgs

''' <summary>
''' Similar to ModifyingDependentValueEventArgs' Cancel but one step after that.  This is sent
''' when the change of a dependent value was vetoed, and holds the reasons given for the veto.
''' </summary>
''' <typeparam name="DepT">The type of the object the value depends on.</typeparam>
''' <typeparam name="T">The type of the value whose change was canceled.</typeparam>
Public Class ModifyDependentValueCanceledEventArgs(Of DepT, T)
  Inherits ModifyValueCanceledEventArgs(Of T)

  ''' <summary> The object the value belongs to </summary>
  Private _Dependent As DepT

  ''' <summary> The object the value belongs to, such as the key of a dictionary entry </summary>
  Public ReadOnly Property Dependent() As DepT
    Get
      Return _Dependent
    End Get
  End Property ' Dependent

  ''' <summary> A copy constructor for the modify canceled event. </summary>
  ''' <param name="canceledArgs">the args of the cancel event we are recording.</param>
  Public Sub New(ByVal canceledArgs As ModifyingDependentValueEventArgs(Of DepT, T))
    ' NewValue becomes RejectedValue. Cancel and Context are copied and the log is shared, so
    ' the canceled handler sees the reasons the changing handlers gave.
    MyBase.New(CType(canceledArgs, ModifyingValueEventArgs(Of T)))
    _Dependent = canceledArgs.Dependent
  End Sub ' New ( ModifyingDependentValueEventArgs(DepT, T) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ModifyDependentValueCanceledEventArgs(Of DepT, T))
    MyBase.New(CType(copy, ModifyValueCanceledEventArgs(Of T)))
    _Dependent = copy.Dependent
  End Sub ' New ( ModifyDependentValueCanceledEventArgs(DepT, T) )

End Class ' ModifyDependentValueCanceledEventArgs
