Imports System.Text.Json.Serialization
Imports Common
Imports Common.Databinding
Imports Common.DotNumerics
Imports Common.Events
Imports Common.Structures
Imports Optimization
Imports MDT.ComponentCategories
Imports MDT.Constants
Imports MDT.ConvergerParams
Imports MDT.ReliabilityCalculation
Imports MDT.ScenarioGroup
Imports MDT.Structures.MarketPrices
Imports MDT.Utilities


Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

End Class
