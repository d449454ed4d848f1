Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

''' <summary>
''' Specialized read only collections that can wrap versions
''' of our other collection objects for exposure of collection
''' members as needed to consumers/
'''
''' During add/remove server side operations, we need the extended
''' collection from which these collections are derived and should
''' NOT expose the type outside of our class library
''' </summary>
<Serializable()> _
Public Class ReadOnlyDictionary(Of KeyT, T)
  Implements IDictionary(Of KeyT, T), IDictionary

  ''' <summary>
  ''' The wrapper holds the caller's dictionary itself, not a copy, so changes made through the
  ''' original reference show here at once. With the Serializable attribute, serializing the wrapper
  ''' also serializes this dictionary, so its type must be serializable too.
  ''' </summary>
  Private _guts As IDictionary(Of KeyT, T)

#Region " Constructor "

  ''' <summary>
  ''' Nothing is not rejected here. A null dictionary makes every member throw
  ''' NullReferenceException on first use instead.
  ''' </summary>
  Public Sub New(ByVal dict As IDictionary(Of KeyT, T))
    _guts = dict
  End Sub

#End Region

#Region " IDictionary(KeyT, T) "

  ''' <summary>
  ''' Returns number of pairs in the dictionary
  ''' </summary>
  Public ReadOnly Property Count() As Integer _
                          Implements IDictionary(Of KeyT, T).Count, ICollection.Count
    Get
      Return _guts.Count
    End Get
  End Property

  ''' <summary>
  ''' Returns if our map contains the passed key
  ''' </summary>
  Public Function ContainsKey(ByVal key As KeyT) As Boolean _
                      Implements IDictionary(Of KeyT, T).ContainsKey
    Return _guts.ContainsKey(key)
  End Function

  ''' <summary>
  ''' Returns collection of keys
  ''' </summary>
  Public ReadOnly Property Keys() As ICollection(Of KeyT) _
                                  Implements IDictionary(Of KeyT, T).Keys
    Get
      Return _guts.Keys
    End Get
  End Property

  ''' <summary>
  ''' Returns collection of values
  ''' </summary>
  Public ReadOnly Property Values() As ICollection(Of T) _
                                  Implements IDictionary(Of KeyT, T).Values
    Get
      Return _guts.Values
    End Get
  End Property

  ''' <summary>
  ''' Try get value
  ''' </summary>
  Public Function TryGetValue(ByVal key As KeyT, ByRef value As T) As Boolean _
                                  Implements IDictionary(Of KeyT, T).TryGetValue
    Return _guts.TryGetValue(key, value)
  End Function

  ''' <summary>
  ''' Get enumerator
  ''' </summary>
  Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of KeyT, T)) _
                                  Implements IDictionary(Of KeyT, T).GetEnumerator
    Return _guts.GetEnumerator()
  End Function

  ''' <summary>
  ''' Indexer property
  ''' </summary>
  Default ReadOnly Public Property Item(ByVal key As KeyT) As T
    Get
      ' A missing key fails the way the wrapped dictionary's indexer does. Use TryGetValue or
      ' ContainsKey to probe without an exception.
      Return _guts(key)
    End Get
  End Property

  ''' <summary>
  ''' Addition is not supported
  ''' </summary>
  Private Sub Add(ByVal item As System.Collections.Generic.KeyValuePair(Of KeyT, T)) _
                                Implements ICollection(Of KeyValuePair(Of KeyT, T)).Add
    ' The mutators are Private and reachable only through the interfaces, so the class exposes no
    ' public Add, Remove or Clear. A caller holding the interface gets NotSupportedException.
    Throw New NotSupportedException("Read only collections cannot support the Add method.")
  End Sub

  ''' <summary>
  ''' Addition is not supported
  ''' </summary>
  Private Sub Add(ByVal key As KeyT, ByVal value As T) _
                            Implements IDictionary(Of KeyT, T).Add
    Throw New NotSupportedException("Read only dictionaries cannot support the Add method.")
  End Sub

  ''' <summary>
  ''' Addition is not supported
  ''' </summary>
  Private Sub AddNonGeneric(ByVal key As Object, ByVal value As Object) _
                       Implements IDictionary.Add
    Throw New NotSupportedException("Read only dictionaries cannot support the Add method.")
  End Sub

  ''' <summary>
  ''' Remove is not supported
  ''' </summary>
  Private Function Remove(ByVal item As System.Collections.Generic.KeyValuePair(Of KeyT, T)) As Boolean _
                                Implements ICollection(Of KeyValuePair(Of KeyT, T)).Remove
    Throw New NotSupportedException("Read only collections cannot support the Remove method.")
  End Function

  ''' <summary>
  ''' Remove is not supported
  ''' </summary>
  Private Function Remove(ByVal key As KeyT) As Boolean _
                            Implements IDictionary(Of KeyT, T).Remove
    Throw New NotSupportedException("Read only dictionaries cannot support the Remove method.")
  End Function

  ''' <summary>
  ''' Removal is not supported
  ''' </summary>
  Private Sub RemoveNonGeneric(ByVal key As System.Object) _
                                Implements IDictionary.Remove
    Throw New NotSupportedException("Read only dictionaries cannot support the Remove method.")
  End Sub

  ''' <summary>
  ''' Returns if collection contains
  ''' </summary>
  Private Overloads Function Contains(ByVal item As System.Collections.Generic.KeyValuePair(Of KeyT, T)) As Boolean _
                  Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of KeyT, T)).Contains
    ' The cast always succeeds because IDictionary(Of KeyT, T) derives from ICollection(Of
    ' KeyValuePair(Of KeyT, T)).
    Return CType(_guts, ICollection(Of KeyValuePair(Of KeyT, T))).Contains(item)
  End Function

  ''' <summary>
  ''' Cant clear the collection
  ''' </summary>
  Private Sub Clear() _
                  Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of KeyT, T)).Clear, IDictionary.Clear
    Throw New NotSupportedException("Read only collections cannot support the Clear method.")
  End Sub

  ''' <summary>
  ''' Copy to array
  ''' </summary>
  Private Sub CopyTo(ByVal array() As KeyValuePair(Of KeyT, T), ByVal arrayIndex As Integer) _
                            Implements ICollection(Of KeyValuePair(Of KeyT, T)).CopyTo
    CType(_guts, ICollection(Of KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
  End Sub

  ''' <summary>
  ''' Copy to array
  ''' </summary>
  Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) _
                            Implements ICollection.CopyTo
    ' This depends on the non-generic interface even though it is called as ICollection. Wrapping
    ' a dictionary without IDictionary makes this overload throw InvalidOperationException, while
    ' the generic CopyTo still works.
    DirectCast(AsNonGeneric(), IDictionary).CopyTo(array, index)
  End Sub

  ''' <summary>
  ''' Gets whether collection is read only
  ''' </summary>
  Private ReadOnly Property IsReadOnly() As Boolean _
                  Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of KeyT, T)).IsReadOnly, IDictionary.IsReadOnly
    Get
      ' This is True regardless of the wrapped dictionary, so consumers that check IsReadOnly
      ' before writing will not try to write.
      Return True
    End Get
  End Property

