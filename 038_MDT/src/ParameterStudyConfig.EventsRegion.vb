Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class ParameterStudyConfig

#Region "Events"

#End Region

End Class
