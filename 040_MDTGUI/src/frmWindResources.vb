' The form shows a site's wind resources in a bound grid and loads the selected row into a detail
' control. Site events for add, remove and move attach or detach per-resource handlers, set the
' form's indexed flags and push undo packs, while grid events route copy, paste, delete, drag
' reordering, undoable sorting and the stored-profile combo column. OnLoad binds the grid and
' attaches handlers, and OnFormClosed detaches them and rebinds to an empty list, so the two calls
' are paired. A nested tester checks each resource and tags its log with the grid row it came
' from.
#Region "Imports"
Imports System.IO
Imports MDT.SiteDataResource
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
#End Region
''' <summary>
''' GUI for viewing wind resources 
''' </summary>
Public Class frmWindResources
#Region "Constructors"
    ''' <summary>
    ''' Each constructor hands its arguments to the matching base constructor before
    ''' InitializeComponent, so base state exists before the designer controls are built.
    ''' </summary>
    Public Sub New()
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal s As Site)
        MyBase.New(s)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal s As Site, ByVal parent As Form)
        MyBase.New(s, parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "gridWindResources"

    ''' <summary>
    ''' Shared message managers used by the cancellation handlers below to show why the site refused
    ''' an addition or a deletion.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#Region "Constants"
    ''' <summary>
    ''' Empty list passed to RebindGrid as its fallback source, and bound on close to detach the
    ''' grid from the site's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WR_SRC As New UIDObservableKeyedBindingList(Of WindResource)
    ''' <summary>
    ''' Keys are grid column names; MouseMove passes this dictionary to HandleAllToolTip for column
    ''' header tooltips.
    ''' </summary>
    Private Shared ReadOnly WR_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"StoredProfileCol", "The name of the stored profile used for this wind resource if there is one."},
        {"Interval", "The total number of time units of the overall data set."},
        {"IntervalUnits", "The time units that describe the duration of the overall data set."},
        {"Period", "The number of units of time between data samples of this data set."},
        {"PeriodUnits", "The units of time between data samples of this data set."}
    }

    ''' <summary>
    ''' Runs once before any shared member is used, so the dictionary is completed by
    ''' AddEntityColumnDescriptions before any form reads it.
    ''' </summary>
    Shared Sub New()
        AddEntityColumnDescriptions(WR_PROP_DESC, "wind resource")
    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Passed to BeforeGridSort and then to AfterGridSort, which bracket a single column sort.
    ''' </summary>
    Private _wrSortUndo As UndoableSort(Of WindResource)
#End Region

    ''' <summary>
    ''' Reloads the wind resource grid based on the current wind resources of the site
    ''' </summary>
    Private Sub RebindWindResourceGrid()
        ' Skipped while hosted in the designer, so mySite is not read there.
        If Not DesignMode Then _
            RebindGrid(gridWindResources, mySite.WindResources, EMPTY_WR_SRC, AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' Updates the displayed wind resource after a row is added.
    ''' </summary>
    Private Sub gridWindResources_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridWindResources.AfterAddRow
        gridWindResources_SelChange(sender, e)
    End Sub

    ''' <summary>
    ''' Updates the displayed wind resource after the grid is scrolled.
    ''' </summary>
    Private Sub gridWindResources_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridWindResources.AfterScroll
        gridWindResources_SelChange(sender, e)
    End Sub

    ''' <summary>
    ''' Drops wind resource rows that are to move to a new position in the grid.
    ''' </summary>
    Private Sub gridWindResources_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridWindResources.BeforeDragRow
        ' The grid's own row move is cancelled and the site's list is moved instead, which raises
        ' MovedWindResource or MoveWindResourceCanceled.
        e.Cancel = True

        ' Grid rows count the fixed header rows and list indexes do not; with one fixed row,
        ' dragging grid row 3 to row 1 moves list item 2 to index 0.
        Dim fixedRows As Integer = gridWindResources.Rows.Fixed

        mySite.WindResources.Move(e.Row - fixedRows, e.Position - fixedRows)
    End Sub

    ''' <summary>
    ''' Called before a wind resource column is sorted.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gridWindResources_BeforeSort(sender As Object, e As SortColEventArgs) _
        Handles gridWindResources.BeforeSort
        ' The clicked column's caption is handed over with the label "wind resource" for
        ' describing the sort.
        BeforeGridSort(gridWindResources, _wrSortUndo, "wind resource", gridWindResources.Cols(e.Col).Caption)
    End Sub

    ''' <summary>
    ''' Called after a wind resource column is sorted.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gridWindResources_AfterSort(sender As Object, e As SortColEventArgs) _
        Handles gridWindResources.AfterSort
        Me.AfterGridSort(gridWindResources, _wrSortUndo)
    End Sub

    ''' <summary>
    ''' Updates all row error indicators for the wind resource grid.
    ''' </summary>
    ''' <param name="errLog">The <see cref="Log"/> object onto which to log all errors that occur.
    ''' Can be null, in which case a new Log object is created and returned.</param>
    ''' <returns>A <see cref="Log"/> object with the error messages.</returns>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each bound row is tested with MyDataTester.Test, the resource's VerifyUsability, and the
        ' row errors are merged into errLog, which is returned.
        Return errLog.Merge(UpdateRowErrors(Of WindResource)(gridWindResources, AddressOf MyDataTester.Test))
    End Function
