Imports Common
Imports DRANONO

Imports Common.Databinding
Imports Common.Events

Partial Public Class Microgrid
	Inherits Model
	Implements ISiteEntity


#Region "Events"





#End Region ' Events

End Class
