' Edits a SystemOfSystems' technology areas and the options assigned to each area, using an area
' grid, an options grid for the selected area, and grids of available and of all selected options.
' The selection in the area grid drives the rest: changing it rebinds the options grid, rebuilds
' the available-options list from the exclusivity rules, and resets button states. Edits go to the
' model's collections rather than to the grids. The model's added, removed and canceled events are
' answered here by managing listeners, pushing undo packs, flagging an error check and
' redisplaying. A nested tester checks areas, options and variables and feeds the row error
' markers and the "show all messages" menus, while Ctrl-triggered drag mode and a shared progress
' counter connect grid gestures to those model edits.
Imports Common.Application.GUI
Imports Rack = TMO.CustomControls.RackPanel
Imports PS = TMO.Common.Util.GettableSettableStrings(Of System.Drawing.Point)
Imports Common

Partial Public Class frmEditSOSTechnologyAreas

#Region "Property Descriptions"

    ''' <summary>
    ''' Validation for this form's data: the instance override checks the whole SystemOfSystems, and
    ''' the shared Test overloads check single areas, options or variables so grids can mark rows
    ''' one by one.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        ''' <summary>
        ''' Holds the SystemOfSystems through the base class; TestEntry reads it back as
        ''' Me.SystemOfSystems.
        ''' </summary>
        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

        ''' <summary>
        ''' The wizard entry and manager are not used; the result depends only on the
        ''' SystemOfSystems given at construction.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, _
          ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Convenience overload that starts a fresh log, so a caller such as a row-error pass or a
        ''' menu gets a log holding this area's findings only.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecArea As SOSTechnologyArea) As Common.Logging.Log
            Return Test(tecArea, New Common.Logging.Log())
        End Function

        ''' <summary>
        ''' Appends to errLog and returns the same log, so callers can chain several checks into one
        ''' result.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecArea As SOSTechnologyArea, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            ' The area's own usability check runs first, followed by the check of whether its
            ' exclusivity clashes with other areas in the same SystemOfSystems.
            tecArea.VerifyUsability(errLog)
            tecArea.SystemOfSystems.CheckTechnologyAreaForExclusivity(tecArea, errLog)
            'Make sure all options in this area are fine.
            Dim numVars As Integer = 0
            ' Option findings are gathered in a separate log so they can be reduced to one summary
            ' entry instead of being copied into errLog in full.
            Dim optErrLogs As Common.Logging.Log
            ' numVars is a local set to zero, so only the area's option count decides whether the
            ' option pass runs.
            If tecArea.Options.Count > 0 OrElse numVars > 0 Then
                optErrLogs = New Common.Logging.Log
                ' Each option is tested in its own fresh log through the one-argument overload and
                ' then merged, so one option's entries never affect another's.
                For Each opt As SOSTechnologyOption In tecArea.SOSOptions
                    optErrLogs.Merge(Test(opt))
                Next
                ' When any option reports something, the area gets a single entry at the most
                ' serious category found. For example, if one option logged a warning and another
                ' an error, the area's summary entry is logged at error level.
                If optErrLogs.IsEmpty = False Then
                    errLog.AddEntry(optErrLogs.MostSeriousEntryCategory, "Options or Variables of " & tecArea.GetTypeAndIDString() & " require attention.", Nothing)
                End If
            End If
            Return errLog
        End Function

        ''' <summary>
        ''' Fresh-log overload for one option; used by the options grid's row errors and by the
        ''' option "show all" menu.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecOpt As SOSTechnologyOption) As Common.Logging.Log
            Return Test(tecOpt, New Common.Logging.Log())
        End Function

        ''' <summary>
        ''' Checks the option's StringID and whether it is selected. CheckStringID returns an entry
        ''' that is added here, while CheckIsSelected writes into the log itself.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecOpt As SOSTechnologyOption, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            errLog.AddEntry(tecOpt.CheckStringID())
            tecOpt.CheckIsSelected(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Fresh-log overload for one variable, used by the variables grid and its context menu.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecVar As SOSTechnologyVariable) As Common.Logging.Log
            Return Test(tecVar, New Common.Logging.Log())
        End Function

        ''' <summary>
        ''' A variable is checked only on its StringID.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal tecVar As SOSTechnologyVariable, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            errLog.AddEntry(tecVar.CheckStringID())
            Return errLog
        End Function

        ''' <summary>
        ''' Whole-model check: at least one area must exist, each area entity is verified, and then
        ''' exclusivity is checked across all areas.
        ''' </summary>
        Public Shared Overloads Function Test(ByVal sos As SystemOfSystems) As Common.Logging.Log

            ' The log returned by CheckHasTechnologyAreas becomes the log that the next two checks
            ' append to.
            Dim errLog As Common.Logging.Log = sos.CheckHasTechnologyAreas(Nothing)
            Common.Entities.UtilFuncs.VerifyEntities(sos.TechnologyAreas, errLog, Nothing)
            sos.CheckTechnologyAreasForExclusivity(errLog)
            Return errLog
        End Function

    End Class

    ''' <summary>
    ''' Shared factory, so code holding only a SystemOfSystems can get this form's tester without
    ''' creating the form.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Instance hook that hands the base form the same tester as the shared factory.
    ''' </summary>
    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Dialog settings for reporting a canceled removal: OK-only, 500 by 125, titled "Deletion
    ''' Failed". Shared by area and option removals.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, _
      New System.Drawing.Size(500, 125), Nothing, "", "", _
      250, True, False, "Deletion Failed")
    ''' <summary>
    ''' Same dialog layout as MMRemoveFailed, used when adding an area or an option to an area is
    ''' canceled.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, _
      New System.Drawing.Size(500, 125), Nothing, "", "", _
      250, True, False, "Addition Failed")
#End Region

    ''' <summary>
    ''' Shared empty lists that act as a grid's data source when there is nothing to show, and as
    ''' the fallback source handed to RebindGrid. All form instances share them, so nothing may be
    ''' added to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TECH_AREA_SRC As Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyArea) = New Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyArea)
    Private Shared ReadOnly EMPTY_TECH_OPT_SRC As Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyOption) = New Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyOption)
    Private Shared ReadOnly EMPTY_TECH_VAR_SRC As Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyVariable) = New Common.Databinding.UIDObservableKeyedBindingList(Of SOSTechnologyVariable)

    ''' <summary>
    ''' Tooltip texts keyed by bound property name, one table per grid kind. They are filled once by
    ''' the shared constructor and attached to grids in OnLoad.
    ''' </summary>
    Private Shared ReadOnly VARIABLE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly OPTION_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly AREA_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Builds the three read-only description tables. A property missing from a table simply has no
    ''' description tooltip.
    ''' </summary>
    Shared Sub New()
        Dim optDesc As Common.Collections.Dictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(4)
        With optDesc
            .Add("StringID", "The name of the technology option.")
            .Add("IsSelected", "Whether or not this technology option is selected for inclusion in any solutions generated.")
        End With
        OPTION_PROP_DESCS = optDesc
        ' The variables table labels StringID as a "suboption", which is the text users see for
        ' the variables grid.
        Dim subDesc As Common.Collections.Dictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(2)
        With subDesc
            .Add("StringID", "The name of the technology suboption.")
        End With
        VARIABLE_PROP_DESCS = subDesc
        ' Areas describe IsExclusive, which ReloadAvailTecOptsGrid uses to decide which options
        ' can be offered to an area.
        Dim areaDesc As Common.Collections.Dictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(3)
        With areaDesc
            .Add("StringID", "The name of the technology area.")
            .Add("IsExclusive", "Whether or not this area is allowed to share technology options with other areas.")
            .Add("Notes", "Any user supplied notes associated with the technology area.")
        End With
        AREA_PROP_DESCS = areaDesc
    End Sub

    ''' <summary>
    ''' Maps each editable grid to its description table, so one MouseMove handler can serve all
    ''' three grids. grid_MouseMove indexes this map directly, so any grid added to that handler
    ''' needs an entry here first.
    ''' </summary>
    Private ReadOnly _propDescs As Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String)) = New Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' How many areas one Add click creates. txt_Validating keeps it between 1 and 5000.
    ''' </summary>
    Private _numArea2Add As Integer = 1
    ''' <summary>
    ''' Set while Ctrl is held in the area, option or variable grid. When it is set, MouseDown in
    ''' the option or variable grid starts a drag instead of a normal click.
    ''' </summary>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' Sort-undo holders. BeforeSort creates one with a description of the sort, and AfterSort
    ''' completes it with the new comparer and pushes it, so the two handlers must run as a pair.
    ''' </summary>
    Private ReadOnly _taSortUndo As Common.Undoing.UndoableSort(Of SOSTechnologyArea)
    '!4 These handle Undoable Sorting actions on the associated data.
    Private _toSortUndo As Common.Undoing.UndoableSort(Of SOSTechnologyOption)
    Private _tvSortUndo As Common.Undoing.UndoableSort(Of SOSTechnologyVariable)
    ''' <summary>
    ''' Counts progress through bulk add and delete operations. Its Reset(total, current) is paired
    ''' with ResetGeneralProgressBar so the counter and the visible bar start together.
    ''' </summary>
    Private ReadOnly _opProg As CountProgressStore = New CountProgressStore(0, 0)

    ''' <summary>
    ''' Binding lists backing the available grids. They are cleared and refilled in place, so the
    ''' grids keep the same data source object.
    ''' </summary>
    Private ReadOnly _availOpts As New ComponentModel.BindingList(Of SOSTechnologyOption)
    Private ReadOnly _availVars As New ComponentModel.BindingList(Of SOSTechnologyVariable)

#Region "Construction Code"
    ''' <summary>
    ''' Parameterless Constructor for frmEditSOSTechnologyAreas class.
    ''' </summary>
    ''' <remarks>This is for the GUI designer ONLY!</remarks>
    Protected Sub New()
        ' Designer-only path: there is no SystemOfSystems here, which is why OnLoad-time helpers
        ' such as ManageOptionAndVariableGrids guard against mySOS being Nothing.
        MyBase.new()
        Call Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runtime constructor. The base class stores the SystemOfSystems, parent form and utilities
    ''' before the designer controls are built.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)
        Call Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Base indicators are updated first, then the fixed columns are resized, and only after that
    ''' are the per-row errors written and returned merged into the same log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecAreas)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecOpts)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecVars)
        ' The result combines the base check's log with the row checks of all three editable
        ' grids.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears row errors in the three editable grids after the base clears its own indicators. The
    ''' available and all-options grids carry no row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecAreas, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecOpts, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecVars, True, False)
    End Sub

    ''' <summary>
    ''' Setup order matters here: the description tables and grid styles come first, then handlers
    ''' and data binding, and the enable/visibility calls come last because they read the bound
    ''' grids' selection.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        'Register the property descriptions to the proper grids.
        _propDescs(gridTecOpts) = OPTION_PROP_DESCS
        ' Each of the three grids wired to grid_MouseMove is registered here, which the dictionary
        ' lookup in that handler relies on.
        _propDescs(gridTecVars) = VARIABLE_PROP_DESCS
        _propDescs(gridTecAreas) = AREA_PROP_DESCS
        'First set the properties of all needed grids.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecOpts, True, True)
        ' Seven grids are initialized alike. Only the three editable ones later get notes buttons,
        ' paste trimming and row errors.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecVars, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecAreas, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailVars, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAllOpts, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAllVars, True, True)
        '!2 Register handlers.
        AddHandler gridTecAreas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' Clicking a cell button in any of the three editable grids opens the shared notes editor.
        AddHandler gridTecOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridTecVars.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        '!3 Rebind Grids.
        RebindTecOptsGrid()
        ' The options grid is bound before the area grid, so at this point it shows the empty list
        ' until an area is selected.
        RebindTecAreasGrid()
        ' The available grids are bound to the form's own lists, while the all-options grid is
        ' bound straight to the model's selected options.
        gridAvailOpts.DataSource = _availOpts
        gridAvailVars.DataSource = _availVars
        gridAllOpts.DataSource = mySOS.SelectedTechnologyOptions
        'Init values.
        txtNumAreas2Add.Text = _numArea2Add.ToString()

        'Add Input Trimmers
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecOpts)
        ' Pasted text is trimmed in the three editable grids before it reaches the bound
        ' properties.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecVars)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecAreas)

        'Finally, do these manage calls which set many enabled states.
        ManageDeleteAreasButton()
        ' These calls set the initial enabled and visible states from the now-bound grids and the
        ' UseTechnologyOptions flag.
        ManageMoveSelectedAvailOptsButton()
        ManageMoveSelectedAvailVarsButton()
        ManageOptionAndVariableGrids()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'We do this because, HOPEFULLY, it will also unregister the frmEditTecAreas from getting the 
        ' sub changed notifications about being added/removed from the lists in SOS.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyOption)(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
        ' Each grid is pointed at the shared empty list, with the matching sort callback, so it
        ' lets go of the model collections before the form is gone.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyVariable)(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyArea)(gridTecAreas, EMPTY_TECH_AREA_SRC, EMPTY_TECH_AREA_SRC, AddressOf areaList_SortApplied)
        '!5 Just in case, make sure to remove all technology area listeners.
        RemoveAllTecAreaListeners()
        ' The base close logic runs only after the grids are unbound and the area listeners are
        ' removed.
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Help page opened for this form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "SOSTechnologyAreasInput.html"
        End Get
    End Property
