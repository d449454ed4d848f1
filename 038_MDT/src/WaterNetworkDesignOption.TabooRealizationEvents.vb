' Declares the design option's four taboo-realization removal events for the IComplexOption
' contract; each passes the sender typed as IComplexOption and list arguments over String items.
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"


    ''' <summary>
    ''' This event and the next share ModifyingListEventArgs(Of String), so one handler signature
    ''' fits both.
    ''' </summary>
    Public Event RemovingTabooRealization As EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.RemovingTabooRealization
    Public Event AfterRemovingTabooRealization As EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AfterRemovingTabooRealization
    ''' <summary>
    ''' Only this event of the four uses ModifiedListWithUndoEventArgs(Of String).
    ''' </summary>
    Public Event RemovedTabooRealization As EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) Implements IComplexOption.RemovedTabooRealization
    Public Event RemoveTabooRealizationCanceled As EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) Implements IComplexOption.RemoveTabooRealizationCanceled

#End Region

#Region "Properties"



#End Region


End Class
