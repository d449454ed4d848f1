Option Strict On
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Forms
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports MDT.GUI.ucLoadContainer
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Events
Imports System.IO
Imports DRANONO.GUI.Controls
Imports ucLogEntryViewer = Common.Logging.GUI.ucLogEntryViewer

Partial Public Class frmHydroResources
    Inherits MDTSiteForm

#Region "Constants"

    Protected Shared Shadows ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared Shadows ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary> Empty source used to unbind the hydro resource grid. </summary>
    Private Shared ReadOnly EMPTY_HR_SRC As New UIDObservableKeyedBindingList(Of HydroResource)()

    ''' <summary> Descriptions of the hydro resource grid columns, used for tool tips. </summary>
    Private Shared ReadOnly HR_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"StoredProfileCol", "The name of the stored profile used for this hydro resource if there is one."},
        {"Interval", "The total number of time units of the overall data set."},
        {"IntervalUnits", "The time units that describe the duration of the overall data set."},
        {"Period", "The number of units of time between data samples of this data set."},
        {"PeriodUnits", "The units of time between data samples of this data set."}
    }

#End Region

#Region "Fields"

    ''' <summary> Sort undo for managing undo for Hydro Resource data grid Sorts. </summary>
    Private _hrSortUndo As UndoableSort(Of HydroResource)

    ''' <summary> The list of known stored profile configurations to pull from. </summary>
    Private ReadOnly _knownStoredProfiles As New List(Of StoredTierLoadConfiguration)(10)

    ''' <summary> Helper object for allowing for editing grid notes in a popup </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region "Construction and Destruction"

    Shared Sub New()
        ' The shared constructor runs once before any form is created, so the common column
        ' descriptions are added to HR_PROP_DESC a single time.
        UtilFuncs.AddEntityColumnDescriptions(HR_PROP_DESC, "hydro resource")
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(s As Site)
        MyBase.New(s)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(s As Site, parent As Form)
        MyBase.New(s, parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.


    End Sub

    Public Sub New(s As Site, parent As Form, utils As SubformUtilities)
        MyBase.New(s, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.


    End Sub

#End Region

#Region "Methods"

    ''' <summary> Creates a data tester based on the given site. </summary>
    ''' <param name="s"> The site to create the data tester for. </param>
    ''' <returns> The created data tester. </returns>
    Public Shared Function CreateDataTester(s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function


    ''' <summary>
    ''' The order is base checks, then the data panel, then the grid rows, all merged into the one
    ''' log that is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ucHydroResource.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Initializes grid row selection usage
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridHydroResources, True, True)

        ' Bind to the loads list.
        RebindHydroResourceGrid()

        ' Load from the load container flexgrid
        gridHydroResources.Cols("StoredProfileCol").ComboList = "<None>"

        ' Add Handlers for individual load events
        AddAllHydroResourceHandlers()

        ' The binder is closed in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridHydroResources, "Notes")

        ucHydroResource.DataFolder = "Hydro"

        ' Load with an entry from the enumeration
        gridHydroResources.Cols("IntervalUnits").DataMap = GetEnumSubsetDataMap("Name", SiteDataResource.ALLOWED_INTERVAL_UNITS)
        ' The unit columns offer only the allowed subsets of the enumeration, not every value.
        gridHydroResources.Cols("PeriodUnits").DataMap = GetEnumSubsetDataMap("Name", SiteDataResource.ALLOWED_PERIOD_UNITS)

        ucHydroResource.DefaultGenerator = DataGeneratorConfig.GetDefaultHydroConfiguration()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Removes Handlers for the individual load events
        RemoveAllHydroResourceHandlers()

        ' Unbind the grid from the site data
        RebindGrid(gridHydroResources, EMPTY_HR_SRC, EMPTY_HR_SRC, AddressOf list_SortApplied)

        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ucHydroResource.ClearErrorIndicators()

        ClearRowErrors(gridHydroResources, True, False)
    End Sub

    Protected Overridable Sub AddAllHydroResourceHandlers()
        If mySite IsNot Nothing Then
            ExecuteForEach(mySite.HydroResources, AddressOf AddHydroResourceHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub RemoveAllHydroResourceHandlers()
        If mySite IsNot Nothing Then
            ExecuteForEach(mySite.HydroResources, AddressOf RemoveHydroResourceHandlers, 500)
        End If
    End Sub

    ''' <summary>
    ''' Adds all handlers for the given hydro resource.
    ''' </summary>
    ''' <param name="l">The Hydro resource to add all handlers to</param>
    ''' <remarks>repeated calls will cause duplicate additions</remarks>
    Protected Overridable Sub AddHydroResourceHandlers(l As HydroResource)
        If l IsNot Nothing Then
            AddAllAffiliatedValueEvents(l, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveHydroResourceHandlers(l As HydroResource)
        If l IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(l, Me)
        End If
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        ' Any open cell editor is closed after the list changed under it. Undo below does the
        ' same.
        gridHydroResources.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridHydroResources.FinishEditing()
    End Sub

    ''' <summary> Event handler for when a Hydro Resource has been moved. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The moved event arguments. </param>
    Private Sub myHydroResources_MovedHydroResource(sender As Site, args As MovedListItemWithUndoEventArgs(Of HydroResource)) Handles mySite.MovedHydroResource
        MyBase.entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary> Event handler for when a Hydro Resource move has been canceled. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The cancellation event arguments. </param>
    Private Sub myHydroResources_MoveHydroResourceCanceled(sender As Site, args As MoveListItemCanceledEventArgs(Of HydroResource)) Handles mySite.MoveHydroResourceCanceled
        MyBase.entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary> Rebinds the grid. </summary>
    Private Sub RebindHydroResourceGrid()
        RebindGrid(gridHydroResources, mySite.HydroResources, EMPTY_HR_SRC, AddressOf list_SortApplied)
    End Sub

    Private Sub gridHydroResources_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridHydroResources.AfterAddRow
        ' Adding a row or scrolling re-runs the selection handler, so the data panel below follows
        ' the selected resource.
        gridHydroResources_SelChange(sender, e)
    End Sub

    Private Sub gridHydroResources_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridHydroResources.AfterScroll
        gridHydroResources_SelChange(sender, e)
    End Sub

    Private Sub gridHydroResources_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridHydroResources.BeforeDragRow
        ' Dragging is cancelled in the grid and the move is made in the site's list instead, so it
        ' raises MovedHydroResource and can be undone. The grid then redraws from the list.
        e.Cancel = True

        ' Grid rows count the fixed header rows and list indices do not. With one fixed row,
        ' dragging grid row 3 to row 1 moves list item 2 to index 0.
        Dim offset As Integer = gridHydroResources.Rows.Fixed

        mySite.HydroResources.Move(e.Row - offset, e.Position - offset)
    End Sub

    Private Sub gridHydroResources_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridHydroResources.BeforeSort
        ' BeforeGridSort and AfterGridSort share _hrSortUndo, so a sort becomes one undoable step.
        BeforeGridSort(Of HydroResource)(gridHydroResources, _hrSortUndo, "hydro resource", gridHydroResources.Cols(e.Col).Caption)
    End Sub

    Private Sub gridHydroResources_AfterSort(sender As Object, e As SortColEventArgs) Handles gridHydroResources.AfterSort
        AfterGridSort(gridHydroResources, _hrSortUndo)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge(UpdateRowErrors(Of HydroResource)(gridHydroResources, AddressOf MyDataTester.Test))
    End Function

#Region "Handlers for HydroResource Events"

    ''' <summary> Event handler for when a Hydro Resource is added. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The programmatically added event arguments. </param>
    Private Sub myHydroResources_AddedHydroResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of HydroResource)) Handles mySite.AddedHydroResource
        ' A new resource gets its handlers here, and a removed one loses them in
        ' RemovedHydroResource. This keeps one set per resource in the list, since repeated adds
        ' would duplicate them.
        AddHydroResourceHandlers(args.Item)

        Me(False, True, True, True) = True ' it's true anyway due to the bubble up concept, this just signals it more clearly to the code

        ' Pushing the pack lets the add be undone from this form's undo stack. Removal below does
        ' the same.
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler for when a Hydro Resource Add attempt was canceled. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The cancellation event arguments. </param>
    Private Sub myHydroResources_AddHydroResourceCanceled(sender As Site, args As ModifyListCanceledEventArgs(Of HydroResource)) Handles mySite.AddHydroResourceCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)

        Me(False, True, True, True) = True ' it was already dirty, the action failed
    End Sub

    ''' <summary> Event handler for when a Hydro Resource is removed. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The programmatically removed event arguments. </param>
    Private Sub myHydroResources_RemovedHydroResource(sender As Site, args As ModifiedListWithUndoEventArgs(Of HydroResource)) Handles mySite.RemovedHydroResource
        RemoveHydroResourceHandlers(args.Item)

        Me(False, True, True, True) = True ' it's true anyway due to the bubble up concept, this just signals it more clearly to the code

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler for when a Hydro Resource Remove attempt was canceled. </summary>
    ''' <param name="sender"> 
    ''' The sender of this event. NOTE: Not always the site this tool is editing. This has
    ''' occurred in cases such as subform locations. Continuing to keep the sender general to limit 
    ''' rewriting this method in such cases. Pay attention to the name of this method if this bug comes up. 
    ''' </param>
    ''' <param name="args"> The cancellation event arguments. </param>
    Private Sub myHydroResources_RemoveHydroResourceCanceled(sender As Site, args As ModifyListCanceledEventArgs(Of HydroResource)) Handles mySite.RemoveHydroResourceCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        Me(False, True, True, True) = True ' it was already dirty, the action failed
    End Sub

#End Region ' Handlers for Hydro Resource Events

#Region "FlexGrid"

    ''' <summary> Handles the KeyDown event of the grid. </summary>
    ''' <param name="e"> A KeyEventArgs that contains the event data. </param>
    Private Sub gridHydroResources_KeyDown(sender As Object, e As KeyEventArgs) Handles gridHydroResources.KeyDown
        Dim ctrl As Boolean = e.Control

        If ctrl AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        ' The key counts as handled only when at least one item was deleted. Otherwise Delete
        ' stays with the grid.
        e.Handled = UtilFuncs.DeleteSelectedItems(gridHydroResources, mySite.HydroResources, GetTypeName(Of HydroResource)("Name").EachWordUpper(), mySite.GetTypeAndIDString(), Nothing, False) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(mySite.HydroResources, gridHydroResources, True, GetTypeName(Of HydroResource)("Name").EachWordUpper(), mySite.GetTypeAndIDString(), MMPasteErrors, mySite)
        ' Paste is always marked handled, so the grid's own clipboard paste never runs for Ctrl+V.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim hydroResources = GetSelectedBoundRowItems(Of HydroResource)(gridHydroResources, True)

        ' Copy is handled only when bound rows are selected. Otherwise Ctrl+C falls through to the
        ' grid's AutoClipboard.
        If hydroResources.Count > 0 Then
            CopyItemsToClipboard(hydroResources, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridHydroResources_MouseMove(sender As Object, e As MouseEventArgs) Handles gridHydroResources.MouseMove
        ' The stored profile's file path is shown as a tooltip only when HandleAllToolTip returns
        ' False.
        If Not HandleAllToolTip(gridHydroResources, HR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True) Then
            Dim hitTest = gridHydroResources.HitTest()
            Dim storedPrfileCol As Integer = gridHydroResources.Cols("StoredProfileCol").Index

            If hitTest.Column = storedPrfileCol Then
                Dim ldc As HydroResource = GetBoundRowItem(Of HydroResource)(gridHydroResources, hitTest.Row)

                ' Rows without a stored profile, and the new-row line, leave the tooltip
                ' unchanged.
                If ldc IsNot Nothing AndAlso ldc.StoredConfiguration IsNot Nothing Then
                    toolTip.SetToolTip(gridHydroResources, ldc.StoredConfiguration.FilePath)
                End If
            End If
        End If
    End Sub

    Private Sub gridHydroResources_SelChange(sender As Object, e As EventArgs) Handles gridHydroResources.SelChange
        ' The data editor below always shows the resource on the selected grid row.
        ucHydroResource.LoadContainer = GetSelectedBoundRowItem(Of HydroResource)(gridHydroResources)
    End Sub

    Private Sub gridHydroResources_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridHydroResources.GetUnboundValue
        Dim spCol As Integer = gridHydroResources.Cols("StoredProfileCol").Index

        If e.Col = spCol Then
            Dim r As HydroResource = GetBoundRowItem(Of HydroResource)(gridHydroResources, e.Row)

            If r IsNot Nothing Then
                ' This column has no bound property, so the cell shows the resource's
                ' StoredConfiguration through this unbound value.
                e.Value = r.StoredConfiguration
            End If
        End If
    End Sub

    Private Sub gridHydroResources_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridHydroResources.SetUnboundValue
        Dim lc As HydroResource = GetBoundRowItem(Of HydroResource)(gridHydroResources, e.Row)

        If lc IsNot Nothing Then
            ' All handling for the previous value has been handled using control event handlers
            If e.Value.ToString = "<None>" Then
                lc.StoredConfiguration = Nothing
            Else
                ' Find it in the our local list and assign it to his where it matches
                Dim potentialProfile As StoredTierLoadConfiguration = Nothing

                ' Gets a copy of the potential profile.
                For Each knownProfile In _knownStoredProfiles
                    ' Profiles are matched by StringID and the first match wins, so two files with
                    ' the same StringID always resolve to the earlier one in _knownStoredProfiles.
                    If knownProfile.StringID = e.Value.ToString Then
                        potentialProfile = knownProfile
                        Exit For
                    End If
                Next

                If potentialProfile IsNot Nothing Then
                    ' Choosing the profile already in use, by the same file path, skips the
                    ' reload.
                    If lc.StoredConfiguration Is Nothing OrElse potentialProfile.FilePath <> lc.StoredConfiguration.FilePath Then
                        Dim c = Cursor

                        Me.Cursor = Cursors.WaitCursor

                        Try
                            ' The profile is assigned only when its data loads without errors.
                            ' Otherwise the resource keeps its previous profile and the cell shows
                            ' the old value.
                            If potentialProfile.LoadConfigurationData(Nothing, True).HasErrors = False Then
                                lc.StoredConfiguration = potentialProfile
                                ucHydroResource.Invalidate(True)
                            End If
                        Finally
                            ' The Finally block restores the cursor even when loading the profile
                            ' throws.
                            Me.Cursor = c
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

#Region "Combo Box Data"

    Private Sub ReloadStoredDataComboData()
        ' Only files with the .msrd extension in the stored profile directory are offered.
        ' GetFiles throws if that directory does not exist.
        Dim profiles As String() = Directory.GetFiles(ucHydroResource.StoredProfileDataDirectory, "*.msrd")
        Dim s As String = "<None>|"
        Dim storedProfile As StoredTierLoadConfiguration

        ' _knownStoredProfiles always holds exactly the profiles of the most recent scan, which
        ' SetUnboundValue searches.
        _knownStoredProfiles.Clear()

        For Each profile As String In profiles
            storedProfile = New StoredTierLoadConfiguration(profile)
            _knownStoredProfiles.Add(storedProfile)
            s &= storedProfile.StringID & "|"
        Next

        ' Each entry adds a trailing separator, and this strips the last one. With files A and B
        ' the list is "<None>|A|B". With no files it is "<None>".
        s = s.Trim("|"c)

        Dim col As Column = gridHydroResources.Cols("StoredProfileCol")

        ' The combo list is assigned only when its text changed.
        If col.ComboList <> s Then
            col.ComboList = s
        End If
    End Sub

    Private Sub gridHydroResources_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridHydroResources.BeforeEdit
        Dim spCol As Integer = gridHydroResources.Cols("StoredProfileCol").Index

        ' The list is rebuilt from disk each time the profile cell is edited, so files added or
        ' removed since the last edit show up.
        If e.Col = spCol Then
            ' Repopulate the known stored profiles data before the edit.
            ReloadStoredDataComboData()
        End If
    End Sub

#End Region ' Combo Box Data

#End Region ' FlexGrid

#End Region ' Methods

#Region "Data Tester"

    ''' <summary> Tests the hydro resources of a site for errors and open tasks. </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _site As Site

        Public Sub New(s As Site)
            _site = s
        End Sub

        ''' <summary>
        ''' The overload that takes a manager reports errors, and the one without reports open tasks
        ''' from notes.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
            Dim errLog As New Log()

            ' Each resource's log points at list index i in column 0 of the grid named
            ' "gridHydroResources". That string matches the designer's control name.
            For i As Integer = 0 To s.HydroResources.Count - 1
                Dim resourceLog As Log = Test(s.HydroResources(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)

                UpdateUserData(resourceLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridHydroResources", nav))
                errLog.Merge(resourceLog)
            Next

            Return errLog
        End Function

        Public Shared Function Test(wr As HydroResource) As Log
            Return wr.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, s As Site) As Log
            Dim taskLog As New Log()

            ' This uses the same navigation as ErrorTest, so tasks lead to the same row as errors.
            For i As Integer = 0 To s.HydroResources.Count - 1
                Dim resourceLog As Log = TaskTest(s.HydroResources(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)

                UpdateUserData(resourceLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridHydroResources", nav))
                taskLog.Merge(resourceLog)
            Next

            Return taskLog
        End Function

        Public Shared Function TaskTest(wr As HydroResource) As Log
            Return wr.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

#End Region ' Data Tester

End Class
