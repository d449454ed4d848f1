#Region "Usings"

Imports System.ComponentModel
Imports Common.Events

#End Region ' Usings

''' <summary>
''' Implements an ObservableCollection version of a dictionary.
''' This code is the effective copy-paste of System.Collections.ObjectModel.KeyedCollection.
''' Inheriting from KeyedCollection; however, caused an odd autoboxing issue that made Count always return 1 when the 
''' value type was a value type.
''' </summary>
<Serializable()>
Partial Public MustInherit Class ObservableDictionary(Of KeyT, T)
   Implements Common.Collections.IDictionary(Of KeyT, T)
   Implements IRaiseItemChangedEvents

#Region "Constructor"

   Public Sub New()
      _guts = New Common.Collections.Dictionary(Of KeyT, T)
   End Sub

   ''' <summary>
   ''' Copy constructor.
   ''' </summary>
   Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T))
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(copy)
   End Sub

   ''' <summary>
   ''' Copy constructor.
   ''' </summary>
   Public Sub New(copy As Common.Collections.IReadOnlyDictionary(Of KeyT, T))
      Me.New(copy, Nothing)
   End Sub

   ''' <summary>
   ''' Copy constructor.
   ''' </summary>
   Public Sub New(copy As Common.Collections.Dictionary(Of KeyT, T))
      ' The source's comparer is carried over, so lookups match the way the source compared keys.
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(copy, copy.Comparer)
   End Sub

   Public Sub New(comparer As IEqualityComparer(Of KeyT))
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(comparer)
   End Sub

   Public Sub New(initCap As Integer)
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(initCap)
   End Sub

   Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(copy, comparer)
   End Sub

   Public Sub New(copy As Common.Collections.IReadOnlyDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
      ' This presizes to the source count, then adds pair by pair using the given comparer rather
      ' than the source's.
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(copy.Count, comparer)
      For Each pair In copy
         _guts.Add(pair.Key, pair.Value)
      Next
   End Sub

   Public Sub New(initCap As Integer, comparer As IEqualityComparer(Of KeyT))
      _guts = New Common.Collections.Dictionary(Of KeyT, T)(initCap, comparer)
   End Sub

#End Region ' Constructor


#Region "Internal Data"

   ''' <summary>
   ''' Local storage containing key/value pairs.
   ''' </summary>
   Private _guts As Common.Collections.Dictionary(Of KeyT, T) = Nothing

#End Region ' Internal Data


