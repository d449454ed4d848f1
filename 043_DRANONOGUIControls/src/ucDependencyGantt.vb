' Shows the suboption dependencies of the current solution's response set in a grid and draws the
' selected dependency as a Gantt chart with one bar row per series. The grid is rebuilt on load,
' on view manager change and on solution change. Selection changes and extractor changes only set
' NeedIdleRefresh, which later calls RefreshContents and rebuilds the chart. The chart chooses a
' model or a system-of-systems variant by the response set's type. Both variants store hover text
' per series and point, and the chart's mouse handler reads it back. Nothing is drawn until both
' extractors are set.
#Region " Imports "

Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports C1Common
Imports C1Common.Chart
Imports DRANONO
Imports C1Common.FlexGrid
Imports System.ComponentModel

#End Region

Public Class ucDependencyGantt
    Inherits ucViewManaged


#Region " Member Variables "

    ''' <summary>
    ''' Replaced through the ResponseSetExtractor property, or set directly by the full constructor
    ''' without flagging a refresh.
    ''' </summary>
    Private _rsExtract As IResponseSetExtractor
    Private _umpExtract As IUpgradeMapProviderExtractor

    ''' <summary>
    ''' Tooltip text keyed first by chart series index and then by point index within that series.
    ''' It is written through the default DependencyTooltip property while series are built and is
    ''' cleared at the start of every chart rebuild.
    ''' </summary>
    Private ReadOnly _depGanttTTs As New Dictionary(Of Integer, SortedList(Of Integer, String))
    ''' <summary>
    ''' The single list instance the grid is bound to in OnLoad. ReloadDependenciesGrid clears and
    ''' refills it in place, so the binding never has to be reattached.
    ''' </summary>
    Private ReadOnly _sodList As New BindingList(Of SuboptionDependency)

    Private Shared ReadOnly EMPTY_SOD_SRC As New BindingList(Of SuboptionDependency)

    ''' <summary>
    ''' Set to False after the first chart draw that reaches the end of either variant, so the
    ''' parent-form resize nudge happens only once.
    ''' </summary>
    Private _firstDraw As Boolean = True

#End Region


#Region " Properties "

    ''' <summary>
    ''' The setter returns early when given the same reference. Otherwise it only flags an idle
    ''' refresh, so the chart is rebuilt later rather than inside the setter.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ResponseSetExtractor() As IResponseSetExtractor
        Get
            Return _rsExtract
        End Get
        Set(ByVal value As IResponseSetExtractor)
            If value Is _rsExtract Then Return
            _rsExtract = value
            Me.NeedIdleRefresh = True
        End Set
    End Property


    ''' <summary>
    ''' Same pattern as ResponseSetExtractor: an identical reference is ignored, and any new value
    ''' defers a chart rebuild through NeedIdleRefresh.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property UpgradeMapProviderExtractor() As IUpgradeMapProviderExtractor
        Get
            Return _umpExtract
        End Get
        Set(ByVal value As IUpgradeMapProviderExtractor)
            If value Is _umpExtract Then Return
            _umpExtract = value
            Me.NeedIdleRefresh = True
        End Set
    End Property

#End Region


#Region " Methods "

    ''' <summary>
    ''' Called for deferred refreshes. It rebuilds only the chart; the grid is reloaded separately
    ''' by the load, view-manager and solution-change handlers.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        PopulateDependenciesGantt()
    End Sub


#Region " Initialization "

    ''' <summary>
    ''' Skipped in the designer. The grid is bound before it is reloaded, so the refill and
    ''' re-selection act on bound rows, and only then is the chart drawn from that selection.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Me.DesignMode Then Return
        Me.gridDeps.DataSource = _sodList
        Me.ReloadDependenciesGrid()

        PopulateDependenciesGantt()
    End Sub


    ''' <summary>
    ''' Only the grid is reloaded here; the chart follows once a refresh is requested.
    ''' </summary>
    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        MyBase.OnViewManagerChanged(prevMgr)
        Me.ReloadDependenciesGrid()
    End Sub


    ''' <summary>
    ''' Both extractors are required, because building the grid and the chart calls into each of
    ''' them.
    ''' </summary>
    Protected Overrides ReadOnly Property IsConfigured() As Boolean
        Get
            Return MyBase.IsConfigured AndAlso _rsExtract IsNot Nothing AndAlso Me._umpExtract IsNot Nothing
        End Get
    End Property

#End Region


