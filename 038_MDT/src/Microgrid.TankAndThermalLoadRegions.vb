Imports System.Collections.ObjectModel
Imports System.Text.Json.Serialization
Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity
#Region "Events"

#Region "Property: PropaneTanks"

#End Region 'Property: PropaneTanks

#Region "Property: ThermalLoads"


#End Region 'Property: ThermalLoads

#Region "Property: ThermalLoadSchedules"
#End Region 'Property: ThermalLoadSchedules

#End Region 'Events

#Region "Property: ThermalLoads"

#End Region 'Property: ThermalLoads

#Region "Property: ThermalLoadSchedules"
#End Region 'Property: ThermalLoadSchedules

End Class
