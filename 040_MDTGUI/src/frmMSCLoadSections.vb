' Partial form class that shows a bus's load sections in a grid and locks most of that grid and
' the load-data control against editing once loaded. A nested tester checks wizard entries for a
' MicrogridSizingCapability: it checks that the capability has loads, then merges in the base bus
' checks. When the bus reports a newly added load section, the form sets its period to one hour,
' marks itself with the indexed setter and records the add on the undo stack.
#Region "Imports"

Imports Common.Events
Imports Common.Wizard.GUI
Imports Common.Logging
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Time
Imports Common.Events.UtilFuncs

#End Region
Partial Public Class frmMSCLoadSections

#Region "Declarations"
	Private Class MyMSCDataTester
		Inherits MyDataTester
		Private ReadOnly _msc As MicrogridSizingCapability

		Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
			Return ErrorTest(entry, _msc)
		End Function

		''' <summary>
		''' The capability's load check writes into the log first, then the base tester's bus
		''' results are merged into that same log.
		''' </summary>
		Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal msc As MicrogridSizingCapability) As Log
			Dim mainLog As New Log
			msc.CheckHasLoads(mainLog)

			mainLog.Merge(MyDataTester.ErrorTest(entry, msc.Bus))

			Return mainLog
		End Function

		''' <summary>
		''' The overload without a manager runs the task test on the bus and skips the capability's
		''' load check.
		''' </summary>
		Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
			Return TaskTest(entry, Me.Bus)
		End Function

		Public Sub New(ByVal msc As MicrogridSizingCapability)
			MyBase.New(msc.Bus)
			_msc = msc
		End Sub

	End Class

	Public Shared Function CreateDataTester(ByVal msc As MicrogridSizingCapability) As IWizardGridEntryTester
		Return New MyMSCDataTester(msc)
	End Function

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)
		If Not DesignMode Then
			gridLoadSects.Cols("StartDay").DataMap = GetEnumDataMap(Of DayTypeEnum)("Name")
			gridLoadSects.Cols("Interval").AllowEditing = False
			gridLoadSects.Cols("IntervalUnits").AllowEditing = False
			gridLoadSects.Cols("Period").AllowEditing = False
			gridLoadSects.Cols("PeriodUnits").AllowEditing = False
			ucLoadData.gridConfig.AllowAddNew = False
			ucLoadData.gridConfig.AllowDelete = False
			ucLoadData.gridConfig.AllowEditing = False
			ucLoadData.gridConfig.Enabled = False
			ucLoadData.DataUnitsLabel = " (kW)"
			gridLoadSects.AllowDelete = False
			gridLoadSects.AllowAddNew = False
		End If
	End Sub

	Private Sub gridLoadSects_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridLoadSects.GetUnboundValue
		Dim rowSect As LoadSection = GetBoundRowItem(Of LoadSection)(gridLoadSects, e.Row)
		Dim avgLoadCol As Integer = gridLoadSects.Cols("AvgLoadCol").Index
		' Only the average-load column is filled here, from the second element of the row
		' section's load values.
		If e.Col = avgLoadCol Then
			e.Value = rowSect.LoadValues.Second
		End If
	End Sub

	Private Sub myBus_AddedLoadSection(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection)) Handles myBus.AddedLoadSection
		' Handlers are detached while Period and PeriodUnits are set and reattached afterward, so
		' the section's handlers don't see these two changes.
		RemoveLoadSectionHandlers(args.Item)
		args.Item.Period = 1
		args.Item.PeriodUnits = TimeAccumulation.Units.Hours
		AddLoadSectionHandlers(args.Item)
		Me(False, True, True, True) = True
		UndoStack.Push(args.UndoPack)
	End Sub

#End Region

#Region "Constructor"

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
	End Sub

	''' <summary>
	''' The base form gets the capability's bus.
	''' </summary>
	Public Sub New(forMSC As MicrogridSizingCapability, parent As Form, utils As SubformUtilities)
		MyBase.New(forMSC.Bus, parent, utils)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

#End Region

End Class
