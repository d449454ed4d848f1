' Edits one bus of a microgrid in a wizard form. The form shows the bus in a property grid, in a
' one-row FlexGrid and in a list of wizard entries that open sub-forms. All bus switching goes
' through the Bus property setter, whether it comes from the constructor, the previous and next
' buttons, or the move menu. That setter rewires handlers, passes the bus on to child bus forms
' and refreshes every view. Undo, redo and idle hooks re-show the property grid and repaint the
' derived columns. The shared constructor builds the column tooltip text once for all instances.
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Wizard.GUI
Imports Common.Undoing
Imports C1Common
Imports C1Common.FlexGrid
Imports MDT.ACPowerGridModelHelpers
Imports DRANONO.GUI.Controls
Imports MDT.GUI.InputWizard
Imports MDT.MicrogridExtensions

Public Class frmBusWizardMain
	Inherits frmWizardBase

#Region "Class-Level Fields"
	''' <summary>
	''' Raised at the end of every Bus assignment, carrying the previous and the new bus, even when
	''' the two are the same or Nothing.
	''' </summary>
	Public Event SelectedBusChanged(sender As Object, arg As ModifiedValueEventArgs(Of Bus))

	''' <summary>
	''' Shared empty list used as the second source in each grid rebind, and on close as the only
	''' source, which leaves the grid bound to no bus.
	''' </summary>
	Private Shared ReadOnly EMPTY_BUS_SRC As New UIDObservableKeyedBindingList(Of Bus)
	''' <summary>
	''' Column name to tooltip text, filled once by the shared constructor and read by the MouseMove
	''' tooltip handler.
	''' </summary>
	Private Shared ReadOnly BUS_PROP_DESC As IDictionary(Of String, String)

	''' <summary>
	''' Kept in step by the Bus setter: myMicrogrid and mySite are always derived from myBus and are
	''' never set on their own.
	''' </summary>
	Protected WithEvents myBus As Bus
	Protected WithEvents myMicrogrid As Microgrid
	Protected WithEvents mySite As Site

	''' <summary>
	''' Wizard rows filled in and passed to wgInput by LoadInputGridItems; one field per sub-form
	''' the wizard can open.
	''' </summary>
	Private _sectEnt As WizardTreeEntry
	Private _dGenEnt As WizardTreeEntry
	Private _pGenEnt As WizardTreeEntry
	Private _ngGenEnt As WizardTreeEntry
	Private _wGenEnt As WizardTreeEntry
	Private _hGenEnt As WizardTreeEntry
	Private _sGenEnt As WizardTreeEntry

	Private _batEnt As WizardTreeEntry
	Private _upsEnt As WizardTreeEntry
	Private _invEnt As WizardTreeEntry

	''' <summary>
	''' Created in OnLoad on the Notes column and closed in OnFormClosed.
	''' </summary>
	Private _notesBinder As FlexGridNoteEditorTie

	Private _NeedsPropertyListReset As Boolean
#End Region

#Region "Properties"

	Public Overridable Property Bus As Bus
		Get
			Return myBus
		End Get
		Set
			' Handlers are removed from the old bus before the field changes, so the old bus stops
			' reaching this form. Once the field is overwritten, the old reference can no longer
			' be unhooked.
			RemoveBusHandlers()
			Dim oldBus As Bus = myBus
			myBus = Value
			' With a Nothing bus, the microgrid and site become Nothing too, rather than throwing.
			myMicrogrid = myBus?.Microgrid
			mySite = myMicrogrid?.Site

			AddBusHandlers()

			' Child forms of the bus type follow the selected bus, so switching buses here also
			' retargets any sub-form already open.
			For Each cf As Form In MdiChildren
				If TypeOf cf Is MDTBusForm Then
					CType(cf, MDTBusForm).Bus = Value
				End If
			Next

			' The refresh calls after the swap all read myBus and myMicrogrid, so they must come
			' after the fields are updated.
			ManageFormTitle()
			ManageNextBusButton()
			ManagePrevBusButton()
			LoadInputGridItems()
			NeedsErrorCheck = True
			NeedsTaskCheck = True
			' Reset clears the grid before the new object is set. Rebinding then swaps the single
			' FlexGrid row to the new bus.
			ucPropGrid.Reset()
			ucPropGrid.SelectedObject = myBus
			RebindBusPropsGrid()
			RaiseEvent SelectedBusChanged(Me, New ModifiedValueEventArgs(Of Bus)(oldBus, myBus))
		End Set
	End Property
	''' <summary>
	''' This is only a helper variable so when resuming from application being idle
	''' We can check if this property has becomed dirent before resetting the properties grid.
	''' </summary>
	<System.ComponentModel.Browsable(False)>
	Public Property NeedsPropertyListReset As Boolean
		Get
			Return _NeedsPropertyListReset
		End Get
		Set(value As Boolean)
			_NeedsPropertyListReset = value
		End Set
	End Property

#End Region 'Properties

	''' <summary>
	''' The setter at the end runs after InitializeComponent, because it touches controls that the
	''' designer creates.
	''' </summary>
	Sub New(b As Bus, utils As SubformUtilities)
		MyBase.New(utils)
		' Set before anything else, so the first idle pass after showing rebuilds the property
		' grid once.
		NeedsPropertyListReset = True

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.Bus = b
	End Sub

#Region "Event Handlers - Form Base"
	''' <summary>
	''' Manage bindings related to load
	''' </summary>
	Protected Overrides Sub OnLoad(e As EventArgs)
		' Title and buttons were already set in the constructor, but they are set again here once
		' the form is loaded. The grid is first given its default setup, then rebound, then its
		' voltage headers and cells are merged.
		MyBase.OnLoad(e)

		'bind the form title to the bus.
		ManageFormTitle()

		ManagePrevBusButton()
		ManageNextBusButton()

		ucPropGrid.SelectedObject = myBus
		ucPropGrid.ExpandAllGridItems()

		'Initialize row info
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridBusProps, True, True)
		RebindBusPropsGrid()
		UtilFuncs.MergeDownAllHeaderCells(gridBusProps, "RealVoltage", "ReactiveVoltage")
		UtilFuncs.MergeAndFormatVoltageCells(gridBusProps, "RealVoltage", "ReactiveVoltage")
		_notesBinder = New FlexGridNoteEditorTie(gridBusProps, "Notes")
	End Sub

	''' <summary>
	''' Manage bindings that need to be done at  application idle
	''' </summary>
	Protected Overrides Sub OnApplicationIdle(e As EventArgs)
		MyBase.OnApplicationIdle(e)
		' The flag makes the costly property grid rebuild happen at most once per pass of setting
		' it.
		If NeedsPropertyListReset Then
			ResetPropertiesGrid()
			NeedsPropertyListReset = False
		End If
	End Sub

	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)
		' Binding to the empty source detaches the grid from the bus before the handlers and
		' references are dropped.
		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of Bus)(gridBusProps, EMPTY_BUS_SRC, EMPTY_BUS_SRC, Nothing)
		RemoveBusHandlers()
		myBus = Nothing
		myMicrogrid = Nothing
		mySite = Nothing
		_notesBinder.Close()
	End Sub

	Protected Overrides Sub OnChangedInputWizardEntry(wizGrid As WizardGrid, e As ModifiedValueEventArgs(Of WizardTreeEntry))
		MyBase.OnChangedInputWizardEntry(wizGrid, e)
		' Choosing a blank wizard entry opens nothing. Otherwise the sub-form gets this form's
		' undo stack, so its edits share undo history with this form.
		If e.NewValue IsNot Nothing Then
			Dim utils = New SubformUtilities(myUndoStack, Utilities.ChangeSaver, Utilities.ChangeDetector, Nothing, Utilities.UIConfiguration)
			ShowForm(wizGrid, e.NewValue, myBus, Me, utils)
		End If
	End Sub

	Protected Overrides Sub LoadInputGridItems()
		MyBase.LoadInputGridItems()
		' Each call returns the row index where the next entry goes, so the rows appear in the
		' order the calls are made. The True condition keeps every entry. Each tester is built for
		' the current bus, which is why the Bus setter calls this again.
		Dim rowIndx As Integer = 0

		rowIndx = wgInput.AddRemoveEntryIf(True, _sectEnt, "Loads", 1, rowIndx, "MDT.GUI.frmLoadSections;MDT-GUI", frmLoadSections.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _dGenEnt, "Diesel Generators", 1, rowIndx, "MDT.GUI.frmDieselGens;MDT-GUI", frmDieselGens.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _pGenEnt, "Propane Generators", 1, rowIndx, "MDT.GUI.frmPropaneGens;MDT-GUI", frmPropaneGens.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _ngGenEnt, "Natural Gas Generators", 1, rowIndx, "MDT.GUI.frmNatGasGens;MDT-GUI", frmNatGasGens.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _sGenEnt, "Solar Generators", 1, rowIndx, "MDT.GUI.frmSolarGens;MDT-GUI", frmSolarGens.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _wGenEnt, "Wind Generators", 1, rowIndx, "MDT.GUI.frmWindGens;MDT-GUI", frmWindGens.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _hGenEnt, "Hydro Generators", 1, rowIndx, "MDT.GUI.frmHydroGens;MDT-GUI", frmHydroGens.CreateDataTester(myBus))

		rowIndx = wgInput.AddRemoveEntryIf(True, _batEnt, "Batteries", 1, rowIndx, "MDT.GUI.frmBatteries;MDT-GUI", frmBatteries.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _upsEnt, "Uninterruptible Power Supplies", 1, rowIndx, "MDT.GUI.frmUPSs;MDT-GUI", frmUPSs.CreateDataTester(myBus))
		rowIndx = wgInput.AddRemoveEntryIf(True, _invEnt, "Inverters", 1, rowIndx, "MDT.GUI.frmInverters;MDT-GUI", frmInverters.CreateDataTester(myBus))


	End Sub

	''' <summary>
	''' Make sure that the properties grid is reset correctly.
	''' </summary>
	Protected Overrides Sub OnUndoStackChanged(e As EventArgs)
		' Any undo stack change rebuilds the property grid and repaints the fixed and average
		' columns. Their values are derived, so they do not repaint by themselves.
		MyBase.OnUndoStackChanged(e)
		ResetPropertiesGrid()
		PerformColumnInvalidations()
	End Sub

	Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
		MyBase.OnAfterRedo(e)
		' Pending cell edits are committed before the columns are repainted with the redone
		' values.
		gridBusProps.FinishEditing()
		PerformColumnInvalidations()
	End Sub

	Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
		MyBase.OnAfterUndo(e)
		gridBusProps.FinishEditing()
		PerformColumnInvalidations()
	End Sub

	''' <summary>
	''' Updates All the error indicators on the form.
	''' </summary>
	''' <returns>  A combined log of invalid items. </returns>
	Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		' The base log is merged with the errors found on the bus row, so the caller gets one
		' combined log.
		errLog = MyBase.UpdateAllErrorIndicators(errLog)

		Return UpdateRowErrorIndicators(errLog)
	End Function

	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		'Clear the errors/warning on all of the rows.
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridBusProps, True, False)
	End Sub

	Protected Overridable Sub AddBusHandlers()
		If myBus IsNot Nothing Then
			' Both add and remove do nothing when no bus is set, which lets the setter call them
			' around a Nothing value.
			UtilFuncs.AddAllAffiliatedValueEvents(Of frmBusWizardMain, Bus)(myBus, Me)
		End If
	End Sub

	Protected Overridable Sub RemoveBusHandlers()
		If myBus IsNot Nothing Then
			UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmBusWizardMain, Bus)(myBus, Me)
		End If
	End Sub

