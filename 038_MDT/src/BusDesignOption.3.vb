Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Databinding

Partial Public Class BusDesignOption
    Inherits BusEntity


End Class
