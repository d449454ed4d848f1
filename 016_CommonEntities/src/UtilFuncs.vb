Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports System.Reflection

''' <summary>
''' Contains entity-focussed utility functions, as well as utility functions for linking properties to
'''   Databinding.ObservableKeyedBindingListWithUndo-s.
''' </summary>
Public Class UtilFuncs

#Region " ObservableCollectionOfEntityWithUndoTie "

   ''' <summary>
   ''' Simple utility class used in ties between observable collections and their containing properties.
   ''' </summary>
   Public Class ObservableCollectionOfEntityWithUndoTie(Of KeyT, T As {IEntity, PropertyChangedBase}, ValT As IEntity)

#Region " Constructors "

      ''' <summary>
      ''' Constructor, using struct events and naming convention based on item type.
      ''' </summary>
      ''' <param name="owner">The object that "owns" the observable collection (the object containing the "property").</param>
      ''' <param name="obsList">The actual observable collection object.</param>
      ''' <param name="propName">The name of the collection property, used for the collection changed event.</param>
      ''' <param name="itemType">The type of the items in the collection.  The names of the add, remove and (maybe) move events 
      '''   on owner will conform to this string (e.g. "AddingItem", "RemovedItem", etc.</param>
      ''' <param name="createFunc">Optional function that generates new items (for auto-adding of new items) for the collection.</param>
      Public Sub New(owner As T, obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT), propName As String, itemType As String,
                        Optional createFunc As Func(Of ValT) = Nothing)
         ' Naming-convention mode: no delegates are stored. Each event property builds the owner's
         ' event name from itemType and looks it up by reflection on every access.
         _TiedObject = owner
         myObservable = obsList
         _PropertyChangeName = propName
         ' True selects the reflection lookup in every event property below.
         _reExtract = True
         _itemType = itemType
         _CreateFunc = createFunc
      End Sub

      Public Sub New(owner As T, obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT), propName As String,
                     itemType As String, fromItemStr As String, Optional createFunc As Func(Of ValT) = Nothing)
         Me.New(owner, obsList, propName, itemType, createFunc)
         ' FromEntityStr is a ReadOnly property, so it can be assigned only inside a constructor,
         ' after the chained call has set everything else.
         _FromEntityStr = fromItemStr
      End Sub

      ''' <summary>
      ''' Constructor, taking explicit add, remove and move Events for hooking.
      ''' </summary>
      ''' <param name="owner">The object that "owns" the observable collection (the object containing the "property").</param>
      ''' <param name="obsList">The actual observable collection object.</param>
      ''' <param name="propName">The name of the collection property, used for the collection changed event.</param>
      ''' <param name="addingEvt">The event used there when items are added to the collection.</param>
      ''' <param name="afterAddingEvt">After-the-fact event for given items being added to the collection.</param>
      ''' <param name="addedEvt">The event used there when items had been added to the collection.</param>
      ''' <param name="addCanceledEvt">The event used when addition to the collection was canceled.</param>
      ''' <param name="removingEvt">The event used there when items are removed from the collection.</param>
      ''' <param name="afterRemovingEvt">The event used there after items have begun to be removed from the collection.</param>
      ''' <param name="removedEvt">The event used there when items have been removed from the collection.</param>
      ''' <param name="removeCanceledEvt">The event used when removed from the collection was canceled.</param>
      ''' <param name="movingEvt">The event used when the object at one index in the collection moves to another index.</param>
      ''' <param name="afterMovingEvt">The event used there after moving object(s) within the collection has begun.</param>
      ''' <param name="movedEvt">The event used when the object at one index id moved within the collection.</param>
      ''' <param name="moveCanceledEvt">The event used whn moving an object within the collection was canceled.</param>
      ''' <param name="createFunc">Optional function that generates new items (for auto-adding of new items) for the collection.</param>
      ''' <remarks>The event params MUST be typed exactly as follows:
      ''' <para>-<paramref name="addingEvt"/>:
      ''' EventHandler(Of T, ModifyingListEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="afterAddingEvt"/>:
      ''' EventHandler(Of T, ModifyingListEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="addedEvt"/>:
      ''' EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="addCanceledEvt"/>:
      ''' EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="removingEvt"/>:
      ''' EventHandler(Of T, ModifyingListEventArgs(Of ValT) ) </para> 
      ''' <para>-<paramref name="afterRemovingEvt"/>:
      ''' EventHandler(Of T, ModifyingListEventArgs(Of ValT) ) </para> 
      ''' <para>-<paramref name="removedEvt"/>:
      ''' EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT) ) </para> 
      ''' <para>-<paramref name="removeCanceledEvt"/>:
      ''' EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT) ) </para> 
      ''' <para>-<paramref name="movingEvt"/>: 
      ''' EventHandler(Of T, MovingListItemEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="afterMovingEvt"/>:
      ''' EventHandler(Of T, MovingListItemEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="movedEvt"/>: 
      ''' EventHandler(Of T, MovedListItemWithUndoEventArgs(Of ValT) ) </para>
      ''' <para>-<paramref name="moveCanceledEvt"/>: 
      ''' EventHandler(Of T, MoveListItemCanceledEventArgs(Of ValT) ) </para>
      ''' </remarks>
      Public Sub New(owner As T, obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT), propName As String,
                     addingEvt As [Delegate], afterAddingEvt As [Delegate], addedEvt As [Delegate], addCanceledEvt As [Delegate],
                     removingEvt As [Delegate], afterRemovingEvt As [Delegate], removedEvt As [Delegate], removeCanceledEvt As [Delegate],
                     movingEvt As [Delegate], afterMovingEvt As [Delegate], movedEvt As [Delegate], moveCanceledEvt As [Delegate],
                     Optional createFunc As Func(Of ValT) = Nothing)
         ' Explicit mode: the twelve delegates are fixed here, and _itemType stays Nothing because
         ' it is never read in this mode. A Nothing delegate simply makes the matching handler do
         ' nothing.
         myObservable = obsList
         _TiedObject = owner
         _PropertyChangeName = propName
         _CreateFunc = createFunc
         _addingEvt = addingEvt
         _afterAddingEvt = afterAddingEvt
         _addedEvt = addedEvt
         _addCancelEvt = addCanceledEvt
         _removingEvt = removingEvt
         _afterRemovingEvt = afterRemovingEvt
         _removedEvt = removedEvt
         _removeCancelEvt = removeCanceledEvt
         _movingEvt = movingEvt
         _afterMovingEvt = afterMovingEvt
         _movedEvt = movedEvt
         _moveCancelEvt = moveCanceledEvt
         ' False makes every event property return the stored field instead of searching the
         ' owner.
         _reExtract = False
      End Sub

      Public Sub New(owner As T, obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT), propName As String,
                     fromItemStr As String, addingEvt As [Delegate], afterAddingEvt As [Delegate], addedEvt As [Delegate],
                     addCanceledEvt As [Delegate], removingEvt As [Delegate], afterRemovingEvt As [Delegate], removedEvt As [Delegate],
                     removeCanceledEvt As [Delegate], movingEvt As [Delegate], afterMovingEvt As [Delegate], movedEvt As [Delegate],
                     moveCanceledEvt As [Delegate], Optional createFunc As Func(Of ValT) = Nothing)
         ' The chained call stores the delegates; only FromEntityStr is added afterwards.
         Me.New(owner, obsList, propName, addingEvt, afterAddingEvt, addedEvt, addCanceledEvt, removingEvt, afterRemovingEvt, removedEvt,
                removeCanceledEvt, movingEvt, afterMovingEvt, movedEvt, moveCanceledEvt, createFunc)
         _FromEntityStr = fromItemStr
      End Sub

#End Region  'Constructors

#Region " Private Fields "

      ''' <summary>
      ''' useExtractor flag, used to determine whether to use "extractor" functions versus event fields. 
      ''' </summary>
      ''' <remarks>
      ''' Used to distinguish whether to use the "extractor" functions or the fixed event fields.
      ''' </remarks>
      Private ReadOnly _reExtract As Boolean

      ''' <summary>
      ''' If this tie uses "extractor" functions, then this holds the item type (lacking the finishing "Added/Removed/Moved/(param")
      ''' </summary>
      Private ReadOnly _itemType As String

      ''' <summary>
      ''' These twelve fields are set only by the explicit-event constructors and are Nothing in
      ''' naming-convention mode.
      ''' </summary>
      Private ReadOnly _addingEvt As [Delegate]
      Private ReadOnly _afterAddingEvt As [Delegate]
      Private ReadOnly _addedEvt As [Delegate]
      Private ReadOnly _addCancelEvt As [Delegate]

      Private ReadOnly _removingEvt As [Delegate]
      Private ReadOnly _afterRemovingEvt As [Delegate]
      Private ReadOnly _removedEvt As [Delegate]
      Private ReadOnly _removeCancelEvt As [Delegate]

      Private ReadOnly _movingEvt As [Delegate]
      Private ReadOnly _afterMovingEvt As [Delegate]
      Private ReadOnly _movedEvt As [Delegate]
      Private ReadOnly _moveCancelEvt As [Delegate]

#End Region  'Private Fields

#Region " Public Properties "

      ''' <summary>
      ''' The observable list object tied to the object property.
      ''' </summary>
      Private WithEvents myObservable As ObservableKeyedBindingListWithUndo(Of KeyT, ValT)

      ''' <summary>
      ''' The object tied to the observable collection.
      ''' </summary>
      Public ReadOnly Property TiedObject As T

      ''' <summary>
      ''' If non-null, this string is used as an "adder" when making undo pack contexts, in place of the
      ''' tied object's type and name string (#1).
      ''' </summary>
      Public ReadOnly Property FromEntityStr As String = Nothing

      ''' <summary>
      ''' Collection property name on the object, used for collection change events.
      ''' </summary>
      Public ReadOnly Property PropertyChangeName As String

      ''' <summary>
      ''' Function to create new item for the collection, for auto-addition.
      ''' </summary>
      Public ReadOnly Property CreateFunc As Func(Of ValT)

      ''' <summary>
      ''' Flag indicating whether events on the collection are currently supressed (True) or active (False).
      ''' </summary>
      Public Property EventsSuspended As Boolean = False

      Public ReadOnly Property AddingEvent As [Delegate]
         Get
            ' In naming-convention mode every read repeats the reflection lookup, so handlers
            ' attached to or removed from the owner after the tie was built are honoured. In
            ' explicit mode the delegate stored at construction is returned unchanged, whatever
            ' has since been attached to the owner.
            If Not _reExtract Then Return _addingEvt
            Return GetEventHandler("Adding{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property AfterAddingEvent As [Delegate]
         Get
            If Not _reExtract Then Return _afterAddingEvt
            Return GetEventHandler("AfterAdding{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property AddedEvent As [Delegate]
         Get
            If Not _reExtract Then Return _addedEvt
            Return GetEventHandler("Added{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property AddCanceledEvent As [Delegate]
         Get
            If Not _reExtract Then Return _addCancelEvt
            Return GetEventHandler("Add{0}Canceled", _itemType)
         End Get
      End Property

      Public ReadOnly Property RemovingEvent As [Delegate]
         Get
            If Not _reExtract Then Return _removingEvt
            Return GetEventHandler("Removing{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property AfterRemovingEvent As [Delegate]
         Get
            If Not _reExtract Then Return _afterRemovingEvt
            Return GetEventHandler("AfterRemoving{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property RemovedEvent As [Delegate]
         Get
            If Not _reExtract Then Return _removedEvt
            Return GetEventHandler("Removed{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property RemoveCanceledEvent As [Delegate]
         Get
            If Not _reExtract Then Return _removeCancelEvt
            Return GetEventHandler("Remove{0}Canceled", _itemType)
         End Get
      End Property

      Public ReadOnly Property MovingEvent As [Delegate]
         Get
            If Not _reExtract Then Return _movingEvt
            Return GetEventHandler("Moving{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property AfterMovingEvent As [Delegate]
         Get
            If Not _reExtract Then Return _afterMovingEvt
            Return GetEventHandler("AfterMoving{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property MovedEvent As [Delegate]
         Get
            If Not _reExtract Then Return _movedEvt
            Return GetEventHandler("Moved{0}", _itemType)
         End Get
      End Property

      Public ReadOnly Property MoveCanceledEvent As [Delegate]
         Get
            If Not _reExtract Then Return _moveCancelEvt
            Return GetEventHandler("Move{0}Canceled", _itemType)
         End Get
      End Property

      Public ReadOnly Property ObservableCollection As ObservableKeyedBindingListWithUndo(Of KeyT, ValT)
         Get
            Return myObservable
         End Get
      End Property

#End Region  'Properties

#Region " Methods "

#Region " Event Handlers "

      Private Sub myObservable_AddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ValT)) _
         Handles myObservable.AddingItem
         ' This check comes first in every handler of the tie. While EventsSuspended is True the
         ' list still changes, but the owner receives no events and no property-changed notice, no
         ' undo record is built, and new items are not made through CreateFunc.
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AddingEvent
         If evt Is Nothing Then Exit Sub
         ' The context is stored in args before the owner's handlers run, so they can read it.
         ' With FromEntityStr empty it reads "Addition of <item text> to <owner type and ID>.",
         ' and otherwise FromEntityStr takes the owner's place.
         args.Context = If(String.IsNullOrEmpty(FromEntityStr), MakeAdditionContext(Of T, ValT)(TiedObject, args),
                                                               MakeAdditionContext(FromEntityStr, args))
         ' DynamicInvoke passes exactly (owner, args). Each delegate must take two parameters that
         ' accept these types, or the call throws at run time. An exception thrown by a handler
         ' arrives wrapped in a TargetInvocationException.
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_AfterAddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ValT)) _
         Handles myObservable.AfterAddingItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AfterAddingEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_AddedItem(sender As Object, args As Events.ModifiedListEventArgs(Of ValT)) _
         Handles myObservable.AddedItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AddedEvent
         ' Raised before the Added delegate is checked, so bindings on the owner's collection
         ' property update even when nothing listens to the Added event.
         RaisePropertyChangedOnTiedObject()
         If evt Is Nothing Then Exit Sub
         Dim undoPack As IUndoPack = UtilFuncs.CreateUndoableListInsert(myObservable, evt, args,
                                                                        If(String.IsNullOrEmpty(FromEntityStr),
                                                                           TiedObject.GetTypeAndIDString(), FromEntityStr))
         ' When no undo pack can be resolved, the Added listeners are not called at all, so they
         ' never see an addition that has no undo record.
         If undoPack Is Nothing Then Exit Sub
         ' Listeners receive the original args wrapped together with the pack. The Added delegate
         ' must therefore accept ModifiedListWithUndoEventArgs(Of ValT), not the plain list args
         ' that the list itself raises.
         evt.DynamicInvoke(TiedObject, New ModifiedListWithUndoEventArgs(Of ValT)(args, undoPack))
      End Sub

      Private Sub myObservable_AddItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of ValT)) _
         Handles myObservable.AddItemCanceled
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AddCanceledEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_RemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ValT)) _
         Handles myObservable.RemovingItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = RemovingEvent
         If evt Is Nothing Then Exit Sub
         args.Context = If(String.IsNullOrEmpty(FromEntityStr), MakeRemovalContext(Of T, ValT)(TiedObject, args),
                                                                MakeRemovalContext(FromEntityStr, args))
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_AfterRemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ValT)) _
         Handles myObservable.AfterRemovingItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AfterRemovingEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_RemovedItem(sender As Object, args As Events.ModifiedListEventArgs(Of ValT)) _
         Handles myObservable.RemovedItem
         If EventsSuspended Then Exit Sub
         ' Raised before the Removed delegate is fetched and checked, so property bindings update
         ' even without Removed listeners.
         RaisePropertyChangedOnTiedObject()
         Dim evt As [Delegate] = RemovedEvent
         If evt Is Nothing Then Exit Sub
         ' The record is a checked remove; as with additions, no pack means the Removed listeners
         ' are skipped.
         Dim undoPack As IUndoPack = UtilFuncs.CreateCheckedUndoableListRemove(myObservable, evt, args,
                                                                               If(String.IsNullOrEmpty(FromEntityStr),
                                                                                  TiedObject.GetTypeAndIDString(), FromEntityStr))
         If undoPack Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, New ModifiedListWithUndoEventArgs(Of ValT)(args, undoPack))
      End Sub

      Private Sub myObservable_RemoveItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of ValT)) _
         Handles myObservable.RemoveItemCanceled
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = RemoveCanceledEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ValT)) _
         Handles myObservable.MovingItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = MovingEvent
         If evt Is Nothing Then Exit Sub
         Dim src As String = If(String.IsNullOrEmpty(FromEntityStr), TiedObject.GetTypeAndIDString(), FromEntityStr)
         ' The move context uses the string overload of MakeMovingItemContext, so the item's own
         ' type-and-ID text is combined with the chosen source string.
         args.Context = MakeMovingItemContext(src, args)
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ValT)) _
         Handles myObservable.AfterMovingItem
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = AfterMovingEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ValT)) _
         Handles myObservable.MovedItem
         If EventsSuspended Then Exit Sub
         RaisePropertyChangedOnTiedObject()
         Dim evt As [Delegate] = MovedEvent
         If evt Is Nothing Then Exit Sub
         ' The pack records Move(Integer, Integer) calls in both directions; see
         ' CreateComplementaryMethodUndoForMove below. Listeners then get it wrapped in
         ' MovedListItemWithUndoEventArgs.
         Dim undoPack As IUndoPack = UtilFuncs.CreateComplementaryMethodUndoForMove(TiedObject, myObservable, args)
         evt.DynamicInvoke(TiedObject, New MovedListItemWithUndoEventArgs(Of ValT)(args, undoPack))
      End Sub

      Private Sub myObservable_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of ValT)) _
         Handles myObservable.MoveItemCanceled
         If EventsSuspended Then Exit Sub
         Dim evt As [Delegate] = MoveCanceledEvent
         If evt Is Nothing Then Exit Sub
         evt.DynamicInvoke(TiedObject, args)
      End Sub

      Private Sub myObservable_CreateNewItem(forList As Object, ByRef item As ValT) _
         Handles myObservable.CreateNewItem
         ' The item is passed ByRef. When events are suspended or no CreateFunc was given it is
         ' left exactly as the list passed it in.
         If EventsSuspended OrElse CreateFunc Is Nothing Then Exit Sub
         item = CreateFunc.Invoke()
      End Sub

      ''' <summary> Calls RaisePropertyChanged(PropertyChangeName) on TiedObject, if it has that method. </summary>
      Private Sub RaisePropertyChangedOnTiedObject()
         If EventsSuspended OrElse TiedObject Is Nothing Then Exit Sub
         ' The search covers only non-public instance methods on the runtime type, including
         ' protected ones inherited from base classes. A public RaisePropertyChanged is not
         ' matched, and an owner without one is skipped silently. GetMethod throws
         ' AmbiguousMatchException if more than one overload of that name is found.
         Dim Mthd As MethodInfo = TiedObject.GetType.GetMethod("RaisePropertyChanged",
                                                               BindingFlags.NonPublic Or BindingFlags.Instance)
         ' The property name is passed as the only argument, so the method found must take a
         ' single parameter that accepts a String.
         If Mthd IsNot Nothing Then Mthd.Invoke(TiedObject, New Object() {PropertyChangeName})
      End Sub

#End Region  'Event Handlers

      ''' <summary>
      ''' Gets the delegate that holds the currently registered listeners to the event matching the passed info.
      ''' </summary>
      ''' <param name="evtPattern">Pattern for an event name (with a substitution marker for the item type); 
      ''' may add "EventHandler", e.g. "Added{0}", "Adding{0}EventHandler",...</param>
      ''' <param name="itemType">Type name for item in list; should include leading capital, but not include leading space.</param>
      ''' <param name="checkSubclassTypes">Optional value indicating whether to check if the type tied object is NOT of 
      ''' exactly the passed type and, if so, look for a base type event.</param>
      ''' <returns>The current delegate for the event specified by the param info.</returns>
      Private Function GetEventHandler(evtPattern As String, itemType As String, Optional checkSubclassTypes As Boolean = True) _
               As [Delegate]
         ' The search starts at the runtime type of TiedObject rather than T, so an event declared
         ' in a subclass of T is found before one of the same name on a base class.
         Return GetEventHandler(TiedObject, TiedObject.GetType, evtPattern, itemType, checkSubclassTypes)
      End Function

      ''' <summary>
      ''' Gets the delegate that holds the currently registered listeners to the event matching the passed info.
      ''' </summary>
      ''' <param name="obj">Object that has the event in question; </param>
      ''' <param name="objType">Type that holds the event that we want.</param>
      ''' <param name="evtPattern">Pattern for an event name (with a substitution marker for the item type); 
      ''' may add "EventHandler", e.g. "Added{0}", "Adding{0}EventHandler",...</param>
      ''' <param name="itemType">Type name for item in list; should include leading capital, but not include leading space.</param>
      ''' <param name="checkSubclassTypes">Optional value indicating whether to check if objType is NOT the base Entity and,
      ''' if the event is not directly defined on objType, then bite up the class hierarchy.</param>
      ''' <returns>The current delegate for the event specified by the param info.</returns>
      Private Shared Function GetEventHandler(obj As Object, objType As Type, evtPattern As String, itemType As String,
                                              Optional checkSubclassTypes As Boolean = True) As [Delegate]
         ' A Nothing object yields Nothing, which every handler treats as "no listeners".
         If obj Is Nothing Then Return Nothing
         Dim actType As Type = objType
         ' Every VB event named X keeps its handlers in a private instance field named XEvent, so
         ' the formatted pattern plus "Event" names that field. For example, the pattern
         ' "Add{0}Canceled" with item type "Item" gives the field "AddItemCanceledEvent". The
         ' field holds the current multicast delegate, or Nothing while no handler is attached.
         Dim evtName As String = String.Format(evtPattern, itemType) & "Event"
         ' A NonPublic lookup returns protected and internal fields from base classes but never
         ' private ones. An event declared higher in the class hierarchy is therefore reached only
         ' through the BaseType walk below, not by this call.
         Dim evtField As FieldInfo = actType.GetField(evtName, BindingFlags.NonPublic Or BindingFlags.Instance)
         If evtField Is Nothing Then
            ' When the field is absent and checkSubclassTypes is True, the search repeats on each
            ' base type in turn. It ends with Nothing once Object is passed, because Object's
            ' BaseType is Nothing. With checkSubclassTypes False only objType itself is searched.
            If checkSubclassTypes Then
               Dim subTyp As Type = actType.BaseType
               If subTyp IsNot Nothing Then Return GetEventHandler(obj, subTyp, evtPattern, itemType, checkSubclassTypes)
            End If
            Return Nothing
         End If
         ' The delegate is read at the moment of the call, so it reflects whatever handlers are
         ' attached to the owner right now. TryCast gives Nothing when no handler is attached.
         Return TryCast(evtField.GetValue(obj), [Delegate])
      End Function

#End Region  'Methods

   End Class  '  ObservableCollectionOfEntityWithUndoTie(Of KeyT, T As {IEntity, PropertyChangedBase}, ValT As IEntity)

#End Region  '  ObservableCollectionOfEntityWithUndoTie Member

#Region " TieObservableCollectionOfEntityWithUndo "

   ''' <summary> Creates an observable collection of entities with undo tie using the "extractor" naming convention. </summary>
   ''' <param name="owner">The object that "owns" the observable collection (the object containing the "property").</param>
   ''' <param name="obsList">The actual observable collection object.</param>
   ''' <param name="propName">The name of the collection property, used for the collection changed event.</param>
   ''' <param name="itemName">The type of the items in the collection.  The names of the add, remove and (maybe) move events 
   '''   on owner will conform to this string (e.g. "AddingItem", "RemovedItem", etc.</param>
   ''' <param name="createFunc">Function that generates new items (for auto-adding of new items) for the collection.</param>
   Public Shared Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, itemName As String,
                                                                                   createFunc As Func(Of ValT)) _
            As ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
      ' This selects naming-convention mode, with itemName as the item type. For example, itemName
      ' "Item" looks for AddingItem, AfterAddingItem, AddedItem, AddItemCanceled, RemovingItem,
      ' RemovedItem, MovingItem, MovedItem and so on, on the owner.
      Return New ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)(owner, obsList, propName, itemName, createFunc)
   End Function

   Public Shared Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, itemName As String,
                                                                                   fromItemStr As String,
                                                                                   createFunc As Func(Of ValT)) _
            As ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
      ' Same as above, but all undo and context texts name fromItemStr instead of the owner's type
      ' and ID.
      Return New ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)(owner, obsList, propName, itemName, fromItemStr, createFunc)
   End Function

   ''' <summary> Creates an observable collection of entities with undo tie using explicitly passed events. </summary>
   Public Shared Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String,
                                                                                   addingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterAddingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   addedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   addCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   removingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterRemovingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   removedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   removeCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   movingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   afterMovingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   movedEvt As Events.UtilFuncs.EventHandler(Of T, MovedListItemWithUndoEventArgs(Of ValT)),
                                                                                   moveCanceledEvt As Events.UtilFuncs.EventHandler(Of T, MoveListItemCanceledEventArgs(Of ValT)),
                                                                                   createFunc As Func(Of ValT)) _
            As ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
      ' The strongly typed parameters enforce the signatures that the [Delegate] constructor only
      ' documents. A mismatched handler is rejected at the call site instead of throwing when the
      ' list first raises the event.
      Return New ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)(owner, obsList, propName, addingEvt, afterAddingEvt, addedEvt,
                                                                           addCanceledEvt, removingEvt, afterRemovingEvt, removedEvt,
                                                                           removeCanceledEvt, movingEvt, afterMovingEvt, movedEvt,
                                                                           moveCanceledEvt, createFunc)
   End Function

   Public Shared Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, fromItemStr As String,
                                                                                   addingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterAddingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   addedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   addCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   removingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterRemovingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   removedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   removeCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   movingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   afterMovingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   movedEvt As Events.UtilFuncs.EventHandler(Of T, MovedListItemWithUndoEventArgs(Of ValT)),
                                                                                   moveCanceledEvt As Events.UtilFuncs.EventHandler(Of T, MoveListItemCanceledEventArgs(Of ValT)),
                                                                                   createFunc As Func(Of ValT)) _
            As ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
      ' In this overload fromItemStr comes right after propName and before the events, matching
      ' the constructor's parameter order.
      Return New ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)(owner, obsList, propName, fromItemStr, addingEvt,
                                                                           afterAddingEvt, addedEvt, addCanceledEvt, removingEvt,
                                                                           afterRemovingEvt, removedEvt, removeCanceledEvt, movingEvt,
                                                                           afterMovingEvt, movedEvt, moveCanceledEvt, createFunc)
   End Function

