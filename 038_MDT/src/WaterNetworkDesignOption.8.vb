Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"


    Public Event AddTabooRealizationCanceled As EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) Implements IComplexOption.AddTabooRealizationCanceled
    Public Event RemovingTabooRealization As EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.RemovingTabooRealization
    Public Event AfterRemovingTabooRealization As EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AfterRemovingTabooRealization
    ''' <summary>
    ''' Only this stage of a taboo removal passes undo-aware arguments. The Removing and
    ''' AfterRemoving stages share the plain ModifyingListEventArgs type.
    ''' </summary>
    Public Event RemovedTabooRealization As EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) Implements IComplexOption.RemovedTabooRealization
    Public Event RemoveTabooRealizationCanceled As EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) Implements IComplexOption.RemoveTabooRealizationCanceled
    Public Event ChangingColor As EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Drawing.Color)) Implements IComplexOption.ChangingColor
    Public Event AfterChangingColor As EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Drawing.Color)) Implements IComplexOption.AfterChangingColor
    ''' <summary>
    ''' As with the list events, only the Changed stage of a colour change carries undo-aware
    ''' arguments.
    ''' </summary>
    Public Event ChangedColor As EventHandler(Of IComplexOption, ModifiedValueWithUndoEventArgs(Of Drawing.Color)) Implements IComplexOption.ChangedColor
    Public Event ChangeColorCanceled As EventHandler(Of IComplexOption, ModifyValueCanceledEventArgs(Of Drawing.Color)) Implements IComplexOption.ChangeColorCanceled

#End Region

#Region "Properties"



#End Region


End Class
