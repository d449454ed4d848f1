Imports Common.Events

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"

    ' node

    ' switch

#End Region

End Class
