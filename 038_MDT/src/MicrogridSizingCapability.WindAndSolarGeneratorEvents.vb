' Declares events of this partial class about changes to its wind and solar generator lists,
' grouped by list and operation. Every event uses a handler typed with this class as sender and a
' generic argument type bound to the generator class concerned.
Imports Common.Events
Imports Common.Databinding

Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

    Public Event RemoveWindGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of MSCWindGenerator))

    ''' <summary>
    ''' Both events here share one argument type, while the completed-move event below uses an
    ''' undo-capable type.
    ''' </summary>
    Public Event MovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, MovingListItemEventArgs(Of MSCWindGenerator))
    Public Event AfterMovingWindGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, MovingListItemEventArgs(Of MSCWindGenerator))
    Public Event MovedWindGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, MovedListItemWithUndoEventArgs(Of MSCWindGenerator))
    Public Event MoveWindGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, MoveListItemCanceledEventArgs(Of MSCWindGenerator))

    ''' <summary>
    ''' Solar additions follow the same layout: two events share the modifying type, completion
    ''' carries undo-capable arguments, and cancellation uses the canceled type.
    ''' </summary>
    Public Event AddingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCSolarGenerator))
    Public Event AfterAddingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCSolarGenerator))
    Public Event AddedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCSolarGenerator))
    Public Event AddSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of MSCSolarGenerator))

    ''' <summary>
    ''' Removal events reuse the addition argument types, so handlers tell add from remove only by
    ''' which event they subscribed to.
    ''' </summary>
    Public Event RemovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCSolarGenerator))
    Public Event AfterRemovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCSolarGenerator))
    Public Event RemovedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCSolarGenerator))

End Class
