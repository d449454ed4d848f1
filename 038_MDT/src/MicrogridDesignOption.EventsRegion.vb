Imports Common.Databinding
Imports Common.Events

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

#Region "EVENTS"

#End Region ' EVENTS

End Class
