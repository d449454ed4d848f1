#Region "Imports"

Imports System.ComponentModel.DataAnnotations
Imports System.Diagnostics.CodeAnalysis
Imports System.Text.Json.Serialization
Imports Common.CustomAttributes
Imports Common.Databinding
Imports Common.Events
Imports Common.Reflection
Imports Common.Reflection.DependencyInjection
Imports Common.Structures
Imports Common.Structures.Latex
Imports Common.Time
Imports Common.Util
Imports MDT.Shared.Varying
Imports DRANONO

#End Region

Partial Public Class Microgrid
  Inherits DRANONO.Model


#Region "Events"

#End Region

End Class