#End Region  'TieObservableCollectionOfEntityWithUndo

#Region " Context String Generation Methods "

#Region " AddItem "

   ''' <summary>
   ''' Example: senderTxt "S" and argTxt "B" give "Addition of B to S."
   ''' </summary>
   Public Shared Function MakeAdditionContext(senderTxt As String, argTxt As String) As String
      Return "Addition of " & argTxt & " to " & senderTxt & "."
   End Function

   ''' <summary>
   ''' SenderT is unconstrained, so the Object overload of GetTypeAndIDString is used. A Nothing
   ''' sender therefore becomes an empty string, giving "Addition of B to ."
   ''' </summary>
   Public Shared Function MakeAdditionContext(Of SenderT)(sender As SenderT, argTxt As String) As String
      Return MakeAdditionContext(GetTypeAndIDString(sender), argTxt)
   End Function

   Public Shared Function MakeAdditionContext(Of ItemT)(senderTxt As String, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeAdditionContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeAdditionContext(Of SenderT, ItemT)(sender As SenderT, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeAdditionContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeAdditionContext(Of DepT, ItemT)(senderTxt As String,
                                                              args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      ' The key and the new value are joined by ", ". For example, key text K, value text V and
      ' sender S give "Addition of K, V to S."
      Return MakeAdditionContext(senderTxt, GetTypeAndIDString(args.Dependent) & ", " & GetTypeAndIDString(args.NewValue))
   End Function

   Public Shared Function MakeAdditionContext(Of SenderT, DepT, ItemT)(sender As SenderT,
                                                                       args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      Return MakeAdditionContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeAdditionContext(Of ItemT)(senderTxt As String, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeAdditionContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeAdditionContext(Of SenderT, ItemT)(sender As SenderT, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeAdditionContext(GetTypeAndIDString(sender), args)
   End Function

#End Region  'AddItem

#Region " RemoveItem "

   Public Shared Function MakeRemovalContext(senderTxt As String, argTxt As String) As String
      ' Example: senderTxt "S" and argTxt "B" give "Removal of B from S."
      Return "Removal of " & argTxt & " from " & senderTxt & "."
   End Function

   Public Shared Function MakeRemovalContext(Of SenderT)(sender As SenderT, argTxt As String) As String
      Return MakeRemovalContext(GetTypeAndIDString(sender), argTxt)
   End Function

   Public Shared Function MakeRemovalContext(Of ItemT)(senderTxt As String, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeRemovalContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeRemovalContext(Of SenderT, ItemT)(sender As SenderT, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeRemovalContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeRemovalContext(Of DepT, ItemT)(senderTxt As String,
                                                             args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      ' Removal names CurrentValue, the value being taken out, where addition names NewValue.
      Return MakeRemovalContext(senderTxt, GetTypeAndIDString(args.Dependent) & ", " & GetTypeAndIDString(args.CurrentValue))
   End Function

   Public Shared Function MakeRemovalContext(Of SenderT, DepT, ItemT)(sender As SenderT,
                                                                      args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      Return MakeRemovalContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeRemovalContext(Of ItemT)(senderTxt As String, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeRemovalContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeRemovalContext(Of SenderT, ItemT)(sender As SenderT, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeRemovalContext(GetTypeAndIDString(sender), args)
   End Function

#End Region  'RemoveItem

#Region " MoveItem "

   Public Shared Function MakeMovingItemContext(Of T As IEntity)(owner As String, args As MovingListItemEventArgs(Of T)) As String
      ' args.Item must not be Nothing, because its own GetTypeAndIDString is called directly. The
      ' owner is passed as already-built text.
      Return Databinding.UtilFuncs.MakeMovingItemContext(args.Item.GetTypeAndIDString(), owner, args)
   End Function

   Public Shared Function MakeMovingItemContext(Of T As IEntity)(owner As IEntity, args As MovingListItemEventArgs(Of T)) As String
      ' Both the owner and args.Item must be non-Nothing here.
      Return Databinding.UtilFuncs.MakeMovingItemContext(args.Item.GetTypeAndIDString(), owner.GetTypeAndIDString(), args)
   End Function

   Public Shared Function MakeMovingItemContext(Of T)(itemDesc As String, owner As IEntity, args As MovingListItemEventArgs(Of T)) As String
      Return Databinding.UtilFuncs.MakeMovingItemContext(itemDesc, owner.GetTypeAndIDString(), args)
   End Function

#End Region  'MoveItem

#Region " ChangeItem "

   Public Shared Function MakeChangingContext(senderTxt As String, argTxt As String) As String
      ' The sender text follows "to": senderTxt "S" and argTxt "B" give "Changing of B to S."
      Return "Changing of " & argTxt & " to " & senderTxt & "."
   End Function

   Public Shared Function MakeChangingContext(Of SenderT)(sender As SenderT, argTxt As String) As String
      Return MakeChangingContext(GetTypeAndIDString(sender), argTxt)
   End Function

   Public Shared Function MakeChangingContext(Of ItemT)(senderTxt As String, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeChangingContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeChangingContext(Of SenderT, ItemT)(sender As SenderT, args As ModifyingListEventArgs(Of ItemT)) As String
      Return MakeChangingContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeChangingContext(Of ItemT)(senderTxt As String, args As ModifyingListValueEventArgs(Of ItemT)) As String
      ' For value changes the text names the incoming NewValue, not the value being replaced.
      Return MakeChangingContext(senderTxt, GetTypeAndIDString(args.NewValue))
   End Function

   Public Shared Function MakeChangingContext(Of SenderT, ItemT)(sender As SenderT, args As ModifyingListValueEventArgs(Of ItemT)) _
            As String
      Return MakeChangingContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeChangingContext(Of DepT, ItemT)(senderTxt As String,
                                                              args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      Return MakeChangingContext(senderTxt, GetTypeAndIDString(args.Dependent) & ", " & GetTypeAndIDString(args.NewValue))
   End Function

   Public Shared Function MakeChangingContext(Of SenderT, DepT, ItemT)(sender As SenderT,
                                                                       args As ModifyingDependentValueEventArgs(Of DepT, ItemT)) As String
      Return MakeChangingContext(GetTypeAndIDString(sender), args)
   End Function

   Public Shared Function MakeChangingContext(Of ItemT)(senderTxt As String, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeChangingContext(senderTxt, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function MakeChangingContext(Of SenderT, ItemT)(sender As SenderT, args As ModifiedListEventArgs(Of ItemT)) As String
      Return MakeChangingContext(GetTypeAndIDString(sender), args)
   End Function

#End Region  'ChangeItems

#End Region  'Context String Generation Methods

#Region " Undoable Method CreateUndoableXxx Methods "

   Public Shared Function CreateUndoableDictionaryAdd(Of KeyT, ItemT)(dict As IDictionaryWithUndo(Of KeyT, ItemT), relevantEnt As Object,
                                                                    args As ModifiedDependentValueEventArgs(Of KeyT, ItemT),
                                                                    owner As String, Optional addMarkup As String = "") _
      As IUndoPack
      ' The target pack is found from dict and relevantEnt. When none is found nothing is recorded
      ' and Nothing is returned, so callers must test the result.
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of KeyT, ItemT)(dict, relevantEnt)
      If undoPack Is Nothing Then Return Nothing
      Dim addMark As String = If(String.IsNullOrEmpty(addMarkup), "", addMarkup & " ")
      ' args.Dependent is the key and args.NewValue the value the undoable works with.
      undoPack.Add(New UndoableDictionaryAdd(Of KeyT, ItemT)(dict, args.Dependent, args.NewValue,
                                                             "Add " & addMark & GetTypeAndIDString(args.NewValue) & " to " & owner & "."))
      Return undoPack
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's AddChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Single parameter, returned from to-be-undone AddItem call.</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateUndoableListInsert(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                             args As ModifiedListEventArgs(Of ItemT), owner As IEntity,
                                                             Optional addMarkup As String = "") As IUndoPack
      ' The owner must be non-Nothing, because its own GetTypeAndIDString is called directly.
      Return CreateUndoableListInsert(list, relevantEnt, args, owner.GetTypeAndIDString(), addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's AddChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Single parameter, returned from to-be-undone AddItem call.</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateUndoableListInsert(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                             args As ModifiedListEventArgs(Of ItemT), owner As String,
                                                             Optional addMarkup As String = "") As IUndoPack
      ' The item text defaults to the item's type and ID via the Object overload, so a Nothing
      ' item contributes an empty string.
      Return CreateUndoableListInsert(list, relevantEnt, args, GetTypeAndIDString(args.Item), owner, addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's AddChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Single parameter, returned from to-be-undone AddItem call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string for default).</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateUndoableListInsert(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                             args As ModifiedListEventArgs(Of ItemT), itemStr As String, owner As IEntity,
                                                             Optional addMarkup As String = "") As IUndoPack
      Return CreateUndoableListInsert(list, relevantEnt, args, itemStr, owner.GetTypeAndIDString(), addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's AddChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Single parameter, returned from to-be-undone AddItem call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string for default).</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateUndoableListInsert(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                             args As ModifiedListEventArgs(Of ItemT), itemStr As String,
                                                             owner As String, Optional addMarkup As String = "") As IUndoPack
      ' The same resolution rule as the dictionary add applies: no pack means no record and a
      ' Nothing result.
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of ItemT)(list, relevantEnt)
      If undoPack Is Nothing Then Return Nothing
      Dim addMark As String = If(String.IsNullOrEmpty(addMarkup), "", addMarkup & " ")
      ' The item and the index it was inserted at are both taken from args.
      undoPack.Add(New UndoableListInsert(Of ItemT)(list, args.Item, args.Index, "Add " & addMark & itemStr & " to " & owner & "."))
      Return undoPack
   End Function

#Region " TreeNode-Related Undoables Creation "

   Public Shared Function CreateUndoableTreeNodeInsert(Of T)(args As ModifiedTreeNodeEventArgs(Of T), owner As String,
                                                            nodeNameExtractor As Func(Of ITreeNode(Of T), String),
                                                            Optional addMarkup As String = "") As IUndoPack
      ' The parent node is cast to ITreeNodeWithUndo(Of T). When it does not implement that
      ' interface, Nothing is passed in its place, and the node being inserted serves as
      ' relevantEnt.
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of ITreeNode(Of T))(TryCast(args.ParentNode, ITreeNodeWithUndo(Of T)),
                                                                                             args.Item)
      If undoPack Is Nothing Then Return Nothing
      Dim addMark As String = If(String.IsNullOrEmpty(addMarkup), "", addMarkup & " ")
      ' The node's text comes from the caller's extractor, not from GetTypeAndIDString, so tree
      ' nodes that are not entities can still be described.
      undoPack.Add(New UndoableTreeNodeInsert(Of T)(args.ParentNode, args.Item, args.Index,
                                                    "Add " & addMark & nodeNameExtractor(args.Item) & " to " & owner & "."))
      Return undoPack
   End Function

   Public Shared Function CreateUndoableTreeNodeRemove(Of T)(args As ModifiedTreeNodeEventArgs(Of T), owner As String,
                                                            nodeNameExtractor As Func(Of ITreeNode(Of T), String),
                                                            Optional removeMarkup As String = "") As (IUndoPack, IUndoable)
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of ITreeNode(Of T))(TryCast(args.ParentNode, ITreeNodeWithUndo(Of T)),
                                                                                             args.Item)
      ' The result is a value tuple, so Return Nothing yields (Nothing, Nothing) rather than a
      ' null reference. Callers must test Item1, not the tuple itself.
      If undoPack Is Nothing Then Return Nothing
      Dim remMark As String = If(String.IsNullOrEmpty(removeMarkup), "", removeMarkup & " ")
      Dim remover As New UndoableTreeNodeRemove(Of T)(args.ParentNode, args.Item, args.Index,
                                                      "Remove " & remMark & nodeNameExtractor(args.Item) & " from " & owner & ".")
      undoPack.Add(remover)
      ' The remover is returned alongside the pack so callers can reach it directly without
      ' searching the pack.
      Return (undoPack, remover)
   End Function

#End Region  'TreeNode-Related Undoables Creation

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's RemoveChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' **The undoable verifies that the item being undone is still present in the list before undoing.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Args returned from to-be-undone RemoveItem call.</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateCheckedUndoableListRemove(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                                    args As ModifiedListEventArgs(Of ItemT), owner As IEntity,
                                                                    Optional addMarkup As String = "") As IUndoPack
      ' The item text comes from the Object overload of GetTypeAndIDString because ItemT is
      ' unconstrained, and the owner must be non-Nothing.
      Return CreateCheckedUndoableListRemove(list, relevantEnt, args, GetTypeAndIDString(args.Item), owner.GetTypeAndIDString(), addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's RemoveChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' **The undoable verifies that the item being undone is still present in the list before undoing.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Args returned from to-be-undone RemoveItem call.</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateCheckedUndoableListRemove(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                                    args As ModifiedListEventArgs(Of ItemT), owner As String,
                                                                    Optional addMarkup As String = "") As IUndoPack
      Return CreateCheckedUndoableListRemove(list, relevantEnt, args, GetTypeAndIDString(args.Item), owner, addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's RemoveChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' **The undoable verifies that the item being undone is still present in the list before undoing.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Args returned from to-be-undone RemoveItem call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string for default).</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateCheckedUndoableListRemove(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                                    args As ModifiedListEventArgs(Of ItemT), itemStr As String,
                                                                    owner As IEntity, Optional addMarkup As String = "") As IUndoPack
      Return CreateCheckedUndoableListRemove(list, relevantEnt, args, itemStr, owner.GetTypeAndIDString(), addMarkup)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an ILinkedNode-Implementing type's RemoveChild-like IUndoable added into the
   ''' passed IUndoLog or simple IUndoPack.
   ''' **The undoable verifies that the item being undone is still present in the list before undoing.
   ''' </summary>
   ''' <param name="list">List to add undoable item into; </param>
   ''' <param name="relevantEnt">Holds the IUndoable or IUndoPack that the new IUndoable should be added to.
   ''' If relevantEnt is a simple IUndoPack, then it's used directly.
   ''' If relevantEnt is an IUndoLog, then its PrimaryPack is used.
   ''' If relevantEnt is ANYTHING else, then look below.</param>
   ''' <param name="args">Args returned from to-be-undone RemoveItem call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string for default).</param>
   ''' <param name="owner">Entity holding the list to be undone.</param>
   ''' <param name="addMarkup">Optional marker in original-target text denoting how the item was added (e.g. "back", "after X",
   '''    "to index N", etc.</param>
   ''' <returns>The undo pack implementing the undoable and into which we should add further undoables...
   ''' ...OR Nothing if relevantEnt holds neither an IUndoPack nor an IUndoLog.</returns>
   ''' <remarks>No pack is created or returned if relevantEnt is of any other type; </remarks>
   Public Shared Function CreateCheckedUndoableListRemove(Of ItemT)(list As IListWithUndo(Of ItemT), relevantEnt As Object,
                                                                    args As ModifiedListEventArgs(Of ItemT), itemStr As String,
                                                                    owner As String, Optional addMarkup As String = "") As IUndoPack
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of ItemT)(list, relevantEnt)
      If undoPack Is Nothing Then Return Nothing
      Dim addMark As String = If(String.IsNullOrEmpty(addMarkup), "", addMarkup & " ")
      ' The removed item and its former index both come from args.
      undoPack.Add(New CheckedUndoableListRemove(Of ItemT)(list, args.Item, args.Index, "Remove " & addMark & itemStr & " from " & owner & "."))
      Return undoPack
   End Function

   Public Shared Function CreateUndoableDictionaryRemove(Of KeyT, ItemT)(list As IDictionaryWithUndo(Of KeyT, ItemT), relevantEnt As Object,
                                                                        args As ModifiedDependentValueEventArgs(Of KeyT, ItemT),
                                                                        owner As String,
                                                                        Optional addMarkup As String = "") As IUndoPack
      Dim undoPack As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of KeyT, ItemT)(list, relevantEnt)
      If undoPack Is Nothing Then Return Nothing
      Dim addMark As String = If(String.IsNullOrEmpty(addMarkup), "", addMarkup & " ")
      ' args.Dependent is the key and args.OldValue is the value that was removed, and the
      ' description names that old value.
      undoPack.Add(New UndoableDictionaryRemove(Of KeyT, ItemT)(list, args.Dependent, args.OldValue,
                                                                "Remove " & addMark & GetTypeAndIDString(args.OldValue) & " from " & owner &
                                                                "."))
      Return undoPack
   End Function

