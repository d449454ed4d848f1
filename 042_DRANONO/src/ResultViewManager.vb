Imports DRANONO_JEGAFE_lib
Imports DRANONO.UI.PropertyGridEx
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs

Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Numerics

''' Manager for results view 
<Global.Common.Util.TypeNameAttribute("result view Manager")>
Partial Public Class ResultViewManager : Inherits Global.Common.Entities.Entity


    ''' <summary>
    ''' Event raised when adding a solver run info to a process.
    ''' </summary>
    Public Event AddingSolverRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after adding a solver run info to a process.
    ''' </summary>
    Public Event AfterAddingSolverRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info has been added to a process.
    ''' </summary>
    Public Event AddedSolverRunInfo As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info has been added to a process and canceled.
    ''' </summary>
    Public Event AddSolverRunInfoCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when removing a solver run info from a process.
    ''' </summary>
    Public Event RemovingSolverRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after removing a solver run info from a process.
    ''' </summary>
    Public Event AfterRemovingSolverRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info has been removed from a process.
    ''' </summary>
    Public Event RemovedSolverRunInfo As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info has been removed from a process and canceled.
    ''' </summary>
    Public Event RemoveSolverRunInfoCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when moving a solver run info instance in a process.
    ''' </summary>
    Public Event MovingSolverRunInfo As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after moving a solver run info instance in a process.
    ''' </summary>
    Public Event AfterMovingSolverRunInfo As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info instance has been moved in a process.
    ''' </summary>
    Public Event MovedSolverRunInfo As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovedListItemWithUndoEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a solver run info has been moved in a process and canceled.
    ''' </summary>
    Public Event MoveSolverRunInfoCanceled As EventHandler(Of ResultViewManager, Global.Common.Databinding.MoveListItemCanceledEventArgs(Of SolverRunInfo))


    ''' <summary>
    ''' Event raised when adding a visibility solution filter to the manager.
    ''' </summary>
    Public Event AddingVisibilityFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after adding a visibility filter to the manager.
    ''' </summary>
    Public Event AfterAddingVisibilityFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when a visibility filter has been added to the manager.
    ''' </summary>
    Public Event AddedVisibilityFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when adding a visibility filter to the manager and has been canceled.
    ''' </summary>
    Public Event AddVisibilityFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when removing a visibility filter from the manager.
    ''' </summary>
    Public Event RemovingVisibilityFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a visibility filter from the manager.
    ''' </summary>
    Public Event AfterRemovingVisibilityFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a visibility filter from the manager.
    ''' </summary>
    Public Event RemovedVisibilityFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a visibility filter from the manager and being canceled.
    ''' </summary>
    Public Event RemoveVisibilityFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when moving a visibility filter in the manager.
    ''' </summary>
    Public Event MovingVisibilityFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after moving a visibility filter in the manager.
    ''' </summary>
    Public Event AfterMovingVisibilityFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after a visibility filter has been moved in the manager.
    ''' </summary>
    Public Event MovedVisibilityFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovedListItemWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when moving a visibility filter in the manager and it has been canceled.
    ''' </summary>
    Public Event MoveVisibilityFilterCanceled As EventHandler(Of ResultViewManager, Global.Common.Databinding.MoveListItemCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when a visibility <see cref="ISolutionFilter"/> has been updated.
    ''' </summary>
    Public Event VisibilityFilterUpdated As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when adding a selection solution filter to the manager.
    ''' </summary>
    Public Event AddingSelectionFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after adding a selection filter to the manager.
    ''' </summary>
    Public Event AfterAddingSelectionFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when a selection filter has been added to the manager.
    ''' </summary>
    Public Event AddedSelectionFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when adding a selection filter to the manager and has been canceled.
    ''' </summary>
    Public Event AddSelectionFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when removing a Selection filter from the manager.
    ''' </summary>
    Public Event RemovingSelectionFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a selection filter from the manager.
    ''' </summary>
    Public Event AfterRemovingSelectionFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a selection filter from the manager.
    ''' </summary>
    Public Event RemovedSelectionFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a selection filter from the manager and being canceled.
    ''' </summary>
    Public Event RemoveSelectionFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when moving a selection filter in the manager.
    ''' </summary>
    Public Event MovingSelectionFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after moving a selection filter in the manager.
    ''' </summary>
    Public Event AfterMovingSelectionFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after a selection filter has been moved in the manager.
    ''' </summary>
    Public Event MovedSelectionFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovedListItemWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when moving a selection filter in the manager and it has been canceled.
    ''' </summary>
    Public Event MoveSelectionFilterCanceled As EventHandler(Of ResultViewManager, Global.Common.Databinding.MoveListItemCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when a Selection <see cref="ISolutionFilter"/> has been updated.
    ''' </summary>
    Public Event SelectionFilterUpdated As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when adding a Highlight solution filter to the manager.
    ''' </summary>
    Public Event AddingHighlightFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after adding a Highlight filter to the manager.
    ''' </summary>
    Public Event AfterAddingHighlightFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when a Highlight filter has been added to the manager.
    ''' </summary>
    Public Event AddedHighlightFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when adding a Highlight filter to the manager and has been canceled.
    ''' </summary>
    Public Event AddHighlightFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when removing a Highlight filter from the manager.
    ''' </summary>
    Public Event RemovingHighlightFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a Highlight filter from the manager.
    ''' </summary>
    Public Event AfterRemovingHighlightFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a Highlight filter from the manager.
    ''' </summary>
    Public Event RemovedHighlightFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after removing a Highlight filter from the manager and being canceled.
    ''' </summary>
    Public Event RemoveHighlightFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when moving a Highlight filter in the manager.
    ''' </summary>
    Public Event MovingHighlightFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after moving a Highlight filter in the manager.
    ''' </summary>
    Public Event AfterMovingHighlightFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised after a Highlight filter has been moved in the manager.
    ''' </summary>
    Public Event MovedHighlightFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovedListItemWithUndoEventArgs(Of ISolutionFilter))

    ''' <summary>
    ''' Event raised when moving a Highlight filter in the manager and it has been canceled.
    ''' </summary>
    Public Event MoveHighlightFilterCanceled As EventHandler(Of ResultViewManager, Global.Common.Databinding.MoveListItemCanceledEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when a Highlight <see cref="ISolutionFilter"/> has been updated.
    ''' </summary>
    Public Event HighlightFilterUpdated As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueEventArgs(Of ISolutionFilter))


    ''' <summary>
    ''' Event raised when adding a color filter to the manager.
    ''' </summary>
    Public Event AddingColorFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after adding a color filter to the manager.
    ''' </summary>
    Public Event AfterAddingColorFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised when a color filter has been added to the manager.
    ''' </summary>
    Public Event AddedColorFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised when adding a color filter to the manager and has been canceled.
    ''' </summary>
    Public Event AddColorFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised when removing a color filter from the manager.
    ''' </summary>
    Public Event RemovingColorFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after removing a color filter from the manager.
    ''' </summary>
    Public Event AfterRemovingColorFilter As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after removing a color filter from the manager.
    ''' </summary>
    Public Event RemovedColorFilter As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after removing a color filter from the manager and being canceled.
    ''' </summary>
    Public Event RemoveColorFilterCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised when moving a color filter in the manager.
    ''' </summary>
    Public Event MovingColorFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after moving a color filter in the manager.
    ''' </summary>
    Public Event AfterMovingColorFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovingListItemEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised after a color filter has been moved in the manager.
    ''' </summary>
    Public Event MovedColorFilter As EventHandler(Of ResultViewManager, Global.Common.Databinding.MovedListItemWithUndoEventArgs(Of IColorFilter))

    ''' <summary>
    ''' Event raised when moving a color filter in the manager and it has been canceled.
    ''' </summary>
    Public Event MoveColorFilterCanceled As EventHandler(Of ResultViewManager, Global.Common.Databinding.MoveListItemCanceledEventArgs(Of IColorFilter))


    ''' <summary>
    ''' Event raised when a <see cref="IColorFilter"/> has been updated.
    ''' </summary>
    Public Event ColorFilterUpdated As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueEventArgs(Of IColorFilter))


    ''' <summary>
    ''' Event raised when adding a comparison solution before it's been added.
    ''' </summary>
    Public Event AddingComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised when adding a comparison solution after it's been added.
    ''' </summary>
    Public Event AfterAddingComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised when a comparison solution was added to the manager.
    ''' </summary>
    Public Event AddedComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueWithUndoEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised when adding a comparison solution to the manager and has been canceled.
    ''' </summary>
    Public Event AddComparisonSolutionCanceled As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))


    ''' <summary>
    ''' Event raised before we are to remove the comparison solution
    ''' </summary>
    Public Event RemovingComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised after removal of the comparison solution from the manager.
    ''' </summary>
    Public Event AfterRemovingComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised after a comparison solution was removed from the manager.
    ''' </summary>
    Public Event RemovedComparisonSolution As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueWithUndoEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised after removing a comparison solution from the manager was canceled.
    ''' </summary>
    Public Event RemoveComparisonSolutionCanceled As EventHandler(Of ResultViewManager, Global.Common.Events.SingleValueCancelEventArgs(Of SolutionInfo))

    ''' <summary>
    ''' Event raised when adding a time period before it's been added.
    ''' </summary>
    Public Event AddingSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised when adding a time period after it's been added.
    ''' </summary>
    Public Event AfterAddingSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised when a time period was added to the manager.
    ''' </summary>
    Public Event AddedSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised when adding a time period to the manager and has been canceled.
    ''' </summary>
    Public Event AddSelectedTimePeriodCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of DateRange))


    ''' <summary>
    ''' Event raised before we are to remove the time period
    ''' </summary>
    Public Event RemovingSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised after removal of the time period from the manager.
    ''' </summary>
    Public Event AfterRemovingSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised after a time period was removed from the manager.
    ''' </summary>
    Public Event RemovedSelectedTimePeriod As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of DateRange))

    ''' <summary>
    ''' Event raised after removing a time period from the manager was canceled.
    ''' </summary>
    Public Event RemoveSelectedTimePeriodCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of DateRange))


    ''' <summary>
    ''' Event raised when adding a selected <see cref="SolverRunInfo"/> before it's been added.
    ''' </summary>
    Public Event AddingSelectedRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when adding a selected <see cref="SolverRunInfo"/> after it's been added.
    ''' </summary>
    Public Event AfterAddingSelectedRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when a selected <see cref="SolverRunInfo"/> was added to the manager.
    ''' </summary>
    Public Event AddedSelectedRunInfo As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised when adding a selected <see cref="SolverRunInfo"/> to the manager and has been canceled.
    ''' </summary>
    Public Event AddSelectedRunInfoCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of SolverRunInfo))


    ''' <summary>
    ''' Event raised before we are to remove a selected <see cref="SolverRunInfo"/>.
    ''' </summary>
    Public Event RemovingSelectedRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after removal of a selected <see cref="SolverRunInfo"/> from the manager.
    ''' </summary>
    Public Event AfterRemovingSelectedRunInfo As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after a selected <see cref="SolverRunInfo"/> was removed from the manager.
    ''' </summary>
    Public Event RemovedSelectedRunInfo As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

    ''' <summary>
    ''' Event raised after removing a selected <see cref="SolverRunInfo"/> from the manager was canceled.
    ''' </summary>
    Public Event RemoveSelectedRunInfoCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of SolverRunInfo))


    ''' <summary>
    ''' Event raised when adding a selected <see cref="IEntity"/> node before it's been added.
    ''' </summary>
    Public Event AddingSelectedStructure As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised when adding a selected <see cref="IEntity"/> node after it's been added.
    ''' </summary>
    Public Event AfterAddingSelectedStructure As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised when a selected <see cref="IEntity"/> node was added to the manager.
    ''' </summary>
    Public Event AddedSelectedStructure As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised when adding a selected <see cref="IEntity"/> node to the manager and has been canceled.
    ''' </summary>
    Public Event AddSelectedStructureCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of IEntity))


    ''' <summary>
    ''' Event raised before we are to remove a selected <see cref="IEntity"/> node.
    ''' </summary>
    Public Event RemovingSelectedStructure As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised after removal of a selected <see cref="IEntity"/> node from the manager.
    ''' </summary>
    Public Event AfterRemovingSelectedStructure As EventHandler(Of ResultViewManager, ModifyingListEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised after a selected <see cref="IEntity"/> node was removed from the manager.
    ''' </summary>
    Public Event RemovedSelectedStructure As EventHandler(Of ResultViewManager, ModifiedListWithUndoEventArgs(Of IEntity))

    ''' <summary>
    ''' Event raised after removing a selected <see cref="IEntity"/> node from the manager was canceled.
    ''' </summary>
    Public Event RemoveSelectedStructureCanceled As EventHandler(Of ResultViewManager, ModifyListCanceledEventArgs(Of IEntity))


    ''' <summary>
    ''' Event raised when a new point metadata property has been added.
    ''' </summary>
    ''' <remarks>When this event is raised, all actual solution point metadata will inherit the default value of this property, using <see cref="ResultViewManager.SolutionInfo.PointMetaInheritKey"/></remarks>
    Public Event PointMetadataPropertyAdded As PointMetadataPropertyAddedEventHandler

    ''' <summary>
    ''' Event raised when an existing point metadata property has been changed to a new definition.
    ''' </summary>
    Public Event PointMetadataPropertyChanged As PointMetadataPropertyChangedEventHandler

    ''' <summary>
    ''' Event raised when an existing point metadata property has been removed.
    ''' </summary>
    ''' <remarks>When this event is raised, all actual solution point metadata will remove this property, since it no longer exists.</remarks>
    Public Event PointMetadataPropertyRemoved As PointMetadataPropertyRemovedEventHandler

    ''' <summary>
    ''' Event raised when point metadata for a particular solution point has changed.
    ''' </summary>
    Public Event PointMetadataChanged As PointMetadataChangedEventHandler

    ''' <summary>
    ''' Event raised when metadata for some number of solution points has changed.
    ''' </summary>
    ''' <remarks>Whenever this event is raised, <see cref="PointMetadataChanged"/> <em>will not</em> be raised.</remarks>
    Public Event BulkPointMetadataChange As BulkPointMetadataChangeEventHandler


    ''' <summary>
    ''' Event raised when a new solver run info metadata property has been added.
    ''' </summary>
    ''' <remarks>When this event is raised, all actual solver run info metadata will inherit the default value of this property, using <see cref="ResultViewManager.SolutionInfo.PointMetaInheritKey"/></remarks>
    Public Event RunInfoMetadataPropertyAdded As RunInfoMetadataPropertyAddedEventHandler

    ''' <summary>
    ''' Event raised when an existing solver run info metadata property has been changed to a new definition.
    ''' </summary>
    Public Event RunInfoMetadataPropertyChanged As RunInfoMetadataPropertyChangedEventHandler

    ''' <summary>
    ''' Event raised when an existing solver run info metadata property has been removed.
    ''' </summary>
    ''' <remarks>When this event is raised, all actual solver run info metadata will remove this property, since it no longer exists.</remarks>
    Public Event RunInfoMetadataPropertyRemoved As RunInfoMetadataPropertyRemovedEventHandler

    ''' <summary>
    ''' Event raised when solver run info metadata for a particular solver run info has changed.
    ''' </summary>
    Public Event RunInfoMetadataChanged As RunInfoMetadataChangedEventHandler

    ''' <summary>
    ''' Event raised when metadata for some number of solver run handles has changed.
    ''' </summary>
    ''' <remarks>Whenever this event is raised, <see cref="RunInfoMetadataChanged"/> <em>will not</em> be raised.</remarks>
    Public Event BulkRunInfoMetadataChange As BulkRunInfoMetadataChangeEventHandler


    ''' <summary>
    ''' Event raised whenever the view solution has changed.
    ''' </summary>
    Public Event CurrentViewingSolutionsChanged As CurrentViewingSolutionsChangedEventHandler

    ''' <summary>
    ''' Event raised whenever the current solution has changed.
    ''' </summary>
    Public Event CurrentSolutionChanged As CurrentSolutionChangedEventHandler

    ''' <summary>
    ''' Event raised whenever the current solver run info has changed.
    ''' </summary>
    Public Event MainSolverRunInfoChanged As MainSolverRunInfoChangedEventHandler


    '
    ' NOTE: All below constants and not user settable are just for internal use for 
    ' managing when default values are needed.
    '

    Private Const DEF_PT_WEIGHT As Integer = 1

    ''' The latest solution for each solver run handle. 
    Private ReadOnly _latestSols As Global.Common.Collections.Dictionary(Of SolverRunInfo, Common.Collections.IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration))

    ''' The index of the currently viewing solution.
    Private ReadOnly _viewSolIndices As Global.Common.Collections.Dictionary(Of SolverRunInfo, Integer)

    ''' Cache that provides raw inputs/outputs of solutions in a given Handle and given viewing index. 
    ''' Each set is in order of its Input or Output RF Group.
    Private ReadOnly _currViewSolCache As Global.Common.Collections.Dictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration))


    ''. Cache of all visible solutions, including the currently viewing solution.
    Private ReadOnly _visSolCache As Global.Common.Collections.Dictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration))

    ''' Cache of all selected solutions, including the currently viewing solution.
    Private ReadOnly _selSolCache As Global.Common.Collections.Dictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration))

    ''' Cache of all highlighted solutions, including the currently viewing solution.
    Private ReadOnly _hilSolCache As Global.Common.Collections.Dictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration))



    ' The current solution interrogation info
    Private _currSol As SolutionInfo


    ' The default color filter to automatically filter based on visibility/selection
    ' (not based on dynamic colors).

    ' The default color filter to automatically filter based on visibility/highlighting
    ' (not based on dynamic colors).

    ' The default color filter for when highlighted.

    ' The default color filter for when selected.

    ' The default color filter for metadata.


    ' The metadata currently assigned to a particular solution.

    ' The metadata currently assigned to a particular solver run info.

    ' The default point metadata

    ' The default solver run info

    ' Whether or not we are in the process of a metadata transaction.

    ' Whether or not we are in the process of delaying changing the main current solution.

    ' Delay Set solution
    Private _delaySetCurrSol As SolutionInfo
    ' The solver run infos which need to resolve the current solution.
    Private _sris2Resolve As System.Collections.Generic.ICollection(Of Guid)


End Class
