Imports Common.Databinding
Imports Common.Events

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

End Class