#Region "IDictionary"
   ''' <summary>
   ''' Add a key/value pair to the dictionary.
   ''' </summary>
   ''' <param name="key">The key.</param>
   ''' <param name="value">The value.</param>
   Public Sub Add(key As KeyT, value As T) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Add
      Dim args As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
      Dim canceled As Boolean = False

      ' AddingItemEvent is the event's backing field and is Nothing while no handler is attached.
      ' Args are only allocated when someone listens.
      If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AddingItemEvent IsNot Nothing Then
         args = New ModifyingDependentValueEventArgs(Of KeyT, T)(Nothing, value, key, "", False)
         RaiseEvent AddingItem(Me, args)
         canceled = args.Cancel
      End If

      ' This reuses the args already seen by AddingItem, so a Cancel set there is visible here.
      ' Because canceled is overwritten with args.Cancel, an AfterAddingItem handler can also
      ' clear an earlier cancel.
      If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterAddingItemEvent IsNot Nothing Then
         If args Is Nothing Then args = New ModifyingDependentValueEventArgs(Of KeyT, T)(Nothing, value, key, "", False)
         RaiseEvent AfterAddingItem(Me, args)
         canceled = args.Cancel
      End If

      If Not canceled Then
         ' If this call throws, the Adding events have already been raised, and neither AddedItem
         ' nor AddItemCanceled follows.
         _guts.Add(key, value)
         ' Items are only hooked when added through Add or the setter. Items copied in by a
         ' constructor get no PropertyChanged handler and raise no events.
         If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
            Dim item = CType(value, INotifyPropertyChanged)
            If item IsNot Nothing Then AddHandler item.PropertyChanged, AddressOf OnItemPropertyChanged
         End If
         OnDictionaryChanged(DictionaryChangedType.Add, key, value)

         If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent AddedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(Nothing, value, key))
         End If
      Else
         ' args cannot be Nothing here, since canceled only becomes True after args has been
         ' created.
         If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent AddItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(args))
         End If
      End If
   End Sub

   <NonSerialized()> Public Event AddingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event AfterAddingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event AddedItem As UtilFuncs.EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event AddItemCanceled As UtilFuncs.EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))

   ''' <summary>
   ''' Get and set the value of a key/value pair in the list.
   ''' </summary>
   ''' <param name="key">The key of the key/value pair.</param>
   ''' <returns>The value.</returns>
   ''' <exception cref="System.Collections.Generic.KeyNotFoundException">If key is out of bounds.</exception>
   Default Public Property Item(key As KeyT) As T Implements System.Collections.Generic.IDictionary(Of KeyT, T).Item
      Get
         Return _guts.Item(key)
      End Get
      Set(value As T)
         Dim args As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
         Dim orig As T = Nothing
         Dim canceled As Boolean = False
         ' The old value is read before any event, so handlers see what was stored. When the key
         ' is absent, orig stays the default of T.
         Dim found = _guts.TryGetValue(key, orig)

         If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso ChangingItemEvent IsNot Nothing Then
            args = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(found, orig, Nothing), value, key, "", False)
            RaiseEvent ChangingItem(Me, args)
            canceled = args.Cancel
         End If

         If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterChangingItemEvent IsNot Nothing Then
            If args Is Nothing Then args = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(found, orig, Nothing), value, key, "", False)
            RaiseEvent AfterChangingItem(Me, args)
            canceled = args.Cancel
         End If

         If Not canceled Then
            ' The old value is unhooked whatever RaisesItemChangedEvents returns, but the new one
            ' is hooked only while it returns True. The Nothing check covers a missing key or a
            ' stored Nothing.
            If T_RAISES_PROP_CHNG Then
               Dim curr = CType(orig, INotifyPropertyChanged)
               If curr IsNot Nothing Then RemoveHandler curr.PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            _guts.Item(key) = value
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
               Dim item = CType(value, INotifyPropertyChanged)
               If item IsNot Nothing Then AddHandler item.PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            ' This is reported as ReplaceValue even when found is False and the key was just
            ' inserted.
            OnDictionaryChanged(DictionaryChangedType.ReplaceValue, key, value)

            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(If(found, orig, Nothing), value, key))
         Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ChangeItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(args))
         End If
      End Set
   End Property

   <NonSerialized()> Public Event ChangingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event AfterChangingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event ChangedItem As UtilFuncs.EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event ChangeItemCanceled As UtilFuncs.EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))

   ''' <summary>
   ''' Removes a key/value pair from the dictionary.
   ''' </summary>
   ''' <param name="key">The key.</param>
   ''' <returns>True if the key/value pair was successfully removed. 
   ''' Returns False if the pair was not found or if the remove was canceled during the Removal process.</returns>
   Public Function Remove(key As KeyT) As Boolean Implements System.Collections.Generic.IDictionary(Of KeyT, T).Remove
      Dim succ As Boolean = False
      Dim curr As T = Nothing
      Dim found = _guts.TryGetValue(key, curr)

      Dim args As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
      Dim canceled As Boolean = False

      ' The remove events fire even when the key is absent. Their old value is then the default of
      ' T.
      If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso RemovingItemEvent IsNot Nothing Then
         args = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(found, curr, Nothing), Nothing, key, "", False)
         RaiseEvent RemovingItem(Me, args)
         canceled = args.Cancel
      End If

      If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterRemovingItemEvent IsNot Nothing Then
         If args Is Nothing Then args = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(found, curr, Nothing), Nothing, key, "", False)
         RaiseEvent AfterRemovingItem(Me, args)
         canceled = args.Cancel
      End If

      If Not canceled Then
         ' Unlike the setter, unhooking here depends on RaisesItemChangedEvents. A value that
         ' changes while items are stored can therefore leave handlers attached.
         If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
            If found Then
               Dim item = CType(curr, INotifyPropertyChanged)
               If item IsNot Nothing Then RemoveHandler item.PropertyChanged, AddressOf OnItemPropertyChanged
            End If
         End If

         ' DictionaryChanged and RemovedItem are raised even when succ is False because the key
         ' was not present.
         succ = _guts.Remove(key)
         OnDictionaryChanged(DictionaryChangedType.Remove, key, If(found, curr, Nothing))

         If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemovedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(If(found, curr, Nothing), Nothing, key))

         Return succ
      Else
         If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemoveItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(args))
         Return False
      End If
   End Function

   <NonSerialized()> Public Event RemovingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event AfterRemovingItem As UtilFuncs.EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event RemovedItem As UtilFuncs.EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))
   <NonSerialized()> Public Event RemoveItemCanceled As UtilFuncs.EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))


   ''' <summary>
   ''' Try to get the value of a key/item.
   ''' </summary>
   ''' <param name="key">The key.</param>
   ''' <param name="value">Return parameter for the value found.</param>
   ''' <returns>True if the key/value pair is found; otherwise, false.</returns>
   Public Function TryGetValue(key As KeyT, ByRef value As T) As Boolean Implements System.Collections.Generic.IDictionary(Of KeyT, T).TryGetValue
      Return _guts.TryGetValue(key, value)
   End Function

   ''' <summary>
   ''' A public accessor for the keys.
   ''' </summary>
   ''' <returns>The key collection.</returns>
   Public ReadOnly Property Keys As ICollection(Of KeyT) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Keys
      Get
         Return _guts.Keys
      End Get
   End Property

   Public ReadOnly Property ReadOnlyKeys As Common.Collections.IReadOnlyCollection(Of KeyT)
      Get
         Return New Common.Collections.CollectionWrapper(Of KeyT)(_guts.Keys)
      End Get
   End Property

   ''' <summary>
   ''' A public accessor for the values.
   ''' </summary>
   ''' <returns>The value collection.</returns>
   Public ReadOnly Property Values As ICollection(Of T) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Values
      Get
         Return _guts.Values
      End Get
   End Property

   Public ReadOnly Property ReadOnlyValues As Common.Collections.IReadOnlyCollection(Of T)
      Get
         Return New Common.Collections.CollectionWrapper(Of T)(_guts.Values)
      End Get
   End Property

   ''' <summary>
   ''' The count of items in the dictionary.
   ''' </summary>
   ''' <returns>The count.</returns>
   Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of KeyT, T)).Count, Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Count
      Get
         Return _guts.Count
      End Get
   End Property

   ''' <summary>
   ''' Whether the dictionary is read-only.
   ''' </summary>
   ''' <returns>Will always be false.</returns>
   Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of KeyT, T)).IsReadOnly
      Get
         Return DirectCast(_guts, ICollection(Of KeyValuePair(Of KeyT, T))).IsReadOnly
      End Get
   End Property

   ''' <summary>
   ''' Returns true if key is in the dictionary.
   ''' </summary>
   ''' <param name="key">The key.</param>
   ''' <returns>True if present; otherwise, false.</returns>
   Public Function ContainsKey(key As KeyT) As Boolean Implements System.Collections.Generic.IDictionary(Of KeyT, T).ContainsKey
      Return _guts.ContainsKey(key)
   End Function