#Region " Dependency Analysis Gantt "

    ''' <summary>
    ''' Clears the tooltip map, all series, point styles and labels before any check. Each early
    ''' return therefore leaves an empty chart rather than stale bars. The Finally block pairs
    ''' EndUpdate with BeginUpdate on every return path.
    ''' </summary>
    Private Sub PopulateDependenciesGantt()

        _depGanttTTs.Clear()

        Dim chGroup As ChartGroup = chartDepGantt.ChartGroups(0)
        Dim chData As ChartData = chGroup.ChartData
        Dim chartSeries As ChartDataSeriesCollection = chGroup.ChartData.SeriesList
        Dim pointStyles As PointStylesCollection = chData.PointStylesList

        chartDepGantt.BeginUpdate()
        Try
            chartSeries.Clear()
            pointStyles.Clear()
            chartDepGantt.ChartLabels.LabelsCollection.Clear()

            ' Checked only after clearing, so an unconfigured control shows a blank chart.
            If Not Me.IsConfigured Then Return

            Dim cfg As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
            If cfg Is Nothing Then
                Return
            End If
            ' GetSelectedSOD gives Nothing unless exactly one data row is selected, so a multi-row
            ' selection also shows the placeholder header.
            Dim sod As SuboptionDependency = Me.GetSelectedSOD()
            If sod Is Nothing Then
                chartDepGantt.Header.Text = "No Dependency Selected"
                Return
            End If

            chartDepGantt.Header.Text = _
                "Visualizing: " & sod.GetTypeAndIDString() & _
                " for Configuration #" & cfg.EvaluationNumber

            Dim respSet As ResponseSet = _rsExtract.ResponseSet(cfg, Nothing)

            ' The response set's runtime type picks the variant, and the model check runs first.
            ' When the cast to neither type succeeds, the chart keeps just its header and no
            ' series.
            Dim modRC As ModelUpgradeConfiguration = TryCast(respSet, ModelUpgradeConfiguration)
            If modRC IsNot Nothing Then
                Me.PopulateDependenciesGanttForModel()
                Return
            End If

            Dim sosRC As SOSUpgradeConfiguration = TryCast(respSet, SOSUpgradeConfiguration)
            If sosRC IsNot Nothing Then
                Me.PopulateDependenciesGanttForSOS()
                Return
            End If
        Finally
            chartDepGantt.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the chart for a model response set, relying on the caller to have cleared the chart
    ''' and checked the configuration and selection. Series order is violations first, then the
    ''' target option, then one series per option reachable from the dependency's terms. Tooltips
    ''' and point styles are keyed by those indices.
    ''' </summary>
    Private Sub PopulateDependenciesGanttForModel()

        Dim cfg As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

        Dim chGroup As ChartGroup = chartDepGantt.ChartGroups(0)
        Dim chData As ChartData = chGroup.ChartData
        Dim chartSeries As ChartDataSeriesCollection = chGroup.ChartData.SeriesList
        Dim pointStyles As PointStylesCollection = chData.PointStylesList

        Dim sod As SuboptionDependency = Me.GetSelectedSOD()

        Dim ump As IUpgradeMapProvider = Me.UpgradeMapProvider(cfg)
        Dim tfp As ITimeframeProvider = Me.TimeframeProvider(cfg)

        ' Both casts assume the target suboption and its option are model types; any other type
        ' throws here.
        Dim targOpt As ModelTechnologySuboption = _
            CType(sod.TargetSuboption, ModelTechnologySuboption)
        Dim targTechOpt As ModelTechnologyOption = _
            CType(targOpt.Option, ModelTechnologyOption)
        Dim targModel As Model = targTechOpt.Model

        Dim modRC As ModelUpgradeConfiguration = cfg.ModelUpgradeConfigs(targModel)

        ' A shared option takes its upgrade map from the solution, using its parent. Any other
        ' option takes the map from its own model's configuration.
        Dim sharOpt As SharedModelTechnologyOption = TryCast(targTechOpt, SharedModelTechnologyOption)

        Dim targUmap As IReadOnlyDateRangeMap(Of TechnologySuboption) = _
            If(sharOpt Is Nothing, _
                modRC.GetBaseUpgradeMap(targTechOpt), _
                cfg.GetBaseUpgradeMap(sharOpt.Parent))

        ' Collects every distinct suboption named in any term, and every distinct option with its
        ' base upgrade map. The shared-versus-model rule is the same as for the target. The term
        ' count is only a capacity hint.
        Dim allOptUmaps As New UIDDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption))(sod.SuboptionTerms.Count)
        Dim allSuboptions As New UIDHashSet(Of TechnologySuboption)(sod.SuboptionTerms.Count)
        For Each term As SuboptionDependencyTerm In sod.SuboptionTerms
            For Each subopt As TechnologySuboption In term.Suboptions

                ' The empty Then branch means a suboption is added only the first time it is seen;
                ' the option check below works the same way.
                If allSuboptions.Contains(subopt) Then
                Else
                    allSuboptions.Add(subopt)
                End If

                Dim potOpt As ModelTechnologyOption = CType(subopt.Option, ModelTechnologyOption)
                If allOptUmaps.ContainsKey(potOpt) Then
                Else : Dim potSharOpt As SharedModelTechnologyOption = TryCast(potOpt, SharedModelTechnologyOption)
                    If potSharOpt IsNot Nothing Then
                        allOptUmaps.Add(potOpt, cfg.GetBaseUpgradeMap(potSharOpt.Parent))
                    Else : Dim potModelRC As ModelUpgradeConfiguration = _
                            If(potOpt.Model Is targModel, _
                                modRC, _
                                cfg.ModelUpgradeConfig(potOpt.Model))
                        allOptUmaps.Add(potOpt, potModelRC.GetBaseUpgradeMap(potOpt))
                    End If
                End If
            Next
        Next

        Dim violColor As System.Drawing.Color = System.Drawing.Color.Green
        Dim allColor As System.Drawing.Color = System.Drawing.Color.LightSteelBlue
        Dim targColor As System.Drawing.Color = System.Drawing.Color.DarkSlateGray
        Dim sysColor As System.Drawing.Color = System.Drawing.Color.OrangeRed

        Dim seriesIdx As Integer
        Dim currPointIdx As Integer
        Dim violSeries As ChartDataSeries
        Dim currChartSeries As ChartDataSeries

        Dim lowBndsTemp As List(Of DateTime)
        Dim upBndsTemp As List(Of DateTime)

        ' Add one point (range) per range of the TARGET OPTION's upgrade map. 

        ' Default point index to start with; violations are at 0
        seriesIdx = chartSeries.Count
        ' Base series for all violations.
        violSeries = chartSeries.AddNewSeries()
        violSeries.Label = "Violations"
        violSeries.FillStyle.Color1 = violColor
        violSeries.FillStyle.Color2 = System.Drawing.Color.White
        violSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
        violSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

        ' Only a capacity hint: ranges of other technologies are skipped below, so the series may
        ' hold fewer points.
        Dim numRanges As Integer = targUmap.Count
        lowBndsTemp = New List(Of DateTime)(numRanges)
        upBndsTemp = New List(Of DateTime)(numRanges)
        ' With the violations series already added, the count now equals the index the target
        ' series will receive below. For example, after clearing, violations sit at 0 and this is
        ' 1, so labels and tooltips can be keyed before the series exists.
        currPointIdx = chartSeries.Count
        For Each rng As System.Collections.Generic.KeyValuePair(Of DateRange, TechnologySuboption) In targUmap
            Dim subopt As TechnologySuboption = rng.Value
            ' Ranges keep only suboptions of the target's technology. The point index is the
            ' position in the filtered bound lists, so tooltip keys match the Y data order.
            If Not subopt.IsSameTechnology(targOpt) Then Continue For

            lowBndsTemp.Add(rng.Key.Lower)
            upBndsTemp.Add(rng.Key.Upper)
            Me.chartDepGantt.AddPointLabel(currPointIdx, lowBndsTemp.Count - 1, targOpt.StringID, 0)
            ' Writes through the default DependencyTooltip property into the tooltip map.
            Me(currPointIdx, lowBndsTemp.Count - 1) = String.Concat(Common.Util.UtilFuncs.FirstCharUpper(subopt.GetTypeAndIDString(True)), " in range ", rng.Key.ToString())
        Next


        ' Create the "target option" series.
        currChartSeries = chartSeries.AddNewSeries()
        currChartSeries.Label = targTechOpt.StringID
        ' Y holds each bar's start and Y1 its end, so point k spans the k-th kept range from Lower
        ' to Upper.
        currChartSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
        currChartSeries.Y1.CopyDataIn(upBndsTemp.ToArray())
        currChartSeries.FillStyle.Color1 = targColor
        currChartSeries.FillStyle.Color2 = System.Drawing.Color.White
        currChartSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
        currChartSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter


        ' Create a series for every other option's upgrade map, that includes *relevant* suboptions.
        lowBndsTemp.Clear()
        upBndsTemp.Clear()
        ' One series per collected option, each added after its points are gathered, so its index
        ' at the time of labelling is chartSeries.Count.
        For Each pair As System.Collections.Generic.KeyValuePair(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) In allOptUmaps
            lowBndsTemp = New List(Of DateTime)(pair.Value.Count)
            upBndsTemp = New List(Of DateTime)(pair.Value.Count)

            For Each rng As System.Collections.Generic.KeyValuePair(Of DateRange, TechnologySuboption) In pair.Value

                Dim subopt As TechnologySuboption = rng.Value
                ' A range is kept if its suboption is in the dependency, or if it shares a
                ' technology with any suboption in it. The second test is a linear scan over the
                ' collected set.
                If Not allSuboptions.Contains(subopt) Then
                    ' To consider subopts with different start/end times in the same model/technology.
                    Dim anySameTechn As Boolean = False
                    For Each possSameTechnSubopt As TechnologySuboption In allSuboptions
                        If possSameTechnSubopt.IsSameTechnology(subopt) Then
                            anySameTechn = True
                            Exit For
                        End If
                    Next
                    If Not anySameTechn Then Continue For
                End If

                lowBndsTemp.Add(rng.Key.Lower)
                upBndsTemp.Add(rng.Key.Upper)
                ' chartSeries.Count is the index the series created just below will get, so labels
                ' and tooltips are keyed before the series exists.
                Me.chartDepGantt.AddPointLabel(chartSeries.Count, lowBndsTemp.Count - 1, subopt.StringID, 0)
                Me(chartSeries.Count, lowBndsTemp.Count - 1) = String.Concat(Common.Util.UtilFuncs.FirstCharUpper(subopt.GetTypeAndIDString(True)), " in range ", rng.Key.ToString())
            Next

            currChartSeries = chartSeries.AddNewSeries()
            currChartSeries.Label = pair.Key.StringID
            currChartSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
            currChartSeries.Y1.CopyDataIn(upBndsTemp.ToArray())
            currChartSeries.FillStyle.Color1 = allColor
            currChartSeries.FillStyle.Color2 = System.Drawing.Color.White
            currChartSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
            currChartSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

            lowBndsTemp.Clear()
            upBndsTemp.Clear()
        Next


        ' The violation ranges drive the first series. Gaps are computed in the order the analysis
        ' yields them, so ascending, non-overlapping ranges produce a continuous timeline.
        Dim violAn As SuboptionDependency.ViolationAnalysis = sod.Analyze(cfg)


        lowBndsTemp = New List(Of DateTime)()
        upBndsTemp = New List(Of DateTime)()

        ' Walks the timeframe from its start, inserting a No Violation bar before each violation
        ' that does not begin exactly at the current bound. For example, with a timeframe from day
        ' 0 to day 100 and violations [10,20] and [40,50], the points are 0–10 none, 10–20
        ' violation, 20+MARGIN–40 none, 40–50 violation and 50+MARGIN–100 none.
        Dim lowBnd As DateTime = tfp.StartDate
        For Each pair As System.Collections.Generic.KeyValuePair(Of DateRange, IReadOnlyCollection(Of SuboptionDependency.Violation)) In violAn.Violations


            Dim violLowBnd As DateTime = pair.Key.Lower

            ' There could be a period where no violations persist therefore we want to indicate no violations.
            If lowBnd <> violLowBnd Then
                lowBndsTemp.Add(lowBnd)
                upBndsTemp.Add(violLowBnd)
                ' Default point style for non-violation
                Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "No Violation", 0)
                Me(seriesIdx, lowBndsTemp.Count - 1) = "No Violations"
            End If

            'Set lower bound to this violation's upper bound after indicating no violations existing between it and the violation preceding it.
            Dim violUpBnd As DateTime = pair.Key.Upper
            Dim violStr As String = violAn.ToHTMLString(pair.Key)


            lowBndsTemp.Add(violLowBnd)
            upBndsTemp.Add(violUpBnd)

            Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "Violation", 0)

            ' Set individual point colors
            Dim ps As PointStyle = pointStyles.AddNewPointStyle()
            ps.PointIndex = lowBndsTemp.Count - 1
            ps.SeriesIndex = seriesIdx
            ps.FillStyle.Color1 = sysColor
            ps.FillStyle.Color2 = System.Drawing.Color.White
            ps.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
            ps.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

            Me(seriesIdx, lowBndsTemp.Count - 1) = String.Concat(targOpt.StringID, " of ", targTechOpt.StringID, Environment.NewLine, violStr)

            ' The next gap begins DateRange.MARGIN after the violation ends. If that equals the
            ' next violation's start, or the timeframe end, no gap bar is emitted.
            lowBnd = violUpBnd + DateRange.MARGIN
        Next

        ' There could be a period where no violations persist therefore we want to indicate no violations.
        If lowBnd <> tfp.EndDate Then
            lowBndsTemp.Add(lowBnd)
            upBndsTemp.Add(tfp.EndDate)
            ' Default point style for non-violation
            Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "No Violation", 0)
            Me(seriesIdx, lowBndsTemp.Count - 1) = "No Violations"
        End If

        'Set violation base series to violations array
        violSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
        violSeries.Y1.CopyDataIn(upBndsTemp.ToArray())

        'Hides all points
        Dim scrollBar As AxisScrollBar = chartDepGantt.ChartArea.AxisX.ScrollBar
        ' Gives one axis unit per series centred on its integer index, with half a unit of margin
        ' at each end, so every series row is in range.
        scrollBar.Min = -0.5
        scrollBar.Max = chartSeries.Count - 0.5

        ' On the first completed draw, the parent form is widened and narrowed by one pixel,
        ' ending at its original size. This assumes the control is already hosted on a form.
        If _firstDraw Then
            With Me.ParentForm
                .Size = New Size(.Width + 1, .Height)
                .Size = New Size(.Width - 1, .Height)
            End With
            _firstDraw = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the chart for a system-of-systems response set with the same series order as the
    ''' model variant. It differs in three ways: all base upgrade maps come from the upgrade map
    ''' provider, the target series keeps only ranges holding that exact suboption object, and
    ''' option series are made only for options named in the terms, in the provider's map order.
    ''' </summary>
    Private Sub PopulateDependenciesGanttForSOS()

        Dim cfg As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

        Dim chGroup As ChartGroup = chartDepGantt.ChartGroups(0)
        Dim chData As ChartData = chGroup.ChartData
        Dim chartSeries As ChartDataSeriesCollection = chGroup.ChartData.SeriesList
        Dim pointStyles As PointStylesCollection = chData.PointStylesList

        Dim sod As SuboptionDependency = Me.GetSelectedSOD()

        Dim ump As IUpgradeMapProvider = Me.UpgradeMapProvider(cfg)
        Dim tfp As ITimeframeProvider = Me.TimeframeProvider(cfg)

        Dim targOpt As TechnologySuboption = sod.TargetSuboption
        Dim targTechOpt As TechnologyOption = targOpt.Option

        Dim allUmaps As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) = ump.GetBaseUpgradeMaps()

        ' Capacity hints only: the option count, and five times that for suboptions.
        Dim allOpt As New UIDHashSet(Of TechnologyOption)(ump.GetAllBaseOptions().Count)
        Dim allSuboptions As New UIDHashSet(Of TechnologySuboption)(ump.GetAllBaseOptions().Count * 5)

        For Each term As SuboptionDependencyTerm In sod.SuboptionTerms
            For Each subopt As TechnologySuboption In term.Suboptions

                ' Collects the distinct suboptions and their options from every term; the empty
                ' Then branches make each add happen once.
                If allSuboptions.Contains(subopt) Then
                Else
                    allSuboptions.Add(subopt)
                End If

                If allOpt.Contains(subopt.Option) Then
                Else
                    allOpt.Add(subopt.Option)
                End If

            Next
        Next

        Dim violColor As System.Drawing.Color = System.Drawing.Color.Green
        Dim allColor As System.Drawing.Color = System.Drawing.Color.LightSteelBlue
        Dim targColor As System.Drawing.Color = System.Drawing.Color.DarkSlateGray
        Dim sysColor As System.Drawing.Color = System.Drawing.Color.OrangeRed

        Dim seriesIdx As Integer
        Dim currPointIdx As Integer
        Dim violSeries As ChartDataSeries
        Dim currChartSeries As ChartDataSeries

        Dim lowBndsTemp As List(Of DateTime)
        Dim upBndsTemp As List(Of DateTime)

        seriesIdx = chartSeries.Count
        violSeries = chartSeries.AddNewSeries()
        violSeries.Label = "Violations"
        violSeries.FillStyle.Color1 = violColor
        violSeries.FillStyle.Color2 = System.Drawing.Color.White
        violSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
        violSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

        ' Looks up the target option's map; the loop below reads it again.
        Dim numRanges As Integer = allUmaps(targTechOpt).Count
        lowBndsTemp = New List(Of DateTime)(numRanges)
        upBndsTemp = New List(Of DateTime)(numRanges)
        currPointIdx = chartSeries.Count
        For Each rng As System.Collections.Generic.KeyValuePair(Of DateRange, TechnologySuboption) In allUmaps(targTechOpt)
            Dim subopt As TechnologySuboption = rng.Value
            ' Reference identity rather than the model variant's same-technology test, so other
            ' suboptions of the target option are not drawn in the target series.
            If Not Object.ReferenceEquals(subopt, targOpt) Then Continue For


            lowBndsTemp.Add(rng.Key.Lower)
            upBndsTemp.Add(rng.Key.Upper)

            Me.chartDepGantt.AddPointLabel(currPointIdx, lowBndsTemp.Count - 1, targOpt.StringID, 0)
            Me(currPointIdx, lowBndsTemp.Count - 1) = String.Concat(Common.Util.UtilFuncs.FirstCharUpper(subopt.GetTypeAndIDString(True)), " in range ", rng.Key.ToString())
        Next


        currChartSeries = chartSeries.AddNewSeries()
        currChartSeries.Label = targTechOpt.StringID
        currChartSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
        currChartSeries.Y1.CopyDataIn(upBndsTemp.ToArray())
        currChartSeries.FillStyle.Color1 = targColor
        currChartSeries.FillStyle.Color2 = System.Drawing.Color.White
        currChartSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
        currChartSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

        lowBndsTemp.Clear()
        upBndsTemp.Clear()
        For Each pair As System.Collections.Generic.KeyValuePair(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) In allUmaps

            ' Options not referenced by any dependency term get no series at all, so series
            ' indices depend only on the options that pass.
            If Not allOpt.Contains(pair.Key) Then
            Else
                lowBndsTemp = New List(Of DateTime)(pair.Value.Count)
                upBndsTemp = New List(Of DateTime)(pair.Value.Count)

                For Each rng As System.Collections.Generic.KeyValuePair(Of DateRange, TechnologySuboption) In pair.Value

                    Dim subopt As TechnologySuboption = rng.Value

                    ' Same acceptance rule as in the model variant: the suboption is in the
                    ' dependency, or it shares a technology with one that is.
                    If allSuboptions.Contains(subopt) Then
                    Else
                        ' For models, subopts with different start/end times may be in the same model/technology.
                        Dim anySameTechn As Boolean = False
                        For Each possSameTechnSubopt As TechnologySuboption In allSuboptions
                            If possSameTechnSubopt.IsSameTechnology(subopt) Then
                                anySameTechn = True
                                Exit For
                            End If
                        Next
                        If Not anySameTechn Then Continue For
                    End If

                    lowBndsTemp.Add(rng.Key.Lower)
                    upBndsTemp.Add(rng.Key.Upper)

                    ' Keyed by the index the series added just below will take.
                    Me.chartDepGantt.AddPointLabel(chartSeries.Count, lowBndsTemp.Count - 1, subopt.StringID, 0)
                    Me(chartSeries.Count, lowBndsTemp.Count - 1) = String.Concat(Common.Util.UtilFuncs.FirstCharUpper(subopt.GetTypeAndIDString(True)), " in range ", rng.Key.ToString())
                Next

                currChartSeries = chartSeries.AddNewSeries()
                currChartSeries.Label = pair.Key.StringID
                currChartSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
                currChartSeries.Y1.CopyDataIn(upBndsTemp.ToArray())
                currChartSeries.FillStyle.Color1 = allColor
                currChartSeries.FillStyle.Color2 = System.Drawing.Color.White
                currChartSeries.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
                currChartSeries.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

                lowBndsTemp.Clear()
                upBndsTemp.Clear()

            End If
        Next

        ' The violation timeline is built exactly as in the model variant: gap bars from the
        ' running bound, violation bars with OrangeRed point styles, and the bound advanced by
        ' DateRange.MARGIN.
        Dim violAn As SuboptionDependency.ViolationAnalysis = sod.Analyze(cfg)


        lowBndsTemp = New List(Of DateTime)()
        upBndsTemp = New List(Of DateTime)()

        Dim lowBnd As DateTime = tfp.StartDate

        For Each pair As System.Collections.Generic.KeyValuePair(Of DateRange, IReadOnlyCollection(Of SuboptionDependency.Violation)) In violAn.Violations

            Dim violLowBnd As DateTime = pair.Key.Lower

            ' The inverted If means equality skips the gap bar, and any difference adds one.
            If lowBnd = violLowBnd Then
            Else
                lowBndsTemp.Add(lowBnd)
                upBndsTemp.Add(violLowBnd)
                Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "No Violation", 0)
                Me(seriesIdx, lowBndsTemp.Count - 1) = "No Violations"
            End If

            Dim violUpBnd As DateTime = pair.Key.Upper
            Dim violStr As String = violAn.ToHTMLString(pair.Key)

            lowBndsTemp.Add(violLowBnd)
            upBndsTemp.Add(violUpBnd)

            Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "Violation", 0)

            Dim ps As PointStyle = pointStyles.AddNewPointStyle()
            ps.PointIndex = lowBndsTemp.Count - 1
            ps.SeriesIndex = seriesIdx
            ps.FillStyle.Color1 = sysColor
            ps.FillStyle.Color2 = System.Drawing.Color.White
            ps.FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
            ps.FillStyle.GradientStyle = GradientStyleEnum.VerticalCenter

            Me(seriesIdx, lowBndsTemp.Count - 1) = String.Concat(targOpt.StringID, " of ", targTechOpt.StringID, Environment.NewLine, violStr)

            lowBnd = violUpBnd + DateRange.MARGIN
        Next

        ' Trailing gap up to the timeframe end, unless the last violation already reached it.
        If lowBnd = tfp.EndDate Then
        Else
            lowBndsTemp.Add(lowBnd)
            upBndsTemp.Add(tfp.EndDate)
            Me.chartDepGantt.AddPointLabel(seriesIdx, lowBndsTemp.Count - 1, "No Violation", 0)
            Me(seriesIdx, lowBndsTemp.Count - 1) = "No Violations"
        End If

        violSeries.Y.CopyDataIn(lowBndsTemp.ToArray())
        violSeries.Y1.CopyDataIn(upBndsTemp.ToArray())


        Dim scrollBar As AxisScrollBar = chartDepGantt.ChartArea.AxisX.ScrollBar
        scrollBar.Min = -0.5
        ' One axis unit per series, with half-unit margins at each end.
        scrollBar.Max = chartSeries.Count - 0.5

        If _firstDraw Then

            With Me.ParentForm
                .Size = New Size(.Width + 1, .Height)
                .Size = New Size(.Width - 1, .Height)
            End With
            _firstDraw = False
        End If
    End Sub

#End Region


#Region " Dependency Analysis Gantt Helpers "

    ''' <summary>
    ''' Default indexed property, so Me(series, point) reads or writes tooltip text. A read returns
    ''' an empty string for an unknown series or point, so callers never receive Nothing. A write
    ''' creates the inner sorted list on first use for that series.
    ''' </summary>
    Friend Default Property DependencyTooltip(ByVal forSeries As Integer, ByVal forPoint As Integer) As String
        Get
            Dim ttSorted As SortedList(Of Integer, String) = Nothing
            If Not _depGanttTTs.TryGetValue(forSeries, ttSorted) Then Return String.Empty

            Dim ttText As String = String.Empty
            If Not ttSorted.TryGetValue(forPoint, ttText) Then Return String.Empty

            Return ttText
        End Get
        Set(ByVal value As String)

            Dim ttSorted As SortedList(Of Integer, String) = Nothing
            If Not _depGanttTTs.TryGetValue(forSeries, ttSorted) Then
                ttSorted = New SortedList(Of Integer, String)
                _depGanttTTs.Add(forSeries, ttSorted)
            End If

            ' Indexer assignment adds a new point or overwrites existing text for it.
            ttSorted(forPoint) = value
        End Set
    End Property


    ''' <summary>
    ''' Hit-tests the chart on every mouse move and shows the stored text for the point under the
    ''' cursor. It clears the tooltip when no point is hit.
    ''' </summary>
    Private Sub chartDepGantt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chartDepGantt.MouseMove

        Dim hti As ExtendedGanttChart.HitTestInfo = Me.chartDepGantt.HitTest(e.X, e.Y, 0)

        If hti IsNot Nothing Then
            ' The hit series and point use the same indices as the keys written during series
            ' building.
            toolTip.SetToolTip(Me.chartDepGantt, Me.DependencyTooltip(hti.Series, hti.Point))
        Else
            toolTip.SetToolTip(Me.chartDepGantt, String.Empty)
        End If
    End Sub

