Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "PreviousRealizationsInvalidated event"

#End Region

#Region "AddingLoadSection event and AddLoadSection event (private)"

#End Region

#Region "AddLoadSection event (public)"

#Region "AddedLoadSection event (public)"

#End Region

#Region "AddLoadSectionCanceled event (public)"

#End Region

#End Region

#Region "RemovingLoadSection evnet"

#End Region

#Region "AfterRemovingLoadSection event"

#End Region

#Region "RemovedLoadSection event"

#End Region

#Region "RemoveLoadSectionCanceled event"

#End Region

#Region "MovingLoadSection event"

#End Region

#Region "AfterMovingLoadSection event"

#End Region

#Region "MovedLoadSection event"

#End Region

#Region "MoveLoadSectionCanceled event"

#End Region

End Class
