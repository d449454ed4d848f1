Imports Common.Events
Imports Common.Databinding

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"

#End Region

End Class
