' Contract for a sequence that can be sorted with a caller's comparer and a SortType, reports its
' comparer, and raises SortApplied through its own generic handler delegate with itself as sender.
Imports System.Collections.Generic

Public Interface ISortable(Of T)
    Inherits IEnumerable(Of T)

    Delegate Sub EventHandler(Of SenderT, ArgT)(ByVal sender As SenderT, ByVal args As ArgT)

    Event SortApplied As EventHandler(Of ISortable(Of T), EventArgs)

    Sub Sort(ByVal comparer As IComparer(Of T), Optional ByVal [type] As SortType = SortType.[Default])

    ReadOnly Property Comparer As IComparer(Of T)

    ''' <summary>
    ''' The kind of sort this collection applies.
    ''' </summary>
    Property SortType As SortType

End Interface
