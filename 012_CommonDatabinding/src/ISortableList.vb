Imports System.ComponentModel
Imports Common.Collections
Imports Common.Undoing

''' <summary>
''' A list that can be sorted with the sort recorded in an <see cref="IUndoPack"/>.
''' </summary>
Public Interface ISortableList(Of T)

    Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection, undos As IUndoPack)

    Sub ApplySort(comparer As IComparer(Of T), undos As IUndoPack)

    Sub ApplySort(comparer As IComparer(Of T), type As SortType, undos As IUndoPack)

End Interface
