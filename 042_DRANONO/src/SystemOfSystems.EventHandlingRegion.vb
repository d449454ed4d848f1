Imports Common
Imports Common.Databinding
Imports Common.Events

Partial Public Class SystemOfSystems
  Inherits StructureNode
#Region "Eventhandling"


#End Region

End Class
