' Ties three contribution plots (plotUnavail, plotFailRate, plotDowntime) to one shared set of
' inputs: a function combo box, a date-range grid, an equation-term grid, sort and display radio
' buttons and a max-terms text box. Each public property setter passes its value to all three
' plots, and each getter reads it back from plotUnavail alone. When code sets a property, the
' matching Reset* helper updates the input control with that control's handlers detached, so the
' change is not pushed back into the plots. User edits on the input controls go the other way,
' straight into the plots. The date-range grid is rebuilt from the timeframe provider whenever the
' provider is replaced or raises a change event. OnLoad must run before the controls reflect plot
' state, since it seeds the term limit, fills both grids and syncs the checks and tabs.
Option Strict On 
Option Explicit On 
Option Infer On 
''' ucAllFunctionContribPlots.vb 
''' 
''' This user control provides the capability to view an interactive
''' group of plots displaying the unavailability, downtime, and 
''' failure rate upgrade contribution (if any) for a function.

#Region "Imports statements"
Imports Common.Collections
Imports Common.Events
Imports Common.Identified
Imports Common.Logging.GUI
Imports Common.Time
#End Region

Public Class ucAllFunctionContribPlots
#Region "Message Managers"
    ''' <summary>
    ''' Shared by every instance and built once in the shared constructor; it shows an OK dialog
    ''' carrying the error log text below whenever the term-count input fails validation.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidTermCountInput As LogMessageManager

    Shared Sub New()
        MMInvalidTermCountInput = New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK _
            , New Size(400, 100) _
            , Nothing _
            , "" _
            , "" _
            , 20 _
            , True _
            , False _
            , "Invalid Term Count")
        MMInvalidTermCountInput.Log = New Common.Logging.Log(Common.Logging.LogCategories.Error _
                                                     , "The input to the max shown terms text field must be a non-negative number or the value -1 to show all terms.")
    End Sub

#End Region

