Imports Common.Collections
Imports Common.Events
Imports Common.Identified
Imports Common.Util

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Events"

#End Region

End Class
