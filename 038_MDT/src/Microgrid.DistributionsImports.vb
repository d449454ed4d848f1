Imports Common
Imports System.ComponentModel.DataAnnotations
Imports System.Text.Json.Serialization
Imports Common.Events
Imports Common.Databinding
Imports Common.Collections
Imports Common.Entities
Imports Common.Tuples
Imports Common.Units
Imports Common.Serialization
Imports Common.Math.Distributions
Imports Common.Logging
Imports Common.Reflection

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Events"

#End Region

End Class