#Region "Local Variables"
    ''' <summary>
    ''' Terms whose ChangedStringID events this control has subscribed to, kept so the subscriptions
    ''' can be detached again on reload and on dispose.
    ''' </summary>
    Private ReadOnly _gridTiedEqTerms As New LinkedList(Of IEquationTerm)
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Every other constructor chains here first, so the designer controls exist before any
    ''' property setter touches the grids or plots.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal tp As ITimeframeProvider)
        Me.New()
        Me.TimeframeProvider = tp
    End Sub

    Public Sub New(ByVal funcSrc As System.ComponentModel.IBindingList)
        Me.New()
        Me.FunctionSource = funcSrc
    End Sub

    ''' <summary>
    ''' FunctionSource is assigned before TimeframeProvider; the provider setter rebuilds the
    ''' date-range grid, so InitializeComponent must already have run.
    ''' </summary>
    Public Sub New(ByVal tp As ITimeframeProvider _
        , ByVal funcSrc As ComponentModel.IBindingList)
        Me.New()
        Me.FunctionSource = funcSrc
        Me.TimeframeProvider = tp
    End Sub
#End Region


#Region "Properties"
    <System.ComponentModel.Browsable(False)> _
    Public Property FunctionSource As System.ComponentModel.IBindingList
        Get
            ' Returns the stored list itself, not a copy.
            FunctionSource = myFuncSource
        End Get
        Set(value As Global.System.ComponentModel.IBindingList)
            ' Reassigning the same list is skipped, so the binding source is not reset for
            ' nothing.
            If value Is myFuncSource Then Exit Property
            myFuncSource = value
            FunctionBindingSource.DataSource = myFuncSource
        End Set
    End Property
    Private WithEvents myFuncSource As ComponentModel.IBindingList


    <System.ComponentModel.Browsable(False)> _
    Public Property TimeframeProvider As ITimeframeProvider
        Get
            TimeframeProvider = myTimeProvider
        End Get
        Set(value As ITimeframeProvider)
            ' Same-reference guard; otherwise the WithEvents assignment below moves the
            ' ChangedNumTimeIntervals, ChangedStartDate and ChangedTimeUnits handlers from the old
            ' provider to the new one before the grid is rebuilt.
            If value Is myTimeProvider Then Exit Property
            myTimeProvider = value
            ReloadDateRangeGrid()
        End Set
    End Property
    Private WithEvents myTimeProvider As ITimeframeProvider

    <System.ComponentModel.Browsable(False)> _
    Public Property Redraw(Optional ByVal rebuild As Boolean = True) As Boolean
        Get
            ' Redraw state is read from plotUnavail alone; the rebuild argument has no effect on
            ' the result.
            Redraw = plotUnavail.Redraw()
        End Get
        Set(value As Boolean)
            ' The comparison calls the getter, so the three plots are only written when
            ' plotUnavail's state differs from the requested value.
            If value = Redraw Then Exit Property
            plotUnavail.Redraw = value
            plotFailRate.Redraw = value
            plotDowntime.Redraw = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property [Function] As DRANONO.Function
        Get
            [Function] = plotUnavail.Function
        End Get
        Set(prop_value As DRANONO.Function)
            ' The guard compares against plotUnavail's function, because it stands for all three
            ' plots.
            If prop_value Is Me.Function Then Exit Property
            plotUnavail.Function = prop_value
            plotFailRate.Function = prop_value
            plotDowntime.Function = prop_value
            ' Moves the combo box to the same function with its change handler detached; without
            ' this the combo would keep showing the previous function while the plots show the new
            ' one.
            ResetFunctionSelection(prop_value)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CurrentTerm As IEquationTerm
        Get
            CurrentTerm = plotUnavail.CurrentTerm()
        End Get
        Set(curTerm As IEquationTerm)
            If curTerm Is CurrentTerm Then Exit Property
            plotUnavail.CurrentTerm = curTerm
            plotFailRate.CurrentTerm = curTerm
            plotDowntime.CurrentTerm = curTerm
            ' Selects the grid row holding curTerm without raising gridEqTerms_SelChange, which
            ' would otherwise push the same term back into the plots.
            ResetEquationTermRowSelection(curTerm)
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property CurrentDateRange As DateRange
        Get
            CurrentDateRange = plotUnavail.CurrentDateRange()
        End Get
        Set(curDR As DateRange)
            If curDR Is CurrentDateRange Then Exit Property
            plotUnavail.CurrentDateRange = curDR
            plotFailRate.CurrentDateRange = curDR
            plotDowntime.CurrentDateRange = curDR
            ' Selects the grid row holding curDR while SelChange is detached; if no row holds that
            ' exact object, the grid selection stays as it was.
            ResetDateRangeRowSelection(curDR)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property UpgradeConfiguration As SOSUpgradeConfiguration
        Get
            UpgradeConfiguration = plotUnavail.UpgradeConfiguration
        End Get
        Set(configuration As SOSUpgradeConfiguration)
            If configuration Is UpgradeConfiguration Then Exit Property
            plotUnavail.UpgradeConfiguration = configuration
            plotFailRate.UpgradeConfiguration = configuration
            plotDowntime.UpgradeConfiguration = configuration
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property MaxShownTerms As Integer
        Get
            MaxShownTerms = plotUnavail.MaxShownTerms
        End Get
        Set(prop_value As Integer)
            ' Only the plots are updated here; txtNumTerms is written in OnLoad and by the Escape
            ' key.
            If prop_value = MaxShownTerms Then Exit Property
            plotUnavail.MaxShownTerms = prop_value
            plotFailRate.MaxShownTerms = prop_value
            plotDowntime.MaxShownTerms = prop_value
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property ShowControls As Boolean
        Get
            ShowControls = _showControls
        End Get
        Set(prop_value As Boolean)
            If prop_value = _showControls Then Exit Property
            _showControls = prop_value
            ' Showing or hiding the control panel changes how wide the chart tabs can be, so the
            ' layout is recomputed on every change.
            UpdateLayout()
        End Set
    End Property
    Private _showControls As Boolean = True

    <System.ComponentModel.Category("Behavior")> _
    Public Property ShowBaseline As Boolean
        Get
            ShowBaseline = plotUnavail.ShowBaseline
        End Get
        Set(prop_value As Boolean)
            If prop_value = ShowBaseline Then Exit Property
            plotUnavail.ShowBaseline = prop_value
            plotFailRate.ShowBaseline = prop_value
            plotDowntime.ShowBaseline = prop_value
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property AllowMaxTermsControl As Boolean
        Get
            AllowMaxTermsControl = txtNumTerms.Enabled
        End Get
        Set(prop_value As Boolean)
            If prop_value = AllowMaxTermsControl Then Exit Property
            ' Enabled on the text box doubles as the stored flag, so the getter reads it back
            ' directly.
            txtNumTerms.Enabled = prop_value
        End Set
    End Property


    <System.ComponentModel.Category("Behavior")> _
    Public Property DisplayType As ucFctnContribPlot.DisplayTypeEnum
        Get
            DisplayType = plotUnavail.DisplayType
        End Get
        Set(prop_value As ucFctnContribPlot.DisplayTypeEnum)
            If prop_value = DisplayType Then Exit Property
            plotUnavail.DisplayType = prop_value
            plotFailRate.DisplayType = prop_value
            plotDowntime.DisplayType = prop_value
            ' After the plots change, the radio buttons and tab pages are brought into line;
            ' ResetDisplayChecks detaches its handlers, so setting the checks does not re-enter
            ' this setter.
            ResetDisplayChecks()
            ManageControlTabs()
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property SortDirection As System.ComponentModel.ListSortDirection
             Get
                 SortDirection = plotUnavail.SortDirection
             End Get
             Set(dir As System.ComponentModel.ListSortDirection)
                 If dir = SortDirection Then Exit Property
                 plotUnavail.SortDirection = dir
                 plotFailRate.SortDirection = dir
                 plotDowntime.SortDirection = dir
                 ' Sets the radio buttons to match without firing their CheckedChanged handlers.
                 ResetSortChecks()
             End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property AllowSortControl As Boolean
        Get
            AllowSortControl = rbAscending.Enabled
        End Get
        Set(prop_value As Boolean)
            If prop_value = AllowSortControl Then Exit Property
            ' Both buttons share one flag, read back from rbAscending.
            rbAscending.Enabled = prop_value
            rbDescending.Enabled = prop_value
        End Set
    End Property

#End Region
	

#Region "Internal Methods"
    Protected Overridable ReadOnly Property ContributionType As String
        Get
            ' Subclasses can override this; the base class returns an empty string.
            ContributionType = String.Empty
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Drawing is suspended so the three term-limit changes below do not each repaint the
        ' plots.
        Redraw() = False
        Try
            plotUnavail.MaxShownTerms = 20
            plotFailRate.MaxShownTerms = 20
            plotDowntime.MaxShownTerms = 20
        Finally
            Redraw() = True
        End Try
        ' Keeps the text box in step with the plots' starting limit of 20.
        txtNumTerms.Text = CType(20, String)

        ' The grids are filled before ManageControlTabs runs, because it selects row 1 of
        ' whichever grid is active and only does so when that grid has more than one row.
        ReloadDateRangeGrid()
        ReloadEquationTermsGrid()
        ResetSortChecks()
        ResetDisplayChecks()
        ManageControlTabs()
        UpdateLayout()
    End Sub

    Private Function GetSelectedFunction() As ModelFunction
        Dim selected_item As Object = comboFuncs.SelectedItem
        ' CType throws if the combo holds an item that is not a ModelFunction; with no selection
        ' it yields Nothing.
        Return CType(selected_item, ModelFunction)
    End Function


    Private Function GetSelectedDateRange() As DateRange
        With gridDateRanges
            ' Items are stored in column 0 only, so a header row (including Row = -1 after a
            ' cleared selection) or any other column gives Nothing.
            If .Row < .Rows.Fixed OrElse .Col <> 0 Then Return Nothing
            ' TryCast gives Nothing rather than throwing if the cell holds something other than a
            ' DateRange.
            Return TryCast(.Item(.Row, .Col), DateRange)
        End With
    End Function

    Private Function GetSelectedEquationTerm() As IEquationTerm
        With gridEqTerms
            If .Row < .Rows.Fixed OrElse .Col <> 0 Then Return Nothing
            Return TryCast(.Item(.Row, .Col), IEquationTerm)
        End With
    End Function

    Private Sub comboFuncs_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboFuncs.SelectedValueChanged
        ' The term grid is reloaded before the plots are changed; both read the new selection from
        ' the combo through GetSelectedFunction.
        ReloadEquationTermsGrid()
        ResetAllFunctions()
    End Sub

    Private Sub ResetAllFunctions()

        ' A missing or cleared selection passes Nothing to all three plots.
        Dim forFunc As ModelFunction = GetSelectedFunction()

        plotUnavail.Function = forFunc
        plotDowntime.Function = forFunc
        plotFailRate.Function = forFunc
    End Sub

    Private Sub txtNumTerms_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumTerms.KeyPress
        ' Validating normally fires only when focus leaves the box, so Enter runs it by hand and
        ' applies the value only if it was not cancelled.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Dim c As New System.ComponentModel.CancelEventArgs
            txtNumTerms_Validating(sender, c)
            If c.Cancel Then Exit Sub
            txtNumTerms_Validated(sender, EventArgs.Empty)
            ' Marks the key as handled so the text box does not process the Enter character
            ' itself.
            e.Handled = True
        ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
            ' Escape throws away the edit and shows the limit the plots are using now, taken from
            ' plotDowntime.
            txtNumTerms.Text = plotDowntime.MaxShownTerms.ToString
            e.Handled = True
        End If
    End Sub


    Private Sub txtNumTerms_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumTerms.Validated
        ' Integer.Parse relies on Validating having already accepted the text; this handler runs
        ' only after validation succeeds or after the Enter path checked it.
        Dim numTerms As Integer = Integer.Parse(txtNumTerms.Text)
        plotDowntime.MaxShownTerms = numTerms
        plotFailRate.MaxShownTerms = numTerms
        plotUnavail.MaxShownTerms = numTerms
    End Sub

    Private Sub rbAscending_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAscending.CheckedChanged
        ' CheckedChanged also fires on the button being cleared, so only the newly checked button
        ' applies its direction.
        If rbAscending.Checked = True Then
            plotDowntime.SortDirection = System.ComponentModel.ListSortDirection.Ascending
            plotFailRate.SortDirection = System.ComponentModel.ListSortDirection.Ascending
            plotUnavail.SortDirection = System.ComponentModel.ListSortDirection.Ascending
        End If
    End Sub

    Private Sub rbDescending_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDescending.CheckedChanged
        If rbDescending.Checked = True Then
            plotDowntime.SortDirection = System.ComponentModel.ListSortDirection.Descending
            plotFailRate.SortDirection = System.ComponentModel.ListSortDirection.Descending
            plotUnavail.SortDirection = System.ComponentModel.ListSortDirection.Descending
        End If
    End Sub

    Private Sub txtNumTerms_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumTerms.Validating
        Dim text_contents As String = txtNumTerms.Text
        Dim n As Integer = -1
        ' Accepts any integer of -1 or more: "0" and "-1" pass, while "-2" or "abc" show the
        ' dialog and cancel, which keeps focus in the box.
        If Not Integer.TryParse(text_contents, n) OrElse n < -1 Then
            MMInvalidTermCountInput.Show()
            e.Cancel = True
        Else

        End If

    End Sub


    Private Sub ReloadEquationTermsGrid()
        With gridEqTerms
            ' The update block is closed in Finally, so the early Exit Sub below still ends it.
            .BeginUpdate()
            Try
                Dim rows As C1.Win.C1FlexGrid.RowCollection = .Rows
                ' Handlers are detached before the tracking list is cleared; clearing first would
                ' lose track of the terms still subscribed.
                RemoveAllEqTermGridHandlers()

                _gridTiedEqTerms.Clear()
                ' Cuts the grid down to its header rows only.
                rows.Count = rows.Fixed

                Dim forFunc As ModelFunction = GetSelectedFunction()
                ' With no function selected the grid stays empty.
                If (forFunc Is Nothing) Then
                    Exit Sub
                End If

                Dim config As SOSUpgradeConfiguration = plotUnavail.UpgradeConfiguration()


                rows = Nothing
            Finally
                .EndUpdate()
            End Try
        End With

    End Sub

    Private Sub AddEqTermGridHandlers(ByVal et As IEquationTerm)
        If et Is Nothing Then Exit Sub

        ' The grid is repainted whenever a tied term's string ID changes, so cells showing that
        ' term are redrawn.
        AddHandler et.ChangedStringID, New Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, ModifiedValueWithUndoEventArgs(Of String))(AddressOf eqTerm_ChangedStringID_ForGrid)

    End Sub

    Private Sub RemoveEqTermGridHandlers(ByVal et As IEquationTerm)
        If et Is Nothing Then Exit Sub

        ' A fresh delegate detaches the earlier one because delegates to the same method on the
        ' same instance compare equal.
        RemoveHandler et.ChangedStringID, New Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, ModifiedValueWithUndoEventArgs(Of String))(AddressOf eqTerm_ChangedStringID_ForGrid)


    End Sub

    Private Sub RemoveAllEqTermGridHandlers()
        For Each et As IEquationTerm In _gridTiedEqTerms
            ' The list itself is not changed here; callers clear it afterward when needed.
            RemoveEqTermGridHandlers(et)
        Next

    End Sub

    Private Sub eqTerm_ChangedStringID_ForGrid(ByVal who As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        gridEqTerms.Invalidate()
    End Sub

    Private Sub ReloadDateRangeGrid()
        With gridDateRanges
            .BeginUpdate()
            Try
                Dim rows As C1.Win.C1FlexGrid.RowCollection = .Rows
                ' The grid always drops back to its header rows first, so a missing provider
                ' leaves it empty instead of stale.
                rows.Count = rows.Fixed
                If myTimeProvider Is Nothing Then Exit Sub

                Dim enumer As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges
                ' Rows are added in one step and then filled in column 0 from the first data row:
                ' with one fixed row and three ranges, Count becomes 4 and the ranges go in rows 1
                ' to 3, in the order the set returns them.
                rows.Count += enumer.Count
                Dim dr As Integer = rows.Fixed
                For Each d As DateRange In enumer
                    rows(dr)(0) = d
                    dr += 1
                Next
                rows = Nothing
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub
    Private Sub myTimeProvider_ChangedNumTimeIntervals(ByVal sender As ITimeframeProvider, ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myTimeProvider.ChangedNumTimeIntervals
        ' Any change to the interval count, start date or time units rebuilds the whole list of
        ' ranges.
        ReloadDateRangeGrid()
    End Sub

    Private Sub myTimeProvider_ChangedStartDate(ByVal sender As ITimeframeProvider, ByVal args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myTimeProvider.ChangedStartDate
        ReloadDateRangeGrid()
    End Sub

    Private Sub myTimeProvider_ChangedTimeUnits(ByVal sender As ITimeframeProvider, ByVal args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myTimeProvider.ChangedTimeUnits
        ReloadDateRangeGrid()
    End Sub

    Private Sub gridDateRanges_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridDateRanges.SelChange
        ' A selection on a header row or outside column 0 sends Nothing to all three plots.
        Dim selected As DateRange = Me.GetSelectedDateRange()
        plotDowntime.CurrentDateRange = selected
        plotFailRate.CurrentDateRange = selected
        plotUnavail.CurrentDateRange = selected
    End Sub

    Private Sub gridEqTerms_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEqTerms.SelChange
        ' A selection on a header row or outside column 0 sends Nothing as the current term.
        Dim selected As IEquationTerm = Me.GetSelectedEquationTerm()
        plotDowntime.CurrentTerm = selected
        plotFailRate.CurrentTerm = selected
        plotUnavail.CurrentTerm = selected
    End Sub


    Private Sub rbAllTerms_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAllTerms.CheckedChanged

        If rbAllTerms.Checked = True Then
            ' Goes through the DisplayType property rather than the plots, so the tabs and checks
            ' are updated along with them.
            Me.DisplayType = ucFctnContribPlot.DisplayTypeEnum.AllTerms
        End If
    End Sub


    Private Sub rbSingleTerm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSingleTerm.CheckedChanged
        If rbSingleTerm.Checked = True Then
            Me.DisplayType = ucFctnContribPlot.DisplayTypeEnum.SingleTerm
        End If
    End Sub

    Private Sub ResetSortChecks()

        ' Handlers are detached so setting Checked below does not write the sort direction back
        ' into the plots.
        RemoveHandler rbAscending.CheckedChanged, AddressOf rbAscending_CheckedChanged
        RemoveHandler rbDescending.CheckedChanged, AddressOf rbDescending_CheckedChanged
        ' Any direction other than Ascending checks the descending button.
        If plotUnavail.SortDirection = System.ComponentModel.ListSortDirection.Ascending Then
            rbAscending.Checked = True
        Else
            rbDescending.Checked = True
        End If
        AddHandler rbAscending.CheckedChanged, AddressOf rbAscending_CheckedChanged
        AddHandler rbDescending.CheckedChanged, AddressOf rbDescending_CheckedChanged
    End Sub

    Private Sub ResetDisplayChecks()
        RemoveHandler rbAllTerms.CheckedChanged, AddressOf rbAllTerms_CheckedChanged
        RemoveHandler rbSingleTerm.CheckedChanged, AddressOf rbSingleTerm_CheckedChanged

        ' Any display type other than SingleTerm checks the all-terms button.
        If plotUnavail.DisplayType = ucFctnContribPlot.DisplayTypeEnum.SingleTerm Then
            rbSingleTerm.Checked = True
        Else
            rbAllTerms.Checked = True
        End If
        AddHandler rbAllTerms.CheckedChanged, AddressOf rbAllTerms_CheckedChanged
        AddHandler rbSingleTerm.CheckedChanged, AddressOf rbSingleTerm_CheckedChanged
    End Sub

    Private Sub ResetFunctionSelection(ByVal forFunc As DRANONO.Function)
        RemoveHandler comboFuncs.SelectedValueChanged, AddressOf comboFuncs_SelectedValueChanged
        With comboFuncs
            For Each obj As Object In .Items
                ' Matching is by reference; if no item is the given function, the combo keeps its
                ' current selection.
                If obj Is forFunc Then
                    comboFuncs.SelectedItem = obj
                    Exit For
                End If
            Next
        End With
        AddHandler comboFuncs.SelectedValueChanged, AddressOf comboFuncs_SelectedValueChanged
    End Sub


    Private Sub ResetEquationTermRowSelection(ByVal forTerm As IEquationTerm)
        RemoveHandler gridEqTerms.SelChange, AddressOf gridEqTerms_SelChange

        With gridEqTerms.Rows
            ' Scans only data rows and compares column 0 by reference, stopping at the first
            ' match.
            For r As Integer = .Fixed To .Count - 1
                Dim et As IEquationTerm = TryCast(.Item(r)(0), IEquationTerm)
                If et Is forTerm Then
                    gridEqTerms.Row = r
                    Exit For
                End If
            Next
        End With
        AddHandler gridEqTerms.SelChange, AddressOf gridEqTerms_SelChange

    End Sub

    Private Sub ResetDateRangeRowSelection(ByVal toDR As DateRange)
        RemoveHandler gridDateRanges.SelChange, AddressOf gridDateRanges_SelChange

        With gridDateRanges.Rows
            For r As Integer = .Fixed To .Count - 1
                Dim dr As DateRange = TryCast(.Item(r)(0), DateRange)
                If dr Is toDR Then
                    gridDateRanges.Row = r
                    Exit For
                End If
            Next
        End With
        AddHandler gridDateRanges.SelChange, AddressOf gridDateRanges_SelChange
    End Sub

    Private Sub ManageControlTabs()
        ' All-terms mode clears the term selection, so GetSelectedEquationTerm returns Nothing,
        ' and picks the first date range; single-term mode does the reverse.
        If plotUnavail.DisplayType = ucFctnContribPlot.DisplayTypeEnum.AllTerms Then
            tcControls.SelectedTab = tpAllTerms
            tpAllTerms.Enabled = True
            tpSingleTerm.Enabled = False
            gridEqTerms.Row = -1
            ' A count above 1 assumes exactly one fixed header row, so row 1 is the first data
            ' row.
            If (gridDateRanges.Rows.Count > 1) Then
                gridDateRanges.Row = 1
            End If
        Else
            tcControls.SelectedTab = tpSingleTerm
            tpSingleTerm.Enabled = True
            tpAllTerms.Enabled = False
            If (gridEqTerms.Rows.Count > 1) Then
                gridEqTerms.Row = 1
            End If
            gridDateRanges.Row = -1
        End If
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents fields removes the Handles-clause subscriptions to the function list
    ''' and the timeframe provider.
    ''' </summary>
    Private Sub ucAllFunctionContribPlots_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveAllEqTermGridHandlers()
        myFuncSource = Nothing
        myTimeProvider = Nothing
    End Sub

    Private Sub UpdateLayout()
        tcControls.Visible = ShowControls
        rbAllTerms.Visible = ShowControls
        rbSingleTerm.Visible = ShowControls

        If ShowControls Then
            ' The chart width leaves the same gap to the right as tcCharts.Left: with Left 4 and
            ' tcControls.Left 500, the width is 492 and the charts end 4 pixels before the
            ' controls.
            tcCharts.Width = Me.tcControls.Left - 2 * (tcCharts.Left)
        Else
            ' With the controls hidden, the charts span the control less a margin on each side: a
            ' width of 800 and Left 4 give 792.
            tcCharts.Width = Me.Width - 2 * (tcCharts.Left)
        End If
    End Sub

    ''' <summary>
    ''' Also handles Disposed and clears the same WithEvents fields; a second clearing leaves them
    ''' Nothing.
    ''' </summary>
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        myTimeProvider = Nothing
        myFuncSource = Nothing
    End Sub
#End Region

End Class
