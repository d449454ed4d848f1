Imports Common
Imports Common.Entities
Imports Common.Events

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "Events"

#End Region 'Events

End Class
