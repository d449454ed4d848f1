Imports System.Collections.Generic

''' <summary>
''' A comparer that also reports which way it sorts, so a bound list can show the sort direction of
''' the comparer it was sorted with.
''' </summary>
Public Interface IDirectionAwareComparer(Of T)
    Inherits IComparer(Of T)

    ReadOnly Property Direction As System.ComponentModel.ListSortDirection

End Interface
