Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports DRANONO

Partial Public Class Microgrid
   Inherits DRANONO.Model
   Implements ISiteEntity

End Class