#End Region  'Create Undoable Undo Methods

#Region " GetIDString, GetTypeAndIDString, IDMapEqualsMaybeNull "

   Public Shared Function GetTypeAndIDString(from As IEntity) As String
      ' Unlike the Object overload, this one returns Nothing for a Nothing entity. The & operator
      ' treats Nothing as an empty string, so built descriptions come out the same either way.
      If from Is Nothing Then Return Nothing
      Return from.GetTypeAndIDString
   End Function

   Public Shared Function GetTypeAndIDString(from As Object) As String
      ' The lookup tries IEntity first, then IStringIdentified, then ToString. An object
      ' implementing both interfaces is therefore described by its type and ID, not by StringID
      ' alone.
      If from Is Nothing Then Return String.Empty
      Dim tiId As IEntity = TryCast(from, IEntity)
      If tiId IsNot Nothing Then Return tiId.GetTypeAndIDString
      Dim idStr As IStringIdentified = TryCast(from, IStringIdentified)
      If idStr IsNot Nothing Then Return idStr.StringID
      Return from.ToString
   End Function

   Public Shared Function GetIDString(from As IStringIdentified) As String
      ' from must be non-Nothing; only the Object overload tolerates Nothing.
      Return from.StringID
   End Function

   Public Shared Function GetIDString(from As Object) As String
      If from Is Nothing Then Return String.Empty
      Dim idStr As IStringIdentified = TryCast(from, IStringIdentified)
      If idStr IsNot Nothing Then Return idStr.StringID
      Return from.ToString
   End Function

   Public Shared Function GetTypeName(from As Object) As String
      ' Only instances of Entity or its subclasses give a type name. Other IEntity implementations
      ' give an empty string.
      Dim ent As Entity = TryCast(from, Entity)
      If ent IsNot Nothing Then Return ent.TypeName
      Return String.Empty
   End Function

   ''' <summary>
   ''' Returns true if the param-inputs are equal by their GUID pairings in the passed map,
   ''' otherwise false.  Handles the case where the input objects are Nothing.
   ''' </summary>
   ''' <typeparam name="T">Type implementing IUniquelyIdentified.</typeparam>
   ''' <param name="o1">Object or Nothing.</param>
   ''' <param name="o2">Object or Nothing.</param>
   ''' <param name="idMap">GUIDMapManager to check the IDs against.</param>
   ''' <returns>True if equal by their GUID pairing, false otherwise.</returns>
   Public Shared Function IDMapEqualsMaybeNull(Of T As {Class, IUniquelyIdentified})(o1 As T, o2 As T, idMap As GUIDMapManager) As Boolean
      ' Two Nothing inputs count as equal, and exactly one Nothing counts as unequal.
      If o1 Is Nothing Then Return o2 Is Nothing
      If o2 Is Nothing Then Return False
      ' The map is applied to o1 only and compared with o2's own GUID, so swapping the arguments
      ' changes which side is mapped.
      Return idMap(o1) = o2.GUID
   End Function

#End Region  'GetIDString

#Region " Undoable Method Create CreateComplementaryMethodUndoForMove variants "

   Public Shared Function CreateComplementaryMethodUndoForMove(Of ItemT)(sender As IEntity, list As IListWithUndo(Of ItemT),
                                                                        args As MovedListItemEventArgs(Of ItemT)) As IUndoPack
      ' The sender must be non-Nothing, because its own GetTypeAndIDString is called directly.
      Return CreateComplementaryMethodUndoForMove(sender.GetTypeAndIDString, list, args, GetTypeAndIDString(args.Item))
   End Function

   Public Shared Function CreateComplementaryMethodUndoForMove(Of ItemT)(sender As String, list As IListWithUndo(Of ItemT),
                                                                        args As MovedListItemEventArgs(Of ItemT)) As IUndoPack
      Return CreateComplementaryMethodUndoForMove(sender, list, args, GetTypeAndIDString(args.Item))
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an Undoable-Implementing member-function call that would effect this item away.
   ''' </summary>
   ''' <param name="sender">The list sender.</param>
   ''' <param name="list">List to move item into; </param>
   ''' <param name="args">Args returned to move method call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string is default.)</param>
   ''' <returns>The undo pack the move undoable was added to.</returns>
   Public Shared Function CreateComplementaryMethodUndoForMove(Of ItemT)(sender As IEntity, list As IListWithUndo(Of ItemT),
                                                                        args As MovedListItemEventArgs(Of ItemT), itemStr As String) _
      As IUndoPack
      Return CreateComplementaryMethodUndoForMove(sender.GetTypeAndIDString, list, args, itemStr)
   End Function

   ''' <summary>
   ''' Creates, hooks up and returns an Undoable-Implementing member-function call that would effect this item away.
   ''' </summary>
   ''' <param name="sender">The list sender.</param>
   ''' <param name="list">List to move item into; </param>
   ''' <param name="args">Args returned to move method call.</param>
   ''' <param name="itemStr">String used to identify item added (TypeName and ID string is default.)</param>
   ''' <returns>The undo pack the move undoable was added to.</returns>
   Public Shared Function CreateComplementaryMethodUndoForMove(Of ItemT)(sender As String, list As IListWithUndo(Of ItemT),
                                                                        args As MovedListItemEventArgs(Of ItemT), itemStr As String) _
      As IUndoPack
      ' Only the list is given here, so the pack is resolved from the list alone.
      Dim u As IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of ItemT)(list)
      If u Is Nothing Then Return Nothing
      ' The method is looked up on the list's runtime type as a public Move taking two Integer
      ' parameters.
      Dim mthd As MethodInfo = list.GetType().GetMethod("Move", New Type() {GetType(Integer), GetType(Integer)})
      u.Add(New UndoableComplimentaryMethodCall(list, mthd, mthd, New Object() {args.Index, args.OldIndex},
                                                New Object() {args.OldIndex, args.Index}, "Move " & itemStr & " in " & sender & " from index " &
                                                        args.OldIndex & " to " & args.Index & "."))
      Return u
   End Function

