' Builds and manages the runtime user interface of the main MDT form: on load it adds menus,
' buttons and status items, and arranges the input area into a sizing tab and an islanded tab. It
' fills the islanded input grid with header and editor-form entries, with each loader handing the
' next row index to the one after it. Input checking wraps the base check with a marquee progress
' bar and per-microgrid path cache handling, and in-progress run rows in the progress grid can be
' re-checked. The analysis mode is changed by selecting a tab, and closing the form detaches it
' from the shared driver and stops the backup timer.
Option Strict On
Option Explicit On
Option Infer Off

Imports DRANONO.MDT

Imports Common
Imports Common.Databinding
Imports Common.Events.UtilFuncs
Imports Common.Util
Imports Common.Wizard.GUI
Imports Common.Logging
Imports Common.Windows.Forms
Imports Common.Undoing
Imports Common.Undoing.GUI
Imports Common.CustomSavedData
Imports Common.TreeToolStrip.GUI
Imports Common.GridToolStrip.GUI
Imports C1.Win.C1FlexGrid

Imports MDT.GUI.Managers

Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.Managers

Partial Public Class frmMDT
	Inherits frmNavBaseWithTasks

#Region "frmMDt"

#Region "Constants"

#End Region 'Constants

#Region "Fields"

	''' <summary>
	''' The current site.
	''' </summary>
	Private WithEvents mySite As Site
#End Region 'Fields

#Region "Properties"

	''' <summary>
	''' Added to the end of the View menu, after a new separator, in OnLoad.
	''' </summary>
	Protected Friend WithEvents itemViewLogMsgReg As ToolStripMenuItem
	Protected Friend WithEvents tsItemEditSpecs As ToolStripButton
	Protected Friend WithEvents itemEditSpecs As ToolStripMenuItem

	''' <summary>
	''' Inserted as the fourth top-level item of the main menu in OnLoad, with these result items
	''' beneath it in groups split by separators.
	''' </summary>
	Protected Friend WithEvents tsMenuResults As ToolStripMenuItem
	Protected Friend WithEvents itemResultsSaveSelected As ToolStripMenuItem
	Protected Friend WithEvents itemResultsLoadPrev As ToolStripMenuItem
	Protected Friend WithEvents itemResultsRemoveSelected As ToolStripMenuItem
	Protected Friend WithEvents itemResultsSelectAll As ToolStripMenuItem
	Protected Friend WithEvents itemResultsClear As ToolStripMenuItem

	''' <summary>
	''' The manager that keeps track and saves changes to files.
	''' </summary>
	Protected WithEvents myChangeSaver As DRANONO.GUI.TMOForm.IChangeSaver
	''' <summary>
	''' The manager that keeps track of changes to object made after loading the file.
	''' </summary>
	Protected WithEvents myChangeDetector As DRANONO.GUI.TMOForm.IChangeDetector

#End Region 'Properties

