Imports Common.Databinding
Imports Common.Events
Imports Common.ExceptionManagement
Imports Common.Structures
Imports Common.Util

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

End Class
