Option Strict Off
Option Explicit On

Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.Util
Imports Common.Databinding
Imports Common.Identified

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region " EVENTS "

#End Region

End Class
