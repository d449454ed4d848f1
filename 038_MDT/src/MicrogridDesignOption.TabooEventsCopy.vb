' Declares the events this class exposes through IComplexOption to report changes to a list of
' taboo realization strings. Each event passes the option as sender, together with list-change
' arguments for the string involved.
Imports Common.Events
Imports Common.Databinding

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

#Region "Events"

    Public Event AddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AddingTabooRealization

    Public Event AfterAddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AfterAddingTabooRealization

    ''' <summary>
    ''' Only this event carries ModifiedListWithUndoEventArgs, so its handlers receive undo data
    ''' with the completed addition.
    ''' </summary>
    Public Event AddedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) Implements IComplexOption.AddedTabooRealization

    ''' <summary>
    ''' Handlers get ModifyListCanceledEventArgs rather than ModifyingListEventArgs.
    ''' </summary>
    Public Event AddTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) Implements IComplexOption.AddTabooRealizationCanceled

    Public Event RemovingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.RemovingTabooRealization

#End Region

End Class
