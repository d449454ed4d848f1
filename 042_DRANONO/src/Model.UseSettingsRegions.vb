Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Time
Imports Common.Util
Imports Common.Collections
Imports Common.Reflection
Imports Common.ProOpta
Imports ProOpta = Common.ProOpta
Imports Common.Logging
Imports Common.Identified
Imports System.ComponentModel.DataAnnotations
Imports Common.Exceptions
Imports TMO.OptionDependencies
Imports TMO.TimeUnits
Imports System.Linq.Expressions
Imports Common.Curves
Imports Common.Numeric
Imports Common.Undoing
Imports Common.Databinding
Imports TMO.SubOptionDependencies
Imports Common.Util.Json

Partial Class Model
    Inherits Entity

#Region "Model UserDefinedConstraints Move"

#End Region 'Model UserDefinedConstraints Move

#Region "Model UseTechnologyOptions CRUD"

#End Region 'Model UseTechnologyOptions CRUD

#Region "Model UseTechnologyAreas CRUD"

#End Region 'Model UseTechnologyAreas CRUD

#Region "Model UseSuboptionDependencies CRUD"

#End Region 'Model UseSuboptionDependencies CRUD

#Region "Model TechnologyAreas Add"

#End Region 'Model TechnologyAreas Add

End Class
