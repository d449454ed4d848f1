' Exposes a generic dictionary through the generic, read-only and non-generic dictionary
' interfaces by forwarding each call to the dictionary held in _guts. The main constructor gives
' the same dictionary to the CollectionWrapper base, which serves the key/value-pair collection
' side, and stores it in _guts. It then has AssignWrappers cache the key and value collections
' returned for IReadOnlyDictionary. The non-generic IDictionary members check the runtime type of
' every key and value, throw ArgumentException on a mismatch, and otherwise cast and call the
' generic members. Where the wrapped dictionary also implements the non-generic interfaces, its
' own collections and enumerator are handed out; otherwise they are adapted.
Imports System.Runtime.Serialization

'''<summary>Wraps an IDictionary(Of KeyT, T), filtering out objects
'''of the wrong type, performing type conversion, and stuff like that.</summary>
<Serializable()>
Public Class DictionaryWrapper(Of KeyT, T)
  Inherits CollectionWrapper(Of KeyValuePair(Of KeyT, T))
  Implements IDictionary(Of KeyT, T), _
             System.Collections.IDictionary

#Region " WriteableDict Facade "

  ''' <summary>
  ''' Goes straight to the wrapped dictionary, so a duplicate or Nothing key is accepted or rejected
  ''' as that dictionary decides.
  ''' </summary>
  Public Sub Add(ByVal key As KeyT, ByVal value As T) _
    Implements IDictionary(Of KeyT, T).Add
    _guts.Add(key, value)
  End Sub

  ''' <summary>
  ''' Clears through the base CollectionWrapper, which the main constructor built over the same
  ''' dictionary object. Shadows hides the base member on this type, and the Implements clause ties
  ''' it to IDictionary(Of KeyT, T).Clear.
  ''' </summary>
  Shadows Sub Clear() _
    Implements IDictionary(Of KeyT, T).Clear
    MyBase.Clear()
  End Sub

  ''' <summary>
  ''' Returns False when the wrapped dictionary reports the key absent.
  ''' </summary>
  Public Function Remove(ByVal key As KeyT) As Boolean _
    Implements IDictionary(Of KeyT, T).Remove
    Return _guts.Remove(key)
  End Function

  ''' <summary>
  ''' One method serves both the read-only and the writable interface.
  ''' </summary>
  Public Function ContainsKey(ByVal key As KeyT) As Boolean _
    Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey, IDictionary(Of KeyT, T).ContainsKey
    Return _guts.ContainsKey(key)
  End Function

  ''' <summary>
  ''' Taken from the base wrapper over the same dictionary. Shadows lets it be bound to
  ''' IReadOnlyDictionary.Count.
  ''' </summary>
  Public Shadows ReadOnly Property Count As Integer _
    Implements IReadOnlyDictionary(Of KeyT, T).Count
    Get
      Return MyBase.Count
    End Get
  End Property

  ''' <summary>
  ''' value is ByRef and is filled in by the wrapped dictionary on both a hit and a miss.
  ''' </summary>
  Public Function TryGetValue(ByVal key As KeyT, ByRef value As T) As Boolean _
    Implements IReadOnlyDictionary(Of KeyT, T).TryGetValue, IDictionary(Of KeyT, T).TryGetValue
    Return _guts.TryGetValue(key, value)
  End Function

  ''' <summary>
  ''' The getter fails however the wrapped dictionary fails for a missing key. The setter follows
  ''' IDictionary semantics: it adds a new key or replaces the value of an existing one.
  ''' </summary>
  Public Property Item(ByVal key As KeyT) As T _
    Implements IDictionary(Of KeyT, T).Item
    Get
      Return _guts.Item(key)
    End Get
    Set(ByVal value As T)
      _guts.Item(key) = value
    End Set
  End Property

  ''' <summary>
  ''' Private, so this indexer is reachable only through IReadOnlyDictionary. It reads the same data
  ''' as Item.
  ''' </summary>
  Private ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As T _
    Implements IReadOnlyDictionary(Of KeyT, T).Item
    Get
      Return _guts.Item(key)
    End Get
  End Property

  ''' <summary>
  ''' Returns the collection cached by AssignWrappers rather than building one per call.
  ''' </summary>
  Public ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) _
  Implements IReadOnlyDictionary(Of KeyT, T).Keys
    Get
      Return _keyWrap
    End Get
  End Property

  Public ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of T) _
  Implements IReadOnlyDictionary(Of KeyT, T).Values
    Get
      Return _valWrap
    End Get
  End Property

  ''' <summary>
  ''' Only a wrapped dictionary that also implements the non-generic IDictionary can report a fixed
  ''' size. Any other yields False.
  ''' </summary>
  Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IDictionary.IsFixedSize
    Get
      Dim idict = TryCast(_guts, System.Collections.IDictionary)
      Return idict IsNot Nothing AndAlso idict.IsFixedSize
    End Get
  End Property

  ''' <summary>
  ''' The writable interface gets the wrapped dictionary's own Keys and Values collections, not the
  ''' cached read-only ones.
  ''' </summary>
  Private ReadOnly Property WriteableValues As System.Collections.Generic.ICollection(Of T) Implements IDictionary(Of KeyT, T).Values
    Get
      Return _guts.Values
    End Get
  End Property

  Private ReadOnly Property WriteableKeys As System.Collections.Generic.ICollection(Of KeyT) Implements IDictionary(Of KeyT, T).Keys
    Get
      Return _guts.Keys
    End Get
  End Property

#Region " IDictionary Facade "

  Private Sub Remove(ByVal key As Object) Implements System.Collections.IDictionary.Remove
    ' Checking the runtime type before DirectCast turns a wrong key type into an ArgumentException
    ' naming both types, instead of an InvalidCastException.
    If Not TypeOf key Is KeyT Then _
      Throw New System.ArgumentException("Attempt to remove item from, " & _
                                         "dictionary using invalid key " & _
                                         "type. """ & key.GetType.Name & _
                                         """ received, """ & _
                                         GetType(KeyT).Name & _
                                         """ expected.")
    ' The generic Remove's Boolean is dropped because the non-generic Remove returns nothing.
    Me.Remove(DirectCast(key, KeyT))
  End Sub

  ''' <summary>
  ''' Non-generic indexer: both accessors check the key's type first, and the setter also checks the
  ''' value's type before forwarding to Item.
  ''' </summary>
  Private Property ObjectItem(ByVal key As Object) As Object Implements System.Collections.IDictionary.Item
    Get
      If Not TypeOf key Is KeyT Then _
        Throw New System.ArgumentException("Attempt to get item from " & _
                                           "dictionary using invalid key " & _
                                           "type. """ & key.GetType.Name & _
                                           """ received, """ & _
                                           GetType(KeyT).Name & _
                                           """ expected.")
      Return Me.Item(DirectCast(key, KeyT))
    End Get
    Set(ByVal value As Object)
      If Not TypeOf key Is KeyT Then _
        Throw New System.ArgumentException("Attempt to set item in " & _
                                           "dictionary using invalid key " & _
                                           "type. """ & key.GetType.Name & _
                                           """ received, """ & _
                                           GetType(KeyT).Name & _
                                           """ expected.")
      ' TypeOf Nothing Is T is False, so a Nothing value is rejected here. The message prints
      ' "Nothing" instead of calling GetType on it.
      If Not TypeOf value Is T Then _
        Throw New System.ArgumentException("Attempt to set item to " & _
                                           "invalid value type in " & _
                                           "dictionary. """ & _
                                           If(value Is Nothing, "Nothing", value.GetType.Name) & _
                                           """ received, """ & _
                                           GetType(T).Name & _
                                           """ expected.")
      Me.Item(DirectCast(key, KeyT)) = DirectCast(value, T)
    End Set
  End Property

  Private ReadOnly Property System_Collections_IDictionary_IsReadOnly() _
  As Boolean Implements System.Collections.IDictionary.IsReadOnly
    Get
      ' Reports the generic dictionary's read-only flag.
      Return _guts.IsReadOnly
    End Get
  End Property

  ' We cannot give the low-level reference to the user, because we
  ' might need to wrap it in a CollectionWrapper
  Private ReadOnly Property Values() As System.Collections.ICollection Implements System.Collections.IDictionary.Values
    Get
      ' The order of preference is: the wrapped dictionary's own non-generic Values, then its
      ' generic Values if that object is also an ICollection, and otherwise a new
      ' CollectionWrapper around it.
      If TypeOf _guts Is System.Collections.IDictionary Then
        Return DirectCast(_guts, System.Collections.IDictionary).Values
      End If
      If TypeOf _guts.Values Is System.Collections.ICollection Then
        Return DirectCast(_guts.Values, System.Collections.ICollection)
      End If
      ' Built afresh on each call, so two reads give two distinct wrapper objects.
      Return New CollectionWrapper(Of T)(_guts.Values)
    End Get
  End Property

  ' We cannot give the low-level reference to the user, because we
  ' might need to wrap it in a CollectionWrapper
  Private ReadOnly Property Keys() As System.Collections.ICollection Implements System.Collections.IDictionary.Keys
    Get
      ' Same three-step order as Values, applied to keys.
      If TypeOf _guts Is System.Collections.IDictionary Then
        Return DirectCast(_guts, System.Collections.IDictionary).Keys
      End If
      If TypeOf _guts.Keys Is System.Collections.ICollection Then
        Return DirectCast(_guts.Keys, System.Collections.ICollection)
      End If
      Return New CollectionWrapper(Of KeyT)(_guts.Keys)
    End Get
  End Property

  Private Sub Add(ByVal key As Object, _
                  ByVal val As Object) _
  Implements System.Collections.IDictionary.Add
    ' The key is checked before the value, so when both have the wrong type only the key is
    ' reported.
    If Not TypeOf key Is KeyT Then _
      Throw New System.ArgumentException("Attempt to add item to " & _
                                         "dictionary using invalid key " & _
                                         "type. """ & key.GetType.Name & _
                                         """ received, """ & _
                                         GetType(KeyT).Name & _
                                         """ expected.")
    ' As in the indexer setter, a Nothing value fails this check.
    If Not TypeOf val Is T Then _
      Throw New ArgumentException("Attempt to add item of invalid " & _
                                  "type to dictionary. """ & _
                                  If(val Is Nothing, "Nothing", val.GetType.Name) & """ received, """ & _
                                  GetType(T).Name & """ expected.")
    Me.Add(DirectCast(key, KeyT), DirectCast(val, T))
  End Sub

  ''' <summary>
  ''' Non-generic Contains tests keys, not pairs, as IDictionary defines it.
  ''' </summary>
  Private Function Contains(ByVal key As Object) As Boolean Implements System.Collections.IDictionary.Contains
    If Not TypeOf key Is KeyT Then _
      Throw New System.ArgumentException("Attempt to find item in " & _
                                         "dictionary using invalid key " & _
                                         "type. """ & key.GetType.Name & _
                                         """ received, """ & _
                                         GetType(KeyT).Name & _
                                         """ expected.")
    Return Me.ContainsKey(DirectCast(key, KeyT))
  End Function

  ''' <summary>
  ''' Adapts the wrapped dictionary's generic enumerator when it does not implement the non-generic IDictionary.
  ''' </summary>
  Private Function GetEnumerator() As System.Collections.IDictionaryEnumerator Implements System.Collections.IDictionary.GetEnumerator
    Dim idict = TryCast(_guts, System.Collections.IDictionary)
    If idict IsNot Nothing Then Return idict.GetEnumerator()
    ' The cast holds for any IDictionary(Of KeyT, T), since that interface enumerates key/value
    ' pairs. PairEnumerator then adapts that generic enumerator.
    Return New PairEnumerator(DirectCast(_guts, IEnumerable(Of KeyValuePair(Of KeyT, T))).GetEnumerator())
  End Function

  ''' <summary>
  ''' Every member reads _pairs.Current, so they follow the wrapped enumerator's rules: read them
  ''' only after MoveNext has returned True.
  ''' </summary>
  Private Class PairEnumerator
    Implements System.Collections.IDictionaryEnumerator

    Private ReadOnly _pairs As IEnumerator(Of KeyValuePair(Of KeyT, T))

    Public Sub New(ByVal pairs As IEnumerator(Of KeyValuePair(Of KeyT, T)))
      _pairs = pairs
    End Sub

    Public ReadOnly Property Entry As System.Collections.DictionaryEntry _
      Implements System.Collections.IDictionaryEnumerator.Entry
      Get
        ' Builds a new DictionaryEntry on every read, boxing the key and value.
        Return New System.Collections.DictionaryEntry(_pairs.Current.Key, _pairs.Current.Value)
      End Get
    End Property

    Public ReadOnly Property Key As Object Implements System.Collections.IDictionaryEnumerator.Key
      Get
        Return _pairs.Current.Key
      End Get
    End Property

    Public ReadOnly Property Value As Object Implements System.Collections.IDictionaryEnumerator.Value
      Get
        Return _pairs.Current.Value
      End Get
    End Property

    Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
      Get
        ' Non-generic dictionary enumeration expects each element to be a DictionaryEntry, not a
        ' KeyValuePair.
        Return Entry
      End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
      Return _pairs.MoveNext()
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
      ' Whether Reset succeeds depends on the wrapped enumerator.
      _pairs.Reset()
    End Sub
  End Class

#End Region

  ''' <summary>
  ''' Shadows any base field of the same name. It keeps the dictionary typed as IDictionary(Of KeyT,
  ''' T) for the dictionary members.
  ''' </summary>
  Private Shadows _guts As System.Collections.Generic.IDictionary(Of KeyT, T)
  ''' <summary>
  ''' Set only by AssignWrappers and returned by ReadOnlyKeys and ReadOnlyValues.
  ''' </summary>
  Private _keyWrap As IReadOnlyCollection(Of KeyT)
  Private _valWrap As IReadOnlyCollection(Of T)

  Private Sub AssignWrappers()
    ' A dictionary that already implements IReadOnlyDictionary supplies its own Keys and Values.
    ' Otherwise its writable collections are wrapped in CollectionWrapper to obtain
    ' IReadOnlyCollection.
    Dim idict = TryCast(_guts, IReadOnlyDictionary(Of KeyT, T))
    If idict IsNot Nothing Then
      _valWrap = idict.Values
      _keyWrap = idict.Keys
    Else
      _valWrap = New CollectionWrapper(Of T)(_guts.Values)
      _keyWrap = New CollectionWrapper(Of KeyT)(_guts.Keys)
    End If
  End Sub


#End Region

  Public Sub New(ByVal guts As System.Collections.Generic.IDictionary(Of KeyT, T))
    MyBase.New(guts)
    ' Must be assigned before AssignWrappers, which reads _guts.
    _guts = guts
    AssignWrappers()
  End Sub

  Public Sub New(ByVal info As SerializationInfo, _
                 ByVal context As StreamingContext)
    MyBase.New(info, context)
    AssignWrappers()
  End Sub

End Class
