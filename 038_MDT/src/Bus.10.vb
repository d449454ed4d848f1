Imports Common.Events
Imports Common.Databinding

Partial Public Class Bus
    Inherits Node

End Class
