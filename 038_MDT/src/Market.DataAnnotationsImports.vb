Imports MDT.ClassExtensions
Imports MDT.Utilities
Imports Common
Imports Common.ClassExtensions
Imports Common.Databinding
Imports Common.Events
Imports Common.Structures
Imports System.ComponentModel.DataAnnotations

Partial Public Class Market
    Inherits MSCEntity

#Region " Events "

#End Region ' Events

End Class
