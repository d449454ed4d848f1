' A non-generic view of an upgrade map provider, typed on the base option, suboption and area
' classes so callers need no type arguments. The generic IUpgradeMapProvider interface inherits
' it. Each option maps to a sorted, gapless date-range map of suboptions.
Imports Common.Identified
Imports Common.Time
Imports Common.Collections

''' <summary>
''' Helper interface to help with non-generic-argument 
''' programming constructs (ie type erasure).
''' </summary>
Public Interface IUpgradeMapProvider

    Function GetBaseUpgradeMap(tecOpt As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption)
    Function GetBaseUpgradeMaps() As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption))

    Function GetFullDateRange(subOpt As TechnologySuboption, aroundDR As DateRange) As DateRange
    ''' <summary>
    ''' Each map entry pairs a range with an array of ranges.
    ''' </summary>
    Function GetGroupedTimePeriods() As IReadOnlyDateRangeMap(Of DateRange())


    ReadOnly Property TimeframeProvider() As ITimeframeProvider

    Function GetAllBaseOptions() As IReadOnlyList(Of TechnologyOption)
    Function GetAllBaseAreas() As IReadOnlyList(Of TechnologyArea)

End Interface