#End Region ' IDictionary

#Region "IRaiseItemChangedEvents"
   ''' <summary>
   ''' This is read on every add, set and remove to decide whether to subscribe to an item's
   ''' PropertyChanged. It should stay constant for the life of the dictionary.
   ''' </summary>
   Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
      Get
         Return True
      End Get
   End Property

   Public Overridable ReadOnly Property SupportsChangeNotification As Boolean
      Get
         Return True
      End Get
   End Property
#End Region ' IRaiseItemChangedEvents

   Private Sub Add(item As KeyValuePair(Of KeyT, T)) Implements ICollection(Of KeyValuePair(Of KeyT, T)).Add
      Add(item.Key, item.Value)
   End Sub

   Private Function Remove(item As KeyValuePair(Of KeyT, T)) As Boolean Implements ICollection(Of KeyValuePair(Of KeyT, T)).Remove
      Return Remove(item.Key)
   End Function

   Private Function Contains(item As KeyValuePair(Of KeyT, T)) As Boolean
      Return _guts.Contains(item)
   End Function

   Private Function Contains(item As KeyValuePair(Of KeyT, T), comparer As IEqualityComparer(Of KeyValuePair(Of KeyT, T))) As Boolean Implements Common.Collections.IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
      Return _guts.Contains(item)
   End Function

   Private ReadOnly Property ReadOnlyItem(key As KeyT) As T Implements Common.Collections.IReadOnlyDictionary(Of KeyT, T).Item
      Get
         Return _guts(key)
      End Get
   End Property

