' Adds membership tests, optionally with a caller's equality comparer, and copying into an array
' at an offset to the BCL read-only collection.
Imports System.Collections.Generic

Public Interface IReadOnlyCollection(Of T)
    Inherits IEnumerable(Of T), System.Collections.Generic.IReadOnlyCollection(Of T)

    Function Contains(ByVal item As T) As Boolean

    Function Contains(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Boolean

    Sub CopyTo(ByVal array As T(), ByVal arrayIndex As Integer)

End Interface
