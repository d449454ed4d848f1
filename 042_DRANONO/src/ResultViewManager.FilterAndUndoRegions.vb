Imports Common.Undoing
Imports Common.Util

Partial Public Class ResultViewManager
    Inherits Common.Entities.Entity

#Region "Small filters"

#Region "Selection filters"

#Region "Interface Implementations"

#End Region ' Interface Implementations

#End Region ' Selection filters

#End Region ' Small filters

#Region "Undo actions"

#End Region ' Undo actions

End Class
