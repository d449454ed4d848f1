Imports MDT.Serialization
Imports MDT.ManagedUnits
Imports MDT.Entities.Controllers
Imports MDT.Entities
Imports Common.Collections
Imports Common.Undoing
Imports Common.Events
Imports Common.Entities.Controllers
Imports Common.Databinding

Partial Public Class ParameterStudyConfig


#Region "Events"

#Region " Power Plant "

#End Region

#Region " U.P.S units "

#End Region

#End Region

End Class
