' Edits a water network's junctions in a grid and shows the selected junction's load data in the
' ucLoadData panel below it. OnLoad binds gridJunctions to myWaterNet.Junctions, adds a Base
' Demand column to the panel's configuration grid and fills in column tooltips that depend on the
' unit system. Selection changes pass the selected junction to ucLoadData.LoadContainer. Network,
' junction and load-data events come back into the form, where each handler attaches or detaches
' value handlers and pushes the event's undo pack. MyDataTester runs the same per-junction checks
' for the grid's error indicators and for the wizard, and tags each result with its grid row.
Imports Common.Application.GUI
Imports Common.Binding.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Time
Imports System.ComponentModel

Public Class frmWaterJunctions
    Inherits MDTWaterNetForm

#Region "Class Variables"
    ''' <summary>
    ''' Shared message boxes used when an add or remove is cancelled and when removing a junction
    ''' leaves dangling assets; the dangling-assets box is taller because it lists items.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, _
                                                                      GraphicalMessageManager.Style.OK, _
                                                                      New Size(500, 125), _
                                                                      Nothing, _
                                                                      , , -1, True, False, _
                                                                      "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, _
                                                                   GraphicalMessageManager.Style.OK, _
                                                                   New Size(500, 125), _
                                                                   Nothing, _
                                                                   , , -1, True, False, _
                                                                   "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER, _
                                                                        GraphicalMessageManager.Style.OK, _
                                                                        New Size(500, 350), _
                                                                        Nothing, _
                                                                        , , -1, True, False, _
                                                                        "Dangling Assets")
    Protected Shared ReadOnly MMStoredConfigReadFailed As New LogMessageManager(PROTO_PROVIDER, _
                                                                                GraphicalMessageManager.Style.OK, _
                                                                                New Size(500, 125), _
                                                                                Nothing, _
                                                                                , , -1, True, False, _
                                                                                "Stored Configuration Read Failed")

    ''' <summary>
    ''' Shared, always-empty junction list passed as the placeholder source to RebindGrid;
    ''' OnFormClosed rebinds the grid to it so the grid no longer points at the network's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WJ_SRC As UIDObservableKeyedBindingList(Of WaterJunction) = New UIDObservableKeyedBindingList(Of WaterJunction)()
    ''' <summary>
    ''' Maps grid column names to tooltip text for gridJunctions_MouseMove. It is shared, so when
    ''' ResetColumnDesriptions rewrites the unit-dependent entries from one open form, every
    ''' instance shows that text.
    ''' </summary>
    Private Shared ReadOnly WJ_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Holds the sort undo state between gridJunctions_BeforeSort and gridJunctions_AfterSort.
    ''' </summary>
    Private _wjSortUndo As UndoableSort(Of WaterJunction)

    ''' <summary>
    ''' Passed to the asset-removal prompt when a junction is removed, then reset to Nothing so no
    ''' set carries over to the next removal.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary>
    ''' Read only in OnLoad, so setting InitialSelection after the form has loaded has no effect.
    ''' </summary>
    Private _initSel As WaterJunction = Nothing


    ''' <summary>
    ''' Ties the "Notes" column to a note editor; created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Points at ucLoadData's configuration grid. Because it is declared WithEvents, the
    ''' gridConfig_* handlers are attached only once OnLoad assigns it, after the BaseDemand column
    ''' exists.
    ''' </summary>
    Private WithEvents gridConfig As C1FlexGrid = Nothing
#End Region

#Region "Constructors and Initialization"
    ''' <summary>
    ''' Every constructor passes its arguments to the matching base constructor, then builds the
    ''' designer controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal wn As WaterNetwork)
        MyBase.New(wn)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form)
        MyBase.New(wn, parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(wn, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the shared tooltip table once per type. The EmitterCoefficient entry is later
    ''' replaced with a copy formatted with the current unit. AvgLoadCol gets literal text because
    ''' it is a computed unbound column, and AddEntityColumnDescriptions adds the common entity
    ''' columns under the label "junction".
    ''' </summary>
    Shared Sub New()
        Dim props As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        props.Add("EmitterCoefficient", WaterJunction.EmitterCoefficientDescription)
        props.Add("Period", WaterJunction.PeriodDescription)
        props.Add("PeriodUnits", WaterJunction.PeriodUnitsDescription)
        props.Add("Interval", WaterJunction.IntervalDescription)
        props.Add("IntervalUnits", WaterJunction.IntervalUnitsDescription)
        props.Add("AvgLoadCol", "The time weighted average of all loads on this junction.")
        props.Add("StartDay", WaterJunction.StartDayDescription)


        WJ_PROP_DESC = props

        AddEntityColumnDescriptions(WJ_PROP_DESC, "junction")
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The initial selection for this form.
    ''' </summary>
    Public WriteOnly Property InitialSelection As WaterJunction
        Set(ByVal value As WaterJunction)
            _initSel = value
        End Set
    End Property