#End Region

#Region "wrSortUndo"
    Private Sub myWindResources_AddedWindResource(sender As Site,
                                                  args As ModifiedListWithUndoEventArgs(Of WindResource)) _
        Handles mySite.AddedWindResource
        ' The new resource gets this form's affiliated value handlers, so its later changes reach
        ' the form like existing ones.
        AddWindResourceHandlers(args.Item)

        Me(False, True, True) = True

        ' Pushing the event's undo pack makes the addition undoable from this form.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myWindResources_AddWindResourceCanceled(sender As Site,
                                                        args As ModifyListCanceledEventArgs(Of WindResource)) _
        Handles mySite.AddWindResourceCanceled
        ' A refused addition only reports its reasons and sets the flags with False as the third
        ' index; no undo pack is pushed.
        Me.DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False) = True
    End Sub

    Private Sub myWindResources_RemovedWindResource(sender As Site,
                                                    args As ModifiedListWithUndoEventArgs(Of WindResource)) _
        Handles mySite.RemovedWindResource
        ' Mirrors the addition: handlers are detached from the removed resource before the undo
        ' pack is pushed.
        RemoveWindResourceHandlers(args.Item)
        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myWindResources_RemoveWindResourceCanceled(sender As Site,
                                                           args As ModifyListCanceledEventArgs(Of WindResource)) _
        Handles mySite.RemoveWindResourceCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False) = True
    End Sub

    Private Sub myWindResources_MoveWindResourceCanceled(sender As Site,
                                                         args As MoveListItemCanceledEventArgs(Of WindResource)) _
        Handles mySite.MoveWindResourceCanceled
        ' Moves are passed to the generic property-change handlers, both for a refused move and
        ' for a completed one.
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub myWindResources_MovedWindResource(sender As Site,
                                                  args As MovedListItemWithUndoEventArgs(Of WindResource)) _
        Handles mySite.MovedWindResource
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub
#End Region