#End Region 'frmMDt

	''' <summary>
	''' The object used to evaluate the PRMs.
	''' </summary>
	Private WithEvents myPRMEvaler As MDT.PRM.PRMEvaluator

	Protected Property IsParamStudyAnalysis As Boolean

#Region "Methods"

	''' <summary>
	''' Filled into nbpInput in OnLoad with the sizing page first and the islanded page second, so
	''' index 1 is the islanded page.
	''' </summary>
	Private WithEvents tcMode As C1.Win.C1Command.C1DockingTab
	Private WithEvents tpSizing As C1.Win.C1Command.C1DockingTabPage
	Private WithEvents tpIslanded As C1.Win.C1Command.C1DockingTabPage
	''' <summary>
	''' Docked to fill the sizing page and registered as a wizard grid in OnLoad; its row styles 0
	''' and 1 give the header and entry fonts.
	''' </summary>
	Private WithEvents wgSizingInput As WizardGrid

	Protected Friend WithEvents itemFileImport As ToolStripMenuItem
	Protected Friend WithEvents itemFileExport As ToolStripMenuItem

	''' <summary>
	''' Delegates wholly to the change detector, so it reports changes made since the file was
	''' loaded.
	''' </summary>
	Public ReadOnly Property NeedsFileSave() As Boolean
		Get
			Return myChangeDetector.HasChanges()
		End Get
	End Property

	''' <summary>
	''' Gets the state of the UI for this instance of MDT.
	''' </summary>
	Public ReadOnly Property UIConfiguration() As CustomSavedData
		Get
			Return _uiConfig
		End Get
	End Property

	''' <summary>
	''' Re-checks each in-progress run record, stores the resulting log on the record's first row
	''' and shows the log's 13 by 13 icon in column 0 of the progress grid.
	''' </summary>
	Public Sub UpdateRunRecordRowErrors()
		For Each item As InProgressRunRecord In _inProgRunRecords
			Dim errLog As Log = CheckRunRecordInputs(item, Nothing)
			Dim row As Row = item.RowRange.First

			' In sizing mode a record may have no row yet, so it is passed over without a row
			' error.
			If (AnalysisMode = Driver.AnalysisTypeEnum.SIZING AndAlso row Is Nothing) Then Continue For

			row.UserData = errLog
			Me.gridProgressView.SetCellImage(row.Index, 0, errLog.IconImage(13, 13))
		Next
	End Sub

	''' <summary>
	''' Wraps the base input check; before it, every microgrid resets its default path cache, and
	''' the first value of each reset result is kept per microgrid.
	''' </summary>
	Public Overrides Function CheckAllInput(Optional errLog As Log = Nothing) As Log
		' HACK ignore already checked microgrids for path caching purposes because they will have already been cached
		Dim checkedDict As New UIDDictionary(Of Microgrid, Boolean)(Driver.INSTANCE.Site.Microgrids.Count)
		For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
			checkedDict.Add(mg, mg.ResetDefaultPathCache(True).First)
		Next

		' The bar runs as a marquee during the base check, and its earlier style and an empty
		' status text are put back afterwards.
		Dim oldStyle As ProgressBarStyle = sspbProgress.Style
		sslStatusDat.Text = "Checking Input"
		sspbProgress.Style = ProgressBarStyle.Marquee
		errLog = MyBase.CheckAllInput(errLog)
		sspbProgress.Style = oldStyle
		sslStatusDat.Text = String.Empty

		ManageEditSpecButtonImage() ' update the edit spec button to reflect if there are any errors

		' Only microgrids whose reset flag was true have their cache cleared; the others keep the
		' cache built during the check.
		For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
			If (checkedDict(mg)) Then mg.ClearDefaultPathCache()
		Next

		' This returns the log produced by the base check.
		Return errLog
	End Function

	''' <summary>
	''' The getter reads AnalysisType, while the setter only selects a tab: Islanded selects the
	''' islanded page and any other value selects the sizing page.
	''' </summary>
	Public Property AnalysisMode() As Driver.AnalysisTypeEnum
		Get
			Return AnalysisType
		End Get
		Set(ByVal value As Driver.AnalysisTypeEnum)
			tcMode.SelectedTab = If(value = Driver.AnalysisTypeEnum.Islanded, tpIslanded, tpSizing)
		End Set
	End Property

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

		' temporary hardcoded setting for auto-load
		My.Settings.ShowFileLoadErrors = True

		' The base load and the setting above still run in the designer; everything after this
		' runs only at runtime.
		If Me.DesignMode Then Exit Sub

		' Under Mono the top tool strip panel keeps the height of one row, which hides the solver's
		' Run, Pause and Stop bar in its second row; the panel is given the height of its rows.
		tspTop.AutoSize = False
		tspTop.Height = tspTop.Controls.Cast(Of Control)().Max(Function(c) c.Bottom)

		AddHandler Me.gridResultView.MouseDown, AddressOf ManageRightClickSelection
		AddHandler Me.gridProgressView.MouseDown, AddressOf ManageRightClickSelection

		' Typing the column as Bitmap lets the legend grid show its icon values as images.
		Dim bitCol As RowCol = Me.legMain.Cols!IconImage
		bitCol.DataType = GetType(Bitmap)

		Me.tsMenuView.DropDownItems.Add("-")
		Me.tsMenuView.DropDownItems.Add(itemViewLogMsgReg)


		AddHandler Driver.INSTANCE.ChangedSolver, AddressOf driver_ChangedSolver

		' Both split buttons must be UndoRedoSplitButton instances, or these casts throw.
		CType(tsbSplitUndo, UndoRedoSplitButton).UndoRedoList.ShowTooltipOnUndoPacks = True
		CType(tsbSplitRedo, UndoRedoSplitButton).UndoRedoList.ShowTooltipOnUndoPacks = True

		Me.tsMenuEdit.DropDownItems.AddRange(New ToolStripItem() {New ToolStripSeparator(), itemEditSpecs})

		' Two past the undo button. Both inserts use the same index, so the separator ends up
		' before the Edit Specs button; with undo at 4, the separator lands at 6 and the button at
		' 7.
		Dim buttonIndex As Integer = Me.tsMain.Items.IndexOf(Me.tsbSplitUndo) + 2
		Me.tsItemEditSpecs.Image = My.Resources.SpecEditClear
		Me.tsMain.Items.Insert(buttonIndex, Me.tsItemEditSpecs)
		Me.tsMain.Items.Insert(buttonIndex, New ToolStripSeparator())
		Me.tsItemEditSpecs.ToolTipText = "Edit All Specifications"

		Me.msMain.Items.Insert(3, tsMenuResults)
		With Me.tsMenuResults.DropDownItems
			.Add(itemResultsSaveSelected)
			.Add(itemResultsLoadPrev)
			.Add(itemResultsRemoveSelected)
			.Add("-")
			.Add(itemResultsSelectAll)
			.Add("-")
			.Add(itemResultsClear)
		End With

		Dim tslVersion As New ToolStripLabel("tslVersion") With {.Text = "Version " & My.Application.Info.Version.ToString, .Alignment = ToolStripItemAlignment.Right}
		Me.msMain.Items.Add(tslVersion)

		' The status items are added in this order: the elapsed time, evaluations and space size
		' labels each sit next to their value.
		Me.ssMain.Items.AddRange(New ToolStripItem() {Me.sslStatus, Me.sslStatusDat, Me.sspbProgress, Me.sslElapsed, Me.sslElapsedDat, Me.sslEvals, Me.sslEvalsDat, Me.sslSpaceSize, Me.sslSpaceSizeDat})

		ManageAllButtons()

		Me.tsbEditCopy.Visible = False
		Me.tsbEditCut.Visible = False
		Me.tsbEditPaste.Visible = False
		Me.tssEditItems.Visible = False

		Me.itemFilePrint.Visible = False
		Me.itemFilePrintPreview.Visible = False
		Me.itemFilePrintSetup.Visible = False
		Me.tssAbovePrint.Visible = False

		' prevent inadvertant conflicts between save and save as
		Me.tsbFileSave.Enabled = True

		Me.itemHelpContents.Enabled = False
		Me.itemHelpIndex.Enabled = False
		Me.itemHelpSearch.Enabled = False
		Me.tsbFilePrint.Visible = False
		ManageFormTitle()

		With Me.tsMenuFile.DropDownItems
			' The separator goes just after Print, and Import two past Print. Export is inserted
			' two past Import, so the item that followed Print lies between them; with Print at 5,
			' that gives separator 6, Import 7, the moved item 8 and Export 9.
			Dim printIndex As Integer = .IndexOf(Me.itemFilePrint)
			.Insert(printIndex + 1, New ToolStripSeparator())

			Dim ioIndex As Integer = printIndex + 2

			.Insert(ioIndex, Me.itemFileImport)
			.Insert(ioIndex + 2, Me.itemFileExport)
		End With

		' Only the first command-line argument is loaded as a file, and this happens before the
		' input tabs are built.
		Dim args As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
		If (args.Count > 0) Then
			LoadFile(args(0))
		End If

		tcMode.Dock = DockStyle.Fill
		tcMode.Alignment = TabAlignment.Bottom

		tcMode.TabPages.Add(tpSizing)
		tcMode.TabPages.Add(tpIslanded)
		tcMode.SelectedIndex = 1

		' The islanded input tool strip and grid move onto the islanded page, and the grid is
		' brought to the front of it.
		tsInput.Parent = tpIslanded
		wgInput.Parent = tpIslanded
		wgInput.BringToFront()

		tcMode.Parent = nbpInput

		wgSizingInput.Parent = tpSizing
		wgSizingInput.Dock = DockStyle.Fill

		Dim headStyle As CellStyle = wgSizingInput.GetRowStyle(0)
		headStyle.ForeColor = SystemColors.ActiveCaption
		headStyle.Font = New Font(headStyle.Font.FontFamily, 10, FontStyle.Bold)

		Dim entryStyle As CellStyle = wgSizingInput.GetRowStyle(1)
		entryStyle.Font = New Font(entryStyle.Font.FontFamily, 10, FontStyle.Regular)


		RegisterWizardGrid(wgSizingInput)
		ManageWizardTesting()
		' Cleared once both wizard grids are set up and before the grid entries are loaded.
		NeedsErrorCheck = False

		' add any entries from the driver.
		LoadInputGridItems()

		ManageRunButtonTip()

		Me.nbMain.ResetText()

		' Automatic backups run only when the setting is on; the timer is stopped in OnFormClosed.
		If (My.Settings.AutoBackup) Then timerBackup.Start()
	End Sub

	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)
		myDriver = Nothing
		' The driver is a shared instance, so its handler would otherwise keep a reference to this
		' closed form.
		RemoveHandler Driver.INSTANCE.ChangedSolver, AddressOf driver_ChangedSolver
		myPRMEvaler = Nothing

		timerBackup.Stop()
	End Sub

	''' <summary>
	''' Switches to the tab holding the grid that owns the entry before the base handling runs;
	''' entries from any other grid leave the tab unchanged.
	''' </summary>
	Protected Overrides Sub OnTaskEntryDoubleClicked(entry As LogEntry)
		Dim grid As WizardGrid = FindWizardGrid(entry)

		If (grid Is wgInput) Then
			tcMode.SelectedTab = tpIslanded
		ElseIf (grid Is wgSizingInput) Then
			tcMode.SelectedTab = tpSizing
		End If

		MyBase.OnTaskEntryDoubleClicked(entry)
	End Sub

	''' <summary>
	''' iIndex is passed by reference, so each loader continues at the row where the previous one
	''' stopped. The MSC loader uses its own counter starting at zero and does not move iIndex.
	''' </summary>
	Protected Overridable Sub LoadInputGridItems()
		Dim iIndex As Integer = 0
		Dim iSub As Integer = 0

		LoadSiteInputGridItems(iIndex)
		LoadMicrogridInputGridItems(iIndex)
		LoadIslandedSimulatorInputGridItems(iIndex)
		LoadWaterSimulatorInputGridItems(iIndex)
		LoadSolverInputGridItems(iIndex)
		LoadMSCInputGridItems(iSub)
		LoadSpecificationInputGridItems(iIndex)
		LoadLoadTierInputGridItems(iIndex)
	End Sub

	''' <summary>
	''' Adds a level 0 header with the load tier form as a level 1 child, rebuilds _ltEnts from
	''' scratch, and collapses the header.
	''' </summary>
	Protected Overridable Sub LoadLoadTierInputGridItems(ByRef iIndex As Integer)
		iIndex = wgInput.AddRemoveEntryIf(True, _ltHeaderEnt, "System Load Tiers", 0, iIndex, "", Nothing)
		iIndex = AddEntryForm(Of frmLoadTiers)(iIndex, _loadTierEnt, "Load Tiers", Nothing, 1)
		_ltEnts.Clear()
		_ltEnts.Add(_ltHeaderEnt)
		_ltEnts.Add(_loadTierEnt)
		wgInput.GetRowOf(_ltHeaderEnt).Node.Collapsed = True
	End Sub

	''' <summary>
	''' Adds the equipment specifications header and one level 1 editor entry per equipment type,
	''' threading the row index through each call.
	''' </summary>
	Protected Overridable Sub LoadSpecificationInputGridItems(ByRef iIndex As Integer)
		iIndex = wgInput.AddRemoveEntryIf(True, _equipSpecEnt, "Equipment Specifications", 0, iIndex, "", Nothing)
		iIndex = AddEntryForm(Of frmLineSpecs)(iIndex, _lineSpecEnt, "Line Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmSwitchSpecs)(iIndex, _swSpecEnt, "Switch Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmDieselGenSpecs)(iIndex, _dgSpecEnt, "Diesel Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmDieselTankSpecs)(iIndex, _dtSpecEnt, "Diesel Tank Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmNatGasGenSpecs)(iIndex, _ngSpecEnt, "Natural Gas Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmPropaneGenSpecs)(iIndex, _pgSpecEnt, "Propane Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmPropaneTankSpecs)(iIndex, _ptSpecEnt, "Propane Tank Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmSolarGenSpecs)(iIndex, _sgSpecEnt, "Solar Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmWindGenSpecs)(iIndex, _wgSpecEnt, "Wind Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmHydroGenSpecs)(iIndex, _hgSpecEnt, "Hydro Generator Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmBatterySpecs)(iIndex, _batSpecEnt, "Battery Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmUPSSpecs)(iIndex, _upsSpecEnt, "Uninterruptible Power Supply Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmInverterSpecs)(iIndex, _invSpecEnt, "Inverter Specifications", Nothing, 1)
		iIndex = AddEntryForm(Of frmTransformerSpecs)(iIndex, _transSpecEnt, "Transformer Specifications", Nothing, 1)
		' Cleared before refilling so that loading again does not leave duplicate entries.
		_specEnts.Clear()
		_specEnts.Add(_equipSpecEnt)
		_specEnts.Add(_lineSpecEnt)
		_specEnts.Add(_swSpecEnt)
		_specEnts.Add(_dgSpecEnt)
		_specEnts.Add(_dtSpecEnt)
		_specEnts.Add(_ngSpecEnt)
		_specEnts.Add(_pgSpecEnt)
		_specEnts.Add(_ptSpecEnt)
		_specEnts.Add(_wgSpecEnt)
		_specEnts.Add(_hgSpecEnt)
		_specEnts.Add(_sgSpecEnt)
		_specEnts.Add(_batSpecEnt)
		_specEnts.Add(_upsSpecEnt)
		_specEnts.Add(_invSpecEnt)
		_specEnts.Add(_transSpecEnt)

		' The specification group starts collapsed.
		wgInput.GetRowOf(_equipSpecEnt).Node.Collapsed = True
	End Sub

	''' <summary>
	''' The solver settings entry gets a data tester built from the driver's current solver.
	''' </summary>
	Protected Overridable Sub LoadSolverInputGridItems(ByRef iIndex As Integer)
		iIndex = wgInput.AddRemoveEntryIf(True, _solverEnt, "Solver", 0, iIndex, "", Nothing)
		iIndex = AddEntryForm(Of frmSolver)(iIndex, _solverSettingsEnt, "Settings", frmSolver.CreateDataTester(Driver.INSTANCE.Solver), Nothing, 1)
	End Sub

	''' <summary>
	''' An empty overridable step in the loading order, so by default it adds no rows and leaves
	''' iIndex unchanged.
	''' </summary>
	Protected Overridable Sub LoadWaterSimulatorInputGridItems(ByRef iIndex As Integer)

	End Sub
#End Region 'Methods

End Class
