Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Time
Imports DRANONO.Entities
Imports DRANONO.Time

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Properties"

#Region "Option Inputs"


#End Region
#End Region

End Class
