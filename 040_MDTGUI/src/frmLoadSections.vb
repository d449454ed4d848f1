Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Entities.Loads
Imports Common.GUI.Entities
Imports Common.GUI.LogMessageUtilities
Imports Common.Util
Imports System.Numerics
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid
Imports C1Common
Imports Common.Logging
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Identified
Imports Common.Logging.GUI
Imports Common.Threading

Public Class frmLoadSections
    Inherits MDTBusForm

#Region "Fields"

    ''' <summary> Handles sorting each of the tiers's load sections. </summary>
    Private _lsSortUndo As UndoableSort(Of ILoadSection)

    ''' <summary> Tracks how safe it is to delete an asset from the main grid. </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary> Provides a binding between the note editor and the grid. </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary> Which is the initial section to select (upon form load). </summary>
    Private _initSel As ILoadSection = Nothing


#End Region

#Region "Properties"

    Public Overrides Property Bus() As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            'clear grid before rebinding:
            RebindGrid(gridLoadSects, EMPTY_LS_SRC, EMPTY_LS_SRC, AddressOf list_SortApplied)
            ' The grid was detached from the old bus's list just above. Setting the bus after that
            ' means its handler swap never runs while rows still point at the old sections.
            MyBase.Bus = value
            ' Rebinds to the new bus's sections only after MyBase.Bus has taken the new value,
            ' because RebindLoadSectionGrid reads myBus.
            RebindLoadSectionGrid()
        End Set
    End Property
#End Region

#Region " Force Error Check "

    ''' <summary> Creates a new data tester capable of testing an entire microgrid. </summary>
    ''' <param name="b"> The bus to test. </param>
    ''' <returns>    A new tester capable of handling <paramref name="b"/>. </returns>
    Public Shared Function CreateDataTester(ByVal b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    ''' <summary> Overridden so that we can update the grid as well as the data within the GUI as well. </summary>
    '''
    ''' <param name="errLog"> The error log to use to add the errors to (if any). </param>
    '''
    ''' <returns> Either <paramref name="errLog"/> or a new log object if it is nothing. </returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The base call's return value replaces errLog. The data panel and the row checks then add
        ' to that same log, which this method returns.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ucLoadData.UpdateAllErrorIndicators(errLog)
        ' Row errors are checked last, after the base form and the embedded load data control have
        ' added theirs.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary> Overridden so that the grid error indicators can be cleared as well. </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridLoadSects, True, False)
        ucLoadData.ClearErrorIndicators()
    End Sub

#End Region

#Region "Write only properties"

    ''' <summary> Sets the initial selection to this load section. </summary>
    ''' <value> The new load section to show when the time series form is loaded. </value>
    Public WriteOnly Property InitialSelection() As ILoadSection
        Set(ByVal value As ILoadSection)
            _initSel = value
        End Set
    End Property

#End Region

#Region "Form Overrides"

    ''' <summary> Binds the data to the controls upon form load. </summary>
    '''
    ''' <param name="e"> The arguments associated with the form loading. </param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' In the designer there is no bus, so all data binding below is skipped.
        If DesignMode Then
            Exit Sub
        End If

        'initialize the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridLoadSects, True, True)
        'rebind data
        RebindLoadSectionGrid()
        ' Runs after the rebind so the panel title matches whatever row the grid now selects.
        ResetDataPanelText()

        ' The initial selection is applied only after the rebind, because the row must exist
        ' before it can be selected.
        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridLoadSects, _initSel)
        End If

        'bind the grid notes to the note input panel
        _notesBinder = New FlexGridNoteEditorTie(gridLoadSects, "Notes")
        'merge the priority column
        UtilFuncs.MergeDownAllHeaderCells(gridLoadSects)
        ' These column names must match the ones tested in GetUnboundValue and SetUnboundValue.
        UtilFuncs.MergeAndFormatVoltageCells(gridLoadSects, "RealVoltageCol", "ReactiveVoltageCol")

        'reset the tool tip of the embedded load data control
        ucLoadData.ResetToolTip(toolTip)

        'get/create the data directory
        ucLoadData.StoredProfileDataDirectory = Driver.MakeLoadDataDirectory()

        'change the pulldown combo box to show all of the time units
        With gridLoadSects.Cols("IntervalUnits")
            ' DataType must be the units enum because SetUnboundValue DirectCasts the cell value
            ' to TimeAccumulation.Units. Any other type in the cell would throw there.
            .DataType = GetType(TimeAccumulation.Units)
            ' The data map offers only the units in ALLOWED_INTERVAL_UNITS, so the pulldown cannot
            ' pick a unit outside that subset.
            .DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_INTERVAL_UNITS)
        End With
        With gridLoadSects.Cols("PeriodUnits")
            .DataType = GetType(TimeAccumulation.Units)
            ' The period pulldown uses its own subset, ALLOWED_PERIOD_UNITS, which can differ from
            ' the interval subset.
            .DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_PERIOD_UNITS)
        End With

    End Sub

    ''' <summary> Unbinds the data upon leaving the form. </summary>
    '''
    ''' <param name="e"> The event arguments associated with the form closing. </param>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Rebinding to the shared empty list releases the bus's sections from the grid once the
        ' form is closed.
        RebindGrid(gridLoadSects, EMPTY_LS_SRC, EMPTY_LS_SRC, AddressOf list_SortApplied)
        ' The notes binder exists only if OnLoad ran past the DesignMode check.
        _notesBinder.Close()
    End Sub

