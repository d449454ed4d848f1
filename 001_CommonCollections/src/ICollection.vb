Imports System.Collections.Generic

Public Interface ICollection(Of T)
    Inherits System.Collections.Generic.ICollection(Of T), IReadOnlyCollection(Of T)

    ''' <summary>
    ''' Redeclared so Contains(item) through this interface is not ambiguous between its two
    ''' bases.
    ''' </summary>
    Overloads Function Contains(ByVal item As T) As Boolean

    ''' <summary>
    ''' Redeclared so Count through this interface is not ambiguous between its two bases.
    ''' </summary>
    Shadows ReadOnly Property Count As Integer

End Interface
