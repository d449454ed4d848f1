#Region "Imports"

Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Events
Imports Common.Databinding
#End Region

Partial Public Class Microgrid
    Inherits DRANONO.Model

#Region "Events"



#End Region

End Class
