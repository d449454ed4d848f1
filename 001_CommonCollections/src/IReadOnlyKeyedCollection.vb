Public Interface IReadOnlyKeyedCollection(Of KeyT, T)
    Inherits IReadOnlyList(Of T)

    Function ContainsKey(ByVal key As KeyT) As Boolean

    ''' <summary>
    ''' If KeyT and T are the same type, this and IndexOf(item) share one signature.
    ''' </summary>
    Function IndexOf(ByVal key As KeyT) As Integer

    Function GetKeyForItem(ByVal item As T) As KeyT

    Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean

    ''' <summary>
    ''' The equality comparer used to match keys.
    ''' </summary>
    ReadOnly Property Comparer As IEqualityComparer(Of KeyT)

    ''' <summary>
    ''' Lookup by key; the positional indexer comes from the read-only list.
    ''' </summary>
    Default Overloads ReadOnly Property Item(ByVal key As KeyT) As T

    ''' <summary>
    ''' Named lookups that stay unambiguous when KeyT is Integer.
    ''' </summary>
    ReadOnly Property ItemByKey(ByVal key As KeyT) As T

    ReadOnly Property ItemByIndex(ByVal index As Integer) As T

End Interface
