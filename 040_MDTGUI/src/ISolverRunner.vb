' Contract for hooking a solver's run action onto a toolbar button, unhooking it, and asking
' whether it runs.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Interface ISolverRunner

    Sub AddRunHandler(ByVal tsbRun As ToolStripButton)
    Sub RemoveRunHandler(ByVal tsbRun As ToolStripButton)
    Function IsSolverRunning() As Boolean

End Interface