#Region "gridWindResources"
    ''' <summary>
    ''' Handles cutting/copying wind resource data to the clipboard as well as invoking any special parsing logic.
    ''' </summary>
    Private Sub gridWindResources_KeyDown(sender As Object, e As KeyEventArgs) Handles gridWindResources.KeyDown
        ' The three checks are independent; Delete does not test the Control key, so Ctrl+Delete
        ' deletes too.
        Dim control As Boolean = e.Control

        If control AndAlso e.KeyCode = Keys.C Then CopySelectedItemsToClipboard(e)

        If control AndAlso e.KeyCode = Keys.V Then PasteSelectedItemsFromClipboard(e)

        If e.KeyCode = Keys.Delete Then DeleteSelectedItems(e)
    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        ' Handled is set only when at least one item was deleted, so an empty deletion leaves the
        ' key to the grid.
        e.Handled = 0 < UtilFuncs.DeleteSelectedItems(Of Guid, WindResource)(gridWindResources,
                                                                 mySite.WindResources,
                                                                     EachWordUpper(GetTypeName(Of WindResource)(
                                                                         "Name")), mySite.GetTypeAndIDString)
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        ' Pastes into the site's list using the type name from "Name" and the site's type-and-ID
        ' string as labels; paste errors go to MMPasteErrors.
        PasteItemsFromClipboard(mySite.WindResources, gridWindResources, True,
                                EachWordUpper(GetTypeName(Of WindResource)("Name")), mySite.GetTypeAndIDString,
                                MDTForm.MMPasteErrors, mySite)
        ' The key is marked handled whatever the paste produced.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selectedData = GetSelectedBoundRowItems(Of WindResource)(gridWindResources)
        ' With no selected rows the key stays unhandled and the grid's own Ctrl+C proceeds.
        If selectedData.Count > 0 Then
            CopyItemsToClipboard(selectedData)
            e.Handled = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Exposes the private tester through the wizard's tester interface for a given site.
    ''' </summary>
    Public Shared Function CreateDataTester(s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function

    ''' <summary>
    ''' The two-argument TestEntry runs usability checks, and the one-argument TestEntry runs to-do
    ''' checks on notes.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _site As Site

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
            Dim retLog As New Log

            ' The list index becomes the row of the navigation target named "gridWindResources",
            ' so each log entry points at the i-th data row.
            For i = 0 To s.WindResources.Count - 1
                Dim curLog As Log = Test(s.WindResources(i))
                Dim nav As New C1FlexGridRowColNavigation(i, Nothing)
                UpdateUserData(curLog, entry, (New Pair(Of String, BasicNavigation)("gridWindResources", nav)))

                retLog.Merge(curLog)
            Next

            Return retLog
        End Function

        Public Shared Function Test(wr As WindResource) As Log
            Return wr.VerifyUsability
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        ''' <summary>
        ''' Same walk as ErrorTest, but each resource is checked with CheckNotesForToDos instead of
        ''' VerifyUsability.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, s As Site) As Log
            Dim retLog As New Log

            For i = 0 To s.WindResources.Count - 1
                Dim curLog As Log = TaskTest(s.WindResources(i))
                Dim nav As New C1FlexGridRowColNavigation(i, Nothing)
                UpdateUserData(curLog, entry, (New Pair(Of String, BasicNavigation)("gridWindResources", nav)))

                retLog.Merge(curLog)
            Next

            Return retLog
        End Function

        Public Shared Function TaskTest(wr As WindResource) As Log
            Return wr.CheckNotesForToDos
        End Function

        Public Sub New(s As Site)
            _site = s
        End Sub
    End Class

    ''' <summary>
    ''' Refilled by ReloadStoredDataComboData before each edit of the profile column;
    ''' SetUnboundValue searches it by StringID.
    ''' </summary>
    Private ReadOnly _knownStoredProfiles As New List(Of StoredTierLoadConfiguration)(10)

    ''' <summary>
    ''' Created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    Protected Overloads Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The grid is initialized and bound before handlers are attached and columns are
        ' configured.
        DefaultInitializeGrid(gridWindResources)

        RebindWindResourceGrid()

        ' Until the profile column is first edited, its combo offers only "<None>".
        gridWindResources.Cols("StoredProfileCol").ComboList = "<None>"
        AddAllWindResourceHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridWindResources, "Notes")


        ucWindResource.DataFolder = "Wind"

        ' Each unit column's combo is limited to the allowed subset of units for that column.
        gridWindResources.Cols("IntervalUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                                                                          SiteDataResource.ALLOWED_INTERVAL_UNITS)
        gridWindResources.Cols("PeriodUnits").DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name",
                                                                                                        SiteDataResource.ALLOWED_PERIOD_UNITS)

        ' The detail control is given the default wind generator configuration to use.
        ucWindResource.DefaultGenerator = DataGeneratorConfig.GetDefaultWindConfiguration

    End Sub

    Protected Overloads Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Reverses OnLoad: handlers are detached, the grid is rebound to the empty list, then the
        ' notes binder is closed.
        RemoveAllWindResourceHandlers()

        RebindGrid(gridWindResources, EMPTY_WR_SRC, EMPTY_WR_SRC, AddressOf list_SortApplied)

        _notesBinder.Close()

    End Sub

