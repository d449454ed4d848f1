Imports Common


Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Events"


#End Region

#Region "Properties"

#End Region

End Class
