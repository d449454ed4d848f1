Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "HydroGeneratorSpec"

#End Region

End Class
