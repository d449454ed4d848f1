Option Strict On
Imports Common.Databinding
Imports Common.Events

Partial Public Class Market : Inherits MSCEntity

#Region " Events "

#End Region

End Class
