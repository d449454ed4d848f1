' Shows the water network's pumps in an editable flex grid, with a load-data panel that follows
' whichever pump row is selected. The grid is bound to the network's pump list. Several columns
' are unbound: GetUnboundValue fills them and SetUnboundValue writes them back. The specification,
' baseline, failure mode and fragility cells are edited through shared drop-down editors, which
' BeforeEdit points at the row's pump. Handlers are attached to the network and to each pump and
' load data set. Adds, removals and edits push undo packs and set NeedsErrorCheck. The nested
' MyDataTester runs the per-pump checks that the grid's row errors and the wizard tree both use.
Imports MDT.DRANONO
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Util
Imports Common.Time
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports Common.GUI.Util
Imports Common.Threading
Imports System.Numerics
Imports Common.Entities
Imports Common.Entities.GUI

Public Class frmWaterPumps
    Inherits MDTWaterNetForm

#Region "Static fields"
#Region "Grid messages"
    ''' <summary>
    ''' Dialogs for cancelled removals and additions, dangling assets found after a removal, and
    ''' copy-down voltage changes; the last two use a taller 350-pixel box because their logs can be
    ''' longer.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New Size(500, 125), Nothing, "", "", -1, True, False,
            "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New Size(500, 125), Nothing, "", "", -1, True, False,
            "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New Size(500, 350), Nothing, "", "", -1, True, False,
            "Dangling Assets")
    Protected Shared ReadOnly MMCopyDownVoltage As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New Size(500, 350), Nothing, "", "", -1, True, False,
            "Voltage Modification")
#End Region
    ''' <summary>
    ''' Shared empty pump list passed to RebindGrid as the fallback source, and bound on close so
    ''' the grid stops pointing at the network's pumps.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WP_SRC As UIDObservableKeyedBindingList(Of WaterPump) =
        New UIDObservableKeyedBindingList(Of WaterPump)
    ''' <summary>
    ''' Tooltip text keyed by grid column name and read by gridPumps_MouseMove. It is Shared, so
    ''' every open pump form sees the same entries, including the elevation text rewritten by
    ''' ResetColumnDescUnits.
    ''' </summary>
    Private Shared ReadOnly WP_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From
        {
            {NameOf(WaterPump.Priority), WaterPump.PriorityDescription},
            {NameOf(WaterPump.Elevation), WaterPump.ElevationDescription},
            {"AvgLoadCol", "The time weighted average of all loads on this pump."},
            {NameOf(WaterPump.Interval), "The total number of time units of the overall data set."},
            {NameOf(WaterPump.IntervalUnits),
             "The time units that describe the duration of the overall data set."},
            {NameOf(WaterPump.Period), "The number of units of time between data samples of this data set."},
            {NameOf(WaterPump.InitialStatus), "The state this pump will begin at the start of simulation."},
            {NameOf(WaterPump.PeriodUnits),
             "The units of time between data samples of this data set."}
        }

    ''' <summary>
    ''' Runs once before any instance uses WP_PROP_DESC, adding the unreliable-item and voltage
    ''' column texts worded for "water pump".
    ''' </summary>
    Shared Sub New()
        AddSpecifiedUnreliableColumnDescriptions(WP_PROP_DESC, "water pump")
        AddVoltageColumnDescriptions(WP_PROP_DESC, "water pump")
    End Sub

    ''' <summary>
    ''' Lets callers get the pump checks for a network without creating the form.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal wn As WaterNetwork) As IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function
#End Region

