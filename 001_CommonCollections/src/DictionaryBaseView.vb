Imports Out = System.Collections.Generic
Imports System.Runtime.Serialization

''' <summary>A Covariant Read-Only View of a Dictionary Class</summary>
''' <typeparam name="KeyT">The type to be used for keys of the dictionary</typeparam><typeparam name="TrueT">The Type to fake Covariance to</typeparam>
<Serializable()> _
Public Class DictionaryBaseView(Of KeyT, TrueT As BaseT, BaseT)
    Implements IReadOnlyDictionary(Of KeyT, BaseT)
#Region "Member Data"
    ''' <summary>The actual dictionary that is being wrapped</summary>
    Private ReadOnly _guts As IReadOnlyDictionary(Of KeyT, TrueT)
    ''' <summary>Wrapper for the values in the dictionary</summary>
    <NonSerialized()> _
    Private _gutValWrap As CollectionBaseView(Of TrueT, BaseT)
#End Region
#Region "Methods"
#Region "IReadOnlyDictionary(Of KeyT, BaseT) Implementation"
    ''' <summary>Determines whether the dictionary contains an entry with the given key</summary>
    Function ContainsKey(ByVal key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, BaseT).ContainsKey
        ' Key matching follows the wrapped dictionary's own comparer.
        Return _guts.ContainsKey(key)
    End Function


    ''' <summary>Gets the number of elements contained in the dictionary.</summary>
    Public ReadOnly Property Count() As Integer Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, BaseT)).Count
        Get
            Return _guts.Count
        End Get
    End Property


    ''' <summary>Gets the entry in the dictionary associated with a given key.</summary>
    Default Public ReadOnly Property Item(ByVal key As KeyT) As BaseT Implements IReadOnlyDictionary(Of KeyT, BaseT).Item
        Get
            ' A missing key fails in whatever way the wrapped dictionary's indexer fails.
            Dim tValue As TrueT = _guts(key)
            Return tValue 'Note, this is where the implicit cast from TrueT to BaseT needs to happen
        End Get
    End Property


    ''' <summary>Gets an IReadOnlyCollection that contains the keys of this dictionary.</summary>
    Public ReadOnly Property Keys() As IReadOnlyCollection(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, BaseT).Keys
        Get
            ' The wrapped dictionary's key collection is returned as is, not wrapped or copied.
            Return _guts.Keys
        End Get
    End Property


    ''' <summary>Attempts the get the value associated with a given key.</summary>
    Function TryGetValue(ByVal key As KeyT, ByRef value As BaseT) As Boolean Implements IReadOnlyDictionary(Of KeyT, BaseT).TryGetValue
        Dim tVal As TrueT = Nothing
        Dim bRet = _guts.TryGetValue(key, tVal)
        value = tVal 'Note, this is where the implicit cast from TrueT to BaseT needs to happen
        Return bRet
    End Function


    ''' <summary>Gets an IReadOnlyCollection that contains the values in this dictionary.</summary>
    Public ReadOnly Property Values() As IReadOnlyCollection(Of BaseT) Implements IReadOnlyDictionary(Of KeyT, BaseT).Values
        Get
            ' This is the same view instance on every call, built once in the constructor or
            ' after deserialization.
            Return _gutValWrap
        End Get
    End Property
#End Region

#Region "IEnumerable(Of KeyValuePair(Of KeyT, BaseT)) Implementation"
    ''' <summary>Returns an enumerator that iterates through the collection.</summary>
    Function GetEnumerator() As Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, BaseT)) Implements Out.IEnumerable(Of Out.KeyValuePair(Of KeyT, BaseT)).GetEnumerator
        ' Each call wraps a fresh enumerator from the wrapped dictionary, so separate enumerations
        ' do not share position.
        Return New DictionaryBaseViewEnumerator(Of KeyT, TrueT, BaseT)(_guts.GetEnumerator)
    End Function


    ''' <summary>Returns an enumerator that iterates through a collection.</summary>
    Private Function _System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function
