' Owned entities that report whether they are present for a given upgrade configuration and date
' range.
Imports Common.Entities

Public Interface IIsPresentInSolution
    Inherits IEntity
    Inherits IOwned

    Function IsPresent(inConfig As SOSUpgradeConfiguration, inDr As DateRange) As Boolean

End Interface
