' Draws a resource's limits, objectives and usage over its timeframe as step-shaped series on a
' ChartFX chart, with check boxes and radio buttons laid over the chart to choose which series
' appear and whether the gallery is lines or areas. ReloadChart rebuilds everything: it clears the
' chart, plots each enabled series from the resource's period data or from the response that the
' extractor returns for the upgrade configuration, then rebuilds the legend. The Show*,
' LineStyle/AreaStyle and UpgradeConfiguration setters, the check box and radio button handlers
' and chart edits by the user all funnel into ReloadChart, LoadLegend and ResetSeriesColors.
' Colors depend on which gallery radio button is checked, so the checks must be synced before
' colors are reset. In area mode the legend is built from shared custom items chosen by a bit mask
' of the visible series.
Option Explicit On
Option Strict On

Imports DRANONO
Imports ChartFX.WinForms
Imports System.ComponentModel

Imports MR = Common.Numeric.MathExt
Imports UF = DRANONO.GUI.Controls.UtilFuncs
Imports CC = Common.Collections

Public Class ucResourceUsagePlot
#Region " CLASS DATA "
#Region "SHARED"
  ''' <summary>
  ''' Shared legend attribute objects; the shared constructor sets INVIS_ATTRS hidden and VIS_ATTRS
  ''' visible, and they are assigned to series entries when the legend is switched between series
  ''' mode and custom mode.
  ''' </summary>
  Private Shared ReadOnly INVIS_ATTRS As LegendItemAttributes = New LegendItemAttributes()
  Private Shared ReadOnly VIS_ATTRS As LegendItemAttributes = New LegendItemAttributes()

  ''' <summary>
  ''' Translucent series colors (the first argument is alpha), so overlapping filled areas stay
  ''' visible in area mode.
  ''' </summary>
  Private Shared ReadOnly SERIES_RED As Color = Color.FromArgb(200, Color.Red)
  Private Shared ReadOnly SERIES_BLUE As Color = Color.FromArgb(100, Color.Blue)
  Private Shared ReadOnly SERIES_GREEN As Color = Color.FromArgb(150, Color.Green)

  ''' <summary>
  ''' Precomputed blends of overlapping series colors, used by the custom legend items for regions
  ''' where area fills overlap; BGR blends the blue/green mix with red.
  ''' </summary>
  Private Shared ReadOnly BG As Color = UF.ComputeAlphaBlend(SERIES_BLUE, SERIES_GREEN)
  Private Shared ReadOnly BR As Color = UF.ComputeAlphaBlend(SERIES_BLUE, SERIES_RED)
  Private Shared ReadOnly GR As Color = UF.ComputeAlphaBlend(SERIES_GREEN, SERIES_RED)
  Private Shared ReadOnly BGR As Color = UF.ComputeAlphaBlend(BG, SERIES_RED)

  ''' <summary>
  ''' Custom legend items shared by every instance of this control; their Text is rewritten each
  ''' time a custom legend is loaded, because one item appears in several maps under different
  ''' captions.
  ''' </summary>
  Private Shared ReadOnly PURE_BLUE As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly PURE_RED As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly PURE_GREEN As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly RED_BLUE As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly RED_GREEN As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly BLUE_GREEN As CustomLegendItem = New CustomLegendItem()
  Private Shared ReadOnly RED_BLUE_GREEN As CustomLegendItem = New CustomLegendItem()

  Private Shared ReadOnly ALL_CLI As CC.IReadOnlyCollection(Of CustomLegendItem)
  Private Shared ReadOnly L_CLI, O_CLI, U_CLI As CC.IReadOnlyDictionary(Of CustomLegendItem, String)
  Private Shared ReadOnly LO_CLI, LU_CLI, LOU_CLI, OU_CLI As CC.IReadOnlyDictionary(Of CustomLegendItem, String)
  ''' <summary>
  ''' Maps the bit mask from GetCheckInteger (0 to 7) to the legend captions for that mix of visible
  ''' series.
  ''' </summary>
  Private Shared ReadOnly ITEM_MAP As CC.IReadOnlyDictionary(Of Integer, CC.IReadOnlyDictionary(Of CustomLegendItem, String))

  ''' <summary>
  ''' Bit flags for the visible series; for example limits plus usage gives 1 Or 4 = 5, which
  ''' selects LU_CLI.
  ''' </summary>
  Private Const L As Integer = 1
  Private Const O As Integer = 2
  Private Const U As Integer = 4
