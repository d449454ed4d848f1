' Declares a private helper type nested in WaterPump that holds a microgrid ID and a source node
' ID, and reports whether both equal Guid.Empty.
Imports MDT.ModelFuncs
Imports MDT.Universe
Imports Common.Numerics
Imports Common
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Events
Imports Common.Reflection
Imports Common.Tuples
Imports Common.Extensions
Imports Common.Util
Imports Common.Units
Imports Common.Collections
Imports Common.Numeric

''' <summary>
''' A water pump.
''' </summary>
Partial Public Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated

#Region "Helper Functions"

    Private Class ResolveData

        Public Property MicrogridID As Guid

        Public Property SrcNodeID As Guid

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' Both IDs must equal Guid.Empty for this to return True; if either one holds any
                ' other Guid, the result is False.
                Return MicrogridID = Guid.Empty AndAlso SrcNodeID = Guid.Empty
            End Get
        End Property

    End Class

#End Region

End Class
