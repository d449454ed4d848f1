Imports Common
Imports Common.DateAndTimeFunctions
Imports Common.Events
Imports Common.Units
Imports Common.Collections
Imports Common.Logging
Imports Common.DataManagement
Imports Common.UnitConversion
Imports Common.Events.UtilFuncs
Imports Common.Math

Partial Public Class Market
    Inherits MSCEntity

#Region "Events"

#End Region

End Class
