#Region "Imports"
Imports Common.Events
Imports Common.Events.UtilFuncs
#End Region ' Imports 

Partial Public MustInherit Class ResponseFunction
    Inherits Common.Entities.Entity

#Region "Events"

    ' Periodic response data events

    ' Single response data events

    ' UsePeriodResponses events

#End Region ' Events

End Class
