' Shows a microgrid's thermal loads in gridThermLoads, which is bound to the microgrid's
' ThermalLoads list, and lets the user edit, reorder, sort, copy, paste, delete, copy values down
' and attach a stored load configuration read from *.msrd files. Changes go to the list itself,
' and the microgrid's added, removed and moved events hook or unhook per-load handlers, refresh
' status and push the undo pack onto the form's undo stack. The average-load and
' stored-configuration columns are unbound: GetUnboundValue computes them from the row's load, and
' SetUnboundValue resolves a combo choice against _knownStoredConfigs. That list is refilled by
' ReloadStoredDataComboData just before the column is edited. A nested tester builds per-load
' error and to-do logs, each tagged with a way to navigate back to the load's grid row.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports C1Common.UtilFuncs
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.GUI.ucLogEntryViewer
Imports Common.Threading
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports DRANONO.GUI

Public Class frmThermalLoads
    Inherits MDTMicrogridForm


#Region " Component Overrides "

#Region " Constructor Replications "

    ''' <summary>
    ''' Every overload hands its arguments to the matching base constructor and then builds the
    ''' designer controls; none of them binds the grid directly, which is done by the Microgrid
    ''' setter and OnLoad.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid)
        MyBase.New(mg)
        InitializeComponent()
    End Sub

    Public Sub New(parent As System.Windows.Forms.Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid, parent As System.Windows.Forms.Form)
        MyBase.New(mg, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As System.Windows.Forms.Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid, parent As System.Windows.Forms.Form, utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#End Region

#Region " Event Testing/Processing/Mapping "

    ''' <summary>
    ''' Checks every thermal load of one microgrid, either for usability errors or for to-do notes,
    ''' and tags each load's log with a navigation target into gridThermLoads so the user can jump
    ''' to the offending row.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Set once by the constructor; both TestEntry overrides read it.
        ''' </summary>
        Private ReadOnly _mg As Microgrid

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Walks the loads in list order, testing each one, and passes its list index li as the
        ''' navigation row with column 0. The per-load logs are merged into one. For example, errors
        ''' on the third load (li = 2) point at row 2, column 0; an empty ThermalLoads list gives an
        ''' empty log.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim errLog As New Log()

            For li As Integer = 0 To mg.ThermalLoads.Count - 1
                Dim iErrs As Log = Test(mg.ThermalLoads(li))
                Dim gridNav As New C1FlexGridRowColNavigation(li, Nothing, 0) 'thermal load grid always has index column as first col.
                UpdateUserData(iErrs, entry, New Pair(Of String, BasicNavigation)("gridThermLoads", gridNav))
                errLog.Merge(iErrs)
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' Single-load usability check; UpdateRowErrorIndicators also uses it, so the grid's row
        ''' markers and the wizard log come from the same test.
        ''' </summary>
        Public Shared Function Test(tLoad As ThermalLoad) As Log
            Return tLoad.VerifyUsability()
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Same loop and navigation tagging as ErrorTest, but it collects to-do notes instead of
        ''' usability errors.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim errLog As New Log()

            For li As Integer = 0 To mg.ThermalLoads.Count - 1
                Dim iErrs As Log = TaskTest(mg.ThermalLoads(li))
                Dim gridNav As New C1FlexGridRowColNavigation(li, Nothing, 0) 'thermal load grid always has index column as first col.
                UpdateUserData(iErrs, entry, New Pair(Of String, BasicNavigation)("gridThermLoads", gridNav))
                errLog.Merge(iErrs)
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' The first parameter is left at its default and the second is passed as True.
        ''' </summary>
        Public Shared Function TaskTest(tLoads As ThermalLoad) As Log
            Return tLoads.CheckNotesForToDos(, True)
        End Function

        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub
    End Class

    ''' <summary>
    ''' Exposes the private tester only through the wizard tester interface.
    ''' </summary>
    Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Empty list bound to the grid when there is no microgrid, and passed as the second source in
    ''' every RebindGrid call; one shared instance serves every form of this type.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LOAD_SRC As New UIDObservableKeyedBindingList(Of ThermalLoad)()

#End Region

#Region " Display Message Manager "

    '''<summary>
    ''' The log message manager which will display thermal load remove failed messages.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , ,
                               True, , "Deletion Failed")

    ''' <summary>
    ''' The log message manager which will display thermal load add failed messages.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , ,
                               True, , "Addition Failed")

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Used to determine the sort state for thermal loads.
    ''' </summary>
    Private _thermLoadSortUndo As UndoableSort(Of ThermalLoad)

    ''' <summary>
    ''' The load that should be selected and scrolled to when the form loads.
    ''' </summary>
    Private _initSel As ThermalLoad = Nothing

