Option Strict On

Imports Common.Events

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Events"

#End Region

End Class
