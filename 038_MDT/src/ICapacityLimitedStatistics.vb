Imports Common.Collections
Imports Common.Exceptions
Imports Common.Extensions
Imports Common.Util
Imports Common.Units.Conversion
Imports Common.Units.Managed

' <summary>
' An interface providing functionality for the storage and computation of statistics
' in the milgrid - specifically, statistics gathering with respect to any UNIT - 
' including SITES, MICROGRIDS, and PRIMARY LOAD NODES - is defined by this
' interface.
' </summary>
Public Interface ICapacityLimitedStatistics

#Region " LOADING "

    ' === SET OVERLOAD STATISTICS ===
    ' assigns appropriate values to the overload statistics above
    ' when reading from external statistics.
    Sub SetOverloadStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)

    ' === SET OVERLOAD PERIOD STATISTICS ===
    ' sets statistics describing the CONTINUOUS PERIOD DURATIONS (in hours) OF GRID OVERLOAD
    ' assigns appropriate values to the overload periods above
    ' when reading from external statistics.
    Sub SetOverloadPeriodStatistics(min As Double, max As Double, sum As Double, count As ULong, variance As Double)

#End Region

    ' === OVERLOAD STATISTICS ===
    ' STATISTICS over total power served during periods when the grid is over capacity.
    ReadOnly Property Overload As MinMaxWMeanMoment

    ' === OVERLOAD PERIODS ===
    ' STATISTICS over sets if simultaneous grid and task overload power overage.
    ReadOnly Property OverloadPeriods As MinMaxMeanMoment

    ' === HASCAPACITYVIOLATIONS ===
    ' returns true if at any point in data set the capacity overload is non-zero; I.E. if any 
    ' capacity violation occurred.
    ReadOnly Property HasCapacityOverloads As Boolean

    ' === LOAD UNRELIABLE COMPLETION PROPERTY ENTTIES ===
    ' loads properties into the given property entry for unreliable-service
    ' specific entries - resides in this interface for entities which
    ' have statistics owned by some other entity but which wish to/must 
    ' save to their owners' file structures.
    Sub LoadCapacityLimitedStatProperties(puStats As PowerUtilityStatistics, pe As PropertyEntry)

    ''' <summary>The histogram of the time intervals of overload.</summary>
    Property OverloadHistogram As HistogramStat
    ''' <summary>A text report of the overload statistics.</summary>
    ReadOnly Property OverloadReport(Optional inHTML As Boolean = True) As String
    ReadOnly Property OverloadReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String

End Interface