#End Region
#Region "IReadOnlyCollection(Of KeyValuePair(Of KeyT, BaseT)) Implementation"
    ''' <summary>Returns wether or not this dictionary contains an item that matches the incoming KeyValuePair.</summary>
    ''' <param name="item">The item to search for</param>
    Private Function _IReadOnlyCollection_Contains(ByVal item As Out.KeyValuePair(Of KeyT, BaseT)) As Boolean Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, BaseT)).Contains
        Dim curVal As TrueT = Nothing
        ' A missing key returns False without comparing values.
        If Not _guts.TryGetValue(item.Key, curVal) Then Return False
        ' The key is found by the wrapped dictionary's lookup. The value is compared with the
        ' default comparer for BaseT.
        Return Out.EqualityComparer(Of BaseT).Default.Equals(curVal, item.Value)
    End Function


    ''' <summary>Determines whether the dictionary contains an entry that equals a specific Key/Value pair.</summary>
    ''' <param name="item">The object to locate in the dictionary.</param>
    ''' <param name="comparer">An equality comparer that we will use to determine equality
    ''' between the item in the dictionary</param>
    Private Function Contains(ByVal item As Out.KeyValuePair(Of KeyT, BaseT), _
                              ByVal comparer As Out.IEqualityComparer(Of Out.KeyValuePair(Of KeyT, BaseT))) As Boolean Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, BaseT)).Contains
        For Each i In _guts
            ' Each entry is rebuilt as a BaseT pair because the comparer is typed on BaseT. This
            ' is a linear scan, and the comparer must not be Nothing unless the dictionary is
            ' empty.
            If comparer.Equals(New Out.KeyValuePair(Of KeyT, BaseT)(i.Key, i.Value), item) Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>Copies the elements of this collection to an array.</summary>
    Private Sub _IReadOnlyCollection_CopyTo(ByVal array() As Out.KeyValuePair(Of KeyT, BaseT), ByVal arrayIndex As Integer) Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, BaseT)).CopyTo
        For Each i In _guts
            ' There is no bounds check. The array needs Count free slots from arrayIndex, or it
            ' throws after earlier slots were already written. The order follows the wrapped
            ' dictionary's enumeration.
            array(arrayIndex) = New Out.KeyValuePair(Of KeyT, BaseT)(i.Key, i.Value)
            arrayIndex = arrayIndex + 1
        Next
    End Sub
#End Region
#End Region
#Region "Constructors"
    ''' <summary>Wraps a Generic dictionary to give it a Covariance effect</summary>
    Public Sub New(ByVal wrapped As IReadOnlyDictionary(Of KeyT, TrueT))
        ' The reference is stored without copying, so later changes to wrapped are seen through
        ' this view.
        _guts = wrapped
        ' This view is built from the wrapped Values once and reused. It is excluded from
        ' serialization.
        _gutValWrap = New CollectionBaseView(Of TrueT, BaseT)(_guts.Values)
    End Sub


    ''' <summary>Serialization Constructor</summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        _gutValWrap = New CollectionBaseView(Of TrueT, BaseT)(_guts.Values)
    End Sub


    ''' <summary>Rebuilds the values view after deserialization</summary>
    <OnDeserialized()> _
    Private Sub _RebuildValuesView(ByVal context As StreamingContext)
        _gutValWrap = New CollectionBaseView(Of TrueT, BaseT)(_guts.Values)
    End Sub
#End Region
End Class


''' <summary>Enumerates a DictionaryBaseView</summary>
Friend Class DictionaryBaseViewEnumerator(Of KeyT, TrueT As BaseT, BaseT)
    Implements Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, BaseT))
#Region "Member Data"
    ''' <summary>The IEnumerator we are wrapping</summary>
    Private _wrapped As Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, TrueT))
    ''' <summary>Whether this enumerator has been closed</summary>
    Private disposedValue As Boolean = False
