Imports MDT.BusCB
Imports Common.Events
Imports Common.Databinding
Imports Common.Util
Imports Common.Entities
Imports Common.DataManagement
Imports Common.Collections
Imports System.Xml.Serialization
Imports Common.Identified
Imports System.Numerics
Imports Common.Util.Tuples
Imports Common.Undoing
Imports Common.Serialization
Imports System.Text.Json.Serialization
Imports Common.Logging
Imports System.ComponentModel.DataAnnotations
Imports System.Text.Json

Partial Public Class BusDesignOption
    Inherits BusEntity



#Region " Battery "

#End Region


End Class
