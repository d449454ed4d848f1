' Adapts any generic dictionary to the generic, read-only and non-generic dictionary interfaces.
' Pair-level work is inherited from CollectionWrapper over the same object: adding or removing
' KeyValuePair items, pair Contains, CopyTo, enumeration, Count and locking. Key-based members
' here forward to the same dictionary kept in _guts. AssignWrappers builds the read-only key and
' value collections once, at construction. The non-generic members check argument types before
' casting and calling the generic members.
#Region "Imports"

Imports System.Collections
Imports System.Runtime.Serialization
Imports System.Collections.Generic

#End Region 'Imports

<Serializable>
Public Class DictionaryWrapper(Of KeyT, T)
    Inherits CollectionWrapper(Of KeyValuePair(Of KeyT, T))
    Implements IDictionary(Of KeyT, T)
    Implements System.Collections.IDictionary

#Region "Fields"

    ''' <summary>
    ''' Same object the base class wraps, typed as a dictionary so key-based calls can reach it.
    ''' </summary>
    Private ReadOnly _guts As System.Collections.Generic.IDictionary(Of KeyT, T)

    ''' <summary>
    ''' Set once by AssignWrappers and handed out unchanged by ReadOnlyKeys and ReadOnlyValues.
    ''' </summary>
    Private _keyWrap As IReadOnlyCollection(Of KeyT)
    Private _valWrap As IReadOnlyCollection(Of T)

#End Region 'Fields

