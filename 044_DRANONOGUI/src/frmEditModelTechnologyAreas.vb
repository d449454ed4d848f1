Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SplitContainer
Imports System.ComponentModel
Imports DRANONO

Imports DRANONO.GUI.Controls

Public Class frmEditModelTechnologyAreas
    Inherits TMOModelForm

#Region "Fields/Constants"
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), , , , 250, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), , , , 250, True, False, "Addition Failed")

    ''' <summary>
    ''' These shared empty lists are placeholders bound to grids that have no real data. They are
    ''' shared by every form instance, so nothing may be added to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TECH_AREA_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ModelTechnologyArea)
    Private Shared ReadOnly EMPTY_TECH_OPT_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ModelTechnologyOption)
    Private Shared ReadOnly EMPTY_TECH_VAR_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ModelTechnologyVariable)

    ''' <summary>
    ''' Keys are grid column names; values are tooltip texts.
    ''' </summary>
    Private Shared ReadOnly VARIABLE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly OPTION_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly AREA_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Kept between 1 and 5000 by txt_Validating.
    ''' </summary>
    Private _numArea2Add As Integer = 1
    ''' <summary>
    ''' True only while Ctrl is held down over one of the three editable grids.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' This holds the undo object between BeforeSort and AfterSort of a single sort.
    ''' </summary>
    Private _toSortUndo As Common.Undoing.UndoableSort(Of ModelTechnologyOption)
    Private _tvSortUndo As Common.Undoing.UndoableSort(Of ModelTechnologyVariable)

    ''' <summary>
    ''' This counts progress for batch add and delete. While it is not done, newly added areas are
    ''' not auto-selected.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore
    
    ''' <summary>
    ''' The rows shown by gridAvailOpts, rebuilt by ReloadAvailTecOptsGrid.
    ''' </summary>
    Private ReadOnly _availOpts As New BindingList(Of ModelTechnologyOption)
    Private ReadOnly _availVars As New BindingList(Of ModelTechnologyVariable)
#End Region

#Region ".ctor"
    ''' <summary>
    ''' The description tables are built once for the type and shared by all instances.
    ''' </summary>
    Shared Sub New()
        OPTION_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(4) From { _
            {"StringID", "The name of the technology option."}, _
            {"IsSelected", "Whether or not this technology option is selected for inclusion in any solutions generated."}}

        VARIABLE_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(2) From { _
            {"StringID", "The name of the technology suboption."}}

        AREA_PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(3) From { _
            {"StringID", "The name of the technology area."}, _
            {"IsExclusive", "Whether or not this area is allowed to share technology options with other areas."}, _
            {"Notes", "Any user supplied notes associated with the technology area."}}
    End Sub

    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal model As Model, ByVal parent As Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub
#End Region

#Region "DataBinding/Properties"
    Public Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            _availOpts.Clear()
            _availVars.Clear()

            'Clear out the grids first so we don't hold on to the wrong references
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecAreas, EMPTY_TECH_AREA_SRC, EMPTY_TECH_AREA_SRC, AddressOf areaList_SortApplied)

            'Remove our event handlers
            RemoveAllTecAreaListeners()

            'Assign the properties
            MyBase.Model = value

            'Then set our grid data sources back
            RebindTecOptsGrid()
            RebindTecAreasGrid()

            gridAvailOpts.DataSource = _availOpts
            gridAvailVars.DataSource = _availVars

            ' The All Options grid always shows the model's selected local options, whichever area
            ' is selected.
            gridAllOpts.DataSource = myModel.SelectedLocalTechnologyOptions

            ManageDeleteAreasButton() 'Make sure the "delete x areas" button is set up properly
            ManageMoveSelectedAvailOptsButton()
            ManageMoveSelectedAvailVarsButton()
            ManageOptionAndVariableGrids()
        End Set
    End Property

    ''' <summary>
    ''' Shared, so a model can be tested without opening this form.
    ''' </summary>
    Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function
#End Region

#Region "Methods"
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' The fixed columns are resized before the row error indicators are updated.
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecAreas)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecOpts)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridTecVars)

        ' Row-level results are merged into the same log the base class returned.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecAreas)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecOpts)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTecVars)
    End Sub
#End Region

#Region "Event Handlers"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Tooltips in grid_MouseMove look up this table by grid. It is filled only for these three
        ' grids, and only those three raise that handler.
        _propDescs(gridTecOpts) = OPTION_PROP_DESCS
        _propDescs(gridTecVars) = VARIABLE_PROP_DESCS
        _propDescs(gridTecAreas) = AREA_PROP_DESCS

        'General init here
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecOpts)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecVars)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecAreas)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailOpts)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAvailVars)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAllOpts)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridAllVars)

        AddHandler gridTecAreas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridTecOpts.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridTecVars.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes


        'Rebind our grids just in case something happened between formload
        '  and the initial show
        RebindTecOptsGrid()
        RebindTecAreasGrid()

        gridAvailOpts.DataSource = _availOpts
        gridAvailVars.DataSource = _availVars

        gridAllOpts.DataSource = myModel.SelectedLocalTechnologyOptions

        'Make sure the textbox is set correctly
        txtNumAreas2Add.Text = _numArea2Add.ToString

        'Register grids for trimming on paste
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecOpts)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecVars)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridTecAreas)

        ManageDeleteAreasButton() 'Make sure the "delete x areas" button is set up properly
        ManageMoveSelectedAvailOptsButton()
        ManageMoveSelectedAvailVarsButton()
        ManageOptionAndVariableGrids()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The grids are emptied before closing, so they no longer hold the model's lists.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecOpts, EMPTY_TECH_OPT_SRC, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecAreas, EMPTY_TECH_AREA_SRC, EMPTY_TECH_AREA_SRC, AddressOf areaList_SortApplied)

        ' Listeners are removed before the base close runs.
        RemoveAllTecAreaListeners()
        MyBase.OnFormClosed(e)
    End Sub
#End Region

#Region "Helper Methods"
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ModelTechnologyAreasInput.html"
        End Get
    End Property

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()
        ' Per-area listeners cover the areas already present. Areas added later get theirs in
        ' myModel_AddedTechnologyArea.
        If (myModel IsNot Nothing) Then
            AddAllTecAreaListeners()
            'Need to add list change events for when technology areas are moved in the list
            AddListChangeEvents(myModel, "TechnologyArea", False, False, False, True, True, True, False, False, False)
        End If
    End Sub

    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()
        If (myModel IsNot Nothing) Then
            RemoveAllTecAreaListeners()
            'Need to remove list change events for when technology areas are moved in the list
            RemoveListChangeEvents(myModel, "TechnologyArea", False, False, False, True, True, True, False, False, False)
        End If
    End Sub
