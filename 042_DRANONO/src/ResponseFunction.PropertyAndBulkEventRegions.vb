Imports DRANONO.ResponseFunction
Imports System.Text.Json.Serialization
Imports JSON = System.Text.Json.JsonSerializer
Imports System.ComponentModel.DataAnnotations
Imports DRANONO.WINS.Econ
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public MustInherit Class ResponseFunction
    Inherits Entity

#Region "Events"

#Region "Property"

#End Region ' Property

#Region "Bulk"

#End Region ' Bulk

#End Region ' Events
End Class