#Region "Methods"

    Public Sub Add(key As KeyT, value As T) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Add
        _guts.Add(key, value)
    End Sub 'Add

    ''' <summary>
    ''' Implements the non-generic Clear by reusing the base class Clear, which empties the wrapped
    ''' dictionary.
    ''' </summary>
    Public Overloads Sub Clear() Implements System.Collections.IDictionary.Clear
        MyBase.Clear()
    End Sub 'Clear

    Public Function Remove(key As KeyT) As Boolean Implements System.Collections.Generic.IDictionary(Of KeyT, T).Remove
        Return _guts.Remove(key)
    End Function 'Remove

    Public Shadows Function ContainsKey(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey, System.Collections.Generic.IDictionary(Of KeyT, T).ContainsKey, IDictionary(Of KeyT, T).ContainsKey
        Return _guts.ContainsKey(key)
    End Function 'ContainsKey

    ''' <summary>
    ''' Answers the IDictionary(Of KeyT, T) Count member with the base class count.
    ''' </summary>
    Public Shadows ReadOnly Property Count As Integer Implements IDictionary(Of KeyT, T).Count
        Get
            Return MyBase.Count
        End Get
    End Property 'Count

    Public Function TryGetValue(key As KeyT, ByRef value As T) As Boolean Implements IDictionary(Of KeyT, T).TryGetValue, System.Collections.Generic.IDictionary(Of KeyT, T).TryGetValue, IReadOnlyDictionary(Of KeyT, T).TryGetValue
        Return _guts.TryGetValue(key, value)
    End Function 'TryGetValue

#End Region 'Methods

#Region "Properties"

    Default Public Overloads Property Item(key As KeyT) As T Implements IDictionary(Of KeyT, T).Item, System.Collections.Generic.IDictionary(Of KeyT, T).Item
        Get
            Return _guts.Item(key)
        End Get
        Set(value As T)
            _guts.Item(key) = value
        End Set
    End Property 'Item

    ''' <summary>
    ''' Private read-only indexer. A missing key behaves exactly as the wrapped dictionary's indexer
    ''' does, for example KeyNotFoundException for a Dictionary(Of KeyT, T).
    ''' </summary>
    Private ReadOnly Property ReadOnlyItem(key As KeyT) As T Implements IReadOnlyDictionary(Of KeyT, T).Item
        Get
            Return _guts.Item(key)
        End Get
    End Property 'ReadOnlyItem

    Public ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, T).Keys, IDictionary(Of KeyT, T).Keys
        Get
            Return _keyWrap
        End Get
    End Property 'Keys

    Public ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of T) Implements IReadOnlyDictionary(Of KeyT, T).Values, IDictionary(Of KeyT, T).Values
        Get
            Return _valWrap
        End Get
    End Property 'Values

#Region "IDictionary"

    ''' <summary>
    ''' True only when the wrapped object also implements the non-generic IDictionary and reports a
    ''' fixed size; a generic-only dictionary is always reported as resizable.
    ''' </summary>
    Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IDictionary.IsFixedSize
        Get
            Return (TypeOf _guts Is System.Collections.IDictionary AndAlso CType(_guts, System.Collections.IDictionary).IsFixedSize)
        End Get
    End Property 'IsFixedSize

    ''' <summary>
    ''' The generic IDictionary Keys and Values return the wrapped dictionary's collections
    ''' directly, unlike the read-only versions above.
    ''' </summary>
    Private ReadOnly Property Values As System.Collections.Generic.ICollection(Of T) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Values
        Get
            Return _guts.Values
        End Get
    End Property 'Values

    Private ReadOnly Property Keys As System.Collections.Generic.ICollection(Of KeyT) Implements System.Collections.Generic.IDictionary(Of KeyT, T).Keys
        Get
            Return _guts.Keys
        End Get
    End Property 'Keys

    Private Sub NonGenericRemove(key As Object) Implements System.Collections.IDictionary.Remove
        ' The key type is checked before the cast, so a wrong key gives an ArgumentException
        ' naming both types rather than an InvalidCastException.
        If TypeOf key IsNot KeyT Then Throw New ArgumentException("Attempt to remove item from, dictionary using invalid key type. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
        Remove(CType(key, KeyT))
    End Sub 'Remove

    Private Property NonGenericItem(key As Object) As Object Implements System.Collections.IDictionary.Item
        Get
            If TypeOf key IsNot KeyT Then Throw New ArgumentException("Attempt to get item from dictionary using invalid key type. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
            Return Item(CType(key, KeyT))
        End Get
        Set(value As Object)
            ' Both key and value are checked before the write reaches the generic indexer.
            If TypeOf key IsNot KeyT Then Throw New ArgumentException("Attempt to set item in dictionary using invalid key type. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
            If TypeOf value IsNot T Then Throw New ArgumentException("Attempt to set item to invalid value type in dictionary. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
            Item(CType(key, KeyT)) = DirectCast(value, T)
        End Set
    End Property 'Item

    Private ReadOnly Property NonGenericIsReadOnly As Boolean Implements System.Collections.IDictionary.IsReadOnly
        Get
            Return _guts.IsReadOnly
        End Get
    End Property 'IsReadOnly

    Private ReadOnly Property NonGenericValues As System.Collections.ICollection Implements System.Collections.IDictionary.Values
        Get
            ' Three fallbacks, in order: the wrapped dictionary's own non-generic Values; then its
            ' generic Values, if that collection is also non-generic; otherwise a new
            ' CollectionWrapper around it. For example, a Dictionary(Of KeyT, T) takes the first
            ' branch.
            If TypeOf _guts Is System.Collections.IDictionary Then
                Return CType(_guts, System.Collections.IDictionary).Values
            ElseIf TypeOf _guts.Values Is System.Collections.ICollection Then
                Return CType(_guts.Values, System.Collections.ICollection)
            Else
                Return New CollectionWrapper(Of T)(_guts.Values)
            End If
        End Get
    End Property 'Values

    Private ReadOnly Property NonGenericKeys As System.Collections.ICollection Implements System.Collections.IDictionary.Keys
        Get
            ' Same three-step fallback as NonGenericValues, applied to the keys.
            If TypeOf _guts Is System.Collections.IDictionary Then
                Return CType(_guts, System.Collections.IDictionary).Keys
            ElseIf TypeOf _guts.Keys Is System.Collections.ICollection Then
                Return CType(_guts.Keys, System.Collections.ICollection)
            Else
                Return New CollectionWrapper(Of KeyT)(_guts.Keys)
            End If
        End Get
    End Property 'Keys

    Private Sub NonGenericAdd(key As Object, val As Object) Implements System.Collections.IDictionary.Add
        If TypeOf key IsNot KeyT Then Throw New ArgumentException("Attempt to add item to dictionary using invalid key type. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
        ' TypeOf is False for Nothing, so a Nothing value is rejected here; the message prints
        ' "Nothing" for it.
        If TypeOf val IsNot T Then Throw New ArgumentException("Attempt to add item of invalid type to dictionary. """ & If(val Is Nothing, "Nothing", val.GetType.Name) & """ received, """ & GetType(T).Name & """ expected.")
        Add(CType(key, KeyT), CType(val, T))
    End Sub 'Add

    Private Function NonGenericContains(key As Object) As Boolean Implements System.Collections.IDictionary.Contains
        If TypeOf key IsNot KeyT Then Throw New ArgumentException("Attempt to find item in dictionary using invalid key type. """ & key.GetType.Name & """ received, """ & GetType(KeyT).Name & """ expected.")
        ' Non-generic Contains means key lookup, so it calls ContainsKey rather than the
        ' pair-based Contains.
        Return ContainsKey(CType(key, KeyT))
    End Function 'Contains

    Private Function GetDictionaryEnumerator() As System.Collections.IDictionaryEnumerator Implements System.Collections.IDictionary.GetEnumerator
        ' A wrapped dictionary without the non-generic form is enumerated through a copy of its
        ' pairs.
        If TypeOf _guts Is System.Collections.IDictionary Then
            Return CType(_guts, System.Collections.IDictionary).GetEnumerator()
        Else
            ' Dictionary(Of KeyT, T) implements the non-generic IDictionary, so this cast always
            ' succeeds. The copy is taken at call time, so later changes to the wrapped dictionary
            ' are not seen by this enumerator.
            Return CType(New System.Collections.Generic.Dictionary(Of KeyT, T)(_guts), System.Collections.IDictionary).GetEnumerator()
        End If
    End Function 'GetEnumerator

#End Region 'IDictionary

#End Region 'Properties

#Region "Private"

    Private Sub AssignWrappers()
        ' A wrapped IReadOnlyDictionary supplies its own read-only Keys and Values. Otherwise the
        ' generic Keys and Values collections are each wrapped in a CollectionWrapper.
        If TypeOf _guts Is IReadOnlyDictionary(Of KeyT, T) Then
            With CType(_guts, IReadOnlyDictionary(Of KeyT, T))
                _valWrap = .Values
                _keyWrap = .Keys
            End With
        Else
            _valWrap = New CollectionWrapper(Of T)(_guts.Values)
            _keyWrap = New CollectionWrapper(Of KeyT)(_guts.Keys)
        End If
    End Sub 'AssignWrappers

#End Region 'Private

#Region "Constructors"

    ''' <summary>
    ''' The base class gets the same dictionary as a pair collection before the wrappers are built
    ''' from _guts.
    ''' </summary>
    Public Sub New(guts As System.Collections.Generic.IDictionary(Of KeyT, T))
        MyBase.New(guts)
        _guts = guts
        AssignWrappers()
    End Sub 'New

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        AssignWrappers()
    End Sub 'New

#End Region 'Constructors

End Class 'DictionaryWrapper(Of KeyT, T)
