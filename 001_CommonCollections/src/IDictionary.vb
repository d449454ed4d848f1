' Combines the BCL mutable dictionary with the read-only dictionary; the Shadows members redeclare
' what both bases define, so calls through this interface aren't ambiguous.
Imports System.Collections.Generic

Public Interface IDictionary(Of KeyT, T)
    Inherits System.Collections.Generic.IDictionary(Of KeyT, T), IReadOnlyDictionary(Of KeyT, T)

    Shadows Function ContainsKey(ByVal key As KeyT) As Boolean

    Shadows ReadOnly Property Keys As IReadOnlyCollection(Of KeyT)

    Shadows ReadOnly Property Values As IReadOnlyCollection(Of T)

    Shadows Function TryGetValue(ByVal key As KeyT, ByRef value As T) As Boolean

    Shadows ReadOnly Property Count As Integer

    Shadows Default Property Item(ByVal key As KeyT) As T

End Interface