#End Region

#Region " IDictionary "

  ''' <summary>
  '''  Gets a ReadOnly ICollection object out of our dictionary
  ''' </summary>
  Private ReadOnly Property KeysNonGeneric() As System.Collections.ICollection _
                                                Implements IDictionary.Keys
    Get
      Return AsNonGeneric().Keys
    End Get
  End Property

  ''' <summary>
  ''' Tries to break our dictionary into a non generic IDictionary
  ''' </summary>
  Private Function AsNonGeneric() As IDictionary
    ' All non-generic members go through this method. The class implements IDictionary whatever it
    ' wraps, so a dictionary without the non-generic interface only fails when one of those
    ' members is first used.
    Dim oRet As IDictionary
    oRet = TryCast(_guts, IDictionary)

    If oRet Is Nothing Then
      Throw New InvalidOperationException("The stored dictionary " _
        & "represented by a ReadOnlyDictionary does not implement " _
        & "the non-generic IDictionary interface.  All attempts to use " _
        & "the non-generic interface methods will result in this exception.")
    End If

    Return oRet
  End Function

  ''' <summary>
  ''' Wraps the synchronization state of the stored dictionary
  ''' </summary>
  Private ReadOnly Property IsSynchronized As Boolean _
                    Implements System.Collections.ICollection.IsSynchronized
    Get
      Return AsNonGeneric.IsSynchronized
    End Get
  End Property

  ''' <summary>
  ''' Wraps our contains
  ''' </summary>
  Private Function ContainsNonGeneric(ByVal key As Object) As Boolean _
                                      Implements System.Collections.IDictionary.Contains
    Return AsNonGeneric().Contains(key)
  End Function

  ''' <summary>
  ''' Gets an enumerator
  ''' </summary>
  Private Function GetEnumerator1() As System.Collections.IDictionaryEnumerator _
                               Implements System.Collections.IDictionary.GetEnumerator
    Return AsNonGeneric().GetEnumerator()
  End Function

  ''' <summary>
  '''  Gets the sync root of the stored dictionary
  ''' </summary>
  Private ReadOnly Property SyncRoot As Object _
                    Implements System.Collections.ICollection.SyncRoot
    Get
      ' This is the wrapped dictionary's root, so locking it coordinates with code that locks the
      ' same root on the editable side.
      Return AsNonGeneric().SyncRoot()
    End Get
  End Property

  ''' <summary>
  '''  Gets whether this collection is fixed size
  ''' </summary>
  Private ReadOnly Property IsFixedSize As Boolean _
                               Implements System.Collections.IDictionary.IsFixedSize
    Get
      Return AsNonGeneric().IsFixedSize
    End Get
  End Property

  ''' <summary>
  '''  Gets a ReadOnly ICollection object out of our dictionary
  ''' </summary>
  Private ReadOnly Property ValuesNonGeneric() As System.Collections.ICollection _
                                              Implements System.Collections.IDictionary.Values
    Get
      Return AsNonGeneric().Values
    End Get
  End Property

  ''' <summary>
  '''  Returns a non generic enumerator
  ''' </summary>
  Private Function GetEnumerator2() As System.Collections.IEnumerator _
                                    Implements System.Collections.IEnumerable.GetEnumerator
    Return AsNonGeneric().GetEnumerator()
  End Function

#End Region

#Region " Explicit Implementations "

  ''' <summary>
  ''' Set is not supported
  ''' </summary>
  Private Property ItemGeneric(ByVal key As KeyT) As T Implements IDictionary(Of KeyT, T).Item
    Get
      ' The getter reuses the public indexer so both generic lookups share one path.
      Return Item(key)
    End Get

    Set(ByVal value As T)
      Throw New NotSupportedException("Read only dictionaries cannot support the Item.set method.")
    End Set
  End Property

  ''' <summary>
  ''' Gets value from key
  ''' </summary>
  Private Property ItemNonGeneric(ByVal key As Object) As Object Implements System.Collections.IDictionary.Item
    Get
      ' Lookups through the non-generic indexer, including keys of the wrong type, behave as the
      ' wrapped dictionary's IDictionary indexer does.
      Return AsNonGeneric()(key)
    End Get

    Set(ByVal value As Object)
      Throw New NotSupportedException("Read only dictionaries cannot support the Item.set method.")
    End Set
  End Property

#End Region

End Class

''' <summary>
''' An extension barbie.  Provides readonly functionality
''' to our keyed collection type.
''' </summary>
<Serializable()> _
Public NotInheritable Class ReadOnlyKeyedCollection(Of KeyT, T)
  Implements IList(Of T), System.Collections.IList

  ''' <summary>
  ''' The wrapper keeps the caller's collection, not a copy, so later adds and removes on it show
  ''' through. It is serialized along with this wrapper.
  ''' </summary>
  Private _guts As KeyedCollection(Of KeyT, T)

#Region " Constructor "

  ''' <summary>
  ''' Nothing is not rejected here, so a null collection fails on first use.
  ''' </summary>
  Public Sub New(ByVal wrapped As KeyedCollection(Of KeyT, T))
    _guts = wrapped
  End Sub