#End Region

#Region "Drag Grid Rows Code"

    ''' <summary>
    ''' Shows the options of the one selected area. With no area or several areas selected, it shows
    ''' the shared empty list.
    ''' </summary>
    Private Sub RebindTecOptsGrid()
        Dim selArea As SOSTechnologyArea = GetSelectedTecArea()
        Dim srcOpts As Common.Collections.IList(Of SOSTechnologyOption) = EMPTY_TECH_OPT_SRC

        If selArea IsNot Nothing Then
            srcOpts = selArea.SOSOptions
        End If
        ' tecOptList_SortApplied is passed so that a sort applied to the bound list marks the form
        ' for an error check.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyOption)(gridTecOpts, srcOpts, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
    End Sub

    Private Sub RebindTecAreasGrid()
        ' The areas grid is bound straight to the model's area collection, so adds, removes and
        ' moves in the model show up in the grid.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyArea)(gridTecAreas, mySOS.TechnologyAreas, EMPTY_TECH_AREA_SRC, AddressOf areaList_SortApplied)
    End Sub


    ''' <summary>
    ''' The grid's own row move is canceled and the move is done on the model list instead, so the
    ''' list order stays the one that is saved and the grid follows through its binding.
    ''' </summary>
    Private Sub gridTecAreas_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTecAreas.BeforeDragRow
        e.Cancel = True
        ' Grid rows count the fixed header rows, so they are subtracted to get list indices. With
        ' one fixed row, dragging row 4 to position 2 calls Move(3, 1).
        Dim optsFixed As Integer = gridTecAreas.Rows.Fixed
        Dim oldAreaIndex As Integer = e.Row - optsFixed
        Dim newAreaIndex As Integer = e.Position - optsFixed
        mySOS.TechnologyAreas.Move(oldAreaIndex, newAreaIndex)
    End Sub

    ''' <summary>
    ''' Same approach as the area grid, but it acts on the selected area's option list. With no
    ''' single area selected, the drag is only canceled.
    ''' </summary>
    Private Sub gridTecOpts_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTecOpts.BeforeDragRow
        e.Cancel = True
        Dim selTecArea As SOSTechnologyArea = GetSelectedTecArea()
        If selTecArea IsNot Nothing Then
            Dim optsFixed As Integer = gridTecOpts.Rows.Fixed
            Dim oldOptIndex As Integer = e.Row - optsFixed
            Dim newOptIndex As Integer = e.Position - optsFixed
            selTecArea.SOSOptions.Move(oldOptIndex, newOptIndex)
        End If
    End Sub

    ''' <summary>
    ''' Attaches per-area listeners to each area currently in the model.
    ''' </summary>
    Private Sub AddAllTecAreaListeners()
        For Each tecArea As SOSTechnologyArea In mySOS.TechnologyAreas
            AddTecAreaListeners(tecArea)
        Next
    End Sub

    ''' <summary>
    ''' Counterpart of AddAllTecAreaListeners, run on close so the areas stop calling back into this
    ''' form.
    ''' </summary>
    Private Sub RemoveAllTecAreaListeners()
        For Each tecArea As SOSTechnologyArea In mySOS.TechnologyAreas
            RemoveTecAreaListeners(tecArea)
        Next
    End Sub

    ''' <summary>
    ''' An area's exclusivity change alters which options count as available, so the available list
    ''' is rebuilt.
    ''' </summary>
    Private Sub tecArea_ChangedIsExclusive(ByVal sender As TechnologyArea, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        ReloadAvailTecOptsGrid()
    End Sub

    ''' <summary>
    ''' Returns the area only when exactly one row is selected and the cursor row is not a fixed
    ''' header row. Otherwise it returns Nothing, which callers treat as "no area".
    ''' </summary>
    Private Function GetSelectedTecArea() As SOSTechnologyArea
        With gridTecAreas
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas, False) <> 1 Then
                Return Nothing
            Else
                ' RowSel is the grid row, not a list index; GetTecArea turns it into the bound
                ' item.
                Return GetTecArea(.RowSel)
            End If
        End With
    End Function

    ''' <summary>
    ''' Same single-selection rule as GetSelectedTecArea, applied to the options grid.
    ''' </summary>
    Private Function GetSelectedTecOpt() As SOSTechnologyOption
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

    ''' <summary>
    ''' Same single-selection rule, applied to the variables grid.
    ''' </summary>
    Private Function GetSelectedTecVar() As SOSTechnologyVariable
        With gridTecVars
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecVars, False) <> 1 Then
                Return Nothing
            Else
                Return GetTecVar(.RowSel)
            End If
        End With
    End Function

    ''' <summary>
    ''' Looks up the item bound to a grid row, so callers pass grid row numbers including the fixed
    ''' offset.
    ''' </summary>
    Private Function GetTecVar(ByVal row As Integer) As SOSTechnologyVariable
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSTechnologyVariable)(gridTecVars, row)
    End Function

    Private Function GetTecOpt(ByVal row As Integer) As SOSTechnologyOption
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSTechnologyOption)(gridTecOpts, row)
    End Function

    Private Function GetTecArea(ByVal row As Integer) As SOSTechnologyArea
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSTechnologyArea)(gridTecAreas, row)
    End Function

    ''' <summary>
    ''' Re-tests each row of the three editable grids and merges the three results into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each UpdateRowErrors call gets the Test overload whose parameter matches that grid's
        ' item type, picked by the delegate's generic argument.
        errLog.Merge( _
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSTechnologyArea)(gridTecAreas, AddressOf MySOSDataTester.Test), _
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSTechnologyOption)(gridTecOpts, AddressOf MySOSDataTester.Test), _
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSTechnologyVariable)(gridTecVars, AddressOf MySOSDataTester.Test))
        Return errLog
    End Function

    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) _
      Handles gridTecAreas.GridError, gridTecOpts.GridError, gridTecVars.GridError
        ' A single handler serves the three editable grids; the sender decides which grid's error
        ' is shown.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub
#End Region

#Region "SOS Event Handlers"

    ''' <summary>
    ''' Toggling option use in the model shows or hides the option panels right away.
    ''' </summary>
    Private Sub mySOS_ChangedUseTechnologyOptions(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles mySOS.ChangedUseTechnologyOptions
        ManageOptionAndVariableGrids()
    End Sub

    ''' <summary>
    ''' An area added from any source, such as the Add button, a drop, a copy or an undo, gets
    ''' listeners, is flagged for an error check and has its undo pack pushed here.
    ''' </summary>
    Private Sub mySOS_AddedTechnologyArea(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSTechnologyArea)) Handles mySOS.AddedTechnologyArea
        AddTecAreaListeners(args.Item)
        ' The selection jumps to the new area's StringID cell only when _opProg reports done, so a
        ' bulk add does not move the cursor for each area. Example: with one fixed row, a new area
        ' at index 2 puts the cursor on grid row 3.
        If _opProg.IsDone Then
            gridTecAreas.Row = gridTecAreas.Rows.Fixed + args.Index
            gridTecAreas.Col = gridTecAreas.Cols("StringID").Index
        End If
        Me.NeedsErrorCheck = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' A canceled add only shows the reasons; nothing was added, so there is nothing to undo.
    ''' </summary>
    Private Sub mySOS_AddTechnologyAreaCanceled(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSTechnologyArea)) Handles mySOS.AddTechnologyAreaCanceled
        DisplayCancellationReasons(args, MMAddFailed)
    End Sub

    ''' <summary>
    ''' Mirrors the add handler: detaches the area's listeners, flags an error check and records the
    ''' removal for undo.
    ''' </summary>
    Private Sub mySOS_RemovedTechnologyArea(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSTechnologyArea)) Handles mySOS.RemovedTechnologyArea
        RemoveTecAreaListeners(args.Item)
        Me.NeedsErrorCheck = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub


    ''' <summary>
    ''' After a canceled removal the grid may no longer match the model, so it is rebound to the
    ''' model list and its row errors are redrawn.
    ''' </summary>
    Private Sub mySOS_RemoveTechnologyAreaCanceled(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSTechnologyArea)) Handles mySOS.RemoveTechnologyAreaCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        'Just in case, re-add the tecAreas to the options grid.
        RebindTecAreasGrid()
        'Put any error highlighting that result from it.
        C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSTechnologyArea)(gridTecAreas, AddressOf MySOSDataTester.Test)
    End Sub

    ''' <summary>
    ''' Handles both the added and the removed option events, because either one changes the
    ''' available and the all-selected lists.
    ''' </summary>
    Private Sub mySOS_ChangedTechnologyOptions(ByVal who As SystemOfSystems, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.AddedTechnologyOption, mySOS.RemovedTechnologyOption
        ReloadAvailTecOptsGrid()
        ReloadAllTecOptsGrid()
    End Sub

#End Region

#Region "Technology Areas Grid Action Code"

    ''' <summary>
    ''' The steps run in dependency order: the options grid and available list follow the new
    ''' selection first, then the panel titles and buttons.
    ''' </summary>
    Private Sub gridTecAreas_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTecAreas.SelChange
        'Load the options into the correct bindingsource and grid.
        RebindTecOptsGrid()
        ReloadAvailTecOptsGrid()
        Dim selArea As SOSTechnologyArea = GetSelectedTecArea()
        ' The label is empty when there is no single area. For an area named Alpha, the panels
        ' read Options of "Alpha" and Variables of "Alpha".
        Dim label As String = If(selArea Is Nothing, String.Empty, " of """ & selArea.StringID & """")
        'Change the headers of the options and variables panels to indicate the options are for this area.
        cspOptions.Text = "Options" & label
        cspVariables.Text = "Variables" & label
        ' These calls also run after a deletion, through btnDelTecAreas_Click, so the button
        ' states stay in step with the remaining rows.
        ManageDeleteAreasButton()
        ManageMoveSelectedAvailOptsButton()
        'Not sure if errors need to be rechecked yet.
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' The option panels are shown only when the model uses technology options. The Nothing check
    ''' allows calls before a SystemOfSystems is attached.
    ''' </summary>
    Private Sub ManageOptionAndVariableGrids()
        If mySOS IsNot Nothing Then
            If mySOS.UseTechnologyOptions = False Then
                'Hide the selected options grid and available options grid.
                cdtAvailOpts.Visible = False
                cspOptions.Visible = False
            Else
                cdtAvailOpts.Visible = True
                cspOptions.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled only when exactly one area is selected and at least one available option is
    ''' selected. The same value is returned so callers can test it.
    ''' </summary>
    Private Function ManageMoveSelectedAvailOptsButton() As Boolean
        btnOptsAddToCurrArea.Enabled = (GetSelectedTecArea() IsNot Nothing) AndAlso (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailOpts, False) > 0)
        Return btnOptsAddToCurrArea.Enabled
    End Function

    ''' <summary>
    ''' Same rule as for options, applied to the available variables grid.
    ''' </summary>
    Private Function ManageMoveSelectedAvailVarsButton() As Boolean
        btnVarsAddToCurrArea.Enabled = (GetSelectedTecArea() IsNot Nothing) AndAlso (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailVars, False) > 0)
        Return btnVarsAddToCurrArea.Enabled
    End Function

    ''' <summary>
    ''' Rebuilds _availOpts for the selected area. An option is offered when it is not already in
    ''' that area and no exclusivity rule blocks it.
    ''' </summary>
    Private Sub ReloadAvailTecOptsGrid()
        With gridAvailOpts
            'Prevent any in between updates.
            .BeginUpdate()
            ' The early Exit Sub below still passes through Finally, so BeginUpdate and EndUpdate
            ' stay balanced on every path.
            Try
                'Clear what is already there.
                _availOpts.Clear()
                ' With no single area selected, the available list is left empty.
                Dim curTecArea As SOSTechnologyArea = GetSelectedTecArea()
                If curTecArea Is Nothing Then
                    'We're done, no other work to do here without a selected Area.
                    Exit Sub
                End If

                Dim allOpts As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SOSTechnologyOption) = mySOS.TechnologyOptions
                Dim allTecAreas As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SOSTechnologyArea) = mySOS.TechnologyAreas
                ' Read once outside the loops, since it applies to every comparison with the other
                ' areas.
                Dim tecAreaIsExclusive As Boolean = curTecArea.IsExclusive
                'Go through all options.
                For Each tecOpt As SOSTechnologyOption In allOpts
                    'If the option is already in the area, then it is not available.
                    If curTecArea.Options.Contains(tecOpt) Then Continue For

                    ' The name is inverted: True means the option is still available. It turns
                    ' False once an exclusivity conflict is found.
                    Dim optNotAvail As Boolean = True

                    ' An option is blocked only if another area holds it and either area is
                    ' exclusive. Example: if area A is exclusive and holds option X, X is not
                    ' offered to area B. If neither area is exclusive, X stays available to B.
                    For Each otherArea As SOSTechnologyArea In allTecAreas
                        'If we are looking at the region of interest, skip it!
                        If otherArea Is curTecArea Then Continue For
                        'If this or the area of interest is exclusive, then we need to check for the existence of the technology option.
                        If otherArea.IsExclusive OrElse tecAreaIsExclusive Then
                            If otherArea.Options.Contains(tecOpt) Then
                                optNotAvail = False
                                Exit For
                            End If
                        End If
                    Next
                    ' Options are added in the model's option order, so the available grid follows
                    ' that order.
                    If optNotAvail Then
                        _availOpts.Add(tecOpt)
                    End If
                Next
            Finally
                'Needs to ALWAYS occur, even if an exception is thrown.
                gridAvailOpts.EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Rebinding to the same collection refreshes the all-selected-options grid. No sort callback
    ''' is given, since sorting this view does not count as an edit.
    ''' </summary>
    Private Sub ReloadAllTecOptsGrid()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSTechnologyOption)( _
            gridAllOpts, mySOS.SelectedTechnologyOptions, EMPTY_TECH_OPT_SRC, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike the move buttons, deleting accepts any number of selected area rows, not just one.
    ''' </summary>
    Private Function ManageDeleteAreasButton() As Boolean
        btnDelTecAreas.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas, False) > 0)
        Return btnDelTecAreas.Enabled
    End Function

#Region "Tech Opts Association Code"
    ''' <summary>
    ''' Runs for option additions on any area. Its listeners, error flag and undo push apply
    ''' whichever area is shown.
    ''' </summary>
    Private Sub tecArea_AddedOption(ByVal who As SOSTechnologyArea, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
        AddTecOptListeners(args.Item)
        Me.NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        'We could defer this to after the add is done, but that would require the generation of some kind of helper.
        If who Is GetSelectedTecArea() Then
            'Remove the added entry from the available grid.
            ReloadAvailTecOptsGrid()
        End If
    End Sub

    ''' <summary>
    ''' A canceled option add just shows the reasons in the "Addition Failed" dialog.
    ''' </summary>
    Private Sub tecArea_AddOptionCanceled(ByVal who As SOSTechnologyArea, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSTechnologyOption))
        DisplayCancellationReasons(args, MMAddFailed)
    End Sub

    ''' <summary>
    ''' Counterpart of tecArea_AddedOption: the removed option's listeners are detached and the
    ''' available list is refreshed if this is the shown area.
    ''' </summary>
    Private Sub tecArea_RemovedOption(ByVal who As SOSTechnologyArea, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
        RemoveTecOptListeners(args.Item)
        Me.NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        'We could defer this to after the add is done, but that would require the generation of some kind of helper.
        If who Is GetSelectedTecArea() Then
            'Remove the added entry from the available grid.
            ReloadAvailTecOptsGrid()
        End If

    End Sub

    ''' <summary>
    ''' On a canceled removal the options grid is rebound and re-tested, but only when the area in
    ''' question is displayed.
    ''' </summary>
    Private Sub tecArea_RemoveOptionCanceled(ByVal who As SOSTechnologyArea, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSTechnologyOption))
        DisplayCancellationReasons(args, MMRemoveFailed)
        'If the remove failed and we are looking at the tec area in question, then check the grid for errors
        ' and any consequence of the failed removal.
        If who Is GetSelectedTecArea() Then
            RebindTecOptsGrid()
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSTechnologyOption)(gridTecOpts, AddressOf MySOSDataTester.Test)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Adds _numArea2Add new areas, each with a generated temporary name. The form is disabled and
    ''' the grid redraw is held until the loop ends.
    ''' </summary>
    Private Sub btnAddTecArea_Click(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles _
        btnAddTecArea.Click, cmsItemAddArea.Click
        'Loop and add the required number of areas as necessary.
        Dim areas As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SOSTechnologyArea) = mySOS.TechnologyAreas
        ' Starting base for name generation. It is replaced by each generated name, so every new
        ' name is built from the previous one.
        Dim tecAreaStrIDBase As String = "Area"
        ' SetEnabled(False) keeps the user from editing while the bulk add runs.
        SetEnabled(False)

        ' Starting the counter at (_numArea2Add, 0) makes IsDone false during the loop, which
        ' keeps mySOS_AddedTechnologyArea from moving the selection for each area.
        _opProg.Reset(_numArea2Add, 0)
        ResetGeneralProgressBar(_numArea2Add, 0, 0, True, 0, "Adding")

        gridTecAreas.BeginUpdate()
        ' Each Add raises AddedTechnologyArea synchronously, so listeners and undo packs are
        ' handled inside this loop.
        For areasAdded As Integer = 1 To _numArea2Add
            _opProg.Current += 1
            ' The name is generated against the current area collection, so areas added earlier in
            ' this loop are already taken into account.
            Dim tecAreaStrID As String = Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyArea)(tecAreaStrIDBase, _
                                                                                                            1, areas, False, False)
            areas.Add(New SOSTechnologyArea(mySOS, tecAreaStrID))
            tecAreaStrIDBase = tecAreaStrID
            ' The visible bar is moved directly, next to the counter update above.
            sspbProgress.Value = areasAdded
        Next
        gridTecAreas.EndUpdate()

        ' The bar and counter are cleared before the form is enabled again, leaving the next
        ' operation a fresh start.
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)
        gridTecAreas.Focus()
    End Sub

    ''' <summary>
    ''' Adds a dropped area. A Copy drop first clones it into this SystemOfSystems and gives it a
    ''' new name, while any other effect adds the given instance as it is.
    ''' </summary>
    Private Sub DropTechnologyArea(ByVal dropped As SOSTechnologyArea, ByVal effect As System.Windows.Forms.DragDropEffects)
        'Determine the effect of the drag. If the effect was copy,
        'insert a duplicate SOSTechnologyArea. If it was move, transfer the 
        'SOSTechnologyArea

        'Note: This simplified method assumes the drop effect was set in the
        '      DragOver event handler based on the KeyState. Checking the 
        '      KeyState at the Drop event handler does not work, 
        '      because the function shows the KeyState at the start, 
        '      not during the drop.
        If effect = DragDropEffects.Copy Then
            ' Cloned with this form's SystemOfSystems as owner, so the copy belongs to the model
            ' being edited.
            dropped = CType(dropped.Clone(mySOS, False), SOSTechnologyArea)
            'Make sure all references needed are resolved.
            dropped.ResolveAllReferences()
            ' The temporary name is generated from the original's StringID and checked against the
            ' existing areas.
            dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyArea)(dropped.StringID, _
                                                                                                    1, mySOS.TechnologyAreas, True, False)
        End If
        ' Adding goes through the model collection, so the add events set up listeners and undo.
        mySOS.TechnologyAreas.Add(dropped)
    End Sub

    ''' <summary>
    ''' Handles a drag that carries a single area object rather than a list.
    ''' </summary>
    Private Sub DropSingleTecArea(ByVal e As System.Windows.Forms.DragEventArgs)
        'Get the dropped data, And its type. If the type is SOSTechnologyArea.
        Dim GridRowType As Type = GetType(SOSTechnologyArea)

        ' AllowedEffect, not the chosen Effect, decides whether the area is cloned. The drag
        ' sources here offer exactly one effect.
        DropTechnologyArea(DirectCast(e.Data.GetData(GridRowType), SOSTechnologyArea), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Handles a drag that carries a list of areas; each one takes the single-area path in list
    ''' order.
    ''' </summary>
    Private Sub DropMultipleTecAreas(ByVal e As System.Windows.Forms.DragEventArgs)
        'Get the dropped data, And its type. If the type is 
        ' Collection(Of SOSTechnologyArea), get the 
        ' IList(Of SOSTechnologyArea) data And assign it To the
        ' ilstTecAreas dropped
        Dim ListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyArea))
        ' The list type must match the type tested in gridTecAreas_DragDrop, or GetData finds
        ' nothing.
        Dim ilstTecAreas As Common.Collections.LinkedList(Of SOSTechnologyArea) = _
            CType(e.Data.GetData(ListType), Common.Collections.LinkedList(Of SOSTechnologyArea))

        For Each area As SOSTechnologyArea In ilstTecAreas
            DropTechnologyArea(area, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' Overload without an area: the option goes to the selected area.
    ''' </summary>
    Private Sub DropTechnologyOption(ByVal dropped As SOSTechnologyOption, ByVal effect As System.Windows.Forms.DragDropEffects)
        '!5 This is because Options don't want to be copied like the Areas do.
        DropTechnologyOption(dropped, GetSelectedTecArea, effect)
    End Sub

    ''' <summary>
    ''' The effect is not used: options are never cloned, only added to the target area. With no
    ''' target area, the drop does nothing.
    ''' </summary>
    Private Sub DropTechnologyOption(ByVal dropped As SOSTechnologyOption, ByVal onArea As SOSTechnologyArea, ByVal effect As System.Windows.Forms.DragDropEffects)
        If onArea IsNot Nothing Then
            onArea.SOSOptions.Add(dropped)
        End If
    End Sub

    ''' <summary>
    ''' Drops on the options grid target the area whose options are shown.
    ''' </summary>
    Private Sub DropSingleTecOpt(ByVal e As System.Windows.Forms.DragEventArgs)
        '!5 Has to be for the selected area.
        DropSingleTecOpt(e, GetSelectedTecArea())
    End Sub
    ''' <summary>
    ''' Overload used by the area grid, where the target is the area row under the pointer rather
    ''' than the selected one.
    ''' </summary>
    Private Sub DropSingleTecOpt(ByVal e As System.Windows.Forms.DragEventArgs, ByVal onArea As SOSTechnologyArea)
        'Get the dropped data, And its type. If the type is SOSTechnologyOption.
        Dim GridRowType As Type = GetType(SOSTechnologyOption)

        ' GetData with the single-option type matches the type tested by the caller before this is
        ' called.
        DropTechnologyOption(DirectCast(e.Data.GetData(GridRowType), SOSTechnologyOption), onArea, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List form of an option drop on the options grid, aimed at the selected area.
    ''' </summary>
    Private Sub DropMultipleTecOpts(ByVal e As System.Windows.Forms.DragEventArgs)
        '!5 Always dropped on the selected area.
        DropMultipleTecOpts(e, GetSelectedTecArea())
    End Sub

    ''' <summary>
    ''' Adds each dragged option to onArea in list order; each add raises its own option events.
    ''' </summary>
    Private Sub DropMultipleTecOpts(ByVal e As System.Windows.Forms.DragEventArgs, ByVal onArea As SOSTechnologyArea)
        'Get the dropped data, And its list type. If the type is
        ' Collection(Of SOSTechnologyOption), get the
        ' IList(Of SOSTechnologyOption) data And assign it To the
        ' ilstTecOpts dropped
        Dim ListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        ' Must use the same LinkedList type the drag sources produce, or the cast gives Nothing.
        Dim ilstTecOpts As Common.Collections.LinkedList(Of SOSTechnologyOption) = _
            CType(e.Data.GetData(ListType), Common.Collections.LinkedList(Of SOSTechnologyOption))

        'Loop through the list, and add each dropped option to the area.
        For Each opt As SOSTechnologyOption In ilstTecOpts
            DropTechnologyOption(opt, onArea, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Drag mode is one flag for the form, with a hand cursor on the grid where Ctrl went down.
    ''' </summary>
    Private Sub EnterDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = True
        forGrid.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Clears the flag and restores the cursor. Called on Ctrl release and after any drop.
    ''' </summary>
    Private Sub ExitDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The single-option type is tested before the list type, so a payload of one option takes the
    ''' single path.
    ''' </summary>
    Private Sub gridTecOpts_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridTecOpts.DragDrop
        Dim ListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        Dim GridRowType As Type = GetType(SOSTechnologyOption)
        If e.Data.GetDataPresent(GridRowType) Then
            DropSingleTecOpt(e)
        ElseIf e.Data.GetDataPresent(ListType) Then
            DropMultipleTecOpts(e)
        End If
        ' Drag mode ends after any drop, even one carrying data this grid ignores.
        ExitDragMode(gridTecOpts)
    End Sub

    ''' <summary>
    ''' The options grid accepts options only, in single or list form, and shows a Move cursor for
    ''' them.
    ''' </summary>
    Private Sub gridTecOpts_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridTecOpts.DragOver
        Dim ListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        Dim GridRowType As Type = GetType(SOSTechnologyOption)

        If e.Data.GetDataPresent(ListType) OrElse _
          e.Data.GetDataPresent(GridRowType) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' One drop target for several payload kinds: areas are copied into the model, and options are
    ''' added to the area row under the pointer.
    ''' </summary>
    Private Sub gridTecAreas_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridTecAreas.DragDrop
        Dim areaListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyArea))
        Dim areaGridRowType As Type = GetType(SOSTechnologyArea)
        Dim optListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        Dim optGridRowType As Type = GetType(SOSTechnologyOption)

        ' Drag coordinates are in screen space, so they are converted to grid client coordinates
        ' before the hit test.
        Dim clientPoint As Point = Me.gridTecAreas.PointToClient(New Point(e.X, e.Y))
        Dim info As C1.Win.C1FlexGrid.HitTestInfo = Me.gridTecAreas.HitTest(clientPoint)
        ' For a fixed row or a point outside the rows, this gives no area, and an option drop then
        ' does nothing.
        Dim areaUnder As SOSTechnologyArea = GetTecArea(info.Row)

        ' Area payloads are tested before option payloads; the position matters only for option
        ' drops.
        If e.Data.GetDataPresent(areaGridRowType) Then
            DropSingleTecArea(e)
        ElseIf e.Data.GetDataPresent(areaListType) Then
            DropMultipleTecAreas(e)
        ElseIf e.Data.GetDataPresent(optGridRowType) Then
            DropSingleTecOpt(e, areaUnder)
        ElseIf e.Data.GetDataPresent(optListType) Then
            DropMultipleTecOpts(e, areaUnder)
        End If
        ' After a drop onto a real area row, that row becomes current, which moves the selection
        ' to the target area.
        If areaUnder IsNot Nothing Then gridTecAreas.Row = info.Row
        ExitDragMode(gridTecAreas)
    End Sub
    ''' <summary>
    ''' Sets the cursor effect: Copy for areas anywhere on the grid, Move for options or variables
    ''' only over an area row, and None for anything else.
    ''' </summary>
    Private Sub gridTecAreas_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridTecAreas.DragOver
        Dim areaListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyArea))
        Dim areaGridRowType As Type = GetType(SOSTechnologyArea)

        Dim optListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyOption))
        Dim optGridRowType As Type = GetType(SOSTechnologyOption)

        Dim varListType As Type = GetType(Common.Collections.LinkedList(Of SOSTechnologyVariable))
        Dim varGridRowType As Type = GetType(SOSTechnologyVariable)

        ' Area drags always show Copy here, which DropTechnologyArea reads as a request to clone.
        If e.Data.GetDataPresent(areaListType) OrElse _
            e.Data.GetDataPresent(areaGridRowType) Then
            e.Effect = DragDropEffects.Copy
        ElseIf e.Data.GetDataPresent(optListType) OrElse _
            e.Data.GetDataPresent(optGridRowType) OrElse _
            e.Data.GetDataPresent(varListType) OrElse _
            e.Data.GetDataPresent(varGridRowType) Then

            ' Same screen-to-client hit test as the drop handler, so the feedback matches where
            ' the drop will land.
            Dim clientPoint As Point = Me.gridTecAreas.PointToClient(New Point(e.X, e.Y))
            Dim info As C1.Win.C1FlexGrid.HitTestInfo = Me.gridTecAreas.HitTest(clientPoint)
            Dim areaUnder As SOSTechnologyArea = GetTecArea(info.Row)
            'Want to be able to drop from both options and variables onto an area to add them...
            e.Effect = If(areaUnder IsNot Nothing, DragDropEffects.Move, DragDropEffects.None)
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Shared key handler: Ctrl starts drag mode in any of the three grids, and Delete in the area
    ''' grid primes the delete progress.
    ''' </summary>
    Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridTecAreas.KeyDown, gridTecOpts.KeyDown, gridTecVars.KeyDown
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        ' KeyDown repeats while Ctrl is held, so EnterDragMode may run several times; it only sets
        ' a flag and a cursor.
        If e.KeyCode = Keys.ControlKey Then
            'If the control key is pressed, then we need to be in drag mode.
            EnterDragMode(grid)
        End If
        ' The count is taken before the grid deletes rows, so the counter knows how many
        ' BeforeDeleteRow events to expect.
        If e.KeyCode = Keys.Delete AndAlso grid Is gridTecAreas Then
            ' Example: deleting three selected areas resets the counter and bar to a total of 3,
            ' and each BeforeDeleteRow then advances both by one.
            Dim selRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(grid, True)
            _opProg.Reset(selRows, 0)
            ResetGeneralProgressBar(selRows, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Only the area grid is wired here. Each row about to be deleted advances the counter set up
    ''' in grid_KeyDown.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTecAreas.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        ' When the last expected row has been counted, the counter and bar are cleared so later
        ' adds see a fresh state.
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' Releasing Ctrl leaves drag mode, so a following click is an ordinary selection again.
    ''' </summary>
    Private Sub grid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridTecAreas.KeyUp, gridTecOpts.KeyUp, gridTecVars.KeyUp
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        If e.KeyCode = Keys.ControlKey Then
            'If the control key is released, then we DON'T need to be in drag mode.
            ExitDragMode(grid)
        End If
    End Sub

    'End of Drag/Drop Code.

    Private Sub gridTecVars_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecVars.MouseDown
        ' In drag mode a mouse press starts a Copy drag of the selected variable rows as a list.
        If _inDragMode Then
            Me.gridTecVars.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSTechnologyVariable)(gridTecVars, True), DragDropEffects.Copy)
        End If
    End Sub

    'Added to enable drag and drop for Options
    Private Sub gridTecOpts_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecOpts.MouseDown
        ' Same as the variables grid: with Ctrl held, the selected options are dragged as a list
        ' with the Copy effect.
        If _inDragMode Then
            Me.gridTecOpts.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSTechnologyOption)(gridTecOpts, True), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Shows tooltips for the three editable grids, using the description table registered for the
    ''' grid under the mouse.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        gridTecVars.MouseMove, gridTecAreas.MouseMove, gridTecOpts.MouseMove
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        ' GRID_ERROR_ICON_WIDTH is passed so the helper can tell the error icon area from the cell
        ' contents.
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, GRID_ERROR_ICON_WIDTH, e, True)
    End Sub

    ''' <summary>
    ''' Before the grid sorts, the current order is captured in a new undo object named after the
    ''' column caption and sort direction.
    ''' </summary>
    Private Sub gridTecOpts_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecOpts.BeforeSort
        ' The data source is the selected area's option list or the empty list. If it does not
        ' support ISortable, no undo is recorded.
        Dim tecOptList As Common.Collections.ISortable(Of SOSTechnologyOption) = TryCast(gridTecOpts.DataSource, Common.Collections.ISortable(Of SOSTechnologyOption))
        'If the binding source has no underlying list, then how can we sort it?
        If tecOptList Is Nothing Then
            'Do nothing.
        Else
            ' Example description: Sort technology option list by "StringID" (Ascending), where
            ' the column caption and the order come from the event.
            _toSortUndo = New Common.Undoing.UndoableSort(Of SOSTechnologyOption)(tecOptList, _
              "Sort technology option list by """ & gridTecOpts.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    ''' <summary>
    ''' Completes the undo that BeforeSort started, by adding the comparer now in effect, and
    ''' records it.
    ''' </summary>
    Private Sub gridTecOpts_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecOpts.AfterSort
        Dim tecOptList As Common.Collections.ISortable(Of SOSTechnologyOption) = TryCast(gridTecOpts.DataSource, Common.Collections.ISortable(Of SOSTechnologyOption))
        'If the binding source has no underlying list, then how can we sort it?
        If tecOptList Is Nothing Then
            'Do nothing.
        Else
            ' Relies on BeforeSort having set _toSortUndo for this same sort.
            _toSortUndo.NewComparer = tecOptList.Comparer()
            UndoStack.Push(_toSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Passed to RebindGrid for the options grid. A sort applied to the list flags the form for an
    ''' error check.
    ''' </summary>
    Private Sub tecOptList_SortApplied(ByVal who As Common.Collections.ISortable(Of SOSTechnologyOption), ByVal args As System.EventArgs)
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Variables counterpart of gridTecOpts_BeforeSort: captures the current order in _tvSortUndo.
    ''' </summary>
    Private Sub gridTecVars_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.BeforeSort
        Dim tecVarList As Common.Collections.ISortable(Of SOSTechnologyVariable) = TryCast(gridTecVars.DataSource, Common.Collections.ISortable(Of SOSTechnologyVariable))
        'If the binding source has no underlying list, then how can we sort it?
        If tecVarList Is Nothing Then
            'Do nothing.
        Else
            ' Description is built the same way as for options, using the variables grid's column
            ' caption.
            _tvSortUndo = New Common.Undoing.UndoableSort(Of SOSTechnologyVariable)(tecVarList, _
              "Sort technology variable list by """ & gridTecVars.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    ''' <summary>
    ''' Completes and pushes _tvSortUndo, which relies on BeforeSort having run first for the same
    ''' sort.
    ''' </summary>
    Private Sub gridTecVars_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.AfterSort
        Dim tecVarList As Common.Collections.ISortable(Of SOSTechnologyVariable) = TryCast(gridTecVars.DataSource, Common.Collections.ISortable(Of SOSTechnologyVariable))
        'If the binding source has no underlying list, then how can we sort it?
        If tecVarList Is Nothing Then
            'Do nothing.
        Else
            _tvSortUndo.NewComparer = tecVarList.Comparer()
            UndoStack.Push(_tvSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Sort callback for the variables list, handed to RebindGrid in OnFormClosed.
    ''' </summary>
    Private Sub tecVarList_SortApplied(ByVal who As Common.Collections.ISortable(Of SOSTechnologyVariable), ByVal args As System.EventArgs)
        Me.NeedsErrorCheck = True
    End Sub
    ''' <summary>
    ''' Sort callback for the areas list; every rebind of the area grid passes it.
    ''' </summary>
    Private Sub areaList_SortApplied(ByVal who As Common.Collections.ISortable(Of SOSTechnologyArea), ByVal args As System.EventArgs)
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Enter validates the count and, if it is valid, runs the Add button logic. Escape puts back
    ''' the last accepted count.
    ''' </summary>
    Private Sub txtNumAreas2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumAreas2Add.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' The validating handler is called by hand with its own CancelEventArgs, so Enter gets
            ' the same check as leaving the box.
            Dim cancel As New System.ComponentModel.CancelEventArgs()
            txtNumAreas2Add_Validating(sender, cancel)
            ' An invalid count has already shown its error dialog inside txt_Validating, so no
            ' areas are added.
            If Not cancel.Cancel Then
                btnAddTecArea_Click(sender, e)
            End If
            ' Marking Enter as handled keeps the key from being processed further by the text box.
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            ' Restores the text from _numArea2Add, which holds only values that passed validation.
            txtNumAreas2Add.Text = _numArea2Add.ToString()
        End If
        'Do nothing with the rest.
    End Sub

    ''' <summary>
    ''' Passes the field ByRef, so a valid entry is written straight into _numArea2Add.
    ''' </summary>
    Private Sub txtNumAreas2Add_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumAreas2Add.Validating
        txt_Validating(CType(sender, TextBox), e, _numArea2Add)
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000. "12" sets toUpdate to 12, while "0", "5001" and "abc"
    ''' cancel the change and show the reason.
    ''' </summary>
    Private Sub txt_Validating(ByVal sender As TextBox, ByVal e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Integer)
        Dim newVal As Integer = 0
        ' On a failed parse newVal is 0, and the error dialog receives wasParsed = False to
        ' explain the failure.
        Dim wasParsed As Boolean = Int32.TryParse(sender.Text, newVal)
        ' Cancelling the Validating event keeps focus in the text box until a valid value is
        ' entered.
        e.Cancel = (Not wasParsed) OrElse newVal < 1 OrElse newVal > 5000
        If Not e.Cancel Then
            toUpdate = newVal
        Else
            DisplayAddCountFieldErrorReasons(newVal, wasParsed, 5000, MMPropChangeCanceled)
        End If
    End Sub

    ''' <summary>
    ''' Shows the selected area's own findings, including the summary entry for its options, in the
    ''' shared messages dialog.
    ''' </summary>
    Private Sub cmsItemAreaShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemAreaShowAllMsgs.Click
        Dim tecArea As SOSTechnologyArea = GetSelectedTecArea()
        If tecArea Is Nothing Then Exit Sub
        ' The header is set on the shared dialog before each show, since the option and variable
        ' menus reuse it.
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & tecArea.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(tecArea))
    End Sub

    ''' <summary>
    ''' Deletes the selected areas from the model. When any were removed, the selection handler is
    ''' run so the dependent panels and buttons follow the new selection.
    ''' </summary>
    Private Sub btnDelTecAreas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelTecAreas.Click, cmsItemDelArea.Click
        ' DeleteSelectedItems returns how many items it removed. A result of zero leaves the
        ' panels unchanged.
        If DeleteSelectedItems(Of SOSTechnologyArea)(gridTecAreas, mySOS.TechnologyAreas, False) > 0 Then
            gridTecAreas_SelChange(gridTecAreas, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region "Options Grid Action Code"

    ''' <summary>
    ''' Shows all messages for the single selected option; with no single option selected, nothing
    ''' happens.
    ''' </summary>
    Private Sub cmsItemOptShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemOptShowAllMsgs.Click
        Dim tecOpt As SOSTechnologyOption = GetSelectedTecOpt()
        If tecOpt Is Nothing Then Exit Sub
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & tecOpt.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(tecOpt))
    End Sub

#End Region

#Region "Variables Grid Action Code"

    ''' <summary>
    ''' Same as the option menu, but for the single selected variable.
    ''' </summary>
    Private Sub cmsItemVarShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVarShowAllMsgs.Click
        Dim tecVar As SOSTechnologyVariable = GetSelectedTecVar()
        If tecVar Is Nothing Then Exit Sub
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & tecVar.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(tecVar))
    End Sub

#End Region

    ''' <summary>
    ''' The button and its context-menu item share one path into MoveSelectedOptsToCurrArea.
    ''' </summary>
    Private Sub btnOptsAddToCurrArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptsAddToCurrArea.Click, cmsItemAddOptsToCurrArea.Click
        MoveSelectedOptsToCurrArea()
    End Sub

    ''' <summary>
    ''' Sets up the area menu each time it opens: enabled states and counted labels follow the
    ''' current selection and the add count.
    ''' </summary>
    Private Sub cmsAreas_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmsAreas.Opening
        ' Counts all selected rows, not just a single one, to build the plural labels.
        Dim selRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas, False)
        cmsItemDelArea.Enabled = (selRows > 0)
        cmsItemCopyArea.Enabled = (selRows > 0)
        cmsItemAreaCopyWithHead.Enabled = gridTecAreas.Rows.Count > gridTecAreas.Rows.Fixed
        cmsItemAreaCopyWithoutHead.Enabled = gridTecAreas.Rows.Count > gridTecAreas.Rows.Fixed
        ' Pluralized labels. One row gives "Delete Area", three give "Delete Areas (3)", and zero
        ' gives "Delete Areas (0)" with the item disabled.
        cmsItemDelArea.Text = "Delete Area"
        If selRows <> 1 Then cmsItemDelArea.Text &= "s (" & selRows & ")"
        cmsItemCopyArea.Text = "Copy Area"
        If selRows <> 1 Then cmsItemCopyArea.Text &= "s (" & selRows & ")"
        gridTecAreas.Focus()
        cmsItemAddArea.Text = "Add Area"
        ' The add label uses the validated _numArea2Add. For example, 4 gives "Add Areas (4)".
        If _numArea2Add <> 1 Then cmsItemAddArea.Text &= "s (" & _numArea2Add & ")"

        ' Show All needs exactly one selected area and is enabled only when testing that area
        ' finds something.
        Dim oneArea As SOSTechnologyArea = GetSelectedTecArea()
        With cmsItemAreaShowAllMsgs
            ' Runs the full area test each time the menu opens, so the enabled state reflects
            ' current data.
            .Enabled = (oneArea IsNot Nothing) AndAlso (MySOSDataTester.Test(oneArea).IsEmpty = False)
            .Text = "Show All"
            If oneArea IsNot Nothing Then
                .Text &= " """ & oneArea.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Options-menu setup, like cmsAreas_Opening, with a "from Area" suffix since removing an
    ''' option only takes it out of the selected area.
    ''' </summary>
    Private Sub cmsOpts_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmsOpts.Opening
        Dim selRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecOpts, False)
        cmsItemRemOpt.Enabled = (selRows > 0)
        cmsItemOptCopyWithHead.Enabled = gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed
        cmsItemOptCopyWithoutHead.Enabled = gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed
        cmsItemRemOpt.Text = "Remove Option"
        ' Example label: two selected rows give "Remove Options (2) from Area".
        If selRows <> 1 Then cmsItemRemOpt.Text &= "s (" & selRows & ")"
        cmsItemRemOpt.Text &= " from Area"

        Dim oneOpt As SOSTechnologyOption = GetSelectedTecOpt()
        With cmsItemOptShowAllMsgs
            ' Enabled only for a single selected option whose test finds something.
            .Enabled = (oneOpt IsNot Nothing) AndAlso (MySOSDataTester.Test(oneOpt).IsEmpty = False)
            .Text = "Show All"
            If oneOpt IsNot Nothing Then
                .Text &= " """ & oneOpt.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Variables-menu setup, parallel to the options menu.
    ''' </summary>
    Private Sub cmsVars_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmsVars.Opening
        Dim selRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecVars, False)
        cmsItemRemVar.Enabled = (selRows > 0)
        cmsItemVarCopyWithHead.Enabled = gridTecVars.Rows.Count > gridTecVars.Rows.Fixed
        cmsItemVarCopyWithoutHead.Enabled = gridTecVars.Rows.Count > gridTecVars.Rows.Fixed
        cmsItemRemVar.Text = "Remove Variable"
        If selRows <> 1 Then cmsItemRemVar.Text &= "s (" & selRows & ")"
        cmsItemRemVar.Text &= " from Area"

        Dim oneVar As SOSTechnologyVariable = GetSelectedTecVar()
        With cmsItemVarShowAllMsgs
            ' Enabled only for a single selected variable whose test finds something.
            .Enabled = (oneVar IsNot Nothing) AndAlso (MySOSDataTester.Test(oneVar).IsEmpty = False)
            .Text = "Show All"
            If oneVar IsNot Nothing Then
                .Text &= " """ & oneVar.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Opening the menu is canceled when no available option is selected, since its actions need a
    ''' selection.
    ''' </summary>
    Private Sub cmsAvailOpts_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsAvailOpts.Opening
        e.Cancel = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailOpts, False) = 0)
    End Sub

    ''' <summary>
    ''' Same rule for the available variables menu.
    ''' </summary>
    Private Sub cmsAvailVars_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsAvailVars.Opening
        e.Cancel = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailVars, False) = 0)

    End Sub

    ''' <summary>
    ''' Double-clicking moves the selected available options into the selected area.
    ''' </summary>
    Private Sub gridAvailOpts_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailOpts.MouseDoubleClick
        MoveSelectedOptsToCurrArea()
    End Sub

    'Handles dragging options from the Availables.
    Private Sub gridAvailOpts_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailOpts.MouseDown
        ' Any mouse press starts a Move drag of the selected available options, without needing
        ' drag mode; the area grid and options grid accept it.
        Me.gridAvailOpts.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSTechnologyOption)(gridAvailOpts, True), DragDropEffects.Move)
    End Sub

    'Handles dragging variables from the Availables.
    Private Sub gridAvailVars_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailVars.MouseDown
        ' Variables are dragged the same way, with a Move effect, and the area grid's DragOver
        ' accepts that payload over an area row.
        Me.gridAvailVars.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSTechnologyVariable)(gridAvailVars, True), DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Leaving any of the listing grids clears the area highlighting set by availGrid_MouseMove.
    ''' </summary>
    Private Sub availGrid_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        gridAvailVars.MouseLeave, gridAvailOpts.MouseLeave, gridAllOpts.MouseLeave, gridAllVars.MouseLeave
        UnhighlightAllAreas()
    End Sub

    ''' <summary>
    ''' While hovering an item in the available or all grids, each area row that contains that item
    ''' gets the "Containing" style and the other area rows get the normal style.
    ''' </summary>
    Private Sub availGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        gridAvailVars.MouseMove, gridAvailOpts.MouseMove, gridAllOpts.MouseMove, gridAllVars.MouseMove
        ' One handler serves four grids, so rows are read from the sender.
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        'Get the row at this point.
        Dim hitInfo As C1.Win.C1FlexGrid.HitTestInfo = grid.HitTest()
        'Make sure the hitinfo is within the correct region.
        If hitInfo.Row < grid.Rows.Fixed OrElse hitInfo.Row >= grid.Rows.Count Then
            'Make sure no areas are highlighted at all.
            UnhighlightAllAreas()
            ' Over a header row or below the last row, nothing is highlighted.
            Exit Sub
        End If
        ' The item is read as a generic entity so options and variables can share this code
        ' through their GUIDs.
        Dim item As Common.Entities.IEntity = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Common.Entities.IEntity)(grid, hitInfo.Row)
        If item Is Nothing Then
            'Make sure no areas are highlighted at all.
            UnhighlightAllAreas()
            Exit Sub
        End If
        ' All area rows are updated on each move, so highlighting from the previous hover is
        ' always replaced.
        With Me.gridTecAreas.Rows
            Dim areaIndex As Integer
            ' Loops over grid row numbers from the first data row; GetTecArea maps each one to its
            ' bound area.
            For areaIndex = .Fixed To .Count - 1
                'See if the current area contains the item or not.
                Dim area As SOSTechnologyArea = GetTecArea(areaIndex)
                Dim optionPresent As Boolean = False
                ' The containment test is by the item's GUID key in the area's option collection.
                If area IsNot Nothing AndAlso area.Options.ContainsKey(item.GUID) OrElse optionPresent Then
                    'Highlight the row and unhighlight all others.
                    .Item(areaIndex).Style = Me.gridTecAreas.Styles.Item("Containing")
                    'Could exit here if an unconditional exit is stated, but for there not to be, it is necessary to unhighlight all others.
                Else
                    .Item(areaIndex).Style = Me.gridTecAreas.Styles.Normal
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets every data row of the area grid back to the normal style; header rows are left alone.
    ''' </summary>
    Private Sub UnhighlightAllAreas()
        With Me.gridTecAreas.Rows
            Dim areaIndex As Integer
            For areaIndex = .Fixed To .Count - 1
                .Item(areaIndex).Style = Me.gridTecAreas.Styles.Normal
            Next
        End With
    End Sub

    ''' <summary>
    ''' Keeps the move-options button in step with the available-options selection.
    ''' </summary>
    Private Sub gridAvailOpts_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAvailOpts.SelChange
        ManageMoveSelectedAvailOptsButton()
    End Sub
    ''' <summary>
    ''' Keeps the move-variables button in step with the available-variables selection.
    ''' </summary>
    Private Sub gridAvailVars_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAvailVars.SelChange
        ManageMoveSelectedAvailVarsButton()
    End Sub

    ''' <summary>
    ''' Removes the selected options from the selected area only; the options stay in the model.
    ''' </summary>
    Private Sub cmsItemRemOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRemOpt.Click
        Dim curTecArea As SOSTechnologyArea = GetSelectedTecArea()
        If curTecArea IsNot Nothing Then
            ' With no single area selected, the removal is skipped.
            DeleteSelectedItems(Of SOSTechnologyOption)(gridTecOpts, curTecArea.SOSOptions, False)
        End If
    End Sub

    ''' <summary>
    ''' Adds the selected available options to the selected area, sharing one undo pack across all
    ''' the adds.
    ''' </summary>
    Private Sub MoveSelectedOptsToCurrArea()
        Dim curArea As SOSTechnologyArea = GetSelectedTecArea()
        If curArea Is Nothing Then
            Exit Sub
        End If

        ' Taken from the available grid, which lists only options this area may take under the
        ' exclusivity rules.
        Dim selOpts As Common.Collections.IReadOnlyCollection(Of SOSTechnologyOption) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSTechnologyOption)(gridAvailOpts, True)
        ' Without a selection the method stops before creating an undo pack, so no empty undo step
        ' is made.
        If selOpts.Count = 0 Then Exit Sub
        ' The description names the count and the area, for example "Add 3 selected options into"
        ' followed by the area's type and ID string. Sequential behavior applies to the grouped
        ' steps.
        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Add " & selOpts.Count & " selected options into " & curArea.GetTypeAndIDString(), Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
        ' Each Add raises AddedOption, which rebuilds the available list, so the loop uses the
        ' separate collection taken from the grid earlier.
        For Each opt As SOSTechnologyOption In selOpts
            curArea.SOSOptions.Add(opt, undoPack)
        Next
    End Sub

    ''' <summary>
    ''' Copies the options grid to the clipboard with headers; the next handler copies the data
    ''' alone.
    ''' </summary>
    Private Sub cmsItemOptCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemOptCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemOptCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemOptCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Same pair of copy modes for the variables grid.
    ''' </summary>
    Private Sub cmsItemVarCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemVarCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Same pair of copy modes for the area grid. The menu enables them only when the grid has data
    ''' rows.
    ''' </summary>
    Private Sub cmsItemAreaCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemAreaCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecAreas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemAreaCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemAreaCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecAreas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Duplicates the selected areas through the same path as a dropped area, so naming, reference
    ''' resolution and undo work the same way as for drops.
    ''' </summary>
    Private Sub cmsItemCopyArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyArea.Click
        DuplicateItems(Of SOSTechnologyArea)(gridTecAreas, AddressOf DropTechnologyArea)
    End Sub

End Class