#End Region
#Region "INSTANCE"
  ''' <summary>
  ''' Declared WithEvents so the ChangedStringID and ChangedUnits handlers attach whenever the field
  ''' is assigned and detach when it is set to Nothing.
  ''' </summary>
  Protected WithEvents myResource As Resource = Nothing
  Private _upgConfig As SOSUpgradeConfiguration 'second x-axis definition
  ''' <summary>
  ''' Produces the response set for an upgrade configuration; when it is Nothing, usage is not
  ''' plotted and no violation line is added to the title.
  ''' </summary>
  Private ReadOnly _extractor As IResponseSetExtractor
  ''' <summary>
  ''' While False, ReloadChart returns at once and leaves the chart as it is, so callers can change
  ''' several settings before one rebuild.
  ''' </summary>
  Private _redraw As Boolean = True

  ''' <summary>
  ''' Handles to the plotted series, kept so colors and legend visibility can be set after plotting;
  ''' limits and objectives are lists because PlotLimits and PlotObjectives can split them into
  ''' several series.
  ''' </summary>
  Private _usgSeries As SeriesAttributes = Nothing
  Private ReadOnly _limSeries As New CC.LinkedList(Of SeriesAttributes)
  Private ReadOnly _objSeries As New CC.LinkedList(Of SeriesAttributes)

  Private _plotLimits As Boolean = True
  Private _plotObjectives As Boolean = False
  Private _plotUsage As Boolean = True
#End Region

#End Region

#Region " PROPERTIES - DISPLAY "
  ''' <summary>
  ''' Controls whether chart is rendered as a line or area chart.
  ''' </summary>
  Public Property LineStyle() As Boolean
    Get
      ' Curve and Step galleries also report False here, although ResetGalleryChecks and
      ' LoadLegend treat them as line styles.
      Return chrtResLevels.Gallery = Gallery.Lines
    End Get
    Set(ByVal value As Boolean)
      If Me.LineStyle = value Then Return

      ' False switches to Area, so LineStyle and AreaStyle act as two views of one gallery
      ' setting.
      chrtResLevels.Gallery = If(value, Gallery.Lines, Gallery.Area)
      ' Syncs the radio buttons first, because ResetSeriesColors reads rbLine.Checked to pick
      ' colors.
      ResetGalleryChecks()
      LoadLegend()
      ResetSeriesColors()
    End Set
  End Property
  Public Property ShowLimits() As Boolean
    Get
      Return _plotLimits
    End Get
    Set(ByVal value As Boolean)
      If value = _plotLimits Then Return

      _plotLimits = value
      ' Changing which series are shown needs a full rebuild, because series indices and point
      ' arrays are laid out from scratch; the checks are then resynced so the check box matches
      ' when the property is set in code.
      ReloadChart()
      ResetSeriesChecks()
      ResetSeriesColors()
    End Set
  End Property
  Public Property ShowObjectives() As Boolean
    Get
      Return _plotObjectives
    End Get
    Set(ByVal value As Boolean)
      If value = _plotObjectives Then Return

      _plotObjectives = value
      ReloadChart()
      ResetSeriesChecks()
      ResetSeriesColors()
    End Set
  End Property
  Public Property ShowUsage() As Boolean
    Get
      Return _plotUsage
    End Get
    Set(ByVal value As Boolean)
      If value = _plotUsage Then Return

      _plotUsage = value
      ReloadChart()
      ResetSeriesChecks()
      ResetSeriesColors()
    End Set
  End Property
  Public Property AreaStyle() As Boolean
    Get
      Return chrtResLevels.Gallery = Gallery.Area
    End Get
    Set(ByVal value As Boolean)
      If Me.AreaStyle = value Then Return

      chrtResLevels.Gallery = If(value, Gallery.Area, Gallery.Lines)
      ResetGalleryChecks()
      LoadLegend()
      ResetSeriesColors()
    End Set
  End Property
  ''' <summary>
  ''' The rebuild argument lets a caller turn redrawing back on without reloading right away.
  ''' </summary>
  <Browsable(False)> Public Property Redraw(Optional ByVal rebuild As Boolean = True) As Boolean
    Get
      Return _redraw
    End Get
    Set(ByVal value As Boolean)
      If _redraw = value Then Return

      _redraw = value

      ' Only a change of value reaches this point, so setting the same value with rebuild True
      ' does not reload.
      If rebuild Then ReloadChart()
    End Set
  End Property
#End Region

#Region " PROPERTIES - DATA "
  <Browsable(False)> Public ReadOnly Property Resource() As Resource
    Get
      Return myResource
    End Get
  End Property
  <Browsable(False)> Public Property UpgradeConfiguration() As SOSUpgradeConfiguration
    Get
      Return _upgConfig
    End Get
    Set(ByVal value As SOSUpgradeConfiguration)
      ' Compared by reference, so assigning the same configuration object does nothing.
      If value Is _upgConfig Then Return

      _upgConfig = value
      ' The configuration affects both the usage series and the violation total in the title, so
      ' both are refreshed.
      ReloadChart()
      RefreshChartTitle()
      ResetSeriesColors()
    End Set
  End Property
  <Browsable(False)> Public ReadOnly Property Chart() As ChartFX.WinForms.Chart
    Get
      Return chrtResLevels
    End Get
  End Property
  <Browsable(False)> Public Overridable ReadOnly Property OrdinateLabel() As String
    Get
      Return myResource.Units
    End Get
  End Property
#End Region

#Region "OVERRIDABLES"
  ''' <summary>
  ''' Rebuilds the chart from scratch; it does nothing while Redraw is False.
  ''' </summary>
  Public Overridable Sub ReloadChart()
    If Not _redraw Then Return

    chrtResLevels.Data.Clear()
    chrtResLevels.Series.Clear()
    ' Zeroing the point count here lets each Plot method grow it by what it needs.
    chrtResLevels.Data.Points = 0
    chrtResLevels.AxisY.ResetScale()

    chrtResLevels.AxisX.LabelsFormat.Format = AxisFormat.Date
    chrtResLevels.AxisY.Title.Text = Me.OrdinateLabel

    Dim begin As Date = myResource.TimeframeProvider.StartDate
    Dim stop_dt As Date = myResource.TimeframeProvider.EndDate
    With chrtResLevels.AxisX
      ' X values are stored as OLE Automation dates (ToOADate), so the axis bounds use the same
      ' encoding to cover the resource timeframe.
      .Min = begin.ToOADate()
      .Max = stop_dt.ToOADate()
    End With

    ' Old series handles are dropped before plotting so colors and legend never point at series
    ' removed by Series.Clear.
    _limSeries.Clear()
    _objSeries.Clear()
    _usgSeries = Nothing

    ' Plot order fixes series indices: limits first, then objectives, then usage; each method
    ' appends after whatever series exist.
    PlotLimits()
    PlotObjectives()
    PlotUsage()

    ' Runs after plotting because LoadLegend hides the legend when Data.Series is 0 and needs the
    ' series handles.
    LoadLegend()

    chrtResLevels.Commands.Item(CommandId.LegendBoxDock).Enabled = False
    chrtResLevels.Commands.Item(CommandId.TitleDock).Enabled = False

    chrtResLevels.AxisY.LabelsFormat.CustomFormat = "g7"

  End Sub
  Protected Overridable ReadOnly Property Title() As String
    Get
      Return """" & myResource.StringID & """ Resource Data"
    End Get
  End Property
  ''' <summary>
  ''' Rebuilds the titles: a name line, plus a cumulative violation line when a response is
  ''' available; for example a SingularValue of 3.14159 shows as "3.1416" and 2 shows as "2.00".
  ''' </summary>
  Protected Sub RefreshChartTitle()
    chrtResLevels.Titles.Clear()

    Dim t As TitleDockable = New TitleDockable(Title)
    chrtResLevels.Titles.Add(t)

    Dim scenResponse As Response = GetResponse()
    If scenResponse Is Nothing Then Return

    t = New TitleDockable("Cumulative Violation = " & scenResponse.SingularValue.ToString("0.00##") & " " & myResource.Units & "*days")
    chrtResLevels.Titles.Add(t)
  End Sub