#Region "Error Indicators"
    ''' <summary>
    ''' Errors gather in one log in order: base form, detail control, then grid rows.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ucWindResource.UpdateAllErrorIndicators(errLog)

        ' Get row errors
        errLog = UpdateRowErrorIndicators(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Clears at the same three levels that UpdateAllErrorIndicators fills.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ucWindResource.ClearErrorIndicators()
        ClearRowErrors(gridWindResources)
    End Sub
#End Region
#Region "WindResource Handlers"
    Protected Overridable Sub AddAllWindResourceHandlers()
        ' With no site the loop is skipped, so no handlers are attached.
        If mySite IsNot Nothing Then ExecuteForEach(mySite.WindResources, AddressOf AddWindResourceHandlers)
    End Sub

    Protected Overridable Sub RemoveAllWindResourceHandlers()
        If mySite IsNot Nothing Then ExecuteForEach(mySite.WindResources, AddressOf RemoveWindResourceHandlers)
    End Sub

    Protected Overridable Sub AddWindResourceHandlers(l As WindResource)
        ' Null items are ignored; removal below guards the same way.
        If l IsNot Nothing Then _
            AddAllAffiliatedValueEvents(Of frmWindResources, WindResource)(l, Me)
    End Sub

    Protected Overridable Sub RemoveWindResourceHandlers(l As WindResource)
        If l IsNot Nothing Then _
            RemoveAllAffiliatedValueEvents(Of frmWindResources, WindResource)(l, Me)
    End Sub

#End Region
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any open cell editor once the undo or redo has been applied.
        gridWindResources.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridWindResources.FinishEditing()
    End Sub

    Private Sub gridWindResources_MouseMove(sender As Object, e As MouseEventArgs) Handles gridWindResources.MouseMove
        ' The profile-column tooltip is set only when the generic tooltip handler returns False.
        If Not HandleAllToolTip(gridWindResources, WR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True) Then
            ' With no arguments HitTest uses the current mouse position.
            Dim ht As HitTestInfo = gridWindResources.HitTest()
            Dim profIndex = gridWindResources.Cols("StoredProfileCol").Index

            If ht.Column = profIndex Then
                Dim wr As WindResource = GetBoundRowItem(Of WindResource)(gridWindResources, ht.Row)

                ' Rows with no stored configuration leave the tooltip as it was.
                If wr IsNot Nothing AndAlso wr.StoredConfiguration IsNot Nothing Then
                    toolTip.SetToolTip(gridWindResources, wr.StoredConfiguration.FilePath)
                End If
            End If
        End If
    End Sub

    Private Sub gridWindResources_SelChange(sender As Object, e As EventArgs) _
        Handles gridWindResources.SelChange
        ' After an added row, a scroll or a selection change, the detail control shows the
        ' selected resource.
        ucWindResource.LoadContainer = GetSelectedBoundRowItem(Of WindResource)(gridWindResources)
    End Sub

    Private Sub gridWindResources_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles _
        gridWindResources.GetUnboundValue

        ' The profile column is unbound: its cell value is the row's StoredConfiguration object,
        ' and other columns are left to the grid.
        Dim profIndex = gridWindResources.Cols("StoredProfileCol").Index

        If e.Col = profIndex Then
            Dim wr As WindResource = GetBoundRowItem(Of WindResource)(gridWindResources, e.Row)
            If wr IsNot Nothing Then e.Value = wr.StoredConfiguration
        End If
    End Sub

    Private Sub gridWindResources_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles _
        gridWindResources.SetUnboundValue

        Dim wr As WindResource = GetBoundRowItem(Of WindResource)(gridWindResources, e.Row)

        If wr IsNot Nothing Then

            ' "<None>" clears the configuration; any other text must match the StringID of a
            ' profile found at the last rescan.
            If e.Value.ToString() = "<None>" Then
                wr.StoredConfiguration = Nothing
            Else

                Dim config As StoredTierLoadConfiguration = Nothing

                For Each c In _knownStoredProfiles
                    If c.StringID = e.Value.ToString() Then
                        config = c
                        Exit For
                    End If
                Next

                ' Text with no matching profile leaves the resource unchanged.
                If config IsNot Nothing Then

                    ' Picking the profile the resource already uses, judged by file path rather
                    ' than object, skips the reload.
                    If wr.StoredConfiguration Is Nothing OrElse Not config.FilePath = wr.StoredConfiguration.FilePath Then
                        Dim oldCursor As Cursor = Me.Cursor

                        Me.Cursor = Cursors.WaitCursor

                        ' The Finally block restores the cursor even if loading throws.
                        Try
                            ' A configuration is assigned only if its data loads without errors;
                            ' otherwise the old one stays.
                            If Not config.LoadConfigurationData.HasErrors Then
                                wr.StoredConfiguration = config
                                ucWindResource.Invalidate(True)
                            End If
                        Finally
                            Me.Cursor = oldCursor
                        End Try
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Rescans the folder on each edit and builds new profile objects; files a.msrd and b.msrd with
    ''' StringIDs A and B give "&lt;None&gt;|A|B|", trimmed to "&lt;None&gt;|A|B", and no files give
    ''' "&lt;None&gt;".
    ''' </summary>
    Private Sub ReloadStoredDataComboData()
        Dim searchFolder As String = ucWindResource.StoredProfileDataDirectory
        Dim dataFiles() As String = Directory.GetFiles(searchFolder, "*.msrd")

        Dim dataCombos As String = "<None>|"
        _knownStoredProfiles.Clear()

        For Each f As String In dataFiles
            Dim data As New StoredTierLoadConfiguration(f)
            _knownStoredProfiles.Add(data)
            dataCombos = dataCombos & data.StringID & "|"
        Next

        dataCombos = dataCombos.Trim(CChar("|"))

        Dim prof As Column = gridWindResources.Cols("StoredProfileCol")
        ' The combo list is assigned only when its text changed.
        If (Not prof.ComboList = dataCombos) Then
            prof.ComboList = dataCombos
        End If
    End Sub

    Private Sub gridWindResources_BeforeEdit(sender As Object, e As RowColEventArgs) _
        Handles gridWindResources.BeforeEdit
        Dim profIndex = gridWindResources.Cols("StoredProfileCol").Index

        ' Only the stored-profile column triggers the rescan.
        If e.Col = profIndex Then

            ReloadStoredDataComboData()
        End If
    End Sub

End Class
