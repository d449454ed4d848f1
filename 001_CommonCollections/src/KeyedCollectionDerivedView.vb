Imports System


''' <summary>
''' Exposes a derived view of a keyed collection over to a base collection.
''' </summary>
''' <typeparam name="KeyT">The type of the keys.</typeparam>
''' <typeparam name="BaseT">The type of items in the wrapped collection.</typeparam>
''' <typeparam name="DerivedT">The type of items to return from the view.</typeparam>
''' <remarks>DerivedT must be a class derived from BaseT.</remarks>
<Serializable> _
Public Class KeyedCollectionDerivedView(Of KeyT, BaseT, DerivedT As BaseT)
    Inherits ListDerivedView(Of BaseT, DerivedT)
    Implements Common.Collections.IKeyedCollection(Of KeyT, DerivedT)


    ''' <summary>
    ''' The keyed collection is passed on as the base list and kept here for the keyed members, so
    ''' both act on one collection of BaseT.
    ''' </summary>
    Public Sub New(ByVal wrapped As IKeyedCollection(Of KeyT, BaseT))
        MyBase.New(wrapped)
        _guts = wrapped
    End Sub


    ''' <summary>
    ''' A DerivedT widens to BaseT, so the item is looked up in the wrapped collection with no cast.
    ''' </summary>
    Public Overloads Function Contains(ByVal item As DerivedT) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).Contains
        Return _guts.Contains(item)
    End Function


    Public Overloads Function Contains(ByVal item As DerivedT, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of DerivedT)) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).Contains
        Return MyBase.Contains(item, comparer)
    End Function


    ''' <summary>
    ''' Determines whether this collection contains an item with the given <paramref name="key" />.
    ''' </summary>
    Public Function ContainsKey(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).ContainsKey, IReadOnlyKeyedCollection(Of KeyT, DerivedT).ContainsKey
        Return _guts.ContainsKey(key)
    End Function


    ''' <summary>
    ''' Returns the number of items in the list.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements IKeyedCollection(Of KeyT, DerivedT).Count
        Get
            Return _guts.Count
        End Get
    End Property


    Public Overloads Function IndexOf(ByVal item As DerivedT) As Integer Implements IKeyedCollection(Of KeyT, DerivedT).IndexOf
        Return MyBase.IndexOf(item)
    End Function


    Public Overloads Function IndexOf(ByVal key As KeyT) As Integer Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).IndexOf
        ' Linear scan by key. Each item is read through this view, so every stored item must be a
        ' DerivedT or the read throws InvalidCastException. Keys are compared with the wrapped
        ' collection's comparer; the first match's index is returned, or -1.
        Dim comparer As System.Collections.Generic.IEqualityComparer(Of KeyT) = Me.Comparer
        Dim i As Integer
        For i = 0 To Me.Count - 1
            Dim item As DerivedT = Me(i)
            Dim itemKey As KeyT = GetKeyForItem(item)
            If comparer.Equals(key, itemKey) Then
                Return i
            End If
        Next i
        Return -1
    End Function


    ''' <summary>
    ''' Obtains the index of item in the list.
    ''' </summary>
    ''' <returns>-1 if item is not in the list; the index otherwise.</returns>
    ''' <param name="comparer">An alternative comparer function; if null, use default</param>
    Public Overloads Function IndexOf(ByVal item As DerivedT, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of DerivedT)) As Integer Implements IKeyedCollection(Of KeyT, DerivedT).IndexOf
        ' A null comparer falls back to EqualityComparer(Of DerivedT).Default. The scan is linear
        ' in enumeration order and returns the first match, or -1.
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.EqualityComparer(Of DerivedT).Default
        End If

        Dim index As Integer = 0
        For Each itm As DerivedT In Me
            If comparer.Equals(itm, item) Then
                Return index
            End If
            index += 1
        Next itm

        Return -1
    End Function


    ''' <summary>
    ''' Gets or sets the item at the specified index.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As DerivedT Implements IKeyedCollection(Of KeyT, DerivedT).Item
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As DerivedT)
            MyBase.Item(index) = Value
        End Set
    End Property


    ''' <summary>
    ''' One property serves index access for both keyed interfaces and the read-only Item by index,
    ''' all going through the base list view.
    ''' </summary>
    Public Property ItemByIndex(ByVal index As Integer) As DerivedT Implements IKeyedCollection(Of KeyT, DerivedT).ItemByIndex, IReadOnlyKeyedCollection(Of KeyT, DerivedT).ItemByIndex, IReadOnlyKeyedCollection(Of KeyT, DerivedT).Item
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As DerivedT)
            MyBase.Item(index) = Value
        End Set
    End Property


    ''' <summary>
    ''' Moves the item at <paramref name="fromIndex" /> to <paramref name="toIndex" />.
    ''' </summary>
    Public Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer) Implements IKeyedCollection(Of KeyT, DerivedT).Move
        _guts.Move(fromIndex, toIndex)
    End Sub


    Public Overloads Function Remove(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).Remove
        Return _guts.Remove(key)
    End Function


    ''' <summary>
    ''' Returns the EqualityComparer used for this list.
    ''' </summary>
    Public ReadOnly Property Comparer() As System.Collections.Generic.IEqualityComparer(Of KeyT) Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).Comparer
        Get
            Return _guts.Comparer
        End Get
    End Property


    ''' <summary>
    ''' Returns an item from a collection, given the key.
    ''' </summary>
    Public ReadOnly Property ItemByKey(ByVal key As KeyT) As DerivedT Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).ItemByKey
        Get
            ' The item found by key is narrowed to DerivedT; a stored item that is only a BaseT
            ' throws InvalidCastException.
            Return CType(CType(_guts, IReadOnlyKeyedCollection(Of KeyT, BaseT)).ItemByKey(key), DerivedT)
        End Get
    End Property


    ''' <summary>
    ''' Attempts to retrieve the item from the list given by key.
    ''' </summary>
    ''' <returns>True if the item is found and set.</returns>
    Public Function TryGetItem(ByVal key As KeyT, ByRef item As DerivedT) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).TryGetItem
        ' On a miss, item is set to Nothing (the default of DerivedT) and False is returned. On a
        ' hit the base item is narrowed, which throws InvalidCastException if it is not a
        ' DerivedT.
        Dim baseItem As BaseT = Nothing
        If Not _guts.TryGetItem(key, baseItem) Then
            item = Nothing
            Return False
        Else
            item = CType(baseItem, DerivedT)
            Return True
        End If
    End Function


    ''' <summary>
    ''' Returns the key of an item within the list.
    ''' </summary>
    Public Function GetKeyForItem(ByVal item As DerivedT) As KeyT Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).GetKeyForItem
        ' DerivedT widens to BaseT, so the wrapped collection computes the key as it would for any
        ' of its items.
        Return _guts.GetKeyForItem(item)
    End Function


    Private ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As DerivedT Implements IKeyedCollection(Of KeyT, DerivedT).Item, IReadOnlyKeyedCollection(Of KeyT, DerivedT).Item
        Get
            Return ItemByKey(key)
        End Get
    End Property


    Private _guts As IKeyedCollection(Of KeyT, BaseT)
End Class
