Option Strict On
Option Explicit On
Imports System.Math
Imports Common.ExtensionMethods
Imports Common.Databinding.ComponentModel
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Numeric
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Databinding
Imports Common.Collections
Imports Common.Serialization
Imports System.Text.Json.Serialization
Imports Common.Tuples
Imports DI = Common.ExtensionMethods.DictionaryInterface(Of String)

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "Events"

#End Region 'Events


End Class