#End Region

#Region "Bus Overrides"

#Region "Adding/removing handlers"

    ''' <summary> Adds handlers to both the bus and all the current load sections. </summary>
    Protected Overrides Sub AddBusHandlers()
        ' The base handlers are attached first, then each current section's handlers. New sections
        ' get theirs in myBus_AddedLoadSection.
        MyBase.AddBusHandlers() 'handled by main library

        'local:
        If myBus IsNot Nothing Then
            'add handlers to all the load sections (okay since will be on the UI thread)
            ExecuteForEach(Of ILoadSection)(myBus.LoadSections, Sub(b As ILoadSection) AddLoadSectionHandlers(b), 500)
        End If
    End Sub

    ''' <summary> Removes the handlers from the bus and all current load sections. </summary>
    Protected Overrides Sub RemoveBusHandlers()
        ' Removal mirrors AddBusHandlers section by section. Removed sections drop theirs in
        ' myBus_RemovedLoadSection.
        MyBase.RemoveBusHandlers() 'handled by main library (bus events)

        'local:
        If myBus IsNot Nothing Then
            'remove all the handlers from the load sections
            ExecuteForEach(Of ILoadSection)(myBus.LoadSections, Sub(b As ILoadSection) RemoveLoadSectionHandlers(b), 500)
        End If
    End Sub

    ''' <summary> Adds handlers to any properties of interest within a load section. </summary>
    ''' <param name="l"> The load section to add handlers to. </param>
    Protected Overridable Sub AddLoadSectionHandlers(ByVal l As ILoadSection)
        ' Every handler added here has a matching RemoveHandler in RemoveLoadSectionHandlers. Keep
        ' the two lists identical, or events can fire twice or keep reaching a closed form.
        If l IsNot Nothing Then
            'add all the handlers for selected value events:
            AddAllAffiliatedValueEvents(Of frmLoadSections, ILoadSection)(l, Me)
            'add the child events
            AddHandler l.AddedLoadDataSet, AddressOf loadSection_AddedTierLoadConfiguration
            AddHandler l.AddLoadDataSetCanceled, AddressOf loadSection_AddLoadDataSetCanceled
            AddHandler l.RemovedLoadDataSet, AddressOf loadSection_RemovedLoadDataSet
            AddHandler l.RemoveLoadDataSetCanceled, AddressOf loadSection_RemoveLoadDataSetCanceled

            'then add all the child handlers
            AddAllTierConfigHandlers(l)
        End If
    End Sub

    ''' <summary> Removes handlers from any properties of interest within a load section. </summary>
    ''' <param name="l"> The load section to remove handlers from. </param>
    Protected Overridable Sub RemoveLoadSectionHandlers(ByVal l As ILoadSection)
        ' Mirror of AddLoadSectionHandlers. It must detach exactly what that method attached.
        If l IsNot Nothing Then
            'remove all the handlers for selected value events:
            RemoveAllAffiliatedValueEvents(Of frmLoadSections, ILoadSection)(l, Me)
            'remove the child events
            RemoveHandler l.AddedLoadDataSet, AddressOf loadSection_AddedTierLoadConfiguration
            RemoveHandler l.AddLoadDataSetCanceled, AddressOf loadSection_AddLoadDataSetCanceled
            RemoveHandler l.RemovedLoadDataSet, AddressOf loadSection_RemovedLoadDataSet
            RemoveHandler l.RemoveLoadDataSetCanceled, AddressOf loadSection_RemoveLoadDataSetCanceled

            'then remove all the child handlers
            RemoveAllTierConfigHandlers(l)
        End If
    End Sub

    ''' <summary> This adds handlers to all of the load configurations attached to the given load section <paramref name="l"/>. </summary>
    ''' <param name="l"> The load section that might have tier configurations with properties to listen to. </param>
    Protected Overridable Sub AddAllTierConfigHandlers(ByVal l As ILoadContainer)
        ' Each load data set of the container gets its own value-event handlers. Sets added later
        ' get theirs in loadSection_AddedTierLoadConfiguration.
        If l IsNot Nothing Then
            ExecuteForEach(Of LoadDataWithTier)(l.LoadDataSets, Sub(b As LoadDataWithTier) AddTierConfigHandlers(b), 500)
        End If
    End Sub

    ''' <summary> Adds handlers to any properties of interest within a configuration. </summary>
    ''' <param name="tlc"> The configuration to add handlers to. </param>
    Protected Overridable Sub AddTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc IsNot Nothing Then
            AddAllAffiliatedValueEvents(Of frmLoadSections, LoadDataWithTier)(tlc, Me)
            'add any specific child level handlers here
        End If
    End Sub

    ''' <summary> This remove handlers to all of the load configurations attached to the given load section <paramref name="l"/>. </summary>
    ''' <param name="l"> The load section that might have tier configurations with properties to listen to. </param>
    Protected Overridable Sub RemoveAllTierConfigHandlers(ByVal l As ILoadContainer)
        ' Mirror of AddAllTierConfigHandlers over the same LoadDataSets list.
        If l IsNot Nothing Then
            ExecuteForEach(Of LoadDataWithTier)(l.LoadDataSets, Sub(b As LoadDataWithTier) RemoveTierConfigHandlers(b), 500)
        End If
    End Sub

    ''' <summary> Removes handlers to any properties of interest within the given configuration. </summary>
    ''' <param name="tlc"> The configuration to remove handlers from. </param>
    Protected Overridable Sub RemoveTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(Of frmLoadSections, LoadDataWithTier)(tlc, Me)
            'Remove any specific child level handlers here
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Finishes the editing on the grid to avoid inconsistencies between the model and
    ''' undo/redo actions.
    ''' </summary>
    ''' <param name="e"> The undoable event arguments. </param>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any open cell edit after a redo, so a half-typed value is not committed over the
        ' redone state.
        gridLoadSects.FinishEditing()
    End Sub

    ''' <summary>
    ''' Finishes the editing on the grid to avoid inconsistencies between the model and
    ''' undo/redo actions.
    ''' </summary>
    ''' <param name="e"> The undoable event arguments. </param>
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Ends any open cell edit after an undo, so a pending value cannot overwrite what the undo
        ' restored.
        gridLoadSects.FinishEditing()
    End Sub