#End Region


#Region " UpgradeMap Provider, Timeframe Provider "

    ' Let's preserve this functionality at the child view level 
    ' (this is the only place they're actually used).
    Private ReadOnly Property UpgradeMapProvider() As IUpgradeMapProvider
        Get
            ' With no view manager the configuration is Nothing, and the overload below then
            ' returns Nothing.
            Return Me.UpgradeMapProvider(If(Me.myViewMgr Is Nothing, Nothing, Me.myViewMgr.CurrentSolution))
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing when either the configuration or the upgrade map extractor is missing,
    ''' instead of calling into the extractor.
    ''' </summary>
    Private ReadOnly Property UpgradeMapProvider(ByVal config As SOSUpgradeConfiguration) As IUpgradeMapProvider
        Get
            If config Is Nothing Then Return Nothing
            If Me._umpExtract Is Nothing Then Return Nothing

            Return Me._umpExtract.UpgradeMapProvider(config)
        End Get
    End Property


    Private ReadOnly Property TimeframeProvider() As ITimeframeProvider
        Get
            Return Me.TimeframeProvider(If(Me.myViewMgr Is Nothing, Nothing, Me.myViewMgr.CurrentSolution))
        End Get
    End Property


    ''' <summary>
    ''' Chains through the upgrade map provider, so Nothing propagates whenever that provider is
    ''' unavailable.
    ''' </summary>
    Private ReadOnly Property TimeframeProvider(ByVal config As SOSUpgradeConfiguration) As ITimeframeProvider
        Get
            Dim ump As IUpgradeMapProvider = Me.UpgradeMapProvider(config)
            If ump Is Nothing Then Return Nothing

            Return ump.TimeframeProvider
        End Get
    End Property