#Region "Fields"
    ''' <summary>
    ''' Holds the sort state between the BeforeSort and AfterSort handlers, which both receive it.
    ''' </summary>
    Private _wpSortUndo As UndoableSort(Of WaterPump)
    ''' <summary>
    ''' Passed to PromptForAssetRemoval on each pump removal and reset to Nothing afterwards, so
    ''' nothing carries over to the next removal.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary>
    ''' Each editor is created once per form and reused for every row; BeforeEdit assigns the pump
    ''' to edit and OnFormClosed closes them.
    ''' </summary>
    Private ReadOnly _specEditor As ucPumpSpecSelector = New ucPumpSpecSelector(False)
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes
    Private ReadOnly _fcEditor As ucEditFragilityCurves = New ucEditFragilityCurves
    ''' <summary>
    ''' Read only in OnLoad, so InitialSelection has an effect only when it is set before the form
    ''' loads.
    ''' </summary>
    Private _initSel As WaterPump = Nothing
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' While this is not Nothing, waterPump_AfterChangingVoltage merges each pump's voltage-change
    ''' log into it; cmsItemCopyDown_Click shows it when non-empty and then sets it back to Nothing.
    ''' </summary>
    Private _copyDownVoltageLog As Log = Nothing
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Every overload only forwards its arguments to the base form and then builds the designer
    ''' controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(wn As WaterNetwork)
        MyBase.New(wn)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form)
        MyBase.New(wn, parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Overridden methods"
#Region "Error Checking"
    ''' <summary>
    ''' Builds one log: the base checks first, then the load panel adds its tier load checks to the
    ''' same log, and finally the per-row pump errors are merged in and the result is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'update the tier loads check
        ucLoadData.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Besides the base indicators, removes the red row marks from the pump grid and the load
    ''' panel's own indicators.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPumps)
        ucLoadData.ClearErrorIndicators()

    End Sub
#End Region

    ''' <summary>
    ''' Pump to select and scroll to once the form has loaded.
    ''' </summary>
    Public WriteOnly Property InitialSelection As WaterPump
        Set(value As WaterPump)
            _initSel = value
        End Set
    End Property


    ''' <summary>
    ''' Binds the grid before selecting the initial row, because SelectAndScrollToRow can only find
    ''' a pump among the bound rows. Editors, merged headers and column maps are set up after
    ''' binding.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' In the designer there is no network to bind, so setup stops after the base load.
        If DesignMode Then Exit Sub

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridPumps, True)

        'bind the pumps to the grid
        RebindWaterPumpGrid()

        ResetDataPanelText()

        'select specified pump
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridPumps, _initSel)

        'Set DropDownControl drop down forms!
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        'put the drop down controls into the grid
        gridPumps.Cols("FragCurves").Editor = cddcFragCurves
        gridPumps.Cols("FailModes").Editor = cddcFailModes
        gridPumps.Cols("SpecificationsCol").Editor = cddcSpecs
        gridPumps.Cols("BaselineSpecCol").Editor = cddcSpecs

        'set up binding for notes
        _notesBinder = New FlexGridNoteEditorTie(gridPumps, NameOf(WaterPump.Notes))

        'set up the column and reset the column heading
        UtilFuncs.MergeDownAllHeaderCells(gridPumps)

        ' Merges and formats the real and reactive voltage columns under one heading.
        UtilFuncs.MergeAndFormatVoltageCells(gridPumps, NameOf(WaterPump.RealVoltage),
            NameOf(WaterPump.ReactiveVoltage))

        'have the tol pop up when an error is produced
        ucLoadData.ResetToolTip(toolTip)

        'set the storage location for profile data
        ucLoadData.StoredProfileDataDirectory = Driver.MakeLoadDataDirectory()

        'set up time unit columns
        Dim intervalUnitsCol As Column = gridPumps.Cols("IntervalUnits")
        intervalUnitsCol.DataType = GetType(TimeAccumulation.Units)
        intervalUnitsCol.DataMap =
            C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                                     LoadSection.ALLOWED_INTERVAL_UNITS)

        Dim periodUnitsCol As Column = gridPumps.Cols("PeriodUnits")
        periodUnitsCol.DataType = GetType(TimeAccumulation.Units)
        periodUnitsCol.DataMap =
            C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                                     LoadSection.ALLOWED_PERIOD_UNITS)

        ' Initial status uses a dropdown of every LinkStatusEnum name, since no subset is given.
        Dim setDvcColCol As Column = gridPumps.Cols("InitialStatus")
        setDvcColCol.DataType = GetType(WNTRSettings.LinkStatusEnum)
        setDvcColCol.DataMap =
            C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of WNTRSettings.LinkStatusEnum)("Name")

        'Set the table to the current unit system
        ResetColumnDescUnits(myWaterNet.UnitSystem)
    End Sub

    ''' <summary>
    ''' Binds the grid to the empty list first, so it drops its reference to the network's pumps,
    ''' then closes the three drop-down editors and the notes tie.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        'clear the water pump grid
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPumps, EMPTY_WP_SRC, EMPTY_WP_SRC,
                             AddressOf list_SortApplied)

        'close the spec editor
        _specEditor.Close()

        'close the failure mode editor
        _fmEditor.Close()

        'close the fragility curve editor
        _fcEditor.Close()

        'close notes binding
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Hooks every pump already in the network; pumps added later are hooked in
    ''' myWaterNet_AddedWaterPump.
    ''' </summary>
    Protected Overrides Sub AddWaterNetHandlers()
        MyBase.AddWaterNetHandlers()
        If myWaterNet Is Nothing Then Exit Sub

        ExecuteForEach(myWaterNet.Pumps, Sub(b) AddWaterPumpHandlers(b), 500)
    End Sub

    ''' <summary>
    ''' Unhooks every pump still in the network; removed pumps are unhooked in
    ''' myWaterNet_RemovedWaterPump.
    ''' </summary>
    Protected Overrides Sub RemoveWaterNetHandlers()
        MyBase.RemoveWaterNetHandlers()
        If myWaterNet Is Nothing Then Exit Sub

        ExecuteForEach(myWaterNet.Pumps, Sub(b) RemoveWaterPumpHandlers(b), 500)

    End Sub

    ''' <summary>
    ''' Subscribes this form to one pump: its reliability and fragility events, list and
    ''' affiliated-value changes, load data set add/remove results, voltage changes, and the value
    ''' events of each existing load data set. RemoveWaterPumpHandlers must detach the same set, or
    ''' a removed pump keeps calling into the form.
    ''' </summary>
    Protected Overridable Sub AddWaterPumpHandlers(ByVal wp As WaterPump)
        If wp Is Nothing Then Exit Sub

        AddUnreliableHandlers(wp)
        AddFragileHandlers(wp)

        AddAllListChangeEvents(wp, Me, "Specification")
        AddAllAffiliatedValueEvents(wp, Me)

        AddHandler wp.AddedLoadDataSet, AddressOf waterPump_AddedLoadDataSet
        AddHandler wp.AddLoadDataSetCanceled, AddressOf waterPump_AddLoadDataSetCanceled
        AddHandler wp.RemovedLoadDataSet, AddressOf waterPump_RemovedLoadDataSet
        AddHandler wp.RemoveLoadDataSetCanceled, AddressOf waterPump_RemoveLoadDataSetCanceled
        AddHandler wp.AfterChangingVoltage, AddressOf waterPump_AfterChangingVoltage

        AddAllTierConfigHandlers(wp)
    End Sub

    ''' <summary>
    ''' Mirror of AddWaterPumpHandlers; keep the two lists identical when adding events.
    ''' </summary>
    Protected Overridable Sub RemoveWaterPumpHandlers(ByVal wp As WaterPump)
        If wp Is Nothing Then Exit Sub

        RemoveUnreliableHandlers(wp)
        RemoveFragileHandlers(wp)
        RemoveAllListChangeEvents(wp, Me, "Specification")
        RemoveAllAffiliatedValueEvents(wp, Me)

        RemoveHandler wp.AddedLoadDataSet, AddressOf waterPump_AddedLoadDataSet
        RemoveHandler wp.AddLoadDataSetCanceled, AddressOf waterPump_AddLoadDataSetCanceled
        RemoveHandler wp.RemovedLoadDataSet, AddressOf waterPump_RemovedLoadDataSet
        RemoveHandler wp.RemoveLoadDataSetCanceled, AddressOf waterPump_RemoveLoadDataSetCanceled
        RemoveHandler wp.AfterChangingVoltage, AddressOf waterPump_AfterChangingVoltage

        RemoveAllTierConfigHandlers(wp)

    End Sub

    ''' <summary>
    ''' Hooks each load data set the container holds right now; sets added later are hooked in
    ''' waterPump_AddedLoadDataSet.
    ''' </summary>
    Protected Overridable Sub AddAllTierConfigHandlers(l As ILoadContainer)
        If l Is Nothing Then Exit Sub

        For Each tlc In l.LoadDataSets
            AddTierConfigHandlers(tlc)
        Next
    End Sub

    ''' <summary>
    ''' Tracks value changes on one tiered load data set so the form hears about them.
    ''' </summary>
    Protected Overridable Sub AddTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc Is Nothing Then Exit Sub

        AddAllAffiliatedValueEvents(tlc, Me)

    End Sub

    ''' <summary>
    ''' Unhooks each load data set still held by the container, mirroring AddAllTierConfigHandlers.
    ''' </summary>
    Protected Overridable Sub RemoveAllTierConfigHandlers(l As ILoadContainer)
        If l Is Nothing Then Exit Sub

        For Each tlc In l.LoadDataSets
            RemoveTierConfigHandlers(tlc)
        Next
    End Sub

    Protected Overridable Sub RemoveTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc Is Nothing Then Exit Sub

        RemoveAllAffiliatedValueEvents(tlc, Me)

    End Sub

    ''' <summary>
    ''' Once the redo is applied, any cell edit in progress is ended so the grid leaves edit mode.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridPumps.FinishEditing()
    End Sub

    ''' <summary>
    ''' Once the undo is applied, any cell edit in progress is ended, as after a redo.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridPumps.FinishEditing()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Formats from the WaterPump.ElevationDescription template each time, not from the dictionary
    ''' entry, so it works after earlier calls. Because WP_PROP_DESC is Shared, this changes the
    ''' elevation tooltip for every open pump form.
    ''' </summary>
    Private Shared Sub ResetColumnDescUnits(forSys As Common.Units.Managed.System)
        WP_PROP_DESC(NameOf(WaterPump.Elevation)) = String.Format(WaterPump.ElevationDescription,
                                                                  WaterPump.ElevationUnits(forSys))
    End Sub

