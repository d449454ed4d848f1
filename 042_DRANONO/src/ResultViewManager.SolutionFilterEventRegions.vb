Imports System.Numerics
Imports System.ComponentModel.DataAnnotations
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Databinding


Partial Public Class ResultViewManager
    Inherits Entity

#Region "ISolutionFilter MoveListItemCanceled Event"

#End Region 'SolutionFilter MoveListItemCanceled Event

#Region "SelectionFilter Updated Event"

#End Region 'SelectionFilter Updated Event

#Region "ISolutionFilter AddingListItem Event"

#End Region 'SolutionFilter AddingListItem Event

#Region "ISolutionFilter AfterAddingListItem Event"

#End Region 'SolutionFilter AfterAddingListItem Event

#Region "ISolutionFilter AddedListItem Event"

#End Region 'SolutionFilter AddedListItem Event

#Region "ISolutionFilter AddItemCanceled Event"

#End Region 'SolutionFilter AddItemCanceled Event

#Region "ISolutionFilter RemovingListItem Event"

#End Region 'SolutionFilter RemovingListItem Event

#Region "ISolutionFilter AfterRemovingListItem Event"

#End Region 'SolutionFilter AfterRemovingListItem Event

#Region "ISolutionFilter RemovedListItem Event"

#End Region 'SolutionFilter RemovedListItem Event

#Region "ISolutionFilter RemoveItemCanceled Event"

#End Region 'SolutionFilter RemoveItemCanceled Event

#Region "ISolutionFilter MovingListItem Event"

#End Region 'SolutionFilter MovingListItem Event

#Region "ISolutionFilter AfterMovingListItem Event"

#End Region 'SolutionFilter AfterMovingListItem Event

End Class