#End Region  ' CreateComplementaryMethodUndoForMove

#Region " Create Copy and Change Undo Pack Methods "

   ''' <summary> Creates a copy-from undo-pack. </summary>
   ''' <param name="from">The entity that's copied from; </param>
   ''' <param name="into">The entity that's copied into; </param>
   ''' <returns>The appropriate UndoPack.</returns>
   Public Shared Function BuildCopyFromUndoPack(from As IEntity, into As IEntity) As UndoPack
      ' Both from and into must be non-Nothing, because each one's GetTypeAndIDString is called
      ' directly.
      Return New UndoPack("Copy all properties from " & from.GetTypeAndIDString() & " into " & into.GetTypeAndIDString() & ".")
   End Function

   ''' <summary>
   ''' Creates and returns a change undo pack appropriate for a value of type ValT.
   ''' </summary>
   '''<typeparam name="ValT">The type for the value being changed.</typeparam>
   ''' <param name="tag">Tag for the item; </param>
   ''' <param name="ent">The object entity that holds the member.</param>
   ''' <param name="currVal">The current value of the property.</param>
   ''' <param name="newVal">The value to set the property to.</param>
   ''' <param name="behavior">Optional behavior marker as per ICompoundUndoable.BehaviorType.</param>
   ''' <returns>The appropriate UndoPack.</returns>
   ''' <remarks>This version used to enable proper undo-redo behavior.</remarks>
   Public Shared Function BuildChangeUndoPack(Of ValT)(tag As String, ent As IEntity, currVal As ValT, newVal As ValT,
                                                      Optional behavior As ICompoundUndoable.BehaviorType = Nothing) As UndoPack
      ' A Nothing entity is described as "a null entity" instead of throwing.
      Return Undoing.UtilFuncs.BuildChangeUndoPack(tag, If(ent Is Nothing, "a null entity", ent.GetTypeAndIDString()), currVal, newVal,
                                                   behavior)
   End Function

   ''' <summary>
   ''' Creates and returns a change description string, which is good for a change undoable or just plain texting.
   ''' </summary>
   ''' <typeparam name="ValT">Type for the value changed.</typeparam>
   ''' <param name="tag">Tag item to fill in place name for "Change [tag] from [currVal] to [newVal] for [ent]."</param>
   ''' <param name="ent">Most immediate entity that has tag as a member.</param>
   ''' <param name="currVal">Current value for the tag for ent.</param>
   ''' <param name="newVal">Value to set tag for ent to.</param>
   ''' <returns>The change description.</returns>
   Public Shared Function BuildChangeDescription(Of ValT)(tag As String, ent As IEntity, currVal As ValT, newVal As ValT) As String
      ' The same Nothing handling as BuildChangeUndoPack is used, so both texts name the entity
      ' the same way.
      Return Undoing.UtilFuncs.BuildChangeDescription(tag, If(ent Is Nothing, "a null entity", ent.GetTypeAndIDString()), currVal,
                                                      newVal)
   End Function

