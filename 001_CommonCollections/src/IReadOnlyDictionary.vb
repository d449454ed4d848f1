' Describes a read-only key-to-value map that enumerates as key/value pairs and offers key tests,
' non-throwing TryGetValue lookup, a throwing indexer and read-only key and value views.
Imports System.Collections.Generic

Public Interface IReadOnlyDictionary(Of KeyT, T)
    Inherits IReadOnlyCollection(Of KeyValuePair(Of KeyT, T))

    Function ContainsKey(ByVal key As KeyT) As Boolean

    Function TryGetValue(ByVal key As KeyT, ByRef value As T) As Boolean

    ''' <summary>
    ''' Throws KeyNotFoundException for a missing key.
    ''' </summary>
    Default ReadOnly Property Item(ByVal key As KeyT) As T

    ReadOnly Property Keys As IReadOnlyCollection(Of KeyT)

    ReadOnly Property Values As IReadOnlyCollection(Of T)

End Interface
