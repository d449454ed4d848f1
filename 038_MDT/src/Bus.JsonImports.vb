Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Common.Entities
Imports Common.Events
Imports Common.Events.Extensions
Imports Common.Events.UtilFuncs
Imports Common.Databinding
Imports Common.Serialization
Imports Common.Tuples
Imports MDT.ExtensionMethods
Imports Common.ExtensionMethods
Imports MDT.Tools

Partial Public Class Bus
  Inherits Node

#Region "Events"

#End Region

End Class