#End Region


#Region " Selected Dependency Grid Operations "

    Private Sub ReloadDependenciesGrid()
        ReloadDependenciesGrid(If(Me.myViewMgr Is Nothing, Nothing, Me.myViewMgr.CurrentSolution))
    End Sub


    ''' <summary>
    ''' Remembers the selected dependency before clearing the bound list, since clearing changes the
    ''' grid's rows. It then refills the list, colours the rows and re-selects a dependency that is
    ''' NonGUIDEquals to the old one. EndUpdate runs in Finally on every return.
    ''' </summary>
    Private Sub ReloadDependenciesGrid(ByVal config As SOSUpgradeConfiguration)
        Dim selSOD As SuboptionDependency = Me.GetSelectedSOD()

        gridDeps.BeginUpdate()
        Try
            _sodList.Clear()

            ' The list is left empty when there is no solution or no configuration, so the grid
            ' shows no rows.
            If config Is Nothing Then Return
            If Not Me.IsConfigured Then Return

            Dim respSet As ResponseSet = Me._rsExtract.ResponseSet(config, Nothing)
            ' Fills the bound list in place, keeping the binding made in OnLoad.
            Common.Collections.UtilFuncs.CopyTo(respSet.SuboptionDependencies, _sodList)
            ' Runs after the copy because it walks the grid's bound rows.
            Me.ColorDependencyRows(config)

            If selSOD Is Nothing Then Return

            ' Re-select the selected SOD if still present.
            For i As Integer = 0 To _sodList.Count - 1
                Dim sod As SuboptionDependency = _sodList(i)
                If sod.NonGUIDEquals(selSOD) Then
                    ' Grid rows are offset by the fixed header rows, so list index i is grid row
                    ' Fixed + i.
                    gridDeps.Row = gridDeps.Rows.Fixed + i
                    Exit For
                End If
            Next

        Finally
            gridDeps.EndUpdate()
        End Try
    End Sub


    ''' <summary>
    ''' Returns Nothing when the selection sits on a header row or when the selected row count is
    ''' anything other than one.
    ''' </summary>
    Private Function GetSelectedSOD() As SuboptionDependency
        With gridDeps
            If .RowSel < .Rows.Fixed Then Return Nothing
            If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridDeps, False) <> 1 Then Return Nothing

            Return Me.GetSOD(.RowSel)
        End With
    End Function


    Private Function GetSOD(ByVal row As Integer) As SuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependency)(gridDeps, row)
    End Function


    ''' <summary>
    ''' The grid is reloaded immediately for the new solution, while the chart rebuild is deferred
    ''' to the idle refresh.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As System.EventArgs) Handles myViewMgr.CurrentSolutionChanged
        ReloadDependenciesGrid()
        Me.NeedIdleRefresh = True
    End Sub


    ''' <summary>
    ''' Selection changes only mark the chart for an idle rebuild, avoiding a redraw on every
    ''' intermediate change.
    ''' </summary>
    Private Sub gridDeps_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles gridDeps.SelChange
        Me.NeedIdleRefresh = True
    End Sub


    ''' <summary>
    ''' Builds an HTML tooltip for the hovered row: the dependency's description, followed by its
    ''' violation analysis for the current solution when that analysis is not empty. Only data
    ''' columns produce text, and rows without a bound dependency leave the tooltip empty.
    ''' </summary>
    Private Sub gridDeps_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
            Handles gridDeps.MouseMove

        Dim row As Integer = gridDeps.MouseRow, col As Integer = gridDeps.MouseCol
        Dim tt As String = String.Empty

        If col >= gridDeps.Cols.Fixed AndAlso col < gridDeps.Cols.Count Then

            ' Seems pretty inefficient, though I don't feel like optimizing too much 
            ' since the HTML is the only way to do color/icon-based tooltips in .NET.
            Dim sod As SuboptionDependency = Me.GetSOD(row)
            If sod IsNot Nothing Then

                ' Get the base HTML from the SOD. 
                tt = sod.Describe(True)

                Dim cfg As SOSUpgradeConfiguration = If(myViewMgr Is Nothing, Nothing, myViewMgr.CurrentSolution)
                If cfg IsNot Nothing Then

                    Dim an As SuboptionDependency.ViolationAnalysis = sod.Analyze(cfg)
                    If Not an.Empty Then
                        ' Append the ViolationAnalysis's HTML.
                        tt &= "<br><br><b>Analysis:</b><br>-----------------<br>"
                        tt &= sod.Analyze(cfg).ToHTMLString(True)
                    End If
                End If
            End If
        End If

        ' The tooltip is set only when the text changes, so moving within the same row does not
        ' reassign identical text on every move.
        If tt <> toolTip.GetToolTip(gridDeps) Then toolTip.SetToolTip(gridDeps, tt)
    End Sub


    Private Sub ColorDependencyRows()
        ColorDependencyRows(If(Me.myViewMgr Is Nothing, Nothing, Me.myViewMgr.CurrentSolution))
    End Sub


    ''' <summary>
    ''' Gives each bound row the grid's Normal style when its dependency is fully feasible for the
    ''' response set's response to it, and the style named Unsatisfied otherwise. It expects every
    ''' data row to have a bound dependency.
    ''' </summary>
    Private Sub ColorDependencyRows(ByVal config As SOSUpgradeConfiguration)
        If config Is Nothing Then Return

        Dim normalStyle As C1.Win.C1FlexGrid.CellStyle = gridDeps.Styles.Normal
        Dim unsatStyle As C1.Win.C1FlexGrid.CellStyle = gridDeps.Styles("Unsatisfied")
        Dim respSet As ResponseSet = Me._rsExtract.ResponseSet(config, Nothing)

        With Me.gridDeps.Rows
            For row As Integer = .Fixed To .Count - 1
                Dim sod As SuboptionDependency = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependency)(gridDeps, row)

                .Item(row).Style = If(sod.IsFullyFeasible(respSet.Response(sod), True), normalStyle, unsatStyle)

            Next
        End With
    End Sub


#End Region


#End Region


#Region " Constructors "

    ''' <summary>
    ''' Designer constructor. Both extractors stay Nothing, so IsConfigured is False until both
    ''' properties are assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Sets the extractors directly rather than through the properties, so no idle refresh is
    ''' flagged; OnLoad performs the first draw.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal respSetExtractor As IResponseSetExtractor, ByVal upgMapExt As IUpgradeMapProviderExtractor)
        MyBase.New(viewMgr)

        Me.InitializeComponent()
        _rsExtract = respSetExtractor
        _umpExtract = upgMapExt
    End Sub

#End Region

End Class
