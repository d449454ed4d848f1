Imports System.Reflection
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing

''' <summary>
''' Holds shared helpers only, and the private constructor prevents instances. The nested
''' two-parameter EventHandler delegate is what EventHandler(Of O, X) means inside this class,
''' giving handlers a typed sender.
''' </summary>
Public NotInheritable Class UtilFuncs
  ''' <summary>
  ''' Replicate the basic Microsoft EventHandler(Of T) delegate for 
  ''' scenarios where the framework is too old to provide that generic
  ''' delegate.
  ''' </summary>
  ''' <typeparam name="SenderT">Who is raising the event</typeparam>
  ''' <typeparam name="ArgT">Args type available to handling members
  ''' </typeparam>
  ''' <param name="sender">Who dispatched this event</param>
  ''' <param name="args">What information can be provided to the handler 
  ''' about this event</param>
  Public Delegate Sub EventHandler(Of SenderT, ArgT)(
    ByVal sender As SenderT, ByVal args As ArgT
  )

  ''' <summary> Generates a Copy of the given ModifiedDependentValueEventArgs (DDepT,DT) </summary>
  ''' <typeparam name="DepT">The type held within the original event as the Depends</typeparam>
  ''' <typeparam name="T">The type held within the original event as the Value</typeparam>
  ''' <typeparam name="DDepT">The type provided with the copy for the Dependent Item</typeparam>
  ''' <typeparam name="DT">The type provided with the copy for the Value</typeparam>
  ''' <param name="copy">What to Copy </param>
  ''' <returns>A new ModifiedDependentValueEventArgs(DepT,T) </returns>
  ''' <remarks>This supports the downcast copy as well as a conventional copy.</remarks>
  Public Shared Function MakeCopy(Of DepT, T, DDepT As DepT, DT As T)(
      ByVal copy As ModifiedDependentValueEventArgs(Of DDepT, DT)
  ) As ModifiedDependentValueEventArgs(Of DepT, T)
    ' Only OldValue, NewValue and Dependent are passed on. DDepT As DepT and DT As T let both
    ' types widen in one copy.
    Return New ModifiedDependentValueEventArgs(Of DepT, T)(
                                                           copy.OldValue, copy.NewValue,
                                                           copy.Dependent
               )
  End Function ' MakeCopy ( ModifiedDependentValueEventArgs ) As ModifiedDependentValueEventArgs

  ''' <summary>
  ''' Some Classes that property declare events by using Attributes,
  ''' so for those cases we need a way to check that Attribute to
  ''' find the names to look for.  This does that and call the given
  ''' Function for each found event 
  ''' </summary>
  ''' <typeparam name="IT">The class to interrogate</typeparam>
  ''' <param name="inst">the instance to investigate</param>
  ''' <param name="visitFunc">Function to call for each event we find</param>
  Public Shared Sub VisitAllAffiliatedValueEvents(Of IT)(ByVal inst As IT, ByVal visitFunc As Action(Of String))
    ' Uses the runtime type, so properties added by a class derived from IT are visited too. A
    ' Nothing inst throws here.
    Dim evtType As Type = inst.GetType()
    Dim attTp As Type = GetType(EventAffiliatedValueAttribute)
    ' GetProperties with no flags returns public properties only, so a non-public property
    ' carrying the attribute is never visited.
    Dim props() As PropertyInfo = evtType.GetProperties()
    For Each Prop As PropertyInfo In props
      ' With inherit True, an attribute on an overridden base property also counts.
      ' GetCustomAttribute throws AmbiguousMatchException if a property carries more than one
      ' such attribute.
      Dim att As EventAffiliatedValueAttribute
      Try
        att = TryCast(Attribute.GetCustomAttribute(Prop, attTp, True), EventAffiliatedValueAttribute)
      Catch ex As AmbiguousMatchException ' Mono finds the base property by name and type, which an overload makes ambiguous
        att = TryCast(Attribute.GetCustomAttribute(Prop, attTp, False), EventAffiliatedValueAttribute)
      End Try
      If att Is Nothing Then Continue For

      Dim evtBaseNm As String = att.EventBaseName
      ' An empty or Nothing EventBaseName falls back to the property name, so property Foo with
      ' a bare attribute visits "Foo". Names are not de-duplicated; two properties naming the
      ' same base visit it twice.
      If String.IsNullOrEmpty(evtBaseNm) Then evtBaseNm = Prop.Name
      visitFunc(evtBaseNm)
    Next
  End Sub ' VisitAllAffiliatedValueEvents

  Private Shared Function GetHandler(Of T, L)(ByVal inst As T,
                                             ByVal listener As L,
                                             ByVal methName As String,
                                             ByVal throwOnFailure As Boolean,
                                             ByVal methArgs As Type(),
                                             ByVal evt As EventInfo) As [Delegate]

    ' The search covers the listener's type and its base types, including non-public and static
    ' members.
    Dim meth As MethodInfo = FindMethodInfo(methName, listener, methArgs)
    If meth Is Nothing Then
      If throwOnFailure Then Throw New ApplicationError _
         ("A method called " & methName & " was not found in the " &
          "provided object of type " &
          inst.GetType().Name & ".")
      ' With throwOnFailure False, a missing method yields Nothing, and the callers then attach
      ' or detach nothing.
      Return Nothing
    End If

    ' we need to do special handling for generic Methods.
    If meth.IsGenericMethod Then
      ' A generic handler method is closed over the first parameter type of the event delegate's
      ' Invoke. For EventHandler(Of Foo, Bar) that is Foo. MakeGenericMethod throws
      ' ArgumentException, whatever throwOnFailure says, when the method does not have exactly
      ' one type parameter or Foo breaks its constraints.
      Dim argType As Type = evt.EventHandlerType.GetMethod("Invoke").GetParameters()(0).ParameterType
      meth = meth.MakeGenericMethod({argType})
    End If

    ' This CreateDelegate overload throws ArgumentException, independent of throwOnFailure, when
    ' the method's signature doesn't fit the event's handler type. For an instance method,
    ' listener becomes the delegate's target.
    Dim h As [Delegate] = [Delegate].CreateDelegate(evt.EventHandlerType, listener, meth)
    If h Is Nothing AndAlso throwOnFailure Then Throw New ApplicationError _
       ("A handler could not be created to connect " &
        "a listener of type " &
        listener.GetType().Name & " to an instance of type " &
        inst.GetType().Name & ".")
    Return h

  End Function ' GetHandler

  ''' <summary>
  ''' Attach a event handler to the given listener for the given instance's 
  ''' event with the given name
  ''' </summary>
  ''' <typeparam name="T">The class that contains this event</typeparam>
  ''' <typeparam name="L">The listener class </typeparam>
  ''' <param name="inst">The instance to listen to </param>
  ''' <param name="listener">The instance that will be called when the event occurs</param>
  ''' <param name="evtName">Which event to listen to</param>
  ''' <param name="methName">Which method does the handling of this event</param>
  ''' <param name="throwOnFailure">[false(default)|True] True if we should throw an 
  ''' exception if we fail to identify the given event on the inst.  False generates 
  ''' no errors if the event cannot be found.</param>
  ''' <param name="methArgs">[null(default), Type[]] </param>
  Public Shared Sub AddEventHandler(Of T, L)(ByVal inst As T,
                                             ByVal listener As L,
                                             ByVal evtName As String,
                                             ByVal methName As String,
                                             Optional ByVal throwOnFailure As Boolean = False,
                                             Optional ByVal methArgs As Type() = Nothing)
    ' The Nothing checks run before any reflection, so a null inst or listener is either raised
    ' as ApplicationError or silently ignored. For a value type T this test is always False.
    If inst Is Nothing Then
      If throwOnFailure Then
        Throw New ApplicationError("A null instance of type " & GetType(T).Name &
                                   " was sent to the AddEventHandler method.  " &
                                   "This method requires a non-null instance to listen to.")
      End If
      Return
    End If
    If listener Is Nothing Then
      If throwOnFailure Then
        Throw New ApplicationError("A null listener of type " & GetType(L).Name &
                                   " was sent to the AddEventHandler method.  " &
                                   "This method requires a non-null listener.")
      End If
      Return
    End If

    ' GetEvent with only a name finds public events and matches the name case-sensitively.
    Dim evt As EventInfo = inst.GetType().GetEvent(evtName)
    If evt IsNot Nothing Then
      Dim h As [Delegate] = GetHandler(inst, listener, methName,
                                       throwOnFailure, methArgs, evt)
      ' Calling this twice with the same names attaches the handler twice, and the event then
      ' calls it twice per raise.
      If h IsNot Nothing Then evt.AddEventHandler(inst, h)

    ElseIf throwOnFailure Then
      Throw New ApplicationError("Failed to find an event called " & evtName &
                                  " in the instance of type " & inst.GetType().Name & ".")
    End If

  End Sub ' AddEventHandler

  ''' <summary>
  ''' Remove an event handler from the given listener for the given instance's 
  ''' event with the given name
  ''' </summary>
  ''' <typeparam name="T">The class that contains this event</typeparam>
  ''' <typeparam name="L">The listener class </typeparam>
  ''' <param name="inst">The instance to listen to </param>
  ''' <param name="listener">The instance that will be called when the event occurs</param>
  ''' <param name="evtName">Which event to listen to</param>
  ''' <param name="methName">Which method does the handling of this event</param>
  ''' <param name="throwOnFailure">[false(default)|True] True if we should throw an 
  ''' exception if we fail to identify the given event on the inst.  False generates 
  ''' no errors if the event cannot be found.</param>
  ''' <param name="methArgs">[null(default), Type[]] </param>
  Public Shared Sub RemoveEventHandler(Of T, L)(ByVal inst As T,
                                                ByVal listener As L,
                                                ByVal evtName As String,
                                                ByVal methName As String,
                                                Optional ByVal throwOnFailure As Boolean = False,
                                                Optional ByVal methArgs As Type() = Nothing)

    ' Same Nothing handling as attaching, so a null argument is ignored unless throwOnFailure is
    ' True.
    If inst Is Nothing Then
      If throwOnFailure Then
        Throw New ApplicationError("A null instance of type " & GetType(T).Name &
                                   " was sent to the RemoveEventHandler method.  " &
                                   "This method requires a non-null instance to listen to.")
      End If
      Return
    End If
    If listener Is Nothing Then
      If throwOnFailure Then
        Throw New ApplicationError("A null listener of type " & GetType(L).Name &
                                   " was sent to the RemoveEventHandler method.  " &
                                   "This method requires a non-null listener.")
      End If
      Return
    End If

    Dim evt As EventInfo = inst.GetType().GetEvent(evtName)
    If evt IsNot Nothing Then
      ' A new delegate is built for removal. This works because delegates compare equal when
      ' target and method match, so it removes a handler attached earlier with the same listener
      ' and method.
      Dim h As [Delegate] = GetHandler(inst, listener, methName,
                                       throwOnFailure, methArgs, evt)
      ' For an ordinary event, removing a handler that was never attached leaves the event
      ' unchanged.
      If h IsNot Nothing Then evt.RemoveEventHandler(inst, h)

    ElseIf throwOnFailure Then
      Throw New ApplicationError("Failed to find an event called " & evtName &
                                  " in the instance of type " & inst.GetType().Name & ".")
    End If

  End Sub ' RemoveEventHandler

  ''' <summary>
  ''' Provides a quick way to set an attribute value along with its
  ''' Changing, Changed, and Canceled events along with the minimal 
  ''' information needed.
  ''' </summary>
  ''' <typeparam name="O">Which type of object is setting a value (who)</typeparam>
  ''' <typeparam name="T">Which type of value is being modified</typeparam>
  ''' <param name="who">Who are we attempting to set this value on</param>
  ''' <param name="oldVal">What is the value we're setting on the object</param>
  ''' <param name="newVal">What is the value we're wanting to set</param>
  ''' <param name="changingVal">What event are we about to change</param>
  ''' <param name="afterChangingVal">Handles after a change with a single cancel catch, along 
  ''' with a proper return on cancel</param>
  ''' <param name="changedVal">Lets the callers know that the attribute was changed 
  ''' from OldVal to NewVal</param>
  ''' <param name="canceledChange">On cancel, display this error message.</param>
  ''' <param name="context">[value change(default), any string ]What are we setting</param>
  ''' <param name="equalityTester">[null(default), IEqualityComparer(t)]Provide a test of
  ''' when the new value is the same as the current.  This stems the firing of events in
  ''' these scenarios.  Giving a Null value implies that the default equality tester should be used.</param>
  ''' <returns>The Changing Event Args used, which could be used later, possibly.</returns>
  Public Shared Function SimpleSetWithCallbacks(Of O, T)(ByVal who As O,
                                                         ByRef oldVal As T, ByVal newVal As T,
                                                         ByVal changingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal afterChangingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal changedVal As EventHandler(Of O, ModifiedValueEventArgs(Of T)),
                                                         ByVal canceledChange As EventHandler(Of O, ModifyValueCanceledEventArgs(Of T)),
                                                         Optional ByVal context As String = "Value change",
                                                         Optional ByVal equalityTester As IEqualityComparer(Of T) = Nothing
               ) As ReasonedCancelEventArgs

    ' Forwards with no applicator, so assigning through oldVal is the only change made.
    Return SimpleSetWithCallbacks(Of O, T)(who, oldVal, newVal, Nothing,
        changingVal, afterChangingVal, changedval, canceledChange, context, equalityTester
                                           )
  End Function

  ''' <summary>
  ''' Provides a quick way to set an attribute value along with its
  ''' Changing, Changed, and Canceled events along with the minimal 
  ''' information needed.
  ''' </summary>
  ''' <typeparam name="O">Which type of object is setting a value (who)</typeparam>
  ''' <typeparam name="T">Which type of value is being modified</typeparam>
  ''' <param name="who">Who are we attempting to set this value on</param>
  ''' <param name="oldVal">What is the value we're setting on the object</param>
  ''' <param name="newVal">What is the value we're wanting to set</param>
  ''' <param name="applicator">What is the sub to call </param>
  ''' <param name="changingVal">What event are we about to change</param>
  ''' <param name="afterChangingVal">Handles after a change with a single cancel catch, along 
  ''' with a proper return on cancel</param>
  ''' <param name="changedVal">Lets the callers know that the attribute was changed 
  ''' from OldVal to NewVal</param>
  ''' <param name="canceledChange">On cancel, display this error message.</param>
  ''' <param name="context">[value change(default), any string ]What are we setting</param>
  ''' <param name="equalityTester">[null(default), IEqualityComparer(t)]Provide a test of
  ''' when the new value is the same as the current.  This stems the firing of events in
  ''' these scenarios.  Giving a Null value implies that the default equality tester should be used.</param>
  ''' <returns>The Changing Event Args used, which could be used later, possibly.</returns>
  Public Shared Function SimpleSetWithCallbacks(Of O, T)(ByVal who As O,
                                                         ByRef oldVal As T, ByVal newVal As T,
                                                         ByVal applicator As Util.UtilFuncs.UnarySub(Of T),
                                                         ByVal changingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal afterChangingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal changedVal As EventHandler(Of O, ModifiedValueEventArgs(Of T)),
                                                         ByVal canceledChange As EventHandler(Of O, ModifyValueCanceledEventArgs(Of T)),
                                                         Optional ByVal context As String = "Value change",
                                                         Optional ByVal equalityTester As IEqualityComparer(Of T) = Nothing
               ) As ReasonedCancelEventArgs

    ' These args are what every changing handler receives and what is returned.
    Dim changeArg As New ModifyingValueEventArgs(Of T)(oldVal, newVal, context)
    ' The default comparer uses IEquatable(Of T) or Equals. For a class without an override, two
    ' distinct instances with equal contents count as different and do raise events.
    If equalityTester Is Nothing Then equalityTester = EqualityComparer(Of T).Default
    ' Equal values return at once with Cancel True and no handlers run. A True Cancel on the
    ' result can therefore also mean there was nothing to change, and that case has no log
    ' entries. For example, oldVal 5 and newVal 5 give Cancel True and leave the field
    ' untouched; two Nothing values are equal too.
    changeArg.Cancel = equalityTester.Equals(oldVal, newVal)
    If changeArg.Cancel Then Return changeArg

    ' afterChangingVal runs only when changingVal is given. It sees the combined result of every
    ' handler in the changing delegate, since they all share changeArg and any of them may set
    ' or clear Cancel.
    If changingVal IsNot Nothing Then
      ' Exceptions from changing handlers are outside the Try and reach the caller with oldVal
      ' unchanged.
      changingVal(who, changeArg)

      If afterChangingVal IsNot Nothing Then afterChangingVal(who, changeArg)
    End If

    If changeArg.Cancel Then
      If canceledChange IsNot Nothing Then
        ' The canceled args share changeArg's log, so they carry every reason the changing
        ' handlers gave.
        canceledChange(who, New ModifyValueCanceledEventArgs(Of T)(changeArg))
      End If
      Return changeArg
    End If

    Try
      ' Saved because oldVal is ByRef and is overwritten next, while the changed args need the
      ' prior value.
      Dim oldInternalVal As T = oldVal
      ' The assignment comes before the applicator and changed handlers. When oldVal is the
      ' backing field, they already read the new value.
      oldVal = newVal
      If applicator IsNot Nothing Then applicator(newVal)
      If changedVal IsNot Nothing Then changedVal(who, _
          New ModifiedValueEventArgs(Of T)(oldInternalVal, newVal))
    Catch tx As Exception
      ' A throw from the applicator or a changed handler cancels with its message, but oldVal
      ' already holds newVal and is not put back. The canceled handler then runs against the
      ' changed field, and an exception from canceledChange itself propagates.
      changeArg.CancelWithReason(tx.Message)
      If canceledChange IsNot Nothing Then
        canceledChange(who, New ModifyValueCanceledEventArgs(Of T)(changeArg))
      End If
    End Try
    ' Returns the same args object the changing handlers saw; its Cancel flag and log give the
    ' outcome.
    Return changeArg
  End Function

  ''' <summary>
  ''' Provides a quick way to set an attribute value along with its
  ''' Changing, Changed, and Canceled events along with the minimal 
  ''' information needed.
  ''' </summary>
  ''' <typeparam name="O">Which type of object is setting a value (who)</typeparam>
  ''' <typeparam name="T">Which type of value is being modified</typeparam>
  ''' <param name="who">Who are we attempting to set this value on</param>
  ''' <param name="oldVal">What is the value we're setting on the object</param>
  ''' <param name="newVal">What is the value we're wanting to set</param>
  ''' <param name="changingVal">What event are we about to change</param>
  ''' <param name="afterChangingVal">Handles after a change with a single cancel catch, along 
  ''' with a proper return on cancel</param>
  ''' <param name="changedVal">Lets the callers know that the attribute was changed. 
  ''' from OldVal to NewVal</param>
  ''' <param name="canceledChange">On cancel, display this error message.</param>
  ''' <param name="context">[value change(default), any string ]What are we setting</param>
  ''' <param name="undos">[null(default), IUndoPack]The Undo Pack to add the undo of
  ''' setting the new value to.  Passed to the EventArgs that are generated, so an application
  ''' can figure out which Pack for an Event</param>
  ''' <param name="equalityTester">[null(default), IEqualityComparer(t)]Provide a test of
  ''' when the new value is the same as the current.  This stems the firing of events in
  ''' these scenarios.  Giving a Null value implies that the default equality tester should be used.</param>
  ''' <returns>The Changing Event Args used, which could be used later, possibly.</returns>
  Public Shared Function SimpleSetWithCallbacks(Of O, T)(ByVal who As O,
                                                         ByRef oldVal As T, ByVal newVal As T,
                                                         ByVal changingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal afterChangingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal changedVal As EventHandler(Of O, ModifiedValueWithUndoEventArgs(Of T)),
                                                         ByVal canceledChange As EventHandler(Of O, ModifyValueCanceledEventArgs(Of T)),
                                                         Optional ByVal context As String = "Value change",
                                                         Optional ByVal undos As IUndoPack = Nothing,
                                                         Optional ByVal equalityTester As IEqualityComparer(Of T) = Nothing
               ) As ReasonedCancelEventArgs

    ' Forwards with no applicator to the overload that builds undo-aware changed args.
    Return SimpleSetWithCallbacks(Of O, T)(who, oldVal, newVal, Nothing,
        changingVal, afterChangingVal, changedval, canceledChange,
        context, undos, equalityTester
                                           )
  End Function ' SimpleSetWithCallbacks

  ''' <summary>
  ''' Provides a quick way to set an attribute value along with its
  ''' Changing, Changed, and Canceled events along with the minimal 
  ''' information needed.
  ''' </summary>
  ''' <typeparam name="O">Which type of object is setting a value (who)</typeparam>
  ''' <typeparam name="T">Which type of value is being modified</typeparam>
  ''' <typeparam name="Moding">The type used for the CHanging operation</typeparam>
  ''' <typeparam name="Moded">The type used for the CHanged operation</typeparam>
  ''' <param name="who">Who are we attempting to set this value on</param>
  ''' <param name="oldVal">What is the value we're setting on the object</param>
  ''' <param name="newVal">What is the value we're wanting to set</param>
  ''' <param name="applicator">What is the sub to call </param>
  ''' <param name="changingVal">What event are we about to change</param>
  ''' <param name="afterChangingVal">Handles after a change with a single cancel catch, along 
  ''' with a proper return on cancel</param>
  ''' <param name="changedVal">Lets the callers know that the attribute was changed. 
  ''' from OldVal to NewVal</param>
  ''' <param name="canceledChange">On cancel, display this error message.</param>
  ''' <param name="doing">The ModifyingValueEventArgs derived type to use.</param>
  ''' <param name="doneCrtr">Creates the Done Args that should match our Moded type.</param>
  ''' <param name="canceledCtr">Creates the Canceled Args that should match our Moding type.</param>
  ''' <param name="context">[value change(default), any string ]What are we setting</param>
  ''' <param name="undos">[null(default), IUndoPack]The Undo Pack to add the undo of
  ''' setting the new value to.  Passed to the EventArgs that are generated, so an application
  ''' can figure out which Pack for an Event</param>
  ''' <param name="equalityTester">[null(default), IEqualityComparer(t)]Provide a test of
  ''' when the new value is the same as the current.  This stems the firing of events in
  ''' these scenarios.  Giving a Null value implies that the default equality tester should be used.</param>
  ''' <returns>The Changing Event Args used, which could be used later, possibly.</returns>
  Public Shared Function SimpleSetWithCallbacks(Of O, T, Moding As ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs
                                               )(ByVal who As O,
                                                         ByRef oldVal As T, ByVal newVal As T,
                                                         ByVal applicator As Util.UtilFuncs.UnarySub(Of T),
                                                         ByVal changingVal As EventHandler(Of O, Moding),
                                                         ByVal afterChangingVal As EventHandler(Of O, Moding),
                                                         ByVal changedVal As EventHandler(Of O, Moded),
                                                         ByVal canceledChange As EventHandler(Of O, ModCancld),
                                                         ByVal doing As Moding,
                                                         ByVal doneCrtr As Util.UtilFuncs.TernaryFunction(Of Moded, T, T, IUndoPack),
                                                         ByVal canceledCtr As Util.UtilFuncs.UnaryFunction(Of ModCancld, Moding),
                                                         Optional ByVal context As String = "Value change",
                                                         Optional ByVal undos As IUndoPack = Nothing,
                                                         Optional ByVal equalityTester As IEqualityComparer(Of T) = Nothing
               ) As ReasonedCancelEventArgs

    If equalityTester Is Nothing Then equalityTester = EqualityComparer(Of T).Default
    ' Overwrites any Cancel the caller set on doing, so args built with initCanceled True still
    ' go ahead when the values differ. The values inside doing are not compared with oldVal and
    ' newVal, so the caller keeps them consistent.
    doing.Cancel = equalityTester.Equals(oldVal, newVal)
    If doing.Cancel Then Return doing

    If changingVal IsNot Nothing Then
      ' Handlers receive the caller's own doing object, so any reasons they add stay on it for
      ' the caller.
      changingVal(who, doing)

      If afterChangingVal IsNot Nothing Then afterChangingVal(who, doing)
    End If

    If doing.Cancel Then
      If canceledChange IsNot Nothing Then
        ' canceledCtr serves both this refusal and the exception path below.
        canceledChange(who, canceledCtr(doing))
      End If
      Return doing
    End If

    Try
      Dim oldInternalVal As T = oldVal
      ' Same order as the non-generic overload: the field is set before the applicator and
      ' doneCrtr run, and it is not restored if either throws.
      oldVal = newVal
      If applicator IsNot Nothing Then applicator(newVal)
      If changedVal IsNot Nothing Then
        ' undos goes to doneCrtr as given, Nothing included.
        changedVal(who, doneCrtr(oldInternalVal, newVal, undos))
      End If
    Catch tx As Exception
      ' The exception message is the only trace of the failure; the exception itself is not
      ' rethrown.
      doing.CancelWithReason(tx.Message)
      If canceledChange IsNot Nothing Then
        canceledChange(who, canceledCtr(doing))
      End If
    End Try
    Return doing
  End Function


  ''' <summary>
  ''' Provides a quick way to set an attribute value along with its
  ''' Changing, Changed, and Canceled events along with the minimal 
  ''' information needed.
  ''' </summary>
  ''' <typeparam name="O">Which type of object is setting a value (who)</typeparam>
  ''' <typeparam name="T">Which type of value is being modified</typeparam>
  ''' <param name="who">Who are we attempting to set this value on</param>
  ''' <param name="oldVal">What is the value we're setting on the object</param>
  ''' <param name="newVal">What is the value we're wanting to set</param>
  ''' <param name="applicator">What is the sub to call with NewVal </param>
  ''' <param name="changingVal">What event are we about to change</param>
  ''' <param name="afterChangingVal">Handles after a change with a single cancel catch, along 
  ''' with a proper return on cancel</param>
  ''' <param name="changedVal">Lets the callers know that the attribute was changed. 
  ''' from OldVal to NewVal</param>
  ''' <param name="canceledChange">On cancel, display this error message.</param>
  ''' <param name="context">[value change(default), any string ]What are we setting</param>
  ''' <param name="undos">[null(default), IUndoPack]The Undo Pack to add the undo of
  ''' setting the new value to.  Passed to the EventArgs that are generated, so an application
  ''' can figure out which Pack for an Event</param>
  ''' <param name="equalityTester">[null(default), IEqualityComparer(t)]Provide a test of
  ''' when the new value is the same as the current.  This stems the firing of events in
  ''' these scenarios.  Giving a Null value implies that the default equality tester should be used.</param>
  ''' <returns>The Changing Event Args used, which could be used later, possibly.</returns>
  Public Shared Function SimpleSetWithCallbacks(Of O, T)(ByVal who As O,
                                                         ByRef oldVal As T, ByVal newVal As T,
                                                         ByVal applicator As Util.UtilFuncs.UnarySub(Of T),
                                                         ByVal changingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal afterChangingVal As EventHandler(Of O, ModifyingValueEventArgs(Of T)),
                                                         ByVal changedVal As EventHandler(Of O, ModifiedValueWithUndoEventArgs(Of T)),
                                                         ByVal canceledChange As EventHandler(Of O, ModifyValueCanceledEventArgs(Of T)),
                                                         Optional ByVal context As String = "Value change",
                                                         Optional ByVal undos As IUndoPack = Nothing,
                                                         Optional ByVal equalityTester As IEqualityComparer(Of T) = Nothing
               ) As ReasonedCancelEventArgs

    ' Context goes onto the changing args, and from there into any canceled args built from
    ' them.
    Dim changeArg As New ModifyingValueEventArgs(Of T)(oldVal, newVal, context)
    Return SimpleSetWithCallbacks(Of O, T,
                    ModifyingValueEventArgs(Of T),
                    ModifiedValueWithUndoEventArgs(Of T), ModifyValueCanceledEventArgs(Of T))(
                                                     who, oldVal, newVal, applicator,
                                                     changingVal, afterChangingVal, changedVal, canceledChange,
                                                     changeArg, AddressOf DoneCreator(Of T), AddressOf CanceledCreator(Of T),
                                                     context, undos, equalityTester
                                                    )
  End Function ' SimpleSetWithCallbacks

  ''' <summary>
  ''' Creates a Done arg of the ModifiedValueWithUndoEventArgs(Of T) Type
  ''' </summary>
  ''' <typeparam name="T">The type of the modified value</typeparam>
  ''' <param name="oldVal">the old value we replace.</param>
  ''' <param name="newVal">the new value.</param>
  ''' <param name="undos">The Undo pack to use when we're done</param>
  ''' <returns>The args describing the completed change.</returns>
  Public Shared Function DoneCreator(Of T)(ByVal oldVal As T, ByVal newVal As T,
                                               ByVal undos As IUndoPack
                                               ) As ModifiedValueWithUndoEventArgs(Of T)
    ' Exists so it can be passed as the doneCrtr function to the generic overload.
    Return New ModifiedValueWithUndoEventArgs(Of T)(oldVal, newVal, undos)
  End Function

  ''' <summary>
  ''' Creates a Canceled event args for the given ModifyingValueEventArgs(Of T) parent.
  ''' </summary>
  ''' <typeparam name="T">The type of the value the parent holds and we are wiring</typeparam>
  ''' <param name="doing">What event to create the next event in our series</param>
  ''' <returns>The args describing the canceled change.</returns>
  Public Shared Function CanceledCreator(Of T)(ByVal doing As ModifyingValueEventArgs(Of T)
                                               ) As ModifyValueCanceledEventArgs(Of T)
    ' Copies Cancel and shares doing's log. RejectedValue comes from its NewValue.
    Return New ModifyValueCanceledEventArgs(Of T)(doing)
  End Function

  ''' <summary> Find a method on the given listener </summary>
  ''' <typeparam name="L">THe type of the given object</typeparam>
  ''' <param name="name">the name of the method to find</param>
  ''' <param name="listener">the object to investigate</param>
  ''' <param name="methArgs">[null(d)|type()]what parameters, if any, does
  ''' this have</param>
  ''' <returns>The methodInfo found (or returns null if none are found) </returns>
  Protected Shared Function FindMethodInfo(Of L)(ByVal name As String,
                                                 ByVal listener As L,
                                                 Optional ByVal methArgs As Type() = Nothing
                                                ) As MethodInfo
    ' Uses the listener's runtime type, so a Nothing listener throws here. The public callers
    ' check for it first.
    Return FindMethodInfo(name, listener.GetType(), methArgs)
  End Function ' FindMethodInfo

  ''' <summary>
  ''' Look for the classMember with the given name and parameters within
  ''' in the given type.  Recursively, checks parents until it finds
  ''' a matching method.  There is no support overloading this way
  ''' </summary>
  ''' <param name="name">the name of the method to find</param>
  ''' <param name="inType">the type to investigate</param>
  ''' <param name="methArgs">[null(d)|type()]what parameters, if any, does
  ''' this have</param>
  ''' <returns>The methodInfo found (or returns null if none are found) </returns>
  Protected Shared Function FindMethodInfo(ByVal name As String,
                                           ByVal inType As Type, Optional ByVal methArgs As Type() = Nothing
                                          ) As MethodInfo

    Dim meth As MethodInfo = Nothing

    If methArgs Is Nothing Then
      ' Without parameter types, GetMethod throws AmbiguousMatchException when a type declares
      ' more than one method of that name, so overloaded handlers need methArgs.
      meth = inType.GetMethod(name,
                     BindingFlags.Instance Or
                     BindingFlags.Static Or
                     BindingFlags.Public Or
                     BindingFlags.NonPublic Or
                     BindingFlags.FlattenHierarchy
                     )
    Else
      ' methArgs must match the parameter types exactly and in order.
      meth = inType.GetMethod(name,
                              BindingFlags.Instance Or
                              BindingFlags.Static Or
                              BindingFlags.Public Or
                              BindingFlags.NonPublic Or
                              BindingFlags.FlattenHierarchy,
                              Nothing, methArgs, Nothing
                              )
    End If
    ' GetMethod does not return private methods declared on a base type even with NonPublic, so
    ' the search walks BaseType. It stops at Object, whose BaseType is Nothing.
    If meth Is Nothing Then
      Dim baseT As Type = inType.BaseType
      If baseT Is Nothing Then Return Nothing
      Return FindMethodInfo(name, baseT, methArgs)
    End If
    Return meth
  End Function ' FindMethodInfo

  ''' <summary> A private constructor to prevent default construction. </summary>
  Private Sub New()
  End Sub ' New()
End Class ' UtilFuncs