#End Region  'Create Copy and Change Undo Pack Methods

#Region " Verification Methods "

   ''' <summary>
   ''' Verify usability of the given IVerifiable entities given IVerifiable contents.
   ''' </summary>
   ''' <param name="entSets">IVerifiable entities container(s)).</param>
   ''' <returns>A log of errors found; empty if none found.</returns>
   Public Shared Function VerifyEntities(ParamArray entSets As IEnumerable(Of IVerifiable)()) As Log
      ' A fresh Log is made on every call, so results never mix with earlier runs.
      Return VerifyEntities(New Log(), entSets)
   End Function

   ''' <summary>
   ''' Verify usability of the given IVerifiable entities given IVerifiable contents.
   ''' </summary>
   ''' <param name="skipFunc">Function for selecting entities to skip.</param>
   ''' <param name="entSets">IVerifiable entities to be checked.</param>
   ''' <returns>A log of errors found; empty if none found.</returns>
   ''' <remarks>The function evaluates to True to skip the entity.</remarks>
   Public Shared Function VerifyEntities(skipFunc As Func(Of IVerifiable, Boolean), ParamArray entSets As IEnumerable(Of IVerifiable)()) _
      As Log
      Return VerifyEntities(New Log(), skipFunc, entSets)
   End Function

   ''' <summary>
   ''' Verify usability of the given IVerifiable entities given IVerifiable contents.
   ''' </summary>
   ''' <param name="errLog">The log into which the errors will be placed; </param>
   ''' <param name="entSets">IVerifiable entities to be checked.</param>
   ''' <returns>A log of errors found; empty if none found.</returns>
   Public Shared Function VerifyEntities(errLog As Log, ParamArray entSets As IEnumerable(Of IVerifiable)()) As Log
      Logging.UtilFuncs.ValidateLog(errLog)
      ' Sets are checked in the order given, and each is passed to the single-container overload,
      ' which returns early for a Nothing set.
      For Each entCont As IEnumerable(Of IVerifiable) In entSets
         VerifyEntities(entCont, errLog)
      Next
      Return errLog
   End Function

   ''' <summary>
   ''' Verify usability of the given IVerifiable entities given IVerifiable contents.
   ''' </summary>
   ''' <param name="errLog">The log into which the errors will be placed; </param>
   ''' <param name="skipFunc">Function for selecting entities to skip.</param>
   ''' <param name="entSets">IVerifiable entities to be checked.</param>
   ''' <returns>A log of errors found; empty if none found.</returns>
   ''' <remarks>The function evaluates to True to skip the entity.</remarks>
   Public Shared Function VerifyEntities(errLog As Log, skipFunc As Func(Of IVerifiable, Boolean),
                                         ParamArray entSets As IEnumerable(Of IVerifiable)()) As Log
      Logging.UtilFuncs.ValidateLog(errLog)
      For Each entCont As IEnumerable(Of IVerifiable) In entSets
         ' The same per-set routine is used, with the skip predicate passed through unchanged.
         VerifyEntities(entCont, errLog, skipFunc)
      Next
      Return errLog
   End Function

   ''' <summary>
   ''' Verify usability of the IVerifiable entities in the given container.
   ''' </summary>
   ''' <param name="cont">IVerifiable entities to be checked; may be Nothing.</param>
   ''' <param name="errLog">Optional log into which the errors will be placed; if not provided, then one is created.</param>
   ''' <param name="skipFunc">Optional function for selecting entities to skip.</param>
   ''' <returns>The passed log or a new one, holding the errors found.</returns>
   ''' <remarks>The function evaluates to True to skip the entity.</remarks>
   Public Shared Function VerifyEntities(cont As IEnumerable(Of IVerifiable), Optional errLog As Log = Nothing,
                                         Optional skipFunc As Func(Of IVerifiable, Boolean) = Nothing) As Log
      Logging.UtilFuncs.ValidateLog(errLog)
      ' A Nothing container is not an error; the log comes back with nothing added.
      If cont Is Nothing Then Return errLog
      ' The loop is split so the predicate test is left out entirely when no skip function was
      ' given. The predicate returns True to skip an entity.
      If skipFunc Is Nothing Then
         For Each ent As IVerifiable In cont
            ent.VerifyUsability(errLog)
         Next
      Else
         For Each ent As IVerifiable In cont
            If Not skipFunc(ent) Then ent.VerifyUsability(errLog)
         Next
      End If
      Return errLog
   End Function


