Option Strict Off
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlTypes
Imports System.Linq.Expressions
Imports Common.Entities.Interfaces
Imports Common.Events
Imports Common.Serialization
Imports Common.Time
Imports Common.Util
Imports DRANONO.UI

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Event Definitions"


#Region "MoveNecessitationSubOptionDependency"

#End Region

#Region "ObviationSOSSuboptionDependency"

#End Region


#End Region ' Event Definitions

End Class
