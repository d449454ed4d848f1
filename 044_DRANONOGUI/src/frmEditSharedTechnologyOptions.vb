' Runs a form for editing the model's shared technology options in one grid and the suboptions of
' the selected option in a second grid. A list view shows the SOS technology options not yet in
' the model; they can be moved in by button, by double-click or by drag-and-drop. The model's add,
' remove and cancel events, and each option's suboption events, keep change listeners attached,
' push undo entries and refresh the SOS list. Selecting an option rebinds the suboption grid, and
' sorting either grid records an undoable sort. Listeners are attached only after OnLoad binds the
' grids, and they are detached before any rebinding, as the Model setter and OnFormClosed do. A
' nested ModelDataTester validates options, suboptions and the whole model for the error
' indicators.
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Identified.GUI
Imports Common.Undoing
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms.ComboBox
Imports Common.Exceptions
Imports Common.Logging.GUI
Imports Common.Logging
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Wizard.GUI
Imports Common.GUI

Public Class frmEditSharedTechnologyOptions
#Region "Message Managers"
    ''' <summary>
    ''' These message managers are shared by every instance of the form and are passed to
    ''' DisplayCancellationReasons when the model or an option refuses an add or remove.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, _
            New Size(500, 125), Nothing, _
                "", "", 250, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, _
        New Size(500, 125), Nothing, _
            "", "", 250, True, False, "Addition Failed")
    ''' <summary>
    ''' The footer text of this YES_NO warning is set once in the shared constructor.
    ''' </summary>
    Protected Shared ReadOnly MMUndoesAllSuboptChanges As New LogMessageManager(GraphicalMessageManager.Style.YES_NO, _
          New Size(500, 125), Nothing, _
              "", "", 250, True, False, "Undo Operation Warning")
#End Region 'Message Managers

#Region "Fields"
    ''' <summary>
    ''' These empty lists are shared by every instance and are bound to the grids whenever there is
    ''' nothing real to show, so items must never be added to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_SRC As New UIDObservableKeyedBindingList(Of ModelTechnologySuboption)
    Private Shared ReadOnly EMPTY_TECH_OPT_SRC As New UIDObservableKeyedBindingList(Of SharedModelTechnologyOption)
    ''' <summary>
    ''' Tooltip texts for the grid columns, keyed by property name; "StringID" and "Notes" are also
    ''' the column names used elsewhere in the form.
    ''' </summary>
    Private Shared ReadOnly SUBOPT_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly OPTION_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Created in OnLoad; the Model setter treats a non-null value as proof that the form has
    ''' loaded and its listeners are attached.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip texts; grid_MouseMove indexes this by sender, so both grids
    ''' must be registered, which OnLoad does.
    ''' </summary>
    Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(2)
    Private ReadOnly _inDragMode As Boolean = False
    ''' <summary>
    ''' Each sort undo is created in BeforeSort with the order before the sort, then completed and
    ''' pushed in the matching AfterSort.
    ''' </summary>
    Private _toSortUndo As UndoableSort(Of SharedModelTechnologyOption)
    Private _soSortUndo As UndoableSort(Of SharedModelTechnologySuboption)
    ''' <summary>
    ''' On close, WarningEnabled is switched off for every undo held here.
    ''' </summary>
    Private ReadOnly _warningUndos As New LinkedList(Of UndoableBulkEdit)
    ''' <summary>
    ''' Tracks a multi-row delete in the option grid: KeyDown sets the total, and each
    ''' BeforeDeleteRow adds one; handlers that select rows act only while it reports done.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
#End Region 'Fields

