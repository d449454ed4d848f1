Imports System.Xml.Serialization
Imports Common
Imports Common.Data.Entity
Imports Common.Events
Imports Common.Serialization
Imports Common.Forked
Imports Common.Time
Imports Common.Units


Partial Public Class ParameterStudyConfig


#Region "Events"


#End Region

End Class
