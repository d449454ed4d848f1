' Adds write access to a read-only view that presents a dictionary of BaseT values as holding
' DerivedT values. Reads such as Item, TryGetValue, Contains and CopyTo go to the base view, while
' writes, key checks, counts and Keys go straight to the wrapped dictionary in _guts. DerivedT
' widens to BaseT, so values passed in need no conversion, but pairs must be rebuilt as
' KeyValuePair(Of KeyT, BaseT), since that structure does not convert between type arguments.
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' A DictionaryDerivedView allows you to view a IDictionary containing values of baseT as if the IDictionary *only* contained values of DerivedT.
''' This class wraps another IDictionary class, allowing you to store multiple levels of inheritence in a dictionary.
''' </summary>
<Serializable>
Public Class DictionaryDerivedView(Of KeyT, BaseT, DerivedT As BaseT)
  Inherits ReadOnlyDictionaryDerivedView(Of KeyT, BaseT, DerivedT)
  Implements IDictionary(Of KeyT, DerivedT)

  Public Sub New(toWrap As IDictionary(Of KeyT, BaseT))
    MyBase.New(toWrap)
    ' The same dictionary is passed to the base view and kept here for writing, so reads and
    ' writes act on one shared object, with no copy made.
    _guts = toWrap
  End Sub

  Public Shadows Function ContainsKey(key As KeyT) As Boolean Implements IDictionary(Of KeyT, DerivedT).ContainsKey, System.Collections.Generic.IDictionary(Of KeyT, DerivedT).ContainsKey
    Return _guts.ContainsKey(key)
  End Function

  '//properties
  Public Shadows ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Count
    Get
      Return _guts.Count
    End Get
  End Property

  '//index access
  Public Shadows Property Item(key As KeyT) As DerivedT Implements IDictionary(Of KeyT, DerivedT).Item
    Get
      Return MyBase.Item(key)
    End Get
    Set(ByVal value As DerivedT)
      _guts.Item(key) = value
    End Set
  End Property

  '//trygetvalue
  Public Shadows Function TryGetValue(key As KeyT, ByRef value As DerivedT) As Boolean Implements IDictionary(Of KeyT, DerivedT).TryGetValue
    Return MyBase.TryGetValue(key, value)
  End Function

  '//contains
  Public Shadows Function Contains(item As KeyValuePair(Of KeyT, DerivedT)) As Boolean Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Contains
    Return MyBase.Contains(item)
  End Function

  '//copy to
  Public Shadows Sub CopyTo(array() As KeyValuePair(Of KeyT, DerivedT), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).CopyTo
    MyBase.CopyTo(array, arrayIndex)
  End Sub

  '//public add
  Public Shadows Sub Add(item As KeyValuePair(Of KeyT, DerivedT)) Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Add
    _guts.Add(New KeyValuePair(Of KeyT, BaseT)(item.Key, item.Value))
  End Sub
  Public Shadows Sub Add(key As KeyT, value As DerivedT) Implements IDictionary(Of KeyT, DerivedT).Add
    _guts.Add(key, value)
  End Sub

  '//clear
  Public Shadows Sub Clear() Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Clear
    _guts.Clear()
  End Sub

  '//public remove
  Public Shadows Function Remove(key As KeyT) As Boolean Implements IDictionary(Of KeyT, DerivedT).Remove
    Return _guts.Remove(key)
  End Function
  Public Shadows Function Remove(item As KeyValuePair(Of KeyT, DerivedT)) As Boolean Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Remove
    ' Removal by pair goes through the wrapped dictionary's ICollection Remove, which for the
    ' framework Dictionary removes an entry only when both its key and its value match.
    Return _guts.Remove(New KeyValuePair(Of KeyT, BaseT)(item.Key, item.Value))
  End Function

  '//properties
  Public Shadows ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of KeyT, DerivedT)).IsReadOnly
    Get
      Return _guts.IsReadOnly
    End Get
  End Property

  '//keys
  Public Shadows ReadOnly Property Keys As System.Collections.Generic.ICollection(Of KeyT) Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Keys
    Get
      ' Keys come straight from the wrapped dictionary, so the returned collection is that
      ' dictionary's own key collection and follows its changes.
      Return DirectCast(_guts, System.Collections.Generic.IDictionary(Of KeyT, BaseT)).Keys
    End Get
  End Property

  ''' <summary>
  ''' The project's IDictionary asks for a read-only key collection, which is taken from the base
  ''' view instead of from the wrapped dictionary.
  ''' </summary>
  Private ReadOnly Property IDictionary_Keys As IReadOnlyCollection(Of KeyT) Implements IDictionary(Of KeyT, DerivedT).Keys
    Get
      Return MyBase.Keys
    End Get
  End Property

  '//values
  Public Shadows ReadOnly Property Values As System.Collections.Generic.ICollection(Of DerivedT) Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Values
    Get
      ' The base view's Values object is cast to ICollection(Of DerivedT); DirectCast throws
      ' InvalidCastException here if that object does not implement it.
      Return DirectCast(MyBase.Values, System.Collections.Generic.ICollection(Of DerivedT))
    End Get
  End Property

  Private ReadOnly Property IDictionary_Values As IReadOnlyCollection(Of DerivedT) Implements IDictionary(Of KeyT, DerivedT).Values
    Get
      Return MyBase.Values
    End Get
  End Property

End Class
