' Lets the user pick one model from the system-of-systems' model list, shown in a grid. On load
' the grid is bound to mySOS.Models, and the finish button is enabled only while exactly one data
' row is selected; double-clicking a data row also dismisses with OK. On close the selection is
' stored in _selModel before the grid is rebound to an empty list, so SelectedModel is meant to be
' read after the form closes. Column sorts are recorded as undoable steps: BeforeSort starts the
' record and AfterSort completes it and pushes it. Row error marks come from each model's
' VerifyUsability.
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Collections
Imports DRANONO.CollectionExtensions
Imports Common.Databinding
Imports Common.Wizard
Imports Common.Undoing
Imports Common.Logging

Public Class frmSOSChooseModel
	Inherits TMOSOSForm

	''' <summary>
	''' Shared empty list, bound to the grid once the form closes and also passed as the second
	''' source to RebindGrid.
	''' </summary>
	Private Shared ReadOnly EMPTY_MOD_SRC As New UIDObservableKeyedBindingList(Of Model)()
	''' <summary>
	''' Tooltip text keyed by grid column name, used by HandleAllToolTip.
	''' </summary>
	Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(1) From{
		{"StringID", "The name of the model."}
	}

	''' <summary>
	''' Created in BeforeSort and finished in AfterSort, where it receives the list's new comparer.
	''' </summary>
	Private _sortUndo As UndoableSort(Of Model)
	Private _selModel As Model

	Private Class MySOSDataTester
		Inherits SOSDataTester

		Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
			Return frmSOSChooseModel.MySOSDataTester.Test(Me.SystemOfSystems)
		End Function

		''' <summary>
		''' Returns a new Log with nothing added, so the whole-system check reports no errors for
		''' this step.
		''' </summary>
		Public Shared Shadows Function Test(ByVal sos As SystemOfSystems) As Log
			Dim rv As New Log()
			Return rv
		End Function
		''' <summary>
		''' Per-row check that UpdateRowErrorIndicators runs on each bound model.
		''' </summary>
		Public Shared Shadows Function Test(ByVal m As Model) As Log
			Return m.VerifyUsability(Nothing)
		End Function

		Public Sub New(sos As SystemOfSystems)
			MyBase.New(sos)
		End Sub
	End Class

	Public Shared Shadows Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
		Return New MySOSDataTester(sos)
	End Function
	Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
		Return CreateSOSDataTester(sos)
	End Function

	Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
		AutosizeFixedColumns(gridModels)
		' Row errors are merged into the log from the base class.
		Return UpdateRowErrorIndicators(errLog)
	End Function
	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		ClearRowErrors(gridModels, True, False)
	End Sub

	''' <summary>
	''' Gets the selected <see cref="Model"/>, or <c>Nothing</c> if none is selected.
	''' </summary>
	Public ReadOnly Property SelectedModel As Model
		Get
			Return _selModel
		End Get
	End Property

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)
		AddHandler gridModels.GridChanged, AddressOf ManageRowIndices
		RebindModelGrid()
		ManageOkButton()

		tsMain.Visible = False
	End Sub
	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		' The selection must be read before rebinding, because once the grid shows the empty list
		' GetSelectedModel can no longer find the chosen row.
		_selModel = GetSelectedModel()
		RebindGrid(gridModels, EMPTY_MOD_SRC, EMPTY_MOD_SRC, Sub(s, evt) modelList_SortApplied(s, evt))
		MyBase.OnFormClosed(e)
	End Sub

	Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		Dim rowLog As Log = UpdateRowErrors(Of Model)(gridModels, AddressOf MySOSDataTester.Test, True, False)
		' With no log passed in, the row log is returned by itself.
		Return If(errLog Is Nothing, rowLog, errLog.Merge(rowLog))
	End Function
	Private Function ManageOkButton() As Boolean
		btnFinish.Enabled = GetSelectedModel() IsNot Nothing
		Return btnFinish.Enabled
	End Function

	Private Function GetModelGridDataSource() As IList(Of Model)
		Return gridModels.DataSource
	End Function

	Private Sub RebindModelGrid()
		RebindGrid(gridModels, mySOS.Models, EMPTY_MOD_SRC, Sub(s, evt) modelList_SortApplied(s, evt))
	End Sub

	Private Sub gridModels_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridModels.MouseDoubleClick
		Dim ht As HitTestInfo = gridModels.HitTest(e.X, e.Y)
		' Rows below Rows.Fixed are header rows, so a double-click there, or past the last row,
		' leaves the form open.
		If ht.Row >= gridModels.Rows.Fixed AndAlso ht.Row < gridModels.Rows.Count Then _
			Dismiss(Windows.Forms.DialogResult.OK)
	End Sub

	Private Sub gridModels_SelChange(sender As Object, e As EventArgs) Handles gridModels.SelChange
		ManageOkButton()
	End Sub

	Private Function GetSelectedModel() As Model
		With gridModels
			Dim row As Integer = .RowSel
			If row < .Rows.Fixed Then Return Nothing
			' A multi-row selection counts as no selection, which keeps the finish button
			' disabled.
			If SelectedRowCount(gridModels, False) <> 1 Then Return Nothing
			Return GetModel(.RowSel)
		End With
	End Function

	Private Function GetModel(ByVal row As Integer) As Model
		Return GetBoundRowItem(Of Model)(gridModels, row)
	End Function

	Private Sub gridModels_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModels.MouseMove
		HandleAllToolTip(gridModels, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
	End Sub

	Private Sub gridModels_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModels.BeforeSort
		' The undo record is made only when the bound list supports ISortable.
		Dim il As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))
		If il Is Nothing Then Return
		_sortUndo = New UndoableSort(Of Model)(il, "Sort models list by """ & gridModels.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
	End Sub
	Private Sub gridModels_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModels.AfterSort
		Dim il As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))
		If il Is Nothing Then Return

		_sortUndo.NewComparer = il.Comparer
		UndoStack.Push(_sortUndo)
	End Sub

	Private Sub modelList_SortApplied(who As ISortable(Of Model), args As EventArgs)
		' Marks the form as needing its checks rerun after the model list is re-sorted.
		Me.NeedsChecks(False, True, True, True) = True
	End Sub


	Protected Sub New()
		InitializeComponent()
	End Sub
	Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, utils As Utilities)
		MyBase.New(sos, parent, utils)
		InitializeComponent()
	End Sub

End Class
