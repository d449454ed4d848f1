Imports System.Collections.Generic

''' <summary>
''' Read-only dictionary whose entries, keys and values come in key order, so keys and values can
''' also be read by position.
''' </summary>
Public Interface IReadOnlySortedDictionary(Of KeyT, T)
    Inherits IReadOnlyDictionary(Of KeyT, T)

    Shadows ReadOnly Property Keys As IReadOnlyList(Of KeyT)

    Shadows ReadOnly Property Values As IReadOnlyList(Of T)

End Interface
