' Declares typed change-notification events for the headloss model, demand model, demand
' multiplier and viscosity settings. Each handler receives the WNTRSettings instance as sender,
' with arguments typed to the setting's own value type: an enum for the two models and Double for
' the multiplier and viscosity. Separate argument classes mark pending edits, completed edits with
' undo data, and canceled edits.
Imports MDT
Imports Common
Imports Common.Events

Namespace Global.MDT
Partial Public Class WNTRSettings
    Inherits SiteEntity


#Region "Events"

    Public Event AfterChangingHeadlossModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of HeadlossModelEnum))

    ''' <summary>
    ''' Unlike the pending-edit events, the completed change uses the undo-aware argument type.
    ''' </summary>
    Public Event ChangedHeadlossModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of HeadlossModelEnum))

    Public Event ChangeHeadlossModelCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of HeadlossModelEnum))


    Public Event ChangingDemandModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of DemandModelEnum))

    Public Event AfterChangingDemandModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of DemandModelEnum))

    Public Event ChangedDemandModel As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of DemandModelEnum))

    Public Event ChangeDemandModelCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of DemandModelEnum))


    ''' <summary>
    ''' Multiplier events carry Double values, so handlers compare numbers rather than enum members.
    ''' </summary>
    Public Event ChangingDemandMultiplier As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

    Public Event AfterChangingDemandMultiplier As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

    Public Event ChangedDemandMultiplier As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))

    Public Event ChangeDemandMultiplierCanceled As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))


    ''' <summary>
    ''' Viscosity uses the same Double argument typing as the multiplier events.
    ''' </summary>
    Public Event ChangingViscosity As Common.Events.UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

#End Region


End Class

End Namespace
