Partial Public Class LowderCurve

End Class