#Region "Constructors"
    ''' <summary>
    ''' Builds the description tables once for all instances; each key has to match the property or
    ''' column name that the tooltip helper looks up.
    ''' </summary>
    Shared Sub New()
        Dim optDescs As New Dictionary(Of String, String)(4)
        optDescs.Add("StringID", "The name of the technology option.")
        optDescs.Add("IsSelected", "Whether or not this technology option is selected for inclusion in any solutions generated.")
        optDescs.Add("IsSingleUpdate", "Whether or not this technology option is they type that can only be updated once.")
        optDescs.Add("Notes", "Any user supplied notes associated with the technology option.")
        OPTION_PROP_DESCRIPTIONS = optDescs

        Dim subOptDescs As New Dictionary(Of String, String)(3)
        subOptDescs.Add("StringID", "The name of the technology suboption.")
        subOptDescs.Add("IsSelected", "Whether or not this technology option is selected for inclusion in any solutions generated.")
        subOptDescs.Add("Notes", "Any user supplied notes associated with the technology suboption.")
        SUBOPT_PROP_DESCRIPTIONS = subOptDescs

        ' Set on the shared manager, so the footer appears on this warning in every instance.
        MMUndoesAllSuboptChanges.UserControl.FooterText = "Are you sure you wish to continue?"
    End Sub

    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Hands the model, parent form and utilities to the base form before the controls are built.
    ''' </summary>
    Public Sub New(ByVal model As Model, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub
#End Region 'Constructors

#Region "Properties"
    ''' <summary>
    ''' The order matters: option listeners are removed by walking the grid's current data source,
    ''' and suboption listeners by walking the current Model, so both must happen before the grids
    ''' are emptied and the base Model is replaced. The grids are bound to the empty lists first, so
    ''' they never show the old model's lists while the new model is set.
    ''' </summary>
    Public Overloads Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            ' Listeners are only moved once OnLoad has attached them.
            Dim loaded As Boolean = _disabledStyle IsNot Nothing
            If loaded Then
                RemoveAllSuboptListeners()
                RemoveAllTecOptListeners()
            End If
            RebindGrid(Of SharedModelTechnologyOption)(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
            RebindGrid(Of ModelTechnologySuboption, SharedModelTechnologySuboption)(gridSubopts, EMPTY_SUBOPT_SRC, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)
            MyBase.Model = value
            RebindSuboptGrid()
            RebindTecOptsGrid()
            If loaded Then
                AddAllTecOptListeners()
                AddAllSuboptListeners()
            End If
            UpdateSOSTecOptList()
            ManageEditSuboptionButton()
            ManageMoveChosenButton()
        End Set
    End Property
#End Region 'Properties

#Region "Error Checking and Reporting"
    ''' <summary>
    ''' Checks for validity of a given <see cref="SharedModelTechnologyOption">technology option</see> intended for
    ''' permanent use (such as being added to a <see cref="Model"/>), based on the requirements of other
    ''' <see cref="SharedModelTechnologyOption">technology option</see>s being added to this one's
    ''' <see cref="Model"/>.
    ''' </summary>
    ''' <returns>The <see cref="Log"/> containing the results.</returns>
    Public Function CheckInputOf(ByVal tecOpt As SharedModelTechnologyOption) As Log
        ' Delegates to the nested tester's shared overload, so the result depends only on the
        ' option and not on the form's state.
        Return MyModelDataTester.Test(tecOpt)
    End Function

    ''' <summary>
    ''' Creates, initializes and returns a new <see cref="ModelDataTester"/> to test the data associated with a two particular <see cref="Model"/>.
    ''' </summary>
    ''' <returns>The <see cref="ModelDataTester"/> associated with the given <see cref="Model"/>. [never null]</returns>
    Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        ' The form-specific tester is returned through its base type, so callers get the typed
        ' checks without seeing the nested class.
        Return New MyModelDataTester(m)
    End Function

    ''' <summary>
    ''' Creates, initializes and returns a new <see cref="ModelDataTester"/> to test the data associated with a two particular <see cref="Model"/>.
    ''' </summary>
    ''' <returns>The <see cref="ModelDataTester"/> associated with the given <see cref="Model"/>. [never null]</returns>
    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

    ''' <summary>
    ''' Checks for validity of a given <see cref="SharedModelTechnologySuboption">suboption</see> intended for
    ''' permanent use (such as being added to a <see cref="ModelTechnologyOption">technology option</see>), based on the requirements of other
    ''' <see cref="SharedModelTechnologySuboption">suboption</see>s of the same parent <see cref="ModelTechnologyOption">technology option</see>.
    ''' </summary>
    ''' <returns>The <see cref="Log"/> containing the results.</returns>
    Public Function CheckInputOf(ByVal subOpt As SharedModelTechnologySuboption) As Log
        Return MyModelDataTester.Test(subOpt)
    End Function
    ''' <summary>
    ''' The base form updates its indicators first; the fixed columns are then autosized, and the
    ''' per-row error marks are added to both grids.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        AutosizeFixedColumns(gridTecOpts)
        AutosizeFixedColumns(gridSubopts)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' After the base clears its indicators, the row error marks on both grids are removed as well.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(gridTecOpts, True, False)
        ClearRowErrors(gridSubopts, True, False)
    End Sub
#End Region 'Error Checking and Reporting

#Region "Form Event Handlers"
    ''' <summary>
    ''' The steps run in this order on purpose: the disabled style marks the form as loaded for the
    ''' Model setter, the tooltip tables must exist before any mouse move, and the grids must be
    ''' bound before listeners are attached, because AddAllTecOptListeners enumerates the grid's
    ''' data source.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        _disabledStyle = gridTecOpts.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray

        _propDescs(gridTecOpts) = OPTION_PROP_DESCRIPTIONS
        _propDescs(gridSubopts) = SUBOPT_PROP_DESCRIPTIONS

        gridTecOpts.Cols("Notes").Style = gridTecOpts.Styles("NotesStyle")
        gridSubopts.Cols("Notes").Style = gridSubopts.Styles("NotesStyle")

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSubopts, True, True)

        ' Through its Handles clause, gridSubopts also has gridSubopts_CellButtonClick, which
        ' reacts only to the StringID column.
        AddHandler gridTecOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridSubOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        RebindSuboptGrid()
        RebindTecOptsGrid()

        AddAllTecOptListeners()
        AddAllSuboptListeners()

        RegisterGridForTrimOnPaste(gridTecOpts)
        RegisterGridForTrimOnPaste(gridSubopts)

        ' The SOS list and both buttons start out matching the freshly bound grids.
        UpdateSOSTecOptList()
        ManageEditSuboptionButton()
        ManageMoveChosenButton()
    End Sub

    'Just clear all records.
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Listeners are removed while the grids are still bound to the model's lists, because
        ' RemoveAllTecOptListeners reads the grid's data source. After that the grids are bound to
        ' the shared empty lists, which detaches them from the model.
        RemoveAllSuboptListeners()
        RemoveAllTecOptListeners()

        For Each undo As UndoableBulkEdit In _warningUndos
            undo.WarningEnabled = False
        Next 'undo

        RebindGrid(Of SharedModelTechnologyOption)(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
        RebindGrid(Of ModelTechnologySuboption, SharedModelTechnologySuboption)(gridSubopts, EMPTY_SUBOPT_SRC, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)

        MyBase.OnFormClosed(e)
    End Sub
#End Region 'Form Event Handlers

#Region "Technology Option Grid Related Event Handlers"
    ''' <summary>
    ''' The shared empty list and the sort handler go to RebindGrid together with the model's list
    ''' of shared options.
    ''' </summary>
    Private Sub RebindTecOptsGrid()
        RebindGrid(Of SharedModelTechnologyOption)(gridTecOpts, myModel.SharedTechnologyOptions, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' Counts each row of a bulk delete. Once the count reaches the total set in grid_KeyDown, the
    ''' tracker and the status bar go back to idle.
    ''' </summary>
    Private Sub gridTecOpts_BeforeDeleteRow(ByVal sender As Object, _
                                            ByVal e As RowColEventArgs) Handles gridTecOpts.BeforeDeleteRow
        Me._opProg.Current += 1
        Me.sspbProgress.Value += 1
        If Me._opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' The suboption grid is refreshed only when no bulk delete is still running, so a multi-row
    ''' delete rebinds it once instead of once per row.
    ''' </summary>
    Private Sub gridTecOpts_AfterDeleteRow(ByVal sender As Object, _
                                           ByVal e As RowColEventArgs) Handles gridTecOpts.AfterDeleteRow
        If Me._opProg.IsDone Then
            gridTecOpts_SelChange(gridTecOpts, EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' Fills the list with the SOS options that have no shared counterpart in the model, matching
    ''' each shared option's Parent GUID against the SOS option's GUID. For example, with SOS
    ''' options A, B and C and one shared option whose Parent is B, only A and C are listed. The
    ''' list is cleared first, so repeated calls never add duplicates.
    ''' </summary>
    Private Sub UpdateSOSTecOptList()
        lvSOSOpts.Items.Clear()
        Dim sosOpts As IKeyedCollection(Of Guid, SOSTechnologyOption), _
            shOpts As IKeyedCollection(Of Guid, SharedModelTechnologyOption), _
            sosOptsModel As HashSet(Of Guid)

        sosOpts = mySOS.TechnologyOptions
        shOpts = myModel.SharedTechnologyOptions
        sosOptsModel = New HashSet(Of Guid)(shOpts.Count)

        'Get the set of GUIDs used to ID the shared options in this model's list of tech options.
        For Each shOpt As SharedModelTechnologyOption In shOpts
            sosOptsModel.Add(shOpt.Parent.GUID)
        Next 'shOpt

        For Each [option] As SOSTechnologyOption In sosOpts
            If Not sosOptsModel.Contains([option].GUID) Then
                lvSOSOpts.Items.Add(New SharedOptListViewItem([option]))
            End If 'haven't already added this option
        Next 'option

        ManageMoveChosenButton()
    End Sub

    ''' <summary>
    ''' A null option is ignored; the same property names must be used in RemoveTecOptListeners so
    ''' every handler added here is later removed.
    ''' </summary>
    Private Sub AddTecOptListeners(ByVal tecOpt As SharedModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            AddAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSelected", "IsSingleUpdate")
            AddAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub

    ''' <summary>
    ''' Only the options currently bound to the grid are covered, so this must run after the grid is
    ''' bound to the model's list.
    ''' </summary>
    Private Sub AddAllTecOptListeners()
        'Add a ValueChanged event handler for all of the options.
        For Each tecOpt As SharedModelTechnologyOption In GetTecOptGridDataSource()
            AddTecOptListeners(tecOpt)
        Next 'tecOpt
    End Sub

    ''' <summary>
    ''' Takes the base option type because RemoveAllTecOptListeners enumerates the grid's list as
    ''' ModelTechnologyOption.
    ''' </summary>
    Private Sub RemoveTecOptListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            RemoveAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSelected", "IsSingleUpdate")
            RemoveAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub

    Private Sub RemoveAllTecOptListeners()
        'Remove the ValueChanged event handlers of all of the options.
        For Each tecOpt As ModelTechnologyOption In GetTecOptGridDataSource()
            RemoveTecOptListeners(tecOpt)
        Next 'tecOpt
    End Sub

    ''' <summary>
    ''' Returns Nothing when the selection is on a fixed row or covers any number of rows other than
    ''' one; selecting three rows, for example, leaves the suboption grid bound to the empty list.
    ''' </summary>
    Private Function GetSelectedTecOpt() As SharedModelTechnologyOption
        With gridTecOpts
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecOpts, False) <> 1 Then
                Return Nothing
            Else
                Return GetTecOpt(.RowSel)
            End If
        End With
    End Function
#End Region 'Technology Option Grid Related Event Handlers

#Region "Suboption Grid Related Event Handlers"

    ''' <summary>
    ''' Applies the same single-row rule as GetSelectedTecOpt, which keeps the Edit button disabled
    ''' for multi-row selections.
    ''' </summary>
    Private Function GetSelectedSubopt() As SharedModelTechnologySuboption
        With gridSubopts
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubopts, False) <> 1 Then
                Return Nothing
            Else
                Return GetSubopt(.RowSel)
            End If
        End With
    End Function

    ''' <summary>
    ''' For suboptions, only Notes and IsSelected are watched.
    ''' </summary>
    Private Sub AddSuboptListeners(ByVal subOpt As SharedModelTechnologySuboption)
        If subOpt IsNot Nothing Then
            AddAllValueChangeEvents(subOpt, "Notes", "IsSelected")
        End If
    End Sub

    ''' <summary>
    ''' Walks every option in the model rather than the suboption grid, so suboptions of options
    ''' that are not selected get listeners too.
    ''' </summary>
    Private Sub AddAllSuboptListeners()
        'Add a ValueChangedListener for each suboption
        For Each tecOpt As SharedModelTechnologyOption In Model.SharedTechnologyOptions
            For Each Subopt As SharedModelTechnologySuboption In tecOpt.Suboptions
                AddSuboptListeners(Subopt)
            Next 'Subopt
        Next 'tecOpt
    End Sub

    Private Sub RemoveSuboptListeners(ByVal subOpt As SharedModelTechnologySuboption)
        If subOpt IsNot Nothing Then
            RemoveAllValueChangeEvents(subOpt, "Notes", "IsSelected")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddAllSuboptListeners over the model's options, so it must run while Model still
    ''' refers to the model whose listeners were attached.
    ''' </summary>
    Private Sub RemoveAllSuboptListeners()
        'Remove the ValueChangedListener of each suboption
        For Each tecOpt As SharedModelTechnologyOption In Model.SharedTechnologyOptions
            For Each Subopt As SharedModelTechnologySuboption In tecOpt.Suboptions
                RemoveSuboptListeners(Subopt)
            Next 'Subopt
        Next 'tecOpt
    End Sub

#End Region 'Suboption Grid Related Event Handlers

#Region "Grid related stuff"
    Private Function GetSubopt(ByVal row As Integer) As SharedModelTechnologySuboption
        ' Maps a grid row, fixed rows included, to the suboption bound at that row.
        Return GetBoundRowItem(Of SharedModelTechnologySuboption)(gridSubopts, row)
    End Function

    Private Function GetTecOpt(ByVal row As Integer) As SharedModelTechnologyOption
        Return GetBoundRowItem(Of SharedModelTechnologyOption)(gridTecOpts, row)
    End Function

    Private Sub gridSubopts_CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSubopts.CellButtonClick
        ' Only the StringID column's button opens the suboption editor; buttons in other columns
        ' are left to the other handlers on this event.
        If e.Col = gridSubopts.Cols("StringID").Index Then
            EditSuboption(GetSubopt(e.Row))
        End If 'one of the cells with a button
    End Sub

    Private Sub gridSubopts_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridSubopts.MouseDoubleClick
        ' HitTest turns the click point into a cell, so only a left double-click on the StringID
        ' column opens the editor.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim ht As HitTestInfo
            ht = gridSubopts.HitTest(e.X, e.Y)
            If ht.Column = gridSubopts.Cols("StringID").Index Then
                EditSuboption(GetSubopt(ht.Row))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps both grids on the suboption that the open editor dialog is currently showing. The
    ''' option is searched by reference in the grid's list, and its row is the list index plus the
    ''' fixed rows; for example, index 2 with one fixed row gives row 3. The option row is set
    ''' first, so that the option grid's selection handler can rebind the suboption grid before the
    ''' suboption row is chosen from that option's ModelSuboptions.
    ''' </summary>
    Private Sub subOptFrm_SelectedSuboptionChanged(ByVal sender As Object, ByVal args As ModifiedValueEventArgs(Of ModelTechnologySuboption))
        Dim newOpt As ModelTechnologySuboption, _
            [option] As ModelTechnologyOption, _
            optionIndex As Integer, _
            subOptIndex As Integer

        newOpt = args.newValue
        [option] = newOpt.ModelOption
        ' A reference comparison against the option grid's list is used so the exact instance
        ' from the dialog is found, not merely an equal option.
        optionIndex = -1
        Dim tecOptSrc As System.ComponentModel.IBindingList = GetTecOptGridDataSource()
        For i As Integer = 0 To tecOptSrc.Count - 1
            If tecOptSrc(i) Is [option] Then
                optionIndex = i
                Exit For
            End If
        Next 'i

        ' An option missing from the grid's list clears the selection instead of pointing at a
        ' wrong row.
        If optionIndex = -1 Then
            gridTecOpts.Row = -1
        Else
            gridTecOpts.Row = optionIndex + gridTecOpts.Rows.Fixed
        End If 'not in grid

        subOptIndex = [option].ModelSuboptions.IndexOf(newOpt)

        If subOptIndex = -1 Then
            gridSubopts.Row = -1
        Else
            gridSubopts.Row = subOptIndex + gridSubopts.Rows.Fixed
        End If 'not there
    End Sub
    ''' <summary>
    ''' The suboption's listeners are removed while the dialog is open, so its edits don't reach
    ''' this form's value-change handlers. The dialog records its undos on its own stack, which is
    ''' merged into the form's stack only on OK, after its redos are cleared. On any other result,
    ''' the dialog's undos are not merged. Checks are flagged whatever the result, and a null
    ''' suboption does nothing.
    ''' </summary>
    Private Sub EditSuboption(ByVal subOpt As SharedModelTechnologySuboption)
        Dim dr As DialogResult, _
            setUndos As UndoStack

        If subOpt IsNot Nothing Then
            RemoveSuboptListeners(subOpt)
            setUndos = New UndoStack()
            Using subOptFrm As New frmEditModelTechnologySuboption(subOpt, New TMOForm.Utilities(setUndos, MyChangeDetector, myChangeSaver))
                AddHandler subOptFrm.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged
                dr = subOptFrm.ShowDialog()
                RemoveHandler subOptFrm.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged
            End Using 'subOptFrm
            AddSuboptListeners(subOpt)

            If dr = Windows.Forms.DialogResult.OK Then
                setUndos.ClearRedos()
                UndoStack.Merge(setUndos)
            End If

            Me.NeedsChecks = True
        End If 'not null
    End Sub

    ''' <summary>
    ''' Makes the original a deep clone of the modified entity (Clone(True)), so later edits to the
    ''' modified entity no longer show in the original; the clone's references are then resolved.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As Common.Entities.IEntity)(ByVal cd As TMOForm.SimpleEqualityChangeDetector(Of EntityT))
        cd.Original = CType(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' Every bound row in both grids is tested with the matching CheckInputOf overload; the log
    ''' passed in is returned to the caller.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        UpdateRowErrors(Of SharedModelTechnologyOption)(gridTecOpts, Function(e) CheckInputOf(e), True, False)
        UpdateRowErrors(Of SharedModelTechnologySuboption)(gridSubopts, Function(e) CheckInputOf(e), True, False)
        Return errLog
    End Function

    ''' <summary>
    ''' One handler serves both grids, and the sender tells which grid's error reasons to display.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, _
                               ByVal e As GridErrorEventArgs) Handles _
                        gridSubopts.GridError, gridTecOpts.GridError
        Dim grid As C1FlexGrid
        grid = DirectCast(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' A new option's row is the fixed row count plus its list index; for example, index 0 with one
    ''' fixed row gives row 1. It is selected only when no bulk delete is running. Refreshing the
    ''' SOS list removes the source option from the list view.
    ''' </summary>
    Private Sub myModel_AddedSharedTechnologyOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption)) Handles myModel.AddedSharedTechnologyOption
        AddTecOptListeners(args.Item)
        'Add a ValueChanged event handler for the new item.
        'Select it in the grid.
        Dim newRow As Integer = gridTecOpts.Rows.Fixed + args.Index

        If _opProg.IsDone Then
            gridTecOpts.Row = newRow
        End If 'single operation

        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)

        UpdateSOSTecOptList()
    End Sub

    ''' <summary>
    ''' Shows why the model refused to add the option.
    ''' </summary>
    Private Sub myModel_AddSharedTechnologyOptionCanceled(ByVal who As Model, ByVal args As ModifyListCanceledEventArgs(Of SharedModelTechnologyOption)) Handles myModel.AddSharedTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMAddFailed)
    End Sub

    ''' <summary>
    ''' Detaches the removed option, records its undo, and refreshes the SOS list so that the source
    ''' option can be chosen again.
    ''' </summary>
    Private Sub myModel_RemovedSharedTechnologyOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption)) Handles myModel.RemovedSharedTechnologyOption
        RemoveTecOptListeners(args.Item)
        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)

        UpdateSOSTecOptList()
    End Sub

    ''' <summary>
    ''' The option is still in the model's list, so rebinding redraws the grid from it before its
    ''' row errors are recomputed.
    ''' </summary>
    Private Sub myModel_RemoveSharedTechnologyOptionCanceled(ByVal who As Model, ByVal args As ModifyListCanceledEventArgs(Of SharedModelTechnologyOption)) Handles myModel.RemoveSharedTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)

        RebindTecOptsGrid()
        UpdateRowErrors(Of SharedModelTechnologyOption)(gridTecOpts, Function(r) MyModelDataTester.Test(r), True, False)
    End Sub

    ''' <summary>
    ''' The suboption grid shows the selected option's suboptions, or the shared empty list when
    ''' there is not exactly one selected option.
    ''' </summary>
    Private Sub RebindSuboptGrid()
        Dim selTecOpt As SharedModelTechnologyOption = GetSelectedTecOpt()
        Dim topts As IList(Of ModelTechnologySuboption) = EMPTY_SUBOPT_SRC

        If selTecOpt IsNot Nothing Then
            topts = selTecOpt.ModelSuboptions
        End If

        RebindGrid(Of ModelTechnologySuboption, SharedModelTechnologySuboption)(gridSubopts, topts, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' The suboption group box receives the selected option, which is Nothing when there is no
    ''' single selection.
    ''' </summary>
    Private Sub gridTecOpts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridTecOpts.SelChange
        RebindSuboptGrid()
        gbSubopts.StringIdentified = GetSelectedTecOpt()
        ManageEditSuboptionButton()
        Me.NeedsErrorCheck = True
    End Sub

    Private Sub gridSubopts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridSubopts.SelChange
        ManageEditSuboptionButton()
    End Sub

    ''' <summary>
    ''' Returns the new enabled state, which is true only when exactly one suboption row is
    ''' selected.
    ''' </summary>
    Private Function ManageEditSuboptionButton() As Boolean
        btnEditSubopt.Enabled = GetSelectedSubopt() IsNot Nothing
        Return btnEditSubopt.Enabled
    End Function

    ''' <summary>
    ''' Only shared options and shared suboptions are accepted; any other type raises
    ''' ApplicationError before listeners are attached or undos pushed.
    ''' </summary>
    Private Sub tecOpt_AddedSuboption(ByVal who As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        Dim subOpt As SharedModelTechnologySuboption
        If TypeOf who IsNot SharedModelTechnologyOption Then
            Throw New ApplicationError("The shared technology options form received an AddedSuboption event for a technology option that is not a shared one.")
        End If
        If TypeOf args.Item IsNot SharedModelTechnologySuboption Then
            Throw New ApplicationError("The shared technology options form received an AddedSuboption event for a technology option in which the suboption is not a shared one.")
        End If

        subOpt = DirectCast(args.Item, SharedModelTechnologySuboption)

        AddSuboptListeners(subOpt)

        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why the option refused to add the suboption.
    ''' </summary>
    Private Sub tecOpt_AddSuboptCanceled(ByVal who As ModelTechnologyOption, ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboption))
        DisplayCancellationReasons(args, MMAddFailed)
    End Sub

    ''' <summary>
    ''' Applies the same type rules as tecOpt_AddedSuboption, then detaches the suboption's
    ''' listeners and records the undo.
    ''' </summary>
    Private Sub tecOpt_RemovedSuboption(ByVal who As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        Dim subOpt As SharedModelTechnologySuboption
        If TypeOf who IsNot SharedModelTechnologyOption Then
            Throw New ApplicationError("The shared technology options form received a RemovedSuboption event for a technology option that is not a shared one.")
        End If
        If TypeOf args.Item IsNot SharedModelTechnologySuboption Then
            Throw New ApplicationError("The shared technology options form received a RemovedSuboption event for a technology option in which the suboption is not a shared one.")
        End If

        subOpt = DirectCast(args.Item, SharedModelTechnologySuboption)

        RemoveSuboptListeners(subOpt)

        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' The suboption grid shows only the selected option's suboptions, so it is redrawn only when
    ''' the canceled removal belongs to that option.
    ''' </summary>
    Private Sub tecOpt_RemoveTechnologySuboptionCanceled(ByVal who As ModelTechnologyOption, ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboption))
        DisplayCancellationReasons(args, MMRemoveFailed)

        'If the canceled suboption came from the selected tec opt, rebind the grid.
        If who Is GetSelectedTecOpt() Then
            RebindSuboptGrid()
            UpdateRowErrors(Of SharedModelTechnologySuboption)(gridSubopts, Function(r) MyModelDataTester.Test(r), True, False)
        End If 'it's related to the selected technlogy option
    End Sub

    Private Function GetTecOptGridDataSource() As System.ComponentModel.IBindingList
        ' DirectCast throws if the grid's data source does not implement IBindingList.
        Return DirectCast(gridTecOpts.DataSource, System.ComponentModel.IBindingList)
    End Function

    Private Function GetSuboptsGridDataSource() As System.ComponentModel.IBindingList
        Return DirectCast(gridSubopts.DataSource, System.ComponentModel.IBindingList)
    End Function

    'Handles adding a technology option to the list of technology options of the model.
    Private Sub DropTechnologyOption(ByVal dropped As SOSTechnologyOption)
        ' No result comes back here; the form reacts through the handlers for the model's added
        ' and add-canceled events.
        Model.AddSharedTechnologyOption(dropped)
    End Sub

    'Called on DragDrop when only one thing is being dropped on us.
    Private Sub DropSingleTecOpt(ByVal e As DragEventArgs)
        Dim tecOptType As Type = GetType(SOSTechnologyOption), _
            dropped As SOSTechnologyOption

        ' The data was dropped in the single-option format that gridTecOpts_DragDrop already
        ' checked for.
        dropped = DirectCast(e.Data.GetData(tecOptType), SOSTechnologyOption)

        DropTechnologyOption(dropped)
    End Sub

    'Called on DragDrop when multiple things are being dropped on us.
    Private Sub DropMultipleTecOpts(ByVal e As DragEventArgs)
        Dim tecOptType As Type = GetType(LinkedList(Of SOSTechnologyOption)), _
            tecOpts As LinkedList(Of SOSTechnologyOption)

        ' Each option in the list is added on its own, so one refused option does not stop the
        ' rest.
        tecOpts = DirectCast(e.Data.GetData(tecOptType), LinkedList(Of SOSTechnologyOption))
        For Each sosOpt As SOSTechnologyOption In tecOpts
            DropTechnologyOption(sosOpt)
        Next 'sosOpt
    End Sub

    'Handles throwing stuff into our grid.
    Private Sub gridTecOpts_DragDrop(ByVal sender As Object, _
                                     ByVal e As DragEventArgs) Handles gridTecOpts.DragDrop
        ' The single-option format is checked first. Drags started in lvSOSOpts always carry a
        ' LinkedList, even with one item, so they take the multiple-option path.
        Dim linkTyp As Type = GetType(LinkedList(Of SOSTechnologyOption)), _
            sngType As Type = GetType(SOSTechnologyOption)

        If e.Data.GetDataPresent(sngType) Then
            DropSingleTecOpt(e)
        ElseIf e.Data.GetDataPresent(linkTyp) Then
            DropMultipleTecOpts(e)
        End If

        UpdateSOSTecOptList()
    End Sub

    Private Sub gridTecOpts_DragOver(ByVal sender As Object, _
                                     ByVal e As DragEventArgs) Handles gridTecOpts.DragOver
        Dim manyDefs As Type = GetType(LinkedList(Of SOSTechnologyOption)), _
            singleDef As Type = GetType(SOSTechnologyOption)

        ' Only the two formats that gridTecOpts_DragDrop can handle are accepted, and only as a
        ' copy.
        If e.Data.GetDataPresent(manyDefs) OrElse e.Data.GetDataPresent(singleDef) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridTecOpts.KeyDown, gridSubopts.KeyDown
        Dim grid As C1FlexGrid
        grid = DirectCast(sender, C1FlexGrid)

        'If the user pressed a delete key in the option grid, start the progress bar.
        If e.KeyCode = Keys.Delete AndAlso grid Is gridTecOpts Then
            Dim count As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(grid, True)
            Me._opProg.Reset(count, 0)
            ResetGeneralProgressBar(count, 0, 0, True, 0, "Deleting")
        End If 'deleting
    End Sub


    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _
                        gridSubopts.MouseMove, gridTecOpts.MouseMove
        Dim grid As C1FlexGrid

        grid = DirectCast(sender, C1FlexGrid)

        ' Uses the tooltip table registered for the grid under the mouse.
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)

    End Sub

    Private Sub gridTecOpts_BeforeSort(ByVal sender As Object, _
                                       ByVal e As SortColEventArgs) Handles gridTecOpts.BeforeSort
        ' Built before the sort, so the undo captures the list's order at that moment; grids whose
        ' source is not sortable get no undo.
        Dim sortList As ISortable(Of SharedModelTechnologyOption)
        sortList = TryCast(gridTecOpts.DataSource, ISortable(Of SharedModelTechnologyOption))

        If sortList IsNot Nothing Then
            _toSortUndo = New UndoableSort(Of SharedModelTechnologyOption)(sortList, _
                "Sort shared technology option list by """ & gridTecOpts.Cols(e.Col).Caption & _
                """ (" & e.Order.ToString & ")")
        End If
    End Sub

    Private Sub gridTecOpts_AfterSort(ByVal sender As Object, _
                                      ByVal e As SortColEventArgs) Handles gridTecOpts.AfterSort
        ' Completes the undo begun in BeforeSort with the comparer now in effect, under the same
        ' sortable-source condition, so the object pushed is always the one just created.
        Dim sortList As ISortable(Of SharedModelTechnologyOption)
        sortList = TryCast(gridTecOpts.DataSource, ISortable(Of SharedModelTechnologyOption))

        If sortList IsNot Nothing Then
            _toSortUndo.NewComparer = sortList.Comparer
            UndoStack.Push(_toSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' After a sort, the selected row may hold a different option, so the suboption grid and the
    ''' group box are refreshed.
    ''' </summary>
    Private Sub tecOptList_SortApplied(ByVal who As ISortable(Of SharedModelTechnologyOption), ByVal args As EventArgs)
        RebindSuboptGrid()
        gbSubopts.StringIdentified = GetSelectedTecOpt()
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' When no undo is created, the sort itself still runs, but AfterSort then pushes nothing
    ''' because its checks fail in the same way.
    ''' </summary>
    Private Sub gridSubopts_BeforeSort(ByVal sender As Object, _
                                       ByVal e As SortColEventArgs) Handles gridSubopts.BeforeSort
        Dim sortList As ISortable(Of SharedModelTechnologySuboption), _
            selOpt As SharedModelTechnologyOption

        sortList = TryCast(gridSubopts.DataSource, ISortable(Of SharedModelTechnologySuboption))
        selOpt = GetSelectedTecOpt()

        'Abort if the sublist isn't sortable right now.
        If (sortList Is Nothing) OrElse (selOpt Is Nothing) Then
            Exit Sub
        End If

        'Allow it, but create an appropriate undo item.
        'At least set it up.
        _soSortUndo = New UndoableSort(Of SharedModelTechnologySuboption)(sortList, _
            "Sort shared suboptions of """ & selOpt.StringID & """ by """ & gridSubOpts.Cols(e.Col).Caption & _
            """ (" & e.Order.ToString & ")")
    End Sub

    Private Sub gridSubOpts_AfterSort(ByVal sender As Object, _
                                      ByVal e As SortColEventArgs) Handles gridSubopts.AfterSort
        Dim sortList As ISortable(Of SharedModelTechnologySuboption)

        sortList = TryCast(gridSubopts.DataSource, ISortable(Of SharedModelTechnologySuboption))

        ' These conditions mirror BeforeSort, so _soSortUndo is pushed only when BeforeSort has
        ' just created it.
        If (sortList IsNot Nothing) AndAlso (GetSelectedTecOpt() IsNot Nothing) Then
            _soSortUndo.NewComparer = sortList.Comparer
            UndoStack.Push(_soSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' A suboption sort changes only the order within one option, so it just flags the checks.
    ''' </summary>
    Private Sub subOptList_SortApplied(ByVal who As ISortable(Of SharedModelTechnologySuboption), ByVal args As EventArgs)
        Me.NeedsChecks = True
    End Sub

#End Region 'Grid related stuff

#Region "lvSOSOpts Related Stuff"

    Private Sub lvSOSOpts_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvSOSOpts.MouseDoubleClick
        ' Only a left double-click moves the selected SOS options.
        If e.Button = MouseButtons.Left Then
            MoveSelectedSOSOpts()
        End If
    End Sub

    Private Sub btnMoveOpts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveOpts.Click
        MoveSelectedSOSOpts()
    End Sub

    ''' <summary>
    ''' Each selected SOS option is handed to the model; the list is then rebuilt, so options that
    ''' were added drop out of it.
    ''' </summary>
    Private Sub MoveSelectedSOSOpts()
        Dim thing As StringIDListViewItem(Of SOSTechnologyOption)

        'Add all of the selected SOS options to the grid.
        For Each thing In lvSOSOpts.SelectedItems
            DropTechnologyOption(thing.Item)
        Next 'thing

        UpdateSOSTecOptList()
        ManageMoveChosenButton()
    End Sub

    Private Sub lvSOSOpts_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvSOSOpts.SelectedIndexChanged
        ManageMoveChosenButton()
    End Sub

    Private Sub ManageMoveChosenButton()
        ' The move button is enabled when at least one SOS option is selected.
        btnMoveOpts.Enabled = lvSOSOpts.SelectedItems.Count > 0
    End Sub


    Private Sub lvSOSOpts_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvSOSOpts.ItemDrag
        LoadSOSTechOptsForDragDrop()
    End Sub

    Private Sub btnEditSubopt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditSubopt.Click
        EditSuboption(GetSelectedSubopt())
    End Sub

    ''' <summary>
    ''' Packs the selection into a LinkedList even when only one item is selected; no drag starts
    ''' with an empty selection.
    ''' </summary>
    Private Sub LoadSOSTechOptsForDragDrop()
        Dim itms As LinkedList(Of SOSTechnologyOption)

        If lvSOSOpts.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        itms = New LinkedList(Of SOSTechnologyOption)

        For Each itm As SharedOptListViewItem In lvSOSOpts.SelectedItems
            itms.AddLast(itm.Item)
        Next 'itm
        lvSOSOpts.DoDragDrop(itms, DragDropEffects.Copy)
    End Sub

#Region "convenience class"

    ''' <summary>
    ''' The list item text is the option's StringID text plus a count of its suboptions in
    ''' parentheses.
    ''' </summary>
    Private Class SharedOptListViewItem
        Inherits StringIDListViewItem(Of SOSTechnologyOption)
        Public Overrides Function ToString() As String
            Dim sopCount As Integer
            sopCount = Item.Suboptions.Count
            Return MyBase.ToString & " (" & Common.Util.UtilFuncs.MakePluralPhrase("suboption", sopCount, False, True) & ")"
        End Function
        Public Sub New(ByVal item As SOSTechnologyOption)
            MyBase.New(item)
        End Sub
    End Class

#End Region 'convenience class
#End Region 'lvSOSOpts Related Stuff

#Region "Type Safety"
    ''' <summary>
    ''' Provides the form's validation rules, with shared overloads typed for options, suboptions
    ''' and models.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester

        'Tests whether the given model has a technology option to test.  This gets checked for elsewhere.
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            ' The wizard entry and manager are ignored; the tester's own Model is checked as a
            ' whole.
            Return Test(Model)
        End Function

        ''' <summary>
        ''' Collects the name, manageability, baseline-suboption and has-suboptions checks into one
        ''' log. If any suboption check produces entries, one summary entry is added with the most
        ''' serious category found. For example, an option whose two suboptions include one failing
        ''' gets one extra entry with that failure's severity, while an option with no suboptions
        ''' gets no summary entry.
        ''' </summary>
        Public Shared Function Test(ByVal tecOpt As SharedModelTechnologyOption) As Log
            Test = New Log
            Test.AddEntry(tecOpt.CheckStringID())
            tecOpt.CheckManageableAtAllTimes(Test)
            tecOpt.CheckHasBaselineSuboption(Test)
            tecOpt.CheckHasSuboptions(Test)
            'Just call it if there are suboptions to test, and then only if there are errors, create an extra 
            'meta entry.  The idea is to avoid the meta-entry if it will be redundant, otherwise we want it.
            If tecOpt.Suboptions.Count > 0 Then
                Dim mySubopt As Log
                mySubopt = tecOpt.CheckSuboptions()
                If Not mySubopt.IsEmpty Then
                    Test.AddEntry(mySubopt.MostSeriousEntryCategory, _
                                              "Suboptions of " & tecOpt.GetTypeAndIDString & " require attention.")

                End If 'errors found in the technology option's suboptions
            End If 'there are suboptions
        End Function

        Public Shared Function Test(ByVal subOpt As SharedModelTechnologySuboption) As Log
            ' A suboption's result is just its own usability check.
            Return subOpt.VerifyUsability()
        End Function

        ''' <summary>
        ''' Starts from the check that the model has technology options, then each shared option
        ''' appends its usability results to the same log.
        ''' </summary>
        Public Shared Function Test(ByVal m As Model) As Log
            Test = m.CheckHasTechnologyOptions()

            For Each tecOpt As SharedModelTechnologyOption In m.SharedTechnologyOptions
                tecOpt.VerifyUsability(Test)
            Next 'tecOpt
        End Function

        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub

    End Class 'MyModelDataTester
#End Region 'Type Safety

End Class
