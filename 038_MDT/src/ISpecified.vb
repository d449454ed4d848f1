' Declares the contract for an entity that offers a keyed set of specifications of type SpecT,
' indexed by Guid, and holds one baseline specification chosen among them. Each change to either
' is surfaced through a group of four events: a pending notification, an after notification, a
' completed notification whose arguments carry undo information, and a cancellation notification.
' Both the set and the baseline can be changed with or without an IUndoPack, so callers choose
' whether the change is recorded for undoing. GetChosenSpecification picks the specification that
' applies to a given SiteRealization, and ResolveSpecificationReferences links references read
' from a save to entries in a master list.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports System.Reflection.Emit
Imports Common.Undoing

''' <summary>
''' ISpecified objects must inherit and implement SpecifiedBase, the empty Enum initiator "None"
''' </summary>
Public Interface ISpecified(Of SpecT As Specification)
    Inherits ISpecifiedBase

#Region " Specifications "

    ''' <summary>
    ''' Adding and removing share ModifyingListEventArgs for the pending and after stages, and
    ''' ModifiedListWithUndoEventArgs once the change is done, so a handler can serve both kinds of
    ''' list change.
    ''' </summary>
    Event AddingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT))
    Event AfterAddingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT))
    Event AddedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifiedListWithUndoEventArgs(Of SpecT))
    Event AddSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyListCanceledEventArgs(Of SpecT))

    Event RemovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT))
    Event AfterRemovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT))
    Event RemovedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifiedListWithUndoEventArgs(Of SpecT))
    Event RemoveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyListCanceledEventArgs(Of SpecT))

    ''' <summary>
    ''' Reordering uses the move-specific argument types, so moving a specification is reported as a
    ''' move rather than as a removal followed by an addition.
    ''' </summary>
    Event MovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), MovingListItemEventArgs(Of SpecT))
    Event AfterMovingSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), MovingListItemEventArgs(Of SpecT))
    Event MovedSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), MovedListItemWithUndoEventArgs(Of SpecT))
    Event MoveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), MoveListItemCanceledEventArgs(Of SpecT))

#End Region

#Region " BaselineSpecification "

    ''' <summary>
    ''' These events carry a single SpecT value, not a list item, because the baseline is one
    ''' specification and not a collection.
    ''' </summary>
    Event ChangingBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingValueEventArgs(Of SpecT))
    Event AfterChangingBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyingValueEventArgs(Of SpecT))
    Event ChangedBaselineSpecification As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifiedValueWithUndoEventArgs(Of SpecT))
    Event ChangeBaselineSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of ISpecified(Of SpecT), ModifyValueCanceledEventArgs(Of SpecT))

#End Region


    '''<summary>
    ''' Defines the available operational specifications for an ISpecified component
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property Specifications As IKeyedCollectionWithUndo(Of Guid, SpecT)

    '''<summary>
    ''' The enum option of the SelectedNameplateCapacity
    '''</summary>
    '''<remarks></remarks>
    <EventAffiliatedValue()>
    Overloads Property BaselineSpecification As SpecT
    ''' <summary>
    ''' This write-only overload takes an IUndoPack so the caller can collect the baseline change
    ''' for undoing; the plain property above takes no pack.
    ''' </summary>
    Overloads WriteOnly Property BaselineSpecification(undos As IUndoPack) As SpecT

    '''<summary>
    ''' Returns the ChosenSpecification for the provided SiteRealization (ChosenSpec if Baseline, RetrofitSpec otherwise)
    '''</summary>
    '''<remarks></remarks>
    Function GetChosenSpecification(fromSR As SiteRealization) As SpecT

    ''' <summary>Resolves the specification references read from a save against the master list.</summary>
    Sub ResolveSpecificationReferences(masterList As IKeyedCollection(Of Guid, SpecT))

End Interface
