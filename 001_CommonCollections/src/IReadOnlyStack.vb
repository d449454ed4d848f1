' A read-only collection with an added Peek query.
Imports System.Collections.Generic

Public Interface IReadOnlyStack(Of T)
    Inherits IReadOnlyCollection(Of T)

    Function Peek() As T

End Interface
