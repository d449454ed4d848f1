Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class Bus
    Inherits Node

#Region "Events"

#End Region

End Class
