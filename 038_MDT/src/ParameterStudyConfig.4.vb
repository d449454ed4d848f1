Imports Common.Events
Imports temp_mdt_wsm_dl = Common.DataManagement.WebServiceModel
Imports Common.Exceptions
Imports sdt_a_p = Common.Distributions.Parameters
Imports Common.DataManagement
Imports Common.DataManagement.Serialization
Imports system.xml
Imports gr = Common.DataManagement.GraphicalModel
Imports mdt_probs = MDT
Imports Common.ManagedUnits

Partial Public Class ParameterStudyConfig


#Region "Events"


#End Region




End Class
