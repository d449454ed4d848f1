Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

#Region "Events"

    ''' <summary>
    ''' Occurs when removal of a battery is canceled.
    ''' </summary>
    Public Event RemoveBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyListCanceledEventArgs(Of MSCBattery))

    ''' <summary>
    ''' Occurs before moving a battery.
    ''' </summary>
    Public Event MovingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovingListItemEventArgs(Of MSCBattery))

    ''' <summary>
    ''' Occurs before moving a battery after permission has been received.
    ''' </summary>
    Public Event AfterMovingBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovingListItemEventArgs(Of MSCBattery))

    ''' <summary>
    ''' Occurs after moving a battery.
    ''' </summary>
    Public Event MovedBattery As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MovedListItemWithUndoEventArgs(Of MSCBattery))

    ''' <summary>
    ''' Occurs when moving a battery did not take place or was canceled.
    ''' </summary>
    Public Event MoveBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Databinding.MoveListItemCanceledEventArgs(Of MSCBattery))

    ''' <summary>
    ''' Occurs before changing Def_maxPaybackPeriod.
    ''' </summary>
    Public Event ChangingMaxPaybackPeriod As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Occurs before changing Def_maxPaybackPeriod after permission has been received.
    ''' </summary>
    Public Event AfterChangingMaxPaybackPeriod As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Occurs after changing Def_maxPaybackPeriod.
    ''' </summary>
    Public Event ChangedMaxPaybackPeriod As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Occurs when changing Def_maxPaybackPeriod is canceled.
    ''' </summary>
    Public Event ChangeMaxPaybackPeriodCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Occurs before changing Def_interestRate.
    ''' </summary>
    Public Event ChangingInterestRate As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Occurs before changing Def_interestRate after permission has been received.
    ''' </summary>
    Public Event AfterChangingInterestRate As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyingValueEventArgs(Of Double))

    ''' <summary>
    ''' Occurs after changing Def_interestRate.
    ''' </summary>
    Public Event ChangedInterestRate As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))

    ''' <summary>
    ''' Occurs when changing Def_interestRate is canceled.
    ''' </summary>
    Public Event ChangeInterestRateCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, Common.Events.ModifyValueCanceledEventArgs(Of Double))
#End Region

End Class
