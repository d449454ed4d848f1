Option Strict On


Imports Common.Collections
Imports Common.Events
Imports Common.Util
Imports Common.Logging
Imports Common.Time

Imports TMO.Errors
Imports TMO.Errors.Assert
Imports TMO.CollectionsMod
Imports TMO.CollectionsMod.Collections
Imports TMO.Scenario
Imports TMO.Scenario.Util
Imports TMO.TimeMod
Imports TMO.LoggingMod
Imports TMO.UI.Framework.LogicObjects
Imports Common.Databinding


Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Events"





#End Region

End Class