#End Region

#Region " Private Members - Stored Thermal Load Data Handling "

    ''' <summary>
    ''' Message manager for displaying stored configuration load read failures
    ''' </summary>
    Protected Shared ReadOnly MMStoredConfigReadFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , ,
                               True, , "Stored Configuration Read Failed")

    ''' <summary>
    ''' The known available configurations of stored thermal load data.
    ''' </summary>
    Private ReadOnly _knownStoredConfigs As New List(Of StoredTierLoadConfiguration)(10)

    ''' <summary>
    ''' The data directory for stored thermal load configurations.
    ''' </summary>
    Private _storedDataDir As String = Nothing

#End Region

#Region " Private Static Members "

    ''' <summary>
    ''' Maps some property names to their descriptions.
    ''' </summary>
    Private Shared ReadOnly TL_PROP_DESCS As IDictionary(Of String, String)
    ''' <summary>
    ''' Runs once, before the class is first used. It fills the tooltip description map, whose keys
    ''' are grid column names that this form uses elsewhere (for example "AvgLoadCol" and
    ''' "StoredConfigCol"), and then adds the shared entity column descriptions.
    ''' </summary>
    Shared Sub New()
        Dim props As New Dictionary(Of String, String)

        props.Add("Interval", "The total number of time units of the overall data set.")
        props.Add("IntervalUnits", "The time units that describe the duration of the overall data set.")
        props.Add("Period", "The number of units of time between data samples of this data set.")
        props.Add("PeriodUnits", "The units of time between data samples of this data set.")
        props.Add("AvgLoadCol", "The time weighted average of this thermal load.")
        props.Add("StoredConfigCol", "The selected stored pre-defined load if there is one chosen.")
        TL_PROP_DESCS = props

        AddEntityColumnDescriptions(TL_PROP_DESCS, "thermal load")
    End Sub

#End Region

#Region " Events Subscribed "

    ''' <summary>
    ''' Repaints the grid after any undo stack change, so undone or redone values and the unbound
    ''' columns are redrawn.
    ''' </summary>
    Private Sub myUndoStack_Changed(ByVal sender As UndoStack, ByVal args As EventArgs) Handles myUndoStack.Changed
        gridThermLoads.Invalidate()
    End Sub

#End Region

#Region " Protected Overrides "

#Region " Microgrid property access "

    ''' <summary>
    ''' Rebinds the grid on setting the microgrid
    ''' </summary>
    Public Overrides Property Microgrid() As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(mg As Microgrid)
            ' The grid is detached onto the empty source before the base switches microgrids. It
            ' is then rebound by RebindLoadGrid, which falls back to the empty source when mg is
            ' Nothing.
            RebindGrid(gridThermLoads, EMPTY_LOAD_SRC, EMPTY_LOAD_SRC, AddressOf list_SortApplied)
            MyBase.Microgrid = mg
            RebindLoadGrid()
        End Set
    End Property


#End Region

#Region " Error/Todo Indication Setup "

    ''' <summary>
    ''' Updates the error indicators on all of this form's children.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns>The Log that can be used to collect errors about the form.</returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) _
        As Log
        ' The base indicators are updated first, and the grid row indicators are then merged into
        ' the same log, which is returned.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the error indicators on this form's grid.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridThermLoads, True, False)
    End Sub

