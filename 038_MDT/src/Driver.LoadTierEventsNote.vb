Imports System.Math
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.Util
Imports Common.DataManagement
Imports Common.Logging
Imports Common.Identified
Imports Common.Collections
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Events
Imports Common.Serialization
Imports MDT.Tuples
Imports DRANONO

Partial Public NotInheritable Class Driver
    Inherits Entity
    
#Region "Events"

    'Added all of the events above to fix the problem with adding both load tiers and PVlines when there is a default case in MAT-DAT

#End Region

End Class
