Imports Common.Logging

Partial Public Class Money
   End Class
