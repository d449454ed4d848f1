Imports System.Xml.Serialization
Imports Common
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Util
Imports Common.Identified
Imports Common.Collections
Imports Common.Entities
Imports Common.Tuples
Imports Common.Databinding
Imports Common.Undoing
Imports Common.TMO_AC.Model
Imports Common.Logging
Imports Common.Time

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Events"
#Region "RemoveInverter"

#End Region
#End Region

#Region "Inverters"
#End Region

#Region "UninterruptiblePowerSupplies"

#End Region
End Class
