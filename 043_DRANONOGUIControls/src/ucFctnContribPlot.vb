Imports System.Windows.Forms
Imports C1.Win.C1Chart.Util
Imports C1.Win.C1Chart
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

Imports DRANONO
Imports DRANONO.Entities
Imports DRANONO.Time
Imports DRANONO.Collections
Imports DRANONO.Events
Imports Common
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Collections
Imports Common.Events
Imports Common.Identified

Public Class ucFctnContribPlot

    '************************
    ' Private Constants

    Protected Shared ReadOnly MMInvalidTermCountInput As LogMessageManager = _
         New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(400, 100), , , , 20, True, False, "Invalid Term Count") With _
         {.Log = New Common.Logging.Log(LogCategories.Error, "The input to the max shown terms text field must be a non-negative number or the value " & _
                                         "-1 to show all terms.")}

    Protected Shared ReadOnly MMCalcError As LogMessageManager = _
         New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 200), , , , , True, False, "Calculation Error")

    '************************
    ' Types

    Public Enum DisplayTypeEnum
        AllTerms
        SingleTerm
    End Enum

    '************
    'Constructor

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    '*******************
    'Protected Properties

    Protected WithEvents myFunction As [Function] = Nothing

    Protected WithEvents myTimeProvider As ITimeframeProvider

    '*******************
    'Private Properties

    Private _upgConfig As SOSUpgradeConfiguration
    ''' <summary>
    ''' Maps each plotted term to its x index and value label index. In single-term mode its only
    ''' entry has the value 0.
    ''' </summary>
    Private ReadOnly _plottedEqTerms As New Common.Collections.Dictionary(Of IEquationTerm, Integer)
    ''' <summary>
    ''' Terms whose grid rename handlers are attached.
    ''' </summary>
    Private ReadOnly _gridTiedEqTerms As New Common.Collections.LinkedList(Of IEquationTerm)
    ''' <summary>
    ''' -1 means show all terms.
    ''' </summary>
    Private _maxShownTerms As Integer = -1
    Private _showBaseline As Boolean = True
    Private _sortDir As ListSortDirection = ListSortDirection.Descending
    Private _allowSortControl As Boolean = True
    Private _redraw As Boolean = True
    Private _displayType As DisplayTypeEnum = DisplayTypeEnum.AllTerms
    Private _showControls As Boolean = True

    '**************
    'Public Property

    <Browsable(False)> _
    Public Property [Redraw](Optional ByVal rebuild As Boolean = True) As Boolean
        Get
            Return _redraw
        End Get
        Set(ByVal bRedraw As Boolean)
            ' Setting the same value never rebuilds, so Redraw = True while already True does
            ' nothing.
            If (_redraw = bRedraw) Then
                Return
            End If

            _redraw = bRedraw

            If (rebuild) Then
                RebuildChart()
            End If
        End Set
    End Property

    'Rebuilds chart after setting, assumes grids fill automatically with signals from controls
    <Browsable(False)> _
    Public Property [Function]() As [Function]
        Get
            Return myFunction
        End Get
        Set(ByVal newFunction As [Function])
            If (newFunction Is myFunction) Then
                Return
            End If

            'Remove listeners
            RemoveAllCutsetListeners()
            RemoveAllEqTermGridHandlers()
            RemoveAllEqTermLabelHandlers()

            'Set new values
            myFunction = newFunction
            ' Assigning a WithEvents field detaches the handlers from the old provider and
            ' attaches them to the new one.
            myTimeProvider = Nothing
            If (Not myFunction Is Nothing) Then
                myTimeProvider = myFunction.TimeframeProvider
            End If

            'Reset grids and chart
            ReloadDateRangeGrid()
            ReloadEquationTermsGrid()

            'Re-add listeners and redraw chart
            AddAllCutsetListeners()
            RebuildChart()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the currently selected EquationTerm (i.e. the term tied to the marked row in the equation terms grid).
    ''' Setting a value to this property automatically updates the equation term grid's row 
    ''' selection and redraws the chart if necessary.  Getting a value from this property
    ''' returns the value of the EquationTerm object tied to the selected row in the equation
    ''' terms grid, or Nothing if no row is selected.  If multiple rows are selected, 
    ''' then this getter returns the value tied to the top-most selected row (including row 0),
    ''' or Nothing if no rows are selected.
    ''' </summary>
    <Browsable(False)> _
    Public Property CurrentTerm() As IEquationTerm
        Get
            With gridEqTerms
                ' Returns Nothing for the header row, for no selection (Row -1), and for any
                ' column other than 0.
                If (.Row < .Rows.Fixed OrElse .Col <> 0) Then Return Nothing

                Return TryCast(.Item(.Row, .Col), IEquationTerm)
            End With
        End Get
        Set(ByVal eqTerm As IEquationTerm)
            ' Reference comparison. An equal but distinct term object still reselects the row and
            ' may rebuild.
            If (eqTerm Is CurrentTerm) Then Return

            'Select appropriate row
            ResetEquationTermRowSelection(eqTerm)

            'Only need to update plot when showing single term-- otherwise rows already stay the same
            If (_displayType = DisplayTypeEnum.SingleTerm) Then
                RebuildChart()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the currently selected DateRange (i.e. the Date Range tied to the marked row in the date range
    ''' grid).  Setting a value to this property automatically updates the date range grid's row selection and
    ''' redraws the chart if necessary.  Getting a value from this property returns the value of the DateRange object
    ''' tied to the selected row in the date range grid, or Nothing if no row is selected.  If multiple rows are selected,
    ''' then this getter returns the value tied to the top-most selected row (including row 0), or Nothing if no rows
    ''' are selected.
    ''' </summary>
    <Browsable(False)> _
    Public Property CurrentDateRange() As DateRange
        Get
            With gridDateRanges
                If (.Row < .Rows.Fixed OrElse .Col <> 0) Then Return Nothing

                Return TryCast(.Item(.Row, .Col), DateRange)
            End With
        End Get
        Set(ByVal dr As DateRange)
            If (dr Is CurrentDateRange) Then Return

            'Select appropriate row
            ResetDateRangeRowSelection(dr)

            'Only need to update plot when showing all terms-- otherwise rows already stay the same
            If (_displayType = DisplayTypeEnum.AllTerms) Then
                RebuildChart()
            End If
        End Set
    End Property

    'Rebuilds chart and updates if changed
    <Browsable(False)> _
    Public Property UpgradeConfiguration() As SOSUpgradeConfiguration
        Get
            Return _upgConfig
        End Get
        Set(ByVal newUI As SOSUpgradeConfiguration)
            If (newUI Is _upgConfig) Then
                Return
            End If

            _upgConfig = newUI
            ReloadEquationTermsGrid()
            RebuildChart()
        End Set
    End Property

    'Rebuilds chart if changed
    <Category("Behavior")> _
    Public Property MaxShownTerms() As Integer
        Get
            Return _maxShownTerms
        End Get
        Set(ByVal termCount As Integer)
            If (termCount = _maxShownTerms) Then
                Return
            End If

            _maxShownTerms = termCount

            'Update text box to reflect new value
            txtNumTerms.Text = termCount.ToString()

            RebuildChart()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property ShowControls() As Boolean
        Get
            Return _showControls
        End Get
        Set(ByVal bShow As Boolean)
            If (bShow = _showControls) Then
                Return
            End If

            _showControls = bShow
            UpdateLayout()
        End Set
    End Property

    '*******************
    'Public Properties

    <Category("Behavior")> _
    Public Property ShowBaseline() As Boolean
        Get
            Return _showBaseline
        End Get
        Set(ByVal bShow As Boolean)
            If (bShow = _showBaseline) Then
                Return
            End If

            _showBaseline = bShow
            RebuildChart()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property AllowMaxTermsControl() As Boolean
        Get
            Return txtNumTerms.Enabled
        End Get
        Set(ByVal bTerms As Boolean)
            txtNumTerms.Enabled = bTerms
            labMaxTerms.Enabled = bTerms
        End Set
    End Property

    <Category("Behavior")> _
    Public Property DisplayType() As DisplayTypeEnum
        Get
            Return _displayType
        End Get
        Set(value As DisplayTypeEnum)
            If (value = _displayType) Then Return

            _displayType = value
            ' Radio buttons are synced before the tabs switch, and the rebuild comes last so it
            ' reads the new tab's selection.
            ResetDisplayChecks()
            ManageControlTabs()
            RebuildChart()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property SortDirection() As ListSortDirection
        Get
            Return _sortDir
        End Get
        Set(dir As ListSortDirection)
            If (dir = _sortDir) Then Return

            _sortDir = dir
            ResetSortChecks()
            RebuildChart()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property AllowSortControl() As Boolean
        Get
            Return _allowSortControl
        End Get
        Set(value As Boolean)
            If (value = _allowSortControl) Then Return

            _allowSortControl = value
            rbAscending.Enabled = _allowSortControl
            rbDescending.Enabled = _allowSortControl
        End Set
    End Property


    '*******************
    'Protected abstract and virtual properties

    Protected Overridable ReadOnly Property ContributionType() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The returned dictionary is read as term to value. Nothing is reported as a calculation
    ''' error.
    ''' </summary>
    Protected Overridable Function GetContributions(ByVal atDate As Date, Optional errLog As Log = Nothing) As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double)
        Return Nothing
    End Function

    Protected Overridable Function GetContribution(ByVal forTerm As IEquationTerm, ByVal atDate As Date, Optional errLog As Log = Nothing) As Double
        Return 0
    End Function

    Protected Overridable ReadOnly Property Title As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overridable ReadOnly Property YLabel As String
        Get
            Return String.Empty
        End Get
    End Property

    '*******************
    'Protected and Public methods

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'Set control layout
        UpdateLayout()

        'Update date ranges grid
        ReloadDateRangeGrid()

        'Update sort radio buttons
        ResetSortChecks()
        ResetDisplayChecks()
        ManageControlTabs()

        'Update maxTerms
        txtNumTerms.Text = _maxShownTerms.ToString()

        'Rebuild plot
        RebuildChart()

        'Add axis label
        chrtContribs.ChartArea.AxisY.Text = YLabel

    End Sub

    Protected Overridable Sub RebuildChart()

        ' While redraw is off, every rebuild request is dropped. Setting Redraw back to True with
        ' rebuild on draws once for all changes made in between.
        If (Not _redraw) Then
            Return 'Hold off until we're allowed to redraw
        End If

        'Clear terms dictionary 
        RemoveAllEqTermLabelHandlers()
        _plottedEqTerms.Clear()

        'Default to collapsing series for all shown options-- if specific settings require more
        'than 1 series, then this will be changed

        Dim myData As ChartDataSeries = chrtContribs.ChartGroups.Group0.ChartData.SeriesList(0)
        myData.X.Clear()
        myData.Y.Clear()

        If (myFunction Is Nothing) Then
            Return 'No data to show
        End If

        If (_displayType = DisplayTypeEnum.AllTerms) Then
            RebuildChartForAllTerms()
        Else
            RebuildChartForSingleTerm()
        End If

    End Sub

    Private Sub RebuildChartForAllTerms()

        'Get date to use
        Dim timeRange As DateRange = Nothing
        Dim atDate As Date = Date.MinValue
        With gridDateRanges
            ' A row below Rows.Fixed means the header row or no selection. Only column 0 holds the
            ' DateRange objects.
            If (.Row < .Rows.Fixed OrElse .Col <> 0) Then
                Return
            End If

            timeRange = TryCast(.Item(.Row, .Col), DateRange)
            If (timeRange Is Nothing) Then
                Return
            End If
            ' Contributions are evaluated at the start of the selected period.
            atDate = timeRange.Lower
        End With

        'Get data dictionary
        Dim errLog As New Log()
        Dim contribOfEachTerm As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double) = GetContributions(atDate, errLog)
        ' With no upgrade configuration, series 0 already holds the baseline values and no second
        ' series is drawn.
        Dim demandMode As Boolean = (_upgConfig Is Nothing)
        ' A Nothing result counts as a calculation error. The base GetContributions always returns
        ' Nothing, so a derived control must override it. The chart is then drawn from an empty
        ' dictionary and stops at the zero-count check.
        If (contribOfEachTerm Is Nothing) Then
            MMCalcError.HeaderText = "An error occurred when trying to calculate " + ContributionType + " contributions " & _
                "for " + myFunction.GetTypeAndIDString() + " at " + atDate.ToShortDateString() + _
                ".  No data will be displayed."
            MMCalcError.Show(errLog)
            contribOfEachTerm = New Common.Collections.Dictionary(Of IEquationTerm, Double)()
        End If

        'Get baseline data dictionary
        Dim baselineContribOfEachTerm As Common.Collections.IReadOnlyDictionary(Of IEquationTerm, Double) = Nothing
        Dim showBaseline As Boolean = _showBaseline AndAlso Not demandMode
        If (showBaseline) Then
            ' Clearing the upgrade configuration for this one call makes GetContributions see
            ' UpgradeConfiguration as Nothing and return baseline values. It must be restored
            ' straight after, or every later rebuild would treat the control as having no upgrade.
            Dim temp As SOSUpgradeConfiguration = _upgConfig
            _upgConfig = Nothing
            baselineContribOfEachTerm = GetContributions(atDate, errLog)
            _upgConfig = temp
            showBaseline = Not baselineContribOfEachTerm Is Nothing
        End If

        'Sort by value
        Dim sorted As New Common.Collections.List(Of Common.Util.Pair(Of IEquationTerm, Double))(contribOfEachTerm.Count)
        For Each pair As KeyValuePair(Of IEquationTerm, Double) In contribOfEachTerm
            sorted.Add(New Common.Util.Pair(Of IEquationTerm, Double)(pair.Key, pair.Value))
        Next
        sorted.Sort(New Common.Util.PairSecondComparer(Of IEquationTerm, Double)(_sortDir))

        'Get chart group
        Dim cg As ChartGroup = chrtContribs.ChartGroups.Group0

        'Determine number of series to show, create new series as needed
        With cg.ChartData.SeriesList
            ' Two series are needed for side-by-side bars. Clearing and adding one back leaves a
            ' single fresh series, which drops the hatch style that series 1 had.
            If (Not baselineContribOfEachTerm Is Nothing) Then
                If (.Count < 2) Then
                    .AddNewSeries()
                End If
            Else
                If (.Count > 1) Then
                    .Clear()
                    .AddNewSeries()
                End If
            End If

            'Tweak view to only have legend if we're showing more than one series.
            chrtContribs.Legend.Visible = Not baselineContribOfEachTerm Is Nothing

            'Setup series 0 (i.e. standard and altered values)
            .Item(0).Label = If(demandMode, "Baseline", "Altered")

            'Setup series 1 (i.e. baseline values)
            If (Not baselineContribOfEachTerm Is Nothing) Then
                With cg.ChartData.SeriesList(1)
                    .Label = "Baseline"
                    .FillStyle.FillType = FillTypeEnum.Hatch
                    .FillStyle.HatchStyle = HatchStyleEnum.WideDownwardDiagonal
                    .FillStyle.Color2 = Color.White
                End With
            End If

            'Resize all series as necessary
            Dim totalTerms As Integer = contribOfEachTerm.Count
            If (Not baselineContribOfEachTerm Is Nothing) Then
                For Each kvp As KeyValuePair(Of IEquationTerm, Double) In baselineContribOfEachTerm
                    If (Not contribOfEachTerm.ContainsKey(kvp.Key)) Then
                        totalTerms += 1
                    End If
                Next
            End If
            Dim numToShow As Integer = Math.Min(_maxShownTerms, totalTerms)
            If (numToShow < 0) Then
                numToShow = totalTerms
            End If

            ' Every series gets the same length before any index is written, so indexes 0 to
            ' numToShow - 1 are valid in both.
            For Each serie As ChartDataSeries In cg.ChartData.SeriesList
                serie.PointData.Length = numToShow
            Next

            'Keep only the top N terms
            Dim i As Integer = 0
            ' With nothing to show (a maximum of 0, or no contributions) the method stops here, so
            ' the header and axis labels keep their previous text.
            If (i >= numToShow) Then
                Return
            End If

            'Update chart title and axis labels
            chrtContribs.Header.Text = Title & " (All terms in period " & timeRange.ToString() & ")"
            chrtContribs.ChartArea.AxisX.Text = "Equation Term (All Instances)"

            'Initialize default values for all values where needed
            If (baselineContribOfEachTerm Is Nothing) Then
                baselineContribOfEachTerm = New Common.Collections.Dictionary(Of IEquationTerm, Double)()
            End If

            'Keep track of all baseline terms added at start w/ altered values
            Dim addedBaselineTerms As New Common.Collections.HashSet(Of IEquationTerm)(baselineContribOfEachTerm.Count)

            'Update plot with new values
            Dim labs As ValueLabelsCollection = chrtContribs.ChartArea.AxisX.ValueLabels
            labs.Clear()

            Dim alteredSeries_x As ChartDataArray = .Item(0).X
            Dim alteredSeries_y As ChartDataArray = .Item(0).Y
            Dim baselineSeries_x As ChartDataArray = Nothing, baselineSeries_y As ChartDataArray = Nothing
            If (showBaseline) Then
                baselineSeries_x = .Item(1).X
                baselineSeries_y = .Item(1).Y
            End If

            For Each pair As Common.Util.Pair(Of IEquationTerm, Double) In sorted

                'Create label
                Dim lab As ValueLabel = labs.AddNewLabel()
                lab.Text = pair.First.StringID
                lab.NumericValue = i

                'Add X, Y data
                alteredSeries_x(i) = i
                alteredSeries_y(i) = pair.Second

                'Add baseline data
                If (baselineContribOfEachTerm.ContainsKey(pair.First)) Then
                    baselineSeries_x(i) = i
                    baselineSeries_y(i) = baselineContribOfEachTerm(pair.First)
                    addedBaselineTerms.Add(pair.First)
                ElseIf (showBaseline) Then
                    ' A term that has an altered value but no baseline value still gets a zero
                    ' baseline bar, so both series stay aligned by index.
                    baselineSeries_x(i) = i
                    baselineSeries_y(i) = 0
                End If

                'Add to list of equations plotted
                _plottedEqTerms.Add(pair.First, i)

                'Listen for changes to equation term label
                AddEqTermLabelHandlers(pair.First)

                'Manage index
                i += 1
                If (i >= numToShow) Then
                    Return 'We've added all necessary data; exit out
                End If
            Next

            'Potentially add remaining baseline discretisized values
            If (baselineContribOfEachTerm.Count = addedBaselineTerms.Count) Then
                Return
            End If
            For Each kvp As KeyValuePair(Of IEquationTerm, Double) In baselineContribOfEachTerm
                If (contribOfEachTerm.ContainsKey(kvp.Key)) Then
                    Continue For
                End If

                'Create label
                Dim lab As ValueLabel = labs.AddNewLabel()
                lab.Text = kvp.Key.StringID
                lab.NumericValue = i

                'Add X, Y data
                alteredSeries_x(i) = i
                baselineSeries_x(i) = i
                alteredSeries_y(i) = 0
                baselineSeries_y(i) = kvp.Value

                'Add to list of equations plotted
                _plottedEqTerms.Add(kvp.Key, i)

                'Listen for changes to equation term label
                AddEqTermLabelHandlers(kvp.Key)

                'Manage index
                i += 1
                If (i >= numToShow) Then
                    Return 'We've added all necessary data; exit out
                End If
            Next
        End With

    End Sub

    Private Sub RebuildChartForSingleTerm()

        'Get equation term
        Dim eqTerm As IEquationTerm = Nothing
        With gridEqTerms
            If (.Row < .Rows.Fixed OrElse .Col <> 0) Then
                Return
            End If

            eqTerm = TryCast(.Item(.Row, .Col), IEquationTerm)
            If (eqTerm Is Nothing) Then
                Return
            End If
        End With

        'Get relevant contribution data
        Dim allRanges As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges()
        ' Keyed by each period's start date. Periods sharing a start date would overwrite each
        ' other.
        Dim contribAtEachRange As New Common.Collections.Dictionary(Of Date, Double)(allRanges.Count)
        Dim errLog As New Log()
        For Each timeRange As DateRange In allRanges
            contribAtEachRange(timeRange.Lower) = GetContribution(eqTerm, timeRange.Lower, errLog)
        Next

        'Get baseline contributions
        Dim baselineContribAtEachRange As New Common.Collections.Dictionary(Of Date, Double)(allRanges.Count)
        Dim showBaseline As Boolean = _showBaseline AndAlso Not _upgConfig Is Nothing
        If (showBaseline) Then
            Dim temp As SOSUpgradeConfiguration = _upgConfig
            ' Same swap as in the all-terms rebuild. UpgradeConfiguration reads as Nothing while
            ' the baseline values are gathered, and it must be put back before the loop's results
            ' are used.
            _upgConfig = Nothing
            For Each timeRange As DateRange In allRanges
                baselineContribAtEachRange(timeRange.Lower) = GetContribution(eqTerm, timeRange.Lower, errLog)
            Next
            _upgConfig = temp
        End If

        'Get chart group
        Dim cg As ChartGroup = chrtContribs.ChartGroups.Group0

        'Determine number of series to show, create new series as needed
        With cg.ChartData.SeriesList
            If (showBaseline) Then
                If (.Count < 2) Then
                    .AddNewSeries()
                End If
            Else
                If (.Count > 1) Then
                    .Clear()
                    .AddNewSeries()
                End If
            End If

            'Tweak view to only have legend if we're showing more than one series.
            chrtContribs.Legend.Visible = showBaseline

            'Setup series 0 (i.e. standard and altered values)
            .Item(0).Label = "Altered"

            'Setup series 1 (i.e. baseline values)
            If (showBaseline) Then
                With cg.ChartData.SeriesList(1)
                    .Label = "Baseline"
                    .FillStyle.FillType = FillTypeEnum.Hatch
                    .FillStyle.HatchStyle = HatchStyleEnum.WideDownwardDiagonal
                    .FillStyle.Color2 = Color.White
                End With
            End If

            For Each serie As ChartDataSeries In cg.ChartData.SeriesList
                serie.PointData.Length = allRanges.Count()
            Next

            'Update plot with new values
            Dim labs As ValueLabelsCollection = chrtContribs.ChartArea.AxisX.ValueLabels
            labs.Clear()

            Dim alteredSeries_x As ChartDataArray = .Item(0).X
            Dim alteredSeries_y As ChartDataArray = .Item(0).Y
            Dim baselineSeries_x As ChartDataArray = Nothing
            Dim baselineSeries_y As ChartDataArray = Nothing
            If (showBaseline) Then
                baselineSeries_x = .Item(1).X
                baselineSeries_y = .Item(1).Y
            End If

            Dim numPlotted As Integer = 0
            For Each timeRange As DateRange In allRanges

                'Create label
                Dim lab As ValueLabel = labs.AddNewLabel()
                lab.Text = timeRange.ToString()
                lab.NumericValue = numPlotted

                'Add contribution data
                Dim contrib As Double = 0
                ' A period with no stored value is drawn as zero.
                If Not contribAtEachRange.TryGetValue(timeRange.Lower, contrib) Then
                    contrib = 0
                End If
                alteredSeries_x(numPlotted) = numPlotted
                alteredSeries_y(numPlotted) = contrib

                'Add baseline contribution data
                If (showBaseline) Then
                    Dim baselineContrib As Double = 0
                    If Not baselineContribAtEachRange.TryGetValue(timeRange.Lower, baselineContrib) Then
                        baselineContrib = 0
                    End If
                    baselineSeries_x(numPlotted) = numPlotted
                    baselineSeries_y(numPlotted) = baselineContrib
                End If

                'Keep track of how many items we've plotted, excluding title
                numPlotted += 1
            Next
        End With

        'Add to list of equations plotted
        _plottedEqTerms.Add(eqTerm, 0)

        'Listen for changes to equation term label
        AddEqTermLabelHandlers(eqTerm)

        'Update chart title and axis labels
        chrtContribs.Header.Text = Title & " (Term """ + eqTerm.StringID + """ over all periods)"
        chrtContribs.ChartArea.AxisX.Text = "Time Period"

    End Sub

    Private Sub UpdateLayout()
        ' Collapsing the second panel hides all controls and lets the chart fill the control.
        scMain.Panel2Collapsed = Not ShowControls
    End Sub

    'Assumes myFunction is set and either gridDateRanges is blank or being used
    Private Sub ReloadDateRangeGrid()
        gridDateRanges.BeginUpdate()

        Try
            With gridDateRanges.Rows

                'Clear out any old data
                .Count = .Fixed

                ' This Return still runs EndUpdate in the Finally block.
                If myTimeProvider Is Nothing Then Return

                'Get new range collection
                Dim allRanges As IReadOnlySortedIndexSet(Of DateRange) = myTimeProvider.EnumerateTimeframeRanges()

                'Add all ranges
                .Count += allRanges.Count()
                ' Data rows start after the fixed rows. Column 0 stores the DateRange object
                ' itself, which CurrentDateRange reads back.
                Dim row As Integer = .Fixed
                For Each dr As DateRange In allRanges
                    .Item(row)(0) = dr
                    row += 1
                Next

            End With
        Finally
            gridDateRanges.EndUpdate()
        End Try
    End Sub

    'Assumes myFunction is set and either gridEquationTerms is blank or being used
    Private Sub ReloadEquationTermsGrid()
        gridEqTerms.BeginUpdate()

        Try
            With gridEqTerms.Rows

                'Clear out any old data
                RemoveAllEqTermGridHandlers()
                _gridTiedEqTerms.Clear()
                .Count = .Fixed

                If myFunction Is Nothing Then Return

            End With
        Finally
            gridEqTerms.EndUpdate()
        End Try
    End Sub

    Private Sub ResetSortChecks()
        ' Setting Checked would otherwise call the sort setter again. Checking one radio button
        ' unchecks its partner in the same container.
        RemoveHandler rbAscending.CheckedChanged, AddressOf rbAscending_CheckedChanged
        RemoveHandler rbDescending.CheckedChanged, AddressOf rbDescending_CheckedChanged
        If (_sortDir = ListSortDirection.Ascending) Then
            rbAscending.Checked = True
        Else
            rbDescending.Checked = True
        End If
        AddHandler rbAscending.CheckedChanged, AddressOf rbAscending_CheckedChanged
        AddHandler rbDescending.CheckedChanged, AddressOf rbDescending_CheckedChanged
    End Sub

    Private Sub ResetDisplayChecks()
        ' Keeps the display type setter from being re-entered while the buttons are synced to
        ' _displayType.
        RemoveHandler rbAllTerms.CheckedChanged, AddressOf rbAllTerms_CheckedChanged
        RemoveHandler rbSingleTerm.CheckedChanged, AddressOf rbSingleTerm_CheckedChanged
        If (_displayType = DisplayTypeEnum.SingleTerm) Then
            rbSingleTerm.Checked = True
        Else
            rbAllTerms.Checked = True
        End If
        AddHandler rbAllTerms.CheckedChanged, AddressOf rbAllTerms_CheckedChanged
        AddHandler rbSingleTerm.CheckedChanged, AddressOf rbSingleTerm_CheckedChanged
    End Sub

    Private Sub ResetEquationTermRowSelection(forTerm As IEquationTerm)

        'Remove handler
        RemoveHandler gridEqTerms.SelChange, AddressOf gridEqTerms_SelChange

        'Find the row tied to the term
        With gridEqTerms.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim curTerm As IEquationTerm = TryCast(.Item(i)(0), IEquationTerm)
                If (curTerm Is forTerm) Then

                    'Set to current row
                    gridEqTerms.Row = i
                    Exit For
                End If
            Next
        End With

        'Re-add handler
        AddHandler gridEqTerms.SelChange, AddressOf gridEqTerms_SelChange
    End Sub

    Private Sub ResetDateRangeRowSelection(toDR As DateRange)

        'Remove handler
        RemoveHandler gridDateRanges.SelChange, AddressOf gridDateRanges_SelChange

        'Find the row tied to the date range
        With gridDateRanges.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim curDR As DateRange = TryCast(.Item(i)(0), DateRange)
                If (curDR Is toDR) Then

                    'Set to current row
                    gridDateRanges.Row = i
                    Exit For
                End If
            Next
        End With

        'Re-add handler
        AddHandler gridDateRanges.SelChange, AddressOf gridDateRanges_SelChange
    End Sub

    Private Sub ManageControlTabs()
        If (_displayType = DisplayTypeEnum.AllTerms) Then

            'Select right tab
            tcControls.SelectedTab = tpAllTerms
            ' Disabling the inactive page keeps its grid from changing the selection in the wrong
            ' mode.
            tpAllTerms.Enabled = True
            tpSingleTerm.Enabled = False
            ' Row -1 clears the selection, so CurrentTerm returns Nothing while all terms are
            ' shown.
            gridEqTerms.Row = -1
            ' A count above 1 means at least one data row below the header. Setting Row can raise
            ' SelChange, whose handler rebuilds for the active mode.
            If (gridDateRanges.Rows.Count > 1) Then
                gridDateRanges.Row = 1
            End If
        Else

            'Select right tab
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
    ''' Detaching from the terms and clearing the WithEvents provider keeps those objects from
    ''' holding references to a disposed control.
    ''' </summary>
    Private Sub me_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveAllEqTermLabelHandlers()
        RemoveAllEqTermGridHandlers()
        myFunction = Nothing
        myTimeProvider = Nothing
    End Sub

    '*********************
    'Private helper methods

    Private Sub AddEqTermGridHandlers(et As IEquationTerm)
        If (et Is Nothing) Then
            Return
        End If

        AddHandler et.ChangedStringID, AddressOf eqTerm_ChangedStringID_ForGrid
    End Sub

    Private Sub RemoveEqTermGridHandlers(et As IEquationTerm)
        If (et Is Nothing) Then
            Return
        End If

        RemoveHandler et.ChangedStringID, AddressOf eqTerm_ChangedStringID_ForGrid
    End Sub

    Private Sub RemoveAllEqTermGridHandlers()
        For Each eqTerm As IEquationTerm In _gridTiedEqTerms
            RemoveEqTermGridHandlers(eqTerm)
        Next
    End Sub

    Private Sub AddEqTermLabelHandlers(et As IEquationTerm)
        If (et Is Nothing) Then
            Return
        End If

        AddHandler et.ChangedStringID, AddressOf eqTerm_ChangedStringID_ForLabels
    End Sub

    Private Sub RemoveEqTermLabelHandlers(et As IEquationTerm)
        If (et Is Nothing) Then
            Return
        End If

        RemoveHandler et.ChangedStringID, AddressOf eqTerm_ChangedStringID_ForLabels
    End Sub

    Private Sub RemoveAllEqTermLabelHandlers()
        For Each eqTerm As IEquationTerm In _plottedEqTerms.Keys
            RemoveEqTermLabelHandlers(eqTerm)
        Next
    End Sub

    Private Sub RemoveAllCutsetListeners()
        If (myFunction Is Nothing) Then
            Return
        End If
    End Sub

    Private Sub AddCutsetListeners(cs As Cutset)
        If (cs Is Nothing) Then
            Return
        End If

        AddHandler cs.ChangedTermCount, AddressOf cutset_ChangedTermCount
    End Sub

    Private Sub AddAllCutsetListeners()
        If (myFunction Is Nothing) Then
            Return
        End If
    End Sub

    Private Sub RemoveCutsetListeners(cs As Cutset)
        If (cs Is Nothing) Then
            Return
        End If

        RemoveHandler cs.ChangedTermCount, AddressOf cutset_ChangedTermCount
    End Sub

    Private Sub AddCompoundCutsetListeners(cs As CompoundCutset)
        If (cs Is Nothing) Then
            Return
        End If

        AddCutsetListeners(cs)
        AddHandler cs.AddedTerm, AddressOf cutset_ChangedTerms
        AddHandler cs.RemovedTerm, AddressOf cutset_ChangedTerms
    End Sub

    Private Sub RemoveCompoundCutsetListeners(cs As CompoundCutset)
        If (cs Is Nothing) Then
            Return
        End If

        RemoveCutsetListeners(cs)
        RemoveHandler cs.AddedTerm, AddressOf cutset_ChangedTerms
        RemoveHandler cs.RemovedTerm, AddressOf cutset_ChangedTerms
    End Sub

    Private Sub cutset_ChangedTerms(who As CompoundCutset, args As ModifiedListWithUndoEventArgs(Of IEquationTerm))
        RebuildChart()
    End Sub

    Private Sub cutset_ChangedTermCount(who As Cutset, args As ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer))
        RebuildChart()
    End Sub

    Private Sub eqTerm_ChangedStringID_ForLabels(who As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        Dim eq As IEquationTerm = TryCast(who, IEquationTerm)
        If (eq Is Nothing) Then Return

        'Update chart as necessary
        If _displayType = DisplayTypeEnum.AllTerms Then
            ' The lookup uses the index stored during the all-terms rebuild. Only plotted terms
            ' have this handler attached, so the key is present.
            chrtContribs.ChartArea.AxisX.ValueLabels(_plottedEqTerms(eq)).Text = eq.StringID
        Else
            chrtContribs.Header.Text = Title & " (Term """ + who.StringID + """ over all periods)"
        End If
    End Sub

    Private Sub eqTerm_ChangedStringID_ForGrid(who As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))

        'Update equation term grid
        gridEqTerms.Invalidate()

    End Sub

    Private Sub txtNumTerms_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumTerms.KeyPress
        ' Validating normally fires only when focus leaves the box, so Enter runs the same checks
        ' by hand. A cancelled check leaves the text as typed.
        If (e.KeyChar = ChrW(Keys.Enter)) Then

            'Validate
            Dim args As New CancelEventArgs()
            txtNumTerms_Validating(sender, args)

            If (args.Cancel) Then
                Exit Sub 'Ignore key stroke if we're told to cancel
            End If

            txtNumTerms_Validated(sender, System.EventArgs.Empty)
            e.Handled = True

        ElseIf (e.KeyChar = ChrW(Keys.Escape)) Then

            'Undo
            txtNumTerms.Text = MaxShownTerms.ToString()
            e.Handled = True

        End If
    End Sub

    Private Sub txtNumTerms_Validated(sender As Object, e As System.EventArgs) Handles txtNumTerms.Validated
        ' Parse cannot fail here, because Validated only follows a Validating call that was not
        ' cancelled.
        Dim num_terms As Integer = Integer.Parse(txtNumTerms.Text)
        'Set property
        MaxShownTerms = num_terms
    End Sub

    Private Sub txtNumTerms_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNumTerms.Validating
        Dim txt As String = txtNumTerms.Text
        Dim term_count As Integer = -1
        ' Accepts -1 (all terms) and any larger integer. For example, "-2" or "abc" shows the
        ' message and keeps focus in the box.
        If (Not Integer.TryParse(txt, term_count) OrElse term_count < -1) Then
            MMInvalidTermCountInput.Show()
            e.Cancel = True
        End If
    End Sub

    Private Sub rbAscending_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAscending.CheckedChanged
        If (rbAscending.Checked) Then
            SortDirection = ListSortDirection.Ascending
        End If
    End Sub

    Private Sub rbDescending_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbDescending.CheckedChanged
        If (rbDescending.Checked) Then
            SortDirection = ListSortDirection.Descending
        End If
    End Sub

    Private Sub rbAllTerms_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAllTerms.CheckedChanged
        If (rbAllTerms.Checked) Then
            DisplayType = DisplayTypeEnum.AllTerms
        End If
    End Sub

    Private Sub rbSingleTerm_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSingleTerm.CheckedChanged
        If (rbSingleTerm.Checked) Then
            DisplayType = DisplayTypeEnum.SingleTerm
        End If
    End Sub

    Private Sub myTimeProvider_ChangedNumTimeIntervals(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myTimeProvider.ChangedNumTimeIntervals
        ' The grid is reloaded first because the all-terms rebuild reads the selected period row.
        ReloadDateRangeGrid()
        RebuildChart()
    End Sub

    Private Sub myTimeProvider_ChangedStartDate(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myTimeProvider.ChangedStartDate
        ReloadDateRangeGrid()
        RebuildChart()
    End Sub

    Private Sub myTimeProvider_ChangedTimeUnits(sender As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Common.Time.TimeAccumulation.Units)) Handles myTimeProvider.ChangedTimeUnits
        ReloadDateRangeGrid()
        RebuildChart()
    End Sub

    Private Sub gridDateRanges_SelChange(sender As System.Object, e As System.EventArgs) Handles gridDateRanges.SelChange
        ' Date range selection only matters in all-terms mode.
        If (_displayType = DisplayTypeEnum.AllTerms) Then
            RebuildChart()
        End If
    End Sub

    Private Sub gridEqTerms_SelChange(sender As System.Object, e As System.EventArgs) Handles gridEqTerms.SelChange
        If (_displayType = DisplayTypeEnum.SingleTerm) Then
            RebuildChart()
        End If
    End Sub
End Class