#Region "Event handlers"
    ''' <summary>
    ''' When the network's unit system changes, the elevation tooltip is rewritten with the new
    ''' system's units.
    ''' </summary>
    Private Sub waterNet_ChangedUnitSystem(sender As WaterNetwork,
                                           args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) _
        Handles myWaterNet.ChangedUnitSystem

        ResetColumnDescUnits(args.NewValue)

    End Sub

    ''' <summary>
    ''' Gathers voltage-change logs only while a copy-down has set _copyDownVoltageLog; at other
    ''' times they are ignored.
    ''' </summary>
    Private Sub waterPump_AfterChangingVoltage(sender As IVoltageNode, args As ReasonedCancelEventArgs)
        If _copyDownVoltageLog IsNot Nothing Then _copyDownVoltageLog.Merge(args.Log)
    End Sub

    ''' <summary>
    ''' Writes back only the ID, start day and notes columns. The specification, baseline, failure
    ''' mode and fragility cells change through their drop-down editors, and other unbound columns
    ''' ignore writes.
    ''' </summary>
    Private Sub gridPumps_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridPumps.SetUnboundValue

        Dim boundItem As WaterPump = GetBoundRowItem(Of WaterPump)(gridPumps, e.Row)
        Dim idCol As Integer = gridPumps.Cols(NameOf(WaterPump.StringID)).Index
        If e.Col = idCol Then
            boundItem.StringID = e.Value.ToString
            Exit Sub
        End If

        ' The start day column is not always present in the grid layout, so it is looked up only
        ' when it exists.
        If gridPumps.Cols.Contains(NameOf(WaterPump.StartDay)) Then
            Dim startDayCol As Integer = gridPumps.Cols(NameOf(WaterPump.StartDay)).Index
            If e.Col = startDayCol Then
                boundItem.StartDay = CType(e.Value, DayTypeEnum)
                Exit Sub
            End If
        End If

        Dim notesCol As Integer = gridPumps.Cols(NameOf(WaterPump.Notes)).Index
        If e.Col = notesCol Then
            boundItem.Notes = e.Value.ToString

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' A reordered pump is handled like a property change on all entities.
    ''' </summary>
    Private Sub myWaterNet_MovedWaterPump(sender As WaterNetwork,
                                          args As MovedListItemWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.MovedWaterPump
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myWaterNet_MoveWaterPumpCanceled(sender As WaterNetwork,
                                                 args As MoveListItemCanceledEventArgs(Of WaterPump)) Handles myWaterNet.MoveWaterPumpCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Binds the grid to the network's live pump list, with EMPTY_WP_SRC as the fallback, and
    ''' routes sorting through list_SortApplied.
    ''' </summary>
    Private Sub RebindWaterPumpGrid()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPumps, myWaterNet.Pumps, EMPTY_WP_SRC,
                             AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' Cancels the grid's own row move and moves the pump in the network list instead, so the model
    ''' stays the source of order. Grid rows are offset by the fixed header rows: with 1 fixed row,
    ''' dragging row 3 to position 1 moves pump index 2 to index 0.
    ''' </summary>
    Private Sub gridPumps_BeforeDragRow(sender As Object, e As DragRowColEventArgs) _
        Handles gridPumps.BeforeDragRow
        e.Cancel = True
        Dim start As Integer = gridPumps.Rows.Fixed
        myWaterNet.Pumps.Move(e.Row - start, e.Position - start)
    End Sub

    ''' <summary>
    ''' Passes the clicked column's caption so the sort can be described in the sort state kept in
    ''' _wpSortUndo.
    ''' </summary>
    Private Sub gridPumps_BeforeSort(sender As Object, e As SortColEventArgs) _
        Handles gridPumps.BeforeSort
        UtilFuncs.BeforeGridSort(Of WaterPump)(gridPumps, _wpSortUndo, "water pump",
                                               gridPumps.Cols(e.Col).Caption)
    End Sub

    Private Sub gridPumps_AfterSort(sender As Object, e As SortColEventArgs) _
        Handles gridPumps.AfterSort
        AfterGridSort(Of WaterPump)(gridPumps, _wpSortUndo)
    End Sub

    ''' <summary>
    ''' Runs MyDataTester.Test against each bound pump row through UpdateRowErrors and merges those
    ''' results into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        'update row errors
        Return errLog.Merge _
            (UpdateRowErrors(Of WaterPump)(gridPumps, AddressOf MyDataTester.Test))
    End Function

    ''' <summary>
    ''' Hooks the new pump, flags a new error check and pushes the add's undo pack so the addition
    ''' can be undone.
    ''' </summary>
    Private Sub myWaterNet_AddedWaterPump(sender As WaterNetwork,
                                          args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.AddedWaterPump
        AddWaterPumpHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the network refused the addition and flags a new error check.
    ''' </summary>
    Private Sub myWaterNet_AddWaterPumpCanceled(sender As WaterNetwork,
                                                args As ModifyListCanceledEventArgs(Of WaterPump)) Handles myWaterNet.AddWaterPumpCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        NeedsErrorCheck = True
    End Sub

    'handles undo situations that need to bind to a dictionary
    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        gridPumps.Invalidate()
        ucLoadData.RefreshLoadStats()
    End Sub

    Private Sub myWaterNet_RemovingWaterPump(sender As WaterNetwork,
                                             args As ModifyingListEventArgs(Of WaterPump)) Handles myWaterNet.RemovingWaterPump

        If Not myUndoStack.InTransaction Then

        End If


    End Sub

    ''' <summary>
    ''' Unhooks the removed pump first. The user is then offered removal of assets that are left
    ''' dangling, with the same undo pack handed in before it is pushed.
    ''' </summary>
    Private Sub myWaterNet_RemovedWaterPump(sender As WaterNetwork, args As _
        ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.RemovedWaterPump
        RemoveWaterPumpHandlers(args.Item)
        NeedsErrorCheck = True

        'prompt the user to remove dangling assets
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If Not UndoStack.Push(args.UndoPack) Then _
            NeedsErrorCheck = True

        ' Cleared so the next removal starts with no dangling list.
        _dangleList = Nothing
    End Sub

    ''' <summary>
    ''' Shows why the network refused the removal and flags a new error check.
    ''' </summary>
    Private Sub myWaterNet_RemoveWaterPumpCanceled(sender As WaterNetwork,
                                                   args As ModifyListCanceledEventArgs(Of WaterPump)) Handles myWaterNet.RemoveWaterPumpCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' A load data set added to a pump is hooked, an error recheck is flagged, and its undo pack is
    ''' pushed.
    ''' </summary>
    Private Sub waterPump_AddedLoadDataSet(sender As ILoadContainer,
                                           args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        AddTierConfigHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why adding the load data set was refused and flags a new error check.
    ''' </summary>
    Private Sub waterPump_AddLoadDataSetCanceled(sender As ILoadContainer,
                                                 args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMAddFailed)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' A removed load data set is unhooked, an error recheck is flagged, and its undo pack is
    ''' pushed.
    ''' </summary>
    Private Sub waterPump_RemovedLoadDataSet(sender As ILoadContainer,
                                             args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        RemoveTierConfigHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why removing the load data set was refused and flags a new error check.
    ''' </summary>
    Private Sub waterPump_RemoveLoadDataSetCanceled(sender As ILoadContainer,
                                                    args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMRemoveFailed)
        NeedsErrorCheck = True
    End Sub

#Region "Grid control and keyboard events"
    Private Sub gridPumps_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPumps.KeyDown
        ' Select Case True takes the first true case: Ctrl+C copies, Ctrl+V pastes, Delete
        ' removes; other keys pass through.
        Select Case True
            Case e.Control AndAlso e.KeyCode = Keys.C
                CopySelectedItemsToClipboard(e)
            Case e.Control AndAlso e.KeyCode = Keys.V
                PasteSelectedItemsFromClipboard(e)
            Case e.KeyCode = Keys.Delete
                DeleteSelectedItems(e)
        End Select

    End Sub

    ''' <summary>
    ''' The key counts as handled only when at least one pump was deleted, so a Delete that removes
    ''' nothing still reaches the grid.
    ''' </summary>
    Private Sub DeleteSelectedItems(ByVal e As KeyEventArgs)
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, WaterPump) _
            (gridPumps, myWaterNet.Pumps, EachWordUpper(GetTypeName(Of WaterPump)("Name")),
            myWaterNet.GetTypeAndIDString()) > 0
    End Sub

    ''' <summary>
    ''' Pasted pumps go into the network list, with errors reported through MMPasteErrors; the key
    ''' is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, WaterPump)(
            myWaterNet.Pumps, gridPumps, True, EachWordUpper(GetTypeName(Of WaterPump)("Name")),
            myWaterNet.GetTypeAndIDString(), MMPasteErrors, myWaterNet)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' With no pump rows selected, nothing is copied and the key is left unhandled.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim selPumps As IReadOnlyCollection(Of WaterPump) = _
            GetSelectedBoundRowItems(Of WaterPump)(gridPumps)
        If selPumps.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(selPumps)
            e.Handled = True
        End If
    End Sub

    Private Sub gridPumps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPumps.MouseMove
        ' Shows the WP_PROP_DESC text for the column under the mouse.
        C1Common.UtilFuncs.HandleAllToolTip(gridPumps, WP_PROP_DESC, toolTip, 13, e)
    End Sub

    ''' <summary>
    ''' A newly added row updates the load panel as if the selection had changed.
    ''' </summary>
    Private Sub gridPumps_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridPumps.AfterAddRow
        gridPumps_SelChange(sender, e)
    End Sub

    ''' <summary>
    ''' Scrolling also re-runs the selection logic so the load panel tracks the current row.
    ''' </summary>
    Private Sub gridPumps_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridPumps.AfterScroll
        gridPumps_SelChange(sender, e)
    End Sub

    Private Sub gridPumps_SelChange(sender As Object, e As EventArgs) Handles gridPumps.SelChange
        ' The load panel shows the selected pump's load data, or gets Nothing when no bound row is
        ' selected.
        ucLoadData.LoadContainer = GetSelectedBoundRowItem(Of WaterPump)(gridPumps)

        'reset the name of the data panel
        ResetDataPanelText()

    End Sub

    ''' <summary>
    ''' For example, a selected pump with ID P7 gives the title Load Data for "P7"; with no pump the
    ''' title is just "Load Data".
    ''' </summary>
    Private Sub ResetDataPanelText()
        Dim wp As WaterPump = GetSelectedBoundRowItem(Of WaterPump)(gridPumps)
        If wp Is Nothing Then
            cspData.Text = "Load Data"
        Else
            cspData.Text = "Load Data for """ & wp.StringID & """"
        End If
    End Sub

    ''' <summary>
    ''' Hands the current row's pump, the full pump list, the grid selection, the column and the
    ''' start index to UtilFuncs.DoCopyDown, along with the getter and undo-aware setter for one
    ''' property.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterPump, ValT),
                                    specSet As Action(Of WaterPump, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of WaterPump)(gridPumps, gridPumps.Row), myWaterNet.Pumps,
                             gridPumps.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the current row's values for the selected columns to the pumps below it, collecting
    ''' every change in one sequential UndoPack so a single undo reverses the whole copy.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        'get the row information
        Dim wp As WaterPump = GetBoundRowItem(Of WaterPump)(gridPumps, gridPumps.Row)
        If wp Is Nothing Then Exit Sub
        Dim sel As CellRange = gridPumps.Selection

        'get the columns
        Dim specCol As Integer = gridPumps.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridPumps.Cols("BaselineSpecCol").Index
        Dim failCol As Integer = gridPumps.Cols("FailModes").Index
        Dim fragCol As Integer = gridPumps.Cols("FragCurves").Index

        Dim intervalCol As Integer = gridPumps.Cols(NameOf(WaterPump.Interval)).Index
        Dim intervalUnitsCol As Integer = gridPumps.Cols(NameOf(WaterPump.IntervalUnits)).Index
        Dim periodCol As Integer = gridPumps.Cols(NameOf(WaterPump.Period)).Index
        Dim periodUnitsCol As Integer = gridPumps.Cols(NameOf(WaterPump.PeriodUnits)).Index

        Dim elevationCol As Integer = gridPumps.Cols(NameOf(WaterPump.Elevation)).Index
        Dim notesCol As Integer = gridPumps.Cols(NameOf(WaterPump.Notes)).Index
        Dim retrofitCol As Integer = gridPumps.Cols(NameOf(WaterPump.RetrofitCost)).Index

        'get the index of the row
        Dim rowI As Integer = myWaterNet.Pumps.IndexOf(wp)

        Dim undoPack As New UndoPack("Copy all selected items from " & wp.GetTypeAndIDString() _
                         & " down to all water pumps below.", ICompoundUndoable.BehaviorType.Sequential)
        'do specification columns
        If sel.c1 <= specCol AndAlso specCol <= sel.c2 Then _
            CopySpecsDown(Of WaterPumpSpec, WaterPump)(myWaterNet.Pumps, rowI, True, undoPack)

        If sel.c1 <= baseSpecCol AndAlso baseSpecCol <= sel.c2 Then _
            CopyBaselineSpecDown(Of WaterPumpSpec, WaterPump)(myWaterNet.Pumps, rowI, undoPack)

        If sel.c1 <= failCol AndAlso failCol <= sel.c2 Then _
            CopyFailureModesDown(Of WaterPump)(myWaterNet.Pumps, rowI, True, undoPack)

        If sel.c1 <= fragCol AndAlso fragCol <= sel.c2 Then _
            CopyFragilityCurvesDown(Of WaterPump)(myWaterNet.Pumps, rowI, True, undoPack)

        ' Each setter writes through the property overload that takes undoPack, so the change is
        ' recorded in the shared pack.
        DoCopyDown(retrofitCol, rowI, Function(spec) spec.RetrofitCost,
                   Sub(spec, val) spec.RetrofitCost(undoPack) = val)

        DoCopyDown(notesCol, rowI, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(undoPack) = val)

        DoCopyDown(elevationCol, rowI, Function(spec) spec.Elevation, Sub(spec, val) spec.Elevation(undoPack) = val)

        DoCopyDown(intervalCol, rowI, Function(spec) spec.Interval, Sub(spec, val) spec.Interval(undoPack) = val)
        DoCopyDown(intervalUnitsCol, rowI, Function(spec) spec.IntervalUnits,
                   Sub(spec, val) spec.IntervalUnits(undoPack) = val)
        DoCopyDown(periodCol, rowI, Function(spec) spec.Period, Sub(spec, val) spec.Period(undoPack) = val)
        DoCopyDown(periodUnitsCol, rowI, Function(spec) spec.PeriodUnits,
                   Sub(spec, val) spec.PeriodUnits(undoPack) = val)

        ' Voltage messages gathered during the copy are shown once, as a single dialog.
        If _copyDownVoltageLog IsNot Nothing AndAlso Not _copyDownVoltageLog.IsEmpty Then _
            MMCopyDownVoltage.Show(_copyDownVoltageLog)

        'dispose of the copy down voltage log
        _copyDownVoltageLog = Nothing
        ' One push records the whole copy-down as one undo step.
        UndoStack.Push(undoPack)

    End Sub

    Private Sub cmsPumps_Opening(sender As Object, e As CancelEventArgs) Handles cmsPumps.Opening
        ' The copy-down menu opens only when CheckShouldCopyDown allows it.
        e.Cancel = Not CheckShouldCopyDown(Me, gridPumps)

        'if we aren't canceling and we are hovering over the name column, cancel
        If Not e.Cancel Then
            'get the nameCol
            Dim nameCol As Integer = gridPumps.Cols(NameOf(WaterPump.StringID)).Index
            Dim c2 As Integer = gridPumps.Selection.c2
            ' If the selection ends at or before the ID column (for example, name column 1 and c2
            ' = 1), there is nothing to copy down, so the menu is cancelled.
            If c2 <= nameCol Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Supplies display values for the unbound columns, leaving at the first column that matches.
    ''' The summary columns show text, not the underlying lists.
    ''' </summary>
    Private Sub gridPumps_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridPumps.GetUnboundValue
        'get the current specs columns and check for the link spec
        Dim specCol As Integer = gridPumps.Cols("SpecificationsCol").Index
        Dim failCol As Integer = gridPumps.Cols("FailModes").Index
        Dim baseSpecCol As Integer = gridPumps.Cols("BaselineSpecCol").Index
        Dim fragCol As Integer = gridPumps.Cols("FragCurves").Index

        'get the row wp item
        Dim wp As WaterPump = GetBoundRowItem(Of WaterPump)(gridPumps, e.Row)
        ' Rows with no pump behind them, such as the new-row line, show nothing.
        If wp Is Nothing Then Exit Sub

        'Populate average load data
        Dim avgLoadCol As Integer = gridPumps.Cols("AvgLoadCol").Index
        If e.Col = avgLoadCol Then
            ' The average load column shows the Second item of the pump's LoadValues pair.
            e.Value = wp.LoadValues.Second
            Exit Sub
        End If

        Dim idCol As Integer = gridPumps.Cols(NameOf(WaterPump.StringID)).Index
        If e.Col = idCol Then
            e.Value = wp.StringID
            Exit Sub
        End If

        If gridPumps.Cols.Contains(NameOf(WaterPump.StartDay)) Then
            Dim startDayCol As Integer = gridPumps.Cols(NameOf(WaterPump.StartDay)).Index
            If e.Col = startDayCol Then
                e.Value = wp.StartDay
                Exit Sub
            End If
        End If

        Dim notesCol As Integer = gridPumps.Cols(NameOf(WaterPump.Notes)).Index
        If e.Col = notesCol Then
            e.Value = wp.Notes

            Exit Sub
        End If

        If e.Col = specCol Then
            'get the specs.
            Dim specs As IKeyedCollectionWithUndo(Of Guid, WaterPumpSpec) = wp.Specifications

            'grab an example, if it's the only spec set this instance to be 
            'of the same type
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If

        ElseIf e.Col = failCol Then
            ' The failure mode and fragility cells show a count phrase built by MakePluralPhrase
            ' from the list's count.
            e.Value = MakePluralPhrase("Failure Mode", wp.FailureModes.Count)
        ElseIf e.Col = baseSpecCol Then
            e.Value = wp.BaselineSpecification
        ElseIf e.Col = fragCol Then
            e.Value = MakePluralPhrase("Fragility", wp.FragilityCurves.Count)
        End If

    End Sub

    ''' <summary>
    ''' Before a drop-down cell opens, points the shared editor at this row's pump so it edits the
    ''' right item.
    ''' </summary>
    Private Sub gridPumps_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridPumps.BeforeEdit
        'get the current specs columns and check for the link spec
        Dim specCol As Integer = gridPumps.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridPumps.Cols("BaselineSpecCol").Index
        Dim failCol As Integer = gridPumps.Cols("FailModes").Index
        Dim fragCol As Integer = gridPumps.Cols("FragCurves").Index

        'get the tools we need
        Dim wp As WaterPump = GetBoundRowItem(Of WaterPump)(gridPumps, e.Row)
        If wp Is Nothing Then
            ' With no pump behind the row (the add-new row), editing the specification, baseline,
            ' failure mode and fragility cells is cancelled.
            e.Cancel = (e.Col = specCol OrElse e.Col = baseSpecCol OrElse e.Col = failCol OrElse e.Col = fragCol)
            Exit Sub
        End If

        ' The spec and baseline columns share _specEditor; SelectBaselineSpec tells it which of
        ' the two is being edited.
        If specCol = e.Col Then
            _specEditor.WaterPump = wp
            _specEditor.SelectBaselineSpec = False
        ElseIf baseSpecCol = e.Col Then
            _specEditor.WaterPump = wp
            _specEditor.SelectBaselineSpec = True
        ElseIf failCol = e.Col Then
            _fmEditor.Unreliable = wp
        ElseIf fragCol = e.Col Then
            _fcEditor.Fragile = wp
        End If
    End Sub

    ''' <summary>
    ''' Moves keyboard focus into the spec editor when it drops down.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) _
        Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the spec editor closes, recomputes the cell text by calling GetUnboundValue with a
    ''' made-up argument, so the drop-down shows the updated summary. Both columns that share this
    ''' editor are checked.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
        Handles cddcSpecs.DropDownClosed

        Dim row As Integer = gridPumps.Row
        Dim col As Integer = gridPumps.Col
        Dim specCol As Integer = gridPumps.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridPumps.Cols("BaselineSpecCol").Index

        'If it's the link spec or the base spec set the value from the selection    
        If col = specCol OrElse col = baseSpecCol Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPumps_GetUnboundValue(gridPumps, args)
            cddcSpecs.Value = args.Value
        End If

    End Sub

    ''' <summary>
    ''' Moves keyboard focus into the failure mode editor when it drops down.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) _
        Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Moves keyboard focus into the fragility editor when it drops down.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) _
        Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the failure mode summary, such as its count, once the editor closes.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
        Handles cddcFailModes.DropDownClosed

        Dim row As Integer = gridPumps.Row
        Dim col As Integer = gridPumps.Col
        Dim failCol As Integer = gridPumps.Cols("FailModes").Index

        'If it's the link spec
        If col = failCol Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPumps_GetUnboundValue(gridPumps, args)
            cddcFailModes.Value = args.Value
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the fragility summary once the editor closes, in the same way as the failure
    ''' modes.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
        Handles cddcFragCurves.DropDownClosed

        Dim row As Integer = gridPumps.Row
        Dim col As Integer = gridPumps.Col
        Dim fragCol As Integer = gridPumps.Cols("FragCurves").Index

        'If it's the link spec
        If col = fragCol Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPumps_GetUnboundValue(gridPumps, args)
            cddcFragCurves.Value = args.Value
        End If

    End Sub
#End Region
#End Region
#End Region

#Region "Grid Data Tester"
    ''' <summary>
    ''' Pump checks used both by the form's row error marks (through Test) and by the wizard tree
    ''' (through TestEntry); the network to check is set by the constructor.
    ''' </summary>
    Protected Class MyDataTester
        Inherits DataTester

        Public Property WaterNetwork As WaterNetwork

        ''' <summary>
        ''' The overload with a tree manager runs the error checks; the one without runs the to-do
        ''' task checks.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, WaterNetwork)
        End Function

        ''' <summary>
        ''' Tests pumps in list order and tags each pump's log with a navigation to index i in
        ''' "gridPumps" before merging it into one log; i is the list index, without the grid's
        ''' fixed rows added.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Dim errLog As New Log()

            For i As Integer = 0 To wn.Pumps.Count - 1
                Dim pumpLog As Log = Test(wn.Pumps(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing)
                UpdateUserData(pumpLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridPumps", nav))
                errLog.Merge(pumpLog)
            Next
            Return errLog

        End Function

        ''' <summary>
        ''' Runs the pump's checks in order into one log; the load-configuration check runs last and
        ''' its return value is the result.
        ''' </summary>
        Public Shared Function Test(ls As WaterPump) As Log
            Dim log As New Log
            ls.CheckPriority(log)
            ls.CheckInterval(log)
            ls.CheckIntervalUnits(log)
            ls.CheckPeriod(log)
            ls.CheckPeriodUnits(log)
            ls.CheckHasLoadConfigurations(log)
            Return ls.CheckLoadConfigurations(log)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, WaterNetwork)
        End Function

        ''' <summary>
        ''' Same per-pump loop and navigation tagging as ErrorTest, but it runs the notes to-do
        ''' check.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Dim errLog As New Log()

            For i As Integer = 0 To wn.Pumps.Count - 1
                Dim pumpLog As Log = TaskTest(wn.Pumps(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing)
                UpdateUserData(pumpLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridPumps", nav))
                errLog.Merge(pumpLog)
            Next
            Return errLog

        End Function

        ''' <summary>
        ''' Looks only at the pump's notes for to-do entries.
        ''' </summary>
        Public Shared Function TaskTest(ls As WaterPump) As Log
            Return ls.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(wn As WaterNetwork)
            MyBase.New
            WaterNetwork = wn
        End Sub

    End Class
#End Region

End Class
