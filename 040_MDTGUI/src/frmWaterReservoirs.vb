Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing


''' <summary>
''' Editor for the reservoirs of one WaterNetwork. The grid is bound to the network's reservoir
''' list, so adds, removes and moves go through that list and come back here as events that push
''' their undo packs.
''' </summary>
Public Class frmWaterReservoirs : Inherits MDTWaterNetForm

#Region " Data "

    ''' <summary>
    ''' THe message manager to display when failing to remove water reservoirs
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, LogMessageManager.Style.OK, New Size(500, 125),
                                                                           Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' THe message manager to display when failing to add water reservoirs
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, LogMessageManager.Style.OK, New Size(500, 125),
                                                                           Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' An empty data source for use when no WaterNetwork is bound.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESERVOIR_SRC As New Databinding.UIDObservableKeyedBindingList(Of WaterReservoir)

    ''' <summary>
    ''' Tooltip text keyed by grid column name. It is Shared, so every open reservoir form reads the
    ''' same entries, and ResetColumnDesriptions rewrites the "BaseHead" entry in place.
    ''' </summary>
    Private Shared ReadOnly WR_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Provides the means to translate a sort executed from the UI into an undoable action for the reservoir grid.
    ''' </summary>
    Private _reservoirSortUndo As Undoing.UndoableSort(Of WaterReservoir)

    ''' <summary>
    ''' THe message for reporting an inability to read/parse a stored configuration file.
    ''' </summary>
    Protected Shared ReadOnly MMStoredConfigReadFailed As New LogMessageManager(PROTO_PROVIDER, LogMessageManager.Style.OK, New Size(500, 125),
                                                                           Nothing, "", "", -1, True, False, "Stored Configuration Read Failed")


    Private _initSel As WaterReservoir = Nothing

    ''' <summary>
    ''' Rebuilt each time a stored-configuration cell starts editing. SetUnboundValue looks up the
    ''' chosen StringID only in this list.
    ''' </summary>
    Private ReadOnly _knownStoredConfigs As New List(Of StoredTierLoadConfiguration)(10)

    ''' <summary>
    ''' Created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Filled on first use by StoredProfileDataDirectory.
    ''' </summary>
    Private _storedDataPth As String = Nothing

    Shared Sub New()
        WR_PROP_DESC = New Dictionary(Of String, String) From {
            {"BaseHead", WaterReservoir.BaseHeadDescription},
            {"Period", "The amount of time between data points in the data set."},
            {"PeriodUnits", "The units of the amount of time between data points."},
            {"Interval", "The full duration of all data provided."},
            {"IntervalUnits", "The units of the provided full duration of all data."},
            {"AvgHeadCol", "The average head for this reservoir."}
        }
        ' Adds the shared entity column descriptions, using "reservoir" as the noun, after the
        ' form-specific entries.
        UtilFuncs.AddEntityColumnDescriptions(WR_PROP_DESC, "reservoir")
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets a value that specifies the WaterNetwork whose reservoirs are to be edited in this form.
    ''' (as opposed to the currently-loaded WaterNetwork)
    ''' </summary>
    Public Overrides Property WaterNetwork() As WaterNetwork
        Get
            Return MyBase.WaterNetwork
        End Get
        Set(ByVal value As WaterNetwork)

            'Disconnect the old reservoirs
            gridReservoirs.RebindGrid(EMPTY_RESERVOIR_SRC,
                                      EMPTY_RESERVOIR_SRC, AddressOf list_SortApplied)

            ' The grid is bound to the empty source before the network is swapped and rebound
            ' afterward. This keeps the grid from showing the old list during the change.
            MyBase.WaterNetwork = value

            'Reconnect the reservoirs
            RebindReservoirGrid()

        End Set
    End Property


    ''' <summary>
    ''' Creates a data tester for the reservoirs of a specified WaterNetwork.
    ''' </summary>
    ''' <param name="wn">The WaterNetwork whose reservoirs are to be tested.</param>
    ''' <returns>an IWizardGridEntryTester.</returns>
    Public Shared Function CreateDataTester(ByVal wn As WaterNetwork) As Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    ''' <summary>A private class to serve as a DataTester for this form.</summary>
    Private Class MyDataTester : Inherits DataTester

        Private ReadOnly _wn As WaterNetwork

        ''' <summary>
        ''' Determines the table-entry value for a specified entry
        ''' </summary>
        ''' <returns>An empty string if there is no problem, and a string otherwise</returns>
        ''' <remarks>
        ''' If this method is overridden, the result of a call to this base method
        ''' must be included before the function return logic.</remarks>
        Public Overrides Function TestEntry(ByVal entry As Wizard.GUI.WizardTreeEntry,
                                            ByVal mgr As Wizard.GUI.WizardTreeManager) As Log
            ' Checks every reservoir in the network, not just the one under the entry; the entry
            ' is not used.
            Return ErrorTest(entry, _wn)
        End Function

        ''' <summary>
        ''' Tests for data-entry errors for reservoirs in this.WaterNetwork.
        ''' </summary>
        ''' <param name="entry">The entry (which must manage a WaterReservoir list item)</param>
        ''' <param name="wn">The WaterNetwork to check</param>
        ''' <returns>An IEnumerable(Of Log.Entry) containing any errors.</returns>
        Public Shared Function ErrorTest(ByVal entry As Wizard.GUI.WizardTreeEntry,
                                         ByVal wn As WaterNetwork) As Log

            'Gather the errors for all reservoirs in the WaterNetwork
            Dim result As New Log

            ' wn must not be Nothing.
            For Each reservoir As WaterReservoir In wn.Reservoirs
                ' Each reservoir adds its own problems into the shared result, so one Log covers
                ' the whole network.
                DirectCast(reservoir, SiteDataResource).VerifyUsability(result)
            Next

            Return result

        End Function

        ''' <summary>
        ''' Tests for data-entry errors for a specified reservoir
        ''' </summary>
        Public Shared Function Test(wr As WaterReservoir) As Log
            ' Passing Nothing means the returned Log holds only this reservoir's messages.
            Return DirectCast(wr, SiteDataResource).VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Determines whether the ToDo's exist for any of the reservoirs (pending) --  
        ''' overriding of a standard approach for this form.
        ''' </summary>
        ''' <returns>An empty IEnumerable(of Log.Entry) if there is no problem, and 
        ''' a IEnumerable(of Log.Entry) of one entry otherwise</returns>
        ''' <remarks>
        ''' If this method is overridden, the result of a call to this base method
        ''' must be included before the function return logic.
        ''' </remarks>
        Public Overrides Function TestEntry(ByVal entry As Wizard.GUI.WizardTreeEntry) As Log
            Return TaskTest(entry, _wn)
        End Function

        ''' <summary>
        ''' Tests for ToDo's for the specified water network
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As Wizard.GUI.WizardTreeEntry,
                                        wn As WaterNetwork) As Log

            'Check the notes on each reservoir
            Return wn.Reservoirs.CheckNotesForToDos(Nothing, True)

        End Function

        ''' <summary>
        ''' Tests for ToDo's for the specified reservoir
        ''' </summary>
        Public Shared Function TaskTest(wr As WaterReservoir) As Log
            Return wr.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' Initializes myself with a certain WaterNetwork
        ''' </summary>
        Public Sub New(ByVal wn As WaterNetwork)
            _wn = wn
        End Sub

    End Class

    ''' <summary>
    ''' Updates all error indicators, including those of the reservoir rows.
    ''' </summary>
    ''' <param name="errLog">An optional log to which to add messages generated by this method</param>
    ''' <returns>A Log containing messages generated by this process.</returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The base indicators are updated first; the row results are then merged into the same
        ' log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Public ReadOnly Property StoredProfileDataDirectory As String
        Get
            ' Resolved once and cached. A null or empty result is tried again on the next read.
            If String.IsNullOrEmpty(_storedDataPth) Then _storedDataPth = Driver.MakeDataDirectory("Reservoirs")
            Return _storedDataPth
        End Get
    End Property

    ''' <summary>
    ''' Read only in OnLoad, so it must be set before the form loads; setting it later has no
    ''' effect.
    ''' </summary>
    Public WriteOnly Property InitialSelection As WaterReservoir
        Set(value As WaterReservoir)
            _initSel = value
        End Set
    End Property

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)

        ' In the designer no network is bound, and ResetColumnDesriptions below reads myWaterNet.
        If DesignMode Then Exit Sub

        'Initialize the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridReservoirs, True, True)

        'Load the grids
        RebindReservoirGrid()
        ' Must follow RebindReservoirGrid so the row for this reservoir exists.
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridReservoirs, _initSel)

        'Establish corresponding fields from the grids to the notes
        _notesBinder = New FlexGridNoteEditorTie(Me.gridReservoirs, "Notes")

        ' Set the comboboxes for gridReservoirs
        gridReservoirs.Cols("IntervalUnits").DataMap =
            GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name",
                                                            SiteDataResource.ALLOWED_INTERVAL_UNITS)

        ' Both unit columns only offer the subsets SiteDataResource allows, not the whole enum.
        gridReservoirs.Cols("PeriodUnits").DataMap =
            GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name",
                                                            SiteDataResource.ALLOWED_PERIOD_UNITS)

        ucReservoirData.DataFolder = "Reservoirs"
        ' Needs myWaterNet to be set, because it reads the unit system.
        ResetColumnDesriptions()

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'Disconnect the current reservoirs
        gridReservoirs.RebindGrid(EMPTY_RESERVOIR_SRC,
                                  EMPTY_RESERVOIR_SRC, AddressOf list_SortApplied)

        ' Runs after the grid is unbound from the network's reservoirs.
        _notesBinder.Close()

    End Sub

    ''' <summary>
    ''' Enables me to clear any reservoir error indicators.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gridReservoirs.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Overrides me to make sure that reservoir handlers are 
    ''' connected as well.
    ''' </summary>
    Protected Overrides Sub AddWaterNetHandlers()

        MyBase.AddWaterNetHandlers()
        If myWaterNet IsNot Nothing Then
            ' Remove below mirrors this, so each reservoir gets its handlers added and removed in
            ' pairs.
            ExecuteForEach(myWaterNet.Reservoirs, Sub(b) AddReservoirHandlers(b), 500)
        End If

    End Sub

    ''' <summary>
    ''' Overrides me to make sure that the reservoirs' handlers are removed as well.
    ''' </summary>
    Protected Overrides Sub RemoveWaterNetHandlers()

        MyBase.RemoveWaterNetHandlers()
        If myWaterNet IsNot Nothing Then
            ExecuteForEach(myWaterNet.Reservoirs, Sub(b) RemoveReservoirHandlers(b), 500)
        End If

    End Sub

    Protected Overridable Sub AddReservoirHandlers(ByVal wr As WaterReservoir)

        ' Nothing is skipped so list events with no item do no harm.
        If wr Is Nothing Then Exit Sub
        UtilFuncs.AddAllAffiliatedValueEvents(wr, Me)

    End Sub

    Protected Overridable Sub RemoveReservoirHandlers(ByVal wr As WaterReservoir)

        If wr Is Nothing Then Exit Sub
        UtilFuncs.RemoveAllAffiliatedValueEvents(wr, Me)

    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Closes any open cell editor so it doesn't keep a value from before the redo.
        Me.gridReservoirs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Same as after redo: the open editor must not keep a value from before the undo.
        Me.gridReservoirs.FinishEditing()
    End Sub

    Private Sub ResetColumnDesriptions()
        Dim presUnits As String = myWaterNet.UnitSystem.Pressure.ToUnitString(True)
        ' Fills the placeholder in BaseHeadDescription with the current pressure units. Because
        ' the dictionary is Shared, the last form to run this sets the text for all of them.
        WR_PROP_DESC("BaseHead") =
            String.Format(WaterReservoir.BaseHeadDescription, presUnits)
    End Sub

    Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) Handles myWaterNet.ChangedUnitSystem
        ' Keeps the BaseHead tooltip in step when the network's units change.
        ResetColumnDesriptions()
    End Sub

    ''' <summary>
    ''' Updates the gridReservoirs
    ''' </summary>
    Private Sub myWaterNet_MovedWaterReservoir(sender As WaterNetwork,
                                              args As Databinding.MovedListItemWithUndoEventArgs(Of WaterReservoir)) Handles myWaterNet.MovedWaterReservoir

        ' A move is treated like any property change, so all rows are refreshed.
        Me.entity_ChangedProp_ForAll(sender, args)

    End Sub

    ''' <summary>
    ''' Enables the user to be informed when moving a WaterReservoir is cancelled.
    ''' </summary>
    Private Sub myWaterNet_MoveWaterReservoirCanceled(sender As WaterNetwork,
                                              args As Databinding.MoveListItemCanceledEventArgs(Of WaterReservoir)) Handles myWaterNet.MoveWaterReservoirCanceled

        Me.entity_ChangePropCanceled(sender, args)

    End Sub


    ''' <summary>
    ''' Reloads the gridReservoirs
    ''' </summary>
    Private Sub RebindReservoirGrid()
        ' Bind the grid to the Reservoir list.
        gridReservoirs.RebindGrid(myWaterNet.Reservoirs, EMPTY_RESERVOIR_SRC, AddressOf list_SortApplied)
    End Sub

    Private Sub gridReservoirs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
            Handles gridReservoirs.GetUnboundValue

        ' The new-row placeholder has no bound item, so it gets no unbound value.
        Dim wr = gridReservoirs.GetBoundRowItem(Of WaterReservoir)(e.Row)
        If wr Is Nothing Then Exit Sub
        Dim col = gridReservoirs.Cols("AvgHeadCol").Index
        If e.Col = col Then
            ' The average-head column shows the second of the reservoir's load values.
            e.Value = wr.LoadValues.Second
        Else

            ' Stored configuration Column?
            col = gridReservoirs.Cols("StoredConfigCol").Index
            If e.Col = col Then
                e.Value = wr.StoredConfiguration
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the display of the parts of reservoirs data.
    ''' </summary>
    Private Sub gridReservoirs_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles gridReservoirs.SelChange

        Dim Reservoirs = gridReservoirs.GetSelectedBoundRowItems(Of WaterReservoir)(False)
        ' The load panel shows data only when exactly one reservoir is selected; zero or several
        ' selected clears it.
        ucReservoirData.LoadContainer = If(Reservoirs.Count = 1, Reservoirs.First, Nothing)
    End Sub

    Private Sub gridReservoirs_BeforeEdit(sender As Object, e As RowColEventArgs) _
            Handles gridReservoirs.BeforeEdit
        Dim col = gridReservoirs.Cols("StoredConfigCol").Index
        If e.Col = col Then
            ' The file list is read again right before each edit, so files added since the last
            ' edit appear.
            Call ReloadStoredDataComboData()
        End If
    End Sub

    Private Sub gridReservoirs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
            Handles gridReservoirs.SetUnboundValue
        Dim wr = gridReservoirs.GetBoundRowItem(Of WaterReservoir)(e.Row)
        If wr Is Nothing Then Exit Sub

        ' Stored configuration Column?
        Dim col = gridReservoirs.Cols("StoredConfigCol").Index
        If e.Col = col Then

            'User selected blank
            If e.Value.ToString = "<None>" Then
                wr.StoredConfiguration = Nothing
                Exit Sub
            End If

            ' Find matching Configuration
            Dim match As StoredTierLoadConfiguration = Nothing
            For Each stlc In _knownStoredConfigs
                ' Matching is by StringID. With duplicate IDs the first file wins, and with no
                ' match the reservoir is left unchanged.
                If stlc.StringID = e.Value.ToString Then
                    match = stlc
                    Exit For
                End If
            Next

            ' Set Configuration
            If match IsNot Nothing Then

                Dim oldCurs = Me.Cursor
                Me.Cursor = Cursors.WaitCursor
                Try
                    ' The data is loaded before it is assigned; the configuration is kept only if
                    ' loading gave no errors.
                    Dim log = match.LoadConfigurationData(Nothing, True)
                    If Not log.HasErrors Then
                        wr.StoredConfiguration = match
                    End If
                    ' Messages are shown even when the load succeeded, so warnings still reach the
                    ' user.
                    If Not log.IsEmpty Then
                        MMStoredConfigReadFailed.Show(log)
                    End If
                Finally
                    ' Runs in Finally so the cursor comes back even if loading throws.
                    Me.Cursor = oldCurs
                End Try
            End If
        End If
    End Sub

    Private Sub ReloadStoredDataComboData()

        Dim StoredCfgs = StoredProfileDataDirectory

        _knownStoredConfigs.Clear()
        Dim s = IO.Directory.GetFiles(StoredCfgs, "*.msrd")
        ' Example: two files with StringIDs A and B give "<None>|A|B|", and the Trim makes that
        ' "<None>|A|B". With no files the list is just "<None>".
        Dim ComboString As String = "<None>|"
        For Each ds In s
            Dim stlc As StoredTierLoadConfiguration = New StoredTierLoadConfiguration(ds)
            _knownStoredConfigs.Add(stlc)
            ComboString &= stlc.StringID & "|"
        Next
        ComboString = ComboString.Trim("|"c)
        With gridReservoirs.Cols("StoredConfigCol")
            ' The combo list is assigned only when it changed, so repeated edits don't keep
            ' resetting the column.
            If Not .ComboList = ComboString Then .ComboList = ComboString
        End With

    End Sub

    Private Sub gridReservoirs_BeforeDragRow(sender As Object, e As DragRowColEventArgs) _
            Handles gridReservoirs.BeforeDragRow

        ' The grid's own row drag is cancelled, and the model list is moved instead. The grid then
        ' follows from the list's move event, and the move can be undone.
        e.Cancel = True
        ' Grid rows count the fixed header rows and list indexes don't. With one fixed row, grid
        ' row 3 is list index 2.
        Dim offset = gridReservoirs.Rows.Fixed
        myWaterNet.Reservoirs.Move(e.Row - offset, e.Position - offset)

    End Sub

    Private Sub gridReservoirs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridReservoirs.BeforeSort
        ' Records the order before sorting so the sort can be undone.
        UtilFuncs.BeforeGridSort(gridReservoirs, _reservoirSortUndo,
                                    "reservoir", gridReservoirs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridReservoirs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridReservoirs.AfterSort
        ' Turns the finished sort into an undoable step using the order saved in BeforeSort.
        Me.AfterGridSort(gridReservoirs, _reservoirSortUndo)
    End Sub

    ''' <summary>
    ''' Updates the error indicators for all reservoir rows.
    ''' </summary>
    ''' <param name="errLog">An optional log to which to add messages generated by this method</param>
    ''' <returns>A Log containing messages generated by this process.</returns>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound row is checked with MyDataTester.Test, and the row results are added to
        ' errLog.
        Return errLog.Merge(gridReservoirs.UpdateRowErrors(Of WaterReservoir)(AddressOf MyDataTester.Test))

    End Function


    Private Sub myWaterNet_AddedWaterReservoir(sender As WaterNetwork,
            args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterReservoir)) _
            Handles myWaterNet.AddedWaterReservoir

        'Add handlers and mark me as changed
        AddReservoirHandlers(args.Item)
        ' Successful adds and removes pass True in the third position; the cancelled handlers pass
        ' False there.
        Me(False, True, True, True) = True

        ' Pushing the pack here makes the add undoable from this form.
        UndoStack.Push(args.UndoPack)

    End Sub

    Private Sub myWaterNet_AddWaterReservoirCanceled(sender As WaterNetwork,
            args As Common.Events.ModifyListCanceledEventArgs(Of WaterReservoir)) _
            Handles myWaterNet.AddWaterReservoirCanceled

        ' The user is shown why the add was refused.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True

    End Sub

    Private Sub myWaterNet_RemovedWaterReservoir(sender As WaterNetwork,
            args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterReservoir)) _
            Handles myWaterNet.RemovedWaterReservoir

        'Remove handlers and mark me as changed
        RemoveReservoirHandlers(args.Item)
        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)

    End Sub

    Private Sub myWaterNet_RemoveWaterReservoirCanceled(sender As WaterNetwork,
            args As Common.Events.ModifyListCanceledEventArgs(Of WaterReservoir)) _
            Handles myWaterNet.RemoveWaterReservoirCanceled

        ' The user is shown why the removal was refused.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True

    End Sub

    ''' <summary>
    ''' Handles key events in certain grids in this class.
    ''' </summary>
    Private Sub gridReservoirs_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridReservoirs.KeyDown

        Dim isCtrl As Boolean = e.Control
        ' Ctrl+C and Ctrl+V act on the selected reservoirs, and Delete removes them. Each helper
        ' marks the key handled itself.
        If isCtrl AndAlso e.KeyCode = Keys.C Then CopySelectedItemsToClipboard(e)
        If isCtrl AndAlso e.KeyCode = Keys.V Then PasteSelectedItemsFromClipboard(e)

        If e.KeyCode = Keys.Delete Then DeleteSelectedItems(e)

    End Sub

    Private Sub DeleteSelectedItems(ByVal e As System.Windows.Forms.KeyEventArgs)
        UtilFuncs.DeleteSelectedItems(gridReservoirs, myWaterNet.Reservoirs,
                                      Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterReservoir)("Name")),
                                      myWaterNet.GetTypeAndIDString, Nothing, True)
        ' Handled is set even if the helper removed nothing, so the grid doesn't also act on
        ' Delete.
        e.Handled = True
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(ByVal e As System.Windows.Forms.KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(myWaterNet.Reservoirs,
                                    gridReservoirs, True,
                                    Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterReservoir)("Name")),
                                    myWaterNet.GetTypeAndIDString, MMPasteErrors, myWaterNet)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim selItems = gridReservoirs.GetSelectedBoundRowItems(Of WaterReservoir)(True)
        If selItems.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(selItems, "Archive", Nothing, Nothing)
            ' Handled is set only when something was copied; otherwise the key passes through to
            ' the grid.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Resets all values in the selected cells to match equivalent values in the control cell
    ''' </summary>
    ''' <remarks>Copies the notes of the current reservoir</remarks>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click

        ' The current row is the source of the copy. On the new-row placeholder nothing happens.
        Dim wr = gridReservoirs.GetBoundRowItem(Of WaterReservoir)(gridReservoirs.Row)
        If wr Is Nothing Then Exit Sub

        ' just notes for Reservoirs here
        Dim selCells = gridReservoirs.Selection
        Dim notesCol = gridReservoirs.Cols("Notes").Index
        Dim wrIndex = myWaterNet.Reservoirs.IndexOf(wr)
        ' AllOrNothing groups every note change from this copy into a single undo step.
        Dim nSelUp As New Undoing.UndoPack("Copy all selected items from " & wr.GetTypeAndIDString & " down to all reservoirs below.",
                                           Undoing.ICompoundUndoable.BehaviorType.Sequential)
        ' Only the Notes column is copied; other selected columns are ignored for reservoirs.
        UtilFuncs.DoCopyDown(wr, myWaterNet.Reservoirs, selCells, notesCol, wrIndex,
                                Function(spec As WaterReservoir) spec.Notes,
                                Sub(spec, val) spec.Notes(nSelUp) = val)
        UndoStack.Push(nSelUp)

    End Sub 'cmsItemCopyDown_Click

    ''' <summary>
    ''' Enables conditional copydown for WaterReservoir rows.
    ''' </summary>
    Private Sub cmsReservoirs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles cmsReservoirs.Opening

        'Copy down applies to all Reservoirs fields
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridReservoirs)

        'Forbid copy down if only the index column is selected
        If Not e.Cancel Then _
            e.Cancel = gridReservoirs.Selection.c2 <= gridReservoirs.Cols("StringID").Index

    End Sub

    Private Sub gridReservoirs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridReservoirs.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridReservoirs, WR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub


#End Region

#Region " Methods "

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoirs form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoir form.
    ''' </summary>
    ''' <param name="wn">The WaterNetwork whose reservoirs are to be edited in this form.
    ''' (as opposed to the currently-loaded WaterNetwork)</param>
    Public Sub New(ByVal wn As WaterNetwork)
        MyBase.New(wn)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoirs form with a specified parent.
    ''' </summary>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoirs form with a specified parent.
    ''' The parent determines the status of Wait and Progress functions.
    ''' </summary>
    ''' <param name="wn">The WaterNetwork whose reservoirs are to be edited in this form.
    ''' (as opposed to the currently-loaded WaterNetwork)</param>
    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form)
        MyBase.New(wn, parent)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoirs form with a specified parent
    ''' and utility functions manager.
    ''' </summary>
    Public Sub New(ByVal parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Water Reservoirs form with a specified parent
    ''' and utility functions manager.
    ''' The parent determines the status of Wait and Progress functions.
    ''' </summary>
    ''' <param name="wn">The WaterNetwork whose reservoirs are to be edited in this form.
    ''' (as opposed to the currently-loaded WaterNetwork)</param>
    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)
        InitializeComponent()
    End Sub

#End Region

End Class
