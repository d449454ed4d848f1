Imports Common.Events
Imports Common.Databinding

Partial Public Class BusDesignOption
    Inherits BusEntity

End Class
