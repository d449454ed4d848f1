Imports Common.Events
Imports Common.Collections
Imports Common.Time
Imports Common.Databinding
Imports Common.Logging
Imports Common.Entities
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.Identified
Imports System.ComponentModel.DataAnnotations
Imports Common.Util
Imports System.Runtime.CompilerServices


Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity
    Implements ITimeframeProvider
    Implements IDisposable

#Region "Properties and lists"

#End Region 'Properties and lists

End Class
