' Declares the contract for a schedule editor that holds an original and a current solution and
' upgrade list, plus a design space, with events raised when the current solution or design space
' changes.
Imports C = Common
Imports uc = DRANONO
Imports uz = DRANONO

Public Interface IScheduleEditorManager
#Region "Events"
 ''' <summary>
 ''' Signifies that the current solution has changed
 ''' </summary>
 Event CurrentSolutionChanged As C.Events.UtilFuncs.EventHandler(Of IScheduleEditorManager, System.EventArgs)

 Event DesignSpaceChanged As C.Events.UtilFuncs.EventHandler(Of IScheduleEditorManager, C.Events.ModifiedValueEventArgs(Of uz.DesignSpace))
#End Region ' Events

 ReadOnly Property OriginalSolution() As uc.SOSUpgradeConfiguration
 ReadOnly Property CurrentSolution() As uc.SOSUpgradeConfiguration

 ''' <summary>
 ''' The original list is typed read-only, while the current list's type allows callers to modify
 ''' it.
 ''' </summary>
 ReadOnly Property OriginalUpgradeList() As C.Collections.IReadOnlyList(Of Double)
 ReadOnly Property CurrentUpgradeList() As C.Collections.IList(Of Double)

 Sub BeginUpgradeListEdit()
 Sub EndUpgradeListEdit()

 ReadOnly Property DesignSpace() As uz.DesignSpace
End Interface ' IScheduleEditorManager
