Imports System.ComponentModel

Imports DRANONO.GUI.TMOForm

Imports Com = Common

Imports Common.Undoing
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid

Public Class frmEditModelTechnologyOptions
    Inherits TMOModelForm

#Region " Designer "

    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(model As Model, parent As Form, utils As Utilities)
        MyBase.New(model, parent, utils)

        InitializeComponent()
    End Sub

#End Region 'Designer

#Region " Protected "

#Region " Model Interaction "

    Protected Shared ReadOnly MMRemoveFailed As New Com.Logging.GUI.LogMessageManager(Com.GUI.Util.GraphicalMessageManager.Style.OK,
                                                        New Size(500, 125), Nothing, "", "", 250, True, False,
                                                        "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Com.Logging.GUI.LogMessageManager(Com.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", 250, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared empty lists, bound whenever a grid must show nothing or let go of the model's lists.
    ''' Nothing here ever adds to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_SRC As New Com.Databinding.UIDObservableKeyedBindingList(Of ModelTechnologySuboption)()
    Private Shared ReadOnly EMPTY_TECH_OPT_SRC As New Com.Databinding.UIDObservableKeyedBindingList(Of ModelTechnologyOption)()
    ''' <summary>
    ''' The property descriptions of each of the properties in the options grid,
    ''' which are completely static.
    ''' </summary>
    Private Shared ReadOnly OPTION_PROP_DESCS As Com.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' The property descriptions of each of the properties in the suboptions grid,
    ''' which are completely static.
    ''' </summary>
    Private Shared ReadOnly SUBOPT_PROP_DESCS As Com.Collections.IReadOnlyDictionary(Of String, String)

#Region " Properties "

#Region " Assorted GUI Props "

    ''' <summary>
    ''' One description table per grid, filled in OnLoad.
    ''' </summary>
    Private ReadOnly _propDescs As New Com.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Com.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Number of items each Add creates. txt_Validating keeps it between 1 and 5000.
    ''' </summary>
    Private _numOpt2Add As Integer = 1
    Private _numSubOpt2Add As Integer = 1

#End Region 'Assorted GUI Props

#End Region 'Properties

#Region " Methods "

#Region " Model Interaction "

    ''' <summary>
    ''' Creates and returns a data tester appropriate for the given model.
    ''' </summary>
    ''' <param name="m">The model for which we want a data tester.</param>
    Public Shared Function CreateModelDataTester(m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Com.Logging.Log = Nothing) As Com.Logging.Log
        ' Fixed column widths are updated even when a panel is collapsed. Row errors are then
        ' added to the base log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'First, update the width of the fixed columns regardless of collapsed status
        AutosizeFixedColumns(gridTecOpts)
        AutosizeFixedColumns(gridSubopts)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(gridSubopts, True, False)
        ClearRowErrors(gridTecOpts, True, False)
    End Sub


#End Region ' Model Interaction

#Region " Form Overrides "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Update prop. descriptions table
        _propDescs(gridTecOpts) = OPTION_PROP_DESCS
        _propDescs(gridSubopts) = SUBOPT_PROP_DESCS

        'Set acceptable lengths for certain fields
        gridTecOpts.Cols("Notes").Style = gridTecOpts.Styles("NotesStyle")
        gridSubopts.Cols("Notes").Style = gridSubopts.Styles("NotesStyle")

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSubopts, True, True)

        'Set more detailed initializations for the grids
        AddHandler gridTecOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridSubopts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        RebindSuboptGrid()
        RebindTecOptsGrid()

        'Set the num to add value displays
        txtNumOpt2Add.Text = _numOpt2Add.ToString()
        txtNumSubopt2Add.Text = _numSubOpt2Add.ToString()

        RegisterGridForTrimOnPaste(gridTecOpts)
        RegisterGridForTrimOnPaste(gridSubopts)

        'Enable/disable editor buttons
        ManageAddSuboptionButton()
        ManageAddSuboptionField()
        ManageEditSuboptionButton()
        ManageEditSuboptionProbButton()
        ManageDeleteSuboptionsButton()
        ManageDeleteOptionsButton()
        ManageBridgeBuyButton()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        'Avoid memory leaks when closing form
        RebindGrid(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
        RebindGrid(gridSubopts, EMPTY_SUBOPT_SRC, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)

        'Allow the form to do the rest of its I/O stuff
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelTechnologyOptionsInput.html"
        End Get
    End Property
#End Region 'Form Overrides

#End Region 'Methods

#Region " Properties "

    Public Overrides Property Model As Model
        Get
            Return MyBase.Model
        End Get
        Set(value As Model)
            ' Both grids are unbound before the model changes, so they let go of the old model's
            ' lists. The suboption grid is then rebound from whatever the options grid selects,
            ' and later selection changes rebind it again.
            RebindGrid(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
            RebindGrid(gridSubopts, EMPTY_SUBOPT_SRC, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)

            MyBase.Model = value

            RebindSuboptGrid()
            RebindTecOptsGrid()

            ManageAddSuboptionButton()
            ManageAddSuboptionField()
            ManageEditSuboptionButton()
            ManageEditSuboptionProbButton()
            ManageDeleteSuboptionsButton()
            ManageDeleteOptionsButton()
            ManageBridgeBuyButton()
        End Set
    End Property

#End Region 'Properties

#End Region 'Model Interaction

#End Region 'Protected

#Region " Private "

#Region " Data "

#Region " Model "

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()

        ' Every existing option and each of its suboptions get listeners. RemoveModelListeners
        ' must detach the same set.
        If (Not myModel Is Nothing) Then
            'Add listeners for all tech options
            For Each t In myModel.LocalTechnologyOptions
                AddTecOptListeners(t)

                For Each sop As ModelTechnologySuboption In t.Suboptions
                    AddSuboptListeners(sop)
                Next
            Next

            'Add listeners for the tech option list
            AddListChangeEvents(myModel, "TechnologyOption", False, False,
                                False, True, True, True, False, False, False)
        End If
    End Sub

    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()

        If (Not myModel Is Nothing) Then
            'Remove listeners for all tech options
            For Each t In myModel.LocalTechnologyOptions
                RemoveTecOptListeners(t)

                For Each sop As ModelTechnologySuboption In t.Suboptions
                    RemoveSuboptListeners(sop)
                Next
            Next

            'Remove listeners for the tech option list
            RemoveListChangeEvents(myModel, "TechnologyOption", False, False,
                                False, True, True, True, False, False, False)
        End If
    End Sub

#Region " Tech Options "

    Private Sub RebindTecOptsGrid()
        RebindGrid(gridTecOpts, myModel.LocalTechnologyOptions, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' Row drags are cancelled in the grid and replayed on the model list, which then updates the
    ''' grid through binding. Grid rows include the fixed header rows. With one fixed row, dragging
    ''' grid row 3 to row 1 moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridTecOpts_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTecOpts.BeforeDragRow
        'Dont modify the underlying source
        e.Cancel = True

        'Normalizes the rows, so that they represent the indices in tecOpts,
        'instead of the grids row indices
        Dim f = gridTecOpts.Rows.Fixed
        Dim oldIndex As Integer = e.Row - f
        Dim newIndex As Integer = e.Position - f

        'Move the indices accordingly.
        myModel.LocalTechnologyOptions.Move(oldIndex, newIndex)
    End Sub

    ''' <summary>
    ''' Same translation as for options. Without a single selected option there is no list to
    ''' reorder, so the drag has no effect.
    ''' </summary>
    Private Sub gridSubopts_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridSubopts.BeforeDragRow
        'Dont modify the underlying source
        e.Cancel = True

        'Verify that the active tec opt is defined
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        If ((Not activeTO Is Nothing)) Then

            'Normalizes the rows, so that they represent the indices in tec
            'opts modelSubopts, instead of the grids row indices
            Dim f = gridSubopts.Rows.Fixed
            Dim oldIndex As Integer = e.Row - f
            Dim newIndex As Integer = e.Position - f

            'Move the indices accordingly.
            activeTO.ModelSuboptions.Move(oldIndex, newIndex)
        End If
    End Sub

    ''' <summary>
    ''' Shared by both grids. Each row deletion advances _opProg, which grid_KeyDown primed with the
    ''' selected row count when Delete was pressed. Once all counted rows are gone, the counter and
    ''' the progress bar are cleared. For example, three selected rows give Reset(3, 0), and the
    ''' third deletion finishes the batch.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridTecOpts.BeforeDeleteRow, gridSubopts.BeforeDeleteRow

        _opProg.Current += 1
        sspbProgress.Value += 1

        'If this is the last one to be removed, then reset the overall
        'progress counts, so that it is not in use anymore
        If (_opProg.IsDone) Then
            _opProg.Reset(0, 0)

            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' After the last counted row, the selection handler rebinds the suboption grid and refreshes
    ''' the buttons for whatever row is now selected.
    ''' </summary>
    Private Sub gridTecOpts_AfterDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridTecOpts.AfterDeleteRow
        'When the last option has been deleted, we need to trigger
        'the sel change event on the parent grid to update the
        'child grid
        If (_opProg.IsDone) Then
            gridTecOpts_SelChange(gridTecOpts, System.EventArgs.Empty)
        End If
    End Sub

    Private Sub AddTecOptListeners(tecOpt As ModelTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            AddAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSingleUpdate", "IsSelected")
            AddAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub

    Private Sub RemoveTecOptListeners(tecOpt As ModelTechnologyOption)
        If (Not tecOpt Is Nothing) Then
            RemoveAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSingleUpdate", "IsSelected")
            RemoveAllListChangeEvents(tecOpt, "Suboption")
        End If
    End Sub


    ''' <summary>
    ''' Gets the technology option represented by the given row.
    ''' </summary>
    ''' <returns>The selected <see cref="ModelTechnologyOption"/>,
    ''' or <see langword="null"/> if no option is selected.</returns>
    ''' <remarks>Will give an error if multiple rows are selected,
    ''' as there is no designated primary selection leading to ambiguity.</remarks>
    Private Function GetSelectedTecOpt() As ModelTechnologyOption
        With gridTecOpts
            'First, ensure we have a well-defined single selection; otherwise, return nothing
            'Note that RowSel is always the most recently selected row index
            If (.RowSel < .Rows.Fixed) Then
                Return Nothing
            End If

            'Next, verify that we have only one row selected
            If (SelectedRowCount(gridTecOpts, False) <> 1) Then
                Return Nothing
            End If

            'Finally, get the datasource item for the one selected row
            Return GetTecOpt(.RowSel)
        End With
    End Function

    Private Function GetSelectedSubopt() As ModelTechnologySuboption
        With gridSubopts
            'First, ensure we have a well-defined single selection; otherwise, return nothing
            'Note that RowSel is always the most recently selected row index
            If (.RowSel < .Rows.Fixed) Then
                Return Nothing
            End If

            'Next, verify that we have only one row selected
            If (SelectedRowCount(gridSubopts, False) <> 1) Then
                Return Nothing
            End If

            'Finally, get the datasource item for the one selected row
            Return GetSubopt(.RowSel)
        End With
    End Function

#Region " Subopts "

    Private Sub AddSuboptListeners(subOpt As ModelTechnologySuboption)
        If (Not subOpt Is Nothing) Then
            AddAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
            AddListChangeEvents(subOpt, "Variant", True, True, True, False, False, False, True, True, True)
        End If
    End Sub

    Private Sub RemoveSuboptListeners(subOpt As ModelTechnologySuboption)
        If (Not subOpt Is Nothing) Then
            RemoveAllValueChangeEvents(subOpt, "StringID", "Notes", "IsSelected")
            RemoveListChangeEvents(subOpt, "Variant", True, True, True, False, False, False, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Gets the subopt for the given grid row index.
    ''' </summary>
    ''' <param name="row">A row index in the subopt grid.</param>
    Private Function GetSubopt(row As Integer) As ModelTechnologySuboption
        Return GetBoundRowItem(Of ModelTechnologySuboption)(gridSubopts, row)
    End Function

    ''' <summary>
    ''' Gets the tec opt for the given grid row index.
    ''' </summary>
    ''' <param name="row">A row index in the tec opt grid.</param>
    Private Function GetTecOpt(row As Integer) As ModelTechnologyOption
        Return GetBoundRowItem(Of ModelTechnologyOption)(gridTecOpts, row)
    End Function

    Private Sub gridSubopts_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridSubopts.CellButtonClick
        'Checks if the string ID cell was clicked and if so, start editing suboption
        'in detail.
        If (e.Col = gridSubopts.Cols("StringID").Index) Then
            EditSuboption(GetSubopt(e.Row))
        End If
    End Sub

    Private Sub gridSubopts_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridSubopts.MouseDoubleClick
        'Catch a double click of the primary mouse button on the subopt grid 
        If (e.Button = MouseButtons.Left) Then
            Dim hti As C1.Win.C1FlexGrid.HitTestInfo = gridSubopts.HitTest(e.X, e.Y)

            'Checks if the string ID cell was clicked and if so, start editing suboption
            'in detail.
            If (hti.Column = gridSubopts.Cols("StringID").Index) Then
                'Stop editing simple string ID prior to edit in modal dialog
                gridSubopts.FinishEditing()

                EditSuboption(GetSubopt(hti.Row))
            End If
        End If
    End Sub

    Private _editSubopt As ModelTechnologySuboption = Nothing
    ''' <summary>
    ''' The editor records into a private undo stack. That stack is merged into the form's stack
    ''' only on OK, after its redos are cleared; on Cancel its steps are dropped. An error check is
    ''' requested whatever the result.
    ''' </summary>
    Private Sub EditSuboption(subOpt As ModelTechnologySuboption)
        If (Not subOpt Is Nothing) Then
            'Stop listening to ourselves during the editing
            RemoveSuboptListeners(subOpt)

            'Identify that we have an active subopt now for help in
            'resolving changed edits in certain situation
            _editSubopt = subOpt

            Dim undo As New UndoStack()
            'Initialize and show the options editing window
            Dim res As DialogResult
            Using subOptFrm As New frmEditModelTechnologySuboption(subOpt,
                                                                    New Utilities(undo, MyChangeDetector, myChangeSaver))
                AddHandler subOptFrm.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged

                res = subOptFrm.ShowDialog()

                RemoveHandler subOptFrm.SelectionSuboptionChanged, AddressOf subOptFrm_SelectedSuboptionChanged
            End Using

            'Restart listening during the editing
            AddSuboptListeners(_editSubopt)

            _editSubopt = Nothing

            If (res = DialogResult.OK) Then
                undo.ClearRedos()
                UndoStack.Merge(undo)
            End If

            'Since we're not done, indicate that need detailed check
            NeedsErrorCheck = True

            ManageBridgeBuyButton()
        End If
    End Sub

    ''' <summary>
    ''' The dialog can move to another suboption while open. The previous one gets its listeners
    ''' back and the new one loses them, since the dialog now edits it. _editSubopt tracks it, so
    ''' EditSuboption reattaches listeners to the last one shown. Both grids are then moved to it.
    ''' The option row is set first because the suboption grid follows the options selection. An
    ''' index of -1 clears the row.
    ''' </summary>
    Private Sub subOptFrm_SelectedSuboptionChanged(sender As Object, args As Com.Events.ModifiedValueEventArgs(Of ModelTechnologySuboption))
        'Initial disconnection of old value
        AddSuboptListeners(args.OldValue)

        Dim oldSubOpt As ModelTechnologySuboption = args.NewValue
        Dim opt As ModelTechnologyOption = oldSubOpt.ModelOption

        'Remove new value listeners
        RemoveSuboptListeners(args.NewValue)

        'Replace the active subopt with the new value
        _editSubopt = args.NewValue

        'Finally, attempt to shift the selected root suboption to match the selected opt grid row
        Dim optIndex As Integer = myModel.LocalTechnologyOptions.IndexOf(opt, Com.Util.ReferenceEqualityComparer(Of ModelTechnologyOption).INSTANCE)
        If (optIndex = -1) Then
            gridTecOpts.Row = -1
        Else
            'Select the row corresponding to the option
            gridTecOpts.Row = optIndex + gridTecOpts.Rows.Fixed
        End If

        Dim subOptIndex As Integer = opt.ModelSuboptions.IndexOf(oldSubOpt)
        If (subOptIndex = -1) Then
            gridSubopts.Row = -1
        Else
            'Finally, select the sub-option in the rootSubOptTable that matches the active option
            gridSubopts.Row = subOptIndex + gridSubopts.Rows.Fixed
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the detector's original as a resolved deep clone of the current modified entity, so
    ''' later comparisons start from the present state.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As Com.Entities.IEntity)(cd As SimpleEqualityChangeDetector(Of EntityT))
        'Create a brand new resolved original
        cd.Original = DirectCast(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' Activate error checking for the entire form; if there are any messages to report,
    ''' add them to the given log or to a new log if none specified.
    ''' </summary>
    ''' <param name="errLog">Any previously existing error log to which error-based rows should be added; if left
    ''' null, then a new error log will be created.</param>
    ''' <returns>Any passed in error log if specified, or a new <see cref="Common.Logging.Log"/> otherwise listing
    '''          error-based rows.</returns>
    Private Function UpdateRowErrorIndicators(Optional errLog As Com.Logging.Log = Nothing) As Com.Logging.Log
        'Create the error log if it hasn't been yet
        Com.Logging.UtilFuncs.ValidateLog(errLog)

        'No need to tag errors from now since everything is an error here...
        errLog.Merge(UpdateRowErrors(Of ModelTechnologyOption)(gridTecOpts, AddressOf MyModelDataTester.Test, True, False))
        errLog.Merge(UpdateRowErrors(Of ModelTechnologySuboption)(gridSubopts, AddressOf MyModelDataTester.Test, True, False))

        Return errLog
    End Function

    ''' <summary>
    ''' Handles the error detection on (potentially) bound grids
    ''' so that instead of C1FlexGrid's default error handling
    ''' (which shows a weird error box with a purple X), we get
    ''' a meaningful message and appropriate handling.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub grid_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) _
        Handles gridTecOpts.GridError, gridSubopts.GridError
        Dim g = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        DisplayGridErrorReasons(g, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Listeners go on the new option and on each of its suboptions. The selection jumps to the new
    ''' row only when _opProg reports done. In a batch from btnAddTecOpt_Click, that is only the
    ''' last item, because the count is raised before each Add. Each event's undo pack is pushed
    ''' separately, so every addition in a batch is its own undo step.
    ''' </summary>
    Private Sub myModel_AddedTechnologyOption(who As Model, args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) _
        Handles myModel.AddedTechnologyOption
        AddTecOptListeners(args.Item)

        'We need to add listeners to each of local tech options' suboptions
        'since they come with suboptions pre-loaded
        For Each sop As ModelTechnologySuboption In args.Item.Suboptions
            AddSuboptListeners(sop)
        Next

        'Some times, like when resetting the model, the user did not cause this change.
        'In order that we do not give into shifting the selection of the grid
        'when we are not supposed to.
        If (_opProg.IsDone) Then
            gridTecOpts.Row = gridTecOpts.Rows.Fixed + args.Index
            gridTecOpts.Col = gridTecOpts.Cols("StringID").Index
        End If

        'This was a significant change, so cause needed GUI updates
        NeedsErrorCheck = True

        'Manage the tech option grid buttons
        ManageAddSuboptionButton()
        ManageAddSuboptionField()
        ManageEditSuboptionButton()
        ManageEditSuboptionProbButton()
        ManageDeleteSuboptionsButton()
        ManageDeleteOptionsButton()
        ManageBridgeBuyButton()

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myModel_AddTechnologyOptionCanceled(who As Model, args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption)) _
        Handles myModel.AddTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub myModel_RemovedTechnologyOption(who As Model,
                                                args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) _
        Handles myModel.RemovedTechnologyOption
        RemoveTecOptListeners(args.Item)

        For Each sop As ModelTechnologySuboption In args.Item.Suboptions
            RemoveSuboptListeners(sop)
        Next

        'This was a significant change, so cause needed GUI updates
        'NOTE: the updates of row ordering and deleted rows are both dealt with elsewhere
        NeedsErrorCheck = True

        'Manage the tech option grid buttons
        ManageAddSuboptionButton()
        ManageAddSuboptionField()
        ManageEditSuboptionButton()
        ManageEditSuboptionProbButton()
        ManageDeleteSuboptionsButton()
        ManageDeleteOptionsButton()
        ManageBridgeBuyButton()

        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' The grid may already have dropped rows for the refused removal. Rebinding restores them in
    ''' model order and reapplies the row errors.
    ''' </summary>
    Private Sub myModel_RemoveTechnologyOptionCanceled(who As Model, args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption)) _
        Handles myModel.RemoveTechnologyOptionCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        'In all cases, despite owner, revert to model sort order
        RebindTecOptsGrid()
        UpdateRowErrors(Of ModelTechnologyOption)(gridTecOpts, AddressOf MyModelDataTester.Test, True, False)
    End Sub

#End Region 'Subopts

    ''' <summary>
    ''' Without exactly one selected option, the grid is bound to the shared empty list.
    ''' </summary>
    Private Sub RebindSuboptGrid()
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        Dim targetList As Com.Collections.IList(Of ModelTechnologySuboption) = EMPTY_SUBOPT_SRC
        If (Not activeTO Is Nothing) Then
            targetList = activeTO.ModelSuboptions
        End If

        RebindGrid(gridSubopts, targetList, EMPTY_SUBOPT_SRC, AddressOf subOptList_SortApplied)
    End Sub

    Private Sub gridTecOpts_SelChange(sender As Object, e As System.EventArgs) _
        Handles gridTecOpts.SelChange
        'Change of selection of tech option
        RebindSuboptGrid()
        ManageSuboptionPanelText()
        ManageAddSuboptionButton()
        ManageAddSuboptionField()
        ManageEditSuboptionProbButton()
        ManageDeleteOptionsButton()

        NeedsErrorCheck = True
    End Sub

    Private Sub ManageSuboptionPanelText()
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        ' For example, an option named Option1 gives the title Suboptions of "Option1".
        cspSuboptions.Text = If(activeTO Is Nothing, "Suboptions", "Suboptions of """ & activeTO.StringID & """")
    End Sub

    Private Sub gridSubopts_SelChange(sender As Object, e As System.EventArgs) _
        Handles gridSubopts.SelChange
        'Change of selection of subopts
        ManageEditSuboptionButton()
        ManageDeleteSuboptionsButton()
        ManageBridgeBuyButton()
    End Sub

#End Region 'Tech Options

#End Region 'Model

#Region " GUI "

    ''' <summary>
    ''' Tracks changes to the ordering of the tecOptList
    ''' </summary>
    Private _toSortUndo As UndoableSort(Of ModelTechnologyOption)

    ''' <summary>
    ''' Tracks changes to the ordering of the subOptList
    ''' </summary>
    Private _soSortUndo As UndoableSort(Of ModelTechnologySuboption)

    ''' <summary>
    ''' The sort undo captures the list's ordering before the grid sorts. gridTecOpts_AfterSort
    ''' stores the new comparer and pushes the undo. Both test the same data source, so an undo is
    ''' pushed only when one was created.
    ''' </summary>
    Private Sub gridTecOpts_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridTecOpts.BeforeSort
        Dim sorter As Com.Collections.ISortable(Of ModelTechnologyOption) = TryCast(gridTecOpts.DataSource, Com.Collections.ISortable(Of ModelTechnologyOption))
        If (Not sorter Is Nothing) Then
            _toSortUndo = New UndoableSort(Of ModelTechnologyOption)(sorter,
                                                                       "Sort technology option list by """ & gridTecOpts.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridTecOpts_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridTecOpts.AfterSort
        Dim sorter As Com.Collections.ISortable(Of ModelTechnologyOption) = TryCast(gridTecOpts.DataSource, Com.Collections.ISortable(Of ModelTechnologyOption))
        If (Not sorter Is Nothing) Then
            _toSortUndo.NewComparer = sorter.Comparer

            'Add the undoability of this transaction to the undo stack
            UndoStack.Push(_toSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' A sort can change which option sits under the selected row, so the panel title and the
    ''' suboption grid are refreshed.
    ''' </summary>
    Private Sub tecOptList_SortApplied(who As Com.Collections.ISortable(Of ModelTechnologyOption), args As System.EventArgs)
        ManageSuboptionPanelText()
        RebindSuboptGrid()

        NeedsErrorCheck = True
    End Sub

    Private Sub gridSubopts_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridSubopts.BeforeSort
        Dim sorter As Com.Collections.ISortable(Of ModelTechnologySuboption) = TryCast(gridSubopts.DataSource, Com.Collections.ISortable(Of ModelTechnologySuboption))
        If (Not sorter Is Nothing) Then
            Dim opt = GetSelectedTecOpt()
            If (Not opt Is Nothing) Then
                ' Created only with a selected option, since the description names it.
                ' gridSubOpts_AfterSort checks the same condition before using it.
                _soSortUndo = New UndoableSort(Of ModelTechnologySuboption)(sorter,
                                                                              "Sort suboptions of """ & opt.StringID &
                                                                              """ by """ & gridSubopts.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
            End If
        End If
    End Sub

    Private Sub gridSubOpts_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridSubopts.AfterSort
        Dim sorter As Com.Collections.ISortable(Of ModelTechnologySuboption) = TryCast(gridSubopts.DataSource, Com.Collections.ISortable(Of ModelTechnologySuboption))
        If (Not sorter Is Nothing) AndAlso (Not GetSelectedTecOpt() Is Nothing) Then
            _soSortUndo.NewComparer = sorter.Comparer

            'Add the undoability of this transaction to the undo stack
            UndoStack.Push(_soSortUndo)
        End If
    End Sub

    Private Sub subOptList_SortApplied(who As Com.Collections.ISortable(Of ModelTechnologySuboption), args As System.EventArgs)
        NeedsErrorCheck = True
    End Sub

#Region " Tec Opt and Suboption Additions "


    ''' <summary>
    ''' One counter shared by both grids for batched adds and deletes. Other handlers hold back
    ''' selection moves until it reports done.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

    Private Function GetTecOptGridDataSource() As System.ComponentModel.IBindingList
        Return DirectCast(gridTecOpts.DataSource, System.ComponentModel.IBindingList)
    End Function

    ''' <summary>
    ''' Handles new addition of technology option.
    ''' </summary>
    Private Sub btnAddTecOpt_Click(sender As Object, e As EventArgs) _
        Handles btnAddTecOpt.Click, cmsItemAddOpt.Click
        ' Adds _numOpt2Add options (1 to 5000) in one pass, with the grid frozen and form input
        ' disabled. Each name search starts from the previously generated name, not from "Option"
        ' every time.
        Dim opts As Com.Databinding.IKeyedCollectionWithUndo(Of Guid, ModelTechnologyOption) = myModel.LocalTechnologyOptions

        Dim baseID As String = "Option"
        Dim startID As String

        SetEnabled(False)
        _opProg.Reset(_numOpt2Add, 0)
        ResetGeneralProgressBar(_numOpt2Add, 0, 0, True, 0, "Adding")
        gridTecOpts.BeginUpdate()
        For i As Integer = 1 To _numOpt2Add
            ' Raised before Add so that the added-option handler sees the batch finish on the last
            ' item and moves the selection only then.
            _opProg.Current += 1

            startID = Com.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologyOption)(baseID, 1, opts, False, False)

            opts.Add(New ModelTechnologyOption(myModel, startID))

            'Go to the next item assuming that last creation was succesful,
            'otherwise it will try to create the same option.
            'This is safer in case the addition throws an exception for
            'some unforeseen reason.
            baseID = startID

            sspbProgress.Value = i
        Next
        gridTecOpts.EndUpdate()
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)

        gridTecOpts.Focus()
    End Sub

    Private Function GetSuboptsGridDataSource() As System.ComponentModel.IBindingList
        Return DirectCast(gridSubopts.DataSource, System.ComponentModel.IBindingList)
    End Function

    ''' <summary>
    ''' Adds _numSubOpt2Add suboptions to the single selected option. The button is enabled only
    ''' with such a selection, and the exception marks a call made without one.
    ''' </summary>
    Private Sub btnAddSubopt_Click(sender As Object, e As System.EventArgs) _
        Handles btnAddSubopt.Click, cmsItemAddSubopt.Click
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        If (activeTO Is Nothing) Then
            Throw New Com.Exceptions.ApplicationError("The """ & btnAddSubopt.Text & """ button was pressed at a time when there is no (single) tech option selected in the options grid.")
        End If

        Dim modelSubopts As Com.Databinding.IKeyedCollectionWithUndo(Of Guid, ModelTechnologySuboption) = activeTO.ModelSuboptions
        Dim baseID As String = "Suboption"
        Dim startID As String

        SetEnabled(False)
        _opProg.Reset(_numSubOpt2Add, 0)
        ResetGeneralProgressBar(_numSubOpt2Add, 0, 0, True, 0, "Adding")
        gridSubopts.BeginUpdate()
        For i As Integer = 1 To _numSubOpt2Add
            ' Raised before Add so that tecOpt_AddedSuboption moves the selection only for the
            ' last suboption of the batch.
            _opProg.Current += 1

            startID = Com.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologySuboption)(baseID, 1, modelSubopts, False, False)

            modelSubopts.Add(New ModelTechnologySuboption(activeTO, myModel, startID))

            'Go to the next item assuming that last creation was succesful,
            'otherwise it will try to create the same option.
            'This is safer in case the addition throws an exception for
            'some unforeseen reason.
            baseID = startID

            sspbProgress.Value = i
        Next
        gridSubopts.EndUpdate()
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)

        gridSubopts.Focus()
    End Sub

#End Region 'Tec Opt and Suboption Addition

#Region " Drag and Drop Handlers "

    ''' <summary>
    ''' A copy becomes a clone tied to this model, with its references resolved and a name made
    ''' unique among the local options. A moved item is added as it is. Drags started by this form
    ''' offer only Copy.
    ''' </summary>
    Private Overloads Sub DropTechnologyOption(dropped As ModelTechnologyOption, effect As DragDropEffects)
        'If we received a copy of this guy, then make sure we deep-clone it (otherwise we might have a reference
        'dependency issue).  If we get this guy via a move, then we do not need to do anything special
        'for ensuring reference independence.
        If (effect = DragDropEffects.Copy) Then
            'If the effect is just a copy, then deep clone the subopt. and provide it with it's guid, then give it a new GUID
            dropped = DirectCast(dropped.Clone(myModel, False), ModelTechnologyOption)

            'Ensure that references to model things is resolved for any references in dropped
            '(e.g., requiredTimeframe)
            dropped.ResolveAllReferences()

            dropped.StringID = Com.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologyOption)(dropped.StringID, 1, myModel.LocalTechnologyOptions, True, False)
        End If

        myModel.LocalTechnologyOptions.Add(dropped)
    End Sub

    ''' <summary>
    ''' Needs a single selected option to receive the suboption. The unique name is checked against
    ''' that option's Suboptions.
    ''' </summary>
    Private Overloads Sub DropTechnologySuboption(dropped As ModelTechnologySuboption, effect As DragDropEffects)
        'Verify that the active tec opt is present
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        If (activeTO Is Nothing) Then
            Throw New Com.Exceptions.ApplicationError("An attempt to drop technology suboption """ & dropped.StringID & """ on the grid was made while no single option is selected.")
        End If

        'If we received a copy of this guy, then make sure we deep-clone it (otherwise we might have a reference
        'dependency issue).  If we get this guy via a move, then we do not need to do anything special
        'for ensuring reference independence.
        If (effect = DragDropEffects.Copy) Then
            'If the effect is just a copy, then deep clone the subopt. and provide it with it's guid, then give it a new GUID
            dropped = DirectCast(dropped.Clone(activeTO, False), ModelTechnologySuboption)

            'Ensure that references to model things is resolved for any references in dropped
            '(e.g., requiredTimeframe)
            dropped.ResolveAllReferences()

            dropped.StringID = Com.Identified.UtilFuncs.GenerateTempName(Of TechnologySuboption)(dropped.StringID, 1, activeTO.Suboptions, True, False)
        End If

        'Add the variant to the activeTO
        activeTO.ModelSuboptions.Add(dropped)
    End Sub

    Private Sub DropSingleSubopt(e As DragEventArgs)
        Dim stype As Type = GetType(ModelTechnologySuboption)
        Dim sraw As Object = e.Data.GetData(stype)
        DropTechnologySuboption(DirectCast(sraw, ModelTechnologySuboption), e.AllowedEffect)
    End Sub

    Private Sub DropMultipleSubopts(e As DragEventArgs)
        Dim stype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologySuboption))
        Dim slist As Com.Collections.LinkedList(Of ModelTechnologySuboption) = DirectCast(e.Data.GetData(stype), Com.Collections.LinkedList(Of ModelTechnologySuboption))

        For Each v In slist
            DropTechnologySuboption(v, e.AllowedEffect)
        Next v
    End Sub

    Private Sub DropSingleTecOpt(e As DragEventArgs)
        Dim stype As Type = GetType(ModelTechnologyOption)
        DropTechnologyOption(DirectCast(e.Data.GetData(stype), ModelTechnologyOption), e.AllowedEffect)
    End Sub

    Private Sub DropMultipleTecOpts(e As DragEventArgs)
        Dim stype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologyOption))
        Dim slist As Com.Collections.LinkedList(Of ModelTechnologyOption) = DirectCast(e.Data.GetData(stype), Com.Collections.LinkedList(Of ModelTechnologyOption))

        For Each v In slist
            DropTechnologyOption(v, e.AllowedEffect)
        Next v
    End Sub

    ''' <summary>
    ''' True if we are within an operation that will allow the drag and drop of
    ''' a subopt in the grid into another variant, false otherwise.
    ''' </summary>
    Private _inDragMode As Boolean = False

    Private Sub EnterDragMode(forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = True

        forGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = False

        forGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' A single item is checked before a list. Drag mode ends whatever was dropped.
    ''' </summary>
    Private Sub gridSubopts_DragDrop(sender As Object, e As DragEventArgs) _
        Handles gridSubopts.DragDrop
        Dim slisttype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologySuboption))
        Dim stype As Type = GetType(ModelTechnologySuboption)

        If (e.Data.GetDataPresent(stype)) Then
            DropSingleSubopt(e)
        ElseIf (e.Data.GetDataPresent(slisttype)) Then
            DropMultipleSubopts(e)
        End If

        ExitDragMode(gridSubopts)
    End Sub

    Private Sub gridTecOpts_DragDrop(sender As Object, e As DragEventArgs) _
        Handles gridTecOpts.DragDrop
        Dim slisttype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologyOption))
        Dim stype As Type = GetType(ModelTechnologyOption)

        If (e.Data.GetDataPresent(stype)) Then
            DropSingleTecOpt(e)
        ElseIf (e.Data.GetDataPresent(slisttype)) Then
            DropMultipleTecOpts(e)
        End If

        ExitDragMode(gridTecOpts)
    End Sub

    Private Sub gridTecOpts_DragOver(sender As Object, e As DragEventArgs) _
        Handles gridTecOpts.DragOver
        Dim slisttype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologyOption))
        Dim stype As Type = GetType(ModelTechnologyOption)

        If (e.Data.GetDataPresent(slisttype) OrElse
            e.Data.GetDataPresent(stype)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridSubopts_DragOver(sender As Object, e As DragEventArgs) _
        Handles gridSubopts.DragOver
        Dim slisttype As Type = GetType(Com.Collections.LinkedList(Of ModelTechnologySuboption))
        Dim stype As Type = GetType(ModelTechnologySuboption)

        ' Without a single selected option DropTechnologySuboption would throw, so drops are
        ' refused here.
        If (GetSelectedTecOpt() Is Nothing) Then
            e.Effect = DragDropEffects.None
        ElseIf (e.Data.GetDataPresent(slisttype) OrElse
            e.Data.GetDataPresent(stype)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Holding Ctrl arms drag mode, so the next mouse press starts a drag. Delete primes _opProg
    ''' and the progress bar with the number of selected rows before the grid deletes them.
    ''' </summary>
    Private Sub grid_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles gridSubopts.KeyDown, gridTecOpts.KeyDown
        Dim g = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(g)
        End If

        If (e.KeyCode = Keys.Delete) Then
            Dim deletingRows = SelectedRowCount(g, True)

            'It is "safer" to only set progress text when the delete hasn't been confirmed
            'As the delete may be unsuccessful, we'll refresh this at actual time of delete.
            _opProg.Reset(deletingRows, 0)

            ResetGeneralProgressBar(deletingRows, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub grid_KeyUp(sender As Object, e As KeyEventArgs) _
        Handles gridSubopts.KeyUp, gridTecOpts.KeyUp
        Dim g = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(g)
        End If
    End Sub

    ''' <summary>
    ''' Starts a copy drag of every selected bound item. Without Ctrl held, the press is left to the
    ''' grid.
    ''' </summary>
    Private Sub gridSubopts_MouseDown(sender As Object, e As MouseEventArgs) _
        Handles gridSubopts.MouseDown
        If (Not _inDragMode) Then
            Return
        End If

        'Only one mouse button allowed since one is being held down for the drag
        gridSubopts.DoDragDrop(GetSelectedBoundRowItems(Of ModelTechnologySuboption)(gridSubopts, True), DragDropEffects.Copy)
    End Sub

    Private Sub gridTecOpts_MouseDown(sender As Object, e As MouseEventArgs) _
        Handles gridTecOpts.MouseDown
        If (Not _inDragMode) Then
            Return
        End If

        'Only one mouse button allowed since one is being held down for the drag
        gridTecOpts.DoDragDrop(GetSelectedBoundRowItems(Of ModelTechnologyOption)(gridTecOpts, True), DragDropEffects.Copy)
    End Sub

#End Region 'Drag and Drop Handlers

    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridTecOpts.MouseMove, gridSubopts.MouseMove
        ' Tooltips come from the description table registered for this grid in OnLoad.
        Dim g = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        'Set up tool tips to inform the user of pertinent information for each
        'property being shown in the grid.
        C1Common.UtilFuncs.HandleAllToolTip(g,
                                            _propDescs(g),
                                            Me.toolTip,
                                            13,
                                            e,
                                            True,
                                            False,
                                            True,
                                            8,
                                            True)
    End Sub

#End Region 'GUI

#Region " Modal Dialog Launches "

    Private Sub btnEditSubopt_Click(sender As Object, e As System.EventArgs) _
        Handles cmsItemEditSubopt.Click, btnEditSubopt.Click
        EditSuboption(GetSelectedSubopt())
    End Sub

    ''' <summary>
    ''' The option's ChangedStringID handler is detached while the probabilities dialog runs and
    ''' reattached afterward. The dialog's undo steps are merged only on OK.
    ''' </summary>
    Private Sub btnEditSuboptProbs_Click(sender As Object, e As System.EventArgs) _
        Handles btnEditSuboptProbs.Click
        Dim tecOpt As ModelTechnologyOption = GetSelectedTecOpt()
        If (tecOpt Is Nothing) Then
            Return
        End If

        'Provide the right kind of clone to the modal option editor
        Dim optCopy As TechnologyOption = DirectCast(tecOpt.Clone(True), TechnologyOption)

        'Finally, resolve references for the clone so that the option relationships are valid
        optCopy.ResolveAllReferences()

        'Initialize and show the options editing window
        Dim res As DialogResult
        Dim undo As New UndoStack()

        RemoveHandler tecOpt.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of Com.Identified.IStringIdentified)

        Using opprobfrm As New frmEditSuboptionProbabilities(tecOpt,
                                                         New Com.Collections.ListBaseView(Of ModelTechnologyOption, TechnologyOption)(myModel.LocalTechnologyOptions),
                                                         New Utilities(undo, MyChangeDetector, myChangeSaver))
            res = opprobfrm.ShowDialog()
        End Using

        AddHandler tecOpt.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of Com.Identified.IStringIdentified)

        If (res = DialogResult.OK) Then
            undo.ClearRedos()
            UndoStack.Merge(undo)
        End If

        'Since we're not done, indicate that need detailed check
        NeedsErrorCheck = True
    End Sub

    Private Sub cmsItemDelOpt_Click(sender As Object, e As EventArgs) _
        Handles btnDelTecOpts.Click, cmsItemDelOpt.Click
        ' After at least one option is deleted, the selection handler reruns to rebind suboptions
        ' and refresh the buttons.
        If (DeleteSelectedItems(gridTecOpts,
                                    myModel.LocalTechnologyOptions) > 0) Then

            'If we deleted at least one item, send the select change event
            'to the options grid to enable/disable buttons accordingly
            gridTecOpts_SelChange(gridTecOpts, System.EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Item texts are rebuilt on every opening. A count other than one gives the plural with the
    ''' count, so three rows show "Delete Options (3)", and zero shows "Delete Options (0)" while
    ''' disabled. The copy-data items need at least one data row.
    ''' </summary>
    Private Sub cmsOpts_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles cmsOpts.Opening
        Dim count As Integer = SelectedRowCount(gridTecOpts, False)

        cmsItemDelOpt.Enabled = count > 0
        cmsItemCopyOpt.Enabled = count > 0
        cmsItemOptCopyWithHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)
        cmsItemOptCopyWithoutHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)

        cmsItemDelOpt.Text = "Delete Option"
        If (count <> 1) Then
            cmsItemDelOpt.Text &= "s (" & count & ")"
        End If

        cmsItemCopyOpt.Text = "Copy Option"
        If (count <> 1) Then
            cmsItemCopyOpt.Text &= "s (" & count & ")"
        End If

        gridTecOpts.Focus()

        cmsItemAddOpt.Text = "Add Option"
        If (_numOpt2Add <> 1) Then
            cmsItemAddOpt.Text &= "s (" & _numOpt2Add & ")"
        End If

        ' Show All Technology Option Messages 
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        With cmsItemOptShowAllMsgs
            .Enabled = activeTO IsNot Nothing AndAlso
                      Not MyModelDataTester.Test(activeTO).IsEmpty
            .Text = "Show All"

            If (activeTO IsNot Nothing) Then
                .Text &= " """ & activeTO.StringID & """"
            End If

            .Text &= " Messages"
        End With
    End Sub

    Private Sub cmsItemDelSubopt_Click(sender As Object, e As EventArgs) _
        Handles cmsItemDelSubopt.Click, btnDelSubOpts.Click
        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        ' Without a single selected option there is no suboption list to delete from, so nothing
        ' happens.
        If (Not activeTO Is Nothing) Then
            DeleteSelectedItems(gridSubopts,
                                activeTO.ModelSuboptions)
        End If
    End Sub

    Private Sub cmsSubopts_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles cmsSubopts.Opening
        Dim count As Integer = SelectedRowCount(gridSubopts, False)

        cmsItemDelSubopt.Enabled = count > 0
        cmsItemEditSubopt.Enabled = count = 1
        cmsItemCopySubopt.Enabled = count > 0
        cmsItemSuboptCopyWithHead.Enabled = (gridSubopts.Rows.Count > gridSubopts.Rows.Fixed)
        cmsItemSuboptCopyWithoutHead.Enabled = (gridSubopts.Rows.Count > gridSubopts.Rows.Fixed)

        cmsItemDelSubopt.Text = "Delete Suboption"
        If (count <> 1) Then
            cmsItemDelSubopt.Text &= "s (" & count & ")"
        End If

        cmsItemCopySubopt.Text = "Copy Suboption"
        If (count <> 1) Then
            cmsItemCopySubopt.Text &= "s (" & count & ")"
        End If

        gridSubopts.Focus()

        cmsItemAddSubopt.Text = "Add Suboption"
        If (_numSubOpt2Add <> 1) Then
            cmsItemAddSubopt.Text &= "s (" & _numSubOpt2Add & ")"
        End If

        'Allow addition here if root tec param is defined
        cmsItemAddSubopt.Enabled = (Not GetSelectedTecOpt() Is Nothing)

        Dim activeOp As ModelTechnologySuboption = GetSelectedSubopt()
        Dim costConstraint As ModelCostConstraint = myModel.CostConstraint
        ' Same five conditions as in ManageBridgeBuyButton; change both together.
        cmsItemCreateBridgeBuys.Enabled = count = 1 AndAlso
                                        (Not activeOp Is Nothing) AndAlso
                                    (Not TypeOf (activeOp) Is ModelTechnologySuboptionVariant) AndAlso
                                        (Not costConstraint Is Nothing) AndAlso
                                        activeOp.EffectsConstraint(costConstraint)
        cmsItemCreateBridgeBuys.Text = If(activeOp Is Nothing OrElse activeOp.Variants.Count = 0, "Create Bridge-Buy Variants", "Manage Bridge-Buy Variants")

        With cmsItemSuboptShowAllMsgs
            .Enabled = activeOp IsNot Nothing AndAlso
                      Not MyModelDataTester.Test(activeOp).IsEmpty
            .Text = "Show All"

            If (activeOp IsNot Nothing) Then
                .Text &= " """ & activeOp.StringID & """"
            End If

            .Text &= " Messages"
        End With
    End Sub

#Region " Option Variants "

    Private Sub txtNumOpt2Add_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles txtNumOpt2Add.KeyPress
        ' Enter validates the count and adds at once; Handled stops further processing of the key.
        ' Escape restores the last valid count.
        If (e.KeyChar = ControlChars.Cr) Then
            'Validate the entered count and, if valid, add the options right away
            Dim cancelArgs As New System.ComponentModel.CancelEventArgs()
            txtNumOpt2Add_Validating(sender, cancelArgs)
            If (Not cancelArgs.Cancel) Then
                btnAddTecOpt_Click(sender, e)
            End If

            e.Handled = True
        ElseIf (e.KeyChar = ChrW(27)) Then
            'Escape restores the last valid count
            txtNumOpt2Add.Text = _numOpt2Add.ToString()
        End If
    End Sub

    Private Sub txtNumOpt2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles txtNumOpt2Add.Validating
        txt_Validating(DirectCast(sender, TextBox), e, _numOpt2Add)
    End Sub

    Private Sub txtNumSubopt2Add_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles txtNumSubopt2Add.KeyPress
        ' Same Enter and Escape handling as for the option count.
        If (e.KeyChar = ControlChars.Cr) Then
            'Validate the entered count and, if valid, add the suboptions right away
            Dim cancelArgs As New System.ComponentModel.CancelEventArgs()
            txtNumSubopt2Add_Validating(sender, cancelArgs)
            If (Not cancelArgs.Cancel) Then
                btnAddSubopt_Click(sender, e)
            End If

            e.Handled = True
        ElseIf (e.KeyChar = ChrW(27)) Then
            'Escape restores the last valid count
            txtNumSubopt2Add.Text = _numSubOpt2Add.ToString()
        End If
    End Sub

    Private Sub txtNumSubopt2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles txtNumSubopt2Add.Validating
        txt_Validating(DirectCast(sender, TextBox), e, _numSubOpt2Add)
    End Sub

    ''' <summary>
    ''' Allows the user to change the valid add to at the same time text box
    ''' value.
    ''' </summary>
    ''' <param name="sender">The validated text box.</param>
    ''' <param name="e">The canceling arguments.</param>
    ''' <param name="toUpdate">The value to update with the successfully
    ''' validated value of the text box.</param>
    Private Sub txt_Validating(sender As TextBox, e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Integer)
        ' Accepts whole numbers from 1 to 5000. "12" sets the count to 12, while "0", "5001" or
        ' "abc" cancel validation, keep the previous count and show a message. toUpdate is ByRef,
        ' so the caller's field changes only on success.
        Dim proposed As Integer = 0

        Dim successful As Boolean = Integer.TryParse(sender.Text, proposed)
        e.Cancel = (Not successful) OrElse (proposed < 1) OrElse (proposed > 5000)

        'Did we get past all validation checks?
        If (Not e.Cancel) Then
            'Update the actual value IFF succesful, otherwise do nothing
            toUpdate = proposed
            Return
        End If

        'Report the cancellation due to the error
        DisplayAddCountFieldErrorReasons(proposed, successful, 5000, MMPropChangeCanceled)
    End Sub

#End Region

#Region " Bridge-Buy Handlers "

    ''' <summary>
    ''' On OK, the wizard's full variant set is merged into the option's suboption list. New
    ''' variants go right after the base suboption, variants already there are left alone, and
    ''' variants no longer wanted are removed. All inserts and removals share one undo pack that
    ''' stops at the first failure. On Cancel, the wizard's private undo stack is dropped.
    ''' </summary>
    Private Sub cmsItemCreateBridgeBuys_Click(sender As Object, e As System.EventArgs) _
        Handles btnBridgeBuy.Click, cmsItemCreateBridgeBuys.Click
        Dim so As ModelTechnologySuboption = GetSelectedSubopt()

        If (so Is Nothing) Then
            Return
        End If

        'Create any deep clone of the suboption
        Dim soClone As ModelTechnologySuboption = DirectCast(so.Clone(True), ModelTechnologySuboption)
        soClone.ResolveAllReferences()

        'Remove this as a listener prior to sending out as param and update this variable
        'with any new changes. Add as listener again after move back.
        RemoveSuboptListeners(so)

        Dim d As DialogResult

        'Open the wizard and let the user do what it may
        Dim undo As New UndoStack()
        ' The resolved deep clone is the detector's original and the live suboption is the
        ' modified side, so the wizard compares edits against the state before it opened.
        ' OnResetChangeDetector rebuilds the original when the detector is reset.
        Dim cd As New SimpleEqualityChangeDetector(Of ModelTechnologySuboption)(soClone, so,
                                                                                AddressOf OnResetChangeDetector(Of ModelTechnologySuboption)
                                                                                )
        Dim bbsom As New BridgeSuboptionManager(so, myModel.CostConstraint)
        Using bbw As New frmBridgeBuyWizard(bbsom, New Utilities(undo, cd, myChangeSaver))
            d = bbw.ShowDialog()
        End Using

        AddSuboptListeners(so)

        If (d = DialogResult.OK) Then
            undo.ClearRedos()
            UndoStack.Merge(undo)

            'Update the underlying model list of variants by added all the variants
            'in the newly generated list and taking away from the list of actual variants
            'any variant that is not in the newly generated guys
            Dim opt As ModelTechnologyOption = so.ModelOption
            ' ind starts at the base suboption's position and advances for every new variant, even
            ' one skipped as already present. With the base at index 2 and new variants A and B, A
            ' is inserted at 3 and B at 4, keeping the wizard's order right behind the base.
            Dim ind As Integer = opt.ModelSuboptions.IndexOf(so)
            Dim newVariants As Com.Collections.IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = bbsom.AllBridgeSuboptions
            Dim currVariantColl As Com.Databinding.IKeyedCollectionWithUndo(Of Guid, ModelTechnologySuboption) = opt.ModelSuboptions
            Dim up As New Com.Undoing.UndoPack("Install bridge buy suboption variants for " & DirectCast(so, TechnologySuboption).GetTypeAndIDString(),
                                                Com.Undoing.ICompoundUndoable.BehaviorType.Sequential)

            For Each v As ModelTechnologySuboptionVariant In newVariants
                ind += 1

                If (Not currVariantColl.ContainsKey(v.GUID)) Then
                    currVariantColl.Insert(ind, v, up)
                End If
            Next v

            'Next, take away any that isn't on the list of those we want, but otherwise exist
            Dim toRemove = New Com.Collections.List(Of Guid)(DirectCast(so, TechnologySuboption).Variants.Count)
            ' Removals are collected first and applied afterward, so Variants is not changed while
            ' it is being enumerated.
            For Each ov In DirectCast(so, TechnologySuboption).Variants
                If (Not newVariants.ContainsKey(ov.GUID)) Then
                    toRemove.Add((ov.GUID))
                End If
            Next

            For Each gid In toRemove
                currVariantColl.Remove(gid, up)
            Next
        End If

        NeedsErrorCheck = True

        ManageBridgeBuyButton()
    End Sub

    ''' <summary>
    ''' Returns the new enabled state.
    ''' </summary>
    Private Function ManageAddSuboptionButton() As Boolean
        'Only allow addition if there is a (single) option selected
        btnAddSubopt.Enabled = (Not GetSelectedTecOpt() Is Nothing)

        Return btnAddSubopt.Enabled
    End Function

    Private Function ManageAddSuboptionField() As Boolean
        'Only allow addition if there is a root technology selected
        txtNumSubopt2Add.Enabled = (Not GetSelectedTecOpt() Is Nothing)

        Return txtNumSubopt2Add.Enabled
    End Function

    Private Function ManageEditSuboptionProbButton() As Boolean
        'Rule is same as add subopt button
        Dim activeOpt As ModelTechnologyOption = GetSelectedTecOpt()
        ' Also needs at least one suboption to edit.
        btnEditSuboptProbs.Enabled = (Not activeOpt Is Nothing) AndAlso (activeOpt.Suboptions.Count > 0)

        Return btnEditSuboptProbs.Enabled
    End Function

    Private Function ManageDeleteOptionsButton() As Boolean
        btnDelTecOpts.Enabled = (SelectedRowCount(gridTecOpts, False) > 0)

        Return btnDelTecOpts.Enabled
    End Function

    ''' <summary>
    ''' Bridge-buy needs exactly one selected row holding a non-variant suboption that affects the
    ''' model's cost constraint. With no cost constraint it stays off. The label reads "Manage" once
    ''' the suboption has variants.
    ''' </summary>
    Private Function ManageBridgeBuyButton() As Boolean
        Dim selCount As Integer = SelectedRowCount(gridSubopts, False)
        Dim selSubopt As ModelTechnologySuboption = GetSelectedSubopt()
        Dim activeConstr As ModelCostConstraint = myModel.CostConstraint

        btnBridgeBuy.Enabled = selCount = 1 AndAlso
                                        (Not selSubopt Is Nothing) AndAlso
                                    (Not TypeOf (selSubopt) Is ModelTechnologySuboptionVariant) AndAlso
                                        (Not activeConstr Is Nothing) AndAlso
                                        selSubopt.EffectsConstraint(activeConstr)

        btnBridgeBuy.Text = If(selSubopt Is Nothing OrElse selSubopt.Variants.Count = 0, "Create Bridge-Buy Variants", "Manage Bridge-Buy Variants")

        Return btnBridgeBuy.Enabled
    End Function

    Private Function ManageDeleteSuboptionsButton() As Boolean
        'Allow deletion as long as at least one subopt is selected...
        btnDelSubOpts.Enabled = (SelectedRowCount(gridSubopts, False) > 0)

        Return btnDelSubOpts.Enabled
    End Function

    Private Function ManageEditSuboptionButton() As Boolean
        'Only allow editing if exactly a single suboption is selected
        btnEditSubopt.Enabled = (Not GetSelectedSubopt() Is Nothing)

        Return btnEditSubopt.Enabled
    End Function

#End Region

#Region "tecOpt-level "

    ''' <summary>
    ''' Listeners go on the new suboption. The selection moves to it only for the displayed option
    ''' and only when _opProg reports done, that is, a single add or the last of a batch.
    ''' </summary>
    Private Sub tecOpt_AddedSuboption(who As ModelTechnologyOption, args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        AddSuboptListeners(args.Item)

        ManageEditSuboptionProbButton()

        Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()
        If (_opProg.IsDone AndAlso activeTO Is who) Then
            gridSubopts.Row = gridSubopts.Rows.Fixed + args.Index
            gridSubopts.Col = gridSubopts.Cols("StringID").Index
        End If


        UndoStack.Push(args.UndoPack)

        'Since we are changing stuff, we can update gui
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Rebinds only when the affected option is the one on display, so the suboption grid shows the
    ''' model's actual list again.
    ''' </summary>
    Private Sub tecOpt_AddSuboptCanceled(who As ModelTechnologyOption, args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologySuboption))
        DisplayCancellationReasons(args, MMAddFailed, True)

        ' this is really only for 'hidden' changes (done as compound operation)
        If (who Is GetSelectedTecOpt()) Then
            RebindSuboptGrid()
            UpdateRowErrors(Of ModelTechnologySuboption)(gridSubopts, AddressOf MyModelDataTester.Test, True, False)
        End If
    End Sub

    Private Sub tecOpt_RemovedSuboption(who As ModelTechnologyOption,
                                                args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        RemoveSuboptListeners(args.Item)

        ManageEditSuboptionProbButton()

        NeedsErrorCheck = True

        'Push the undo state to the stack
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Same restore as for a refused addition.
    ''' </summary>
    Private Sub tecOpt_RemoveSuboptionCanceled(who As ModelTechnologyOption,
                                                        args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologySuboption))
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        ' this is really only for 'hidden' changes (done as compound operation)
        If (who Is GetSelectedTecOpt()) Then
            RebindSuboptGrid()
            UpdateRowErrors(Of ModelTechnologySuboption)(gridSubopts, AddressOf MyModelDataTester.Test, True, False)
        End If
    End Sub


#End Region 'tecOpt-Level

#Region " subOpt-level "

    ''' <summary>
    ''' Variants are suboptions and get the same listeners. Each change pushes its own undo pack.
    ''' </summary>
    Private Sub subOpt_AddedSuboptionVariant(who As ModelTechnologySuboption,
                                                    args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant))
        AddSuboptListeners(args.Item)

        NeedsErrorCheck = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub subOpt_AddSuboptVariantCanceled(who As ModelTechnologySuboption, args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub subOpt_RemovedSuboptionVariant(who As ModelTechnologySuboption,
                                                                        args As Com.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant))
        RemoveSuboptListeners(args.Item)

        NeedsErrorCheck = True

        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub subOpt_RemoveSuboptionVariantCanceled(who As ModelTechnologySuboption, args As Com.Events.ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
    End Sub

#End Region 'subOpt-Level

#Region " Duplicate Handlers "

    Private Sub cmsItemCopySubopt_Click(sender As Object, e As System.EventArgs) _
        Handles cmsItemCopySubopt.Click
        DuplicateItems(Of ModelTechnologySuboption)(gridSubopts, AddressOf DropTechnologySuboption)
    End Sub

    Private Sub cmsItemCopyOpt_Click(sender As Object, e As System.EventArgs) _
    Handles cmsItemCopyOpt.Click
        DuplicateItems(Of ModelTechnologyOption)(gridTecOpts, AddressOf DropTechnologyOption)
    End Sub

    Private Sub cmsItemOptCopyWithHead_Click(sender As Object, e As EventArgs) _
        Handles cmsItemOptCopyWithHead.Click
        CopyGridData(Me.gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemOptCopyWithoutHead_Click(sender As Object, e As EventArgs) _
        Handles cmsItemOptCopyWithoutHead.Click
        CopyGridData(Me.gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub
    Private Sub cmsItemSuboptCopyWithHead_Click(sender As Object, e As EventArgs) _
    Handles cmsItemSuboptCopyWithHead.Click
        CopyGridData(Me.gridSubopts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemSuboptCopyWithoutHead_Click(sender As Object, e As EventArgs) _
        Handles cmsItemSuboptCopyWithoutHead.Click
        CopyGridData(Me.gridSubopts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

#End Region 'Duplicate Handlers

#Region " Message Handlers "

    Private Sub cmsItemOptShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemOptShowAllMsgs.Click
        Dim tecOpt As ModelTechnologyOption = GetSelectedTecOpt()
        If (Not tecOpt Is Nothing) Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & tecOpt.GetTypeAndIDString()
            MMShowAllMessages.Show(MyModelDataTester.Test(tecOpt))
        End If
    End Sub

    Private Sub cmsItemSuboptShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemSuboptShowAllMsgs.Click
        Dim subopt As ModelTechnologySuboption = GetSelectedSubopt()
        If (Not subopt Is Nothing) Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & subopt.GetTypeAndIDString()
            MMShowAllMessages.Show(MyModelDataTester.Test(subopt))
        End If
    End Sub



#End Region 'Message Handlers

#Region " Hierarchical Row Colors "

    ''' <summary>
    ''' After the listed change kinds, the baseline suboption's row caption gets a trailing "*",
    ''' matching the legend under the grid. The mark is added only once, and an index past the last
    ''' row is skipped.
    ''' </summary>
    Private Sub gridSubopts_GridChanged(sender As Object, e As C1.Win.C1FlexGrid.GridChangedEventArgs) _
        Handles gridSubopts.GridChanged
        'Manage the hierarchical list's suboption ordering
        ManageRowIndices(sender, e)

        If e.GridChangedType = CType(14, C1.Win.C1FlexGrid.GridChangedTypeEnum) _
            OrElse e.GridChangedType = CType(15, C1.Win.C1FlexGrid.GridChangedTypeEnum) _
            OrElse e.GridChangedType = CType(1, C1.Win.C1FlexGrid.GridChangedTypeEnum) _
            OrElse e.GridChangedType = CType(2, C1.Win.C1FlexGrid.GridChangedTypeEnum) Then
            Dim activeTO As ModelTechnologyOption = GetSelectedTecOpt()

            If (Not activeTO Is Nothing) Then
                ' Check for the default/baseline option
                ' if the default is found ensure the caption has an * 
                ' This can only happen on the first insert or after and edit of the baseline
                ' I don't care about first because would have a caption att * anyway
                Dim bls As TechnologySuboption = activeTO.BaselineSuboption
                If Not bls Is Nothing Then
                    Dim bloindex As Integer = CType(activeTO.Suboptions, Common.Collections.IReadOnlyList(Of TechnologySuboption)).IndexOf(bls) + gridSubopts.Rows.Fixed

                    With gridSubopts.Rows
                        If bloindex < .Count Then
                            If Not (.Item(bloindex).Caption.EndsWith("*")) Then
                                .Item(bloindex).Caption &= "*"
                            End If
                        End If
                    End With
                End If
            End If
        End If

    End Sub


#End Region 'Hierarchical Row Colors

    Private Sub gridTecOpts_AfterAddRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTecOpts.AfterAddRow
        ' A new row typed into the options grid changes its list, so the suboption grid is
        ' rebound.
        RebindSuboptGrid()
    End Sub

#End Region 'Modal Dialog Launches

#End Region 'Data

#Region " Private Classes "

    ''' <summary>
    ''' A specialized type of model data tester tailor-made
    ''' for this form
    ''' </summary>
    ''' <remarks></remarks>
    Private Class MyModelDataTester
        Inherits ModelDataTester

#Region " Methods "

#Region " ModelDataTester Interface  "

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Common.Logging.Log
            ' A wizard entry for this form is checked by testing the whole model.
            Return Test(Model)
        End Function

#End Region 'ModelDataTester Interface 

#Region " Report Creation "

        ''' <summary>
        ''' Creates a <see cref="Common.Logging.Log"/> indicating whether or not there is an
        ''' issue with the given tecOpt.
        ''' </summary>
        Public Shared Function Test(tecOpt As ModelTechnologyOption) As Common.Logging.Log
            'Create the log that we'll report our findings on
            Dim res As New Common.Logging.Log

            'First, only give a log if the parameter is selected
            If (Not tecOpt.IsSelected) Then
                Return res
            End If

            res.AddEntry(tecOpt.CheckStringID())
            res.AddEntry(tecOpt.CheckNotes())

            tecOpt.CheckManageableAtAllTimes(res)
            tecOpt.CheckHasBaselineSuboption(res)
            tecOpt.CheckHasSuboptions(res)

            'If we have any suboptions, then check that they are all properly
            'defined.
            If (tecOpt.Suboptions.Count > 0) Then
                ' Suboption problems are reported as one entry at the most serious category found,
                ' not one entry per problem.
                Dim subLog As Common.Logging.Log = tecOpt.CheckSuboptions(Nothing)

                'If subLog isn't empty, then report the category of subLog
                'as an item in log.
                If (Not subLog.IsEmpty) Then
                    res.AddEntry(subLog.MostSeriousEntryCategory, "Suboptions of " & tecOpt.GetTypeAndIDString() & " require attention.",
                                 Nothing)
                End If
            End If

            Return res
        End Function

        ''' <summary>
        ''' Creates a <see cref="Common.Logging.Log"/> indicating whether or not there is an
        ''' issue with the given subOpt.
        ''' </summary>
        Public Shared Function Test(subOpt As ModelTechnologySuboption) As Common.Logging.Log
            Return subOpt.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Creates and populates a list with all error conditions reported from a specific model.
        ''' </summary>
        Public Shared Function Test(m As Model) As Common.Logging.Log
            ' Starts from the model-level check that options exist, then appends each local
            ' option's own checks.
            Dim res As Common.Logging.Log = m.CheckHasTechnologyOptions(Nothing)

            For Each t In m.LocalTechnologyOptions
                'Check the tec options that have issues
                DirectCast(t, TechnologyOption).VerifyUsability(res)
            Next

            Return res
        End Function

#End Region 'Report Creation

#End Region 'Methods

#Region " Constructors "

#Region " Constructor "

        Public Sub New(m As Model)
            MyBase.New(m)
        End Sub
#End Region 'Constructor

#End Region 'Constructors

    End Class 'MyModelDataTester

#End Region 'Private Classes

#End Region 'Private

    ''' <summary>
    ''' Keys are the property names shown as grid columns.
    ''' </summary>
    Shared Sub New()
        'Set up the default label for such grid:
        Dim optDescs As New Com.Collections.Dictionary(Of String, String)(4)
        With optDescs
            .Add("StringID", "The name of the technology option.")
            .Add("IsSelected", "Whether or not this technology option is selected for inclusion in any solutions generated.")
            .Add("IsSingleUpdate", "Whether or not this technology option is they type that can only be updated once.")
            .Add("Notes", "Any user supplied notes associated with the technology option.")
        End With
        OPTION_PROP_DESCS = optDescs

        Dim subDescs As New Com.Collections.Dictionary(Of String, String)(2)
        With subDescs
            .Add("StringID", "The name of the technology suboption.")
            .Add("Notes", "Any user supplied notes associated with the technology suboption.")
        End With
        SUBOPT_PROP_DESCS = subDescs
    End Sub


End Class
