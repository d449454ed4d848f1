Imports Common.Logging
Imports MDT.WaterManagement

Partial Public Class FlatLifeCycleBilling
End Class