#End Region
#Region "IEnumerator(Of T) Implementation"
    ''' <summary>Gets the current element in the collection.</summary>
    Public ReadOnly Property Current() As Out.KeyValuePair(Of KeyT, BaseT) Implements Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, BaseT)).Current
        Get
            With _wrapped.Current
                Return New Out.KeyValuePair(Of KeyT, BaseT)(.Key, .Value) 'Note, type safety prevents us from wrapping a value that can't be cast this way
            End With
        End Get
    End Property


    ''' <summary>Advances the enumerator to the next element of the collection.</summary>
    ''' <Returns>True if the enumerator was advanced to the first or next
    ''' element in the collection, and false if you are at the end.</Returns>
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Position is held entirely by the wrapped enumerator.
        Return _wrapped.MoveNext
    End Function


    ''' <summary>Sets the enumerator to its initial position, which is before the first element in the collection.</summary>
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        ' This only succeeds if the wrapped enumerator supports Reset.
        _wrapped.Reset()
    End Sub


    ''' <summary>Closes this enumerator</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>Closes this enumerator</summary>
    ''' <param name="disposing">Are we actually trying to clean everything up, or did somebody inadvertently clone this object?</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then _wrapped.Dispose()
        End If
        disposedValue = True
    End Sub
#End Region

#Region "IEnumerator Implementation"
    ''' <summary>Gets the Current Value the Non-Generic Way</summary>
    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            ' This boxes the same KeyValuePair(Of KeyT, BaseT) that the generic Current builds.
            Return Me.Current
        End Get
    End Property
#End Region
#Region "Constructors"
    ''' <summary>Wraps an existing IEnumerator class</summary>
    ''' <param name="wrapped">The wrapped IEnumerator.  Throw away all other references
    ''' to this IEnumerator if you pass it in here.</param>
    Public Sub New(ByVal wrapped As Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, TrueT)))
        _wrapped = wrapped
    End Sub
#End Region
End Class


''' <summary>Enumerates a Dictionary-Based Collection, wrapping the covariant version represending the base class</summary>
''' <typeparam name="KeyT">The type to be used for keys of the dictionary</typeparam><typeparam name="BaseT">The Type that we are faking covariance to</typeparam>
Public Class DictionaryDerivedViewEnumerator(Of KeyT, BaseT, DerivedT As BaseT)
    Implements Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, DerivedT))
#Region "Member Data"
    ''' <summary>The IEnumerator we are wrapping</summary>
    Private _wrapped As Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, BaseT))
    ''' <summary>Whether this enumerator has been closed</summary>
    Private disposedValue As Boolean = False
#End Region
#Region "IEnumerator(Of KeyValuePair(Of KeyT, BaseT)) Implementation"
    ''' <summary>Gets the current element in the collection.</summary>
    Public ReadOnly Property Current() As Out.KeyValuePair(Of KeyT, DerivedT) Implements Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, DerivedT)).Current
        Get
            With _wrapped.Current
                ' The value narrows from BaseT to DerivedT here. A value that is not a DerivedT
                ' throws InvalidCastException when it is read.
                Return New Out.KeyValuePair(Of KeyT, DerivedT)(.Key, .Value)
            End With
        End Get
    End Property


    ''' <summary>Advances the enumerator to the next element of the collection.</summary>
    ''' <Returns>True if the enumerator was advanced to the first or next
    ''' element in the collection, and false if you are at the end.</Returns>
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Position is held entirely by the wrapped enumerator.
        Return _wrapped.MoveNext
    End Function


    ''' <summary>Sets the enumerator to its initial position, which is before the first element in the collection.</summary>
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _wrapped.Reset()
    End Sub


    ''' <summary>Closes this enumerator</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>Closes this enumerator</summary>
    ''' <param name="disposing">Are we actually trying to clean everything up, or did somebody inadvertently clone this object?</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then _wrapped.Dispose()
        End If
        disposedValue = True
    End Sub
#End Region
#Region "IEnumerator Implementation"
    ''' <summary>Gets the Current Value the Non-Generic Way</summary>
    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            ' This boxes the DerivedT pair that the generic Current builds.
            Return Me.Current
        End Get
    End Property
#End Region
#Region "Constructors"
    ''' <summary>Wraps an existing IEnumerator class</summary>
    ''' <param name="wrapped">The wrapped IEnumerator.  Throw away all other references
    ''' to this IEnumerator if you pass it in here.</param>
    Public Sub New(ByVal wrapped As Out.IEnumerator(Of Out.KeyValuePair(Of KeyT, BaseT)))
        _wrapped = wrapped
    End Sub
#End Region
End Class
