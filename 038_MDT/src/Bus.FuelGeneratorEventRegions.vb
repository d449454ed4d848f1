Imports MDT.SimulationFunctions

Imports Common
Imports Common.Databinding
Imports Common.Reflection
Imports Common.Util

Imports Events.ListExtensions
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing
Imports Common.Logging
Imports Common.Serialization
Imports Common.Progress

Imports MDT.ElementModification
Imports Common.Extensions.LINQ
Imports Common.Extensions.BusStationType
Imports Common.Extensions.DataRow

Imports TMO.Numerical.RootFinding
Imports MDT.NaturalGasSimulation

Partial Public Class Bus
    Inherits Node

#Region "Events"

#Region "NaturalGasGenerator"

#End Region

#Region "PropaneGenerator"

#End Region

#End Region

End Class