#End Region ' EventHandlers

#Region "Event Handlers - Headers"

	''' <summary>  Overrides the form title manager to also detect when calls to do it by other forms are made, but skips the argument and calls the other version.
	''' </summary>
	Protected Overrides Function ManageFormTitle(fileName As String, Optional maxWdth As Integer = 150, Optional includeAppTitle As Boolean = True, Optional includeVersion As Boolean = True, Optional allowFullpath As Boolean = True) As String
		' The file name and all formatting options are ignored. The title always comes from the
		' bus, and the text that was set is returned.
		ManageFormTitle()

		Return Me.Text
	End Function

	Protected Overloads Sub ManageFormTitle()
		' Titles are made from the bus type and ID string with the first letter upper-cased. When
		' there is no microgrid, a generic title is used.
		If myMicrogrid Is Nothing Then
			Text = "Edit Bus Properties"
		Else
			Text = ("Edit " & Common.Util.UtilFuncs.FirstCharUpper(myBus.GetTypeAndIDString()))
		End If
	End Sub

	''' <summary>
	''' Manages enabling/diabling/listing properties associated with the next bus button.
	''' </summary>
	Protected Sub ManageNextBusButton()
		' The list is read from the microgrid, so a bus with no microgrid cannot reach this call
		' without an exception.
		Dim busses As IReadOnlyList(Of Bus) = myMicrogrid.Busses
		btnNextBus.Text = "Next Bus"
		If busses.Count = 0 Then 'The bus wasn't in the list of busses and is therefore invalid.
			btnNextBus.Enabled = False
			toolTip.SetToolTip(btnNextBus, Nothing)
		Else
			' The index is found with the unique-identifier comparer. A bus that is not found
			' gives -1. Since -1 is below Count-1, the button is enabled and points at the first
			' bus, labelled "(1 of N)".
			Dim index As Integer = busses.IndexOf(myBus, UniquelyIdentifiedComparer(Of Bus).INSTANCE)
			If index < (busses.Count - 1) Then
				btnNextBus.Enabled = True
				toolTip.SetToolTip(btnNextBus, "Move To: " & busses(index + 1).StringID)
				' Example: with 4 buses and the current bus at index 1, the label reads "Next Bus
				' (3 of 4)" and the tooltip names bus 2.
				btnNextBus.Text &= String.Format(" ({0} of {1})", index + 2, busses.Count)
			Else
				btnNextBus.Enabled = False
				toolTip.SetToolTip(btnNextBus, Nothing)
			End If
		End If
	End Sub

	''' <summary>
	''' Manages enabling/diabling/listing properties associated with the prev bus button.
	''' </summary>
	Protected Sub ManagePrevBusButton()
		Dim busses As IReadOnlyList(Of Bus) = myMicrogrid.Busses
		btnPrevBus.Text = "Previous Bus"
		If busses.Count = 0 Then 'The bus wasn't in the list of busses and is therefore invalid.
			btnPrevBus.Enabled = False
			toolTip.SetToolTip(btnPrevBus, Nothing)
		Else
			Dim index As Integer = busses.IndexOf(myBus, UniquelyIdentifiedComparer(Of Bus).INSTANCE)
			If index > 0 Then
				btnPrevBus.Enabled = True
				toolTip.SetToolTip(btnPrevBus, "Move To: " & busses(index - 1).StringID)
				' The number shown is the 1-based position of the previous bus. With the current
				' bus at index 1 of 4, the label reads "Previous Bus (1 of 4)". The first bus, or
				' a bus that is not found, disables the button.
				btnPrevBus.Text &= String.Format(" ({0} of {1})", index, busses.Count)
			Else
				btnPrevBus.Enabled = False
				toolTip.SetToolTip(btnPrevBus, Nothing)
			End If
		End If
	End Sub

