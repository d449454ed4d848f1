' A read-only list that also exposes its front and back elements.
Imports System.Collections.Generic

Public Interface IReadOnlyDeque(Of T)
    Inherits IReadOnlyList(Of T)

    Function PeekFront() As T

    Function PeekBack() As T

End Interface
