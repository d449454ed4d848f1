Imports DRANONO.Common
Imports DRANONO.Common.Entities
Imports DRANONO.Common.Events

Partial Public Class ResultViewManager
	Inherits Entity

#Region "events"


#End Region

End Class
