' Provides a Gantt-chart editor in which a user hand-modifies one model's technology roadmap,
' starting from a solver solution, and evaluates the edited variants with a manual solver. Setting
' OriginalSolution starts a session: the solution is cloned, a ManualModelSolver is built from the
' original run's evaluator and fitness assessor, and the model's upgrade configuration is
' flattened into a list of design variables. A right-click hit-tests a bar and records the target
' in _hiliteTsk. The context menu is then filled with the suboptions allowed there, and choosing
' one writes new values into the variable list, regenerates the upgrade configuration and redraws
' the chart. The model and design space must be set before the original solution, because the
' setter reads both.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Chart
Imports C1Common.Chart
Imports DRANONO.ModelRelated.FormulationStrategies

Partial Public Class ucModelScheduleEditor
    Inherits ucViewManaged

    ''' <summary>
    ''' Payload carried in a context-menu item's Tag to mnuItem_Click: the option to change, the
    ''' suboption to apply and the dates whose design variables are rewritten. For single-update
    ''' options only the first date is read.
    ''' </summary>
    Private Class OptionChangeData
        Public tecOpt As ModelTechnologyOption
        Public subOpt As ModelTechnologySuboption
        Public atDates As Common.Collections.SortedIndexSet(Of Date)
    End Class
    ''' <summary>
    ''' Payload for a numeric text-box item, read by txtNewVal_Validating, which accepts values from
    ''' range.First to range.Second inclusive.
    ''' </summary>
    Private Class VariableChangeData
        Public tecVar As ModelTechnologyVariable
        Public range As Common.Tuples.Tuple(Of Double, Double)
        Public atDates As Common.Collections.SortedIndexSet(Of Date)
    End Class

    ''' <summary>
    ''' Target of the last right-click: the series (the option's position) and the point (the bar)
    ''' that were hit, plus the date span that the edit and the yellow overlay cover. This span can
    ''' be narrower than the bar.
    ''' </summary>
    Private Class HiliteTaskInfo
        Public startDate As Date
        Public endDate As Date
        Public series As Integer
        Public point As Integer
    End Class

    ''' <summary>
    ''' Shared by every instance; both validation errors in txtNewVal_Validating are shown through
    ''' it.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidValueText As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Invalid Input")

    Private WithEvents myModel As Model
    ''' <summary>
    ''' Represents a discretization of the continuous design space
    ''' </summary>
    Private _dSpace As DesignSpace
    ''' <summary>
    ''' Working copy being edited. Its run info belongs to _manualSolver, so evaluations are
    ''' recorded apart from the original run.
    ''' </summary>
    Private _currSol As ResultViewManager.SolutionInfo
    Private _origSol As ResultViewManager.SolutionInfo
    ''' <summary>
    ''' Shared upgrades of the working solution. It is passed to each regeneration and re-read
    ''' afterwards, since assigning a new model configuration may replace it.
    ''' </summary>
    Private _shConfig As SharedUpgradeConfiguration
    ''' <summary>
    ''' Flat design-variable vector for this model, indexed by the variable numbers of the
    ''' design-space sub-map. Menu edits write single entries, and then the whole vector is turned
    ''' back into an upgrade configuration.
    ''' </summary>
    Private _currUpgLst As Common.Collections.IList(Of Double)
    ''' <summary>
    ''' Snapshot taken when the session starts; Reset copies it back.
    ''' </summary>
    Private _origUpgLst As Common.Collections.IList(Of Double)
    Private _hiliteTsk As HiliteTaskInfo

    ''' <summary>
    ''' Time-axis bounds recorded in OnLoad; AxisBoundsChanged compares the chart's axis against
    ''' them.
    ''' </summary>
    Private _lastAxMin As Date
    Private _lastAxMax As Date

    ''' <summary>
    ''' Created per session by the OriginalSolution setter. Its recorded evaluations decide whether
    ''' ShutDownCurrentSession offers to save a result set.
    ''' </summary>
    Private _manualSolver As ManualModelSolver

    Property Model As Model
        Get
            Return Me.myModel
        End Get
        Set(value As Model)
            If (value Is myModel) Then Return
            Me.myModel = value
            ' The working solution and the design space are both looked up per model, so a new
            ' model invalidates them and the chart is rebuilt on the next idle refresh.
            Me._currSol = Nothing
            Me._dSpace = Nothing
            Me.NeedIdleRefresh = True
        End Set
    End Property

    Property DesignSpace As DesignSpace
        Get
            Return Me._dSpace
        End Get
        Set(value As DesignSpace)
            If (value Is Me._dSpace) Then Return
            Me._dSpace = value
            Me.NeedIdleRefresh = True
        End Set
    End Property

    ''' <summary>
    ''' setting this property will flush current data and begin a session acting on this initial solution
    ''' getting the property will return the PROGRAM INITIATED original solution
    ''' </summary>
    Property OriginalSolution As ResultViewManager.SolutionInfo
        Get
            Return Me._origSol
        End Get
        Set(value As ResultViewManager.SolutionInfo)
            ' Assigning the same instance again is ignored, so the current session and its edits
            ' survive.
            If (Me._origSol Is value) Then Return
            Me._origSol = value

            ' Setting Nothing stores it and leaves the running session and its data as they are.
            If (Me._origSol Is Nothing) Then Return

            ' Working on a clone keeps edits from changing the solution the session started from.
            Dim configCopy = CType(_origSol.Solution?.Clone(False), SOSUpgradeConfiguration)
            Dim eval = TryCast(Me._origSol.RunInfo.Solver.Evaluator, ModelEvaluator)
            Dim fitness = TryCast(Me._origSol.RunInfo.Solver.FitnessAssessor, ModelFitnessAssessor)

            ' Must run before _manualSolver and _currSol are replaced, because it reads the
            ' outgoing solver's evaluations and names the outgoing run info.
            Me.ShutDownCurrentSession()

            Me._manualSolver = New ManualModelSolver("Manual Solution Generator", myModel, eval, fitness)
            ' The manual solver gets the original run's response function groups, so manual
            ' evaluations are assessed with the same responses.
            Common.Collections.UtilFuncs.CopyTo(Me._origSol.RunInfo.Solver.ResponseFunctionGroups, Me._manualSolver.ResponseFunctionGroups)
            ' The run info is cloned for the manual solver, so the recorded set holds the manual
            ' evaluations, and renaming it leaves the original run info unchanged.
            Dim runCopy As SolverRunInfo = Me._origSol.RunInfo.Clone(Me._manualSolver, False)
            runCopy.StringID = "Manual Solutions"
            Dim sNum = Me._manualSolver.CurrentStep
            Me._currSol = New ResultViewManager.SolutionInfo(configCopy, runCopy, sNum)
            Me._shConfig = Me._currSol.Solution.SharedUpgrades

            Dim upgConfig = Me._currSol.Solution.ModelUpgradeConfig(myModel)

            ' Flattens the model's upgrade configuration into one value per design variable
            ' through the model's sub-map, so _dSpace must already be set.
            Me._currUpgLst = ModelConfigurationFormulator.GetUpgradeList(upgConfig, Me._dSpace.SubMap(myModel), Nothing)
            ' An independent copy, so edits to _currUpgLst leave the reset baseline intact.
            Me._origUpgLst = New Common.Collections.List(Of Double)(Me._currUpgLst)
            Me.NeedIdleRefresh = True
        End Set
    End Property

    Sub ShutDownCurrentSession()
        ' A session is offered for saving only if at least one configuration was evaluated;
        ' otherwise nothing happens here.
        If (Me.HasData) Then
            ' The solver is taken down before the name prompt, so this happens even when the user
            ' then cancels.
            Me._manualSolver.TakeDown(Nothing)

            Dim textBox As TextBox = New TextBox()
            textBox.Text = "Manually Modified Solutions"

            Using nameQuestioner As Common.GUI.Util.BasicDialog(Of TextBox) = New Common.GUI.Util.BasicDialog(Of TextBox)("Enter New Result Set Name", textBox, True, True)
                nameQuestioner.Width = 300
                nameQuestioner.StartPosition = FormStartPosition.CenterParent
                ' Cancel leaves the manual run unrecorded: nothing is added to the view manager.
                If (nameQuestioner.ShowDialog() = DialogResult.Cancel) Then Return
            End Using

            Dim sri = Me._currSol.RunInfo
            ' An empty name is stored as "Unnamed", and the solver gets the same ID as its run.
            sri.StringID = If(String.IsNullOrEmpty(textBox.Text), "Unnamed", textBox.Text)
            sri.Solver.StringID = sri.StringID
            Me.myViewMgr.SolverRunInfos.Add(sri)
        End If
    End Sub

    ReadOnly Property CurrentSolution As ResultViewManager.SolutionInfo
        Get
            Return Me._currSol
        End Get
    End Property

    Sub Reset()
        ' Copies the snapshot rather than sharing it, so later edits can't alter it. The vector is
        ' then rebuilt into a configuration exactly as a menu edit would be.
        Me._currUpgLst = New Common.Collections.List(Of Double)(Me._origUpgLst)
        Dim vExtractor As SolverInterface.ListExtractor = New SolverInterface.ListExtractor(Me._currUpgLst)
        Dim map = Me._dSpace.SubMap(Me.myModel)
        Dim upgConfig = ModelConfigurationFormulator.GetUpgradeConfiguration(vExtractor, map.NumVariables, myModel, Me._shConfig, map)
        Me._currSol.Solution.ModelUpgradeConfig(Me.myModel) = upgConfig
        Me._shConfig = _currSol.Solution.SharedUpgrades
        Me.NeedIdleRefresh = True
    End Sub

    Protected Overrides ReadOnly Property IsConfigured As Boolean
        Get
            ' Drawing needs a model, a design space and the variable list captured when a session
            ' started.
            Return MyBase.IsConfigured AndAlso Me.myModel IsNot Nothing AndAlso Me._origUpgLst IsNot Nothing AndAlso Me._dSpace IsNot Nothing
        End Get
    End Property

    Public Overrides Sub RefreshContents()
        Me.RebuildGantt()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' In the designer no model exists, so styling and data loading are skipped. At run time
        ' the model must be set before load, since its dates are read below.
        If (Me.DesignMode) Then Return

        With Me.gntSchedule.Style
            .BackColor = SystemColors.Control
            .BackColor2 = Color.White
            .GradientStyle = C1.Win.C1Chart.GradientStyleEnum.ForwardDiagonal
        End With

        Me.gntSchedule.ToolTip.Enabled = True
        Me.gntSchedule.Interaction.Enabled = True

        With Me.gntSchedule.Header
            'define the style for the header
            Dim smallFont As Font = New Font(FontFamily.GenericSerif, 12, FontStyle.Bold)
            Dim largeFont As Font = New Font(FontFamily.GenericSerif, 10)
            'set the text into the header
            .AppendRtfText("Right-Click on the Roadmap to Make Changes", Color.Black, smallFont, HorizontalAlignment.Center)
            .AppendRtfText(Environment.NewLine, Color.Black)
            .AppendRtfText("(Ctrl-Click for Full Bar Changes)", Color.Black, largeFont, HorizontalAlignment.Center)
            'apply the style
            With .Style
                .BackColor = SystemColors.Control
                .GradientStyle = C1.Win.C1Chart.GradientStyleEnum.None
                .Opaque = False
            End With
        End With

        ' The time axis is the chart's Y axis and holds OLE Automation date values. The initial
        ' bounds are remembered so that later axis changes can be detected.
        Me._lastAxMin = Me.myModel.StartDate
        Me._lastAxMax = Me.myModel.EndDate
        Me.gntSchedule.ChartArea.AxisY.SetMinMax(Me.myModel.StartDate.ToOADate(), Me.myModel.EndDate.ToOADate())
        UtilFuncs.DefaultArrangeTimeAxis(Me.gntSchedule, Me.myModel)


        Me.RebuildGantt()
    End Sub

    Protected Sub RebuildGantt()
        ' BeginUpdate is paired with EndUpdate in the Finally block, so the chart leaves update
        ' mode even on the early return.
        Me.gntSchedule.BeginUpdate()
        Try
            ' Series, labels and point styles are all rebuilt from scratch on each call, so point
            ' styles never refer to bars from an earlier build.
            Me.gntSchedule.ChartGroups(0).ChartData.SeriesList.Clear()

            Dim ptStyleCollection As PointStylesCollection = Me.gntSchedule.ChartGroups(0).ChartData.PointStylesList

            Me.gntSchedule.ChartLabels.LabelsCollection.Clear()
            ptStyleCollection.Clear()

            Dim upgConfig = Me._currSol.Solution.ModelUpgradeConfig(Me.myModel)
            Dim tecMapping = upgConfig.GetUpgradeMaps()
            Dim skip As Integer = 0

            ' With no upgrade maps the chart stays empty; the Finally block still sets the scroll
            ' range.
            If tecMapping.Count = 0 AndAlso skip = 0 Then
                Return
            End If

            Dim currSeries As Integer = 0
            ' Series are added in option order, so a series index equals the option's position in
            ' SelectedLocalTechnologyOptions. MouseDown and the menu code rely on this.
            For Each tecOpt In Me.myModel.SelectedLocalTechnologyOptions
                Dim sID = tecOpt.StringID
                Dim optMap As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = tecMapping(tecOpt)
                Dim sers As ChartDataSeries = Me.gntSchedule.AddSeries(sID, Nothing, 0)
                With sers.FillStyle
                    .Color1 = Color.White
                    .Color2 = Color.LightSteelBlue
                    .FillType = FillTypeEnum.Gradient
                    .GradientStyle = C1.Win.C1Chart.GradientStyleEnum.ForwardDiagonal
                End With

                ''We use a preinitialized array here (as opposed to initialization with braces
                ''so that we can insert the desired item index with just plain indexing
                ''rather than having to search for the index via a Where, First, or similar
                ''operator, which  would make the code harder to read.
                Dim startTimes(optMap.Count - 1) As Date
                Dim endTimes(optMap.Count - 1) As Date

                Dim currIndex As Integer = 0
                ' Each date range of the option's suboption roadmap becomes one bar, numbered in
                ' the map's iteration order. This number is the point index that a later hit test
                ' reports.
                For Each tForRange As KeyValuePair(Of DateRange, ModelTechnologySuboption) In optMap
                    Dim subOpt As ModelTechnologySuboption = tForRange.Value

                    ''dr is a struct so it gets passed by value here, thus the code
                    ''won't accidentally modify it if dr is passed to anything that
                    ''modifies its arguments
                    Dim dr As Common.Util.Range(Of Date) = tForRange.Key
                    startTimes(currIndex) = dr.Lower
                    endTimes(currIndex) = dr.Upper
                    Me.gntSchedule.AddPointLabel(currSeries, currIndex, subOpt.StringID, 0)
                    ' Baseline bars get their own pale-yellow per-point style, which sets them
                    ' apart from the steel-blue series fill.
                    If subOpt.IsBaselineSuboption Then
                        Dim ps = ptStyleCollection.AddNewPointStyle()
                        With ps.FillStyle
                            .Color1 = Color.White
                            .Color2 = Color.LightYellow
                            .FillType = FillTypeEnum.Gradient
                            .GradientStyle = C1.Win.C1Chart.GradientStyleEnum.ForwardDiagonal
                        End With

                        ps.SeriesIndex = currSeries
                        ps.PointIndex = currIndex
                    End If

                    currIndex += 1
                Next

                ' A Gantt series takes bar starts from Y and bar ends from Y1, so both arrays must
                ' stay aligned by index.
                sers.Y.CopyDataIn(startTimes)
                sers.Y1.CopyDataIn(endTimes)
                currSeries += 1
            Next

        Finally
            Dim xScroll = Me.gntSchedule.ChartArea.AxisX.ScrollBar
            xScroll.Min = -0.5
            ' The X axis holds one integer slot per series, and the half-slot padding centres the
            ' bars. For example, three series give a range of -0.5 to 2.5.
            xScroll.Max = Me.gntSchedule.ChartGroups(0).ChartData.SeriesList.Count - 0.5
            Me.gntSchedule.EndUpdate()
        End Try
    End Sub

    Private Function HasData() As Boolean
        If (Me._manualSolver Is Nothing) Then Return False
        Dim allDat = Me._manualSolver.AllData
        ' Scans each iteration's slice of the solver's data and stops at the first entry holding
        ' any configuration.
        For i As Integer = 0 To allDat.Iterations.Count - 1
            Dim slice = allDat.AllData(allDat.Iterations(i))
            For Each ID In slice
                If (ID.Configurations.Count > 0) Then Return True
            Next
        Next
        Return False
    End Function

    Private ReadOnly Property AxisBoundsChanged As Boolean
        Get
            If myModel Is Nothing Then Return False
            With Me.gntSchedule.ChartArea.AxisY
                ' Axis limits are OLE Automation numbers, converted back to dates for comparison
                ' with the stored bounds.
                Dim currMin = Date.FromOADate(.Min)
                If currMin <> Me._lastAxMin Then Return True
                Dim currMax = Date.FromOADate(.Max)
                Return (currMax <> Me._lastAxMax)
            End With
        End Get
    End Property

    Private Sub gntSchedule_ChartChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gntSchedule.ChartChanged
        ' Re-arranges the time axis only when its limits moved, not on every chart change.
        If (Me.AxisBoundsChanged) Then
            UtilFuncs.DefaultArrangeTimeAxis(Me.gntSchedule, Me.myModel)
        End If
    End Sub

    Private Sub mnuItem_Click(sender As Object, e As EventArgs)
        Dim clickedItem = CType(sender, ToolStripItem)
        Dim ocd As OptionChangeData = CType(clickedItem.Tag, OptionChangeData)

        Dim tecOpt As ModelTechnologyOption = ocd.tecOpt
        ' A single-update option is encoded as one variable for the whole horizon, and a
        ' multi-choice option as one variable per time interval, so each kind needs its own
        ' writer.
        If tecOpt.IsSingleUpdate Then
            Me.ApplySCOptionChange(ocd)
        Else
            Me.ApplyMCOptionChange(ocd)
        End If

    End Sub

    Private Sub ApplyMCOptionChange(ocd As OptionChangeData)
        Dim tecOpt As ModelTechnologyOption = ocd.tecOpt
        Dim subOpt As ModelTechnologySuboption = ocd.subOpt
        Dim dates As Common.Collections.SortedIndexSet(Of Date) = ocd.atDates

        Dim designMap As DesignSpaceMap = Me._dSpace.SubMap(Me.myModel)
        ' The option is located by GUID among the selected options, the same order used to build
        ' the series.
        Dim optIndex As Integer = Me.myModel.SelectedLocalTechnologyOptions.IndexOf(tecOpt.GUID)
        Dim subOptNum As Integer = tecOpt.ModelSuboptions.IndexOf(subOpt)

        Dim mcDesignMap = designMap.MultiChoiceOptionDesignSpaceMap
        ' Writes one variable per interval. For example, atDates with three dates rewrites three
        ' entries of _currUpgLst, each set to subOpt's choice index at that date.
        For Each d In dates
            Dim variableNum = designMap.GetMultiOptionVariableIndex(optIndex, d)
            Dim strategicSituation = mcDesignMap.GetOptionChoiceIndex(optIndex, subOptNum, d)
            Me._currUpgLst(variableNum) = strategicSituation
        Next

        Dim vExtractor As SolverInterface.ListExtractor = New SolverInterface.ListExtractor(Me._currUpgLst)
        ' Regenerates the full configuration from the edited vector and puts it into the working
        ' solution. Shared upgrades are re-read because the new configuration may change them.
        Me._currSol.Solution.ModelUpgradeConfig(Me.myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration(vExtractor, designMap.NumVariables, myModel, Me._shConfig, designMap)
        Me._shConfig = _currSol.Solution.SharedUpgrades

        Me.RebuildGantt()
    End Sub

    Private Sub ApplySCOptionChange(ocd As OptionChangeData)
        Dim tecOpt As ModelTechnologyOption = ocd.tecOpt
        Dim subOpt As ModelTechnologySuboption = ocd.subOpt
        Dim dates As Common.Collections.SortedIndexSet(Of Date) = ocd.atDates

        Dim designMap As DesignSpaceMap = Me._dSpace.SubMap(Me.myModel)
        Dim soMap As SingleOptionDesignSpaceMap = designMap.SingleChoiceOptionDesignSpaceMap
        Dim variableNum = designMap.GetSingleChangeOptionVariableIndex(tecOpt)
        ' Value 0 keeps the option at its baseline. It is written for a baseline choice, matching
        ' the "Throughout" revert item.
        Dim strategicSituation As Integer = 0

        If (Not subOpt.IsBaselineSuboption) Then
            ' The choice index combines suboption and switch date; the menu supplies the clicked
            ' block's start as the only date.
            strategicSituation = soMap.GetOptionChoiceIndex(tecOpt, subOpt, dates(0))
        End If
        Me._currUpgLst(variableNum) = strategicSituation

        Dim vExtractor As SolverInterface.ListExtractor = New SolverInterface.ListExtractor(Me._currUpgLst)
        Me._currSol.Solution.ModelUpgradeConfig(Me.myModel) = ModelConfigurationFormulator.GetUpgradeConfiguration(vExtractor, designMap.NumVariables, myModel, Me._shConfig, designMap)
        Me._shConfig = _currSol.Solution.SharedUpgrades

        Me.RebuildGantt()
    End Sub

    Private Sub cmsEditSchedule_Closed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs) Handles cmsEditSchedule.Closed
        If Me._hiliteTsk Is Nothing Then Return
        ' Detaches the overlay painter from the highlighted series and repaints, so the yellow box
        ' disappears when the menu closes.
        Dim sers As ChartDataSeries = Me.gntSchedule.ChartGroups(0).ChartData.SeriesList(Me._hiliteTsk.series)
        RemoveHandler sers.PostDraw, AddressOf series_PostDraw
        Me._hiliteTsk = Nothing

        Me.gntSchedule.Refresh()
    End Sub

    Private Sub cmsEditSchedule_Opened(sender As Object, e As EventArgs) Handles cmsEditSchedule.Opened
        ' Puts the caret in any text-box item with its text selected, so typing replaces the old
        ' value.
        For Each it In cmsEditSchedule.Items
            Dim tmb As ToolStripTextBox = TryCast(it, ToolStripTextBox)
            If tmb IsNot Nothing Then
                tmb.Focus()
                tmb.SelectAll()
            End If
        Next
    End Sub

    Private Sub cmsEditSchedule_Opening(sender As Object, e As CancelEventArgs) Handles cmsEditSchedule.Opening
        ''receives the mouse-down event from the chart right-click 
        ''and loads the context menu appropriately for the selected bar 
        ''in the chart
        e.Cancel = False
        ' Without a right-click target from MouseDown there is nothing to edit, so the menu is not
        ' shown.
        If Me._hiliteTsk Is Nothing Then
            e.Cancel = True
            Return
        End If

        Me.ClearCurrentMenu()
        Dim opts = Me.myModel.SelectedLocalTechnologyOptions
        Dim sIndex As Integer = Me._hiliteTsk.series
        ' Only series that correspond to a selected technology option get menu entries.
        If sIndex < opts.Count Then
            Me.LoadMenuForOption(sIndex, Me._hiliteTsk.startDate, Me._hiliteTsk.endDate)
        Else
            ''Model state variable
        End If
        Return

    End Sub

    Private Sub LoadMenuForSCOption(optIndex As Integer, blkStrt As Date, blkEnd As Date)
        Dim opts = Me.myModel.SelectedLocalTechnologyOptions
        Dim tecOpt As ModelTechnologyOption = opts(optIndex)
        Dim baselineOpt As ModelTechnologySuboption = tecOpt.MaintainBaselineSuboption
        ' Reverting to baseline is offered only if the maintain-baseline suboption has a nonzero
        ' usability probability at every timeframe of the model.
        Dim baselineComponentEnabled As Boolean = True
        For Each tim In Me.myModel.EnumerateTimeframe()
            If baselineOpt.UsabilityProbability(tim) = 0 Then
                baselineComponentEnabled = False
                Exit For
            End If
        Next

        ''This is probably unnecessassary, but it can't hurt and will help much
        ''down the road when we start dealing with multiple rates of evolution
        Dim currTargets As Common.Collections.SortedIndexSet(Of Date) = New Common.Collections.SortedIndexSet(Of Date)(1)
        ' The single date is the clicked block's start; ApplySCOptionChange reads only this first
        ' date.
        currTargets.Add(blkStrt)

        Dim dsm As DesignSpaceMap = Me._dSpace.SubMap(Me.myModel)
        Dim soSpaceMap As SingleOptionDesignSpaceMap = dsm.SingleChoiceOptionDesignSpaceMap
        Dim soVarNum = dsm.GetSingleChangeOptionVariableIndex(tecOpt)
        ' This is the current value of the option's single variable, or -1 when the map gives it
        ' no variable index.
        Dim indexChoice As Integer = If(soVarNum >= 0, CInt(Me._currUpgLst(soVarNum)), -1)
        Dim resultingSituations As Common.Databinding.UIDHashSet(Of TechnologySuboption) = New Common.Databinding.UIDHashSet(Of TechnologySuboption)(tecOpt.Suboptions.Count)
        Dim canGoZero As Boolean = False
        Dim singleSetting As TechnologySuboption = Nothing
        Dim settingDate As Date = Nothing
        ' A constant option has no variable to change, so no suboption is listed and the menu
        ' shows the "No Alternate Choices" label.
        If (Not soSpaceMap.TryRetrieveOptionConstant(tecOpt, singleSetting, settingDate)) Then
            ''Single option variable case
            Dim nChoks As Integer = soSpaceMap.TotalOptionChoiceIndices(tecOpt)
            ' Lists each other choice index whose suboption is not the baseline and whose switch
            ' date equals the block start. For example, with the variable at 2 and indices 1 and 3
            ' switching on that date, both of those suboptions appear.
            For i As Integer = 0 To nChoks - 1
                If i = indexChoice Then Continue For
                If soSpaceMap.TryRetrieveOptionChoice(tecOpt, i, singleSetting, settingDate) AndAlso
                singleSetting IsNot baselineOpt AndAlso
                settingDate = blkStrt Then
                    resultingSituations.Add(singleSetting)
                End If
            Next
            ' Reverting is offered only when the baseline is usable throughout and the variable is
            ' not already 0.
            canGoZero = baselineComponentEnabled AndAlso (indexChoice <> 0)
        Else
            ''Single option constant case
        End If

        ' The menu was cleared in Opening, so this leaves one "No Alternate Choices" label.
        If (Not canGoZero AndAlso resultingSituations.Count = 0) Then
            Dim lb As ToolStripLabel = New ToolStripLabel("No Alternate Choices")
            With Me.cmsEditSchedule.Items
                .Add(lb)
                .Add(New ToolStripLabel("No Alternate Choices"))
                .RemoveAt(1)
            End With
        Else
            For Each subOpt In resultingSituations
                ' A leading "*" marks the option's baseline suboption.
                Dim tsm As ToolStripMenuItem = New ToolStripMenuItem((If(subOpt Is baselineOpt, "*", String.Empty) & subOpt.StringID))
                Dim ocd As OptionChangeData = New OptionChangeData()
                ocd.tecOpt = tecOpt
                ocd.subOpt = CType(subOpt, ModelTechnologySuboption)
                ocd.atDates = currTargets
                tsm.Tag = ocd
                Me.cmsEditSchedule.Items.Add(tsm)
                AddHandler tsm.Click, AddressOf Me.mnuItem_Click
            Next

            If (canGoZero) Then
                ' A "-" text makes the strip create a separator, added only when other items come
                ' before the revert entry.
                If cmsEditSchedule.Items.Count > 0 Then cmsEditSchedule.Items.Add("-")
                ' The revert entry carries the baseline suboption, which ApplySCOptionChange turns
                ' into variable value 0.
                Dim revertMenuItem As ToolStripMenuItem = New ToolStripMenuItem("Use """ & baselineOpt.StringID & """ Throughout")

                Dim ocd As OptionChangeData = New OptionChangeData
                ocd.tecOpt = tecOpt
                ocd.subOpt = baselineOpt
                ocd.atDates = currTargets
                revertMenuItem.Tag = ocd
                cmsEditSchedule.Items.Add(revertMenuItem)
                AddHandler revertMenuItem.Click, AddressOf mnuItem_Click
            End If
        End If
    End Sub

    Private Sub LoadMenuForMCOption(optIndex As Integer, blkStrt As Date, blkEnd As Date)
        Dim opts = Me.myModel.SelectedLocalTechnologyOptions
        Dim tecOpt As ModelTechnologyOption = opts(optIndex)
        Dim baselineOpt As TechnologySuboption = tecOpt.BaselineSuboption

        ''First get all the dates at which we can alter this particular option and hold
        ''it constant through this time period
        Dim currDate As Date = blkStrt
        ' Collects the start of each interval from blkStrt up to, but not including, blkEnd. For
        ' example, a bar three intervals long gives three dates, and the chosen suboption will be
        ' applied to all of them.
        Dim datesWeCanChange As Common.Collections.SortedIndexSet(Of Date) = New Common.Collections.SortedIndexSet(Of Date)(Me.myModel.NumTimeIntervals)
        While currDate < blkEnd
            datesWeCanChange.Add(currDate)
            currDate = Me.myModel.IncrementDate(currDate, 1)
        End While

        ' Candidates start as all suboptions minus the one active at the block start, then are
        ' narrowed date by date below.
        Dim optsWeCanSwitchTo As Common.Databinding.UIDHashSet(Of ModelTechnologySuboption) = New Common.Databinding.UIDHashSet(Of ModelTechnologySuboption)(tecOpt.ModelSuboptions)
        Dim modelConfigForThisTecOp As ModelUpgradeConfiguration = Me._currSol.Solution.ModelUpgradeConfig(Me.myModel)
        optsWeCanSwitchTo.Remove(modelConfigForThisTecOp.SuboptionRoadmap(tecOpt)(blkStrt))

        Dim dsm As DesignSpaceMap = Me._dSpace.SubMap(Me.myModel)
        Dim mcSpaceMap As MultiOptionDesignSpaceMap = dsm.MultiChoiceOptionDesignSpaceMap
        For Each d In datesWeCanChange
            ''Escape the loop early if we can't change the technology any more in this time frame
            If optsWeCanSwitchTo.Count = 0 Then
                Exit For
            End If

            ''We can set this variable if it can switch to the newly selected option at d and also take
            ''on all the situations currently achievable between blk.start and d
            Dim currNumChoks As Integer = mcSpaceMap.TotalOptionChoiceIndices(optIndex, d)
            Dim dateRoadmapSettings As Common.Databinding.UIDHashSet(Of ModelTechnologySuboption)
            ' With no choice indices at d, only a fixed constant can remain; if there is none,
            ' nothing can be set and the candidate set is emptied.
            If currNumChoks = 0 Then
                Dim constantSubOpt As TechnologySuboption = Nothing
                If mcSpaceMap.TryRetrieveOptionConstant(tecOpt, d, constantSubOpt) Then
                    ''At this point, the only option we can select is the constant
                    For Each sOpt In tecOpt.ModelSuboptions
                        If sOpt Is constantSubOpt Then Continue For
                        ' If the constant is the suboption already active, the candidate set ends
                        ' up empty.
                        optsWeCanSwitchTo.Remove(sOpt)
                    Next
                Else
                    optsWeCanSwitchTo.Clear()
                End If
            Else
                ' Intersects the candidates with what is choosable at d. For example, candidates
                ' {B, C} and choices {A, B} at d leave {B}, so only suboptions legal at every date
                ' of the block survive.
                dateRoadmapSettings = New Common.Databinding.UIDHashSet(Of ModelTechnologySuboption)(currNumChoks)
                For i As Integer = 0 To currNumChoks - 1
                    Dim opt As TechnologySuboption = mcSpaceMap.GetOptionChoice(optIndex, d, i)
                    dateRoadmapSettings.Add(CType(opt, ModelTechnologySuboption))
                Next

                ''Now figure out the intersection between the two sets.
                ''Any sub-option that *cannot* be taken on all the way through d will
                ''be removed from the set of options we can select between blkStrt and blkEnd

                ''The set is modified in the loop, so we iterate over a copy of it
                Dim currentlyAllowed As Common.Collections.List(Of ModelTechnologySuboption) = New Common.Collections.List(Of ModelTechnologySuboption)(optsWeCanSwitchTo)
                For Each dropped In currentlyAllowed
                    If Not dateRoadmapSettings.Contains(dropped) Then
                        optsWeCanSwitchTo.Remove(dropped)
                    End If
                Next

            End If
        Next

        If (optsWeCanSwitchTo.Count = 0) Then
            ''No items to put in the context menu
            Dim lb As ToolStripLabel = New ToolStripLabel("No Alternate Choices")
            With Me.cmsEditSchedule.Items
                .Add(lb)
                .Add(New ToolStripLabel("No Alternate Choices"))
                .RemoveAt(1)
            End With

        Else
            ''some items can go in the context menu
            For Each subOpt In optsWeCanSwitchTo
                Dim tsm As ToolStripMenuItem = New ToolStripMenuItem((If(subOpt Is baselineOpt, "*", String.Empty) & subOpt.StringID))
                Dim ocd As OptionChangeData = New OptionChangeData()
                ocd.tecOpt = tecOpt
                ocd.subOpt = subOpt
                ' Each item carries all dates of the block, so choosing it rewrites one variable
                ' per interval.
                ocd.atDates = datesWeCanChange
                tsm.Tag = ocd
                Me.cmsEditSchedule.Items.Add(tsm)
                AddHandler tsm.Click, AddressOf Me.mnuItem_Click
            Next
        End If

    End Sub

    Private Sub LoadMenuForOption(optIndex As Integer, blkStrt As Date, blkEnd As Date)
        Dim opts = Me.myModel.SelectedLocalTechnologyOptions
        Dim tecOpt As ModelTechnologyOption = opts(optIndex)
        ' Single-update options get switch choices at the block start; multi-choice options get
        ' suboptions that can hold across the whole block.
        If tecOpt.IsSingleUpdate Then
            Me.LoadMenuForSCOption(optIndex, blkStrt, blkEnd)
        Else
            Me.LoadMenuForMCOption(optIndex, blkStrt, blkEnd)
        End If

    End Sub

    Private Sub txtNewVal_Validating(sender As Object, args As CancelEventArgs)
        Dim tsm As ToolStripTextBox = CType(sender, ToolStripTextBox)
        Dim newVal As Double = 0
        ' A non-numeric entry is rejected with a message, and the cancelled validation keeps focus
        ' in the box.
        If Not Double.TryParse(tsm.Text, newVal) Then
            Dim log = New Common.Logging.Log(Common.Logging.LogCategories.Error, "Unable to interpret """ & tsm.Text & """ as a number.")
            MMInvalidValueText.Show(log)
            args.Cancel = True
            Return

        Else
            ''Make sure the number we just set is within bounds
            Dim vcd As VariableChangeData = CType(tsm.Tag, VariableChangeData)
            ' The bounds are inclusive: with a range of 0 to 10, 10 passes and 10.5 is rejected.
            If newVal < vcd.range.First OrElse newVal > vcd.range.Second Then
                Dim log = New Common.Logging.Log(Common.Logging.LogCategories.Error, "The value " & CStr(newVal) & " is outside of the range of [" & CStr(vcd.range.First) & ", " & CStr(vcd.range.Second) & "] for " & vcd.tecVar.GetTypeAndIDString() & " in the chosen range.")
                MMInvalidValueText.Show(log)
                args.Cancel = True
                Return

            Else
                ''looks like everything is cool
                Return
            End If
        End If

    End Sub

    Private Sub ClearCurrentMenu()
        ''Completely dispose of the current context menu
        ''before changing it.  There's just no reason to
        ''retain those menu items after they are no longer
        ''required
        For Each it In Me.cmsEditSchedule.Items
            ' The Click handler is removed from each item before the items are cleared, so
            ' discarded items no longer call into this control; text boxes are skipped.
            Dim tmi = CType(it, ToolStripItem)
            Dim tmb = TryCast(tmi, ToolStripTextBox)

            If tmb Is Nothing Then
                RemoveHandler tmi.Click, AddressOf Me.mnuItem_Click
            End If

        Next
        Me.cmsEditSchedule.Items.Clear()

    End Sub

    Private Sub series_PostDraw(sender As Object, e As PostDrawSeriesEventArgs)
        ' Handlers left on a series after the target was dropped draw nothing.
        If Me._hiliteTsk Is Nothing Then Return

        ' Starts from the bar's rectangle and narrows it horizontally to the target's date span,
        ' so a single-interval target covers only part of a long bar.
        Dim barPos As Rectangle = Me.gntSchedule.ChartGroups(0).DataIndexToRect(Me._hiliteTsk.series, Me._hiliteTsk.point)
        Dim startx As Integer = Me.gntSchedule.GetPixelYLoc(Me._hiliteTsk.startDate, 0)
        ' A -1 pixel location is replaced by the bar's own left edge; the end falls back to the
        ' right edge in the same way.
        If (startx = -1) Then startx = barPos.X
        Dim endx As Integer = Me.gntSchedule.GetPixelYLoc(Me._hiliteTsk.endDate, 0)
        If (endx = -1) Then endx = barPos.X + barPos.Width

        Dim actBarPos As Rectangle = New Rectangle(startx, barPos.Y, endx - startx, barPos.Height)

        ' A yellow fill at alpha 128 of 255 lets the bar show through, and a dashed black outline
        ' frames it.
        Using br As SolidBrush = New SolidBrush(Color.FromArgb(128, Color.Yellow))
            e.Graphics.FillRectangle(br, actBarPos)
        End Using
        Using p As Pen = New Pen(Color.Black)
            p.DashStyle = DashStyle.Dash
            e.Graphics.DrawRectangle(p, actBarPos)
        End Using

    End Sub

    Private Sub gntSchedule_MouseDown(sender As Object, e As MouseEventArgs) Handles gntSchedule.MouseDown

        ''If we're currently right-clicking something, there's no way we can be
        ''adding a new option at this time, so discard the existing targeting
        ''information, if any
        If Me._hiliteTsk IsNot Nothing Then
            ' Any mouse press drops the previous target, so after a left click the menu's Opening
            ' handler cancels.
            Me._hiliteTsk = Nothing
        End If

        If e.Button <> MouseButtons.Right Then Return

        ''Do a hit test
        Dim testRes As ExtendedGanttChart.HitTestInfo = Me.gntSchedule.HitTest(e.X, e.Y, 0)

        ''target the targets of our option change
        If testRes Is Nothing Then Return
        ' Ctrl targets the whole bar that the hit test returned instead of a single interval.
        Dim isOneGo As Boolean = (ModifierKeys And Keys.Control) <> 0

        Dim strt As Date = testRes.StartDate
        Dim endt As Date = testRes.EndDate

        Dim tecs = Me.myModel.SelectedLocalTechnologyOptions
        ' Only a series that is a technology option can count as single-update.
        Dim isSU As Boolean = testRes.Series < tecs.Count AndAlso tecs(testRes.Series).IsSingleUpdate

        ' Replaces the bar start with the date reached by stepping forward from the model start by
        ' the interval count NumTimeIntervals gives up to the clicked date. With Ctrl on a
        ' multi-choice bar, the bar's own start is kept.
        If isSU OrElse (Not isOneGo) Then
            Dim startSNum As Integer = Me.myModel.NumTimeIntervals(Me.myModel.StartDate, testRes.StrikeDate, False)
            strt = Me.myModel.IncrementDate(Me.myModel.StartDate, startSNum)
        End If
        ' A single-update change lasts to the end of the horizon, so the target runs to the
        ' model's end date.
        If isSU Then
            endt = Me.myModel.EndDate
        ElseIf Not isOneGo Then
            ''multi-choice option, not executed as a single set => context menu on a single cell
            endt = Me.myModel.IncrementDate(strt, 1)
        End If

        ''Specify the current one as the selected task
        Me._hiliteTsk = New HiliteTaskInfo
        Me._hiliteTsk.startDate = strt
        Me._hiliteTsk.endDate = endt
        Me._hiliteTsk.series = testRes.Series
        Me._hiliteTsk.point = testRes.Point

        ''Add in something to redraw a box around the item
        Dim ser As ChartDataSeries = Me.gntSchedule.ChartGroups(0).ChartData.SeriesList(testRes.Series)
        ' The overlay is painted after the series draws, and cmsEditSchedule_Closed removes the
        ' handler again.
        AddHandler ser.PostDraw, AddressOf series_PostDraw
        Me.gntSchedule.Refresh()

    End Sub

    Private Sub btnEvaluate_Click(sender As Object, e As EventArgs) Handles btnEvaluate.Click
        ''Set resulting data to whatever was currently 
        ''finalized; a clone is recorded, so later edits leave the recorded solutions as they were
        Dim soc As SOSUpgradeConfiguration = CType(Me._currSol.Solution.Clone(False), SOSUpgradeConfiguration)
        soc.EvaluationNumber = -1
        ' The manual solver records each evaluation, which makes HasData true and lets
        ' ShutDownCurrentSession offer the run for saving.
        Me._manualSolver.[Step](soc, False)
    End Sub

    Private Sub btnCreateRS_Click(sender As Object, e As EventArgs) Handles btnCreateRS.Click
        ' Ends the current session, offering to save its evaluations, and starts a new one from
        ' the edited solution, which becomes the new reset point.
        Me.OriginalSolution = Me._currSol
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ' Discards all edits made since the session began.
        Me.Reset()
    End Sub

    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Clearing a WithEvents field also unhooks its event handlers, so the disposed control
        ' stops receiving model events.
        myModel = Nothing
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.gntSchedule.ChartGroups(0).Gantt.Width = 75
    End Sub

    Public Sub New(ByVal m As Model, ByVal dSpace As DesignSpace, ByVal initialConfig As ResultViewManager.SolutionInfo)
        InitializeComponent()
        ' The fields are set directly before OriginalSolution, because its setter needs both the
        ' model and the design space.
        Me.myModel = m
        Me._dSpace = dSpace
        Me.OriginalSolution = initialConfig
        Me.gntSchedule.ChartGroups(0).Gantt.Width = 75
    End Sub


End Class
