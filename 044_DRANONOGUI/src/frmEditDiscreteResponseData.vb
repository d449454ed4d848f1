' Edits the response data of one response function at a time, in three grids (single value,
' per-period and cumulative) plus a one-row grid for the function's own settings. Each row of the
' time grids is a wrapper that forwards reads and writes to the function's indexed properties for
' one date range, so grid edits go straight into the model. The function then raises change
' events, and the form answers them by repainting, pushing undo packs and flagging checks. The
' date range list must be rebuilt before the row lists are reloaded, because rows, the date column
' and validation all index into it by row position. The form also tracks the driver, solver,
' fitness assessor and normalizer chain to enable the curve viewing buttons, and it steps through
' a list of sibling functions.
Imports DRANONO.GUI.Controls
Imports Common.Util
Imports Common.Collections
Imports Common.Collections.Extensions
Imports Common.Events
Imports Common.GUI.Util
''' <summary>
''' A form to edit the <see cref="ResponseData"/> of <see cref="ResponseFunction"/>s.
''' </summary>
Public Class frmEditDiscreteResponseData : Inherits TMOForm


    ''' <summary>
    ''' The main response function providing the data to edit
    ''' </summary>
    Protected WithEvents myRespFunc As ResponseFunction

    ''' <summary>
    ''' Raised at the end of the ResponseFunction setter, after every grid has been rebuilt, with
    ''' the previous and the new function as old and new values.
    ''' </summary>
    Public Event SelectedResponseFunctionChanged(sender As Object, args As ModifiedValueEventArgs(Of ResponseFunction))

    ''' <summary>
    ''' Point to the <see cref="ResponseFunction"/> to display data for.
    ''' </summary>
    Public Property ResponseFunction() As ResponseFunction
        Get
            Return myRespFunc
        End Get
        Set(ByVal value As ResponseFunction)
            ' Reference comparison: assigning the function already shown reloads nothing and
            ' raises no event.
            If value Is myRespFunc Then Return
            Dim oldVal = myRespFunc
            myRespFunc = value
            ' The date ranges must come first, because the cumulative and period reloads iterate
            ' them to create one row per range.
            RebuildDateRangeSet()
            ReloadCumulativeDataSource()
            ReloadPeriodDataSource()
            ReloadSingleValueDataSource()
            ReloadRespFuncDataSource()
            ' The row lists are read-only fields, so the same list objects are bound again here so
            ' the grids pick up their new contents.
            gridPerRespData.DataSource = _perValDS
            gridCumRespData.DataSource = _cumValDS
            gridSingVal.DataSource = _singValDS
            gridRespFunc.DataSource = _respFuncDS
            'Button handling
            ManageNextButton()
            'need to adjust prev button
            ManagePreviousButton()
            gridRespFunc.AutoSizeCols()
            ManageResponseDataPanes()
            ' ManageUseCheckColumns reads members of the function directly, so it is skipped when
            ' the property is set to Nothing; the check columns then keep their last state.
            If myRespFunc IsNot Nothing Then ManageUseCheckColumns()
            RaiseEvent SelectedResponseFunctionChanged(Me, New ModifiedValueEventArgs(Of ResponseFunction)(oldVal, myRespFunc))
            ' Flags the base form to rerun its checks for the newly shown function. The change
            ' handlers below pass True as the third flag as well, but this call does not.
            Me.NeedsChecks(False, True, False, False) = True
        End Set
    End Property

    ''' <summary>
    ''' Base indicators are gathered first, then the per-row results of all four grids are merged
    ''' into the same log and returned.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateAllRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Row errors are cleared with the same pair of flags that UpdateRowErrors is called with, so
    ''' that clearing and setting act on the same indicators.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridCumRespData, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridPerRespData, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridSingVal, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridRespFunc, True, False)
    End Sub

    ''' <summary>
    ''' Tooltip texts for the three response data grids, keyed by column name. They are looked up
    ''' through _propDescs by the mouse-move handlers.
    ''' </summary>
    Private Shared ReadOnly RESP_DATA_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(6) From {
            {"Date", "The start date at which these settings apply."},
            {"Limit", "The ""worst allowable"" value of the response."},
            {"LimitStiffness", "How strictly to treat the limit of this response."},
            {"Objective", "The target value or threshold of diminishing returns for the response depending on improvement type."},
            {"ValueBeyondObjective", "The value of ""exceeding"" the objective in the direction of improvement."},
            {"RelativeImportance", "The importance of the response relative to all other responses."}
        }

    ''' <summary>
    ''' Tooltip texts for the function settings grid, keyed by column name, and registered for that
    ''' grid at load.
    ''' </summary>
    Private Shared ReadOnly RESP_FUNC_PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(8) From {
            {"StringID", "The name of the constraint."},
            {"Units", "The units that describe the value of this constraint."},
            {"ImprovementType", "The direction of improvement for the constraint."},
            {"UseSingleValueResponse", "Whether or not to use the single value response in optimization."},
            {"UsePeriodResponses", "Whether or not to use per-period responses in optimization."},
            {"UseCumulativeResponses", "Whether or not to use cumulative responses in optimization."},
            {"Notes", "Any user supplied notes associated with the constraint."}
        }

    ''' <summary>
    ''' Order matters at load. Combo lists and date ranges are set up before binding, the check
    ''' styles are created before ManageUseCheckColumns assigns them, and the tooltip map is filled
    ''' before any mouse-move lookup. myRespFunc must already be set by the constructor, because
    ''' several steps dereference it.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridPerRespData, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridCumRespData, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSingVal, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRespFunc, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRespFunc, True, True)
        ' Cell buttons on the function grid (used for notes) go to a shared handler that edits the
        ' notes of the row's item.
        AddHandler gridRespFunc.CellButtonClick, New C1.Win.C1FlexGrid.RowColEventHandler(AddressOf UtilFuncs.grid_CellButtonClick_EditNotes)

        ' The combo strings are shared and are built once in the shared constructor from the enum
        ' values.
        gridPerRespData.Cols("LimitStiffness").ComboList = LIM_STIFF_COMBO_STR
        gridCumRespData.Cols("LimitStiffness").ComboList = LIM_STIFF_COMBO_STR
        gridSingVal.Cols("LimitStiffness").ComboList = LIM_STIFF_COMBO_STR

        ' Relative importance offers the 0 to 10 list in steps of 0.1 built by the shared
        ' constructor.
        gridPerRespData.Cols("RelativeImportance").ComboList = REL_IMPS_COMBO_STR
        gridCumRespData.Cols("RelativeImportance").ComboList = REL_IMPS_COMBO_STR
        gridSingVal.Cols("RelativeImportance").ComboList = REL_IMPS_COMBO_STR

        gridPerRespData.Cols("ValueBeyondObjective").ComboList = VBO_COMBO_STR
        gridCumRespData.Cols("ValueBeyondObjective").ComboList = VBO_COMBO_STR
        gridSingVal.Cols("ValueBeyondObjective").ComboList = VBO_COMBO_STR

        ' Only the function grid has an evaluation mode column, so only it gets this list.
        gridRespFunc.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
        ' Must run before the reloads below, which loop over the date ranges.
        RebuildDateRangeSet()

        'add all the result values to the dataset
        ReloadCumulativeDataSource()
        ReloadPeriodDataSource()
        ReloadSingleValueDataSource()
        ReloadRespFuncDataSource()
        gridPerRespData.DataSource = _perValDS
        gridCumRespData.DataSource = _cumValDS
        gridSingVal.DataSource = _singValDS
        gridRespFunc.DataSource = _respFuncDS

        ' Registered for all four grids, so pasted text is trimmed in every editable grid.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridPerRespData)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridCumRespData)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridSingVal)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridRespFunc)

        ' Boolean data type keeps the cells drawn as check boxes; the grey background gives the
        ' locked Use columns a read-only look. The style is assigned by ManageUseCheckColumns.
        _disabledCheckStyle = gridRespFunc.Styles.Add("Disabled")
        _disabledCheckStyle.DataType = GetType(Boolean)
        _disabledCheckStyle.BackColor = Color.LightGray
        _disabledCheckStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        _disabledCheckStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
        ' Counterpart used when the Use columns are editable: centered check boxes with the
        ' default background.
        _enabledCheckStyle = gridRespFunc.Styles.Add("Enabled")
        _enabledCheckStyle.DataType = GetType(Boolean)
        _enabledCheckStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        _enabledCheckStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

        ' Shows the improvement type enum in the grid by its names rather than by its raw values.
        gridRespFunc.Cols("ImprovementType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")

        ManageUseCheckColumns()

        'Now set the title
        gbRespFunc.Text = Common.Util.UtilFuncs.EachWordUpper(myRespFunc.TypeName) & " Data"

        ' Subscribes to the whole chain as it stands now: the driver's solver changes, the current
        ' solver's assessor changes and the current assessor's normalizer changes. The change
        ' handlers then move the lower subscriptions as the chain is replaced, and OnFormClosed
        ' undoes them.
        AddHandler TMODriver.INSTANCE.ChangedSolver, AddressOf driver_ChangedSolver
        Dim solver = TMODriver.INSTANCE.Solver
        If solver IsNot Nothing Then
            AddHandler solver.ChangedFitnessAssessor, AddressOf solver_ChangedFitnessAssessor
            Dim ftnsAssessor = solver.FitnessAssessor
            If ftnsAssessor IsNot Nothing Then
                AddHandler ftnsAssessor.ChangedNormalizer, AddressOf ftnsAssessor_ChangedNormalizer
            End If
        End If
        ' Both buttons are evaluated once at load; after that, selection changes and chain events
        ' refresh them.
        ManageViewPeriodNormCurveButton()
        ManageViewCumulativeNormCurveButton()
        ' One description map per grid. The time grids and the single value grid share the
        ' response data texts because they have the same columns.
        _propDescs(Me.gridRespFunc) = RESP_FUNC_PROP_DESCS
        _propDescs(Me.gridSingVal) = RESP_DATA_PROP_DESCS
        _propDescs(Me.gridPerRespData) = RESP_DATA_PROP_DESCS
        _propDescs(Me.gridCumRespData) = RESP_DATA_PROP_DESCS

        'Button handling
        ManageNextButton()
        'need to adjust prev button
        ManagePreviousButton()
        ' Matches the tail of the ResponseFunction setter, so the buttons, column widths and panes
        ' are in the same state whether a function arrives at load or by navigation.
        gridRespFunc.AutoSizeCols()
        ManageResponseDataPanes()

    End Sub

    ''' <summary>
    ''' Removes the handlers from the driver and from the chain as it is at close time, which the
    ''' change handlers kept up to date.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)

        RemoveHandler TMODriver.INSTANCE.ChangedSolver, AddressOf driver_ChangedSolver
        Dim solver = TMODriver.INSTANCE.Solver
        If solver IsNot Nothing Then
            RemoveHandler solver.ChangedFitnessAssessor, AddressOf solver_ChangedFitnessAssessor
            Dim ftnsAssessor = solver.FitnessAssessor
            If ftnsAssessor IsNot Nothing Then
                RemoveHandler ftnsAssessor.ChangedNormalizer, AddressOf ftnsAssessor_ChangedNormalizer
            End If
        End If
        'Fixes possible memory leak
        gridCumRespData.DataSource = Nothing
        ' Unbinding the grids drops their references to the wrapper rows, which in turn hold the
        ' function.
        gridPerRespData.DataSource = Nothing
        gridSingVal.DataSource = Nothing
        ' Because myRespFunc is declared WithEvents, assigning Nothing also detaches every Handles
        ' myRespFunc handler of this form from the function.
        myRespFunc = Nothing

        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return ".html"
        End Get
    End Property

    ''' <summary>
    ''' Makes the three Use check columns editable only when the function allows response data
    ''' control, and otherwise greys them out and locks them. It runs again after the evaluation
    ''' mode changes. It needs a function and the two styles created at load.
    ''' </summary>
    Private Sub ManageUseCheckColumns()
        With gridRespFunc.Cols
            Dim isEnabled = myRespFunc.AllowsResponseDataControl
            Dim isEnabledStyle = If(isEnabled, _enabledCheckStyle, _disabledCheckStyle)
            With .Item("UseCumulativeResponses")
                .AllowEditing = isEnabled
                .Style = isEnabledStyle
            End With
            With .Item("UsePeriodResponses")
                .AllowEditing = isEnabled
                .Style = isEnabledStyle
            End With
            With .Item("UseSingleValueResponse")
                .AllowEditing = isEnabled
                .Style = isEnabledStyle
            End With
        End With
    End Sub

    ''' <summary>
    ''' When there is no function or none of the three Use flags is set, the per-period pane is
    ''' shown alone as a fallback. Otherwise each pane follows its own flag; for example, only
    ''' UseCumulativeResponses set shows just the cumulative pane.
    ''' </summary>
    Private Sub ManageResponseDataPanes()
        If myRespFunc Is Nothing OrElse Not (myRespFunc.UseSingleValueResponse OrElse myRespFunc.UsePeriodResponses OrElse myRespFunc.UseCumulativeResponses) Then
            cspPerPeriod.Visible = True
            cspSingleValue.Visible = False
            cspCumulative.Visible = False
        Else
            cspPerPeriod.Visible = myRespFunc.UsePeriodResponses
            cspCumulative.Visible = myRespFunc.UseCumulativeResponses
            cspSingleValue.Visible = myRespFunc.UseSingleValueResponse
        End If
    End Sub

    ''' <summary>
    ''' One date range per row of the time grids, in row order: grid row r maps to index r minus
    ''' Rows.Fixed. It is Nothing when no function is shown.
    ''' </summary>
    Private _allDateRngs As IReadOnlyList(Of DateRange)

    Private Sub RebuildDateRangeSet()
        ' With no function the null-conditional leaves the list Nothing. The reloads only iterate
        ' it when a function is present.
        _allDateRngs = myRespFunc?.TimeframeProvider.EnumerateTimeframeRanges()
    End Sub


    ''' <summary>
    ''' Wraps an instance of ResponseData for cumulative cells and returns a wrapper that allows time series
    ''' (<see cref="ResponseFunction.CumulativeObjectiveTS"/>).  
    ''' This makes data validation and grid population easier than just using a single structure.
    ''' </summary>
    Private Class CumulativeRespDataWrapper : Inherits RespDataWrapper
        ''' <summary>
        ''' The date range key that selects which entry of the function's cumulative series this row
        ''' reads and writes.
        ''' </summary>
        Private _dr As DateRange
        ''' <summary>
        ''' Overloads that take an undo pack let DoCopyDown gather every write of one copy into a
        ''' single compound undo.
        ''' </summary>
        Public Overrides WriteOnly Property Objective(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.CumulativeObjective(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property Limit(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.CumulativeLimit(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property LimitStiffness(undos As Common.Undoing.IUndoPack) As ResponseFunction.StiffnessLevel
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.CumulativeLimitStiffness(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ValueBeyondObjective(undos As Common.Undoing.IUndoPack) As ResponseFunction.ValueBeyondObjective
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.CumulativeValueBeyondObjective(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property RelativeImportance(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.CumulativeRelativeImportance(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ResponseData(undos As Common.Undoing.IUndoPack) As ResponseData
            Set(value As ResponseData)
                _respFunc.CumulativeResponseData(_dr, undos) = value
            End Set
        End Property

        ''' <summary>
        ''' Plain properties without parameters are the ones a data-bound grid can see. Grid edits
        ''' land here and reach the function with no undo pack; the function's change events then
        ''' supply the undo pack the form pushes.
        ''' </summary>
        Public Overrides Property Objective As Double
            Get
                Return _respFunc.CumulativeObjective(_dr)
            End Get
            Set(value As Double)
                _respFunc.CumulativeObjective(_dr) = value
            End Set
        End Property
        Public Overrides Property Limit As Double
            Get
                Return _respFunc.CumulativeLimit(_dr)
            End Get
            Set(value As Double)
                _respFunc.CumulativeLimit(_dr) = value
            End Set
        End Property
        Public Overrides Property LimitStiffness As ResponseFunction.StiffnessLevel
            Get
                Return _respFunc.CumulativeLimitStiffness(_dr)
            End Get
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.CumulativeLimitStiffness(_dr) = value
            End Set
        End Property
        Public Overrides Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
            Get
                Return _respFunc.CumulativeValueBeyondObjective(_dr)
            End Get
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.CumulativeValueBeyondObjective(_dr) = value
            End Set
        End Property
        Public Overrides Property RelativeImportance As Double
            Get
                Return _respFunc.CumulativeRelativeImportance(_dr)
            End Get
            Set(value As Double)
                _respFunc.CumulativeRelativeImportance(_dr) = value
            End Set
        End Property
        Public Overrides Property ResponseData As ResponseData
            Get
                ' The whole response data entry for this row's range. Test reads it and skips the
                ' row when it is Nothing.
                Return _respFunc.CumulativeResponseData(_dr)
            End Get
            Set(value As ResponseData)
                _respFunc.CumulativeResponseData(_dr) = value
            End Set
        End Property

        ''' <summary>
        ''' The wrapper stores only the function and the key; every value is read live from the
        ''' function, so the grid reflects model changes after a repaint.
        ''' </summary>
        Public Sub New(ByVal respFunc As ResponseFunction, ByVal dr As DateRange)
            MyBase.New(respFunc)
            _dr = dr
        End Sub
    End Class

    ''' <summary>
    ''' Wraps an instance of ResponseData for per-period cells and returns a wrapper that allows time series
    ''' (<see cref="ResponseFunction.PeriodObjectiveTS"/>). This makes data validation and grid population
    ''' easier than just using a single structure.
    ''' </summary>
    Private Class PeriodRespDataWrapper : Inherits RespDataWrapper
        ''' <summary>
        ''' The date range key that selects this row's entry in the function's per-period series.
        ''' </summary>
        Private _dr As DateRange
        ''' <summary>
        ''' The undo-collecting writes used by DoCopyDown; they mirror the cumulative wrapper but
        ''' target the per-period series.
        ''' </summary>
        Public Overrides WriteOnly Property Objective(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.PeriodObjective(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property Limit(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.PeriodLimit(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property LimitStiffness(undos As Common.Undoing.IUndoPack) As ResponseFunction.StiffnessLevel
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.PeriodLimitStiffness(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ValueBeyondObjective(undos As Common.Undoing.IUndoPack) As ResponseFunction.ValueBeyondObjective
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.PeriodValueBeyondObjective(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property RelativeImportance(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.PeriodRelativeImportance(_dr, undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ResponseData(undos As Common.Undoing.IUndoPack) As ResponseData
            Set(value As ResponseData)
                _respFunc.PeriodResponseData(_dr, undos) = value
            End Set
        End Property

        ''' <summary>
        ''' Bound-grid accessors for the per-period entry at this row's date range, without an undo
        ''' pack.
        ''' </summary>
        Public Overrides Property Objective As Double
            Get
                Return _respFunc.PeriodObjective(_dr)
            End Get
            Set(value As Double)
                _respFunc.PeriodObjective(_dr) = value
            End Set
        End Property
        Public Overrides Property Limit As Double
            Get
                Return _respFunc.PeriodLimit(_dr)
            End Get
            Set(value As Double)
                _respFunc.PeriodLimit(_dr) = value
            End Set
        End Property
        Public Overrides Property LimitStiffness As ResponseFunction.StiffnessLevel
            Get
                Return _respFunc.PeriodLimitStiffness(_dr)
            End Get
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.PeriodLimitStiffness(_dr) = value
            End Set
        End Property
        Public Overrides Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
            Get
                Return _respFunc.PeriodValueBeyondObjective(_dr)
            End Get
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.PeriodValueBeyondObjective(_dr) = value
            End Set
        End Property
        Public Overrides Property RelativeImportance As Double
            Get
                Return _respFunc.PeriodRelativeImportance(_dr)
            End Get
            Set(value As Double)
                _respFunc.PeriodRelativeImportance(_dr) = value
            End Set
        End Property
        Public Overrides Property ResponseData As ResponseData
            Get
                ' Read by Test and by the curve buttons; Nothing here makes Test return an empty
                ' log for the row.
                Return _respFunc.PeriodResponseData(_dr)
            End Get
            Set(value As ResponseData)
                _respFunc.PeriodResponseData(_dr) = value
            End Set
        End Property

        ''' <summary>
        ''' Same shape as the cumulative wrapper; a separate class keeps the two series from being
        ''' mixed up by key.
        ''' </summary>
        Public Sub New(ByVal respFunc As ResponseFunction, ByVal dr As DateRange)
            MyBase.New(respFunc)
            _dr = dr
        End Sub
    End Class

    ''' <summary>
    ''' Wraps an instance of ResponseData for single values
    ''' (<see cref="ResponseFunction.SingleValueObjective"/>).      
    ''' This makes data validation and grid population easier than just using a single structure.
    ''' </summary>
    Private Class SingleValueRespDataWrapper : Inherits RespDataWrapper
        ''' <summary>
        ''' No date range here: the single value response is one entry, so these writes go to the
        ''' function's single value properties.
        ''' </summary>
        Public Overrides WriteOnly Property Objective(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.SingleValueObjective(undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property Limit(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.SingleValueLimit(undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property LimitStiffness(undos As Common.Undoing.IUndoPack) As ResponseFunction.StiffnessLevel
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.SingleValueLimitStiffness(undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ValueBeyondObjective(undos As Common.Undoing.IUndoPack) As ResponseFunction.ValueBeyondObjective
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.SingleValueValueBeyondObjective(undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property RelativeImportance(undos As Common.Undoing.IUndoPack) As Double
            Set(value As Double)
                _respFunc.SingleValueRelativeImportance(undos) = value
            End Set
        End Property
        Public Overrides WriteOnly Property ResponseData(undos As Common.Undoing.IUndoPack) As ResponseData
            Set(value As ResponseData)
                _respFunc.SingleValueResponseData(undos) = value
            End Set
        End Property

        ''' <summary>
        ''' Bound-grid accessors for the single value entry; the single value grid holds at most one
        ''' such row.
        ''' </summary>
        Public Overrides Property Objective As Double
            Get
                Return _respFunc.SingleValueObjective
            End Get
            Set(value As Double)
                _respFunc.SingleValueObjective = value
            End Set
        End Property
        Public Overrides Property Limit As Double
            Get
                Return _respFunc.SingleValueLimit
            End Get
            Set(value As Double)
                _respFunc.SingleValueLimit = value
            End Set
        End Property
        Public Overrides Property LimitStiffness As ResponseFunction.StiffnessLevel
            Get
                Return _respFunc.SingleValueLimitStiffness
            End Get
            Set(value As ResponseFunction.StiffnessLevel)
                _respFunc.SingleValueLimitStiffness = value
            End Set
        End Property
        Public Overrides Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
            Get
                Return _respFunc.SingleValueValueBeyondObjective
            End Get
            Set(value As ResponseFunction.ValueBeyondObjective)
                _respFunc.SingleValueValueBeyondObjective = value
            End Set
        End Property
        Public Overrides Property RelativeImportance As Double
            Get
                Return _respFunc.SingleValueRelativeImportance
            End Get
            Set(value As Double)
                _respFunc.SingleValueRelativeImportance = value
            End Set
        End Property
        Public Overrides Property ResponseData As ResponseData
            Get
                ' TestSingleValueRespData reads this and checks it with the "for single value"
                ' context instead of a date range.
                Return _respFunc.SingleValueResponseData
            End Get
            Set(value As ResponseData)
                _respFunc.SingleValueResponseData = value
            End Set
        End Property


        ''' <summary>
        ''' Only the function is needed, since there is no key to store.
        ''' </summary>
        Public Sub New(ByVal respFunc As ResponseFunction)
            MyBase.New(respFunc)
        End Sub
    End Class

    ''' <summary>
    ''' Represents a compound piece of response data.  
    ''' In many cases an automation may wish to affect several pieces of data in one shot.
    ''' </summary>
    Private MustInherit Class RespDataWrapper
        ''' <summary>
        ''' The function every row reads from and writes to. Subclasses add any key needed to pick
        ''' one entry.
        ''' </summary>
        Protected _respFunc As ResponseFunction

        ''' <summary>
        ''' Each value has two forms: a write-only one taking an undo pack, so several writes can be
        ''' grouped, and a plain get/set one for grid binding.
        ''' </summary>
        Public MustOverride WriteOnly Property Objective(undos As Common.Undoing.IUndoPack) As Double
        Public MustOverride WriteOnly Property Limit(undos As Common.Undoing.IUndoPack) As Double
        Public MustOverride WriteOnly Property LimitStiffness(undos As Common.Undoing.IUndoPack) As ResponseFunction.StiffnessLevel
        Public MustOverride WriteOnly Property ValueBeyondObjective(undos As Common.Undoing.IUndoPack) As ResponseFunction.ValueBeyondObjective
        Public MustOverride WriteOnly Property RelativeImportance(undos As Common.Undoing.IUndoPack) As Double
        Public MustOverride WriteOnly Property ResponseData(undos As Common.Undoing.IUndoPack) As ResponseData

        ''' <summary>
        ''' Through these plain properties DoCopyDown reads the source row and the grid displays
        ''' values.
        ''' </summary>
        Public MustOverride Property Objective As Double
        Public MustOverride Property Limit As Double
        Public MustOverride Property LimitStiffness As ResponseFunction.StiffnessLevel
        Public MustOverride Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
        Public MustOverride Property RelativeImportance As Double
        Public MustOverride Property ResponseData As ResponseData

        ''' <summary>
        ''' Protected, so only the three nested subclasses create wrappers.
        ''' </summary>
        Protected Sub New(ByVal respFunc As ResponseFunction)
            _respFunc = respFunc
        End Sub
    End Class


    'the following grid data sources are reloaded whenever the response function changes
    Private ReadOnly _singValDS As New System.ComponentModel.BindingList(Of SingleValueRespDataWrapper)
    ''' <summary>
    ''' Rows exist only while UseCumulativeResponses is set, one per date range.
    ''' </summary>
    Private ReadOnly _cumValDS As New System.ComponentModel.BindingList(Of CumulativeRespDataWrapper)
    Private ReadOnly _perValDS As New System.ComponentModel.BindingList(Of PeriodRespDataWrapper)
    ''' <summary>
    ''' Holds at most the single edited function, so the function grid edits the function's own
    ''' properties directly.
    ''' </summary>
    Private ReadOnly _respFuncDS As New System.ComponentModel.BindingList(Of ResponseFunction)

    ''' <summary>
    ''' Allows for a read only cell effect for the checkbox boolean columns
    ''' </summary>
    ''' <remarks></remarks>
    Private _disabledCheckStyle As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Counterpart of the disabled style, applied when the Use columns may be edited.
    ''' </summary>
    Private _enabledCheckStyle As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' Dictionary of property names to the description of said property.  This dictionary is used to
    ''' create tooltips and is populated upon loading.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Gets the response data wrapper bound to a row of a grid
    ''' </summary>
    ''' <param name="fromGrid">the grid the row belongs to</param>
    ''' <param name="ofRow">the row index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetResponseDataWrapper(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ofRow As Integer) As RespDataWrapper
        ' Used by DoCopyDown to reach the wrappers of the rows below the source row.
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of RespDataWrapper)(fromGrid, ofRow)
    End Function

    Private Function GetSelectedResponseDataWrapper(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid) As RespDataWrapper
        ' Follows the grid's current row. A Nothing result disables the curve buttons.
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of RespDataWrapper)(fromGrid, fromGrid.Row)
    End Function

    ''' <summary>
    ''' Clears first, so turning the flag off leaves an empty grid. Rows are added in date range
    ''' order, which GetDateRangeOf and the validation row counter rely on.
    ''' </summary>
    Private Sub ReloadCumulativeDataSource()
        _cumValDS.Clear()
        If myRespFunc IsNot Nothing Then
            If myRespFunc.UseCumulativeResponses Then
                For Each dr As DateRange In _allDateRngs
                    _cumValDS.Add(New CumulativeRespDataWrapper(myRespFunc, dr))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same scheme as the cumulative reload, driven by UsePeriodResponses.
    ''' </summary>
    Private Sub ReloadPeriodDataSource()
        _perValDS.Clear()
        If myRespFunc IsNot Nothing Then
            If myRespFunc.UsePeriodResponses Then
                For Each dr As DateRange In _allDateRngs
                    _perValDS.Add(New PeriodRespDataWrapper(myRespFunc, dr))
                Next
            End If
        End If
    End Sub

    Private Sub ReloadSingleValueDataSource()
        _singValDS.Clear()
        ' Whether the single value row appears depends on the data existing, not on the
        ' UseSingleValueResponse flag. A missing function also yields no row.
        If myRespFunc?.SingleValueResponseData IsNot Nothing Then
            _singValDS.Add(New SingleValueRespDataWrapper(myRespFunc))
        End If
    End Sub

    ''' <summary>
    ''' Zero or one item, so the function grid never shows another function.
    ''' </summary>
    Private Sub ReloadRespFuncDataSource()
        _respFuncDS.Clear()
        If myRespFunc IsNot Nothing Then
            _respFuncDS.Add(myRespFunc)
        End If
    End Sub

    ''' <summary>
    ''' Runs all four grids into one log, in a fixed order: cumulative, period, single value,
    ''' function settings.
    ''' </summary>
    Private Function UpdateAllRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        UpdateCumulativeRowErrorIndicators(errLog)
        UpdatePeriodRowErrorIndicators(errLog)
        UpdateSingleValueRowErrorIndicators(errLog)
        UpdateResponseFunctionRowErrorIndicators(errLog)
        Return errLog
    End Function

    Private Function UpdateCumulativeRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' A new tester is made for each pass because it counts rows from the first data row. Its
        ' counter only stays aligned if UpdateRowErrors calls it once per bound row, from top to
        ' bottom.
        Dim tester As New MyDataTester(Me, gridCumRespData)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of RespDataWrapper)(gridCumRespData, Function(r) tester.Test(r), True, False))
    End Function

    ''' <summary>
    ''' Same as the cumulative pass, with its own tester bound to the per-period grid.
    ''' </summary>
    Private Function UpdatePeriodRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim tester As New MyDataTester(Me, gridPerRespData)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of RespDataWrapper)(gridPerRespData, Function(r) tester.Test(r), True, False))
    End Function

    ''' <summary>
    ''' Checks the function settings grid with the shared settings-only test; no tester instance is
    ''' needed because no row counter is involved.
    ''' </summary>
    Private Function UpdateSingleValueRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ResponseFunction)(
                         gridRespFunc, Function(r) MyDataTester.TestRFOnly(r), True, False))
    End Function

    ''' <summary>
    ''' Checks the single value grid through TestSingleValueRespData, which ignores the row counter
    ''' and date ranges.
    ''' </summary>
    Private Function UpdateResponseFunctionRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim tester As New MyDataTester(Me, gridSingVal)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of RespDataWrapper)(gridSingVal, Function(r) tester.TestSingleValueRespData(r), True, False))
    End Function

    ''' <summary>
    ''' Validates grid rows. Instance tests keep a row counter so each wrapper can be paired with
    ''' its date range; the shared tests check function-level settings only.
    ''' </summary>
    Private Class MyDataTester
        ''' <summary>
        ''' Runs the shared full function check with no log passed in.
        ''' </summary>
        Public Function Test(ByVal toTest As ResponseFunction) As Common.Logging.Log
            Return Test(toTest, Nothing)
        End Function

        ''' <summary>
        ''' Validates just the <paramref name="res"/> settings.
        ''' </summary>
        ''' <param name="res">Rf to validate</param>
        ''' <returns>errLog</returns>
        ''' <remarks></remarks>
        Public Shared Function TestRFOnly(res As ResponseFunction) As Common.Logging.Log
            ' Starts from a fresh log, so the settings checks collect their results in a new log.
            Return TestRFOnly(res, New Common.Logging.Log())
        End Function

        ''' <summary>
        ''' Validates just the <paramref name="res"/> settings.
        ''' </summary>
        ''' <param name="res">Rf to validate</param>
        ''' <returns>errLog</returns>
        ''' <remarks></remarks>
        Public Shared Function TestRFOnly(res As ResponseFunction, errLog As Common.Logging.Log) As Common.Logging.Log
            ' Some checks write into the log, while CheckStringID and CheckNotes return an entry
            ' that is added here. CheckHasResponses comes last.
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            res.CheckUnits(errLog)
            res.CheckImprovementType(errLog)
            errLog.AddEntry(res.CheckStringID())
            errLog.AddEntry(res.CheckNotes())
            res.CheckHasResponses(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Single value data has no date range, so it is tested with a text context instead.
        ''' </summary>
        Public Function TestSingleValueRespData(ByVal rdw As RespDataWrapper) As Common.Logging.Log
            Dim singVal As ResponseData = rdw.ResponseData
            Return Test(singVal, "for single value")
        End Function

        Public Sub New(ByVal frm As frmEditDiscreteResponseData, ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
            _grid = grid
            ' Starts at the first data row; for example, with one fixed header row the first Test
            ' call handles grid row 1, which maps to date range index 0.
            _row = grid.Rows.Fixed
            _frm = frm
        End Sub

        ''' <summary>
        ''' Function settings plus the checks that span all limits, objectives, stiffnesses,
        ''' importances and limit-objective relations.
        ''' </summary>
        Public Shared Function Test(ByVal res As ResponseFunction, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            errLog = TestRFOnly(res, errLog)
            res.CheckAllLimits(errLog)
            res.CheckAllObjectives(errLog)
            res.CheckAllLimitStiffnesses(errLog)
            res.CheckAllRelativeImportances(errLog)
            res.CheckAllLimitObjectiveRelationships(errLog)
            res.CheckAllLimitObjectiveTypeRelationships(errLog)
            Return errLog
        End Function
        ''' <summary>
        ''' The counter advances on both paths so the next call maps to the next row. For example,
        ''' if grid row 1 has no data it returns an empty log and row 2 is then tested with date
        ''' range index 1.
        ''' </summary>
        Public Function Test(ByVal rdw As RespDataWrapper) As Common.Logging.Log
            Dim result As ResponseData = rdw.ResponseData
            If result Is Nothing Then
                _row += 1
                Return New Common.Logging.Log
            End If
            ' Calls the form's private GetDateRangeOf, which the nested class can reach, to get
            ' the range shown for the current row.
            Dim dr As DateRange = _frm.GetDateRangeOf(_grid, _row)

            Dim log = Test(result, dr)
            _row += 1
            Return log
        End Function
        ''' <summary>
        ''' Date-range overload: each check is told the range and given an empty context string.
        ''' </summary>
        Public Function Test(ByVal rd As ResponseData, ByVal dr As DateRange) As Common.Logging.Log
            Dim log As New Common.Logging.Log()
            Dim rf As ResponseFunction = _frm.myRespFunc
            Dim context As String = String.Empty
            rf.CheckLimit(rd, dr, log)
            rf.CheckObjective(rd, dr, log)
            rf.CheckLimitStiffness(rd, dr, log)
            rf.CheckRelativeImportance(rd, dr, context, log)
            rf.CheckLimitObjectiveRelationship(rd, context, dr, log)

            rf.CheckLimitObjectiveTypeRelationship(rd, context, dr, log)
            Return log
        End Function
        ''' <summary>
        ''' Context overload, used for single value data where no date range applies.
        ''' </summary>
        Public Function Test(ByVal rd As ResponseData, ByVal context As String) As Common.Logging.Log
            Dim log As New Common.Logging.Log()
            Dim rf As ResponseFunction = _frm.myRespFunc
            rf.CheckLimit(rd, context, log)
            rf.CheckObjective(rd, context, log)
            rf.CheckLimitStiffness(rd, context, log)
            rf.CheckRelativeImportance(rd, context, log)
            rf.CheckLimitObjectiveRelationship(rd, context, log)

            rf.CheckLimitObjectiveTypeRelationship(rd, context, log)
            Return log
        End Function
        Private _frm As frmEditDiscreteResponseData
        Private _grid As C1.Win.C1FlexGrid.C1FlexGrid
        Private _row As Integer
    End Class

    ''' <summary>
    ''' Header tooltips for the function grid and the single value grid, taken from that grid's
    ''' description map.
    ''' </summary>
    Private Sub grid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridRespFunc.MouseMove, gridSingVal.MouseMove
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' To give date ranges on the time grids
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub timeGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCumRespData.MouseMove, gridPerRespData.MouseMove
        ' First tries the column description tooltip; when that reports it handled the move,
        ' nothing else is done. Otherwise, over the date column of a data row, the tip shows that
        ' row's range in the function's date format, and anywhere else the tip is cleared.
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        With grid
            If C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, False, False, True, 8, True) Then Return
            Dim ci As Integer = .MouseCol
            Dim ri As Integer = .MouseRow

            ' Cols.Fixed is the index of the first non-fixed column, where the date of each row is
            ' shown.
            If ci = .Cols.Fixed AndAlso ri >= .Rows.Fixed Then
                Dim cellTip As String = GetDateRangeOf(grid, ri).ToString(myRespFunc.DateDisplayFormat)
                ' Compared first so the same text is not set again on every mouse move.
                If toolTip.GetToolTip(grid) <> cellTip Then toolTip.SetToolTip(grid, cellTip)
            Else
                toolTip.SetToolTip(grid, Nothing)
            End If
        End With

    End Sub


    'gets the date range shown next to a grid row
    Private Function GetDateRangeOf(grid As C1.Win.C1FlexGrid.C1FlexGrid, row As Integer) As DateRange
        ' Returns Nothing for header rows and for rows past the end. For example, with Fixed = 1,
        ' row 3 maps to _allDateRngs index 2.
        With grid.Rows
            If row < .Fixed OrElse row >= .Count Then
                Return Nothing
            Else
                Return _allDateRngs.Item(row - .Fixed)
            End If
        End With
    End Function


    ''' <summary>
    ''' On grid paint when getting the unbound values, grabs from the date ranges the time value for that row.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridRespData_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridCumRespData.GetUnboundValue, gridPerRespData.GetUnboundValue
        ' Column 1 is the unbound date column; it shows the lower date of the row's range.
        If Not e.Col = 1 Then Return 'only want to change the first column
        With DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            Dim f As Integer = .Rows.Fixed
            ' Header rows and out-of-range rows keep the grid's own value.
            If e.Row < f OrElse e.Row >= .Rows.Count Then
                Return
            End If
            ' With Fixed = 1, row 4 shows the lower bound of _allDateRngs index 3.
            e.Value = _allDateRngs.Item(e.Row - f).Lower
        End With
    End Sub

#Region " Event Handlers for ResponseData Framework "


    ''' <summary>
    ''' Bulk changes only repaint. No undo pack is pushed and no checks are flagged here.
    ''' </summary>
    Private Sub myRespFunc_BulkCumulativeResponseDataChange(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData))) Handles myRespFunc.BulkCumulativeResponseDataChange
        gridCumRespData.Invalidate()
    End Sub


    ''' <summary>
    ''' Repaint only, as for the cumulative bulk change.
    ''' </summary>
    Private Sub myRespFunc_BulkPeriodResponseDataChange(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData))) Handles myRespFunc.BulkPeriodResponseDataChange
        gridPerRespData.Invalidate()
    End Sub

    ''' <summary>
    ''' One handler serves both the cumulative and the per-period cancellations, showing why the
    ''' change was refused.
    ''' </summary>
    Private Sub myRespFunc_ChangeCumulativeResponseDataCanceled(sender As ResponseFunction, args As Common.Events.ModifyDependentValueCanceledEventArgs(Of DateRange, ResponseData)) Handles myRespFunc.ChangeCumulativeResponseDataCanceled, myRespFunc.ChangePeriodResponseDataCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeImprovementTypeCanceled(sender As ResponseFunction, args As Common.Events.ModifyValueCanceledEventArgs(Of ImprovementType)) Handles myRespFunc.ChangeImprovementTypeCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeNotesCanceled(sender As Common.Entities.IEntity, args As Common.Events.ModifyValueCanceledEventArgs(Of String)) Handles myRespFunc.ChangeNotesCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeSingleValueResponseDataCanceled(sender As ResponseFunction, args As Common.Events.ModifyValueCanceledEventArgs(Of ResponseData)) Handles myRespFunc.ChangeSingleValueResponseDataCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeStringIDCanceled(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifyValueCanceledEventArgs(Of String)) Handles myRespFunc.ChangeStringIDCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeUnitsCanceled(sender As ResponseFunction, args As Common.Events.ModifyValueCanceledEventArgs(Of String)) Handles myRespFunc.ChangeUnitsCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myRespFunc_ChangeEvaluationModeCanceled(sender As ResponseFunction, args As Common.Events.ModifyValueCanceledEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles myRespFunc.ChangeEvaluationModeCanceled
        ' Unlike the other cancellation handlers, this one passes an extra MMPropChangeCanceled
        ' argument to DisplayCancellationReasons.
        DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    End Sub

    ''' <summary>
    ''' Shared by all three Use flags, since they carry the same Boolean event arguments.
    ''' </summary>
    Private Sub myRespFunc_ChangeUseSingleValueResponseCanceled(sender As ResponseFunction, args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean)) Handles myRespFunc.ChangeUseSingleValueResponseCanceled, myRespFunc.ChangeUsePeriodResponsesCanceled, myRespFunc.ChangeUseCumulativeResponsesCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    ''' <summary>
    ''' The usual reply to a single data change: repaint, push the change's undo pack onto the
    ''' form's stack, then flag checks.
    ''' </summary>
    Private Sub myRespFunc_ChangedCumulativeResponseData(sender As ResponseFunction, args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData)) Handles myRespFunc.ChangedCumulativeResponseData
        gridCumRespData.Invalidate()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub myRespFunc_ChangedEvaluationMode(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of ResponseFunction.EvaluationModeEnum)) Handles myRespFunc.ChangedEvaluationMode
        ' The evaluation mode can change whether the Use columns may be edited, so they are
        ' re-styled.
        ManageUseCheckColumns()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Same reply as the cumulative data change, for the per-period grid.
    ''' </summary>
    Private Sub myRespFunc_ChangedPeriodResponseData(sender As ResponseFunction, args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData)) Handles myRespFunc.ChangedPeriodResponseData
        gridPerRespData.Invalidate()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Same reply for the single value grid.
    ''' </summary>
    Private Sub myRespFunc_ChangedSingleValueResponseData(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of ResponseData)) Handles myRespFunc.ChangedSingleValueResponseData
        gridSingVal.Invalidate()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Turning the flag on enables the grid and reloads one row per date range; turning it off
    ''' disables it and empties it. The curve button and panes follow.
    ''' </summary>
    Private Sub myRespFunc_ChangedUseCumulativeResponses(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myRespFunc.ChangedUseCumulativeResponses
        gridCumRespData.Enabled = args.NewValue
        ManageViewCumulativeNormCurveButton()
        ReloadCumulativeDataSource()
        UndoStack.Push(args.UndoPack)
        ManageResponseDataPanes()

        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    ''' <summary>
    ''' Per-period counterpart of the cumulative flag handler.
    ''' </summary>
    Private Sub myRespFunc_ChangedUsePeriodResponses(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myRespFunc.ChangedUsePeriodResponses
        gridPerRespData.Enabled = args.NewValue
        ManageViewPeriodNormCurveButton()
        ReloadPeriodDataSource()
        UndoStack.Push(args.UndoPack)
        ManageResponseDataPanes()

        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    ''' <summary>
    ''' Reload depends on the single value data existing, so the row count may not follow the flag.
    ''' There is no curve button to manage for this grid.
    ''' </summary>
    Private Sub myRespFunc_ChangedUseSingleValueResponse(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myRespFunc.ChangedUseSingleValueResponse
        gridSingVal.Enabled = args.NewValue
        ReloadSingleValueDataSource()
        UndoStack.Push(args.UndoPack)
        ManageResponseDataPanes()

        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Only the cumulative grid offers the linear copy, which scales the copied limit and objective
    ''' by elapsed intervals.
    ''' </summary>
    Private Sub cmsItemCopyCumDownLinear_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyCumDownLinear.Click
        DoCopyDown(gridCumRespData, "cumulative", "linear", AddressOf LinearTransform)
    End Sub

    ''' <summary>
    ''' Without a transform, DoCopyDown falls back to the constant copy.
    ''' </summary>
    Private Sub cmsItemCopyCumDown_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyCumDown.Click
        DoCopyDown(gridCumRespData, "cumulative")
    End Sub

    Private Sub cmsItemCopyPerDown_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyPerDown.Click
        DoCopyDown(gridPerRespData, "per-period")
    End Sub

    ''' <summary>
    ''' The copy items are enabled only when a non-header cell that is not in column 0 is current,
    ''' at least one row lies below it to copy into, and exactly one row is selected. For example,
    ''' with Rows.Count = 5 and the current row 4, both stay disabled.
    ''' </summary>
    Private Sub cmsCumGrid_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCumGrid.Opening
        Dim rCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCumRespData, False)
        With gridCumRespData
            cmsItemCopyCumDown.Enabled = .Row > 0 AndAlso .Col > 0 AndAlso
                .Row < .Rows.Count - 1 AndAlso rCount = 1
            cmsItemCopyCumDownLinear.Enabled = .Row > 0 AndAlso .Col > 0 AndAlso
                .Row < .Rows.Count - 1 AndAlso rCount = 1
        End With
    End Sub
    ''' <summary>
    ''' Same rule for the per-period grid, which offers only the constant copy.
    ''' </summary>
    Private Sub cmsPerGrid_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPerGrid.Opening
        With gridPerRespData
            cmsItemCopyPerDown.Enabled = .Row > 0 AndAlso .Col > 0 AndAlso
                .Row < .Rows.Count - 1 AndAlso C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerRespData, False) = 1
        End With
    End Sub
    ''' <summary>
    ''' Default transform: every later row gets the source value unchanged.
    ''' </summary>
    Private Function ConstantTransform(ByVal fromDate As Date, ByVal toDate As Date, ByVal value As Double) As Double
        Return value
    End Function
    Private Function LinearTransform(ByVal fromDate As Date, ByVal toDate As Date, ByVal value As Double) As Double
        ' Scales by the number of intervals between the two dates plus one. For example, value 10
        ' with NumTimeIntervals returning 2 gives 30.
        Return value * (myRespFunc.TimeframeProvider.NumTimeIntervals(fromDate, toDate, True) + 1)
    End Function

    ''' <summary>
    ''' Copies the current row's values into every row below it, recording all writes in one undo
    ''' pack. Optionally transformed values are used for limit and objective.
    ''' </summary>
    Private Sub DoCopyDown(ByVal inGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                           ByVal datType As String,
                           Optional ByVal transType As String = "",
                           Optional ByVal transform As Common.Util.UtilFuncs.TernaryFunction(Of Double, Date, Date, Double) = Nothing)
        Dim selCols As IReadOnlyCollection(Of C1.Win.C1FlexGrid.Column) = C1Common.FlexGrid.UtilFuncs.SelectedColumns(inGrid, False)
        ' With no selected columns there is nothing to copy.
        If selCols.Count = 0 Then Return
        If transform Is Nothing Then
            ' Defaulting here also fixes the undo label to "constant".
            transform = AddressOf ConstantTransform
            transType = "constant"
        End If

        Dim i As Integer = inGrid.Row
        Dim fd As Date = GetDateRangeOf(inGrid, i).Lower
        ' Selecting only the date column means the whole row is copied, not individual fields.
        Dim isAll As Boolean = selCols.Count = 1 AndAlso selCols.First.Index = inGrid.Cols.Fixed
        Dim whatAll As String
        If isAll Then
            ' Text for the undo pack label, naming the data type and the source row's start date.
            whatAll = "all " & datType & " data  from " & fd.ToShortDateString
        Else
            whatAll = datType & " data from " & fd.ToShortDateString
        End If

        ' A sequential compound undo, so every write below is undone as one step under a label
        ' such as "Copy per-period data from ... down constant.".
        Dim undos As New Common.Undoing.UndoPack("Copy " & whatAll & " of " & myRespFunc.GetTypeAndIDString & " down " & transType & ".", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
        Dim rd As RespDataWrapper = GetResponseDataWrapper(inGrid, i)

        ' Runs from the row just below the source down to the last grid row.
        For j As Integer = i + 1 To inGrid.Rows.Count - 1
            Dim rdAfter As RespDataWrapper = GetResponseDataWrapper(inGrid, j)
            Dim td As Date = GetDateRangeOf(inGrid, j).Lower
            If isAll Then 'special treat for all rows case
                ' The whole entry is copied first, then limit and objective are overwritten with
                ' transformed values. Reversing the order would replace the transformed values
                ' with the untransformed ones.
                rdAfter.ResponseData(undos) = rd.ResponseData
                rdAfter.Limit(undos) = transform(fd, td, rd.Limit)
                rdAfter.Objective(undos) = transform(fd, td, rd.Objective)
            Else
                For Each col As C1.Win.C1FlexGrid.Column In selCols
                    With col
                        ' The date column is skipped; it has no data to copy.
                        If .Index = inGrid.Cols.Fixed Then
                        ElseIf .Index = inGrid.Cols("Objective").Index Then
                            rdAfter.Objective(undos) = transform(fd, td, rd.Objective)
                        ElseIf .Index = inGrid.Cols("Limit").Index Then
                            rdAfter.Limit(undos) = transform(fd, td, rd.Limit)
                        ElseIf .Index = inGrid.Cols("LimitStiffness").Index Then
                            ' Stiffness, value beyond objective and importance are copied as-is;
                            ' only limit and objective go through the transform.
                            rdAfter.LimitStiffness(undos) = rd.LimitStiffness
                        ElseIf .Index = inGrid.Cols("ValueBeyondObjective").Index Then
                            rdAfter.ValueBeyondObjective(undos) = rd.ValueBeyondObjective
                        ElseIf .Index = inGrid.Cols("RelativeImportance").Index Then
                            rdAfter.RelativeImportance(undos) = rd.RelativeImportance
                        End If
                    End With
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enabled only when cumulative responses are used, a row is selected and a normalizer is
    ''' available. Returns the resulting state. It reads the function directly, so one must be set.
    ''' </summary>
    Private Function ManageViewCumulativeNormCurveButton() As Boolean
        If Not myRespFunc.UseCumulativeResponses Then
            btnViewCumNormCurve.Enabled = False
            Return False
        ElseIf GetSelectedResponseDataWrapper(gridCumRespData) Is Nothing Then
            btnViewCumNormCurve.Enabled = False
            Return False
        Else
            Return ManageViewNormCurveButton(Me.btnViewCumNormCurve)
        End If
    End Function

    ''' <summary>
    ''' Per-period counterpart with the same three conditions.
    ''' </summary>
    Private Function ManageViewPeriodNormCurveButton() As Boolean
        If Not myRespFunc.UsePeriodResponses Then
            btnViewPerNormCurve.Enabled = False
            Return False
        ElseIf GetSelectedResponseDataWrapper(gridPerRespData) Is Nothing Then
            btnViewPerNormCurve.Enabled = False
            Return False
        Else
            Return ManageViewNormCurveButton(Me.btnViewPerNormCurve)
        End If
    End Function

    ''' <summary>
    ''' Enabled only when the driver has a solver, the solver has a fitness assessor and the
    ''' assessor has a normalizer. The click handlers dereference exactly this chain.
    ''' </summary>
    Private Function ManageViewNormCurveButton(btn As Button) As Boolean
        Dim solver = TMODriver.INSTANCE.Solver
        If solver Is Nothing Then
            btn.Enabled = False
            Return False
        End If

        Dim ftnsAssessor = solver.FitnessAssessor
        If ftnsAssessor Is Nothing Then
            btn.Enabled = False
            Return False
        End If

        If ftnsAssessor.Normalizer Is Nothing Then
            btn.Enabled = False
            Return False
        End If

        ' All links in the chain exist, so the curve can be built.
        btn.Enabled = True
        Return True

    End Function

    ''' <summary>
    ''' Builds the normalization curve for the selected per-period entry and shows it in a non-modal
    ''' dialog. The button is only enabled when a row is selected and the chain exists.
    ''' </summary>
    Private Sub btnViewPerNormCurve_Click(sender As Object, e As System.EventArgs) Handles btnViewPerNormCurve.Click
        Dim RespData As RespDataWrapper = GetSelectedResponseDataWrapper(gridPerRespData)
        Dim normalizer = TMODriver.INSTANCE.Solver.FitnessAssessor.Normalizer
        Dim ucc = New Common.Curves.GUI.CurveChooserControl(normalizer.CreateCurve(myRespFunc, RespData.ResponseData), False)
        Dim dlg As New BasicDialog(Of Common.Curves.GUI.CurveChooserControl)(ucc, True, True)
        dlg.Show()
    End Sub
    ''' <summary>
    ''' Cumulative counterpart of the per-period curve viewer.
    ''' </summary>
    Private Sub btnViewCumNormCurve_Click(sender As Object, e As System.EventArgs) Handles btnViewCumNormCurve.Click
        Dim RespData As RespDataWrapper = GetSelectedResponseDataWrapper(gridCumRespData)
        Dim normalizer = TMODriver.INSTANCE.Solver.FitnessAssessor.Normalizer
        Dim ucc = New Common.Curves.GUI.CurveChooserControl(normalizer.CreateCurve(myRespFunc, RespData.ResponseData), False)
        Dim dlg As New BasicDialog(Of Common.Curves.GUI.CurveChooserControl)(ucc, True, True)
        dlg.Show()
    End Sub
    ''' <summary>
    ''' The selected row decides whether a curve can be shown, so each selection change re-evaluates
    ''' the button.
    ''' </summary>
    Private Sub gridPerRespData_SelChange(sender As Object, e As System.EventArgs) Handles gridPerRespData.SelChange
        ManageViewPeriodNormCurveButton()
    End Sub
    Private Sub gridCumRespData_SelChange(sender As Object, e As System.EventArgs) Handles gridCumRespData.SelChange
        ManageViewCumulativeNormCurveButton()
    End Sub

    ''' <summary>
    ''' A new solver may or may not have an assessor, so both buttons are re-evaluated. The assessor
    ''' subscription is moved from the old solver to the new one so the form keeps following the
    ''' current chain.
    ''' </summary>
    Private Sub driver_ChangedSolver(who As TMODriver, e As ModifiedValueWithUndoEventArgs(Of SolverInterface))
        ManageViewPeriodNormCurveButton()
        ManageViewCumulativeNormCurveButton()
        If e.OldValue IsNot Nothing Then
            RemoveHandler e.OldValue.ChangedFitnessAssessor, AddressOf solver_ChangedFitnessAssessor
        End If
        If e.NewValue IsNot Nothing Then
            AddHandler e.NewValue.ChangedFitnessAssessor, AddressOf solver_ChangedFitnessAssessor
        End If
    End Sub
    ''' <summary>
    ''' Same idea one level down: the buttons are refreshed and the normalizer subscription moves to
    ''' the new assessor.
    ''' </summary>
    Private Sub solver_ChangedFitnessAssessor(who As SolverInterface, e As ModifiedValueWithUndoEventArgs(Of FitnessAssessor))
        ManageViewPeriodNormCurveButton()
        ManageViewCumulativeNormCurveButton()
        If e.OldValue IsNot Nothing Then
            RemoveHandler e.OldValue.ChangedNormalizer, AddressOf ftnsAssessor_ChangedNormalizer
        End If
        If e.NewValue IsNot Nothing Then
            AddHandler e.NewValue.ChangedNormalizer, AddressOf ftnsAssessor_ChangedNormalizer
        End If
    End Sub
    ''' <summary>
    ''' A normalizer appearing or disappearing flips the curve buttons.
    ''' </summary>
    Private Sub ftnsAssessor_ChangedNormalizer(who As FitnessAssessor, e As ModifiedValueWithUndoEventArgs(Of Normalizer))
        ManageViewPeriodNormCurveButton()
        ManageViewCumulativeNormCurveButton()
    End Sub

    ''' <summary>
    ''' Settings changes flag checks and push the change's undo pack.
    ''' </summary>
    Private Sub myRespFunc_ChangedImprovementType(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of ImprovementType)) Handles myRespFunc.ChangedImprovementType
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub


    Private Sub myRespFunc_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myRespFunc.ChangedStringID
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRespFunc_ChangedUnits(sender As ResponseFunction, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myRespFunc.ChangedUnits
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub


    Private Sub myRespFunc_ChangedNotes(sender As Common.Entities.IEntity, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myRespFunc.ChangedNotes
        ' Unlike the other change handlers, notes changes pass True as the fourth flag too.
        Me.NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub cmsItemPerCopyWithHead_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemPerCopyWithHead.Click
        ' Copies the per-period grid to the clipboard with all header rows and columns.
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridPerRespData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPerCopyWithoutHead_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemPerCopyWithoutHead.Click
        ' Copies only the data cells, without headers.
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridPerRespData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub
    Private Sub cmsItemCumCopyWithHead_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCumCopyWithHead.Click
        ' Cumulative grid copy including headers.
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridCumRespData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCumCopyWithoutHead_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCumCopyWithoutHead.Click
        ' Cumulative grid copy without headers.
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridCumRespData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' All the response functions that can be moved between, including the one being edited
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _others As IReadOnlyList(Of ResponseFunction)
    ''' <summary>
    ''' The current function is located by the unique-ID comparer, not by reference. At the first
    ''' position, or when it is not found, nothing happens.
    ''' </summary>
    Private Sub btnPrev_Click(sender As System.Object, e As System.EventArgs) Handles btnPrev.Click
        If myRespFunc Is Nothing Then Return
        Dim idx = _others.IndexOf(myRespFunc, Common.Identified.UniquelyIdentifiedComparer(Of ResponseFunction).INSTANCE)
        If idx <= 0 Then Return
        ' Going through the property reloads every grid and raises
        ' SelectedResponseFunctionChanged.
        Me.ResponseFunction = _others(idx - 1)
    End Sub
    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        If myRespFunc Is Nothing Then Return
        ' Same lookup as Previous; at the last position nothing happens.
        Dim idx = _others.IndexOf(myRespFunc, Common.Identified.UniquelyIdentifiedComparer(Of ResponseFunction).INSTANCE)
        If idx = _others.Count - 1 Then Return
        Me.ResponseFunction = _others(idx + 1)

    End Sub

    ''' <summary>
    ''' The button shows the previous function's 1-based position. For example, with the current
    ''' function at index 2 of 5, it reads "Previous (2 of 5)" and its tooltip names that function.
    ''' </summary>
    Private Sub ManagePreviousButton()
        ' The text is reset first, so the position suffix is never appended twice.
        btnPrev.Text = "Previous"
        If myRespFunc Is Nothing OrElse _others.Count = 0 Then
            btnPrev.Enabled = False
            toolTip.SetToolTip(btnPrev, Nothing)
            Return
        End If
        Dim idx = _others.IndexOf(myRespFunc, Common.Identified.UniquelyIdentifiedComparer(Of ResponseFunction).INSTANCE)
        If idx > 0 Then
            btnPrev.Enabled = True
            toolTip.SetToolTip(btnPrev, "Move To: " & _others(idx - 1).StringID)
            btnPrev.Text &= " (" & CStr(idx) & " of " & CStr(_others.Count) & ")"
        Else
            btnPrev.Enabled = False
            toolTip.SetToolTip(btnPrev, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The button shows the next function's 1-based position. For example, with index 2 of 5, it
    ''' reads "Next (4 of 5)".
    ''' </summary>
    Private Sub ManageNextButton()
        btnNext.Text = "Next"
        If myRespFunc Is Nothing OrElse _others.Count = 0 Then
            btnNext.Enabled = False
            toolTip.SetToolTip(btnNext, Nothing)
            Return
        End If
        Dim idx = _others.IndexOf(myRespFunc, Common.Identified.UniquelyIdentifiedComparer(Of ResponseFunction).INSTANCE)
        If idx < _others.Count - 1 Then
            btnNext.Enabled = True
            toolTip.SetToolTip(btnNext, "Move To: " & _others(idx + 1).StringID)
            btnNext.Text &= " (" & CStr(idx + 2) & " of " & CStr(_others.Count) & ")"
        Else
            btnNext.Enabled = False
            toolTip.SetToolTip(btnNext, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds the combo strings once. Relative importance gets the 101 values 0, 0.1, ... 10, each
    ''' preceded by "|". The enum strings list every name followed by "|".
    ''' </summary>
    Shared Sub New()
        For rel = 0 To 100
            ' The text of each value follows the current culture's number format.
            REL_IMPS_COMBO_STR = REL_IMPS_COMBO_STR & "|" & (rel / 10).ToString
        Next
        For Each entry In [Enum].GetValues(GetType(ResponseFunction.ValueBeyondObjective))
            VBO_COMBO_STR &= entry.ToString & "|"
        Next
        For Each entry In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            LIM_STIFF_COMBO_STR &= entry.ToString & "|"
        Next
        For Each entry In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= entry.ToString & "|"
        Next
    End Sub

    ''' <summary>
    ''' The combo strings offered in the grid columns
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared REL_IMPS_COMBO_STR As String
    ''' <summary>
    ''' Filled by the shared constructor before any form instance assigns them in OnLoad.
    ''' </summary>
    Private Shared LIM_STIFF_COMBO_STR As String
    Private Shared VBO_COMBO_STR As String 'value beyond objective
    Private Shared EVAL_MODE_COMBO_STR As String

    ''' <summary>
    ''' The designer-only constructor leaves myRespFunc and _others unset.
    ''' </summary>
    Protected Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must be used to instantiate a <see cref="frmEditDiscreteResponseData"/>. 
    ''' Can select any <see cref="ResponseFunction"/> to change the data for by specifying
    ''' <paramref name="respFunc"/> as long as it is in <paramref name="others"/>.
    ''' If <paramref name="others"/> is left as <c>Nothing</c>, then all functions
    ''' will only include <paramref name="respFunc"/>.
    ''' </summary>
    ''' <param name="respFunc">Required function to affect.  Must be found in <paramref name="others"/>.
    ''' Will set <see cref="ResponseFunction"/>.</param>
    ''' <param name="others">Optional list of functions to move between.</param>
    Public Sub New(ByVal respFunc As ResponseFunction, utils As Utilities, Optional ByVal others As IReadOnlyList(Of ResponseFunction) = Nothing)
        ' The field is set directly rather than through the property, so no reload or event
        ' happens before the controls are loaded; OnLoad does the first load.
        MyBase.New(Nothing, utils)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        myRespFunc = respFunc
        ' With no list given, a one-item list holding only this function is used, so Previous and
        ' Next both stay disabled.
        If others Is Nothing Then 'make sure 'other' list is not nothing
            Dim tmp As New Common.Collections.List(Of ResponseFunction)(1)
            tmp.Add(respFunc)
            _others = tmp
        Else
            'be sure single function to move data for belongs to other functions!
            If Not others.Contains(respFunc) Then
                ' The list is checked with Contains; navigation later finds the function with the
                ' unique-ID comparer instead.
                Throw New Common.Exceptions.ApplicationError("The supplied " & respFunc.GetTypeAndIDString() & " is not part of the supplied list of response functions to serve as the list to move about.")
            End If
            _others = others
        End If

    End Sub

#End Region


End Class