#End Region

#Region "Other Methods"
    ''' <summary>
    ''' Simple method to rebind the current tech opts grid to a valid data source.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebindTecOptsGrid()
        Dim tecArea As ModelTechnologyArea = GetSelectedTecArea()
        Dim src As Common.Collections.IList(Of ModelTechnologyOption) = EMPTY_TECH_OPT_SRC

        ' With no single area selected, the option grid shows the empty placeholder.
        If tecArea IsNot Nothing Then
            src = tecArea.ModelOptions
        End If

        'Then assign it here
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecOpts, src, EMPTY_TECH_OPT_SRC, AddressOf tecOptList_SortApplied)
    End Sub

    ''' <summary>
    ''' Simple method to rebind the current tech areas grid to a valid data source.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebindTecAreasGrid()
        ' The area grid always shows the model's area list in its current order.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridTecAreas, myModel.TechnologyAreas, EMPTY_TECH_AREA_SRC, AddressOf areaList_SortApplied)
    End Sub

    ''' <summary>
    ''' Disable dragging of a row from the technology area grid, but move the area with the
    ''' given StringID to the new position.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecAreas_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridTecAreas.BeforeDragRow
        'We handle locally
        e.Cancel = True

        Dim top As Integer = gridTecAreas.Rows.Fixed

        'Get the 0-based index by adjusting for the fixed top
        Dim srcIndex As Integer = e.Row - top
        Dim dstIndex As Integer = e.Position - top

        'Move in the model
        myModel.TechnologyAreas.Move(srcIndex, dstIndex)
    End Sub

    ''' <summary>
    ''' Disable dragging of a row from the technology option grid, but move the option in the
    ''' selected area to the new position.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecOpts_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridTecOpts.BeforeDragRow
        'We handle locally
        e.Cancel = True

        'Get the selected area
        Dim area As ModelTechnologyArea = GetSelectedTecArea()

        ' With no single area selected there is no list to reorder, so the drag is only cancelled.
        If area IsNot Nothing Then
            Dim top As Integer = gridTecOpts.Rows.Fixed

            'Get the 0-based index by adjusting for the fixed top
            Dim srcIndex As Integer = e.Row - top
            Dim dstIndex As Integer = e.Position - top

            'Move in the model
            area.ModelOptions.Move(srcIndex, dstIndex)
        End If
    End Sub

    ''' <summary>
    ''' Called before a row is dragged in the technology variables grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecVars_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridTecVars.BeforeDragRow
    End Sub

    Private Sub AddAllTecAreaListeners()
        For Each tecArea As ModelTechnologyArea In myModel.TechnologyAreas
            AddTecAreaListeners(tecArea)
        Next
    End Sub

    Private Sub AddTecAreaListeners(ByVal tecArea As ModelTechnologyArea)
        ' A null area is ignored, so callers can pass event items without checking.
        If tecArea Is Nothing Then Exit Sub

        AddAllValueChangeEvents(tecArea, "StringID", "Notes", "IsExclusive")

        AddAllListChangeEvents(tecArea, "Option")

        ' Listeners go on every option of the area, matching RemoveTecAreaListeners, which takes
        ' them off again.
        For Each tecOpt As ModelTechnologyOption In tecArea.Options
            AddTecOptListeners(tecOpt)
        Next
    End Sub

    Private Sub RemoveAllTecAreaListeners()
        For Each tecArea As ModelTechnologyArea In myModel.TechnologyAreas
            RemoveTecAreaListeners(tecArea)
        Next
    End Sub

    ''' <summary>
    ''' This must mirror AddTecAreaListeners property by property, or handlers stay attached to
    ''' removed areas.
    ''' </summary>
    Private Sub RemoveTecAreaListeners(ByVal tecArea As ModelTechnologyArea)
        If tecArea Is Nothing Then Exit Sub

        RemoveAllValueChangeEvents(tecArea, "StringID", "Notes", "IsExclusive")

        RemoveAllListChangeEvents(tecArea, "Option")

        For Each tecOpt As ModelTechnologyOption In tecArea.Options
            RemoveTecOptListeners(tecOpt)
        Next
    End Sub

    Private Sub tecArea_ChangedIsExclusive(ByVal sender As TechnologyArea, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        ' Changing exclusivity changes which options other areas may take, so the available list
        ' is rebuilt.
        ReloadAvailTecOptsGrid()
    End Sub

    Private Sub AddTecOptListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt Is Nothing Then Exit Sub

        AddAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSelected")
    End Sub

    Private Sub RemoveTecOptListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt Is Nothing Then Exit Sub

        RemoveAllValueChangeEvents(tecOpt, "StringID", "Notes", "IsSelected")
    End Sub

    Private Sub AddTecVarListeners(ByVal tecVar As ModelTechnologyVariable)
        If tecVar Is Nothing Then Exit Sub

        AddAllValueChangeEvents(tecVar, "StringID", "Notes", "IsSelected")
    End Sub

    Private Sub RemoveTecVarListeners(ByVal tecVar As ModelTechnologyVariable)
        If tecVar Is Nothing Then Exit Sub

        RemoveAllValueChangeEvents(tecVar, "StringID", "Notes", "IsSelected")
    End Sub

    Private Function GetSelectedTecArea() As ModelTechnologyArea
        With gridTecAreas
            ' A RowSel inside the fixed header rows means no data row is selected.
            If .RowSel < .Rows.Fixed Then Return Nothing 'If the current selected row is not valid, we do not have a valid area selected

            ' With several rows selected this returns Nothing. Every action on the "current area"
            ' is then disabled or skipped.
            If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas) <> 1 Then Return Nothing  'if more than one row is selected, return nothing

            Return GetTecArea(.RowSel) 'Otherwise, return the area from that row
        End With
    End Function

    Private Function GetSelectedTecOpt() As ModelTechnologyOption
        With gridTecOpts
            If .RowSel < .Rows.Fixed Then Return Nothing 'If the current selected row is not valid, we do not have a valid option selected

            If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecOpts) <> 1 Then Return Nothing  'if more than one row is selected, return nothing

            Return GetTecOpt(.RowSel) 'Otherwise, return the option from that row
        End With
    End Function

    Private Function GetSelectedTecVar() As ModelTechnologyVariable
        With gridTecVars
            If .RowSel < .Rows.Fixed Then Return Nothing 'If the current selected row is not valid, we do not have a valid variable selected

            If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecVars) <> 1 Then Return Nothing  'if more than one row is selected, return nothing

            Return GetTecVar(.RowSel) 'Otherwise, return the variable from that row
        End With
    End Function

    Private Function GetTecVar(ByVal row As Integer) As ModelTechnologyVariable
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelTechnologyVariable)(gridTecVars, row)
    End Function

    Private Function GetTecOpt(ByVal row As Integer) As ModelTechnologyOption
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelTechnologyOption)(gridTecOpts, row)
    End Function

    Private Function GetTecArea(ByVal row As Integer) As ModelTechnologyArea
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelTechnologyArea)(gridTecAreas, row)
    End Function

    'updates the row error icons for all rows in the flexgrids
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridTecAreas, Function(r As ModelTechnologyArea) MyModelDataTester.Test(r)))
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridTecOpts, Function(r As ModelTechnologyOption) MyModelDataTester.Test(r)))
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridTecVars, Function(r As ModelTechnologyVariable) MyModelDataTester.Test(r)))

        Return errLog
    End Function

    Private Sub grid_GridError(ByVal sender As Object, ByVal e As GridErrorEventArgs) Handles _
        gridTecOpts.GridError, gridTecAreas.GridError, gridTecVars.GridError
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub myModel_ChangedUseTechnologyOptions(ByVal who As Model, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myModel.ChangedUseTechnologyOptions
        ManageOptionAndVariableGrids()
    End Sub

    Private Sub myModel_AddedTechnologyArea(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyArea)) Handles myModel.AddedTechnologyArea
        AddTecAreaListeners(args.Item)

        ' The selection jumps to the new area's name cell only when _opProg is not tracking a
        ' counted operation. This keeps a batch add from repositioning the grid for each
        ' intermediate row.
        If _opProg.IsDone Then
            gridTecAreas.Row = gridTecAreas.Rows.Fixed + args.Index
            gridTecAreas.Col = gridTecAreas.Cols("StringID").Index
        End If

        ' Adding or removing an area passes True as the last flag. The option and sort handlers
        ' below pass False there.
        Me.NeedsChecks(False, True, True, True) = True
        ' Every model list change is pushed here as it happens, so undo order follows event order.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myModel_AddTechnologyAreaCanceled(ByVal who As Model, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyArea)) Handles myModel.AddTechnologyAreaCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub myModel_RemovedTechnologyArea(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyArea)) Handles myModel.RemovedTechnologyArea
        RemoveTecAreaListeners(args.Item)
        Me.NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myModel_RemoveTechnologyAreaCanceled(ByVal who As Model, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyArea)) Handles myModel.RemoveTechnologyAreaCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        ' The grid may already have dropped the row itself (AllowDelete is on). Rebinding reloads
        ' the areas the model kept, and their error icons are refreshed.
        RebindTecAreasGrid()
        C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridTecAreas, Function(r As ModelTechnologyArea) MyModelDataTester.Test(r))
    End Sub

    Private Sub myModel_ChangedTechnologyOptions(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles _
        myModel.AddedTechnologyOption, myModel.RemovedTechnologyOption
        ' Both the available and the All Options lists derive from the model's option set.
        ReloadAvailTecOptsGrid()
        ReloadAllTecOptsGrid()
    End Sub

    Private Sub gridTecAreas_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridTecAreas.SelChange
        RebindTecOptsGrid()
        ReloadAvailTecOptsGrid()

        Dim area As ModelTechnologyArea = GetSelectedTecArea()
        ' Example caption: Options of "Area 1". With no single area selected, it is just
        ' "Options".
        Dim suffix As String = If(area Is Nothing, String.Empty, " of """ & area.StringID & """")

        cspOptions.Text = "Options" & suffix
        cspVariables.Text = "Variables" & suffix

        ManageDeleteAreasButton()
        ManageMoveSelectedAvailOptsButton()
        ManageMoveSelectedAvailVarsButton()

        ' A selection change marks the form for a fresh error check.
        Me.NeedsErrorCheck = True
    End Sub

    Private Sub ManageOptionAndVariableGrids()
        ' When the model does not use technology options, both the options panel and the
        ' available-options dock are hidden.
        If Not myModel.UseTechnologyOptions Then
            cdtAvailOpts.Visible = False
            cspOptions.Visible = False
        Else
            cdtAvailOpts.Visible = True
            cspOptions.Visible = True
        End If
    End Sub

    Private Function ManageMoveSelectedAvailOptsButton() As Boolean
        ' Requires exactly one selected area and at least one selected available option.
        btnOptsAddToCurrArea.Enabled = GetSelectedTecArea() IsNot Nothing AndAlso C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailOpts) > 0
        Return btnOptsAddToCurrArea.Enabled
    End Function

    Private Function ManageMoveSelectedAvailVarsButton() As Boolean
        btnVarsAddToCurrArea.Enabled = GetSelectedTecArea() IsNot Nothing AndAlso C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailVars) > 0
        Return btnVarsAddToCurrArea.Enabled
    End Function

    ''' <summary>
    ''' Fills the available options grid with the options that can still be added to the selected area.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReloadAvailTecOptsGrid()
        gridAvailOpts.BeginUpdate()
        Try
            ' Clearing first means a stale list never survives a change of area or exclusivity.
            _availOpts.Clear()

            Dim tecArea As ModelTechnologyArea = GetSelectedTecArea()
            ' With no single area selected, the list stays empty after the Clear above. Returning
            ' inside Try still runs the Finally, so EndUpdate always pairs with BeginUpdate.
            If tecArea Is Nothing Then Return

            Dim localOpts As Common.Collections.IReadOnlyKeyedCollection(Of Guid, ModelTechnologyOption) = myModel.LocalTechnologyOptions
            Dim areas As Common.Collections.IReadOnlyKeyedCollection(Of Guid, ModelTechnologyArea) = myModel.TechnologyAreas
            Dim isExclusive As Boolean = tecArea.IsExclusive

            ' An option is offered only if no other area blocks it. A blocking area holds the
            ' option and either it or the selected area is exclusive. For example, if exclusive
            ' area A holds X, X is not offered for non-exclusive area B. If B itself is exclusive,
            ' any option held by any other area is hidden.
            For Each tecOpt As ModelTechnologyOption In localOpts
                If Not tecArea.Options.Contains(tecOpt) Then
                    Dim available As Boolean = True

                    'An option used by an exclusive area (or any area, if this one is exclusive) is not available
                    For Each otherArea As ModelTechnologyArea In areas
                        ' The selected area is skipped, because its own options were already
                        ' excluded by the Contains check above.
                        If otherArea IsNot tecArea Then
                            If otherArea.IsExclusive OrElse isExclusive Then
                                If otherArea.Options.Contains(tecOpt) Then
                                    available = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    If available Then
                        _availOpts.Add(tecOpt)
                    End If
                End If
            Next
        Finally
            gridAvailOpts.EndUpdate()
        End Try
    End Sub

    Private Sub ReloadAllTecOptsGrid()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ModelTechnologyOption)(gridAllOpts, CType(myModel.SelectedLocalTechnologyOptions, Common.Collections.IList(Of ModelTechnologyOption)), EMPTY_TECH_OPT_SRC, Nothing)
    End Sub

    Private Function ManageDeleteAreasButton() As Boolean
        ' Enabled whenever at least one area row is selected.
        btnDelTecAreas.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas) > 0
        Return btnDelTecAreas.Enabled
    End Function

    Private Sub tecArea_AddedOption(ByVal who As ModelTechnologyArea, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
        AddTecOptListeners(args.Item)
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)

        ' The available list depends on the selected area's own options, so only that area's
        ' changes require a reload.
        If who Is GetSelectedTecArea() Then
            ReloadAvailTecOptsGrid()
        End If
    End Sub

    Private Sub tecArea_AddOptionCanceled(ByVal who As ModelTechnologyArea, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub tecArea_RemovedOption(ByVal who As ModelTechnologyArea, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
        RemoveTecOptListeners(args.Item)
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)

        If who Is GetSelectedTecArea() Then
            ReloadAvailTecOptsGrid()
        End If
    End Sub

    Private Sub tecArea_RemoveOptionCanceled(ByVal who As ModelTechnologyArea, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption))
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        ' The options grid is rebuilt only when it shows the area whose removal was refused.
        If who Is GetSelectedTecArea() Then
            RebindTecOptsGrid()
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridTecOpts, Function(r As ModelTechnologyOption) MyModelDataTester.Test(r))
        End If
    End Sub

    Private Sub btnAddTecArea_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddTecArea.Click, cmsItemAddArea.Click
        Dim areas As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ModelTechnologyArea) = myModel.TechnologyAreas
        Dim lastName As String = "Area"

        ' The form is disabled and the progress counter armed for the whole batch of adds.
        SetEnabled(False)
        _opProg.Reset(_numArea2Add)
        ResetGeneralProgressBar(_numArea2Add, 0, 0, True, 0, "Adding")

        ' One BeginUpdate and EndUpdate around the loop repaints the grid once rather than per
        ' added area.
        gridTecAreas.BeginUpdate()
        For i As Integer = 1 To _numArea2Add
            ' The counter is advanced before each Add, so myModel_AddedTechnologyArea sees the
            ' batch in progress.
            _opProg.Current += 1

            ' Each name is generated from the previous new name, so consecutive areas get
            ' increasing temporary names instead of all starting from "Area".
            Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologyArea)(lastName, 1, areas, False, False)
            areas.Add(New ModelTechnologyArea(myModel, newName))
            lastName = newName

            sspbProgress.Value = i
        Next
        gridTecAreas.EndUpdate()

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        ' Resetting to zero lets later single adds select their new row again.
        _opProg.Reset(0)
        SetEnabled(True)

        gridTecAreas.Focus()
    End Sub

    Private Class MyModelDataTester : Inherits ModelDataTester
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, _
                ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            ' The whole model is tested whatever the wizard entry is.
            Return Test(Me.Model)
        End Function

        Public Shared Function Test(ByVal tecArea As ModelTechnologyArea) As Common.Logging.Log
            Return Test(tecArea, New Common.Logging.Log)
        End Function

        Public Shared Function Test(ByVal tecArea As ModelTechnologyArea, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            tecArea.VerifyUsability(errLog)
            tecArea.Model.CheckTechnologyAreaForExclusivity(tecArea, errLog)

            Dim numLocal As Integer = 0
            ' numLocal is never changed, so this check depends only on whether the area has
            ' options.
            If (tecArea.Options.Count > 0) OrElse (numLocal > 0) Then
                Dim tmpLog As New Common.Logging.Log

                ' Each option's messages are collected apart, then reported as one summary entry
                ' with the most serious category found. They are not copied one by one into the
                ' area's log.
                For Each tecOpt As ModelTechnologyOption In tecArea.ModelOptions
                    tmpLog.Merge(Test(tecOpt))
                Next

                If Not tmpLog.IsEmpty Then
                    errLog.AddEntry(tmpLog.MostSeriousEntryCategory, "Options or Variables of " + tecArea.GetTypeAndIDString + " require attention.")
                End If
            End If

            Return errLog
        End Function

        Public Shared Function Test(ByVal tecOpt As ModelTechnologyOption) As Common.Logging.Log
            Return Test(tecOpt, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' The StringID check adds its result; the IsSelected check writes into the log itself.
        ''' </summary>
        Public Shared Function Test(ByVal tecOpt As ModelTechnologyOption, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            errLog.AddEntry(tecOpt.CheckStringID)
            tecOpt.CheckIsSelected(errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal tecVar As ModelTechnologyVariable) As Common.Logging.Log
            Return Test(tecVar, New Common.Logging.Log)
        End Function

        Public Shared Function Test(ByVal tecVar As ModelTechnologyVariable, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            errLog.AddEntry(tecVar.CheckStringID)
            Return errLog
        End Function

        Public Shared Function Test(ByVal m As Model) As Common.Logging.Log
            ' Model-level checks cover having any areas, verifying each area entity, and
            ' exclusivity across all areas.
            Dim errLog As Common.Logging.Log = m.CheckHasTechnologyAreas(Nothing)
            Common.Entities.UtilFuncs.VerifyEntities(m.TechnologyAreas, errLog)
            m.CheckTechnologyAreasForExclusivity(errLog)
            Return errLog
        End Function

        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class

    ''' <summary>
    ''' Adds the given item into the Model with the given drag-drop effect. Required to make
    ''' the code more testable.
    ''' </summary>
    ''' <param name="dropped"></param>
    ''' <param name="effect"></param>
    ''' <remarks></remarks>
    Private Sub DropTechnologyArea(ByVal dropped As ModelTechnologyArea, ByVal effect As DragDropEffects)
        ' A clone is made only when the effect is exactly Copy. Any other value, including a
        ' combined flag set, adds the dropped instance itself.
        If effect = DragDropEffects.Copy Then
            'Replace with a copy
            dropped = DirectCast(dropped.Clone(myModel, False), ModelTechnologyArea)
            dropped.ResolveAllReferences()
            ' A new unique name is generated from the original, so the copy does not collide with
            ' the area it came from.
            dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologyArea)(dropped.StringID, 1, myModel.TechnologyAreas, True)
        End If

        myModel.TechnologyAreas.Add(dropped)
    End Sub

    ''' <summary>
    ''' Called if a single item is copied (and thereby its datatype unknown beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropSingleTecArea(ByVal e As DragEventArgs)
        Dim dropDataType As Type = GetType(ModelTechnologyArea)
        DropTechnologyArea(DirectCast(e.Data.GetData(dropDataType), ModelTechnologyArea), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Called if multiple items are copied at once (and thereby their datatype known beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropMultipleTecAreas(ByVal e As DragEventArgs)
        Dim dropDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyArea))
        Dim srcGrid As Common.Collections.LinkedList(Of ModelTechnologyArea) = _
            DirectCast(e.Data.GetData(dropDataType), Common.Collections.LinkedList(Of ModelTechnologyArea))
        For Each a As ModelTechnologyArea In srcGrid
            DropTechnologyArea(a, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Adds the given item onto the currently selected TechnologyArea into the Model with the
    ''' given drag-drop effect. Required to make the code more testable.
    ''' </summary>
    ''' <param name="dropped"></param>
    ''' <param name="effect"></param>
    ''' <remarks></remarks>
    Private Sub DropTechnologyOption(ByVal dropped As ModelTechnologyOption, ByVal effect As DragDropEffects)
        ' The target is the area selected at the moment of the drop. Nothing is added when no
        ' single area is selected.
        DropTechnologyOption(dropped, GetSelectedTecArea, effect)
    End Sub

    ''' <summary>
    ''' Adds the given item into the given area with the given drag-drop effect. Required to make
    ''' the code more testable.
    ''' </summary>
    ''' <param name="dropped"></param>
    ''' <param name="onArea"></param>
    ''' <param name="effect"></param>
    ''' <remarks></remarks>
    Private Sub DropTechnologyOption(ByVal dropped As ModelTechnologyOption, ByVal onArea As ModelTechnologyArea, ByVal effect As DragDropEffects)
        ' A drop with no area is ignored. The effect is not used here, so options are always
        ' added, never cloned.
        If onArea IsNot Nothing Then
            onArea.ModelOptions.Add(dropped)
        End If
    End Sub

    ''' <summary>
    ''' Called if a single item is copied (and thereby its datatype unknown beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropSingleTecOpt(ByVal e As DragEventArgs)
        DropSingleTecOpt(e, GetSelectedTecArea)
    End Sub

    ''' <summary>
    ''' Called if a single item is copied (and thereby its datatype unknown beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropSingleTecOpt(ByVal e As DragEventArgs, ByVal onArea As ModelTechnologyArea)
        Dim dropDataType As Type = GetType(ModelTechnologyOption)
        DropTechnologyOption(DirectCast(e.Data.GetData(dropDataType), ModelTechnologyOption), onArea, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Called if multiple items are copied at once (and thereby their datatype known beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropMultipleTecOpts(ByVal e As DragEventArgs)
        DropMultipleTecOpts(e, GetSelectedTecArea)
    End Sub

    ''' <summary>
    ''' Called if multiple items are copied at once (and thereby their datatype known beforehand)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DropMultipleTecOpts(ByVal e As DragEventArgs, ByVal onArea As ModelTechnologyArea)
        Dim dropDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyOption))
        Dim srcGrid As Common.Collections.LinkedList(Of ModelTechnologyOption) = _
            DirectCast(e.Data.GetData(dropDataType), Common.Collections.LinkedList(Of ModelTechnologyOption))
        For Each o As ModelTechnologyOption In srcGrid
            DropTechnologyOption(o, onArea, e.AllowedEffect)
        Next
    End Sub

    Private Sub EnterDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' The flag is shared by all grids; only the cursor is set per grid.
        _inDragMode = True
        forGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Called when items are dropped in the technology options grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecOpts_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecOpts.DragDrop
        Dim dragType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyOption))
        Dim singleType As Type = GetType(ModelTechnologyOption)

        'Need to figure out what we're dragging here, then switch on it
        If e.Data.GetDataPresent(singleType) Then
            DropSingleTecOpt(e)
        ElseIf e.Data.GetDataPresent(dragType) Then
            DropMultipleTecOpts(e)
        End If

        ExitDragMode(gridTecOpts)
    End Sub

    ''' <summary>
    ''' Called as items are dragged into the technology options grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecOpts_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecOpts.DragOver
        Dim dragType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyOption))
        Dim singleType As Type = GetType(ModelTechnologyOption)

        'Need to switch on what we pass in here. Only allow Technology Options here
        If e.Data.GetDataPresent(dragType) OrElse e.Data.GetDataPresent(singleType) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Called when items are dropped in the technology area grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecAreas_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecAreas.DragDrop
        Dim areaDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyArea))
        Dim singleAreaType As Type = GetType(ModelTechnologyArea)
        Dim optDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyOption))
        Dim singleOptType As Type = GetType(ModelTechnologyOption)

        'Get our hit test information
        Dim pt As Point = gridTecAreas.PointToClient(New Point(e.X, e.Y))
        Dim hit As HitTestInfo = gridTecAreas.HitTest(pt)
        Dim area As ModelTechnologyArea = GetTecArea(hit.Row)

        'If the area is nothing, should we drop anyway? Or forget that crap and just
        'say that we only drop values on top of areas so that would not be right.

        'Need to figure out what we're dragging here, then switch on it
        If e.Data.GetDataPresent(singleAreaType) Then
            DropSingleTecArea(e)
        ElseIf e.Data.GetDataPresent(areaDataType) Then
            DropMultipleTecAreas(e)
        ElseIf e.Data.GetDataPresent(singleOptType) Then
            DropSingleTecOpt(e, area)
        ElseIf e.Data.GetDataPresent(optDataType) Then
            DropMultipleTecOpts(e, area)
        End If

        ' After a drop on an area, that area is selected, so the option grid shows where the
        ' options went.
        If area IsNot Nothing Then gridTecAreas.Row = hit.Row

        ExitDragMode(gridTecAreas)
    End Sub

    ''' <summary>
    ''' Called as items are dragged into the area grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecAreas_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridTecAreas.DragOver
        Dim areaDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyArea))
        Dim singleAreaType As Type = GetType(ModelTechnologyArea)
        Dim optDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyOption))
        Dim singleOptType As Type = GetType(ModelTechnologyOption)
        Dim varDataType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyVariable))
        Dim singleVarType As Type = GetType(ModelTechnologyVariable)

        'Need to switch on what we pass in here based upon the destination grid
        If e.Data.GetDataPresent(areaDataType) OrElse e.Data.GetDataPresent(singleAreaType) Then
            e.Effect = DragDropEffects.Copy
        ElseIf e.Data.GetDataPresent(optDataType) OrElse e.Data.GetDataPresent(singleOptType) OrElse e.Data.GetDataPresent(varDataType) OrElse e.Data.GetDataPresent(singleVarType) Then
            Dim pt As Point = gridTecAreas.PointToClient(New Point(e.X, e.Y))
            Dim hit As HitTestInfo = gridTecAreas.HitTest(pt)
            Dim area As ModelTechnologyArea = GetTecArea(hit.Row)

            'Can only drop here if there is an area under the cursor
            If area Is Nothing Then
                e.Effect = DragDropEffects.None
            Else
                e.Effect = DragDropEffects.Move
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Captures key-down events for all the data grids.  This allows us to enter drag mode for
    '''  the datagrids within EnterDragMode() of this class.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        gridTecAreas.KeyDown, gridTecOpts.KeyDown, gridTecVars.KeyDown
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)

        ' Ctrl press and release toggle drag mode for whichever of the three grids has the key
        ' focus.
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(grid)
        End If

        ' The count is taken before the grid deletes anything. grid_BeforeDeleteRow then advances
        ' the bar once per deleted row.
        If e.KeyCode = Keys.Delete Then 'If the delete key is pressed, setup the progress bar
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(grid, True)
            _opProg.Reset(deleteCount)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' This handler is hooked only to gridTecAreas.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridTecAreas.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1

        ' When the last counted row is deleted, both the counter and the bar reset, which also
        ' lets myModel_AddedTechnologyArea move the selection again.
        If _opProg.IsDone Then
            'We're done, clear the progress bar
            _opProg.Reset(0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' Captures key-up events for all the data grids.  This allows us to leave drag mode for
    '''  the datagrids within ExitDragMode() of this class.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        gridTecAreas.KeyUp, gridTecOpts.KeyUp, gridTecVars.KeyUp
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(grid)
        End If
    End Sub

    ''' <summary>
    ''' Starts a copy drag-and-drop of the selected technology options when the grid is
    ''' clicked while in drag mode.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridTecOpts_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridTecOpts.MouseDown
        If _inDragMode Then
            ' Holding Ctrl (see grid_KeyDown) turns a mouse press in the options grid into a copy
            ' drag of the selected options.
            gridTecOpts.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelTechnologyOption)(gridTecOpts), DragDropEffects.Copy)
        End If
    End Sub

    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        gridTecAreas.MouseMove, gridTecOpts.MouseMove, gridTecVars.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(DirectCast(sender, C1FlexGrid), _propDescs(DirectCast(sender, C1FlexGrid)), toolTip, 13, e)
    End Sub

    Private Sub gridTecOpts_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridTecOpts.BeforeSort
        Dim l As Common.Collections.ISortable(Of ModelTechnologyOption) = TryCast((DirectCast(sender, C1FlexGrid)).DataSource, Common.Collections.ISortable(Of ModelTechnologyOption))

        If l IsNot Nothing Then
            'The comparer will be set AFTER the sort is finished.  For now we give it null and assign
            '  it during the AfterSort
            _toSortUndo = New Common.Undoing.UndoableSort(Of ModelTechnologyOption)(l, _
                "Sort technology option list by """ + DirectCast(sender, C1FlexGrid).Cols(e.Col).Caption + """ (" + e.Order.ToString + ")")
        End If
    End Sub

    Private Sub gridTecOpts_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridTecOpts.AfterSort
        Dim l As Common.Collections.ISortable(Of ModelTechnologyOption) = TryCast((DirectCast(sender, C1FlexGrid)).DataSource, Common.Collections.ISortable(Of ModelTechnologyOption))

        'If we have a list, set the comparer in our UndoableSort
        If l IsNot Nothing Then
            _toSortUndo.NewComparer = l.Comparer

            'Now we report the user does a sort here
            UndoStack.Push(_toSortUndo)
        End If
    End Sub

    Private Sub tecOptList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelTechnologyOption), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub gridTecVars_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridTecVars.BeforeSort
        Dim l As Common.Collections.ISortable(Of ModelTechnologyVariable) = TryCast((DirectCast(sender, C1FlexGrid)).DataSource, Common.Collections.ISortable(Of ModelTechnologyVariable))

        If l IsNot Nothing Then
            'The comparer will be set AFTER the sort is finished.  For now we give it null and assign
            '  it during the AfterSort
            _tvSortUndo = New Common.Undoing.UndoableSort(Of ModelTechnologyVariable)(l, _
                "Sort technology variable list by """ + DirectCast(sender, C1FlexGrid).Cols(e.Col).Caption + """ (" + e.Order.ToString + ")")
        End If
    End Sub

    Private Sub gridTecVars_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridTecVars.AfterSort
        Dim l As Common.Collections.ISortable(Of ModelTechnologyVariable) = TryCast((DirectCast(sender, C1FlexGrid)).DataSource, Common.Collections.ISortable(Of ModelTechnologyVariable))

        'If we have a list, set the comparer in our UndoableSort
        If l IsNot Nothing Then
            _tvSortUndo.NewComparer = l.Comparer

            'Now we report the user does a sort here
            UndoStack.Push(_tvSortUndo)
        End If
    End Sub

    Private Sub tecVarList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelTechnologyVariable), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub


    Private Sub areaList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelTechnologyArea), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub txtNumAreas2Add_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _
        txtNumAreas2Add.KeyPress
        ' Validating does not fire on Enter, so it is run by hand. The areas are added only if the
        ' count passes.
        If e.KeyChar = ControlChars.Cr Then 'The user pressed enter, let's add the technology areas right now.
            Dim ce As New CancelEventArgs()
            txtNumAreas2Add_Validating(sender, ce)
            If Not ce.Cancel Then btnAddTecArea_Click(sender, e)
            ' Marking Enter as handled keeps the textbox from also processing the keystroke.
            e.Handled = True
        ElseIf e.KeyChar = Chr(27) Then 'User pressed Escape, set text back to proper value
            ' Escape discards the typed text and shows the last accepted count again.
            txtNumAreas2Add.Text = _numArea2Add.ToString
        End If
    End Sub

    Private Sub txtNumAreas2Add_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles _
        txtNumAreas2Add.Validating
        txt_Validating(DirectCast(sender, TextBox), e, _numArea2Add)
    End Sub

    Private Sub txt_Validating(ByVal sender As TextBox, ByVal e As CancelEventArgs, ByRef toUpdate As Integer)
        Dim valInt As Integer = 0
        Dim isInt As Boolean = Integer.TryParse(sender.Text, valInt)

        ' Accepted range is 1 to 5000 inclusive. For example, "0", "abc" and "6000" are rejected.
        e.Cancel = (Not isInt OrElse valInt < 1 OrElse valInt > 5000)

        If Not e.Cancel Then
            ' On rejection toUpdate keeps its previous value, so _numArea2Add is always between 1
            ' and 5000.
            toUpdate = valInt
        Else
            DisplayAddCountFieldErrorReasons(valInt, isInt, 5000, Common.Application.GUI.frmBase.MMPropChangeCanceled)
        End If
    End Sub

    Private Sub cmsItemAreaShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemAreaShowAllMsgs.Click
        Dim tecArea As ModelTechnologyArea = GetSelectedTecArea()

        If tecArea IsNot Nothing Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of " + tecArea.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(tecArea))
        End If
    End Sub

    Private Sub btnDelTecAreas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelTecAreas.Click, _
        cmsItemDelArea.Click
        If Me.DeleteSelectedItems(gridTecAreas, myModel.TechnologyAreas) > 0 Then
            ' The selection handler is run by hand after a successful delete. This refreshes the
            ' option grid, captions and buttons for what remains selected.
            gridTecAreas_SelChange(gridTecAreas, EventArgs.Empty)
        End If
    End Sub

    Private Sub cmsItemOptShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemOptShowAllMsgs.Click
        Dim tecOpt As ModelTechnologyOption = GetSelectedTecOpt()

        If tecOpt IsNot Nothing Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of " + tecOpt.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(tecOpt))
        End If
    End Sub

    Private Sub cmsItemVarShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemVarShowAllMsgs.Click
        Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()

        If tecVar IsNot Nothing Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of " + tecVar.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(tecVar))
        End If
    End Sub

    Private Sub btnOptsAddToCurrArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptsAddToCurrArea.Click, cmsItemAddOptsToCurrArea.Click
        MoveSelectedOptsToCurrArea()
    End Sub

    Private Sub cmsAreas_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsAreas.Opening
        Dim selCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecAreas)

        'Make sure we can only delete if we have rows to delete
        cmsItemDelArea.Enabled = (selCount > 0)
        cmsItemCopyArea.Enabled = (selCount > 0)

        'Make sure we can copy data only if we have data to copy
        cmsItemAreaCopyWithHead.Enabled = (gridTecAreas.Rows.Count > gridTecAreas.Rows.Fixed)
        cmsItemAreaCopyWithoutHead.Enabled = (gridTecAreas.Rows.Count > gridTecAreas.Rows.Fixed)

        'Handle the "x Rows" part here as well
        cmsItemDelArea.Text = "Delete Area"
        ' Example: three selected rows give "Delete Areas (3)". Zero rows give "Delete Areas (0)",
        ' shown disabled.
        If selCount <> 1 Then
            cmsItemDelArea.Text &= "s (" & selCount & ")"
        End If

        cmsItemCopyArea.Text = "Copy Area"
        If selCount <> 1 Then
            cmsItemCopyArea.Text &= "s (" & selCount & ")"
        End If

        'Need to set the focus here to make sure the grid is selected when the
        ' cell button is pressed
        gridTecAreas.Focus()

        'Set the amount to add here
        cmsItemAddArea.Text = "Add Area"
        If _numArea2Add <> 1 Then
            cmsItemAddArea.Text &= "s (" & _numArea2Add & ")"
        End If

        Dim area As ModelTechnologyArea = GetSelectedTecArea()

        'Set the Show All option here
        With cmsItemAreaShowAllMsgs
            ' The item is enabled only when the selected area actually has messages, which
            ' requires running its full test while the menu opens.
            .Enabled = (Not area Is Nothing AndAlso Not MyModelDataTester.Test(area).IsEmpty)
            .Text = "Show All"

            If area IsNot Nothing Then
                .Text += " """ + area.StringID + """"
            End If
            .Text += " Messages"
        End With
    End Sub

    Private Sub cmsOpts_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsOpts.Opening
        Dim selCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecOpts)

        'Make sure we can only delete if we have rows to delete
        cmsItemRemOpt.Enabled = (selCount > 0)

        cmsItemOptCopyWithHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)
        cmsItemOptCopyWithoutHead.Enabled = (gridTecOpts.Rows.Count > gridTecOpts.Rows.Fixed)

        'Handle the "x Rows" part here as well
        cmsItemRemOpt.Text = "Remove Option"
        If selCount <> 1 Then
            cmsItemRemOpt.Text &= "s (" & selCount & ")"
        End If
        cmsItemRemOpt.Text += " from Area"

        Dim tecOpt As ModelTechnologyOption = GetSelectedTecOpt()

        'Set the Show All option here
        With cmsItemOptShowAllMsgs
            .Enabled = (Not tecOpt Is Nothing AndAlso Not MyModelDataTester.Test(tecOpt).IsEmpty)
            .Text = "Show All"
            If tecOpt IsNot Nothing Then
                .Text += " """ + tecOpt.StringID + """"
            End If
            .Text += " Messages"
        End With
    End Sub

    Private Sub cmsVars_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsVars.Opening
        Dim selCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridTecVars)

        'Make sure we can only delete if we have rows to delete
        cmsItemRemVar.Enabled = (selCount > 0)

        cmsItemVarCopyWithHead.Enabled = (gridTecVars.Rows.Count > gridTecVars.Rows.Fixed)
        cmsItemVarCopyWithoutHead.Enabled = (gridTecVars.Rows.Count > gridTecVars.Rows.Fixed)

        'Handle the "x Rows" part here as well
        cmsItemRemVar.Text = "Remove Variable"
        If selCount <> 1 Then
            cmsItemRemVar.Text &= "s (" & selCount & ")"
        End If
        cmsItemRemVar.Text += " from Area"

        Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()

        'Set the Show All option here
        With cmsItemVarShowAllMsgs
            .Enabled = (Not tecVar Is Nothing AndAlso Not MyModelDataTester.Test(tecVar).IsEmpty)
            .Text = "Show All"

            If tecVar IsNot Nothing Then
                .Text += " """ + tecVar.StringID + """"
            End If
            .Text += " Messages"
        End With
    End Sub

    Private Sub cmsAvailOpts_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsAvailOpts.Opening
        ' With nothing selected the menu does not open at all.
        e.Cancel = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailOpts) = 0)
    End Sub

    Private Sub cmsAvailVars_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsAvailVars.Opening
        e.Cancel = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridAvailVars) = 0)
    End Sub

    ''' <summary>
    ''' Moves all selected options into the current area when the available options grid is double-clicked.
    ''' </summary>
    Private Sub gridAvailOpts_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailOpts.MouseDoubleClick
        MoveSelectedOptsToCurrArea()
    End Sub

    Private Sub gridAvailOpts_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailOpts.MouseDown
        gridAvailOpts.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelTechnologyOption)(gridAvailOpts), DragDropEffects.Move)
    End Sub

    Private Sub gridAvailVars_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailVars.MouseDown
        gridAvailVars.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelTechnologyVariable)(gridAvailVars), DragDropEffects.Move)
    End Sub

    Private Sub availGrid_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAvailOpts.MouseLeave, gridAvailVars.MouseLeave, gridAllOpts.MouseLeave, gridAllVars.MouseLeave
        UnhighlightAllAreas()
    End Sub

    Private Sub availGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAvailOpts.MouseMove, gridAvailVars.MouseMove, gridAllOpts.MouseMove, gridAllVars.MouseMove
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        ' HitTest with no arguments uses the current mouse position.
        Dim toFindx As HitTestInfo = grid.HitTest()

        'Exit if we are outside the grid
        If toFindx.Row < grid.Rows.Fixed OrElse toFindx.Row >= grid.Rows.Count Then
            UnhighlightAllAreas()
            Exit Sub
        End If

        Dim entity As Common.Entities.IEntity = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Common.Entities.IEntity)(grid, toFindx.Row)

        'Do not do anything if the entity was not found
        If entity Is Nothing Then
            UnhighlightAllAreas()
            Exit Sub
        End If

        With gridTecAreas.Rows
            'For each row in the area grid, check if the entity under the mouse is used
            '  by that area
            For i As Integer = .Fixed To .Count - 1
                'Set highlighted to false before checking the current area
                Dim highlight As Boolean = False

                Dim a As ModelTechnologyArea = GetTecArea(i)
                'Check to see if the area being checked is not null and contains the
                '  the option specified by entity.
                'The second check should always be false.  It was moved to the second
                '  condition to allow for more checks to be made if necessary to determine
                '  whether the given option exists in the given area.
                If Not a Is Nothing AndAlso a.Options.ContainsKey(entity.GUID) OrElse highlight Then
                    ' The "Containing" style must exist in gridTecAreas.Styles.
                    .Item(i).Style = gridTecAreas.Styles("Containing")
                Else
                    .Item(i).Style = gridTecAreas.Styles.Normal
                End If
            Next
        End With
    End Sub

    Private Sub UnhighlightAllAreas()
        With gridTecAreas.Rows
            For i As Integer = .Fixed To .Count - 1
                .Item(i).Style = gridTecAreas.Styles.Normal
            Next
        End With
    End Sub

    Private Sub gridAvailOpts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridAvailOpts.SelChange
        ManageMoveSelectedAvailOptsButton()
    End Sub

    Private Sub cmsItemRemOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRemOpt.Click
        Dim tecArea As ModelTechnologyArea = GetSelectedTecArea()

        ' Options are removed from the selected area only, never from the model itself.
        If tecArea IsNot Nothing Then
            DeleteSelectedItems(gridTecOpts, tecArea.ModelOptions)
        End If
    End Sub

    Private Sub MoveSelectedOptsToCurrArea()
        Dim tecArea As ModelTechnologyArea = GetSelectedTecArea()

        If tecArea IsNot Nothing Then
            Dim selOpts As Common.Collections.IReadOnlyCollection(Of ModelTechnologyOption) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelTechnologyOption)(gridAvailOpts)

            ' An empty selection adds nothing and builds no UndoPack.
            If selOpts.Count <> 0 Then
                ' All adds receive the same UndoPack, whose description counts the options. For
                ' example: "Add 3 selected options into ...".
                Dim up As New Common.Undoing.UndoPack("Add " & selOpts.Count & " selected options into " & tecArea.GetTypeAndIDString)

                For Each tecOpt As ModelTechnologyOption In selOpts
                    tecArea.ModelOptions.Add(tecOpt, up)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology options grid to the clipboard.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemOptCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemOptCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndRowHeaders)
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology options grid to the clipboard without including the header.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemOptCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemOptCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecOpts, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.Default)
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology variable grid to the clipboard.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemVarCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndRowHeaders)
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology variable grid to the clipboard without including the header.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemVarCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.Default)
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology area grid to the clipboard.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemAreaCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemAreaCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecAreas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndRowHeaders)
    End Sub

    ''' <summary>
    ''' Copies the selected rows from the technology area grid to the clipboard without including the header.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsItemAreaCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemAreaCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridTecAreas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.Default)
    End Sub

    Private Sub cmsItemCopyArea_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyArea.Click
        ' DropTechnologyArea adds a clone only when it receives DragDropEffects.Copy.
        DuplicateItems(Of ModelTechnologyArea)(gridTecAreas, AddressOf DropTechnologyArea)
    End Sub
#End Region
End Class