#Region " Detach Methods "

   ''' <summary>
   ''' Every container and every entity in it must be non-Nothing; unlike VerifyEntities, a Nothing
   ''' set is not skipped. Entities are detached in the order given.
   ''' </summary>
   Public Shared Sub DetachEntities(ParamArray conts As IEnumerable(Of IEntity)())
      For Each cont As IEnumerable(Of IEntity) In conts
         For Each ent As IEntity In cont
            ent.Detach()
         Next
      Next
   End Sub

#End Region  'Detach Methods

#Region " CheckNotesForToDos "

   ''' <summary>
   ''' Collects the notes of the given entities that contain 'todo' or 'to do'.
   ''' </summary>
   ''' <param name="fromEnts">Entities whose notes are checked.</param>
   ''' <param name="toDoLog">Optional destination Log of found ToDo comment String.</param>
   ''' <param name="ignoreCase">Flag indicating whether to ignore or honor casing when looking for 'todo' and 'to do'.</param>
   ''' <returns>The log of notes of the entities and their children containing the word 'todo', or 'to do'.</returns>
   ''' <remarks>If no toDoLog is provided, then one is created and returned; </remarks>
   Public Shared Function CheckNotesForToDos(fromEnts As IEnumerable(Of IEntity), Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) _
            As Log
      Logging.UtilFuncs.ValidateLog(toDoLog)
      ' fromEnts must be non-Nothing, and each entity adds its own matches to the same log.
      For Each ent As IEntity In fromEnts
         ent.CheckNotesForToDos(toDoLog, ignoreCase)
      Next
      Return toDoLog
   End Function

#End Region  'CheckNotesForToDos

