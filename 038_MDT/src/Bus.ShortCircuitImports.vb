#Region "Imports"

Imports System.Xml.Serialization
Imports Common.Events.UtilFuncs
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities
Imports Common.Identified
Imports Common.Collections
Imports Common.Scenarios
Imports Common.Logging
Imports Common.Events
Imports MDT.ShortCircuit.Results

#End Region

#Region "Partial class body"

Partial Public Class Bus
    Inherits Node

#Region "Events"

#End Region

End Class

#End Region