#End Region

#Region "Error Indicators"
    ''' <summary>
    ''' Gives wizard code a tester for a network's junctions without opening the form.
    ''' </summary>
    Public Shared Function CreateDataTester(wn As WaterNetwork) As IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    ''' <summary>
    ''' Builds one log from the base checks, the load panel's checks and then the per-row junction
    ''' checks, and returns the row-check result.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ucLoadData.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears indicators in the same three places that UpdateAllErrorIndicators fills.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridJunctions, True, False)
        ucLoadData.ClearErrorIndicators()
    End Sub
#End Region

#Region "Form Event Handlers"
    ''' <summary>
    ''' Skipped in design mode so the designer never touches the network. The order matters: the
    ''' grid is bound before the initial row is selected so the row exists. The BaseDemand column is
    ''' inserted before gridConfig is assigned and before ResetColumnDesriptions sets its
    ''' description.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        If Not DesignMode Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridJunctions, True, True)

            RebindWaterJunctionGrid()
            ResetDataPanelText()

            If (_initSel IsNot Nothing) Then
                UtilFuncs.SelectAndScrollToRow(Of WaterJunction)(gridJunctions, _initSel)
            End If

            _notesBinder = New FlexGridNoteEditorTie(gridJunctions, "Notes")

            ucLoadData.ResetToolTip(toolTip)
            ucLoadData.StoredProfileDataDirectory = Driver.MakeDemandDataDirectory()

            ' Inserts Base Demand right after the tier type column; for example, if TierTypeCol is
            ' at index 3, BaseDemand goes to index 4.
            Dim cfgGrid As C1FlexGrid = ucLoadData.gridConfig
            Dim ttc As Integer = cfgGrid.Cols("TierTypeCol").Index
            Dim baseDemandCol As Column = ucLoadData.gridConfig.Cols.Insert(ttc + 1)
            baseDemandCol.Name = "BaseDemand"
            baseDemandCol.Caption = "Base Demand"
            baseDemandCol.Width = 100
            gridConfig = cfgGrid

            ' Limits the unit drop-downs to the allowed interval and period unit subsets, not the
            ' whole enum.
            With gridJunctions
                .Cols("IntervalUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_INTERVAL_UNITS)
                .Cols("PeriodUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_PERIOD_UNITS)
            End With

            ResetColumnDesriptions()
        End If
    End Sub

    ''' <summary>
    ''' Releases the network's objects from the UI: the grid is rebound to the empty list, the load
    ''' panel drops its container, and the note editor is closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RebindGrid(gridJunctions, EMPTY_WJ_SRC, EMPTY_WJ_SRC, AddressOf list_SortApplied(Of WaterJunction))
        ucLoadData.LoadContainer = Nothing
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Runs the single-junction overload for each junction in the network through ExecuteForEach.
    ''' </summary>
    Protected Overridable Sub AddJunctionHandlers()
        ExecuteForEach(Of WaterJunction)( _
            myWaterNet.Junctions, _
            Sub(b As WaterJunction)
                AddJunctionHandlers(b)
            End Sub, _
            500)
    End Sub

    Protected Overridable Sub RemoveJunctionHandlers()
        ExecuteForEach(Of WaterJunction)( _
            myWaterNet.Junctions, _
            Sub(b As WaterJunction)
                RemoveJunctionHandlers(b)
            End Sub, _
            500)
    End Sub

    ''' <summary>
    ''' Attaches value-change events and the four load-data-set list events, then handlers for each
    ''' existing load data set. RemoveJunctionHandlers must detach the same set, or events from
    ''' removed junctions would still reach this form.
    ''' </summary>
    Protected Overridable Sub AddJunctionHandlers(wj As WaterJunction)
        If (wj IsNot Nothing) Then
            ' Add binding value changed events
            UtilFuncs.AddAllAffiliatedValueEvents(wj, Me)

            AddHandler wj.AddedLoadDataSet, AddressOf loadContainer_AddedLoadDataSet
            AddHandler wj.AddLoadDataSetCanceled, AddressOf loadContainer_AddLoadDataSetCanceled
            AddHandler wj.RemovedLoadDataSet, AddressOf loadContainer_RemovedLoadDataSet
            AddHandler wj.RemoveLoadDataSetCanceled, AddressOf loadContainer_RemoveLoadDataSetCanceled

            AddAllTierConfigHandlers(wj)
        End If
    End Sub

    Protected Overridable Sub RemoveJunctionHandlers(wj As WaterJunction)
        If (wj IsNot Nothing) Then
            ' Remove binding value changed events
            UtilFuncs.RemoveAllAffiliatedValueEvents(wj, Me)

            RemoveHandler wj.AddedLoadDataSet, AddressOf loadContainer_AddedLoadDataSet
            RemoveHandler wj.AddLoadDataSetCanceled, AddressOf loadContainer_AddLoadDataSetCanceled
            RemoveHandler wj.RemovedLoadDataSet, AddressOf loadContainer_RemovedLoadDataSet
            RemoveHandler wj.RemoveLoadDataSetCanceled, AddressOf loadContainer_RemoveLoadDataSetCanceled

            RemoveAllTierConfigHandlers(wj)
        End If
    End Sub

    ''' <summary>
    ''' The For Each converts each item to LoadDataWithTier, so an item of another type would throw
    ''' InvalidCastException.
    ''' </summary>
    Protected Overridable Sub AddAllTierConfigHandlers(l As ILoadContainer)
        If (l IsNot Nothing) Then
            For Each ld As LoadDataWithTier In l.LoadDataSets
                AddTierConfigHandlers(ld)
            Next
        End If
    End Sub

    Protected Overridable Sub AddTierConfigHandlers(tlc As LoadDataWithTier)
        If (tlc IsNot Nothing) Then
            UtilFuncs.AddAllAffiliatedValueEvents(tlc, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveAllTierConfigHandlers(l As ILoadContainer)
        If (l IsNot Nothing) Then
            For Each ld As LoadDataWithTier In l.LoadDataSets
                RemoveTierConfigHandlers(ld)
            Next
        End If
    End Sub

    Protected Overridable Sub RemoveTierConfigHandlers(tlc As LoadDataWithTier)
        If (tlc IsNot Nothing) Then
            UtilFuncs.RemoveAllAffiliatedValueEvents(tlc, Me)
        End If
    End Sub

    ''' <summary>
    ''' Ends any active cell edit so the grid doesn't keep an editor value from before the redo.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridJunctions.FinishEditing()
    End Sub

    ''' <summary>
    ''' Same as OnAfterRedo, for undo.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridJunctions.FinishEditing()
    End Sub

    ''' <summary>
    ''' Adds junction handlers on top of the base network handlers; with no network there are no
    ''' junctions to attach to.
    ''' </summary>
    Protected Overrides Sub AddWaterNetHandlers()
        MyBase.AddWaterNetHandlers()

        If (myWaterNet IsNot Nothing) Then
            For Each wj As WaterJunction In myWaterNet.Junctions
                AddJunctionHandlers(wj)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddWaterNetHandlers, so each junction handler added there is removed here.
    ''' </summary>
    Protected Overrides Sub RemoveWaterNetHandlers()
        MyBase.RemoveWaterNetHandlers()

        If (myWaterNet IsNot Nothing) Then
            For Each wj As WaterJunction In myWaterNet.Junctions
                RemoveJunctionHandlers(wj)
            Next
        End If
    End Sub
#End Region

#Region "Form Helper Methods"
    ''' <summary>
    ''' Fills the unit-dependent descriptions from the network's current unit system; for example,
    ''' the unit string for elevation is formatted into WaterJunction.ElevationDescription. Runs on
    ''' load and on every unit-system change. It needs myWaterNet and the BaseDemand column to
    ''' exist.
    ''' </summary>
    Private Sub ResetColumnDesriptions()
        Dim unitStr As String = myWaterNet.UnitSystem.UnitOf(Driver.Units.EmitterCoefficient).ToUnitString(True)
        WJ_PROP_DESC("EmitterCoefficient") = String.Format(WaterJunction.EmitterCoefficientDescription, unitStr)

        unitStr = myWaterNet.UnitSystem.UnitOf(Driver.Units.Elevation).ToUnitString(True)
        WJ_PROP_DESC("Elevation") = String.Format(WaterJunction.ElevationDescription, unitStr)

        unitStr = myWaterNet.UnitSystem.UnitOf(Driver.Units.Demand).ToUnitString(True)
        ucLoadData.SetColumnDescription("BaseDemand", String.Format(WaterDemand.BaseDemandDescription, unitStr))
    End Sub
#End Region

#Region "Grid Event Handlers"
    ''' <summary>
    ''' Supplies values for the three unbound columns. AvgLoadCol shows the second value of the
    ''' junction's LoadValues pair. Rows with no bound junction are left empty.
    ''' </summary>
    Private Sub gridJunctions_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridJunctions.GetUnboundValue
        Dim wj As WaterJunction = GetBoundRowItem(Of WaterJunction)(gridJunctions, e.Row)

        If (wj IsNot Nothing) Then
            If (e.Col = gridJunctions.Cols("AvgLoadCol").Index) Then
                e.Value = wj.LoadValues.Second
            ElseIf (e.Col = gridJunctions.Cols("StringID").Index) Then
                e.Value = wj.StringID
            ElseIf (e.Col = gridJunctions.Cols("Notes").Index) Then
                e.Value = wj.Notes
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only StringID and Notes can be written; AvgLoadCol is computed and has no setter.
    ''' Convert.ToString turns a null cell value into an empty string.
    ''' </summary>
    Private Sub gridJunctions_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridJunctions.SetUnboundValue
        Dim wj As WaterJunction = GetBoundRowItem(Of WaterJunction)(gridJunctions, e.Row)

        If (wj IsNot Nothing) Then
            If (e.Col = gridJunctions.Cols("StringID").Index) Then
                wj.StringID = Convert.ToString(e.Value)
            ElseIf (e.Col = gridJunctions.Cols("Notes").Index) Then
                wj.Notes = Convert.ToString(e.Value)
            End If
        End If
    End Sub

    Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) Handles myWaterNet.ChangedUnitSystem
        ResetColumnDesriptions()
    End Sub

    ''' <summary>
    ''' Sends junction moves through the shared property-change handler, and cancelled moves through
    ''' the shared cancel handler.
    ''' </summary>
    Private Sub myWaterNet_MovedWaterJunction(sender As WaterNetwork, args As MovedListItemWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.MovedWaterJunction
        entity_ChangedProp_ForAll(Of WaterNetwork)(sender, args)
    End Sub

    Private Sub myWaterNet_MoveWaterJunctionCanceled(sender As WaterNetwork, args As MoveListItemCanceledEventArgs(Of WaterJunction)) Handles myWaterNet.MoveWaterJunctionCanceled
        entity_ChangePropCanceled(Of WaterNetwork)(sender, args)
    End Sub

    Private Sub RebindWaterJunctionGrid()
        RebindGrid(gridJunctions, myWaterNet.Junctions, EMPTY_WJ_SRC, AddressOf list_SortApplied(Of WaterJunction))
    End Sub

    ''' <summary>
    ''' Cancels the grid's own row drag and moves the item in the network's list instead. Grid row
    ''' numbers include the fixed header rows, so they are subtracted: with one fixed row, dragging
    ''' grid row 3 to row 5 moves list item 2 to position 4.
    ''' </summary>
    Private Sub gridJunctions_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridJunctions.BeforeDragRow
        e.Cancel = True

        Dim headerCount As Integer = gridJunctions.Rows.Fixed

        myWaterNet.Junctions.Move(e.Row - headerCount, e.Position - headerCount)
    End Sub

    Private Sub gridJunctions_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridJunctions.BeforeSort
        UtilFuncs.BeforeGridSort(Of WaterJunction)(gridJunctions, _wjSortUndo, "water junction", gridJunctions.Cols(e.Col).Caption)
    End Sub

    Private Sub gridJunctions_AfterSort(sender As Object, e As SortColEventArgs) Handles gridJunctions.AfterSort
        AfterGridSort(Of WaterJunction)(gridJunctions, _wjSortUndo)
    End Sub

    ''' <summary>
    ''' Runs MyDataTester.Test on each bound row and merges the row errors into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge( _
            UpdateRowErrors(Of WaterJunction)( _
                gridJunctions, _
                AddressOf MyDataTester.Test, _
                True, False))
    End Function

    ''' <summary>
    ''' Attaches handlers to the new junction so its edits and load changes reach this form, then
    ''' records the add for undo.
    ''' </summary>
    Private Sub myWaterNet_AddedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.AddedWaterJunction
        AddJunctionHandlers(args.Item)

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the add was refused; nothing is pushed because no change was made.
    ''' </summary>
    Private Sub myWaterNet_AddWaterJunctionCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterJunction)) Handles myWaterNet.AddWaterJunctionCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Any undo stack change repaints the grid, so computed cells such as AvgLoadCol are read
    ''' again, and refreshes the load panel's statistics.
    ''' </summary>
    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        gridJunctions.Invalidate()
        ucLoadData.RefreshLoadStats()
    End Sub

    Private Sub myWaterNet_RemovingWaterJunction(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterJunction)) Handles myWaterNet.RemovingWaterJunction
        If myUndoStack.InTransaction Then
        End If
    End Sub

    ''' <summary>
    ''' Detaches handlers before anything else so the removed junction no longer reaches this form.
    ''' The asset prompt gets the undo pack before it is pushed. If the push is refused, the form is
    ''' marked for an error check.
    ''' </summary>
    Private Sub myWaterNet_RemovedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.RemovedWaterJunction
        RemoveJunctionHandlers(args.Item)

        Me(False, True, True, True) = True

        UtilFuncs.PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If (Not UndoStack.Push(args.UndoPack)) Then
            NeedsErrorCheck = True
        End If

        _dangleList = Nothing
    End Sub

    Private Sub myWaterNet_RemoveWaterJunctionCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterJunction)) Handles myWaterNet.RemoveWaterJunctionCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Same steps as a junction add, for one of a junction's load data sets.
    ''' </summary>
    Private Sub loadContainer_AddedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        AddTierConfigHandlers(args.Item)

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub loadContainer_AddLoadDataSetCanceled(sender As ILoadContainer, args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Detaches the removed load data set's handlers before recording the removal for undo.
    ''' </summary>
    Private Sub loadContainer_RemovedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        RemoveTierConfigHandlers(args.Item)

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub loadContainer_RemoveLoadDataSetCanceled(sender As ILoadContainer, args As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes, and Delete removes; Delete does not check the Ctrl key.
    ''' </summary>
    Private Sub gridJunctions_KeyDown(sender As Object, e As KeyEventArgs) Handles gridJunctions.KeyDown
        Dim ctrl As Boolean = e.Control
        If ctrl AndAlso (e.KeyCode = Keys.C) Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso (e.KeyCode = Keys.V) Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf (e.KeyCode = Keys.Delete) Then
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' Marks the key handled only when at least one junction was deleted, so the grid still handles
    ''' Delete when nothing was removed.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = (UtilFuncs.DeleteSelectedItems(Of Guid, _
                                                   WaterJunction)( _
                        gridJunctions, myWaterNet.Junctions, _
                        EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterJunction)("Name")), _
                        myWaterNet.GetTypeAndIDString(), _
                        Nothing, False) > 0)
    End Sub

    ''' <summary>
    ''' Pastes into the network's junction list; the key is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, WaterJunction)(myWaterNet.Junctions, gridJunctions, True, _
                                                                  EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterJunction)("Name")), _
                                                                  myWaterNet.GetTypeAndIDString(), _
                                                                  MMPasteErrors, myWaterNet)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Marks the key handled only when rows were copied, so Ctrl+C with no bound rows selected
    ''' falls through to the grid.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim copiedItems As IReadOnlyCollection(Of WaterJunction) = GetSelectedBoundRowItems(Of WaterJunction)(gridJunctions, True)

        If (copiedItems.Count > 0) Then
            UtilFuncs.CopyItemsToClipboard(copiedItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridJunctions_MouseMove(sender As Object, e As MouseEventArgs) Handles gridJunctions.MouseMove
        HandleAllToolTip(gridJunctions, WJ_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Adding a row and scrolling reuse the selection handler, so the load panel keeps following
    ''' the current row.
    ''' </summary>
    Private Sub gridJunctions_AfterAddRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridJunctions.AfterAddRow
        gridJunctions_SelChange(sender, e)
    End Sub

    Private Sub gridJunctions_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridJunctions.AfterScroll
        gridJunctions_SelChange(sender, e)
    End Sub

    ''' <summary>
    ''' Gives the load panel the selected junction, or Nothing when no junction is selected, then
    ''' updates the panel caption.
    ''' </summary>
    Private Sub gridJunctions_SelChange(sender As Object, e As EventArgs) Handles gridJunctions.SelChange
        ucLoadData.LoadContainer = GetSelectedBoundRowItem(Of WaterJunction)(gridJunctions)
        ResetDataPanelText()
    End Sub

    ''' <summary>
    ''' Rows of the configuration grid are bound to WaterDemand items; only the inserted BaseDemand
    ''' column is filled here.
    ''' </summary>
    Private Sub gridConfig_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridConfig.GetUnboundValue
        Dim baseDemandIndex As Integer = gridConfig.Cols("BaseDemand").Index
        Dim wd As WaterDemand = GetBoundRowItem(Of WaterDemand)(gridConfig, e.Row)

        If (wd IsNot Nothing) Then
            If (e.Col = gridConfig.Cols("BaseDemand").Index) Then
                e.Value = wd.BaseDemand
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes an edit in the BaseDemand cell back to the row's WaterDemand.
    ''' </summary>
    Private Sub gridConfig_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridConfig.SetUnboundValue
        Dim wd As WaterDemand = GetBoundRowItem(Of WaterDemand)(gridConfig, e.Row)

        If (wd IsNot Nothing) Then
            If (e.Col = gridConfig.Cols("BaseDemand").Index) Then
                wd.BaseDemand = e.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chr(34) is a double quote, so a junction with StringID J-12 gives the caption: Load Data for
    ''' "J-12".
    ''' </summary>
    Private Sub ResetDataPanelText()
        Dim wj As WaterJunction = GetSelectedBoundRowItem(Of WaterJunction)(gridJunctions)

        If (wj Is Nothing) Then
            cspData.Text = "Load Data"
        Else
            cspData.Text = "Load Data for " & Chr(34) & wj.StringID & Chr(34)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the shared copy-down helper with the current row's junction, the network's junction
    ''' list and the grid selection.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, _
                                         valGet As Func(Of WaterJunction, ValT), _
                                         specSet As Action(Of WaterJunction, ValT))
        UtilFuncs.DoCopyDown(Of WaterJunction, ValT)( _
            GetBoundRowItem(Of WaterJunction)(gridJunctions, gridJunctions.Row), _
            myWaterNet.Junctions, _
            gridJunctions.Selection, _
            forCol, li, _
            valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the current junction's values in the selected columns down to the junctions below it.
    ''' All changes are recorded into one sequential UndoPack that is pushed once, so a single undo
    ''' reverts the whole copy.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim wj As WaterJunction = GetBoundRowItem(Of WaterJunction)(gridJunctions, gridJunctions.Row)

        If (wj IsNot Nothing) Then
            Dim rowSel As CellRange = gridJunctions.Selection
            Dim elevCol As Integer = gridJunctions.Cols("Elevation").Index
            Dim intervalCol As Integer = gridJunctions.Cols("Interval").Index
            Dim intervalUnitCol As Integer = gridJunctions.Cols("IntervalUnits").Index
            Dim periodCol As Integer = gridJunctions.Cols("Period").Index
            Dim periodUnitCol As Integer = gridJunctions.Cols("PeriodUnits").Index
            Dim emCoeffCol As Integer = gridJunctions.Cols("EmitterCoefficient").Index
            Dim notesCol As Integer = gridJunctions.Cols("Notes").Index

            ' The junction's index in the network list is the starting point passed to each
            ' copy-down.
            Dim smi As Integer = myWaterNet.Junctions.IndexOf(wj)
            Dim upd As New UndoPack("Copy all selected items from " & wj.GetTypeAndIDString() & " down to all junctions below.", _
                                               ICompoundUndoable.BehaviorType.Sequential)

            DoCopyDown(elevCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.Elevation, _
                       Sub(spec As WaterJunction, val As Double) spec.Elevation(upd) = val)

            DoCopyDown(intervalCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.Interval, _
                       Sub(spec As WaterJunction, val As Integer) spec.Interval(upd) = val)

            DoCopyDown(intervalUnitCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.IntervalUnits, _
                       Sub(spec As WaterJunction, val As TimeAccumulation.Units) spec.IntervalUnits(upd) = val)

            DoCopyDown(periodCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.Period, _
                       Sub(spec As WaterJunction, val As Integer) spec.Period(upd) = val)

            DoCopyDown(periodUnitCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.PeriodUnits, _
                       Sub(spec As WaterJunction, val As TimeAccumulation.Units) spec.PeriodUnits(upd) = val)

            DoCopyDown(emCoeffCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.EmitterCoefficient, _
                       Sub(spec As WaterJunction, val As Double) spec.EmitterCoefficient(upd) = val)

            DoCopyDown(notesCol, _
                       smi, _
                       Function(spec As WaterJunction) spec.Notes, _
                       Sub(spec As WaterJunction, val As String) spec.Notes(upd) = val)

            UndoStack.Push(upd)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only if the copy-down check passes and the selection reaches past the
    ''' StringID column; with StringID at column 1, a selection ending at column 1 cancels it and
    ''' one ending at column 3 opens it.
    ''' </summary>
    Private Sub cmsSects_Opening(sender As Object, e As CancelEventArgs) Handles cmsSects.Opening
        e.Cancel = (Not UtilFuncs.CheckShouldCopyDown(Me, gridJunctions))

        If Not e.Cancel Then
            e.Cancel = (gridJunctions.Selection.c2 <= gridJunctions.Cols("StringID").Index)
        End If
    End Sub
