Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Util

Partial Public Class Model
	Inherits Entity
	Implements ISOSEntity
	Implements ITimeframeProvider
	Implements IDisposable

#Region "Obviation Suboption Dependencies"

#End Region

End Class
