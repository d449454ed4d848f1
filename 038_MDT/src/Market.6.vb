Partial Public Class Market
    Inherits MSCEntity

End Class