#End Region

#Region " IKeyed Impls "

  ''' <summary>
  ''' Gets our collection comparer
  ''' </summary>
  Public ReadOnly Property Comparer As IEqualityComparer(Of KeyT)
    Get
      ' This is exposed so callers can tell how keys are matched, for example whether two
      ' differently cased strings count as one key.
      Return _guts.Comparer
    End Get
  End Property

  ''' <summary>
  ''' Returns number of items in the collection
  ''' </summary>
  Public ReadOnly Property Count() As Integer _
                    Implements ICollection(Of T).Count, ICollection.Count
    Get
      Return _guts.Count
    End Get
  End Property

  ''' <summary>
  ''' Gets the item by its key
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal key As KeyT) As T
    Get
      ' A key not in the collection throws KeyNotFoundException from KeyedCollection. TryGetItem
      ' and Contains(key) probe without throwing.
      Return _guts(key)
    End Get
  End Property

  ''' <summary>
  ''' Get the item by its index
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal index As Integer) As T
    Get
      ' This reads by position through the Collection(Of T) base. The cast always succeeds because
      ' KeyedCollection derives from it. An index outside 0 to Count - 1 throws
      ' ArgumentOutOfRangeException.
      Return CType(_guts, Collections.ObjectModel.Collection(Of T))(index)
    End Get
  End Property

  ''' <summary>
  ''' Gets the item by its key
  ''' </summary>
  Public ReadOnly Property ItemByKey(ByVal key As KeyT) As T
    Get
      ' When KeyT is Integer, a plain integer argument fits both default indexers. ItemByKey and
      ' ItemByIndex state which lookup is meant.
      Return _guts(key)
    End Get
  End Property

  ''' <summary>
  ''' Gets the item by its index
  ''' </summary>
  Public ReadOnly Property ItemByIndex(ByVal index As Integer) As T
    Get
      ' This goes through IList(Of T), so it shares the positional getter with interface callers.
      Return DirectCast(Me, IList(Of T))(index)
    End Get
  End Property

  ''' <summary>
  ''' No access
  ''' </summary>
  Private Sub Add(ByVal item As T) _
                    Implements ICollection(Of T).Add
    Throw New NotSupportedException("Read only collections cannot support the Add method.")
  End Sub

  ''' <summary>
  ''' Wraps our contains
  ''' </summary>
  Public Function Contains(ByVal key As KeyT) As Boolean
    ' This matches by key, while the private Contains below compares whole items.
    Return _guts.Contains(key)
  End Function

  ''' <summary>
  ''' Wraps contains
  ''' </summary>
  Private Function Contains(ByVal item As T) As Boolean _
                    Implements ICollection(Of T).Contains
    Return DirectCast(_guts, ICollection(Of T)).Contains(item)
  End Function

  ''' <summary>
  ''' Make no access
  ''' </summary>
  Private Sub Clear() _
                  Implements System.Collections.Generic.ICollection(Of T).Clear, IList.Clear
    Throw New NotSupportedException("Read only collections cannot support the Clear method.")
  End Sub

  ''' <summary>
  ''' Removal is not supported
  ''' </summary>
  Private Function Remove(ByVal item As T) As Boolean _
                    Implements ICollection(Of T).Remove
    Throw New NotSupportedException("Read only collections cannot support the Remove method.")
  End Function

  ''' <summary>
  ''' Promise no access
  ''' </summary>
  Private Sub Insert(ByVal index As Integer, ByVal item As T) _
                                          Implements IList(Of T).Insert
    Throw New NotSupportedException("Read only collections cannot support the Insert method.")
  End Sub

  ''' <summary>
  ''' Interal no access
  ''' </summary>
  Private Sub RemoveAt(ByVal index As Integer) _
                          Implements IList(Of T).RemoveAt, System.Collections.IList.RemoveAt
    Throw New NotSupportedException("Read only collections cannot support the RemoveAt method.")
  End Sub

  ''' <summary>
  ''' Wrap our index of
  ''' </summary>
  Public Function IndexOf(ByVal item As T) As Integer _
                        Implements IList(Of T).IndexOf
    ' This returns -1 when the item is absent, as Collection(Of T).IndexOf does.
    Return _guts.IndexOf(item)
  End Function

  ''' <summary>
  ''' Always read only
  ''' </summary>
  Private ReadOnly Property IsReadOnly As Boolean _
                    Implements System.Collections.Generic.ICollection(Of T).IsReadOnly, System.Collections.IList.IsReadOnly
    Get
      ' This is True regardless of the wrapped collection. Every mutator in this class throws
      ' NotSupportedException.
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Copy to...
  ''' </summary>
  Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) _
                    Implements System.Collections.Generic.ICollection(Of T).CopyTo
    _guts.CopyTo(array, arrayIndex)
  End Sub

  ''' <summary>
  ''' Copy to...
  ''' </summary>
  Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) _
                 Implements System.Collections.ICollection.CopyTo
    DirectCast(_guts, ICollection).CopyTo(array, index)
  End Sub

  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) _
    Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
    Return _guts.GetEnumerator()
  End Function

  ''' <summary>
  ''' Try and get the value
  ''' </summary>
  Public Function TryGetItem(ByVal key As KeyT, ByRef value As T) As Boolean
    Return _guts.TryGetItem(key, value)
  End Function

