' Holds two undoable, keyed, observable binding lists of SolverRunInfo items for the result view
' manager.
Imports Common.Entities
Imports Common.Databinding
Imports Common.Identified
Imports Common.Events
Imports Common.Exceptions
Imports Common.Time
Imports DRANONO.Curves
Imports DRANONO.Numeric

Partial Public Class ResultViewManager
    Inherits Entity

#Region "Events"

#End Region

#Region "Declarations"
    ''' <summary>
    ''' WithEvents lets methods of this class handle this list's events through Handles clauses.
    ''' </summary>
    Private WithEvents mySRIs As New UIDObservableKeyedBindingListWithUndo(Of SolverRunInfo)
    ''' <summary>
    ''' A separate list instance from mySRIs, also created empty when the manager is constructed.
    ''' </summary>
    Private WithEvents mySelSRIs As New UIDObservableKeyedBindingListWithUndo(Of SolverRunInfo)
#End Region

End Class
