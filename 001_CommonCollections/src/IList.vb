Imports System.Collections.Generic

Public Interface IList(Of T)
    Inherits System.Collections.Generic.IList(Of T), ICollection(Of T), IReadOnlyList(Of T)

    ''' <summary>
    ''' Redeclared so IndexOf(item) is not ambiguous between the BCL list and the read-only
    ''' list.
    ''' </summary>
    Overloads Function IndexOf(ByVal item As T) As Integer

    ''' <summary>
    ''' Redeclared so the default indexer is not ambiguous between the BCL list and the read-only
    ''' list.
    ''' </summary>
    Shadows Default Property Item(ByVal index As Integer) As T

End Interface
