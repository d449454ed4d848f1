Imports Common.Util
Imports Common.Events
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions

Partial Public Class Bus
    Inherits Node

#Region " Events "

#End Region

End Class