#Region "Bools"
   ''' <summary>
   ''' Bit 0 is EVENTS_SUSPENDED, so a new dictionary starts with every event suspended,
   ''' DictionaryChanged included. Nothing is raised until ResumeEvents is called or EventsSuspended
   ''' is set to False. The other two set bits have no named flag.
   ''' </summary>
   Private _bools As Byte = &H7
   Private Enum Bools As Byte
      ' Indicates if events are suspended.
      EVENTS_SUSPENDED = 1 << 0

   End Enum

   Private Property BoolValue(flag As Bools) As Boolean
      Get
         Return (_bools And flag) <> 0
      End Get
      Set(value As Boolean)
         ' For example, with _bools = &H7, clearing EVENTS_SUSPENDED gives &H6 and setting it
         ' again gives &H7.
         _bools = If(value, _bools Or flag, _bools And Not flag)
      End Set
   End Property
#End Region ' Bools


#Region "IEnumerable"

   Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of KeyT, T)) Implements IEnumerable(Of KeyValuePair(Of KeyT, T)).GetEnumerator
      Return _guts.GetEnumerator()
   End Function

   Public Sub CopyTo(array() As KeyValuePair(Of KeyT, T), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of KeyT, T)).CopyTo
      DirectCast(_guts, ICollection(Of KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
   End Sub

   Public Sub Clear() Implements ICollection(Of KeyValuePair(Of KeyT, T)).Clear
      ' Clear removes one key at a time, so each entry raises the full remove sequence and is
      ' unhooked. The keys are taken up front, so an entry whose removal a handler cancels stays
      ' and the rest are still removed.
      For Each key In _guts.Keys.ToList()
         Remove(key)
      Next
   End Sub

#End Region ' IEnumerable

#Region "Suspendable Events"

   Public Sub SuspendEvents()
      Me.BoolValue(Bools.EVENTS_SUSPENDED) = True
   End Sub
   Public Sub ResumeEvents()
      Me.BoolValue(Bools.EVENTS_SUSPENDED) = False
   End Sub

   Public Property EventsSuspended As Boolean
      Get
         Return Me.BoolValue(Bools.EVENTS_SUSPENDED)
      End Get
      Set(value As Boolean)
         Me.BoolValue(Bools.EVENTS_SUSPENDED) = value
      End Set
   End Property

#End Region ' Suspendable Events

#Region "Optimization Support"
   ''' <summary>
   ''' Will be re-initialized with the same set up type-data information that appears below .
   ''' </summary>
   ''' <remarks>
   ''' The reasons for these sorts per-class static variables is to avoid using "GetType()" in
   ''' classes that utilize this object. Calls to GetType (even though only executed once) are
   ''' surprisingly expensive to some applications. It also adds quite a bit of meta-language to the 
   ''' executing libraries. The information is also a nuisance to code that uses this to not have
   ''' to constantly check "Object Is Nothing" prior to any operations.
   ''' </remarks>
   Shared Sub New()
      ' This is computed once per closed type from the declared T, not from stored values. With T
      ' as Object, items that raise PropertyChanged are never hooked.
      T_RAISES_PROP_CHNG = GetType(T).GetInterface("INotifyPropertyChanged") IsNot Nothing
      ' This is also cached once per closed type and shared by every instance with the same T.
      T_PROPS = TypeDescriptor.GetProperties(GetType(T))
   End Sub

   ''' <summary>
   ''' Whether the type T implements the INotifyPropertyChanged or not.
   ''' </summary>
   Protected Shared ReadOnly T_RAISES_PROP_CHNG As Boolean

   ''' <summary>
   ''' The collection of static properties for type T.
   ''' </summary>
   Protected Shared ReadOnly T_PROPS As PropertyDescriptorCollection
#End Region ' Optimization Support

#Region "Notifications"

   Protected Overloads Sub OnDictionaryChanged(dcType As DictionaryChangedType, key As KeyT, val As T)
      ' A single-key change passes Nothing as the old key and the key as the new key.
      OnDictionaryChanged(dcType, Nothing, key, val)
   End Sub

   Protected Overloads Sub OnDictionaryChanged(dcType As DictionaryChangedType, okey As KeyT, nkey As KeyT, val As T)
      ' This gates only DictionaryChanged. The Adding, Changing and Removing events ignore it.
      If Not SupportsChangeNotification Then Return
      If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent DictionaryChanged(Me, New DictionaryChangedEventArgs(Of KeyT)(dcType, okey, nkey))
   End Sub

   <NonSerialized()> Public Event DictionaryChanged(sender As ObservableDictionary(Of KeyT, T), e As DictionaryChangedEventArgs(Of KeyT))

#End Region ' Notifications

   Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return _guts.GetEnumerator()
   End Function

End Class
