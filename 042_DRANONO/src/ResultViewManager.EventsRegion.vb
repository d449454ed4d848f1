Imports Common
Imports Common.Entities
Imports Common.Events

Partial Public Class ResultViewManager
	Inherits Entity

#Region "events"


#End Region

End Class