#Region " ResolveAllReferences Methods"

   ''' <summary>Resolves all references within this entity and all subentities.</summary>
   ''' <param name="entSets">IEntity entities to be resolved/summarized; </param>
   Public Shared Sub ResolveAllReferences(ParamArray entSets As IEnumerable(Of IEntity)())
      ' Every set and every entity in it must be non-Nothing, and entities are resolved in the
      ' order given.
      For Each ents As IEnumerable(Of IEntity) In entSets
         For Each ent As IEntity In ents
            ent.ResolveAllReferences()
         Next
      Next
   End Sub

   ''' <summary>
   ''' Verify that all references have been resolved in the given entity.
   ''' </summary>
   ''' <param name="entSets">IEntity entities to be checked.</param>
   ''' <returns>A new Log holding the verification result.</returns>
   Public Shared Function VerifyAllReferencesResolved(ParamArray entSets As IEnumerable(Of IEntity)()) As Log
      ' A fresh Log is made on every call.
      Return VerifyAllReferencesResolved(New Log(), entSets)
   End Function

   ''' <summary>
   ''' Verify that all references have been resolved in the given entity.
   ''' </summary>
   ''' <param name="errLog">Log into which to insert log  messages of the
   '''    verification result of the entity; </param>
   ''' <param name="entSets">IEntity entities to be checked.</param>
   ''' <returns>The passed Log.</returns>
   Public Shared Function VerifyAllReferencesResolved(errLog As Log, ParamArray entSets As IEnumerable(Of IEntity)()) As Log
      Logging.UtilFuncs.ValidateLog(errLog)
      For Each ents As IEnumerable(Of IEntity) In entSets
         ' Each set goes to the single-container overload, which takes the shared log.
         VerifyAllReferencesResolved(ents, errLog)
      Next
      Return errLog
   End Function

   ''' <summary>
   ''' Verify that all references have been resolved in the given entity.
   ''' </summary>
   ''' <param name="from">Ientities to be checked.</param>
   ''' <param name="errLog">Optional log into which to insert log  messages of the
   ''' verification result of the entity; if not provided, then one will be created and returned.</param>
   ''' <returns>The passed Log or a new log, if none was passed.</returns>
   Public Shared Function VerifyAllReferencesResolved(from As IEnumerable(Of IEntity), Optional errLog As Log = Nothing) As Log
      Logging.UtilFuncs.ValidateLog(errLog)
      ' from must be non-Nothing here; unlike VerifyEntities there is no early return.
      For Each ent As IEntity In from
         ent.VerifyAllReferencesResolved(errLog)
      Next
      Return errLog
   End Function

#End Region  'ResolveAllReferences

#Region " ClearAllIDMaps "

   ''' <summary>
   ''' Clear any existing ID maps down the entity hierarchy.
   ''' </summary>
   ''' <param name="entSets">IEntities to be cleared.</param>
   Public Shared Sub ClearAllIDMaps(ParamArray entSets As IEnumerable(Of IEntity)())
      ' Every set and every entity in it must be non-Nothing.
      For Each ents As IEnumerable(Of IEntity) In entSets
         For Each ent As IEntity In ents
            ent.ClearIDMaps()
         Next
      Next
   End Sub

#End Region  'ClearAllIDMaps

#End Region 'Verification Functions

#Region " Serialization Methods "

   ''' <summary>
   ''' Serialize an Editable object (given by ent) into the 'into' node of the provided type.
   ''' </summary>
   ''' <typeparam name="EntityT">The type of the object being serialized.</typeparam>
   ''' <param name="into">The node to be serialized into.</param>
   ''' <param name="ents">The entities to be serialized</param>
   ''' <param name="typeTag">The tag for the serialization type.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   Public Shared Sub SerializeEntities(Of EntityT As {Serialization.ISerializable, IUniquelyIdentified})(into As IOutputArchiveNode,
                                                                                                       ents As IEnumerable(Of EntityT),
                                                                                                       typeTag As Object,
                                                                                                       errLog As Log)
      For Each ent As EntityT In ents
         ' Each child node is named by the entity's GUID text and tagged with typeTag.
         into.AddChild(ent, typeTag, ent.GUID.ToString(), errLog)
      Next
   End Sub

   ''' <summary>
   ''' Serialize an Editable object (given by ent) into the 'into' node of the provided type.
   ''' </summary>
   ''' <typeparam name="EntityT">The type of the object being serialized.</typeparam>
   ''' <param name="into">The node to be serialized into.</param>
   ''' <param name="ents">The entities to be serialized</param>
   ''' <param name="typeTag">The tag for the serialization type.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   ''' <param name="conditionFunc">Function to test whether to serialize an item (variable for True, filtered is False).</param>
   ''' <remarks>The conditionFunc evaluates to True to serialize the entity.</remarks>
   Public Shared Sub SerializeEntities(Of EntityT As {Serialization.ISerializable, IUniquelyIdentified})(into As IOutputArchiveNode,
                                                                                                       ents As IEnumerable(Of EntityT),
                                                                                                       typeTag As Object,
                                                                                                       errLog As Log,
                                                                                                       conditionFunc As Func(Of EntityT, Boolean))
      For Each ent As EntityT In ents
         ' Here the predicate returns True to write an entity. That is the opposite of the skip
         ' predicates used by VerifyEntities and DeserializeEntities, where True means skip.
         If conditionFunc(ent) Then into.AddChild(ent, typeTag, ent.GUID.ToString(), errLog)
      Next
   End Sub

#Region " Deserialization Methods "

   ''' <summary>
   ''' Deserialize entities of the same type, and allow on first instance of each it to also deserialize children of
   ''' matching type.
   ''' </summary>
   ''' <typeparam name="EntityT">The type of the entities to be deserialized.</typeparam>
   ''' <param name="tagType">The tag that was used for the original class of the entities.</param>
   ''' <param name="reader">The ArchiveNode containing this entity.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   ''' <param name="into">The object that will hold the populated entities.</param>
   ''' <param name="strictType">Flag indicating whether to consider only direct type connections, when looking for the
   ''' appropriate serialization info, (True), or sub-class relation (False).</param>
   ''' <param name="conArgs">Args passed to constructors during deserialization.</param>
   Public Shared Sub DeserializeEntities(Of EntityT As ISerializable)(tagType As Object, reader As IInputArchiveNode, errLog As Log,
                                                                      into As ICollection(Of EntityT), strictType As Boolean,
                                                                      ParamArray conArgs As Object())
      ' With strictType True only nodes whose type is exactly EntityType are read; with False,
      ' subclasses are read as well.
      Dim ents As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(EntityT), strictType)
      For Each node As IInputArchiveNode In ents
         ' Only the entity is added to into; the Log in the pair's Second is not merged into
         ' errLog here. If a later node throws, the entities already added stay in into.
         Dim currEnt As Pair(Of EntityT, Log) = node.Deserialize(Of EntityT)(tagType, errLog, conArgs)
         into.Add(currEnt.First)
      Next
   End Sub

   ''' <summary>
   ''' Deserialize entities of the same type, and allow on first instance of each it to also deserialize children of
   ''' matching type.
   ''' </summary>
   ''' <typeparam name="ArchEntityT">The type of the entities to be deserialized.</typeparam>
   ''' <typeparam name="ReplEntityT">The replacement type for the object being deserialized into.</typeparam>
   ''' <param name="tagType">The tag that was used for the original class of the entities.</param>
   ''' <param name="reader">The ArchiveNode containing this entity.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   ''' <param name="into">The object that will hold the populated entities.</param>
   ''' <param name="strictType">Flag indicating whether to consider only direct type connections, when looking for the
   ''' appropriate serialization info, (True), or sub-class relation (False).</param>
   ''' <param name="conArgs">Args passed to constructors during deserialization.</param>
   Public Shared Sub DeserializeEntities(Of ArchEntityT As ISerializable, ReplEntityT As {ISerializable})(tagType As Object, reader As IInputArchiveNode,
                                                                          errLog As Log, into As ICollection(Of ReplEntityT),
                                                                          strictType As Boolean, ParamArray conArgs As Object())
      ' Nodes are chosen by the archived type, not by the replacement type.
      Dim ents As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ArchEntityT), strictType)
      Dim noeType As Type = GetType(ReplEntityT)
      For Each node As IInputArchiveNode In ents
         ' Each node's EntityType is overwritten before it is read, so an instance of ReplEntityT
         ' is built in place of the archived type. Every node must implement IArchiveNode, or the
         ' cast throws InvalidCastException.
         CType(node, IArchiveNode).EntityType = noeType
         Dim currEnt As Pair(Of ReplEntityT, Log) = node.Deserialize(Of ReplEntityT)(tagType, errLog, conArgs)
         into.Add(currEnt.First)
      Next
   End Sub

   ''' <summary>
   ''' Nested class to test subtype matching while deserializing archive nodes.
   ''' </summary>
   Private Class SubtypeTester
      Private _disallowedSubTypes As IEnumerable(Of Type)

      Public Function Test(node As IInputArchiveNode) As Boolean
         ' A Nothing list of disallowed types skips nothing.
         If _disallowedSubTypes Is Nothing Then Return False
         Dim actType As Type = CType(node, IArchiveNode).EntityType
         For Each typ In _disallowedSubTypes
            ' True means skip, matching the predicate convention of the overload this tester is
            ' passed to.
            If Reflection.UtilFuncs.IsA(actType, typ, False) Then Return True
         Next
         Return False
      End Function

      Public Sub New(disallowedSubTypes As IEnumerable(Of Type))
         _disallowedSubTypes = disallowedSubTypes
      End Sub
   End Class

   ''' <summary>
   ''' Deserialize entities of the same type, and allow on first instance of each it to also deserialize children of
   ''' matching type.
   ''' </summary>
   ''' <typeparam name="EntityT">The type of the entities to be deserialized.</typeparam>
   ''' <param name="tagType">The tag that was used for the original class of the entities.</param>
   ''' <param name="reader">The ArchiveNode containing this entity.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   ''' <param name="into">The object that will hold the populated entities.</param>
   ''' <param name="disallowedSubTypes">Any types (meant for a child-entity List or array) that should shunned.
   ''' Any subclasses of these types will also be shunned.</param>
   ''' <param name="conArgs">Args passed to constructors during deserialization.</param>
   Public Shared Sub DeserializeEntities(Of EntityT As ISerializable)(tagType As Object, reader As IInputArchiveNode, errLog As Log,
                                                                      into As ICollection(Of EntityT),
                                                                      disallowedSubTypes As IEnumerable(Of Type),
                                                                      ParamArray conArgs As Object())
      ' The type list is wrapped into a skip predicate and handed to the predicate overload.
      Dim ste As New SubtypeTester(disallowedSubTypes)
      DeserializeEntities(tagType, reader, errLog, into, AddressOf ste.Test, conArgs)
   End Sub

   ''' <summary>
   ''' Deserialize entities of the same type.
   ''' </summary>
   ''' <typeparam name="EntityT">The type of the entities to be deserialized.</typeparam>
   ''' <param name="tagType">The tag that was used for the original class of the entities.</param>
   ''' <param name="reader">The ArchiveNode containing this entity.</param>
   ''' <param name="errLog">The log for all errors during this method.</param>
   ''' <param name="into">The object that will hold the populated entities.</param>
   ''' <param name="conditionFunc">Condition function to determine whether to skip a node.</param>
   ''' <param name="conArgs">Args passed to constructors during deserialization.</param>
   ''' <remarks>The conditionFunc evaluates to True to skip the entity.</remarks>
   Public Shared Sub DeserializeEntities(Of EntityT As ISerializable)(tagType As Object, reader As IInputArchiveNode, errLog As Log,
                                                                      into As ICollection(Of EntityT),
                                                                      conditionFunc As Func(Of IInputArchiveNode, Boolean),
                                                                      ParamArray conArgs As Object())
      ' Subclass nodes are always included here. Filtering is left entirely to the predicate,
      ' which returns True to skip a node.
      Dim ents As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(EntityT), False)
      For Each node As IInputArchiveNode In ents
         If conditionFunc(node) Then Continue For
         Dim currEnt As Pair(Of EntityT, Log) = node.Deserialize(Of EntityT)(tagType, errLog, conArgs)
         into.Add(currEnt.First)
      Next
   End Sub

#End Region  'Deserialization Methods

#End Region 'Serialization Methods

#Region " ItemDictionary Equality "

   ''' <summary>
   ''' Test equality between two dictionaries of items (with matching comparers and GUIDs.
   ''' </summary>
   ''' <typeparam name="T1">Type of items in the first dictionary.</typeparam>
   ''' <typeparam name="T2">Type of items in the second dictionary.</typeparam>
   ''' <param name="d1">First entity dictionary.</param>
   ''' <param name="d2">Second entity dictionary.</param>
   ''' <param name="idMap">GUIDMapManager to check for corresponding GUIDs</param>
   ''' <param name="itemComparer">Optional comparer to use; default equality comparer if none.</param>
   ''' <returns>True if all and only items from dictionary, equal (by GUID and comparer) and paired items in dictionary 2.</returns>
   ''' <remarks>T2 must descend from T1 and the two types may be the same.</remarks>
   Public Shared Function ItemDictionaryEquality(Of T1, T2 As T1)(d1 As IReadOnlyDictionary(Of Guid, T1), d2 As IReadOnlyDictionary(Of Guid, T2),
                                                                  idMap As GUIDMapManager, Optional itemComparer As IEqualityComparer(Of T1) = Nothing) _
      As Boolean
      ' The identity test comes first, so two Nothing dictionaries are equal and the null tests
      ' below see at most one Nothing.
      If d1 Is d2 Then Return True  'Same object or both Nothing.
      If d1 Is Nothing OrElse d2 Is Nothing Then Return False
      If d1.Count <> d2.Count Then Return False
      ' Returning here, before the comparer is chosen, means two empty dictionaries are equal
      ' without touching idMap.
      If d1.Count = 0 Then Return True
      If itemComparer Is Nothing Then itemComparer = EqualityComparer(Of T1).Default
      For Each kvp As KeyValuePair(Of Guid, T1) In d1
         Dim item2 As T2 = Nothing
         ' Each key of d1 is translated through idMap to find its partner key in d2. For example,
         ' with idMap mapping A to B, the entry A in d1 is compared with the entry B in d2. A
         ' missing partner makes the dictionaries unequal.
         If Not d2.TryGetValue(idMap(kvp.Key), item2) Then Return False
         ' The T2 value is compared as a T1, which the T2 As T1 constraint allows.
         If Not itemComparer.Equals(kvp.Value, item2) Then Return False
      Next
      Return True
   End Function