#End Region

#Region " METHODS "

  ''' <summary>
  ''' Plots first, then, outside the designer, moves the toggle controls onto the chart surface so
  ''' they draw over it, and finally syncs checks, gallery buttons and colors in that order.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    ReloadChart()

    RefreshChartTitle()

    If (Not Me.DesignMode) Then
      Me.rbLine.Parent = chrtResLevels
      Me.rbArea.Parent = chrtResLevels

      Me.rbLine.BringToFront()
      Me.rbArea.BringToFront()

      Me.ckbLimits.Parent = chrtResLevels
      Me.ckbObjectives.Parent = chrtResLevels
      Me.ckbUsage.Parent = chrtResLevels

      Me.ckbLimits.BringToFront()
      Me.ckbObjectives.BringToFront()
      Me.ckbUsage.BringToFront()
    End If

    ' ResetGalleryChecks must come before ResetSeriesColors, which derives colors from
    ' rbLine.Checked.
    ResetSeriesChecks()
    ResetGalleryChecks()
    ResetSeriesColors()
  End Sub

  ''' <summary>
  ''' Clearing the WithEvents field detaches the resource event handlers from this disposed control.
  ''' </summary>
  Private Sub me_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
    Me.myResource = Nothing

  End Sub

  Private Sub myResource_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myResource.ChangedStringID
    RefreshChartTitle()

  End Sub

  ''' <summary>
  ''' A change of units only needs the axis title updated; plotted values are not reloaded.
  ''' </summary>
  Private Sub myResource_ChangedUnits(ByVal sender As ResponseFunction, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myResource.ChangedUnits
    chrtResLevels.AxisY.Title.Text = Me.OrdinateLabel

  End Sub

  ''' <summary>
  ''' Follows the chain configuration, then extractor, then response set, then this resource's
  ''' response, returning Nothing at the first missing link.
  ''' </summary>
  Private Function GetResponse() As Response
    If _upgConfig Is Nothing Then Return Nothing
    If _extractor Is Nothing Then Return Nothing

    Dim resSet As ResponseSet = _extractor.ResponseSet(_upgConfig)
    If resSet Is Nothing Then Return Nothing

    Return resSet.Response(myResource)
  End Function

  ''' <summary>
  ''' Plots usage as a step line: each period contributes two points, at its lower and its upper
  ''' date, both at the period value; for example two periods give four points. Periods are not
  ''' clipped to the timeframe end and gaps are not split into separate series.
  ''' </summary>
  Private Sub PlotUsage()
    If Not _plotUsage Then Return

    Dim res As Response = GetResponse()
    If res Is Nothing Then Return

    Dim responseMap As IReadOnlyDateRangeMap(Of Double) = res.PeriodValues
    If responseMap Is Nothing OrElse responseMap.Count = 0 Then Return

    ' Adding one to Data.Series creates a new series at the end, whose index is the new count
    ' minus one.
    chrtResLevels.Data.Series += 1
    Dim srsIdx As Integer = chrtResLevels.Data.Series - 1

    Dim usgSrs As SeriesAttributes = chrtResLevels.Series.Item(srsIdx)
    usgSrs.Text = "Usage"
    _usgSeries = usgSrs

    ' Grows the shared per-series point count so the arrays can hold two entries for every period.
    chrtResLevels.Data.Points += 2 * responseMap.Count
    Dim i As Integer = 0
    With chrtResLevels.Data
      Dim xArr As IDataArray = .X
      Dim yArr As IDataArray = .Y

      For Each kvp As KeyValuePair(Of DateRange, Double) In responseMap
        xArr(srsIdx, i) = kvp.Key.Lower.ToOADate
        yArr(srsIdx, i) = kvp.Value

        i += 1

        xArr(srsIdx, i) = kvp.Key.Upper.ToOADate
        yArr(srsIdx, i) = kvp.Value

        i += 1
      Next
    End With

  End Sub

  ''' <summary>
  ''' Plots the limit per period as a step line clipped to the timeframe end. When a period is not
  ''' adjacent to the previous one, a new series with the same styling is started so no line is
  ''' drawn across the gap.
  ''' </summary>
  Private Sub PlotLimits()
    If Not _plotLimits Then Return

    Dim periodEnd As Date = myResource.TimeframeProvider.EndDate

    Dim responseMap As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData
    ' Unlike usage, this assumes PeriodResponseData is never Nothing and only checks for an empty
    ' map.
    If responseMap.Count = 0 Then Return

    chrtResLevels.Data.Series += 1
    Dim srsIdx As Integer = chrtResLevels.Data.Series - 1

    Dim limSrs As SeriesAttributes = chrtResLevels.Series.Item(srsIdx)
    limSrs.Text = "Limits"
    _limSeries.AddLast(limSrs)

    ' Two points per period is enough even after splitting, because each new series restarts at
    ' index 0; for example with three periods and a gap after the first, series A gets points 0 to
    ' 1 and series B gets points 0 to 3.
    chrtResLevels.Data.Points += 2 * responseMap.Count
    Dim i As Integer = 0
    With chrtResLevels.Data
      Dim xArr As IDataArray = .X
      Dim yArr As IDataArray = .Y

      Dim prevRng As DateRange = Nothing
      For Each kvp As KeyValuePair(Of DateRange, ResponseData) In responseMap
        Dim rng As DateRange = kvp.Key
        Dim lmt As Double = kvp.Value.Limit
        Dim xLo As Date = rng.Lower
        ' Clips the last step so it does not extend past the end of the timeframe.
        Dim xHi As Date = MR.Min(rng.Upper, periodEnd)

        ' Starts a new series at a gap; every segment is kept in _limSeries so colors and legend
        ' reach all of them.
        If prevRng IsNot Nothing AndAlso Not rng.IsAdjacent(prevRng) Then
          chrtResLevels.Data.Series += 1
          srsIdx = chrtResLevels.Data.Series - 1
          Dim newSrs As SeriesAttributes = chrtResLevels.Series(srsIdx)
          newSrs.Color = limSrs.Color
          newSrs.MarkerShape = limSrs.MarkerShape
          newSrs.MarkerSize = limSrs.MarkerSize

          _limSeries.AddLast(newSrs)

          i = 0
        End If

        xArr(srsIdx, i) = xLo.ToOADate
        yArr(srsIdx, i) = lmt

        i += 1

        xArr(srsIdx, i) = xHi.ToOADate
        yArr(srsIdx, i) = lmt

        i += 1

        prevRng = rng
      Next
    End With
  End Sub

  ''' <summary>
  ''' Plots objectives the same way as limits, except that each step's upper end is extended by
  ''' DateRange.MARGIN before being clipped to the timeframe end.
  ''' </summary>
  Private Sub PlotObjectives()
    If Not _plotObjectives Then Return

    Dim periodEnd As Date = myResource.TimeframeProvider.EndDate

    Dim responseMap As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData
    If responseMap.Count = 0 Then Return

    chrtResLevels.Data.Series += 1
    Dim srsIdx As Integer = chrtResLevels.Data.Series - 1

    Dim objSrs As SeriesAttributes = chrtResLevels.Series.Item(srsIdx)
    objSrs.Text = "Objectives"
    _objSeries.AddLast(objSrs)

    chrtResLevels.Data.Points += 2 * responseMap.Count
    Dim i As Integer = 0
    With chrtResLevels.Data
      Dim xArr As IDataArray = .X
      Dim yArr As IDataArray = .Y

      Dim prevRng As DateRange = Nothing
      For Each kvp As KeyValuePair(Of DateRange, ResponseData) In responseMap
        Dim rng As DateRange = kvp.Key
        Dim obj As Double = kvp.Value.Objective
        Dim xLo As Date = rng.Lower
        Dim xHi As Date = MR.Min(rng.Upper + DateRange.MARGIN, periodEnd)

        If prevRng IsNot Nothing AndAlso Not rng.IsAdjacent(prevRng) Then
          chrtResLevels.Data.Series += 1
          srsIdx = chrtResLevels.Data.Series - 1
          Dim newSrs As SeriesAttributes = chrtResLevels.Series(srsIdx)
          newSrs.Color = objSrs.Color
          newSrs.MarkerShape = objSrs.MarkerShape
          newSrs.MarkerSize = objSrs.MarkerSize

          _objSeries.AddLast(newSrs)

          i = 0
        End If

        xArr(srsIdx, i) = xLo.ToOADate
        yArr(srsIdx, i) = obj

        i += 1

        xArr(srsIdx, i) = xHi.ToOADate
        yArr(srsIdx, i) = obj

        i += 1

        prevRng = rng
      Next
    End With
  End Sub

  ''' <summary>
  ''' This method updates the state of RadioButtons associated with the chart
  ''' Gallery property.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ResetGalleryChecks()
    ' Handlers are detached while the buttons are set, so syncing them from the gallery does not
    ' trigger rbLine/rbArea_CheckedChanged and rewrite the gallery or legend.
    RemoveHandler rbLine.CheckedChanged, AddressOf rbLine_CheckedChanged
    RemoveHandler rbArea.CheckedChanged, AddressOf rbArea_CheckedChanged

    Select Case chrtResLevels.Gallery
      ' Curve and Step count as line styles, so the Line button stays checked for them.
      Case Gallery.Lines, Gallery.Curve, Gallery.Step
        rbLine.Checked = True
      Case Else
        rbArea.Checked = True
    End Select

    AddHandler rbLine.CheckedChanged, AddressOf rbLine_CheckedChanged
    AddHandler rbArea.CheckedChanged, AddressOf rbArea_CheckedChanged
  End Sub
  ''' <summary>
  ''' This method updates the state of CheckBoxes associated with each
  ''' selectable series.
  ''' </summary>
  Private Sub ResetSeriesChecks()
    ' Detached so that setting Checked here does not call the Show* setters and reload the chart
    ' again.
    RemoveHandler ckbLimits.CheckedChanged, AddressOf ckbLimits_CheckedChanged
    RemoveHandler ckbObjectives.CheckedChanged, AddressOf ckbObjectives_CheckedChanged
    RemoveHandler ckbUsage.CheckedChanged, AddressOf ckbUsage_CheckedChanged

    ckbLimits.Checked = _plotLimits
    ckbObjectives.Checked = _plotObjectives
    ckbUsage.Checked = _plotUsage

    AddHandler ckbLimits.CheckedChanged, AddressOf ckbLimits_CheckedChanged
    AddHandler ckbObjectives.CheckedChanged, AddressOf ckbObjectives_CheckedChanged
    AddHandler ckbUsage.CheckedChanged, AddressOf ckbUsage_CheckedChanged
  End Sub

  ''' <summary>
  ''' In line mode usage is blue and limits red; in area mode they swap, to match the custom legend,
  ''' where PURE_BLUE is captioned Limits and PURE_RED Usage. Objectives are always green.
  ''' </summary>
  Private Sub ResetSeriesColors()
    Dim usgColor As Color = If(rbLine.Checked, SERIES_BLUE, SERIES_RED)
    Dim limColor As Color = If(rbLine.Checked, SERIES_RED, SERIES_BLUE)

    If _usgSeries IsNot Nothing Then _usgSeries.Color = usgColor
    For Each srs As SeriesAttributes In _limSeries
      srs.Color = limColor
    Next

    For Each srs As SeriesAttributes In _objSeries
      srs.Color = SERIES_GREEN
    Next
  End Sub

  Private Sub rbLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLine.CheckedChanged
    ' Only the button that became checked acts, so one change does not run twice for the pair.
    If rbLine.Checked Then
      chrtResLevels.Gallery = Gallery.Lines
      LoadLegend()
      ResetSeriesColors()
    End If
  End Sub

  Private Sub rbArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbArea.CheckedChanged
    If rbArea.Checked Then
      chrtResLevels.Gallery = Gallery.Area
      LoadLegend()
      ResetSeriesColors()
    End If
  End Sub

  Private Sub ckbLimits_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbLimits.CheckedChanged
    ' Goes through the property, which returns early when nothing changed and otherwise rebuilds
    ' the chart.
    Me.ShowLimits = ckbLimits.Checked
  End Sub
  Private Sub ckbObjectives_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbObjectives.CheckedChanged
    Me.ShowObjectives = ckbObjectives.Checked
  End Sub
  Private Sub ckbUsage_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbUsage.CheckedChanged
    Me.ShowUsage = ckbUsage.Checked
  End Sub

  ''' <summary>
  ''' Picks a legend to match the gallery: series entries for line styles and blended custom items
  ''' for area, hiding the legend entirely when no series were plotted.
  ''' </summary>
  Private Sub LoadLegend()
    If chrtResLevels.Data.Series = 0 Then
      chrtResLevels.LegendBox.Visible = False
      Return
    End If

    chrtResLevels.LegendBox.Visible = True
    Select Case chrtResLevels.Gallery
      Case Gallery.Lines, Gallery.Curve, Gallery.Step
        LoadSeriesLegend()
      Case Else
        LoadCustomLegend()
    End Select
  End Sub

  ''' <summary>
  ''' Edits made through the chart's own UI, such as a gallery change, can leave the legend, buttons
  ''' and colors out of sync, so all three are rebuilt.
  ''' </summary>
  Private Sub chrtResLevels_ChangedByUser(sender As Object, e As ChangedByUserEventArgs) Handles chrtResLevels.ChangedByUser
    LoadLegend()
    ResetGalleryChecks()
    ResetSeriesColors()
  End Sub

  ''' <summary>
  ''' Clears the custom items and marks the first series of each group visible in the legend; other
  ''' segments split off by gaps are not changed here.
  ''' </summary>
  Private Sub LoadSeriesLegend()
    chrtResLevels.LegendBox.CustomItems.Clear()

    With chrtResLevels
      If _usgSeries IsNot Nothing Then .LegendBox.ItemAttributes(.Series, .Series.IndexOf(_usgSeries)) = VIS_ATTRS
      If _limSeries.Count > 0 Then .LegendBox.ItemAttributes(.Series, .Series.IndexOf(_limSeries.First.Value)) = VIS_ATTRS
      If _objSeries.Count > 0 Then .LegendBox.ItemAttributes(.Series, .Series.IndexOf(_objSeries.First.Value)) = VIS_ATTRS
      .LegendBox.SizeToFit()
    End With
  End Sub

  Private Sub LoadCustomLegend()
    With chrtResLevels.LegendBox
      .CustomItems.Clear()

      ' Hides every series entry, so only the custom color items appear.
      For i As Integer = 0 To chrtResLevels.Data.Series - 1
        .ItemAttributes(chrtResLevels.Series, i) = INVIS_ATTRS
      Next

      ' Picks captions for the current mix of series and writes them into the shared items before
      ' adding them, since the same item carries different text in other maps.
      Dim cliMap As CC.IReadOnlyDictionary(Of CustomLegendItem, String) = ITEM_MAP(GetCheckInteger())
      For Each kvp As KeyValuePair(Of CustomLegendItem, String) In cliMap
        kvp.Key.Text = kvp.Value
        .CustomItems.Add(kvp.Key)
      Next

      .SizeToFit()
    End With
  End Sub

  ''' <summary>
  ''' Builds the ITEM_MAP key from the three Show flags, giving a value from 0 to 7.
  ''' </summary>
  Private Function GetCheckInteger() As Integer
    Dim i As Integer = 0
    If Me.ShowLimits Then i = i Or L
    If Me.ShowObjectives Then i = i Or O
    If Me.ShowUsage Then i = i Or U

    Return i
  End Function
#End Region

#Region "Static CTOR"
  ''' <summary>
  ''' Sets up the shared legend items, their caption maps and the visibility attributes once for all
  ''' instances.
  ''' </summary>
  Shared Sub New()
    PURE_BLUE.Color = SERIES_BLUE
    PURE_RED.Color = SERIES_RED
    PURE_GREEN.Color = SERIES_GREEN
    RED_BLUE.Color = BR
    RED_GREEN.Color = GR
    BLUE_GREEN.Color = BG
    RED_BLUE_GREEN.Color = BGR

    Dim allCli As CC.List(Of CustomLegendItem) = New CC.List(Of CustomLegendItem)(7)
    allCli.Add(PURE_BLUE)
    allCli.Add(PURE_RED)
    allCli.Add(PURE_GREEN)
    allCli.Add(RED_BLUE)
    allCli.Add(RED_GREEN)
    allCli.Add(BLUE_GREEN)
    allCli.Add(RED_BLUE_GREEN)

    Dim map As CC.Dictionary(Of CustomLegendItem, String) = New CC.Dictionary(Of CustomLegendItem, String)(1)
    map.Add(PURE_BLUE, "Limits")
    L_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(1)
    map.Add(PURE_GREEN, "Objectives")
    O_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(1)
    map.Add(PURE_RED, "Usage")
    U_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(2)
    map.Add(PURE_BLUE, "Limits")
    map.Add(BLUE_GREEN, "Objectives")
    LO_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(3)
    map.Add(PURE_BLUE, "Excess Resource Available")
    map.Add(PURE_RED, "Insufficient Resource Available")
    map.Add(RED_BLUE, "Resource In Use")
    LU_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(3)
    map.Add(PURE_BLUE, "Excess Resource Available")
    map.Add(BLUE_GREEN, "Resource Available Below Objective")
    map.Add(PURE_RED, "Insufficient Resource Available")
    map.Add(RED_BLUE_GREEN, "Resource In Use Below Objective")
    map.Add(RED_BLUE, "Resource In Use Below Limit")
    LOU_CLI = map

    map = New CC.Dictionary(Of CustomLegendItem, String)(3)
    map.Add(PURE_GREEN, "Resource Available Below Objective")
    map.Add(PURE_RED, "Resource In Use Above Objective")
    map.Add(RED_GREEN, "Resource In Use Below Objective")
    OU_CLI = map

    Dim itmMap As CC.Dictionary(Of Integer, CC.IReadOnlyDictionary(Of CustomLegendItem, String)) = New CC.Dictionary(Of Integer, CC.IReadOnlyDictionary(Of CustomLegendItem, String))(8)
    ' Key 0 maps to an empty dictionary, so a custom legend with no series shown adds no items.
    itmMap.Add(0, New CC.Dictionary(Of CustomLegendItem, String)())
    itmMap.Add(L, L_CLI)
    itmMap.Add(O, O_CLI)
    itmMap.Add(L + O, LO_CLI)
    itmMap.Add(U, U_CLI)
    itmMap.Add(L + U, LU_CLI)
    itmMap.Add(O + U, OU_CLI)
    itmMap.Add(L + O + U, LOU_CLI)
    ITEM_MAP = itmMap

    INVIS_ATTRS.Visible = False
    VIS_ATTRS.Visible = True
  End Sub
#End Region

#Region "Non-Static CTOR"
  ''' <summary>
  ''' InitializeComponent runs before the resource is stored, so the designer controls exist before
  ''' any handler can reach them.
  ''' </summary>
  Public Sub New(ByVal res As Resource,
                 ByVal extractor As IResponseSetExtractor)
    MyBase.New()

    Me.InitializeComponent()
    Me.myResource = res
    _extractor = extractor
  End Sub
#End Region

End Class
