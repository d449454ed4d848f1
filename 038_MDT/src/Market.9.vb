Partial Public Class Market
    Inherits MSCEntity

#Region "Events"



#End Region


End Class
