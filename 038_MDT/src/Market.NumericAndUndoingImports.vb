Imports Common.Databinding
Imports Common.Events
Imports Common.Numeric
Imports Common.Undoing


Partial Public Class Market
    Inherits MSCEntity

End Class