#End Region

#Region " IList "

  ''' <summary>
  '''  Set not allowed
  ''' </summary>
  Private Property ItemGeneric(ByVal index As Integer) As T Implements IList(Of T).Item
    Get
      Return _guts.Item(index)
    End Get
    Set(ByVal value As T)
      Throw New NotSupportedException("Read only collections cannot support the Item.Set method.")
    End Set
  End Property

#End Region

#Region " Explicit Impls "

  ''' <summary>
  ''' Gets whether the wrapped collection is synchronized
  ''' </summary>
  Private ReadOnly Property IsSynchronized() As Boolean _
                    Implements System.Collections.ICollection.IsSynchronized
    Get
      Return DirectCast(_guts, ICollection).IsSynchronized()
    End Get
  End Property

  ''' <summary>
  ''' Gets the writable root object
  ''' </summary>
  Private ReadOnly Property SyncRoot() As Object _
                    Implements System.Collections.ICollection.SyncRoot
    Get
      ' This is the wrapped collection's root, so locking it coordinates with writers on the
      ' editable side.
      Return DirectCast(_guts, ICollection).SyncRoot()
    End Get
  End Property

  Private Function GetEnumerator1() As System.Collections.IEnumerator _
                              Implements System.Collections.IEnumerable.GetEnumerator
    Return _guts.GetEnumerator()
  End Function

  Private Function Add1(ByVal value As Object) As Integer _
                          Implements System.Collections.IList.Add
    Throw New NotSupportedException("Read only collections cannot support the Add method.")
  End Function

  Private Function Contains1(ByVal value As Object) As Boolean _
                  Implements System.Collections.IList.Contains
    ' Non-generic lookups are left to the wrapped collection's IList, including values that are
    ' not of type T.
    Return DirectCast(_guts, IList).Contains(value)
  End Function

  Private Function IndexOf1(ByVal value As Object) As Integer _
                  Implements System.Collections.IList.IndexOf
    Return DirectCast(_guts, IList).IndexOf(value)
  End Function

  Private Sub Insert1(ByVal index As Integer, ByVal value As Object) _
                  Implements System.Collections.IList.Insert
    Throw New NotSupportedException("Read only collections cannot support the Insert method.")
  End Sub

  Private Property Item1(ByVal index As Integer) As Object Implements System.Collections.IList.Item
    Get
      Return CType(_guts, Collections.ObjectModel.Collection(Of T))(index)
    End Get
    Set(ByVal value As Object)
      Throw New NotSupportedException("Read only collections cannot support the Item.Set method.")
    End Set
  End Property

  Private Sub Remove(ByVal value As Object) _
                          Implements System.Collections.IList.Remove
    Throw New NotSupportedException("Read only collections cannot support the Remove method.")
  End Sub

  Private ReadOnly Property IsFixedSize() As Boolean _
                    Implements System.Collections.IList.IsFixedSize
    Get
      ' This is reported from the wrapped collection and is separate from IsReadOnly. A False here
      ' does not mean this wrapper accepts adds.
      Return DirectCast(_guts, IList).IsFixedSize
    End Get
  End Property

#End Region

End Class
