' Holds the manager's selection and filter state in four undo-capable observable lists, declared
' WithEvents so the class can handle their events through Handles clauses.
Imports Common
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Extensions
Imports Common.Identifier
Imports Common.Progress
Imports Common.Undoing
Imports Common.Util
Imports Common.Numeric

Partial Public Class ResultViewManager
  Inherits Entity

#Region " disconnected observable lists "

  ''' <summary>
  ''' Unlike the other three lists, this one is not created at declaration, so it stays Nothing
  ''' until something assigns it.
  ''' </summary>
  Private WithEvents mySelTimePers As ObservableBindingListWithUndo(Of DateRange)

  Private WithEvents mySelStructures As New UIDObservableKeyedBindingListWithUndo(Of IEntity)

  Private WithEvents myVisFilters As New UIDObservableKeyedBindingListWithUndo(Of ISolutionFilter)

  Private WithEvents mySelFilters As New UIDObservableKeyedBindingListWithUndo(Of ISolutionFilter)

#End Region ' disconnected observable lists

End Class
