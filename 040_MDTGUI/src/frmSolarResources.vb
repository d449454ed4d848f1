' Lists a site's solar resources in a C1FlexGrid and shows the selected resource in a detail
' control. On load, the grid is bound to the site's solar resource list, and per-resource event
' handlers are attached. On close, the handlers are detached and the grid is rebound to a shared
' empty list. Site add, remove and move events push undo packs, set form flags or show
' cancellation messages. Keyboard shortcuts copy, paste and delete the selected rows, and an
' unbound column lets the user pick a stored profile from the .msrd files found when that column
' is edited.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI

Public Class frmSolarResources
    Inherits MDT.GUI.MDTSiteForm

    'Entity Operations
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                                           New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Message manager for the 500 by 125 OK dialog titled "Addition Failed", used by the
    ''' add-canceled handler to show why an addition was refused.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                                       New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared empty list that the grid is rebound to in OnFormClosed, in place of the site's list;
    ''' it is also the second list argument when binding to the site's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SR_SRC As _
       UIDObservableKeyedBindingList(Of SolarResource) = New UIDObservableKeyedBindingList(Of SolarResource)()

    ''' <summary>
    ''' A dictionary of solar resource property descriptions to be displayed in tooltips.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly WR_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Factory for the wizard: returns a tester that checks every solar resource of site s.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function

    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _site As Site

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function

        ''' <summary>
        ''' Builds one merged log from every resource's usability check. Each resource's log is
        ''' tagged with navigation to its list index in gridSolarResources, column 0. For example,
        ''' the third resource gets navigation (2, Nothing, 0), so an error can lead back to that
        ''' row.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, ByVal s As Site) As Log
            Dim rslt As Log = New Log()

            Dim i As Integer
            Dim srs As IReadOnlyList(Of SolarResource) = s.SolarResources
            For i = 0 To srs.Count - 1
                Dim t As Log = Test(srs(i))
                Dim userData As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(t, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridSolarResources", userData))
                rslt.Merge(t)
            Next

            Return rslt
        End Function

        ''' <summary>
        ''' Single usability check shared by the wizard and by UpdateRowErrorIndicators, so grid row
        ''' errors and wizard errors agree.
        ''' </summary>
        Public Shared Function Test(wr As SolarResource) As Log
            Return wr.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, ByVal s As Site) As Log
            Dim rslt As Log = New Log()

            Dim srs As IReadOnlyList(Of SolarResource) = s.SolarResources
            For i = 0 To srs.Count - 1
                Dim t As Log = TaskTest(srs(i))
                Dim userData As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(t, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridSolarResources", userData))
                rslt.Merge(t)
            Next

            Return rslt
        End Function

        Public Shared Function TaskTest(ByVal sr As SolarResource) As Log
            Return sr.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(s As Site)
            _site = s
        End Sub
    End Class

    ''' <summary>
    ''' Runs once before the form type is first used. It builds the tooltip texts keyed by grid
    ''' column name, then AddEntityColumnDescriptions adds the common entity column descriptions
    ''' under the name "solar resource". MouseMove looks up tooltips by these column names, so the
    ''' keys must match the grid's column names.
    ''' </summary>
    Shared Sub New()
        Dim tempAdd As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        tempAdd.Add("StoredProfileCol", "The name of the stored profile used for this solar resource if there is one.")
        tempAdd.Add("Interval", "The total number of time units of the overall data set.")
        tempAdd.Add("IntervalUnits", "The time units that describe the duration of the overall data set.")
        tempAdd.Add("Period", "The number of units of time between data samples of this data set.")
        tempAdd.Add("PeriodUnits", "The units of time between data samples of this data set.")
        WR_PROP_DESC = tempAdd

        AddEntityColumnDescriptions(WR_PROP_DESC, "solar resource")
    End Sub

    ''' <summary>
    ''' Every constructor forwards its arguments to the base form and then calls
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site)
        MyBase.New(s)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form)
        MyBase.New(s, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Refreshes base indicators first, then the detail control's indicators, then the row error
    ''' marks. The log returned is errLog merged with the row check results.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ucSolarResource.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' The grid is initialized before binding, and bound before the column ComboList and DataMap
    ''' settings and the notes tie are applied to it.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSolarResources, True, True)
        RebindSolarResourceGrid()

        ' Starts with only "<None>"; the full profile list is built in BeforeEdit each time this
        ' column is edited.
        gridSolarResources.Cols("StoredProfileCol").ComboList = "<None>"

        AddAllSolarResourceHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridSolarResources, "Notes")
        ' Limits the interval and period unit columns to the unit subsets allowed by
        ' SiteDataResource, shown by name.
        gridSolarResources.Cols("IntervalUnits").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name", SiteDataResource.ALLOWED_INTERVAL_UNITS)
        gridSolarResources.Cols("PeriodUnits").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumSubsetDataMap(Of Common.Time.TimeAccumulation.Units)("Name", SiteDataResource.ALLOWED_PERIOD_UNITS)

        ucSolarResource.DataFolder = "Solar"
        ucSolarResource.DefaultGenerator = DataGeneratorConfig.GetDefaultSolarConfiguration()
    End Sub

    ''' <summary>
    ''' Detaches the per-resource handlers, rebinds the grid to the empty list and closes the notes
    ''' tie created in OnLoad.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RemoveAllSolarResourceHandlers()

        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SolarResource)(Me.gridSolarResources, EMPTY_SR_SRC, EMPTY_SR_SRC,
                                                                  Sub(s As ISortable(Of SolarResource), evt As EventArgs) Me.list_SortApplied(Of SolarResource)(s, evt))

        Me._notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Clears base, detail control and grid row error marks, the same three areas
    ''' UpdateAllErrorIndicators sets.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ucSolarResource.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSolarResources, True, False)
    End Sub

    ''' <summary>
    ''' Attaches handlers to every resource of the site through the threading helper; does nothing
    ''' when no site is set.
    ''' </summary>
    Protected Overridable Sub AddAllSolarResourceHandlers()
        If mySite IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of SolarResource)(mySite.SolarResources, Sub(b As SolarResource) AddSolarResourceHandlers(b), 500)
        End If

    End Sub

    Protected Overridable Sub RemoveAllSolarResourceHandlers()
        If mySite IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of SolarResource)(mySite.SolarResources, Sub(b As SolarResource) RemoveSolarResourceHandlers(b), 500)
        End If
    End Sub

    ''' <summary>
    ''' Hooks this form to the affiliated value events of one resource; a Nothing resource is
    ''' ignored.
    ''' </summary>
    Protected Overridable Sub AddSolarResourceHandlers(ByVal l As SolarResource)
        If l IsNot Nothing Then
            AddAllAffiliatedValueEvents(Of frmSolarResources, SolarResource)(l, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveSolarResourceHandlers(ByVal l As SolarResource)
        If l IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(Of frmSolarResources, SolarResource)(l, Me)
        End If
    End Sub

    ''' <summary>
    ''' Ends any open cell edit after a redo; OnAfterUndo does the same after an undo.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridSolarResources.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridSolarResources.FinishEditing()
    End Sub

#Region "Accumulator Events"

    ''' <summary>
    ''' Moves are routed to the generic change handler, and canceled moves to the generic cancel
    ''' handler.
    ''' </summary>
    Private Sub mySolarResources_MovedSolarResource(ByVal sender As Site, ByVal args As MovedListItemWithUndoEventArgs(Of SolarResource)) Handles mySite.MovedSolarResource
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub mySolarResources_MoveSolarResourceCanceled(ByVal sender As Site, ByVal args As MoveListItemCanceledEventArgs(Of SolarResource)) Handles mySite.MoveSolarResourceCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

#End Region

    ''' <summary>
    ''' Skipped in the designer. The sort callback forwards list sorting to list_SortApplied so the
    ''' grid follows it.
    ''' </summary>
    Private Sub RebindSolarResourceGrid()
        If Not Me.DesignMode Then
            C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SolarResource)(Me.gridSolarResources, mySite.SolarResources, EMPTY_SR_SRC,
                                                                      Sub(s As ISortable(Of SolarResource), evt As EventArgs) Me.list_SortApplied(Of SolarResource)(s, evt))
        End If
    End Sub

    ''' <summary>
    ''' Adding a row or scrolling reuses SelChange so the detail control tracks the current row.
    ''' </summary>
    Private Sub gridSolarResources_AfterAddRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSolarResources.AfterAddRow
        gridSolarResources_SelChange(sender, e)
    End Sub

    Private Sub gridSolarResources_AfterScroll(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs) Handles gridSolarResources.AfterScroll
        gridSolarResources_SelChange(sender, e)
    End Sub

    ''' <summary>
    ''' The grid's own row move is canceled, and the move is applied to the site's list instead,
    ''' with grid rows converted to list indexes by subtracting the fixed rows. With one fixed row,
    ''' dragging grid row 3 to row 1 moves list index 2 to 0.
    ''' </summary>
    Private Sub gridSolarResources_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridSolarResources.BeforeDragRow
        e.Cancel = True
        Dim rOfs = gridSolarResources.Rows.Fixed

        mySite.SolarResources.Move(e.Row - rOfs, e.Position - rOfs)
    End Sub

    ''' <summary>
    ''' Sort undo state handed from BeforeGridSort to AfterGridSort for the same sort; the column
    ''' caption names the sort.
    ''' </summary>
    Private _srSortUndo As UndoableSort(Of SolarResource)
    Private Sub gridSolarResources_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSolarResources.BeforeSort
        BeforeGridSort(Of SolarResource)(gridSolarResources, _srSortUndo, "solar resource", gridSolarResources.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSolarResources_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSolarResources.AfterSort
        Me.AfterGridSort(Of SolarResource)(gridSolarResources, _srSortUndo)
    End Sub

    ''' <summary>
    ''' Marks grid rows whose resource fails MyDataTester.Test and merges those results into errLog
    ''' after it passes through ValidateLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridSolarResources, Function(e As SolarResource) MyDataTester.Test(e), True, False))
    End Function

    ''' <summary>
    ''' A new resource gets its event handlers, the form flags are set and the addition's undo pack
    ''' goes on the undo stack.
    ''' </summary>
    Private Sub mySolarResources_AddedSolarResource(ByVal sender As Site, ByVal args As ModifiedListWithUndoEventArgs(Of SolarResource)) Handles mySite.AddedSolarResource
        Me.AddSolarResourceHandlers(args.Item)

        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the addition was refused. The flags set here differ from the success case only in
    ''' the third argument, False.
    ''' </summary>
    Private Sub mySolarResources_AddSolarResourceCanceled(ByVal sender As Site, ByVal args As ModifyListCanceledEventArgs(Of SolarResource)) Handles mySite.AddSolarResourceCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Mirrors the add handler: the removed resource's handlers are detached before its undo pack
    ''' is pushed.
    ''' </summary>
    Private Sub mySolarResources_RemovedSolarResource(ByVal sender As Site, ByVal args As ModifiedListWithUndoEventArgs(Of SolarResource)) Handles mySite.RemovedSolarResource
        Me.RemoveSolarResourceHandlers(args.Item)

        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySolarResources_RemoveSolarResourceCanceled(ByVal sender As Site, ByVal args As ModifyListCanceledEventArgs(Of SolarResource)) Handles mySite.RemoveSolarResourceCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes and Delete deletes; the Delete test ignores modifier keys.
    ''' </summary>
    Private Sub gridSolarResources_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSolarResources.KeyDown
        Dim ctrl As Boolean = e.Control

        If ctrl AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' The key is marked handled only when at least one item was deleted, so otherwise it reaches
    ''' other handlers.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = (UtilFuncs.DeleteSelectedItems(Of Guid, SolarResource)(gridSolarResources, mySite.SolarResources, EachWordUpper(GetTypeName(Of SolarResource)("Name")), mySite.GetTypeAndIDString, Nothing, False) > 0)
    End Sub

    ''' <summary>
    ''' Paste always marks the key handled, whatever was pasted.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, SolarResource)(mySite.SolarResources, gridSolarResources, True, EachWordUpper(GetTypeName(Of SolarResource)("Name")), mySite.GetTypeAndIDString,
                                                        MDTForm.MMPasteErrors, mySite)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Copy marks the key handled only when at least one bound row is selected.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selSR As IReadOnlyCollection(Of SolarResource) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SolarResource)(Me.gridSolarResources, True)
        If selSR.Count > 0 Then
            CopyItemsToClipboard(selSR, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' General column tooltips come first. Only when HandleAllToolTip does not handle the event
    ''' does the stored profile column show its profile's file path, and the tooltip is left as it
    ''' was when the row has no resource or profile.
    ''' </summary>
    Private Sub gridSolarResources_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSolarResources.MouseMove
        If Not C1Common.UtilFuncs.HandleAllToolTip(gridSolarResources, WR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True) Then
            ' If we do not need to handle a tooltip, continue with the code for other tooltips.
            Dim hti As HitTestInfo = gridSolarResources.HitTest()

            ' See if this cell contains a stored profile and if so, set the tooltip to the file path of the associated stored data.
            Dim profCol As Integer = gridSolarResources.Cols("StoredProfileCol").Index
            If hti.Column = profCol Then
                Dim sr As SolarResource = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SolarResource)(Me.gridSolarResources, hti.Row)

                If sr IsNot Nothing AndAlso sr.StoredConfiguration IsNot Nothing Then
                    toolTip.SetToolTip(Me.gridSolarResources, sr.StoredConfiguration.FilePath)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the current bound row's resource into the detail control.
    ''' </summary>
    Private Sub gridSolarResources_SelChange(sender As Object, e As EventArgs) Handles gridSolarResources.SelChange
        ucSolarResource.LoadContainer = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of SolarResource)(Me.gridSolarResources)
    End Sub

    ''' <summary>
    ''' A list of the stored profiles that are in the site's directory.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _knownStoredProfiles As New List(Of StoredTierLoadConfiguration)(10)

    ''' <summary>
    ''' Ties the Notes column to a note editor; created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Supplies the profile column's unbound value from the row's StoredConfiguration; other
    ''' columns are left alone.
    ''' </summary>
    Private Sub gridSolarResources_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSolarResources.GetUnboundValue
        Dim colP As Integer = gridSolarResources.Cols("StoredProfileCol").Index
        If e.Col = colP Then
            Dim sr As SolarResource = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SolarResource)(Me.gridSolarResources, e.Row)
            If sr IsNot Nothing Then e.Value = sr.StoredConfiguration
        End If
    End Sub

    ''' <summary>
    ''' "&lt;None&gt;" clears the profile. Any other value is matched by StringID against the
    ''' profiles found in the last reload, and a value with no match changes nothing. A matched
    ''' profile is assigned only if loading its data reports no errors. The wait cursor is restored
    ''' in Finally even if loading throws.
    ''' </summary>
    Private Sub gridSolarResources_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSolarResources.SetUnboundValue
        Dim sr As SolarResource = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SolarResource)(gridSolarResources, e.Row)
        If sr Is Nothing Then Return

        If e.Value.ToString = "<None>" Then
            sr.StoredConfiguration = Nothing
            Return
        End If

        Dim profile As StoredTierLoadConfiguration = Nothing
        For Each p As StoredTierLoadConfiguration In _knownStoredProfiles
            If p.StringID = e.Value.ToString Then
                profile = p
                Exit For
            End If
        Next
        If profile Is Nothing Then Return

        Dim curCur As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            If Not profile.LoadConfigurationData(Nothing, True).HasErrors Then
                sr.StoredConfiguration = profile
                ucSolarResource.Invalidate(True)
            End If
        Finally
            Cursor = curCur
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the known profiles from the .msrd files in the detail control's profile directory.
    ''' The combo list always starts with "&lt;None&gt;". For two files with IDs A and B,
    ''' "&lt;None&gt;|A|B|" is trimmed to "&lt;None&gt;|A|B", and with no files it becomes
    ''' "&lt;None&gt;". The list is assigned only when it changed.
    ''' </summary>
    Private Sub ReloadStoredDataComboData()
        Dim filePaths As String() = System.IO.Directory.GetFiles(ucSolarResource.StoredProfileDataDirectory, "*.msrd")
        _knownStoredProfiles.Clear()
        Dim comboList As String = "<None>|"
        For Each path In filePaths
            Dim p As New StoredTierLoadConfiguration(path)

            _knownStoredProfiles.Add(p)
            comboList &= p.StringID & "|"
        Next
        comboList = comboList.Trim("|"c)

        With gridSolarResources.Cols("StoredProfileCol")
            If .ComboList <> comboList Then
                .ComboList = comboList
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reloads the profile list before each edit of the profile column, so the list matches the
    ''' files present at that moment.
    ''' </summary>
    Private Sub gridSolarResources_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSolarResources.BeforeEdit
        Dim colP As Integer = gridSolarResources.Cols("StoredProfileCol").Index
        If e.Col = colP Then
            ReloadStoredDataComboData()
        End If
    End Sub
End Class
