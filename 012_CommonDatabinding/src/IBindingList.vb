Imports System.ComponentModel

''' <summary>
''' A strongly typed binding list: a mutable, movable list that data-bound controls can edit,
''' sort and search, whose allowances can be switched, and whose events can be suspended.
''' </summary>
Public Interface IBindingList(Of T)
    Inherits IBindingList, IRaiseItemChangedEvents, IMutableList(Of T), IMovableCollection(Of T), IEventSuspender

    Sub SetAllowRemove(allow As Boolean)
    Sub SetAllowEdit(allow As Boolean)
    Sub SetAllowNew(allow As Boolean)
    Sub SetSupportsSearching(support As Boolean)
    Sub SetSupportsSorting(support As Boolean)

    ''' <summary>Registers the comparer ApplySort uses for the values of the given property.</summary>
    Sub RegisterComparer(forProp As PropertyDescriptor, keyCompare As IComparer)
    Function UnregisterComparer(forProp As PropertyDescriptor) As Boolean
    Function IsComparerRegistered(forProp As PropertyDescriptor) As Boolean

End Interface