#End Region

#Region "Utility Functions - General"

	''' <summary>
	''' These columns hold derived totals, so undo and redo must repaint them. Each name must match
	''' an existing grid column.
	''' </summary>
	Private Sub PerformColumnInvalidations()
		gridBusProps.Cols("FixedCost").Invalidate()
		gridBusProps.Cols("FixedVolume").Invalidate()
		gridBusProps.Cols("FixedWeight").Invalidate()
		gridBusProps.Cols("AvgFixedLoadCol").Invalidate()
		gridBusProps.Cols("FixedDieselGeneration").Invalidate()
		gridBusProps.Cols("FixedNaturalGasGeneration").Invalidate()
		gridBusProps.Cols("FixedPropaneGeneration").Invalidate()
		gridBusProps.Cols("FixedWindGeneration").Invalidate()
		gridBusProps.Cols("FixedSolarGeneration").Invalidate()
		gridBusProps.Cols("FixedHydroGeneration").Invalidate()

	End Sub

	Private Sub ResetPropertiesGrid()
		' Node expansion is saved first, so rebuilding the grid does not collapse the sections the
		' user had opened.
		Dim ex = ucPropGrid.GetNodeExpansionStates(False, True)
		ucPropGrid.StoredExpansionStates = ex
		Dim b = ucPropGrid.SelectedObject
		' Setting Nothing and then the same object again forces the property grid to re-read every
		' property.
		ucPropGrid.SelectedObject = Nothing
		ucPropGrid.SelectedObject = b
	End Sub

	''' <summary>
	''' Handles Bus.ChangedProp_ForAll events.
	''' </summary>
	Private Sub EntityChangePropEventForAll(Of T)(sender As T, args As UndoPackEventArgs)
		' Passes the event to the shared per-property change handler with the same type argument.
		entity_ChangedProp_ForAll(Of T)(sender, args)
	End Sub

#End Region

#Region "Event Handlers - Other Areas"

	''' <summary>
	''' Updates the error indicators on the rows in the bus properties grid.
	''' </summary>
	''' <returns>  A combined log of invalid items. </returns>
	Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		' ValidateLog ensures there is a log to merge into. Each bound row is then checked with
		' TestBusProps, and the row problems are added to that log.
		Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of Bus)(gridBusProps, Function(e As Bus) TestBusProps(e), True, False))
	End Function

#End Region

#Region "Helper Function"

	Private Function TestBusProps(toTest As Bus) As Log
		' Collects the ID, voltage, priority and notes checks into one log for a single bus row.
		Dim err As Log = New Log()
		err.AddEntry(toTest.CheckStringID())
		toTest.CheckVoltage(err)
		toTest.CheckPriority(err)
		err.AddEntry(toTest.CheckNotes())
		Return err
	End Function

	Private Sub RebindBusPropsGrid()
		' The grid is always bound to an array holding just the current bus, so it has exactly one
		' data row.
		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of Bus)(gridBusProps, New Bus() {myBus}, EMPTY_BUS_SRC, Nothing)
	End Sub

	Private Sub btnPrevBus_Click(sender As Object, e As EventArgs) Handles btnPrevBus.Click
		Dim busses As IKeyedCollectionWithUndo(Of Guid, Bus) = myMicrogrid.Busses
		If busses.Count <> 0 Then
			' A bus that is not found sets the index to Count, so the button moves to the last
			' bus. At index 0 the button does nothing.
			Dim index = busses.IndexOf(myBus)
			If index <> 0 Then
				If index < 0 Then
					index = busses.Count
				End If
				Me.Bus = busses(index - 1)
			End If
		End If
	End Sub

	Private Sub btnNextBus_Click(sender As Object, e As EventArgs) Handles btnNextBus.Click
		Dim busses As IKeyedCollectionWithUndo(Of Guid, Bus) = myMicrogrid.Busses
		If busses.Count <> 0 Then
			Dim index = busses.IndexOf(myBus)
			If index <> (busses.Count - 1) Then
				' A bus that is not found sets the index to -1, so the button moves to the first
				' bus. At the last index the button does nothing.
				If index < 0 Then
					index = -1
				End If
				Me.Bus = busses(index + 1)
			End If

		End If
	End Sub

#End Region

#Region "Menu Handlers"

	Private Sub cmsMoveBus_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsMoveBus.Opening
		' The menu is rebuilt each time it opens, so it lists the microgrid's buses as they are
		' now.
		cmsMoveBus.Items.Clear()
		e.Cancel = False
		For Each b As Bus In myMicrogrid.Busses
			' The check compares references, so only the current bus object itself is left out.
			If b IsNot myBus Then
				Dim Item As New ToolStripMenuItem(b.StringID)
				Item.Tag = b
				' Each item carries its bus in Tag. busItem_Click reads it back and moves to that
				' bus through the Bus setter.
				AddHandler Item.Click, AddressOf busItem_Click
				cmsMoveBus.Items.Add(Item)
			End If
		Next
	End Sub

	Private Sub busItem_Click(sender As Object, args As EventArgs)
		'when one of the busses from this drop down is clicked, move to that bus.
		Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
		If item IsNot Nothing Then
			Dim b As Bus = TryCast(item.Tag, Bus)
			If b IsNot Nothing Then
				Me.Bus = b
			End If
		End If
	End Sub

#End Region

#Region "Grid Handlers - Priority Grid - Appearence"

	Private Sub gridBusProps_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridBusProps.GetUnboundValue
		' The local myBus hides the field and holds the bus bound to the row being drawn.
		Dim myBus As Bus = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Bus)(gridBusProps, e.Row)
		Dim avg As Integer = gridBusProps.Cols("AvgFixedLoadCol").Index
		If (e.Col = avg) Then
			' Only the average load column is unbound. It shows the second value of the bus's
			' FixedLoadValues pair.
			e.Value = myBus.FixedLoadValues.Second
		End If
	End Sub
#End Region

#Region "Grid Handlers - ToolTips"

	Private Sub gridBusProps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridBusProps.MouseMove
		' Column tooltips are looked up in BUS_PROP_DESC by column name as the pointer moves.
		C1Common.UtilFuncs.HandleAllToolTip(gridBusProps, BUS_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
	End Sub

#End Region

#Region "Handlers - Grid Base"

	''' <summary>
	''' Runs once before the first use of the form. It fills the custom tooltips, then adds the
	''' shared entity and voltage column descriptions for "bus".
	''' </summary>
	Shared Sub New()
		Dim dict As Dictionary(Of String, String) = New Dictionary(Of String, String)
		dict.Add(NameOf(Bus.Priority), Bus.PriorityDescription)
		dict.Add("AvgFixedLoadCol", "The time weighted average of all fixed loads on the bus (excluding any loads in complex design options).")
		dict.Add(NameOf(Bus.FixedDieselGeneration), Bus.FixedDieselGenerationDescription)
		dict.Add(NameOf(Bus.FixedNaturalGasGeneration), Bus.FixedNaturalGasGenerationDescription)
		dict.Add(NameOf(Bus.FixedPropaneGeneration), Bus.FixedPropaneGenerationDescription)
		dict.Add(NameOf(Bus.FixedSolarGeneration), Bus.FixedSolarGenerationDescription)
		dict.Add(NameOf(Bus.FixedWindGeneration), Bus.FixedWindGenerationDescription)
		dict.Add(NameOf(Bus.FixedHydroGeneration), Bus.FixedHydroGenerationDescription)
		'Storage
		dict.Add(NameOf(Bus.FixedVolume), Bus.FixedVolumeDescription)
		dict.Add(NameOf(Bus.FixedWeight), Bus.FixedWeightDescription)
		dict.Add(NameOf(Bus.FixedCost), Bus.FixedCostDescription)
		BUS_PROP_DESC = dict
		UtilFuncs.AddEntityColumnDescriptions(BUS_PROP_DESC, "bus")
		UtilFuncs.AddVoltageColumnDescriptions(BUS_PROP_DESC, "bus", Nothing)
	End Sub

#End Region ' Grid Handlers

End Class
