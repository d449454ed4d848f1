Imports System.ComponentModel.DataAnnotations
Imports Common.Entities
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports Common.Events
Imports System.Numerics
Imports TMO.Curves
Imports Common.Collections
Imports Common.Exceptions
Imports CurveCollection = Common.Data.CurveCollectionProvider.CurveCollection
Imports Common.Entities.Annotations

Partial Public Class ResultViewManager
    Inherits Entity


#Region "Events"

#End Region

#Region "Donated Event handlers"

#End Region

End Class
