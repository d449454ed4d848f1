' Adds item-to-index lookup, optionally with an equality comparer, to the BCL read-only indexed
' list.
Imports System.Collections.Generic

Public Interface IReadOnlyList(Of T)
    Inherits IReadOnlyCollection(Of T), System.Collections.Generic.IReadOnlyList(Of T)

    Function IndexOf(ByVal item As T) As Integer

    Function IndexOf(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Integer

End Interface