#End Region

#Region "Grid Events"

    ''' <summary> An event handler that converts grid values into their entry values 
    ''' for the load sections. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="e">      The event arguments containing coordinate information and the value to set. </param>
    Private Sub gridLoadSects_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
      Handles gridLoadSects.GetUnboundValue
        Dim ls As ILoadSection = gridLoadSects.GetBoundRowItem(Of ILoadSection)(e.Row)
        Dim loadColIndex As Integer = gridLoadSects.Cols("AvgLoadCol").Index
        If e.Col = loadColIndex Then
            ' The average load column only has a getter branch. SetUnboundValue has no branch for
            ' it, so edits to it are never written back to the section.
            e.Value = ls.LoadValues.Second
        Else
            'fetch the column for the string ID
            Dim idCol As Integer = gridLoadSects.Cols("StringID").Index
            If e.Col = idCol Then
                e.Value = ls.StringID
            Else
                ' StartDay and the two voltage columns are checked with Contains first, so a
                ' column layout without them still works. The other columns are looked up by name
                ' without that check.
                If gridLoadSects.Cols.Contains("StartDay") Then
                    Dim dayCol As Integer = gridLoadSects.Cols("StartDay").Index
                    If e.Col = dayCol Then
                        e.Value = ls.StartDay
                        Return
                    End If
                End If
                If gridLoadSects.Cols.Contains("RealVoltageCol") Then
                    Dim realVCol As Integer = gridLoadSects.Cols("RealVoltageCol").Index
                    If e.Col = realVCol Then
                        e.Value = MDT.UtilFuncs.VoltageRealString(ls.Voltage, "No", "No", Nothing)
                        Return
                    End If
                End If
                If gridLoadSects.Cols.Contains("ReactiveVoltageCol") Then
                    Dim imagVCol As Integer = gridLoadSects.Cols("ReactiveVoltageCol").Index
                    If e.Col = imagVCol Then
                        e.Value = MDT.UtilFuncs.VoltageReactiveString(ls.Voltage, "No", "No", Nothing)
                        Return
                    End If
                End If

                'fetch the column for the notes
                Dim noteCol As Integer = gridLoadSects.Cols("Notes").Index
                If e.Col = noteCol Then
                    e.Value = ls.Notes
                Else
                    Dim intervalCol As Integer = gridLoadSects.Cols("Interval").Index
                    If e.Col = intervalCol Then
                        e.Value = ls.Interval
                    Else
                        Dim intervalUnitsCol As Integer = gridLoadSects.Cols("IntervalUnits").Index
                        If e.Col = intervalUnitsCol Then
                            e.Value = ls.IntervalUnits
                        Else
                            Dim periodCol As Integer = gridLoadSects.Cols("Period").Index
                            If e.Col = periodCol Then
                                e.Value = ls.Period
                            Else
                                Dim periodUnitsCol As Integer = gridLoadSects.Cols("PeriodUnits").Index
                                If e.Col = periodUnitsCol Then
                                    e.Value = ls.PeriodUnits
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary> An event handler that sets the entry values to the grid values 
    ''' for the load sections. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="e">      The event arguments containing coordinate information and the value to set. </param>
    Private Sub gridLoadSects_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
      Handles gridLoadSects.SetUnboundValue
        Dim ls As ILoadSection = gridLoadSects.GetBoundRowItem(Of ILoadSection)(e.Row)
        'fetch the column for the string ID
        Dim idCol As Integer = gridLoadSects.Cols("StringID").Index
        If e.Col = idCol Then
            ls.StringID = e.Value.ToString()
        Else
            If gridLoadSects.Cols.Contains("StartDay") Then
                Dim dayCol As Integer = gridLoadSects.Cols("StartDay").Index
                If e.Col = dayCol Then
                    ' DirectCast needs the cell to already hold a DayTypeEnum. It does not convert
                    ' from other types.
                    ls.StartDay = DirectCast(e.Value, DayTypeEnum)
                    Return
                End If
            End If
            If gridLoadSects.Cols.Contains("RealVoltageCol") Then
                Dim realVCol As Integer = gridLoadSects.Cols("RealVoltageCol").Index
                If e.Col = realVCol Then
                    ' Editing the real part keeps the current imaginary part. For example, 120+5i
                    ' with 240 entered becomes 240+5i.
                    ls.Voltage = New Complex(CDbl(e.Value), ls.Voltage.Imaginary)
                    Return
                End If
            End If
            If gridLoadSects.Cols.Contains("ReactiveVoltageCol") Then
                Dim imagVCol As Integer = gridLoadSects.Cols("ReactiveVoltageCol").Index
                If e.Col = imagVCol Then
                    ' Editing the reactive part keeps the current real part. For example, 120+5i
                    ' with 3 entered becomes 120+3i.
                    ls.Voltage = New Complex(ls.Voltage.Real, CDbl(e.Value))
                    Return
                End If
            End If

            'fetch the column for the notes
            Dim noteCol As Integer = gridLoadSects.Cols("Notes").Index
            If e.Col = noteCol Then
                ls.Notes = e.Value.ToString()
            Else
                Dim intervalCol As Integer = gridLoadSects.Cols("Interval").Index
                If e.Col = intervalCol Then
                    ' CInt accepts numeric strings and rounds fractions to the nearest even whole
                    ' number. For example, 2.5 becomes 2 and 3.5 becomes 4.
                    ls.Interval = CInt(e.Value)
                Else
                    Dim intervalUnitsCol As Integer = gridLoadSects.Cols("IntervalUnits").Index
                    If e.Col = intervalUnitsCol Then
                        ' Relies on the column DataType set in OnLoad, so the value arrives as the
                        ' enum.
                        ls.IntervalUnits = DirectCast(e.Value, TimeAccumulation.Units)
                    Else
                        Dim periodCol As Integer = gridLoadSects.Cols("Period").Index
                        If e.Col = periodCol Then
                            ' Same CInt conversion as Interval: 2.5 is stored as 2.
                            ls.Period = CInt(e.Value)
                        Else
                            Dim periodUnitsCol As Integer = gridLoadSects.Cols("PeriodUnits").Index
                            If e.Col = periodUnitsCol Then
                                ls.PeriodUnits = DirectCast(e.Value, TimeAccumulation.Units)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Bus Events"

    ''' <summary> Event handler when the bus moves a load section within its list. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="args">   The arguments associated with the movement event. </param>
    Private Sub myBus_MovedLoadSection(ByVal sender As Bus, ByVal args As MovedListItemWithUndoEventArgs(Of ILoadSection)) _
      Handles myBus.MovedLoadSection
        ' A move is reported through the same path as any property change, so the grid and undo
        ' stack treat reordering like an edit.
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary> Event handler when the bus cancels a movement. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="args">   The arguments associated with the cancellation of a movement. </param>
    Private Sub myBus_MoveLoadSectionCanceled(ByVal sender As Bus, ByVal args As MoveListItemCanceledEventArgs(Of ILoadSection)) _
      Handles myBus.MoveLoadSectionCanceled
        ' A cancelled move goes through the general cancellation handler.
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary> Update the substation grid as needed. </summary>
    Private Sub RebindLoadSectionGrid()
        ' The shared empty list is passed alongside the bus's sections. The Bus setter and
        ' OnFormClosed pass it for both.
        RebindGrid(gridLoadSects, myBus.LoadSections, EMPTY_LS_SRC, AddressOf list_SortApplied)
    End Sub

    ''' <summary> Event handler when we try to drag a row in the grid. </summary>
    ''' <param name="sender"> The grid sending the event. </param>
    ''' <param name="e">      The arguments associated with the drag event. </param>
    Private Sub gridLoadSects_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) _
      Handles gridLoadSects.BeforeDragRow
        'cancel the drag since we handle this by in-list node movement
        e.Cancel = True
        'offset by the fixed rows
        Dim f As Integer = gridLoadSects.Rows.Fixed
        'move the sections within the list themselves.
        myBus.LoadSections.Move(e.Row - f, e.Position - f)
    End Sub

    ''' <summary> An event handler which listens for the user to request a sort. </summary>
    '''
    ''' <param name="sender"> The grid that is raising the sorting event. </param>
    ''' <param name="e">      The event arguments required to cancel a sort event. </param>
    Private Sub gridLoadSects_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
        Handles gridLoadSects.BeforeSort
        'enable undo/redo for sorting (this also has the nice property of restoring the previous column)
        UtilFuncs.BeforeGridSort(gridLoadSects, _lsSortUndo, "load section", gridLoadSects.Cols(e.Col).Caption)
    End Sub

    ''' <summary> An event handler which is raised after the grid has been sorted. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="e">      The arguments associated with the sort event. </param>
    Private Sub gridLoadSects_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
        Handles gridLoadSects.AfterSort
        'enable undo/redo for sorting.
        AfterGridSort(gridLoadSects, _lsSortUndo)
    End Sub

    ''' <summary> Updates the error indicators for each row (if necessary). </summary>
    ''' <param name="errLog"> The error log to use to add the errors to (if any). </param>
    ''' <returns> The error log indicating problems with each row. </returns>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        'Do data tests to ensure it is ok there are no critical errors
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The per-row results are merged into the caller's log, so this returns the same log it
        ' was given.
        Return errLog.Merge(UpdateRowErrors(Of ILoadSection)(gridLoadSects, AddressOf MyDataTester.Test, True, False))
    End Function

    ''' <summary> Event handler when the bus adds a load section. </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="args">   The arguments associated with the add event. </param>
    Private Sub myBus_AddedLoadSection(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection)) _
      Handles myBus.AddedLoadSection
        ' Handlers are attached before the refresh so the new section's property changes are heard
        ' from the start.
        AddLoadSectionHandlers(args.Item) 'add the handlers.
        Me(False, True, True, True) = True
        'push the undoable event:
        myUndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler when the bus cancels the addition of a load section. </summary>
    ''' <param name="sender"> The sender of the cancellation event. </param>
    ''' <param name="args">   The arguments associated with the needed addition event. </param>
    Private Sub myBus_AddLoadSectionCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of ILoadSection)) _
      Handles myBus.AddLoadSectionCanceled
        ' Shows why the addition was refused. No undo pack is pushed because nothing changed.
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Event handler for when the stack of actions has been changed. This function 
    ''' has the sole purpose of updating the data grids and data associated with them.
    ''' Each time the stack is changed we will update the profile grid and the Load
    ''' stats.
    ''' </summary>
    ''' <param name="sender"> The undo stack that was changed. </param>
    ''' <param name="args">   The event arguments that are empty. </param>
    Private Sub myUndoStack_Changed(ByVal sender As UndoStack, ByVal args As EventArgs) _
      Handles myUndoStack.Changed
        'update the grid for any changes.
        gridLoadSects.Invalidate()
        'Refresh the stats because they may have changed
        ucLoadData.RefreshLoadStats()

    End Sub

    ''' <summary> Event handler for when the bus or tier is about to remove a load section from its list.  We will build a 
    '''           list of all assets before the removal takes place to use in determining if a delete is safe or not. </summary>
    ''' <param name="sender"> The bus which is raising the event. </param>
    ''' <param name="args">   The arguments to the event which contains the indexes and items about to be removed. </param>
    Private Sub myBus_RemovingLoadSection(ByVal sender As Bus, ByVal args As ModifyingListEventArgs(Of ILoadSection)) _
      Handles myBus.RemovingLoadSection
        ' The dangling-asset list is built here, before the section leaves the bus, because the
        ' paths built afterwards would no longer include it. Inside an undo transaction the list
        ' is not rebuilt, so it stays Nothing unless set earlier.
        If Not Me.UndoStack.InTransaction Then
            Dim pList As IList(Of Path) = myMicrogrid.BuildAllPaths()
            _dangleList = GetUniqueAssets(pList, args.Item)
        End If
    End Sub

    ''' <summary> Event handler for when the bus or tier removes a load section from its list. </summary>
    ''' <param name="sender"> The bus or tier which is raising the event. </param>
    ''' <param name="args">   The arguments to the event which contains the indexes and items removed. </param>
    Private Sub myBus_RemovedLoadSection(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection)) _
      Handles myBus.RemovedLoadSection
        ' Handlers are removed first so the removed section no longer raises events into this
        ' form.
        RemoveLoadSectionHandlers(args.Item) 'Remove the handlers so as not to leak memory
        Me(False, True, True, True) = True

        ' The prompt is skipped only when the removal carries an undo pack and runs inside a
        ' transaction. In that case RemovingLoadSection also skipped building the dangle list.
        If args.UndoPack Is Nothing OrElse Not Me.UndoStack.InTransaction Then
            'the undoable event would already know that the item was removed from the bus's list
            PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)
        End If

        'push the undoable event:
        If Not myUndoStack.Push(args.UndoPack) Then
            'When the stack can't be pushed, it raises a cleared event.  But when this is happening during a 
            '   transaction that event is not re-sent out to other listeners.  This raises the event to handle
            '   re-setting any current error checking.
            NeedsErrorCheck = True
        End If

        'clears the dangle list so as not to contain any un-needed references
        _dangleList = Nothing
    End Sub

    ''' <summary> Event handler when the bus or tier cancels the removal of a load section. </summary>
    ''' <param name="sender"> The bus or tier that could not accomplish the needed removal. </param>
    ''' <param name="args">   The arguments associated with the needed removal event. </param>
    Private Sub myBus_RemoveLoadSectionCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of ILoadSection)) _
      Handles myBus.RemoveLoadSectionCanceled
        ' Shows why the removal was refused. The dangle list is left as it is.
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub

