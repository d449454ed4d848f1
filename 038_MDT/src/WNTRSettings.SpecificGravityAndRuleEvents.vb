' Declares the notification events of WNTRSettings for changing its specific gravity and headloss
' model and for moving or removing water rules. Each event passes the settings instance as a
' strongly typed sender, plus an argument object whose type marks the stage: a pending change, a
' canceled change, or a completed change that carries undo information.
Imports MDT
Imports Common.Databinding
Imports Common.Events

Namespace Global.MDT
    ''' <summary>provides controller settings for the Water Network Tool for Resilience (WNTR)</summary>
    Partial Public Class WNTRSettings : Inherits SiteEntity

#Region "Events"

        ''' <summary>
        ''' Shares its argument type with ChangingSpecificGravity, so handlers receive
        ''' pending-change arguments rather than an undo record.
        ''' </summary>
        Public Event AfterChangingSpecificGravity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

        ''' <summary>
        ''' Uses the same MovingListItemEventArgs as MovingRule, describing a pending move of a
        ''' WaterRule within a list.
        ''' </summary>
        Public Event AfterMovingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, MovingListItemEventArgs(Of WaterRule))

        Public Event AfterRemovingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingListEventArgs(Of WaterRule))

        ''' <summary>
        ''' Unlike the pending-stage events, its arguments carry undo data for the completed change.
        ''' </summary>
        Public Event ChangedSpecificGravity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))

        Public Event ChangeSpecificGravityCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))

        ''' <summary>
        ''' Typed by HeadlossModelEnum, so handlers receive the model as an enumeration value
        ''' instead of a Double.
        ''' </summary>
        Public Event ChangingHeadlossModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of HeadlossModelEnum))

        Public Event ChangingSpecificGravity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

        Public Event MoveRuleCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, MoveListItemCanceledEventArgs(Of WaterRule))

        Public Event MovedRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, MovedListItemWithUndoEventArgs(Of WaterRule))

        Public Event MovingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, MovingListItemEventArgs(Of WaterRule))

        Public Event RemoveRuleCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyListCanceledEventArgs(Of WaterRule))

        Public Event RemovedRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedListWithUndoEventArgs(Of WaterRule))

        Public Event RemovingRule As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingListEventArgs(Of WaterRule))

#End Region

    End Class

End Namespace