#End Region

#Region "Specialized Data Tester"
    ''' <summary>
    ''' Error checks run through the TestEntry that takes a tree manager; to-do checks on notes run
    ''' through the one without.
    ''' </summary>
    Protected Class MyDataTester
        Inherits DataTester

        Public Property WaterNetwork As WaterNetwork

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Common.Logging.Log
            Return ErrorTest(entry, WaterNetwork)
        End Function

        ''' <summary>
        ''' Tests each junction in list order and tags its log with a link to row i, column 0 of
        ''' gridJunctions, so each message points at its row before it is merged.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, wn As WaterNetwork) As Common.Logging.Log
            Dim masterLog As Log = New Log()
            Dim lineLog As Log

            For i As Integer = 0 To wn.Junctions.Count - 1
                lineLog = Test(wn.Junctions(i))
                UpdateUserData(lineLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridJunctions", New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)))
                masterLog.Merge(lineLog)
            Next

            Return masterLog
        End Function

        ''' <summary>
        ''' Adds interval, period, unit and load-configuration checks to one log and returns the
        ''' result of the last check.
        ''' </summary>
        Public Shared Function Test(wj As WaterJunction) As Common.Logging.Log
            Dim log As Common.Logging.Log = New Common.Logging.Log()

            wj.CheckInterval(log)
            wj.CheckIntervalUnits(log)
            wj.CheckPeriod(log)
            wj.CheckPeriodUnits(log)
            wj.CheckHasLoadConfigurations(log)

            Return wj.CheckLoadConfigurations(log)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, WaterNetwork)
        End Function

        ''' <summary>
        ''' Same loop and row tagging as ErrorTest, but runs the to-do check on each junction's
        ''' notes.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, wn As WaterNetwork) As Common.Logging.Log
            Dim masterLog As Log = New Log()
            Dim lineLog As Log

            For i As Integer = 0 To wn.Junctions.Count - 1
                lineLog = TaskTest(wn.Junctions(i))
                UpdateUserData(lineLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridJunctions", New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)))
                masterLog.Merge(lineLog)
            Next

            Return masterLog
        End Function

        Public Shared Function TaskTest(wj As WaterJunction) As Common.Logging.Log
            Return wj.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' The network given here is the one both TestEntry overloads check.
        ''' </summary>
        Public Sub New(wn As WaterNetwork)
            WaterNetwork = wn
        End Sub
    End Class

#End Region

End Class
