Imports Common.Events
Imports Common.Databinding

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Wind generators changes"

#End Region

#Region "Hydro generators changes"

#End Region

End Class
