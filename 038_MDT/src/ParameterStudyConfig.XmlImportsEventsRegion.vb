Imports Common.Events
Imports Common.Exceptions
Imports Common.DataManagement
Imports system.xml
Imports mdt_probs = MDT

Partial Public Class ParameterStudyConfig


#Region "Events"


#End Region




End Class
