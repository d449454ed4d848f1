Imports System.ComponentModel.DataAnnotations
Imports System.Text.Json.Serialization
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Numeric
Imports Common.Undoing
Imports Common.Util
Imports MDT.Controllers

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Events"


#End Region

End Class
