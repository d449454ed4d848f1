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

    ''' <summary>The upgrades as a dictionary from each upgraded option to its roadmap.</summary>
    ReadOnly Property Upgrades As IReadOnlyDictionary(Of OptionT, IReadOnlyDateRangeMap(Of SuboptT))

    ''' <summary>The roadmap of the given option, or Nothing where it has none.</summary>
    ReadOnly Property Roadmap(ofOpt As OptionT) As IReadOnlyDateRangeMap(Of SuboptT)

End Interface
