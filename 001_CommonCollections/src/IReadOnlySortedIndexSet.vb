Imports System.Collections.Generic

''' <summary>
''' Read-only view of a set kept in sorted order, so each item also has an index.
''' </summary>
Public Interface IReadOnlySortedIndexSet(Of T)
    Inherits IReadOnlyList(Of T)

End Interface
