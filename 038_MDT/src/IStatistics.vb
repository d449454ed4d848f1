Imports Common
Imports System.Runtime.Serialization

''' <summary>
''' The basis for implementing either MDT_AC simulation-run-based statistics or seed-combined-based statistics
''' </summary>
''' <remarks></remarks>
Public Interface IStatistics
    Inherits ISerializable

    ''' <summary>
    ''' Takes both systems, so the caller must know which system the stored values are currently
    ''' in.
    ''' </summary>
    Sub ConvertAllResultUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System)

End Interface
