' Stores the market's scenario data as three keyed binding lists with undo, declared WithEvents so
' that any part of the partial Market class can handle their events.
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs

Partial Public Class Market
    Inherits MSCEntity

    '************************************ Events *************************************

    '************************************* User Data **************************************
#Region "User Data"

    'Scenario Data ----------------------------------------------------------------------------------
    Private WithEvents myElectricityRates As UIDObservableKeyedBindingListWithUndo(Of ElectricityRate)
    ''' <summary>
    ''' Like the electricity list, this list can be subscribed to through a Handles clause.
    ''' </summary>
    Private WithEvents myDemandRates As UIDObservableKeyedBindingListWithUndo(Of DemandRate)
    ''' <summary>
    ''' Gas prices get their own list of the same keyed type with undo.
    ''' </summary>
    Private WithEvents myNaturalGasPrices As UIDObservableKeyedBindingListWithUndo(Of NaturalGasPrice)

#End Region

End Class
