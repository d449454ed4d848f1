Imports Common.Collections
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' A dictionary with advanced notifications of its value changes
''' </summary>
''' <typeparam name="KeyT">The key type of this dictionary</typeparam>
''' <typeparam name="T">The type of items of this dictionary</typeparam>
<Serializable>
Public MustInherit Class ObservableDictionary(Of KeyT, T)
    Implements IDictionary(Of KeyT, T), IRaiseItemChangedEvents, IEventSuspender

    ''' <summary>
    ''' Computed once per closed generic type. It is True only when T itself implements
    ''' INotifyPropertyChanged, and only then do add, set and remove hook or unhook item handlers.
    ''' </summary>
    Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = GetType(T).GetInterface("INotifyPropertyChanged") IsNot Nothing
    Private Shared ReadOnly T_PROPS As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))

#Region "Events"
    ''' <summary>
    ''' DictionaryChanged indicates any sort of change, not just value changes.  Unlike ItemChanged, it appropriately
    ''' indicates Add and Remove events.
    ''' </summary>
    <NonSerialized()> Public Event DictionaryChanged(sender As ObservableDictionary(Of KeyT, T), e As DictionaryChangedEventArgs(Of KeyT))

    ''' <summary>
    ''' Raised before a new item is added
    ''' </summary>
    <NonSerialized()> Public Event AddingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after a new item is added but before the add is committed
    ''' </summary>
    <NonSerialized()> Public Event AfterAddingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after the add has been completed
    ''' </summary>
    <NonSerialized()> Public Event AddedItem As EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised if the add is canceled
    ''' </summary>
    <NonSerialized()> Public Event AddItemCanceled As EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised before an item is removed
    ''' </summary>
    <NonSerialized()> Public Event RemovingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after an item is removed but before the remove is committed
    ''' </summary>
    <NonSerialized()> Public Event AfterRemovingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after the remove has been completed
    ''' </summary>
    <NonSerialized()> Public Event RemovedItem As EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised if the remove is canceled
    ''' </summary>
    <NonSerialized()> Public Event RemoveItemCanceled As EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised before the item's value is changed
    ''' </summary>
    <NonSerialized()> Public Event ChangingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after the item's value is changed but before the change is committed
    ''' </summary>
    <NonSerialized()> Public Event AfterChangingItem As EventHandler(Of Object, ModifyingDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised after the item has been changed
    ''' </summary>
    <NonSerialized()> Public Event ChangedItem As EventHandler(Of Object, ModifiedDependentValueEventArgs(Of KeyT, T))

    ''' <summary>
    ''' Raised if the change is canceled.
    ''' </summary>
    <NonSerialized()> Public Event ChangeItemCanceled As EventHandler(Of Object, ModifyDependentValueCanceledEventArgs(Of KeyT, T))

#End Region

#Region "Basic Methods"

    Public Sub Add(key As KeyT, value As T) Implements IDictionary(Of KeyT, T).Add
        Dim mdae As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
        Dim canceled = False
        If Not EventsSuspended AndAlso AddingItemEvent IsNot Nothing Then
            mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(Nothing, value, key, "", False)
            RaiseEvent AddingItem(Me, mdae)
            canceled = mdae.Cancel
        End If
        ' AfterAddingItem receives the same args object as AddingItem, so it sees any Cancel set
        ' earlier. Its value then overrides: if AddingItem sets Cancel True and AfterAddingItem
        ' sets it back to False, the add goes ahead.
        If Not EventsSuspended AndAlso AfterAddingItemEvent IsNot Nothing Then
            If mdae Is Nothing Then
                mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(Nothing, value, key, "", False)
            End If

            RaiseEvent AfterAddingItem(Me, mdae)
            canceled = mdae.Cancel
        End If
        If Not canceled Then
            _guts.Add(key, value)
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                ' The item is hooked even while events are suspended. Its property changes
                ' therefore reach DictionaryChanged again once events resume. A Nothing value has
                ' nothing to hook.
                If CObj(value) IsNot Nothing Then AddHandler CType(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            End If
            ' Called unconditionally because OnDictionaryChanged checks suspension and
            ' SupportsChangeNotification itself.
            Me.OnDictionaryChanged(DictionaryChangedType.AddedItem, key, value)
            If Not EventsSuspended Then
                RaiseEvent AddedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(Nothing, value, key))
            End If
        Else
            If Not EventsSuspended Then
                ' mdae is never Nothing here, because canceled can only become True through a
                ' raised event's args.
                RaiseEvent AddItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(mdae))
            End If
        End If
    End Sub

    Default Public Property Item(ByVal key As KeyT) As T Implements IDictionary(Of KeyT, T).Item, System.Collections.Generic.IDictionary(Of KeyT, T).Item
        Get
            Return _guts(key)
        End Get
        Set(value As T)
            Dim oldValue As T = Nothing
            If Not _guts.TryGetValue(key, oldValue) Then
                '' not setting existing but adding
                Add(key, value)
                Return
            End If
            Dim mdae As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
            Dim canceled = False

            If Not EventsSuspended AndAlso ChangingItemEvent IsNot Nothing Then
                mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(oldValue, value, key, "", False)
                RaiseEvent ChangingItem(Me, mdae)
                canceled = mdae.Cancel
            End If
            ' As in Add, both handlers share one args object and the last handler raised decides
            ' Cancel.
            If Not EventsSuspended AndAlso AfterChangingItemEvent IsNot Nothing Then
                If mdae Is Nothing Then
                    mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(oldValue, value, key, "", False)
                End If

                RaiseEvent AfterChangingItem(Me, mdae)
                canceled = mdae.Cancel
            End If
            If Not canceled Then
                '' removing old value prop changed callback, then inserting new prop changed callback (if T derives from INotifyPropertyChanged)
                If T_RAISES_PROP_CHNG Then
                    ' The old item is unhooked whenever it is not Nothing, before its slot is
                    ' overwritten, so it no longer reports into this dictionary.
                    Dim oldItem = CType(oldValue, INotifyPropertyChanged)
                    If oldItem IsNot Nothing Then
                        RemoveHandler oldItem.PropertyChanged, AddressOf OnItemPropertyChanged
                    End If
                End If

                _guts(key) = value

                ' The new value is stored before it is hooked, so a handler never fires for a
                ' value the dictionary does not yet hold.
                If T_RAISES_PROP_CHNG Then
                    '' adding new property changed callback
                    If RaisesItemChangedEvents AndAlso CObj(value) IsNot Nothing Then
                        AddHandler CType(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                    End If
                End If

                OnDictionaryChanged(DictionaryChangedType.ChangedItem, key, value)

                If Not EventsSuspended Then
                    RaiseEvent ChangedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(oldValue, value, key))
                End If
            Else
                If Not EventsSuspended Then
                    RaiseEvent ChangeItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(mdae))
                End If
            End If
        End Set
    End Property

    Public Function Remove(ByVal key As KeyT) As Boolean Implements IDictionary(Of KeyT, T).Remove
        Dim oldValue As T = Nothing
        Dim existed = _guts.TryGetValue(key, oldValue)
        ' A missing key returns False without raising any event. Below this line existed is always
        ' True, so each If(Not existed, ...) yields oldValue.
        If Not existed Then Return False

        Dim mdae As ModifyingDependentValueEventArgs(Of KeyT, T) = Nothing
        Dim canceled = False
        If Not EventsSuspended AndAlso RemovingItemEvent IsNot Nothing Then
            mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(Not existed, Nothing, oldValue), Nothing, key, "", False)
            RaiseEvent RemovingItem(Me, mdae)
            canceled = mdae.Cancel
        End If
        If Not EventsSuspended AndAlso AfterRemovingItemEvent IsNot Nothing Then
            If mdae Is Nothing Then
                mdae = New ModifyingDependentValueEventArgs(Of KeyT, T)(If(Not existed, Nothing, oldValue), Nothing, key, "", False)
            End If

            RaiseEvent AfterRemovingItem(Me, mdae)
            canceled = mdae.Cancel
        End If
        If Not canceled Then
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
                If existed AndAlso CObj(oldValue) IsNot Nothing Then
                    ' The item is unhooked before removal. This is done only when
                    ' RaisesItemChangedEvents is True, matching the condition Add used to hook it.
                    RemoveHandler CType(oldValue, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                End If
            End If
            Dim toRet = _guts.Remove(key)
            OnDictionaryChanged(DictionaryChangedType.RemovedItem, key, If(Not existed, Nothing, oldValue))

            If Not EventsSuspended Then
                RaiseEvent RemovedItem(Me, New ModifiedDependentValueEventArgs(Of KeyT, T)(If(Not existed, Nothing, oldValue), Nothing, key))
            End If
            Return toRet
        Else
            If Not EventsSuspended Then
                RaiseEvent RemoveItemCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of KeyT, T)(mdae))
            End If
            ' A canceled remove returns False, the same as a missing key. Only RemoveItemCanceled
            ' tells the two cases apart.
            Return False
        End If
    End Function

    Public Function TryGetValue(key As KeyT, ByRef value As T) As Boolean Implements IDictionary(Of KeyT, T).TryGetValue, System.Collections.Generic.IDictionary(Of KeyT, T).TryGetValue, IReadOnlyDictionary(Of KeyT, T).TryGetValue
        Return _guts.TryGetValue(key, value)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of KeyT, T)) Implements IDictionary(Of KeyT, T).GetEnumerator
        Return _guts.GetEnumerator()
    End Function

    Public Sub CopyTo(array() As KeyValuePair(Of KeyT, T), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T)).CopyTo, IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).CopyTo
        DirectCast(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
    End Sub

    Public Sub Clear() Implements IDictionary(Of KeyT, T).Clear
        ' Each key goes through Remove, so per-item events, cancellation and unhooking apply to
        ' every entry rather than clearing the store in one step. The keys are taken up front, so
        ' an entry whose removal a listener cancels stays and the rest are still removed.
        For Each key As KeyT In _guts.Keys.ToList()
            Remove(key)
        Next
    End Sub

    Public ReadOnly Property Keys As System.Collections.Generic.ICollection(Of KeyT) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Keys
        Get
            Return _guts.Keys
        End Get
    End Property

    Public ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) Implements IDictionary(Of KeyT, T).Keys, IReadOnlyDictionary(Of KeyT, T).Keys
        Get
            ' Wraps the live key collection, so later adds and removes show through the wrapper.
            Return New CollectionWrapper(Of KeyT)(_guts.Keys)
        End Get
    End Property

    Public ReadOnly Property Values As System.Collections.Generic.ICollection(Of T) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Values
        Get
            Return _guts.Values
        End Get
    End Property

    Public ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of T) Implements IDictionary(Of KeyT, T).Values, IReadOnlyDictionary(Of KeyT, T).Values
        Get
            Return New CollectionWrapper(Of T)(_guts.Values)
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IDictionary(Of KeyT, T).Count, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T)).Count, System.Collections.Generic.IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Count
        Get
            Return _guts.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements IDictionary(Of KeyT, T).IsReadOnly
        Get
            Return DirectCast(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).IsReadOnly
        End Get
    End Property

    Public Function ContainsKey(key As KeyT) As Boolean Implements IDictionary(Of KeyT, T).ContainsKey, System.Collections.Generic.IDictionary(Of KeyT, T).ContainsKey, IReadOnlyDictionary(Of KeyT, T).ContainsKey
        Return _guts.ContainsKey(key)
    End Function

#End Region

    ''' <summary>
    ''' This boolean extension property is always true for an ObservableDictionary.  Inheritors
    ''' have a choice of whether they use it or not.  If not, this property should be overriden
    ''' to return false.
    ''' </summary>
    Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
        Get
            ' This is read at every add, set and remove. If its result changed while items are
            ' stored, an item hooked on Add could be left hooked after Remove.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Unlike ListBase (see _rlc in that class) an ObservableDictionary always supports change notification
    ''' </summary>
    Public Overridable ReadOnly Property SupportsChangeNotification As Boolean
        Get
            ' Returning False silences only DictionaryChanged. The Adding/Changing/Removing event
            ' families do not check it.
            Return True
        End Get
    End Property

    Public Sub SuspendEvents() Implements IEventSuspender.SuspendEvents
        ' Suspension stops events only. Item handlers are still hooked and unhooked while
        ' suspended.
        EventsSuspended = True
    End Sub

    Public Sub ResumeEvents() Implements IEventSuspender.ResumeEvents
        EventsSuspended = False
    End Sub

    ''' <summary>
    ''' Used to effectively suspend and resume the dictionary's events.  Can also be set directly.
    ''' </summary>
    Public Property EventsSuspended As Boolean Implements IEventSuspender.EventsSuspended
        Get
            ' _bools starts at 6 (binary 110), without EVENTS_SUSPENDED = 1, so a new instance
            ' reports EventsSuspended as False until SuspendEvents is called or the property is set.
            Return BoolValue(Bools.EVENTS_SUSPENDED)
        End Get
        Set(value As Boolean)
            BoolValue(Bools.EVENTS_SUSPENDED) = value
        End Set
    End Property

    Protected Sub OnItemPropertyChanged(item As Object, e As PropertyChangedEventArgs)
        If Not TypeOf item Is T Then
            Throw New ApplicationError("Received an item property changed notification for an item of type """ & item.GetType().Name & """ in an observable dictionary list holding items of type """ & GetType(T).Name & """")
        End If
        Dim val = CType(item, T)
        ' Only property names that match a descriptor of T (case-insensitive, since ignoreCase is
        ' True) produce a DictionaryChanged notification. Any other name is ignored.
        If T_PROPS.Find(e.PropertyName, True) IsNot Nothing Then
            ' The key of the item is not known here, so the key passed on is Nothing (the default
            ' of KeyT). Listeners cannot find the entry from this notification's key.
            OnDictionaryChanged(DictionaryChangedType.ChangedItem, Nothing, val)
        End If
    End Sub

    Protected Sub OnDictionaryChanged(dcType As DictionaryChangedType, key As KeyT, val As T)
        OnDictionaryChanged(dcType, Nothing, key, val)
    End Sub

    ''' <summary>
    ''' okey is the first key and nkey the second. The three-argument overload passes Nothing as
    ''' okey and its key as nkey.
    ''' </summary>
    Protected Sub OnDictionaryChanged(dcType As DictionaryChangedType, okey As KeyT, nkey As KeyT, val As T)
        '' If the list doesn't support change notification, or we're suspended, we just have to eat it
        If Not SupportsChangeNotification OrElse EventsSuspended Then Return
        RaiseEvent DictionaryChanged(Me, New DictionaryChangedEventArgs(Of KeyT)(dcType, okey, nkey))
    End Sub

    ''' <summary>
    ''' Warning! Do not try to query type information from an empty dictionary by querying guts.Keys/Values.first
    ''' as they will throw, if called, when their respective collections are empty. Instead, use
    ''' GetType(KeyT) or GetType(Dictionary(Of KeyT, T)).GetGenericArguments()(...) to access the type object,
    ''' or create and then dispose of an empty Dictionary(Of KeyT, T) and query its type arguments that way.
    ''' This will be kind of more efficient (unless you know an easier way), as Dictionaries are implemented as
    ''' hash sets. So, it is preferred but NOT NECESSARY, to do so.
    ''' </summary>
    Private ReadOnly _guts As Common.Collections.Dictionary(Of KeyT, T)

    ''' <summary>
    ''' We keep our dictionary options (and states) in these flags, mainly to conserve space. A new
    ''' dictionary has SUPPORTS_KEY_CHANGES set and EVENTS_SUSPENDED clear, so it raises its events.
    ''' </summary>
    Private _bools As Byte = 6

    ''' <summary>
    ''' These allow us to use _bools to store all the necessary flags
    ''' </summary>
    Private Enum Bools As Byte
        ''' <summary>
        ''' Events not raised if this flag is set
        ''' </summary>
        EVENTS_SUSPENDED = 1 << 0

        ''' <summary>
        ''' This flag is set by default, indicating that this dictionary type, by default, supports key changes
        ''' </summary>
        SUPPORTS_KEY_CHANGES = 1 << 2
    End Enum

    ''' <summary>
    ''' A property that gets or sets a single flag stored in _bools
    ''' </summary>
    ''' <param name="flag">The flag to get or set</param>
    Private Property BoolValue(ByVal flag As Bools) As Boolean
        Get
            Return (_bools And flag) <> 0
        End Get
        Set(value As Boolean)
            ' Setting ORs the flag in and clearing ANDs with its complement. For example, 7 And
            ' Not 1 = 6 clears EVENTS_SUSPENDED and leaves the other bits alone.
            _bools = If(value, _bools Or flag, _bools And Not flag)
        End Set
    End Property

    Private Sub IDictionaryAdd(item As KeyValuePair(Of KeyT, T)) Implements IDictionary(Of KeyT, T).Add
        Add(item.Key, item.Value)
    End Sub

    Private Function IDictionaryRemove(item As KeyValuePair(Of KeyT, T)) As Boolean Implements IDictionary(Of KeyT, T).Remove
        ' Removes by key alone. The value in the pair is not compared, so a pair whose value
        ' differs from the stored one still removes the entry.
        Return Remove(item.Key)
    End Function

    Private Function GetEnumeratorEX() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _guts.GetEnumerator()
    End Function

    Private ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As T Implements IReadOnlyDictionary(Of KeyT, T).Item
        Get
            Return _guts(key)
        End Get
    End Property

    Private Function Contains(item As KeyValuePair(Of KeyT, T)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T)).Contains, IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
        ' Unlike IDictionaryRemove, this compares the whole pair, key and value.
        Return _guts.Contains(item)
    End Function

    Private Function Contains(item As KeyValuePair(Of KeyT, T), comparer As IEqualityComparer(Of KeyValuePair(Of KeyT, T))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
        Return _guts.Contains(item, comparer)
    End Function

    Public Sub New()
        _guts = New Collections.Dictionary(Of KeyT, T)
    End Sub

    Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T))
        ' Constructors fill _guts directly. No events are raised and copied items are not hooked
        ' for property changes; only items added or set afterwards are.
        _guts = New Collections.Dictionary(Of KeyT, T)(copy)
    End Sub

    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T))
        ' Delegates with a Nothing comparer, leaving the choice of comparer to the underlying
        ' dictionary.
        Me.New(copy, Nothing)
    End Sub

    Public Sub New(copy As Collections.Dictionary(Of KeyT, T))
        ' The source's comparer is kept so key equality matches the dictionary being copied.
        _guts = New Collections.Dictionary(Of KeyT, T)(CType(copy, System.Collections.Generic.IDictionary(Of KeyT, T)), copy.Comparer)
    End Sub

    Public Sub New(comparer As IEqualityComparer(Of KeyT))
        _guts = New Collections.Dictionary(Of KeyT, T)(comparer)
    End Sub

    Public Sub New(initCap As Integer)
        _guts = New Collections.Dictionary(Of KeyT, T)(initCap)
    End Sub

    Public Sub New(copy As System.Collections.Generic.IDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
        _guts = New Collections.Dictionary(Of KeyT, T)(copy, comparer)
    End Sub

    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
        ' Presized to copy.Count, then filled entry by entry, because the read-only source is
        ' copied through enumeration.
        _guts = New Collections.Dictionary(Of KeyT, T)(copy.Count, comparer)
        For Each kvp In copy
            _guts.Add(kvp.Key, kvp.Value)
        Next
    End Sub

    Public Sub New(initCap As Integer, comparer As IEqualityComparer(Of KeyT))
        _guts = New Collections.Dictionary(Of KeyT, T)(initCap, comparer)
    End Sub
End Class