#End Region  'ItemDictionary Equality

#Region " IDList Equality "

   ''' <summary>
   ''' Test equality between two lists of items (assuming both lists are in the same sorted order),
   ''' where pairs are equal if their respective GUIDs are paired up against each other in the param GUIDMapManager.
   ''' </summary>
   ''' <typeparam name="T1">Type of items in first list.</typeparam>
   ''' <typeparam name="T2">Type of items in second list.</typeparam>
   ''' <param name="d1">First ID list.</param>
   ''' <param name="d2">Second ID list.</param>
   ''' <param name="idMap">GUIDMapManager to check for corresponding GUIDs</param>
   ''' <returns>True if all and only items from dictionary, equal (by GUID pairing) and in the same relative order.</returns>
   ''' <remarks>T2 must descend from T1 and the two types may be the same.</remarks>
   Public Shared Function IDListEquality(Of T1 As IUniquelyIdentified, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                                                 idMap As GUIDMapManager) As Boolean
      If d1 Is d2 Then Return True  'Same object or both Nothing.
      If d1 Is Nothing OrElse d2 Is Nothing Then Return False
      If d1.Count <> d2.Count Then Return False
      If d1.Count = 0 Then Return True
      ' d1 is walked by hand in step with the For Each over d2. The equal counts checked above
      ' keep the two walks the same length.
      Dim i1 As IEnumerator(Of T1) = d1.GetEnumerator
      i1.MoveNext()
      For Each i2 As T1 In d2
         ' Order matters: d1 [a, b] and d2 [b', a'] are unequal even when idMap pairs a with a'
         ' and b with b'.
         If idMap(i1.Current.GUID) <> i2.GUID Then Return False
         i1.MoveNext()
      Next
      Return True
   End Function

#End Region  'IDList Equality

#Region " ItemList Equality "

   ''' <summary>
   ''' Test equality between two lists of entities, where pairs are equal if their contents are equal by
   ''' <see cref="IEntity.Equals(IEntity, GUIDMapManager)"/> under the param GUIDMapManager.
   ''' </summary>
   ''' <typeparam name="T1">Type of items in first list.</typeparam>
   ''' <typeparam name="T2">Type of items in second list.</typeparam>
   ''' <param name="d1">First list.</param>
   ''' <param name="d2">Second list.</param>
   ''' <param name="idMap">GUIDMapManager to check for corresponding GUIDs</param>
   ''' <param name="inOrder">True if the items must also be in the same relative order; False to pair each item with any
   ''' equal item of the other list.</param>
   ''' <returns>True if all and only items from list 1 have an equal partner in list 2.</returns>
   ''' <remarks>T2 must descend from T1 and the two types may be the same.</remarks>
   Public Shared Function ItemListEquality(Of T1 As IEntity, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                                   idMap As GUIDMapManager, Optional inOrder As Boolean = False) As Boolean
      If d1 Is d2 Then Return True  'Same object or both Nothing.
      If d1 Is Nothing OrElse d2 Is Nothing Then Return False
      If d1.Count <> d2.Count Then Return False
      If d1.Count = 0 Then Return True
      If inOrder Then
         ' The two lists are walked in step, as in IDListEquality.
         Dim i2 As IEnumerator(Of T2) = d2.GetEnumerator
         For Each i1 As T1 In d1
            i2.MoveNext()
            If Not EqualsMaybeNull(Of T1, T2)(i1, i2.Current, idMap) Then Return False
         Next
         Return True
      End If
      ' Each item of d2 may partner only one item of d1.
      Dim unmatched As New System.Collections.Generic.List(Of T2)(d2)
      For Each i1 As T1 In d1
         Dim found As Integer = unmatched.FindIndex(Function(i2 As T2) EqualsMaybeNull(Of T1, T2)(i1, i2, idMap))
         If found < 0 Then Return False
         unmatched.RemoveAt(found)
      Next
      Return True
   End Function

   ''' <summary>
   ''' Test equality between two lists of items, in order, by the given comparer (the default equality comparer if none);
   ''' see <see cref="Collections.UtilFuncs.ItemListEquality"/>.
   ''' </summary>
   Public Shared Function ItemListEquality(Of T1, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                           Optional comparer As IEqualityComparer(Of T1) = Nothing) As Boolean
      Return Collections.UtilFuncs.ItemListEquality(Of T1, T2)(d1, d2, comparer)
   End Function

#End Region  'ItemList Equality

#Region " EqualsMaybeNull "

   ''' <summary>
   ''' Returns true if the param-inputs are equal according to their respective Equals functions,
   ''' otherwise false.  Handles the case where the input objects are Nothing.
   ''' </summary>
   ''' <typeparam name="T1">Type implementing IEntity.</typeparam>
   ''' <typeparam name="T2">Type implementing IEntity, descending from T1.</typeparam>
   ''' <param name="i1">Object or Nothing.</param>
   ''' <param name="i2">Object or Nothing.</param>
   ''' <param name="idMap">GUIDMapManager to check the IDs against.</param>
   ''' <returns>True if equal by their GUID pairing, false otherwise.</returns>
   ''' <remarks>T2 must descend from T1 and the two types may be the same.</remarks>
   Public Shared Function EqualsMaybeNull(Of T1 As IEntity, T2 As T1)(i1 As T1, i2 As T2, idMap As GUIDMapManager) As Boolean
      ' Two Nothing inputs count as equal, and exactly one Nothing counts as unequal.
      If i1 Is Nothing Then Return i2 Is Nothing
      If i2 Is Nothing Then Return False
      ' i1's own two-argument Equals decides, so the direction of the GUID mapping follows i1.
      Return i1.Equals(i2, idMap)
   End Function

#End Region  'EqualsMaybeNull

   Public Shared Function TypeNameUpper(ent As IEntity, Optional format As String = "{0} ""{1}""") As String
      ' ent must be non-Nothing. With the default format, type text T and StringID 7 give: T "7".
      Return String.Format(format, Util.UtilFuncs.EachWordUpper(ent.TypeName), ent.StringID)
   End Function

End Class  'UtilFuncs
