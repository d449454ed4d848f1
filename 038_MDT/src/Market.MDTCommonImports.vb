Imports MDT.Common.Databinding
Imports MDT.Common.Events

Partial Public Class Market
    Inherits MSCEntity

End Class
