Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public Class Model
	Inherits Entity
	Implements ISOSEntity
	Implements ITimeframeProvider
	Implements IDisposable

#Region "Constraint Classes"

#End Region

End Class
