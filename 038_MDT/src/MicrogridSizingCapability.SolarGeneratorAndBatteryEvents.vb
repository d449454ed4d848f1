' Declares the change notifications this MicrogridSizingCapability part exposes for its
' MSCSolarGenerator and MSCBattery lists, and no code here raises them. Each event passes the
' owning MicrogridSizingCapability as sender plus an argument object typed to the affected item.
Option Strict On
Option Explicit On

Imports Common
Imports Common.Events

Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

#Region " Events "
    ''' <summary>
    ''' Shares its argument type with AddBatteryCanceled, differing only in the item type.
    ''' </summary>
    Public Event RemoveSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of MSCSolarGenerator))
    ''' <summary>
    ''' MovingSolarGenerator and AfterMovingSolarGenerator carry the same MovingListItemEventArgs
    ''' type, so one handler signature fits both.
    ''' </summary>
    Public Event MovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovingListItemEventArgs(Of MSCSolarGenerator))
    Public Event AfterMovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovingListItemEventArgs(Of MSCSolarGenerator))
    ''' <summary>
    ''' Only this move event carries the with-undo argument type.
    ''' </summary>
    Public Event MovedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovedListItemWithUndoEventArgs(Of MSCSolarGenerator))
    Public Event MoveSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MoveListItemCanceledEventArgs(Of MSCSolarGenerator))

    ''' <summary>
    ''' Adding and AfterAdding share ModifyingListEventArgs; the same pairing holds for the remove
    ''' events.
    ''' </summary>
    Public Event AddingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCBattery))
    Public Event AfterAddingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCBattery))
    Public Event AddedBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCBattery))
    Public Event AddBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyListCanceledEventArgs(Of MSCBattery))
    Public Event RemovingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCBattery))
    Public Event AfterRemovingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingListEventArgs(Of MSCBattery))
    ''' <summary>
    ''' Uses the same undo-capable argument type as AddedBattery, so one handler signature serves
    ''' both.
    ''' </summary>
    Public Event RemovedBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifiedListWithUndoEventArgs(Of MSCBattery))
#End Region ' Events '

End Class
