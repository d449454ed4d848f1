Imports Common.Events
Imports Common.Databinding
Imports Common.Entities

Partial Public NotInheritable Class Driver
    Inherits Entity

End Class