#End Region

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Only OnLoad reads this value, so it takes effect only when set before the form loads.
    ''' </summary>
    Public WriteOnly Property InitialSelection() As ThermalLoad
        Set(load As ThermalLoad)
            _initSel = load
        End Set
    End Property

#End Region

#Region " Protected Methods "

#Region " OnXXXX Methods "

    ''' <summary>
    ''' Does some additional form customization on load.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' In the designer, the grid setup, binding and data maps below are skipped.
        If DesignMode Then Return

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridThermLoads)

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridThermLoads, _initSel)
        End If

        RebindLoadGrid()
        ' The units combos are limited to the allowed subsets on ThermalLoad and show each enum
        ' value by name.
        gridThermLoads.Cols("IntervalUnits").DataMap =
            GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                            ThermalLoad.ALLOWED_INTERVAL_UNITS)
        gridThermLoads.Cols("PeriodUnits").DataMap =
            GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                            ThermalLoad.ALLOWED_PERIOD_UNITS)

        'Set up the default generator.
        ucThermData.DataFolder = "Thermal"
        ' The embedded thermal data control defaults to the "Thermal" folder and the thermal
        ' default generator configuration.
        ucThermData.DefaultGenerator = DataGeneratorConfig.GetDefaultThermalLoadConfiguration
    End Sub

#End Region

    ''' <summary>
    ''' The thermal load of the grid's current selection.
    ''' </summary>
    Protected ReadOnly Property SelectedThermalLoad() As ThermalLoad
        Get
            ' Gives the load bound to the grid's current selection.
            Return GetSelectedBoundRowItem(Of ThermalLoad)(gridThermLoads)
        End Get
    End Property

    ''' <summary>
    ''' Connects the specified thermal load to this form.
    ''' </summary>
    ''' <param name="l">The thermal load to connect.</param>
    Protected Overridable Sub AddThermalLoadHandlers(l As ThermalLoad)
        ' Nothing is ignored; otherwise the load's value events are wired to this form so its
        ' property changes reach the form's handlers.
        If l Is Nothing Then Return

        AddAllAffiliatedValueEvents(Of frmThermalLoads, ThermalLoad)(l, Me)
    End Sub

    ''' <summary>
    ''' Handlers are connected for each thermal load of the microgrid.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()

        ' With no microgrid only the base handlers are attached.
        If myMicrogrid Is Nothing Then Return

        ' Attaches value handlers to each load currently in the list; loads added later are hooked
        ' by myMicrogrid_AddedThermalLoad.
        ExecuteForEach(myMicrogrid.ThermalLoads, AddressOf AddThermalLoadHandlers, 500)
    End Sub

    ''' <summary>
    ''' Disconnects a thermal load from this form.
    ''' </summary>
    ''' <param name="l"></param>
    Protected Overridable Sub RemoveThermalLoadHandlers(l As ThermalLoad)
        If l Is Nothing Then Return

        RemoveAllAffiliatedValueEvents(Of frmThermalLoads, ThermalLoad)(l, Me)
    End Sub

    ''' <summary>
    ''' Mirror of AddMicrogridHandlers; loads removed later are unhooked by
    ''' myMicrogrid_RemovedThermalLoad.
    ''' </summary>
    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()
        If myMicrogrid Is Nothing Then Exit Sub
        ExecuteForEach(myMicrogrid.ThermalLoads, AddressOf RemoveThermalLoadHandlers, 500)
    End Sub