#End Region

#Region "LoadSection Events"

    ''' <summary>
    ''' Event handler when the load section has been modified.
    ''' </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="args">   The arguments associated with the add event. </param>
    Private Sub loadSection_AddedTierLoadConfiguration(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        ' A newly added load data set gets its handlers before the form refreshes.
        AddTierConfigHandlers(args.Item) 'add the handlers.
        Me(False, True, True, True) = True
        'push the undoable event:
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler when the bus cancels the addition of a load configuration. </summary>
    ''' <param name="sender"> The sender of the cancellation event. </param>
    ''' <param name="args">   The arguments associated with the needed addition event. </param>
    Private Sub loadSection_AddLoadDataSetCanceled(ByVal sender As ILoadContainer, ByVal args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Event handler when the load section has been modified.
    ''' </summary>
    ''' <param name="sender"> The sender of the event. </param>
    ''' <param name="args">   The arguments associated with the add event. </param>
    Private Sub loadSection_RemovedLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        ' The removed data set's handlers are detached so its later changes no longer reach this
        ' form.
        RemoveTierConfigHandlers(args.Item) 'remove the handlers.
        Me(False, True, True, True) = True

        'push the undoable event:
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler when the bus cancels the addition of a load configuration. </summary>
    ''' <param name="sender"> The sender of the cancellation event. </param>
    ''' <param name="args">   The arguments associated with the needed addition event. </param>
    Private Sub loadSection_RemoveLoadDataSetCanceled(ByVal sender As ILoadContainer, ByVal args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub

#End Region

#Region "Key Handlers"

    ''' <summary>
    ''' Event handler for when a key is pressed while the focus is on the load section's grid.
    ''' </summary>
    ''' <param name="sender"> The grid of the key press event. </param>
    ''' <param name="e">      The key event arguments. </param>
    Private Sub gridLoadSects_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
      Handles gridLoadSects.KeyDown

        ' Copy and paste need Ctrl. Delete reacts to the key with or without modifiers.
        Dim ctrlPressed As Boolean = e.Control
        'Handle a copy command
        If ctrlPressed AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlPressed AndAlso e.KeyCode = Keys.V Then 'Handle attempts to paste items
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            'Handle if the user wants to remove the item
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary> Removes the selected items from the grid.  </summary>
    ''' <param name="e"> Args associated with the key press.  Used to check if handled or not. </param>
    Private Sub DeleteSelectedItems(ByVal e As KeyEventArgs)
        ' The key is claimed only when at least one section was actually removed. Otherwise it is
        ' left for the grid's own handling.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, ILoadSection)(gridLoadSects, myBus.LoadSections, EachWordUpper(GetTypeName(Of LoadSection)("Name")), myBus.GetTypeAndIDString(), Nothing, False) > 0
    End Sub

    ''' <summary> Does an attempted paste operation on the currently selected items. </summary>
    ''' <param name="e"> Args associated with the key press.  Used to check if handled or not. </param>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, ILoadSection)(myBus.LoadSections, gridLoadSects, True,
                                                           EachWordUpper(GetTypeName(Of LoadSection)("Name")), myBus.GetTypeAndIDString(),
                                                           MMPasteErrors, myBus)
        ' Paste always claims the key, even when nothing was pasted. Copy and delete claim it only
        ' when they act.
        e.Handled = True
    End Sub

    ''' <summary> Copies the selected items in the grid to the clipboard.</summary>
    ''' <param name="e"> Args associated with the key press.  Used to check if handled or not. </param>
    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        'Get the selected items
        Dim boundItems As IReadOnlyCollection(Of LoadSection) = gridLoadSects.GetSelectedBoundRowItems(Of LoadSection)(True)

        ' With an empty selection the key is left unhandled.
        If boundItems.Count > 0 Then
            'We have something to copy
            UtilFuncs.CopyItemsToClipboard(Of LoadSection)(boundItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Mouse move"
    ''' <summary> Handles when the mouse is moved over the grid and shows a tooltip if
    ''' available.</summary>
    ''' <param name="sender"> The grid sending the event. </param>
    ''' <param name="e">      The mouse event args to determine location. </param>
    Private Sub gridLoadSects_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles gridLoadSects.MouseMove
        HandleAllToolTip(gridLoadSects, LS_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Grid Selection Change"

    ''' <summary> Handles when a new row is added, then update the selected load. </summary>
    ''' <param name="sender"> The object. </param>
    ''' <param name="e">      The event. </param>
    Private Sub gridLoadSects_AfterAddRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
      Handles gridLoadSects.AfterAddRow
        ' A new row changes which item is selected, so the data panel is refreshed the same way as
        ' a selection change.
        gridLoadSects_SelChange(sender, e)
    End Sub

    ''' <summary> Handles when the selected item is changed, then update the selected item. </summary>
    ''' <param name="sender"> The object. </param>
    ''' <param name="e">      The event. </param>
    Private Sub gridLoadSects_AfterScroll(ByVal sender As Object, ByVal e As RangeEventArgs) _
        Handles gridLoadSects.AfterScroll
        ' Scrolling can change the selected bound item, so the panel is resynced here too.
        gridLoadSects_SelChange(sender, e)
    End Sub

    Private Sub gridLoadSects_SelChange(ByVal sender As Object, ByVal e As EventArgs) _
    Handles gridLoadSects.SelChange
        ' The data panel always follows the grid's selected row. This handler is also reused for
        ' added rows and scrolling.
        ucLoadData.LoadContainer = gridLoadSects.GetSelectedBoundRowItem(Of ILoadSection)()
        ResetDataPanelText()
    End Sub

    Private Sub ResetDataPanelText()
        ' With no selected section the title has no name. Otherwise the identifier is quoted, for
        ' example Load Data for "Feeder 1".
        Dim selLoadSec As ILoadSection = gridLoadSects.GetSelectedBoundRowItem(Of ILoadSection)()


        'Set the label.
        If selLoadSec Is Nothing Then
            cspData.Text = "Load Data"
        Else
            cspData.Text = "Load Data for " + ControlChars.Quote + selLoadSec.StringID + ControlChars.Quote
        End If
    End Sub


#End Region


#Region "Copy Down"


    ''' <summary>
    ''' Copies the value specified by the given column (col parameter) and function that
    ''' accepts the value and sets the value into the given load section down in a give cell range.
    ''' </summary>
    ''' <param name="forCol">   The column to check if we should copy down.</param>
    ''' <param name="li">       The index of the load section the copy starts from.</param>
    ''' <param name="valGet">   The function to get the value.</param>
    ''' <param name="specSet">  The function that accepts the load section and value to perform the
    '''                         set operation.</param>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer,
                                    ByVal li As Integer, ByVal valGet As Func(Of ILoadSection, ValT),
                                    ByVal specSet As Action(Of ILoadSection, ValT))

        'Fetch the load section that was right clicked on.
        Dim originalSpec As ILoadSection = gridLoadSects.GetBoundRowItem(Of ILoadSection)(gridLoadSects.Row)
        ' The source value always comes from the grid's current row, whatever rows the selection
        ' covers.
        UtilFuncs.DoCopyDown(originalSpec, myBus.LoadSections, gridLoadSects.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>This makes the new copy down for the different readings.</summary>
    ''' <param name="sender"> The object that sent the event. </param>
    ''' <param name="e">      The arguments of the event. </param>
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyDown.Click

        'Fetch the load section that was right clicked on.
        Dim originalSpec As ILoadSection = gridLoadSects.GetBoundRowItem(Of ILoadSection)(gridLoadSects.Row)

        ' With no bound item on the current row, there is no value to copy.
        If originalSpec Is Nothing Then
            Exit Sub
        End If

        'Fetch the current selection
        Dim sel As CellRange = gridLoadSects.Selection

        'Get the original column for specific readings.
        Dim primaryVal As Integer = gridLoadSects.Cols("Priority").Index
        Dim notesCol As Integer = gridLoadSects.Cols("Notes").Index


        ' This is the section's index in the bus's list, not its grid row. Grid rows are offset by
        ' the fixed header rows.
        Dim rowIndex As Integer = myBus.LoadSections.IndexOf(originalSpec)
        ' Both copy-downs below record their changes into this one pack, so priority and notes
        ' changes are kept together.
        Dim copyUndo As New UndoPack("Copy all selected items from " & originalSpec.GetTypeAndIDString & " down to all load sections below.")

        'Copy the specific readings down
        DoCopyDown(primaryVal, rowIndex, Function(spec As ILoadSection) spec.Priority, Sub(spec As ILoadSection, val As Integer) spec.Priority(copyUndo) = val)
        'Copy the notes down.
        DoCopyDown(notesCol, rowIndex, Function(spec As ILoadSection) spec.Notes, Sub(spec As ILoadSection, val As String) spec.Notes(copyUndo) = val)
        'push the undoable event:
        myUndoStack.Push(copyUndo)

    End Sub

    ''' <summary> Handles the opening of the copy down menu. </summary>
    ''' <param name="sender"> The context menu sending the event. </param>
    ''' <param name="e">      The cancellation argument to cancel opening the context menu if need be. </param>
    Private Sub cmsSects_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsSects.Opening
        'Determine if we need to cancel opening.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridLoadSects)
        ' The column checks only run if the general copy-down check has not already cancelled the
        ' menu.
        If Not e.Cancel Then
            'Get column indeces
            Dim priorityCol As Integer = gridLoadSects.Cols("Priority").Index
            Dim notesCol As Integer = gridLoadSects.Cols("Notes").Index

            Dim sel As CellRange = gridLoadSects.Selection
            ' Copy-down only handles Priority and Notes. The menu is suppressed when the selection
            ' covers neither.
            If Not sel.ContainsCol(priorityCol) AndAlso
                Not sel.ContainsCol(notesCol) Then
                e.Cancel = True
            End If
        End If
    End Sub
#End Region

#Region "Empty Bindings"

    ''' <summary> The empty source data. </summary>
    Private Shared ReadOnly EMPTY_LS_SRC As New UIDObservableKeyedBindingList(Of ILoadSection)

#End Region

#Region "Logging Messages"

    ''' <summary> Message manager for when we fail to remove something. </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary> Message manager for when we fail to add something. </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary> Message manager for when there is a dangling asset. </summary>
    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

#End Region

#Region " Grid Column Descriptors "

    ''' <summary> The tool tip description of the columns of a load section.  Allows for tool tips
    ''' corresponding to the property being hovered over to be shown. </summary>
    Private Shared ReadOnly LS_PROP_DESC As IDictionary(Of String, String) = _
        New Dictionary(Of String, String) From {
            {"Priority", LoadSection.PriorityDescription},
            {"Period", LoadSection.PeriodDescription},
            {"PeriodUnits", LoadSection.PeriodUnitsDescription},
            {"Interval", LoadSection.IntervalDescription},
            {"IntervalUnits", LoadSection.IntervalUnitsDescription},
            {"AvgLoadCol", "The time weighted average of all loads on this section."},
            {"StartDay", LoadSection.StartDayDescription}}

#End Region

#Region "Constructors"

    ''' <summary> Adds the shared column descriptions. </summary>
    Shared Sub New()
        ' The dictionary initializer runs before this body, so the entity and voltage descriptions
        ' are added to the fixed entries once per type.
        AddEntityColumnDescriptions(LS_PROP_DESC, "load section")
        AddVoltageColumnDescriptions(LS_PROP_DESC, "load section", Nothing)
    End Sub

    ''' <summary>
    ''' Constructs a <see cref="frmLoadSections"/>  window.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructs a <see cref="frmLoadSections"/> window with the given bus.
    ''' </summary>
    ''' <param name="b"> The bus to display the load sections of. </param>
    Public Sub New(ByVal b As Bus)
        MyBase.New(b)
        InitializeComponent()
    End Sub

    ''' <summary> Initializes the form with the given parent. </summary>
    ''' <param name="parent"> The parent to dock this form within. </param>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    ''' <summary> Initializes the form with the given bus and parent. </summary>
    '''
    ''' <param name="b">      The source bus. </param>
    ''' <param name="parent"> The parent of this form if any. </param>
    Public Sub New(ByVal b As Bus, ByVal parent As Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub

    ''' <summary> Initializes the form with the given parent and utilities. </summary>
    ''' <param name="parent"> The parent of this form if any. </param>
    ''' <param name="utils">   The utilities to support forms. </param>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary> Initializes the form with the given bus, parent, and utilities. </summary>
    '''
    ''' <param name="b">      The source bus. </param>
    ''' <param name="parent"> The parent of this form if any. </param>
    ''' <param name="utils">   The utilities to support forms. </param>
    Public Sub New(ByVal b As Bus, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        InitializeComponent()
    End Sub

#End Region

    ''' <summary> A class to test data before the lines are run. </summary>
    Protected Class MyDataTester : Inherits DataTester
#Region "Properties"

        ''' <summary> Gets or sets the reference to the Bus. </summary>
        Public Property Bus As Bus

#End Region

#Region "Test Methods Overrides for interface"

        ''' <summary> Tests the load sections to see if there is enough data to run a ZIP Load Flow. </summary>
        ''' <param name="entry"> The wizard entry defining the data entry task for which we are checking everything is entered for. </param>
        ''' <returns> An updated error log containing all the validation details to determine if all the data was entereD. </returns>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' Uses the Bus given to the constructor, not the bus of any open form.
            Return ErrorTest(entry, Bus)
        End Function

        ''' <summary> Tests the load sections to see if there is enough data to run a ZIP Load Flow. </summary>
        ''' <param name="entry"> The wizard entry defining the data entry task for which we are checking everything is entered for. </param>
        ''' <param name="b">     The bus to do the testing on. </param>
        ''' <returns> An updated error log containing all the validation details to determine if all the data was entereD. </returns>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, b As Bus) As Log
            'new log
            Dim errLog As New Log()
            ' Index i is the section's position in the bus's list. The navigation target uses it
            ' as the row to jump to in the grid named "gridLoadSects". An empty list yields an
            ' empty log.
            For i As Integer = 0 To b.LoadSections.Count - 1
                Dim localLog As Log
                localLog = Test(b.LoadSections(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                ' The control name string must match the grid's Name for navigation from the
                ' wizard to find it.
                UpdateUserData(localLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridLoadSects", nav))
                errLog.Merge(localLog)
            Next
            Return errLog
        End Function

        ''' <summary> Tests a load section to see if there is enough data to run a ZIP Load Flow. </summary>
        ''' <param name="ls"> The load section to ensure has proper values. </param>
        ''' <returns> An updated error log containing all the validation details to determine if all the data was entereD. </returns>
        Public Shared Function Test(ls As ILoadSection) As Log
            'new log
            Dim errLog As New Log()
            ' Every check appends to the same log. The last one's return value is that log.
            ls.CheckPriority(errLog)
            ls.CheckInterval(errLog)
            ls.CheckIntervalUnits(errLog)
            ls.CheckPeriod(errLog)
            ls.CheckPeriodUnits(errLog)
            ls.CheckHasLoadConfigurations(errLog)
            Return ls.CheckLoadConfigurations(errLog)
        End Function

#End Region

#Region "To do Test"

        ''' <summary> Tests the load sections to see if any entry task remains for data entry. </summary>
        ''' <param name="entry"> The wizard entry defining the data entry task for which we are checking everything is entered for. </param>
        '''
        ''' <returns> The log file with all the errors recorded. </returns>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log

            Return TaskTest(entry, Bus)
        End Function

        ''' <summary> Tests the load sections to see if any entry task remains for data entry. </summary>
        ''' <param name="entry"> The wizard entry defining the data entry task for which we are checking everything is entered for. </param>
        ''' <param name="b">     The bus to do the testing on. </param>
        '''
        ''' <returns> The log file with all the errors recorded. </returns>
        Public Shared Function TaskTest(entry As WizardTreeEntry, b As Bus) As Log
            'new log
            Dim errLog As New Log()
            ' Same row mapping as ErrorTest. Each section's to-do log is tagged with its list
            ' index.
            For i As Integer = 0 To b.LoadSections.Count - 1
                Dim localLog As Log
                localLog = TaskTest(b.LoadSections(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                UpdateUserData(localLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridLoadSects", nav))
                errLog.Merge(localLog)
            Next
            Return errLog
        End Function

        ''' <summary> Tests the load section to see if any entry task remains for data entry. </summary>
        ''' <param name="ls"> The load section to ensure has proper data entry tasks. </param>
        '''
        ''' <returns> The log file with all the errors recorded. </returns>
        Public Shared Function TaskTest(ls As ILoadSection) As Log
            ' Only to-do markers in the notes count as remaining tasks. The load data itself is
            ' checked in Test.
            Return ls.CheckNotesForToDos(Nothing, True)
        End Function
#End Region

        ''' <summary> Creates a new tester for things with intersections. </summary>
        ''' <param name="b"> The bus to test. </param>
        Public Sub New(ByVal b As Bus)
            ' The tester keeps this bus for both TestEntry overloads.
            Bus = b
        End Sub
    End Class

End Class
