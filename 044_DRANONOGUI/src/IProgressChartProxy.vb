' Contract for a string-identified proxy that shows a progress chart form under an MDI parent,
' hides it or detaches. It raises events, with itself as sender, when the form is shown or closed.
#Region "Imports"

Imports Common.Application.GUI
Imports Common.Events
Imports Common.Identified
Imports System.Windows.Forms

#End Region 'Imports

Public Interface IProgressChartProxy : Inherits IStringIdentified
	
#Region "Events"

	Event FormClosed As Common.Events.UtilFuncs.EventHandler(Of IProgressChartProxy, FormClosedEventArgs)

	Event FormShown As Common.Events.UtilFuncs.EventHandler(Of IProgressChartProxy, EventArgs)

#End Region 'Events

#Region "Methods and Functions"

	Function ShowChart(mdiParent As Form) As Form

	Sub HideChart()

	Sub Detach()

#End Region 'Methods and Functions

#Region "Properties"

	ReadOnly Property ChartForm As Form

	ReadOnly Property InitiallyVisible As Boolean

#End Region 'Properties

End Interface
