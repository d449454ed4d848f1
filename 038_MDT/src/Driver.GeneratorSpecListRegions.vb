#Region "Imports"

Imports Common.Collections
Imports Common.Entities
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Undoing
Imports Common.Util

#End Region

Partial Public NotInheritable Class Driver
	Inherits Common.Entities.Entity

#Region "Events"

#Region "Natural Gas Generator Specification List"

#End Region

#Region "Propane Generator List"

#End Region

#End Region

End Class
