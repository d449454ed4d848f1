Imports Common.Collections
Imports Common.Time

''' <summary>
''' Typed view over IUpgradeMapProvider; each option's map gives the suboption assigned to each date
''' range.
''' </summary>
Public Interface IUpgradeMapProvider(Of OptionT As TechnologyOption, SuboptT As TechnologySuboption, AreaT As TechnologyArea, VariableT As TechnologyVariable)
    Inherits IUpgradeMapProvider
    Function GetUpgradeMap(tecOpt As OptionT) As IReadOnlyDateRangeMap(Of SuboptT)
    Function GetUpgradeMaps() As IReadOnlyDictionary(Of OptionT, IReadOnlyDateRangeMap(Of SuboptT))

    Function GetAllOptions() As IReadOnlyList(Of OptionT)
    Function GetAllAreas() As IReadOnlyList(Of AreaT)

End Interface
