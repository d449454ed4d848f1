Public Interface IReadOnlyKeyedCollection(Of KeyT, T)
    Inherits IReadOnlyList(Of T)

    Function ContainsKey(ByVal key As KeyT) As Boolean

    ''' <summary>
    ''' If KeyT and T are the same type, this and IndexOf(item) share one signature.
    ''' </summary>
    Function IndexOf(ByVal key As KeyT) As Integer

    Function GetKeyForItem(ByVal item As T) As KeyT

    Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean

End Interface
