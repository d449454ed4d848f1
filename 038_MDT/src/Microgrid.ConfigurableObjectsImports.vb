Option Strict On
Option Explicit On

Imports Common.Util
Imports Common.Databinding
Imports Common.Databinding.ListExtension
Imports Common.Numeric
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Logging
Imports Common.Events.UtilFuncs
Imports Common.Events
Imports Common.Progress
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports MDT.GlobalConst
Imports MDT.Core
Imports MDT.ConfigurableObjects
Imports System.Data.Common
Imports Common.DataManagement.QueryablePersist
Imports Common.DataManagement
Imports System.ComponentModel.DataAnnotations
Imports Common.Entities
Imports Common.Reflection
Imports Common.Time
Imports DRANONO

Partial Public Class Microgrid
	Inherits Model
	Implements ISiteEntity

#Region "Events"

#End Region 'Events

End Class
