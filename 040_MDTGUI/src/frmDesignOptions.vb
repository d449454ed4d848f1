' Hosts a design-options editor control for a microgrid. Assignment of the microgrid,
' error-indicator updates and clearing, navigation and subform utilities are each handled by the
' base form first and then passed to the editor. A nested tester checks each design option of the
' microgrid and tags each result with navigation back to that option and its index.
Option Strict On
Imports System.ComponentModel
Imports Common
Imports Common.Logging.GUI
Imports Common.Progress
Imports Common.Util
Imports Common.Wizard.GUI

Public Class frmDesignOptions
	Inherits MDTMicrogridForm

#Region "Data Tester Class"

	''' <summary>
	''' The overload taking a tree manager runs the usability checks; the overload without one runs
	''' the note to-do checks.
	''' </summary>
	Private Class MyDataTester
		Inherits DataTester

		Private ReadOnly _mg As Microgrid

		Public Sub New(mg As Microgrid)
			_mg = mg
		End Sub

		Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Logging.Log
			Return ErrorTest(entry, _mg)
		End Function

		Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Logging.Log
			Dim retLog As New Logging.Log()
			For i As Integer = 0 To mg.DesignOptions.Count - 1
				Dim d As MicrogridDesignOption = mg.DesignOptions(i)
				Dim entryLog As Logging.Log = Test(d)
				Dim nav As New UtilFuncs.ObjectNavigation(d, i)
				' Tagging each option's log with its navigation lets a reported problem lead back
				' to the option at index i before the logs are merged.
				UpdateUserData(entryLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
				retLog.Merge(entryLog)
			Next

			Return retLog
		End Function

		Public Overrides Function TestEntry(entry As WizardTreeEntry) As Logging.Log
			Return TaskTest(entry, _mg)
		End Function

		Public Shared Function Test(mdo As MicrogridDesignOption) As Logging.Log
			Return mdo.VerifyUsability(Nothing)
		End Function

		Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Logging.Log
			Dim retLog As New Logging.Log()
			For i As Integer = 0 To mg.DesignOptions.Count - 1
				Dim d As MicrogridDesignOption = mg.DesignOptions(i)
				Dim entryLog As Logging.Log = TaskTest(d)
				Dim nav As New UtilFuncs.ObjectNavigation(d, i)
				UpdateUserData(entryLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
				retLog.Merge(entryLog)
			Next

			Return retLog
		End Function

		Public Shared Function TaskTest(mdo As MicrogridDesignOption) As Logging.Log
			Return mdo.CheckNotesForToDos(Nothing, True)
		End Function
	End Class

#End Region

	Public Overrides Property Microgrid() As Microgrid
		Get
			Return MyBase.Microgrid
		End Get
		Set
			' Assigning the same instance returns early, so the editor is not given the microgrid
			' again.
			If Value Is myMicrogrid Then Return
			MyBase.Microgrid = Value
			ucEditDesOpts.Microgrid = Value
		End Set
	End Property

	Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
		Return New MyDataTester(mg)
	End Function


	Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Logging.Log = Nothing) As Logging.Log
		' One log is threaded through both calls, so the editor's problems are added to the base
		' form's.
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
		errLog = ucEditDesOpts.UpdateAllErrorIndicators(errLog)
		Return errLog
	End Function

	Private _initSel As Object = Nothing
	Public WriteOnly Property InitialSelection As Object
		Set
			_initSel = Value
		End Set
	End Property

	Public Overrides Function NavigateTo(pData As Object) As Boolean
		' The base form gets the first try. Otherwise the editor is asked, and its result is
		' returned.
		If MyBase.NavigateTo(pData) Then Return True
		Return ucEditDesOpts.NavigateTo(pData)
	End Function

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)
		' Runs after the base load, so the editor gets the form's utilities once loading is done.
		ucEditDesOpts.SubformUtilities = Utilities
	End Sub

	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		ucEditDesOpts.ClearErrorIndicators()
	End Sub

	Public Sub New(mg As Microgrid)
		Me.New(mg, Nothing, Nothing)
		ucEditDesOpts.Microgrid = mg
	End Sub

	Public Sub New(mg As Microgrid, parent As Form, utils As SubformUtilities)
		MyBase.New(mg, parent, utils)
		InitializeComponent()
		ucEditDesOpts.Microgrid = mg
	End Sub

	''' <summary>
	''' The editor has no microgrid until the Microgrid property is set.
	''' </summary>
	Public Sub New()
		InitializeComponent()
	End Sub

End Class