#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Each bound row is marked using MyDataTester.Test, and the resulting log is merged into
    ''' errLog and returned.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of ThermalLoad)(gridThermLoads,
                                     AddressOf MyDataTester.Test))

        Return errLog
    End Function

    ''' <summary>
    ''' With no microgrid the grid shows the empty source; otherwise it binds to the live
    ''' ThermalLoads list. Both cases route sort notifications to list_SortApplied.
    ''' </summary>
    Private Sub RebindLoadGrid()
        If myMicrogrid Is Nothing Then
            RebindGrid(gridThermLoads, EMPTY_LOAD_SRC, EMPTY_LOAD_SRC,
                       AddressOf list_SortApplied)
            Return
        End If
        RebindGrid(gridThermLoads, myMicrogrid.ThermalLoads, EMPTY_LOAD_SRC,
                   AddressOf list_SortApplied)
    End Sub

#Region " Grid Handling (list/show) "

    ''' <summary>
    ''' Rows with no bound load, such as fixed header rows, get no value. Columns are found by name
    ''' on each call, so their positions can change without breaking this.
    ''' </summary>
    Private Sub gridThermLoads_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridThermLoads.GetUnboundValue
        Dim tLoad As ThermalLoad = GetBoundRowItem(Of ThermalLoad)(gridThermLoads, e.Row)
        If tLoad Is Nothing Then Exit Sub

        'a column that shows the tierload's average value.  
        Dim avgLoadCol As Integer = gridThermLoads.Cols("AvgLoadCol").Index
        If e.Col = avgLoadCol Then
            ' The average column shows the second element of the load's LoadValues.
            e.Value = tLoad.LoadValues.Second
            Exit Sub
        End If

        'a column that allows referencing a stored data configuration to a tierload.
        Dim storedConfigCol As Integer = gridThermLoads.Cols("StoredConfigCol").Index
        If e.Col = storedConfigCol Then
            e.Value = tLoad.StoredConfiguration
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' The data editor is given a load only when exactly one load is selected; no selection or
    ''' several loads clear it.
    ''' </summary>
    Private Sub gridThermLoads_SelChange(sender As Object, e As EventArgs) Handles gridThermLoads.SelChange
        Dim selLoads = GetSelectedBoundRowItems(Of ThermalLoad)(gridThermLoads, False)
        ucThermData.LoadContainer = If(selLoads.Count = 1, selLoads.First, Nothing)
    End Sub

    Private Sub cmsThermLoads_Opening(sender As Object, e As CancelEventArgs) Handles cmsThermLoads.Opening
        ' The menu opens only if CheckShouldCopyDown allows it and the selection reaches past the
        ' StringID column. For example, with StringID at column 2, a selection ending at column 2
        ' is cancelled, while one ending at column 3 opens the menu.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridThermLoads)
        If e.Cancel = False Then
            If gridThermLoads.Selection.c2 <= gridThermLoads.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub gridThermLoads_MouseMove(sender As Object, e As MouseEventArgs) Handles gridThermLoads.MouseMove
        HandleAllToolTip(Me.gridThermLoads, TL_PROP_DESCS, toolTip, 13, e)
    End Sub

    ''' <summary>
    ''' The combo choices are rebuilt from disk each time the stored-configuration cell is edited,
    ''' which also refreshes _knownStoredConfigs for SetUnboundValue.
    ''' </summary>
    Private Sub gridThermLoads_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridThermLoads.BeforeEdit
        Dim stCol As Integer = gridThermLoads.Cols("StoredConfigCol").Index
        If e.Col = stCol Then
            ReloadStoredDataComboData()
        End If
    End Sub

    ''' <summary>
    ''' The incoming value is treated as a stored-configuration combo choice. "&lt;None&gt;" is the
    ''' same text that ReloadStoredDataComboData puts first in the list.
    ''' </summary>
    Private Sub gridThermLoads_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridThermLoads.SetUnboundValue
        Dim tLoad As ThermalLoad = GetBoundRowItem(Of ThermalLoad)(gridThermLoads, e.Row)
        If tLoad Is Nothing Then Return

        'Because of the restrictions that C1FlexGrid puts on having combo boxes display keys and values...
        If e.Value.ToString() = "<None>" Then
            'We've selected no stored data.
            tLoad.StoredConfiguration = Nothing
            Return
        End If

        ' Linear search by StringID, where the first match wins. If nothing matches, for instance
        ' because a file was removed after the list was built, the load is left unchanged.
        Dim selProfile As StoredTierLoadConfiguration = Nothing
        For Each config In _knownStoredConfigs
            If config.StringID = e.Value.ToString Then
                selProfile = config
                Exit For
            End If
        Next

        If selProfile Is Nothing Then Return

        'Set the profile to this stored data’s same profile type; then overwrite OUR data with the stored profile’s
        'data…  
        Dim oldCur = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Try
            ' A log with errors leaves the load's previous configuration in place. Any non-empty
            ' log, including one with only non-error entries, is shown to the user.
            Dim readLog = selProfile.LoadConfigurationData(, True)
            'If errors, bring up a msg box and don't set anything.
            If Not readLog.HasErrors Then
                tLoad.StoredConfiguration = selProfile
            End If

            If Not readLog.IsEmpty Then
                MMStoredConfigReadFailed.Show(readLog)
            End If
        Finally
            Me.Cursor = oldCur
        End Try
    End Sub


#End Region

#Region " Microgrid event processing "

    ''' <summary>
    ''' The new load gets its handlers, the form's four-flag indexer is set with the third flag
    ''' True, and the microgrid's undo pack is pushed so the addition can be undone.
    ''' </summary>
    Private Sub myMicrogrid_AddedThermalLoad(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.AddedThermalLoad
        AddThermalLoadHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' The cancel handlers set the same indexer with the third flag False.
    ''' </summary>
    Private Sub myMicrogrid_AddThermalLoadCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of ThermalLoad)) Handles myMicrogrid.AddThermalLoadCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        'Reset only the error status forms since the item did not get added.
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Mirror of the add handler: it unhooks the load, refreshes status and pushes the removal's
    ''' undo pack.
    ''' </summary>
    Private Sub myMicrogrid_RemovedThermalLoad(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.RemovedThermalLoad
        RemoveThermalLoadHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myMicrogrid_RemoveThermalLoadCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of ThermalLoad)) Handles myMicrogrid.RemoveThermalLoadCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        'Reset only the error status forms since the item did not get removed.
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' A move is handled like any property change of the list.
    ''' </summary>
    Private Sub myMicrogrid_MovedThermalLoad(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.MovedThermalLoad
        'Moved Event
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myMicrogrid_MoveThermalLoadCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of ThermalLoad)) Handles myMicrogrid.MoveThermalLoadCanceled
        'Move Canceled Event
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' The grid's own row move is cancelled, and the move is applied to the microgrid list instead,
    ''' converting grid rows to list indices by subtracting the fixed rows. With one fixed row,
    ''' dragging grid row 3 to position 1 moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridThermLoads_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridThermLoads.BeforeDragRow
        e.Cancel = True
        Dim fixedRow As Integer = gridThermLoads.Rows.Fixed
        myMicrogrid.ThermalLoads.Move(e.Row - fixedRow, e.Position - fixedRow)
    End Sub

    ''' <summary>
    ''' BeforeGridSort records the sort in _thermLoadSortUndo, labelled with the column caption, and
    ''' AfterSort completes it with the same field, so the two handlers work as a pair.
    ''' </summary>
    Private Sub gridThermLoads_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
        Handles gridThermLoads.BeforeSort
        BeforeGridSort(Of ThermalLoad)(gridThermLoads, _thermLoadSortUndo, "thermal load",
                                       gridThermLoads.Cols(e.Col).Caption)
    End Sub

    Private Sub gridThermLoads_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
        Handles gridThermLoads.AfterSort
        Me.AfterGridSort(Of ThermalLoad)(gridThermLoads, _thermLoadSortUndo)
    End Sub


#End Region

#Region " Grid File handling (io stuff) "

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes, and Delete deletes; Delete is checked last and ignores
    ''' modifiers.
    ''' </summary>
    Private Sub gridThermLoads_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles gridThermLoads.KeyDown
        'Handle the select items
        Dim ctrlDn As Boolean = e.Control
        If ctrlDn AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlDn AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(ByVal e As KeyEventArgs)
        ' The key counts as handled only when at least one load was actually deleted.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, ThermalLoad)(
            gridThermLoads, myMicrogrid.ThermalLoads,
            EachWordUpper(GetTypeName(Of ThermalLoad)("Name")), myMicrogrid.GetTypeAndIDString) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        ' Pasted loads go into the microgrid's list, errors are reported through MMPasteErrors,
        ' and the key is always marked handled.
        PasteItemsFromClipboard(Of Guid, ThermalLoad)(myMicrogrid.ThermalLoads, gridThermLoads,
                                                      True,
                                                      EachWordUpper(
                                                          GetTypeName(Of ThermalLoad)("Name")),
                                                      myMicrogrid.GetTypeAndIDString,
                                                      MMPasteErrors,
                                                      myMicrogrid)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim itemsToCopy As IReadOnlyCollection(Of ThermalLoad) =
                GetSelectedBoundRowItems(Of ThermalLoad)(gridThermLoads, True)
        ' With nothing selected the key is left unhandled.
        If itemsToCopy.Count > 0 Then
            CopyItemsToClipboard(Of ThermalLoad)(itemsToCopy, "Archive")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Binds the current row's load, the live list and the grid selection, so each call only
    ''' supplies the column and a getter/setter pair.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, ByVal valGet As Func(Of ThermalLoad, ValT),
                   ByVal specSet As Action(Of ThermalLoad, ValT))
        UtilFuncs.DoCopyDown(Of ThermalLoad, ValT)(
            GetBoundRowItem(Of ThermalLoad)(gridThermLoads, gridThermLoads.Row),
            myMicrogrid.ThermalLoads, gridThermLoads.Selection, forCol, li, valGet,
            specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' The current row's load is the copy source; without one nothing happens.
        Dim l = GetBoundRowItem(Of ThermalLoad)(gridThermLoads, gridThermLoads.Row) : If l Is Nothing Then Return

        Dim csel = gridThermLoads.Selection

        Dim stCol As Integer = gridThermLoads.Cols("StoredConfigCol").Index
        Dim iCol As Integer = gridThermLoads.Cols("Interval").Index
        Dim iuCol As Integer = gridThermLoads.Cols("IntervalUnits").Index
        Dim pCol As Integer = gridThermLoads.Cols("Period").Index
        Dim puCol As Integer = gridThermLoads.Cols("PeriodUnits").Index
        Dim noteCol As Integer = gridThermLoads.Cols("Notes").Index

        ' The source position is taken from the list rather than the grid row, so it follows the
        ' item even when the grid is sorted.
        Dim li As Integer = myMicrogrid.ThermalLoads.IndexOf(l)
        ' Every setter below writes through the pack-taking property, so all six columns gather in
        ' one sequential UndoPack that is pushed once and undone as a single step.
        Dim pack As New UndoPack("Copy all selected items from " & l.GetTypeAndIDString &
                                 " down to all thermal loads below.",
                                 ICompoundUndoable.BehaviorType.Sequential)

        DoCopyDown(stCol, li, Function(spec) spec.StoredConfiguration,
                   Sub(spec, val) spec.StoredConfiguration(pack) = val)
        DoCopyDown(iCol, li, Function(spec) spec.Interval,
                   Sub(spec, val) spec.Interval(pack) = val)
        DoCopyDown(iuCol, li, Function(spec) spec.IntervalUnits,
                   Sub(spec, val) spec.IntervalUnits(pack) = val)
        DoCopyDown(pCol, li, Function(spec) spec.Period,
                   Sub(spec, val) spec.Period(pack) = val)
        DoCopyDown(puCol, li, Function(spec) spec.PeriodUnits,
                   Sub(spec, val) spec.PeriodUnits(pack) = val)
        DoCopyDown(noteCol, li, Function(spec) spec.Notes,
                   Sub(spec, val) spec.Notes(pack) = val)
        UndoStack.Push(pack)
    End Sub

#End Region

#Region " Stored Thermal Load Data Handling "

    ''' <summary>
    ''' Reloads the stored data choices for the stored configuration combo of the grid.
    ''' </summary>
    Private Sub ReloadStoredDataComboData()
        ' Rebuilds both _knownStoredConfigs and the combo text from the *.msrd files in the data
        ' directory. For example, two files with IDs A and B give "<None>|A|B|", which is trimmed
        ' to "<None>|A|B"; with no files the list is just "<None>".
        Dim ddir As String = StoredProfileDataDirectory
        _knownStoredConfigs.Clear()
        Dim fileNames = IO.Directory.GetFiles(ddir, "*.msrd")
        Dim strChoices As String = "<None>|"
        For Each nm In fileNames
            Dim cfg = New StoredTierLoadConfiguration(nm)
            _knownStoredConfigs.Add(cfg)
            strChoices &= cfg.StringID & "|"
        Next

        strChoices = strChoices.Trim("|"c)

        Dim stCol = gridThermLoads.Cols("StoredConfigCol")
        ' The ComboList is assigned only when its text changed.
        If stCol.ComboList <> strChoices Then stCol.ComboList = strChoices
    End Sub

    Public ReadOnly Property StoredProfileDataDirectory() As String
        Get
            ' The directory is created lazily on first access and then cached; a null or empty
            ' value triggers another creation call.
            If String.IsNullOrEmpty(_storedDataDir) Then _storedDataDir = Driver.MakeThermalLoadDataDirectory()
            Return _storedDataDir
        End Get
    End Property

    Public Event SavedProfile(sender As frmThermalLoads, args As SingleValueEventArgs(Of String))

#End Region

#End Region

End Class
