Namespace Global.Common.Collections

    ''' <summary>
    ''' Presents a read-only keyed collection of derived-type items as a keyed collection of a base
    ''' type, without copying: every member reads through to the wrapped collection.
    ''' </summary>
    ''' <typeparam name="KeyT">The key type of the wrapped collection.</typeparam>
    ''' <typeparam name="TrueT">The type of the items in the wrapped collection.</typeparam>
    ''' <typeparam name="BaseT">The supertype the items are shown as.</typeparam>
    <System.Serializable()>
    Public Class KeyedCollectionBaseView(Of KeyT, TrueT As BaseT, BaseT)
        Inherits ListBaseView(Of TrueT, BaseT)
        Implements IReadOnlyKeyedCollection(Of KeyT, BaseT)

        Private ReadOnly _guts As IReadOnlyKeyedCollection(Of KeyT, TrueT)

        Public Function ContainsKey(ByVal key As KeyT) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).ContainsKey
            Return _guts.ContainsKey(key)
        End Function

        Public Overloads Function IndexOf(ByVal key As KeyT) As Integer Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).IndexOf
            Return _guts.IndexOf(key)
        End Function

        ''' <summary>The key of <paramref name="item"/>; an item that is no TrueT cannot be in the collection and throws.</summary>
        Public Function GetKeyForItem(ByVal item As BaseT) As KeyT Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).GetKeyForItem
            If TypeOf item IsNot TrueT Then Throw New ArgumentException("The item is not of the type held by the wrapped collection.", NameOf(item))
            Return _guts.GetKeyForItem(CType(CObj(item), TrueT))
        End Function

        Public Function TryGetItem(ByVal key As KeyT, ByRef item As BaseT) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).TryGetItem
            Dim found As TrueT = Nothing
            If _guts.TryGetItem(key, found) Then
                item = found
                Return True
            End If
            Return False
        End Function

        Public ReadOnly Property Comparer As IEqualityComparer(Of KeyT) Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).Comparer
            Get
                Return _guts.Comparer
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As KeyT) As BaseT Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).Item
            Get
                Return _guts(key)
            End Get
        End Property

        Public ReadOnly Property ItemByKey(ByVal key As KeyT) As BaseT Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).ItemByKey
            Get
                Return _guts.ItemByKey(key)
            End Get
        End Property

        Public ReadOnly Property ItemByIndex(ByVal index As Integer) As BaseT Implements IReadOnlyKeyedCollection(Of KeyT, BaseT).ItemByIndex
            Get
                Return _guts.ItemByIndex(index)
            End Get
        End Property

        Public Sub New(ByVal wrapped As IReadOnlyKeyedCollection(Of KeyT, TrueT))
            MyBase.New(wrapped)
            _guts = wrapped
        End Sub

    End Class

End Namespace
