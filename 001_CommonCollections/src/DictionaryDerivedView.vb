' Presents a dictionary whose values are BaseT as a writable dictionary of DerivedT values. The
' read-only base view receives the same wrapped dictionary and serves the lookups: TryGetValue,
' pair Contains, CopyTo, the indexer getter and the read-only Keys and Values. Every write goes
' straight to the wrapped dictionary, widening DerivedT to BaseT on the way in.
#Region "Imports"

Imports System.Collections.Generic

#End Region 'Imports

<Serializable>
Public Class DictionaryDerivedView(Of KeyT, BaseT, DerivedT As BaseT)
    Inherits ReadOnlyDictionaryDerivedView(Of KeyT, BaseT, DerivedT)
    Implements IDictionary(Of KeyT, DerivedT)

#Region "Fields"

    Private _guts As IDictionary(Of KeyT, BaseT)

#End Region 'Fields

#Region "Methods"

    Public Overloads Function ContainsKey(key As KeyT) As Boolean Implements IDictionary(Of KeyT, DerivedT).ContainsKey, System.Collections.Generic.IDictionary(Of KeyT, DerivedT).ContainsKey
        Return _guts.ContainsKey(key)
    End Function 'ContainsKey

    Public Shadows Function TryGetValue(key As KeyT, ByRef value As DerivedT) As Boolean Implements IDictionary(Of KeyT, DerivedT).TryGetValue, System.Collections.Generic.IDictionary(Of KeyT, DerivedT).TryGetValue
        Return MyBase.TryGetValue(key, value)
    End Function 'TryGetValue

    Public Shadows Function Contains(item As KeyValuePair(Of KeyT, DerivedT)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Contains
        Return MyBase.Contains(item)
    End Function 'Contains

    Public Shadows Sub CopyTo(ary() As KeyValuePair(Of KeyT, DerivedT), arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).CopyTo
        MyBase.CopyTo(ary, arrayIndex)
    End Sub 'CopyTo

    Public Sub Add(item As KeyValuePair(Of KeyT, DerivedT)) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Add
        ' KeyValuePair is not covariant, so the pair is rebuilt with a BaseT value before it
        ' reaches the wrapped collection.
        _guts.Add(New KeyValuePair(Of KeyT, BaseT)(item.Key, item.Value))
    End Sub 'Add

    Public Sub Add(key As KeyT, value As DerivedT) Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Add
        ' The cast selects the System.Collections.Generic dictionary's Add(key, value) on the
        ' wrapped object. Duplicate keys behave as that dictionary defines.
        CType(_guts, System.Collections.Generic.IDictionary(Of KeyT, BaseT)).Add(key, value)
    End Sub 'Add

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Clear
        _guts.Clear()
    End Sub 'Clear

    Public Function Remove(key As KeyT) As Boolean Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Remove
        Return CType(_guts, System.Collections.Generic.IDictionary(Of KeyT, BaseT)).Remove(key)
    End Function 'Remove

    Public Function Remove(item As KeyValuePair(Of KeyT, DerivedT)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Remove
        ' Rebuilds the pair as KeyT/BaseT and removes it through the pair collection interface.
        ' Matching is left to the wrapped dictionary's pair removal.
        Return CType(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, BaseT))).Remove(New KeyValuePair(Of KeyT, BaseT)(item.Key, item.Value))
    End Function 'Remove

#End Region 'Methods

#Region "Properties"

    Public Overloads ReadOnly Property Count As Integer Implements IDictionary(Of KeyT, DerivedT).Count, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).Count
        Get
            Return _guts.Count
        End Get
    End Property 'Count

    Default Public Overloads Property Item(key As KeyT) As DerivedT Implements IDictionary(Of KeyT, DerivedT).Item, System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Item
        Get
            Return MyBase.Item(key)
        End Get
        Set(item As DerivedT)
            ' Setting widens the DerivedT to BaseT and writes to the wrapped dictionary, adding or
            ' replacing as that dictionary does.
            _guts.Item(key) = item
        End Set
    End Property 'Item

    Public Shadows ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, DerivedT)).IsReadOnly
        Get
            Return _guts.IsReadOnly
        End Get
    End Property 'IsReadOnly

    Public Shadows ReadOnly Property Keys As System.Collections.Generic.ICollection(Of KeyT) Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Keys
        Get
            ' Returns whatever the wrapped dictionary's Keys gives, without wrapping it.
            Return CType(_guts, System.Collections.Generic.IDictionary(Of KeyT, BaseT)).Keys
        End Get
    End Property 'Keys

    Public Shadows ReadOnly Property Values As System.Collections.Generic.ICollection(Of DerivedT) Implements System.Collections.Generic.IDictionary(Of KeyT, DerivedT).Values
        Get
            ' Casts the base view's values object to a writable DerivedT collection; CType throws
            ' InvalidCastException if that object does not implement ICollection(Of DerivedT).
            Return CType(MyBase.Values, System.Collections.Generic.ICollection(Of DerivedT))
        End Get
    End Property 'Values

    ''' <summary>
    ''' Private implementations of the read-only Keys and Values interface members, served by the
    ''' base view rather than by the wrapped dictionary.
    ''' </summary>
    Private ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) Implements IDictionary(Of KeyT, DerivedT).Keys
        Get
            Return MyBase.Keys
        End Get
    End Property 'ReadOnlyKeys

    Private ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of DerivedT) Implements IDictionary(Of KeyT, DerivedT).Values
        Get
            Return MyBase.Values
        End Get
    End Property 'ReadOnlyValues

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' The base view and this class keep the same dictionary reference, so writes made here are
    ''' seen by the base view's reads.
    ''' </summary>
    Public Sub New(toWrap As IDictionary(Of KeyT, BaseT))
        MyBase.New(toWrap)
        _guts = toWrap
    End Sub 'New(IDictionary(Of KeyT, BaseT))

#End Region 'Constructors

End Class 'DictionaryDerivedView(Of KeyT, BaseT, DerivedT)
