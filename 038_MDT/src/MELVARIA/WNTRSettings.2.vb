Imports MDT
Imports Common
Imports Common.Events

Namespace Global.MELVARIA
Partial Public Class WNTRSettings
    Inherits SiteEntity


#Region "Events"

    Public Event AfterChangingHeadlossModel As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of HeadlossModelEnum))

    ''' <summary>
    ''' The Changed events carry undo arguments so the applied change can be undone.
    ''' </summary>
    Public Event ChangedHeadlossModel As UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of HeadlossModelEnum))

    ''' <summary>
    ''' The Canceled events report a proposed change that was not applied.
    ''' </summary>
    Public Event ChangeHeadlossModelCanceled As UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of HeadlossModelEnum))


    ''' <summary>
    ''' Raised before the demand model changes, so a handler can validate the proposed value; each
    ''' setting follows the same pattern of Changing, AfterChanging, Changed and Canceled events.
    ''' </summary>
    Public Event ChangingDemandModel As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of DemandModelEnum))

    Public Event AfterChangingDemandModel As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of DemandModelEnum))

    Public Event ChangedDemandModel As UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of DemandModelEnum))

    Public Event ChangeDemandModelCanceled As UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of DemandModelEnum))


    Public Event ChangingDemandMultiplier As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

    Public Event AfterChangingDemandMultiplier As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

    Public Event ChangedDemandMultiplier As UtilFuncs.EventHandler(Of WNTRSettings, ModifiedValueWithUndoEventArgs(Of Double))

    Public Event ChangeDemandMultiplierCanceled As UtilFuncs.EventHandler(Of WNTRSettings, ModifyValueCanceledEventArgs(Of Double))


    Public Event ChangingViscosity As UtilFuncs.EventHandler(Of WNTRSettings, ModifyingValueEventArgs(Of Double))

#End Region


End Class

End Namespace
