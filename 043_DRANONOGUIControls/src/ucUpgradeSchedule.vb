' Draws a Gantt chart of the upgrade schedule in the solution currently viewed through the view
' manager. Each technology option becomes one bar series, with one bar per date range labelled by
' its suboption, and baseline suboption bars shaded differently. Assigning an extractor or a
' change of solution raises a refresh flag, and the base view's refresh then calls
' RefreshContents, which calls RebuildGantt. RebuildGantt caches the upgrade maps it plots, and
' the tooltip handler reads the suboption back from that cache. The chart layout comes from
' ResetPropBag, which must run after InitializeComponent has created gntSchedule.
Imports System.ComponentModel
Imports C1.Win.C1Chart
Imports Common.Entities
Imports Common.Util
Imports DRANONO.MarineOptimization.Optimization

Partial Public Class ucUpgradeSchedule
	Inherits ucViewManaged

	''' <summary>
	''' When False, RebuildGantt returns at once, so the chart keeps its last drawing; both
	''' constructors set it True.
	''' </summary>
	<Browsable(False)>
	Public Property Redraw() As Boolean

	''' <summary>
	''' Assigning the same instance does nothing, while a different instance flags an idle refresh;
	''' IsConfigured needs this to be non-null.
	''' </summary>
	<Browsable(False)>
	Public Property ResponseSetExtractor() As IResponseSetExtractor
		Get
			Return _respSetExt
		End Get
		Set(ByVal value As IResponseSetExtractor)
			If value Is _respSetExt Then Return
			_respSetExt = value
			NeedIdleRefresh = True
		End Set
	End Property

	''' <summary>
	''' RebuildGantt, the axis handler and the tooltip handler all get their IUpgradeMapProvider for
	''' a solution through this extractor.
	''' </summary>
	<Browsable(False)>
	Public Property UpgradeMapProviderExtractor() As IUpgradeMapProviderExtractor
		Get
			Return _upgMapExt
		End Get
		Set(ByVal value As IUpgradeMapProviderExtractor)
			If value Is _upgMapExt Then Return
			_upgMapExt = value
			NeedIdleRefresh = True
		End Set
	End Property

	''' <summary>
	''' Re-runs ResizeGantt so the chart moves up into, or down out of, the space the toolbar takes.
	''' </summary>
	<Bindable(True), RefreshProperties(RefreshProperties.Repaint), Category("Appearance"), Description("Whether or not to show the main tool strip along the top of the control.")>
	Public Property ShowToolbar() As Boolean
		Get
			Return tsMain.Visible
		End Get
		Set(ByVal value As Boolean)
			tsMain.Visible = value
			ResizeGantt()
		End Set
	End Property

#Region "Constructors"
	''' <summary>
	''' Both extractors stay unset here, so IsConfigured stays False until both properties are
	''' assigned.
	''' </summary>
	Public Sub New()
		Redraw = True
		InitializeComponent()
		ResetPropBag()
		Me.gntSchedule.ChartGroups(0).Gantt.Width = 75
	End Sub

	''' <summary>
	''' Fields are assigned directly rather than through the setters, so construction raises no
	''' refresh flag.
	''' </summary>
	Public Sub New(ByVal viewMgr As ResultViewManager, ByVal respSetExtractor As IResponseSetExtractor, ByVal upgMapExt As IUpgradeMapProviderExtractor)
		MyBase.New(viewMgr)
		Redraw = True
		InitializeComponent()
		ResetPropBag()
		_respSetExt = respSetExtractor
		_upgMapExt = upgMapExt
	End Sub

#End Region

#Region "Event Handlers"

	''' <summary>
	''' An immediate refresh is requested only when nothing has been plotted yet and a solution now
	''' exists; every other change asks for a periodic refresh.
	''' </summary>
	Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
		If _prevPlotted Is Nothing AndAlso myViewMgr.CurrentSolution IsNot Nothing Then
			NeedImmediateRefresh = True
		Else
			NeedPeriodicRefresh = True
		End If
	End Sub

#End Region

	Private _upgMapExt As IUpgradeMapProviderExtractor

	Private _respSetExt As IResponseSetExtractor

	''' <summary>
	''' Shared extractors handed to CurrentSolution when RebuildGantt picks the solution to plot;
	''' the value extractor reads the transformed response named "Overall Fitness".
	''' </summary>
	Private Shared ReadOnly SOS_RS_EXTRACT As New SOSResponseSetExtractor
	Private Shared ReadOnly OF_VAL_EXTRACT As New TransformedResponseValueExtractor("Overall Fitness")

	''' <summary>
	''' The solution last given to the chart, Nothing included; RebuildGantt compares by reference
	''' to skip repeat rebuilds.
	''' </summary>
	Private _prevPlotted As SOSUpgradeConfiguration = Nothing
	''' <summary>
	''' Base upgrade maps from the last rebuild that reached a provider, keyed by option and then by
	''' date range; it is not cleared when the solution becomes Nothing.
	''' </summary>
	Private _lastUpgrades As Common.Collections.IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) = Nothing

	Public Sub RebuildGantt()
		If Not Redraw Then Return
		If myViewMgr Is Nothing Then Return
		Dim solnRunInfo = myViewMgr.MainSolverRunInfo
		Dim solnIndex = myViewMgr.ViewedIterationIndex(solnRunInfo)
		Dim soln = myViewMgr.CurrentSolution(solnRunInfo, solnIndex, SOS_RS_EXTRACT, OF_VAL_EXTRACT)
		' Only reference identity is checked, so a solution object whose contents changed in place
		' is not redrawn.
		If soln Is _prevPlotted Then Return
		_prevPlotted = soln
		' EndUpdate sits in the Finally block, so chart updating resumes even on the early Returns
		' or an exception.
		gntSchedule.BeginUpdate()
		Try
			Dim seriesList = Me.gntSchedule.ChartGroups(0).ChartData.SeriesList
			Dim pointStyleList = Me.gntSchedule.ChartGroups(0).ChartData.PointStylesList
			' Labels are cleared before the Nothing check, so an empty solution leaves no stale
			' bar labels behind.
			Me.gntSchedule.ChartLabels.LabelsCollection.Clear()
			gntSchedule.ClearPointLabels()
			If soln Is Nothing Then
				seriesList.Clear()
				Return
			End If

			Dim prov As IUpgradeMapProvider = _upgMapExt.UpgradeMapProvider(soln)
			Dim upgradeMaps = prov.GetBaseUpgradeMaps()
			_lastUpgrades = upgradeMaps

			If upgradeMaps.Count = 0 Then
				seriesList.Clear()
				Return
			End If

			' Point styles point at series and point positions from this build only, so they are
			' rebuilt from scratch each time.
			pointStyleList.Clear()
			Dim numSeries = upgradeMaps.Count
			' Existing series are reused: surplus ones are removed here, and missing ones are
			' appended by GetSeries. For example, 5 series and 3 options trims to 3, while 2
			' series and 3 options adds one when serNum reaches 2.
			TrimSeries(seriesList, numSeries)
			Dim serNum = 0
			For Each entry In upgradeMaps
				Dim itemLabel = entry.Key.StringID
				' The arrays are sized to the option's number of date ranges; a map with no ranges
				' gives empty (0 To -1) arrays and a series with no bars.
				Dim dates(0 To entry.Value.Count - 1) As Date
				Dim enddates(0 To entry.Value.Count - 1) As Date
				Dim count = 0
				For Each subentry In entry.Value
					Dim subItemKey = subentry.Value
					dates(count) = subentry.Key.Lower
					enddates(count) = subentry.Key.Upper
					' The label is attached at the same series and point indices as the bar built
					' from this range.
					gntSchedule.AddPointLabel(serNum, count, subItemKey.StringID, 0)
					' The baseline suboption is matched by reference, and its bar gets a yellow
					' gradient point style that overrides the series' steel blue.
					If entry.Key.BaselineSuboption Is subItemKey Then
						Dim point = pointStyleList.AddNewPointStyle()
						With point.FillStyle
							.Color1 = Color.White
							.Color2 = Color.LightYellow
							.FillType = FillTypeEnum.Gradient
							.GradientStyle = GradientStyleEnum.Vertical
						End With
						point.SeriesIndex = serNum
						point.PointIndex = count
					End If
					count += 1
				Next
				Dim theSeries = GetSeries(seriesList, serNum)
				theSeries.Label = itemLabel
				With theSeries.FillStyle
					.Color1 = Color.White
					.Color2 = Color.LightSteelBlue
					.FillType = FillTypeEnum.Gradient
					.GradientStyle = GradientStyleEnum.Vertical
				End With
				' The tooltip handler recovers the option from this Tag by series index.
				theSeries.Tag = entry.Key
				' For a Gantt group, Y holds each bar's start and Y1 its end, taken from the
				' range's Lower and Upper bounds.
				theSeries.Y.CopyDataIn(dates)
				theSeries.Y1.CopyDataIn(enddates)
				serNum += 1
			Next
		Finally
			' Rows sit at integer positions 0 to Count-1, so the half-unit margin keeps the edge
			' bars whole; 3 series give -0.5 to 2.5. This also runs after the series are cleared.
			Dim axSB = gntSchedule.ChartArea.AxisX.ScrollBar
			axSB.Min = -0.5
			axSB.Max = Me.gntSchedule.ChartGroups(0).ChartData.SeriesList.Count - 0.5
			gntSchedule.EndUpdate()
		End Try
	End Sub

	''' <summary>
	''' Removes series from the end until at most numSeries remain, and does nothing when there are
	''' already fewer.
	''' </summary>
	Private Sub TrimSeries(ByVal csc As ChartDataSeriesCollection, ByVal numSeries As Integer)
		While csc.Count > numSeries
			csc.RemoveAt(csc.Count - 1)
		End While
	End Sub

	''' <summary>
	''' Appends series until the index is valid; with 2 series and index 4, three are added and the
	''' last is returned.
	''' </summary>
	Private Function GetSeries(ByVal csc As ChartDataSeriesCollection, ByVal index As Integer) As ChartDataSeries
		If index < csc.Count Then
			Return csc(index)
		Else
			Do Until index < csc.Count
				csc.AddNewSeries()
			Loop
			Return csc(index)
		End If
	End Function

	''' <summary>
	''' The base view's refresh flags reach the chart through this override.
	''' </summary>
	Public Overrides Sub RefreshContents()
		RebuildGantt()
	End Sub

	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		MyBase.OnLoad(e)
		tsbCopyChart.Image = My.Resources.CopyHS
		tsbPrintChart.Image = My.Resources.PrintHS
		tsbPrintPreview.Image = My.Resources.PrintPreviewHS
		' The print preview dialog shows the pdMain document.
		ppdMain.Document = pdMain

		With Me.gntSchedule.Style
			.BackColor = SystemColors.Control
			.BackColor2 = Color.White
			.GradientStyle = GradientStyleEnum.Vertical
		End With

		Me.gntSchedule.ToolTip.Enabled = True

		Me.gntSchedule.Interaction.Enabled = True

		With Me.gntSchedule.ChartLabels
			With .DefaultLabelStyle
				.BackColor = Color.Transparent
				.GradientStyle = GradientStyleEnum.None
				.ForeColor = Color.Black
				.HorizontalAlignment = AlignHorzEnum.Far
				.VerticalAlignment = AlignVertEnum.Center
			End With
		End With

		' Positions the chart before the first draw, since the toolbar may already be hidden.
		ResizeGantt()

		' Keeps dates increasing along the date axis.
		gntSchedule.ChartArea.AxisY.Reversed = False

		' Draws the current solution once the styling above is in place.
		RefreshContents()
	End Sub

	''' <summary>
	''' Places the chart 2 px below the toolbar, or 2 px below the client top, and leaves 4 px at
	''' the bottom. A toolbar bottom of 25 with a client height of 300 gives Top 27 and Height 269.
	''' </summary>
	Protected Sub ResizeGantt()
		If tsMain.Visible Then
			gntSchedule.Top = tsMain.Bottom + 2
		Else
			gntSchedule.Top = ClientRectangle.Top + 2
		End If
		gntSchedule.Height = ClientSize.Height - gntSchedule.Top - 4
	End Sub

	''' <summary>
	''' Both extractors must be present on top of the base conditions.
	''' </summary>
	Protected Overrides ReadOnly Property IsConfigured() As Boolean
		Get
			Return MyBase.IsConfigured AndAlso _respSetExt IsNot Nothing AndAlso _upgMapExt IsNot Nothing
		End Get
	End Property

	Private _lastAxMin As Date
	Private _lastAxMax As Date

	''' <summary>
	''' Reading this property stores the current date-axis bounds, so a second read with no axis
	''' change returns False. The stored fields start at Date's default value.
	''' </summary>
	Private ReadOnly Property AxisBoundsChanged() As Boolean
		Get
			Dim axis As Axis = gntSchedule.ChartArea.AxisY
			Dim oldAxMin = _lastAxMin
			Dim oldAxMax = _lastAxMax
			_lastAxMin = Date.FromOADate(axis.Min)
			_lastAxMax = Date.FromOADate(axis.Max)
			Return oldAxMin <> _lastAxMin OrElse oldAxMax <> _lastAxMax
		End Get
	End Property

	''' <summary>
	''' The time axis is re-arranged only when the date-axis bounds have moved, using the timeframe
	''' of the current solution's provider.
	''' </summary>
	Private Sub gntSchedule_ChartChanged(sender As Object, e As EventArgs) Handles gntSchedule.ChartChanged
		If myViewMgr Is Nothing Then Return
		If Me.AxisBoundsChanged Then
			Dim soln = myViewMgr.CurrentSolution
			If soln Is Nothing Then Return
			Dim prov As IUpgradeMapProvider = _upgMapExt.UpgradeMapProvider(soln)
			UtilFuncs.DefaultArrangeTimeAxis(gntSchedule, prov.TimeframeProvider)
		End If
	End Sub

	''' <summary>
	''' Shows a tooltip only for series indices below the provider's number of base options, and
	''' takes the option from the series Tag that RebuildGantt set.
	''' </summary>
	Private Sub gntSchedule_ShowTooltip(sender As Object, e As ShowTooltipEventArgs) Handles gntSchedule.ShowTooltip
		If myViewMgr Is Nothing Then Return
		Dim soln = myViewMgr.CurrentSolution
		If soln Is Nothing Then Return
		Dim prov As IUpgradeMapProvider = _upgMapExt.UpgradeMapProvider(soln)
		Dim tecOpts = prov.GetAllBaseOptions()

		Dim dates = gntSchedule.GetBarDates(e.SeriesIndex, e.PointIndex, 0)
		Dim csc = gntSchedule.ChartGroups(0).ChartData
		Dim series As ChartDataSeries = csc(e.SeriesIndex)
		If e.SeriesIndex < tecOpts.Count Then
			Dim tecOpt As TechnologyOption = CType(series.Tag, TechnologyOption)
			e.TooltipText = GetOptionTooltip(tecOpt, dates)
		End If
	End Sub

	''' <summary>
	''' Builds a DateRange from the bar's start and end, then looks up that range in the cached map
	''' for the option. The lookup relies on the bar's dates matching a cached range key. The result
	''' is the suboption ID followed by the range in short-date "d" format, or an empty string
	''' before any maps are cached.
	''' </summary>
	Private Function GetOptionTooltip(ByVal tecOpt As TechnologyOption, ByVal dates As Pair(Of Date, Date)) As String
		If _lastUpgrades Is Nothing Then
			Return String.Empty
		End If
		Dim dateRange As New DateRange(dates)
		Return _lastUpgrades(tecOpt)(dateRange).StringID & " " & dateRange.ToString("d")
	End Function

	''' <summary>
	''' Loads the serialized chart definition: an inverted Gantt group, so series run down the
	''' vertical axis and dates run along the horizontal one with short-date labels, and the header,
	''' footer and legend are hidden. The seven sample series are trimmed, reused or cleared by
	''' RebuildGantt.
	''' </summary>
	Private Sub ResetPropBag()
		gntSchedule.PropBag = "<?xml version=""1.0""?><Chart2DPropBag Version=""2.0.20103.20251""><StyleCollection><NamedStyle Name=""Area"" ParentName=""Area.default"" StyleData=""BackColor=Window;Border=Solid,ControlDark,1;Rounding=10 10 10 10;"" /><NamedStyle Name=""LabelStyleDefault.default"" ParentName=""Control"" StyleData=""BackColor=Transparent;Border=None,Transparent,1;"" /><NamedStyle Name=""Control"" ParentName=""Control.default"" StyleData=""BackColor=Control;BackColor2=White;Border=Solid,ControlDark,1;GradientStyle=Vertical;"" /><NamedStyle Name=""AxisY2"" ParentName=""Area"" StyleData=""AlignHorz=Center;AlignVert=Top;Rotation=Rotate0;"" /><NamedStyle Name=""Header"" ParentName=""Control"" StyleData=""Border=None,Transparent,1;"" /><NamedStyle Name=""Footer"" ParentName=""Control"" StyleData=""Border=None,Transparent,1;"" /><NamedStyle Name=""Area.default"" ParentName=""Control"" StyleData=""AlignVert=Top;Border=None,Transparent,1;"" /><NamedStyle Name=""AxisY"" ParentName=""Area"" StyleData=""AlignHorz=Center;AlignVert=Bottom;ForeColor=ControlDarkDark;Rotation=Rotate0;"" /><NamedStyle Name=""AxisX"" ParentName=""Area"" StyleData=""AlignHorz=Near;AlignVert=Center;ForeColor=ControlDarkDark;Rotation=Rotate270;"" /><NamedStyle Name=""Legend"" ParentName=""Legend.default"" /><NamedStyle Name=""LabelStyleDefault"" ParentName=""LabelStyleDefault.default"" /><NamedStyle Name=""PlotArea"" ParentName=""Area"" StyleData=""Border=None,Transparent,1;"" /><NamedStyle Name=""Legend.default"" ParentName=""Control"" StyleData=""AlignVert=Top;Border=None,Transparent,1;Wrap=False;"" /><NamedStyle Name=""Control.default"" ParentName="""" StyleData=""BackColor=Control;Border=None,Transparent,1;ForeColor=ControlText;"" /></StyleCollection><ChartGroupsCollection><ChartGroup Name=""Group1"" ChartType=""Gantt""><DataSerializer DefaultSet=""True""><DataSeriesCollection><DataSeriesSerializer><LineStyle Color=""LightPink"" /><SymbolStyle Color=""LightPink"" OutlineColor=""DeepPink"" Shape=""Box"" /><SeriesLabel>series 0</SeriesLabel><X>1</X><Y>1</Y><Y1>23</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""LightBlue"" /><SymbolStyle Color=""LightBlue"" OutlineColor=""DarkBlue"" Shape=""Dot"" /><SeriesLabel>series 1</SeriesLabel><X>2</X><Y>3</Y><Y1>6</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""LightGreen"" /><SymbolStyle Color=""LightGreen"" OutlineColor=""DarkGreen"" Shape=""Tri"" /><SeriesLabel>series 2</SeriesLabel><X>3</X><Y>7</Y><Y1>11</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""Orchid"" /><SymbolStyle Color=""Orchid"" OutlineColor=""DarkOrchid"" Shape=""Diamond"" /><SeriesLabel>series 3</SeriesLabel><X>4</X><Y>9</Y><Y1>13</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""DarkMagenta"" /><SymbolStyle Color=""Cyan"" Shape=""InvertedTri"" /><SeriesLabel>series 4</SeriesLabel><X>5</X><Y>9</Y><Y1>19</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""DarkOliveGreen"" /><SymbolStyle Color=""DarkBlue"" Shape=""Star"" /><SeriesLabel>series 5</SeriesLabel><X>6</X><Y>13</Y><Y1>19</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer><DataSeriesSerializer><LineStyle Color=""DarkOrange"" /><SymbolStyle Color=""DarkCyan"" Shape=""VerticalLine"" /><SeriesLabel>series 6</SeriesLabel><X>7</X><Y>15</Y><Y1>21</Y1><DataTypes>Single;Single;Single;Double;Double</DataTypes><FillStyle /><Histogram /></DataSeriesSerializer></DataSeriesCollection><Highlight /></DataSerializer></ChartGroup><ChartGroup Name=""Group2""><DataSerializer><Highlight /></DataSerializer></ChartGroup></ChartGroupsCollection><Header Compass=""North"" Visible=""False"" /><Footer Compass=""South"" Visible=""False"" /><Legend Compass=""East"" Visible=""False"" /><ChartArea LocationDefault=""-1, -1"" SizeDefault=""-1, -1"" Inverted=""True"" PlotLocation=""-1, -1"" PlotSize=""-1, -1""><Margin /></ChartArea><Axes><Axis Max=""7"" Min=""-1"" UnitMajor=""1"" UnitMinor=""0.5"" AutoMajor=""True"" AutoMinor=""True"" AutoMax=""False"" AutoMin=""False"" Compass=""West""><Text>Axis X</Text><GridMajor Visible=""True"" Spacing=""1"" /><ValueLabels><ValueLabel Text=""series 0"" /><ValueLabel Text=""series 1"" Value=""1"" /><ValueLabel Text=""series 2"" Value=""2"" /><ValueLabel Text=""series 3"" Value=""3"" /><ValueLabel Text=""series 4"" Value=""4"" /><ValueLabel Text=""series 5"" Value=""5"" /><ValueLabel Text=""series 6"" Value=""6"" /></ValueLabels><SB Appearance=""XP"" Min=""-1"" Max=""7"" Visible=""True"" /></Axis><Axis Max=""25"" Min=""0"" AnnoFormat=""DateShort"" UnitMajor=""5"" UnitMinor=""2.5"" AutoMajor=""True"" AutoMinor=""True"" AutoMax=""False"" AutoMin=""False"" Compass=""South""><Text>Axis Y</Text><GridMajor Visible=""True"" Spacing=""5"" /><SB Appearance=""XP"" Max=""25"" Visible=""True"" /></Axis><Axis Max=""0"" Min=""0"" UnitMajor=""0"" UnitMinor=""0"" AutoMajor=""True"" AutoMinor=""True"" AutoMax=""True"" AutoMin=""True"" Compass=""North"" /></Axes><AutoLabelArrangement /><VisualEffectsData>45,1,0.6,0.1,0.5,0.9,0,0,0.15,0,0,1,0.5,-25,0,0,0,1,64,1;Group0=45,1,0.6,0.1,0.5,0.9,0,0,0.15,0,0,1,0.5,-25,0,0,0,1,64,1;Group1=45,1,0.6,0.1,0.5,0.9,0,0,0.15,0,0,1,0.5,-25,0,0,0,1,64,1</VisualEffectsData></Chart2DPropBag>"
	End Sub
End Class
