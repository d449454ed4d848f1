Option Strict On
Option Explicit On
Option Infer On
Imports System.Linq.Expressions
Imports Common.BaseClasses
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.ProOpta
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities.CopyProviders
Imports Common.Progress
Imports Common.XML

Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity
    Implements ITimeframeProvider
    Implements IDisposable

#Region "Events"



#End Region
End Class
