Option Strict On
Option Explicit On

Imports System.Drawing.Color
Imports System.Linq
Imports PX = Common.Collections.ListExtensions

Imports DRANONO.UI

Imports C1.Win.C1Chart
Imports C1Common.Chart
Imports DRANONO.UI.DataGridView

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports Common.Util

''' <summary>
''' Control that allows a user to edit a Notional Technology's process map
''' (how options and variables change throughout the design timeframe) at
''' "evaluated manager level"--that is, using a decision manager which has
''' an evaluated design space.
''' </summary>
''' <remarks></remarks>
Partial Public Class ucScheduleEditor
   Inherits ucViewManaged

#Region " Inner Classes "

   ''' <summary>
   ''' Needed to store information about the most
   ''' recent menu chosen by the user.  The same data
   ''' as the UI menu data (OptionChangeData) is in
   ''' a different world (i.e. OptionChangeData "live" in UI control).
   ''' </summary>
   ''' <remarks></remarks>
   Private Class OptionChangeData
      ''' <summary>
      ''' For a single-change option, atDates holds only the block start. For a multi-change option,
      ''' it holds every interval start in the block.
      ''' </summary>
      Public tecOpt As TechnologyOption
      Public subOpt As TechnologySuboption
      Public atDates As SortedIndexSet(Of Date)
   End Class

   ''' <summary>
   ''' Used to get information about a change to a 
   ''' variable-type stem.
   ''' </summary>
   ''' <remarks></remarks>
   Private Class VariableChangeData
      Public tecVar As TechnologyVariable
      Public range As Common.Tuples.Tuple(Of Double, Double)
      Public atDates As SortedIndexSet(Of Date)
   End Class

   ''' <summary>
   ''' Just holds the information about a "hilited" task ("task" as in Microsoft Project-type task) 
   ''' on the chart.  That is, the baseline (orignal) version of the of the optionat this time.
   ''' </summary>
   ''' <remarks></remarks>
   Private Class HiliteTaskInfo
      Public startDate As Date
      Public endDate As Date
      ''' <summary>
      ''' These are chart series and point indices, used to find the bar that was clicked and to
      ''' detach the PostDraw handler later.
      ''' </summary>
      Public series As Integer
      Public point As Integer
   End Class

#End Region ' Inner Classes

#Region " Locally-Displayed Messages "

   ' Note: this currently is not used.
   Protected Shared ReadOnly MMInvalidValueText As New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                         New Size(500, 125), Nothing, _
                                                                         "", "", -1, True, False, _
                                                                         "Invalid Input")

#End Region ' Locally-Displayed Messages

#Region " Public Events "

   ''' <summary>
   ''' Lets the outside world know when the user has changed the "current
   ''' upgrade list" thru this control.
   ''' </summary>
   ''' <remarks></remarks>
   Public Event ChangedCurrentUpgradeList(ByVal sender As ucScheduleEditor, ByVal args As System.EventArgs)

#End Region ' Public Events

#Region " Private Member Data "

   Private _entity As Common.Identified.IUniquelyIdentified
   Private WithEvents myMgr As IScheduleEditorManager
   Private ReadOnly _umpExtractor As IUpgradeMapProviderExtractor

   ' All other member data basically results from
   ' the answer to this question:  "At which level
   ' of the tree hierarchy are we displaying/editing
   ' this structure."  
   Private _dsMap As DesignSpaceMap

   ' Member data associated with the drop-down menu that appears
   ' when we right-click on the roadmap.
   Private _hiliteTsk As HiliteTaskInfo

   Private _lastAxMin As Date
   Private _lastAxMax As Date

#End Region ' Private Member Data

#Region " Public Properties "

   Public Property Entity() As Common.Identified.IUniquelyIdentified
      Get
         Return _entity
      End Get
      Set(ByVal value As Common.Identified.IUniquelyIdentified)
         ' The same reference means no map reset and no refresh.
         If value Is _entity Then
            Return
         End If
         _entity = value
         ' The map is rebuilt straight away, but redrawing is only flagged through
         ' NeedIdleRefresh.
         ResetDSMap()
         NeedIdleRefresh = True
      End Set
   End Property

#End Region ' Public Properties

#Region " Public Functions "

   Public Overrides Sub RefreshContents()
      RebuildGantt()
   End Sub

#End Region ' Public Functions

#Region " Overridden Properties / Functions "

   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
      MyBase.OnLoad(e)
      ' In the designer there is no manager or design-space map, so setup stops here.
      If DesignMode Then
         Return
      End If

      With gntSchedule.Style
         .BackColor = SystemColors.Control
         .BackColor2 = White
         .GradientStyle = GradientStyleEnum.ForwardDiagonal
      End With
      gntSchedule.ToolTip.Enabled = True
      gntSchedule.Interaction.Enabled = True
      With gntSchedule.Header
         Dim deFont As New Font(FontFamily.GenericSerif, 12, FontStyle.Bold)
         Dim instrFont As New Font(FontFamily.GenericSerif, 10)

         .AppendRtfText("Right-Click on the Roadmap to Make Changes", Black, deFont, HorizontalAlignment.Center)
         .AppendRtfText(Environment.NewLine, Black)
         .AppendRtfText("(Ctrl-Click for Full Bar Changes)", Black, instrFont, HorizontalAlignment.Center)
         With .Style
            .BackColor = SystemColors.Control
            .GradientStyle = GradientStyleEnum.None
            .Opaque = False
         End With

      End With

      ' Set the vertical "scroll range", which, in our case,
      ' is equivalent to setting maximum values of the timeline (i.e. y-axis)
      Dim tfProv As ITimeframeProvider = _dsMap.TimeframeProvider
      ' These bounds are the reference that AxisBoundsChanged compares against.
      _lastAxMin = tfProv.StartDate
      _lastAxMax = tfProv.EndDate
      ' Chart axes take doubles, so the dates are passed as OADates.
      gntSchedule.ChartArea.AxisY.SetMinMax(tfProv.StartDate.ToOADate(), tfProv.EndDate.ToOADate())
      UtilFuncs.DefaultArrangeTimeAxis(gntSchedule, tfProv)
      ' This needs _dsMap, so the control must be constructed with a manager that has a
      ' DesignSpace and with a non-null entity.
      RebuildGantt()
   End Sub

   Protected Overrides Sub OnDisposed(ByVal e As System.EventArgs)
      MyBase.OnDisposed(e)
      ' Unsubscribe from events--otherwise we're a resource vacuum!
      myMgr = Nothing
   End Sub

#End Region ' Overridden Properties / Functions

#Region " Private Properties "

   ''' <summary>
   ''' Returns current design space ("top-level" design space associated with
   ''' manager), but never the "subSpace" (i.e. the design space subspace associated with the
   ''' current strucutre).  Returns Nothing if no valid design space.
   ''' </summary>
   ''' <remarks></remarks>
   Protected ReadOnly Property DesignSpace() As DesignSpace
      Get
         Return If(myMgr Is Nothing, Nothing, myMgr.DesignSpace)
      End Get
   End Property

#End Region ' Private Properties

#Region " Private Functions "

   Protected Sub ResetDSMap()
      Dim dSpace As DesignSpace = DesignSpace
      ' A missing design space or entity leaves _dsMap as Nothing.
      If dSpace Is Nothing OrElse _entity Is Nothing Then
         _dsMap = Nothing
      Else
         _dsMap = dSpace.SubMap(_entity)
      End If
   End Sub

   Protected Overrides ReadOnly Property IsConfigured() As Boolean
      Get
         Return MyBase.IsConfigured AndAlso _entity IsNot Nothing AndAlso _
                myMgr IsNot Nothing AndAlso myMgr.DesignSpace IsNot Nothing
      End Get
   End Property

   ' This function fills in the control array gntSchedule so that
   ' it contains one bar for every technology refefence (i.e.
   ' "stem" in the tree) for the currently selected subnet/stageset.
   ' In this function, we also generate the XYChart object that
   ' we legitimately consider "session data."  That is, we thought
   ' that most likely you would not want to serialize this info to
   ' disk because (a) you can derive this information fairly easily
   ' from the tree/solution (without loading new data) and
   ' (b) it might be problematic to serialize because it uses
   ' colors and fonts.  ("Problematic" = can be done but may
   ' cause portability issues.)
   Protected Sub RebuildGantt()
      gntSchedule.BeginUpdate()
      Try
         ' Series, labels and point styles are all cleared so that their indices restart at 0.
         ' Point labels and styles address bars by series index i, which must match the order in
         ' which AddSeries is called.
         gntSchedule.ChartGroups(0).ChartData.SeriesList.Clear()
         Dim psc As PointStylesCollection = gntSchedule.ChartGroups(0).ChartData.PointStylesList
         gntSchedule.ChartLabels.LabelsCollection.Clear()
         psc.Clear()
         Dim scMap As SingleOptionDesignSpaceMap = _dsMap.SingleChoiceOptionDesignSpaceMap
         Dim mcMap As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap

         ' Series are added in this list's order, and the menu code later uses the series index to
         ' look up MultiChoiceOptionDesignSpaceMap.Options. Both lists must therefore keep the
         ' same order.
         Dim optLst As IReadOnlyList(Of TechnologyOption) = scMap.Options
         Dim i As Integer = 0
         For Each scOpt As TechnologyOption In optLst
            Dim keyStr As String = scOpt.StringID
            Dim curSeries As ChartDataSeries = gntSchedule.AddSeries(keyStr)

            With curSeries.FillStyle
               .Color1 = White
               .Color2 = LightSteelBlue
               .FillType = FillTypeEnum.Gradient
               .GradientStyle = GradientStyleEnum.ForwardDiagonal
            End With
            If scOpt.IsSingleUpdate Then
               LoadSingleChangeOption(scOpt, curSeries, i)
            Else
               LoadMultiChangeOption(scOpt, curSeries, i)
            End If
            i += 1

         Next

         ' Both controls are docked to Fill, so the label is brought to the front to cover the
         ' empty chart.
         labNoEdits.Visible = (i = 0)
         If i = 0 Then
            labNoEdits.BringToFront()
         End If
      Finally
            ' This runs in Finally, so the scroll range is reset and EndUpdate is called even if
            ' loading throws. Each series is centred on its integer index, so 3 series give a
            ' range of -0.5 to 2.5.
            With gntSchedule.ChartArea.AxisX.ScrollBar
               .Min = -0.5
               .Max = gntSchedule.ChartGroups(0).ChartData.SeriesList.Count - 0.5
            End With
         gntSchedule.EndUpdate()
      End Try

   End Sub

   Private Sub CurrentSolutionChanged(ByVal sender As IScheduleEditorManager, ByVal args As EventArgs) _
               Handles myMgr.CurrentSolutionChanged
      RefreshContents()
   End Sub

   Private Sub myMgr_DesignSpaceChanged(ByVal sender As IScheduleEditorManager, ByVal args As ModifiedValueEventArgs(Of DesignSpace)) _
               Handles myMgr.DesignSpaceChanged
      ' The map must be rebuilt before refreshing because RebuildGantt reads _dsMap.
      ResetDSMap()
      RefreshContents()
   End Sub

   Private Sub LoadSingleChangeOption(ByVal tecOpt As TechnologyOption, _
                               ByVal series As C1.Win.C1Chart.ChartDataSeries, _
                               ByVal seriesIndex As Integer)
      Dim scMap As SingleOptionDesignSpaceMap = _dsMap.SingleChoiceOptionDesignSpaceMap
      Dim uList As IList(Of Double) = myMgr.CurrentUpgradeList
      Dim varInd As Integer = _dsMap.GetSingleChangeOptionVariableIndex(tecOpt)
      Dim optionChoice As Pair(Of TechnologySuboption, Date)
      optionChoice = New Pair(Of TechnologySuboption, Date)

      ' A value of -1 means the option has no variable in the design space, so its constant choice
      ' is used and the upgrade list is not read.
      If varInd = -1 Then
         optionChoice = scMap.SuboptConstant(tecOpt)
      Else
         ' The upgrade list is one flat list for the whole design space, and this entity's
         ' variables begin at Bounds(_entity).First. For example, a start of 10 and varInd 2 reads
         ' element 12. The value is a Double, and CInt rounds it to the nearest choice index.
         Dim uListStart As Integer = myMgr.DesignSpace.Bounds(_entity).First
         Dim uListIndex As Integer = CInt(uList(uListStart + varInd))
         optionChoice = scMap.GetOptionChoice(tecOpt, uListIndex)
      End If

      Dim tfProv As ITimeframeProvider = _dsMap.TimeframeProvider
      Dim baseSub As TechnologySuboption = tecOpt.BaselineSuboption

      ' Setup the subranges (i.e. original values range/current values
      ' range).

      Dim stSimPts As DateRange = Nothing
      Dim rsSimPts As DateRange = Nothing
      ' A baseline choice draws one bar over the whole timeframe. Any other choice splits at its
      ' switch date into a baseline part and a chosen part. A part is dropped when the switch date
      ' falls on the timeframe start or end, because that part would have zero length.
      If optionChoice.First Is baseSub Then
         stSimPts = tfProv.DateRange
      Else
         stSimPts = If(tfProv.StartDate = optionChoice.Second, Nothing, _
                       New DateRange(tfProv.StartDate, optionChoice.Second))
         rsSimPts = If(optionChoice.Second = tfProv.EndDate, Nothing, _
                       New DateRange(optionChoice.Second, tfProv.EndDate))
      End If

      ' Each array holds one slot per segment that exists. Two segments give upper bound 1, one
      ' gives 0, and none gives -1, which is an empty array.
      Dim periodStartDates(If(stSimPts Is Nothing, 0, 1) + If(rsSimPts Is Nothing, 0, 1) - 1) As Date
      Dim periodEndDates(If(stSimPts Is Nothing, 0, 1) + If(rsSimPts Is Nothing, 0, 1) - 1) As Date
      Dim pDataNum As Integer = 0
      If stSimPts IsNot Nothing Then
         periodStartDates(pDataNum) = stSimPts.Lower
         periodEndDates(pDataNum) = stSimPts.Upper
         ' The label index matches pDataNum, so each label lines up with its bar. Only the
         ' baseline segment gets the yellow point style.
         gntSchedule.AddPointLabel(seriesIndex, pDataNum, CType(baseSub, Entity).StringID)

         With gntSchedule.ChartGroups(0).ChartData.PointStylesList.AddNewPointStyle()
            With .FillStyle
               .Color1 = White
               .Color2 = LightYellow
               .FillType = FillTypeEnum.Gradient
               .GradientStyle = GradientStyleEnum.ForwardDiagonal
            End With
            .SeriesIndex = seriesIndex
            .PointIndex = pDataNum
         End With
         pDataNum += 1
      End If

      If rsSimPts IsNot Nothing Then
         periodStartDates(pDataNum) = rsSimPts.Lower
         periodEndDates(pDataNum) = rsSimPts.Upper
         gntSchedule.AddPointLabel(seriesIndex, pDataNum, CType(optionChoice.First, Entity).StringID)
         pDataNum += 1
      End If

      series.Y.CopyDataIn(periodStartDates)
      series.Y1.CopyDataIn(periodEndDates)
   End Sub

   ' Pretty straightforward.
   Private Sub LoadMultiChangeOption(ByVal tecOpt As TechnologyOption, _
                                     ByVal series As ChartDataSeries, _
                                     ByVal seriesIndex As Integer)
      Dim mcMap As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap
      Dim solConfig As SOSUpgradeConfiguration = myMgr.CurrentSolution
      Dim stConfigName As String = tecOpt.StringID
      Dim tecUMP As IUpgradeMapProvider = _umpExtractor.UpgradeMapProvider(solConfig)
      Dim baseMap As IReadOnlyDateRangeMap(Of TechnologySuboption) = tecUMP.GetBaseUpgradeMap(tecOpt)

      ' There is one bar per entry in the base upgrade map. An empty map gives empty arrays and no
      ' bars.
      Dim periodStartDates(baseMap.Count - 1) As Date
      Dim periodEndDates(baseMap.Count - 1) As Date

      Dim psc As PointStylesCollection = gntSchedule.ChartGroups(0).ChartData.PointStylesList
      Dim periodIndex As Integer = 0
      For Each item As KeyValuePair(Of DateRange, TechnologySuboption) In baseMap
         Dim tSub As TechnologySuboption = item.Value
         periodStartDates(periodIndex) = item.Key.Lower
         periodEndDates(periodIndex) = item.Key.Upper
         gntSchedule.AddPointLabel(seriesIndex, periodIndex, CType(tSub, Entity).StringID)
         ' Baseline periods are drawn light yellow, and other periods keep the series gradient.
         If tSub.IsBaselineSuboption Then
            With psc.AddNewPointStyle()
               With .FillStyle
                  .Color1 = White
                  .Color2 = LightYellow
                  .FillType = FillTypeEnum.Gradient
                  .GradientStyle = GradientStyleEnum.ForwardDiagonal
               End With
               .SeriesIndex = seriesIndex
               .PointIndex = periodIndex
            End With
         End If
         periodIndex += 1
      Next
      series.Y.CopyDataIn(periodStartDates)
      series.Y1.CopyDataIn(periodEndDates)
   End Sub

   Private ReadOnly Property AxisBoundsChanged() As Boolean
      Get
         If _entity Is Nothing Then
            Return False
         End If
         Dim tAxis As C1.Win.C1Chart.Axis = gntSchedule.ChartArea.AxisY
         ' Axis bounds are OADate doubles and are compared with the bounds recorded in OnLoad.
         Dim minTime As Date = Date.FromOADate(tAxis.Min)
         If minTime <> _lastAxMin Then
            Return True
         End If
         Dim maxTime As Date = Date.FromOADate(tAxis.Max)
         Return maxTime <> _lastAxMax
      End Get

   End Property

   Private Sub gntSchedule_ChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gntSchedule.ChartChanged
      If AxisBoundsChanged Then
         ' The time axis is re-arranged only when the visible bounds differ.
         UtilFuncs.DefaultArrangeTimeAxis(gntSchedule, _dsMap.TimeframeProvider)
      End If
   End Sub

#End Region ' Private Functions

#Region " Public Functions "

#Region " Change Single-Change Option Choice "

   Private Sub mnuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim menuItem As ToolStripItem = CType(sender, ToolStripItem)

      ' Only menu items built by the LoadMenu functions carry this handler, and each one has an
      ' OptionChangeData Tag.
      Dim ocd As OptionChangeData = CType(menuItem.Tag, OptionChangeData)
      Dim tecOpt As TechnologyOption = ocd.tecOpt

      ' The option kind decides which part of the upgrade list is written.
      If tecOpt.IsSingleUpdate Then
         ApplySCOptionChange(ocd)
      Else
         ApplyMCOptionChange(ocd)
      End If

   End Sub

   Private Sub ApplySCOptionChange(ByVal ocd As OptionChangeData)
      Dim tecOpt As TechnologyOption = ocd.tecOpt
      Dim subOpt As TechnologySuboption = ocd.subOpt
      Dim atDates As SortedIndexSet(Of Date) = ocd.atDates

      Dim uListRange As Pair(Of Integer, Integer) = myMgr.DesignSpace.Bounds(_entity)
      Dim uListStart As Integer = uListRange.First
      Dim scMap As SingleOptionDesignSpaceMap = _dsMap.SingleChoiceOptionDesignSpaceMap
      Dim varInd As Integer = _dsMap.GetSingleChangeOptionVariableIndex(tecOpt)
      Dim optSubIndex As Integer = 0

      If Not subOpt.IsBaselineSuboption Then
         ' The baseline is always index 0. Any other suboption's index depends on its switch date,
         ' which for a single-change option is the single block-start date in atDates.
         optSubIndex = scMap.GetOptionChoiceIndex(tecOpt, subOpt, atDates(0))
      End If
      myMgr.BeginUpgradeListEdit()
      myMgr.CurrentUpgradeList(varInd + uListStart) = CDbl(optSubIndex)
      myMgr.EndUpgradeListEdit()

   End Sub

   Private Sub ApplyMCOptionChange(ByVal ocd As OptionChangeData)
      Dim tecOpt As TechnologyOption = ocd.tecOpt
      Dim subOpt As TechnologySuboption = ocd.subOpt
      Dim atDates As SortedIndexSet(Of Date) = ocd.atDates

      Dim subIndex As Integer = tecOpt.Suboptions.IndexOf(subOpt.GUID)
      Dim mcMap As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap
      Dim scMap As SingleOptionDesignSpaceMap = _dsMap.SingleChoiceOptionDesignSpaceMap
      Dim uList As IList(Of Double) = myMgr.CurrentUpgradeList
      Dim uListRange As Pair(Of Integer, Integer) = myMgr.DesignSpace.Bounds(_entity)

      myMgr.BeginUpgradeListEdit()
      For Each atDate As Date In atDates
         ' There is one variable per interval date, and the choice index is looked up per date
         ' because the same suboption can have a different index on different dates.
         Dim varIndex As Integer = _dsMap.GetMultiOptionVariableIndex(tecOpt, atDate)
         Dim uListIndex As Integer = mcMap.GetOptionChoiceIndex(tecOpt, subOpt, atDate)
         uList(uListRange.First + varIndex) = CDbl(uListIndex)
      Next
      myMgr.EndUpgradeListEdit()
   End Sub

#End Region ' Change Single-Change Option Choice

#Region " Chart Context Menu Functions "

   ''' <summary>
   ''' Closes any item "hilites" on the chart, indicating that the user has
   ''' just "escaped" from the right-click changes.
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks></remarks>
   Private Sub cmsEditSchedule_Closed(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) _
                                      Handles cmsEditSchedule.Closed
      If _hiliteTsk Is Nothing Then
         Return
      End If
      ' The series index saved at mouse-down identifies the series whose handler must be detached.
      Dim curSeries As C1.Win.C1Chart.ChartDataSeries = gntSchedule.ChartGroups(0).ChartData.SeriesList(_hiliteTsk.series)
      RemoveHandler curSeries.PostDraw, AddressOf Me.series_PostDraw
      _hiliteTsk = Nothing
      ' Refreshing redraws the chart without the highlight overlay.
      Me.gntSchedule.Refresh()

   End Sub

   Private Sub cmsEditSchedule_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsEditSchedule.Opened
      ' Borland menu automatically set focus to first menu.
      ' MS menu didn't, so we add this workaround.
      For Each lastClickItem As Object In cmsEditSchedule.Items
         Dim lastClickTBox As ToolStripTextBox = TryCast(lastClickItem, ToolStripTextBox)
         If lastClickTBox Is Nothing Then
            Continue For
         End If

         lastClickTBox.Focus()
         lastClickTBox.SelectAll()
      Next

   End Sub

   Private Sub cmsEditSchedule_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
               Handles cmsEditSchedule.Opening

      ' Without a highlighted bar there is nothing to edit, so the menu is not shown.
      e.Cancel = False
      If _hiliteTsk Is Nothing Then
         e.Cancel = True
         Return
      End If
      ClearCurrentMenu()

      Dim optLst As IReadOnlyList(Of TechnologyOption) = _dsMap.MultiChoiceOptionDesignSpaceMap.Options
      Dim ser As Integer = _hiliteTsk.series

      ' If the point/series index is out of range, it 
      ' means that we're in the "negative" area, so we must 
      ' just figure out which parameter it is.
      If ser < optLst.Count Then
         LoadMenuForOption(ser, _hiliteTsk.startDate, _hiliteTsk.endDate)
      Else
         ' For now, don't load any menu (or alternately say we cannot edit location/growth).
      End If

   End Sub

   ' This is the menu that appears if there is one single-change option in the chart.
   Private Sub LoadMenuForSCOption(ByVal optIndex As Integer, _
                                   ByVal blkStrt As Date, _
                                   ByVal blkEnd As Date)

      Dim optLst As IReadOnlyList(Of TechnologyOption) = _dsMap.MultiChoiceOptionDesignSpaceMap.Options
      Dim tecOpt As TechnologyOption = optLst(optIndex)

      Dim baseOpt As TechnologySuboption = tecOpt.BaselineSuboption
      Dim timeProv As ITimeframeProvider = _dsMap.TimeframeProvider
      Dim wholeBlockOk As Boolean = True

      ' If block "contains" subop0 then we can't back it up.
      For Each d As Date In timeProv.EnumerateTimeframe
         ' If the baseline is unusable on any date of the timeframe, the option to use the
         ' baseline throughout is not offered.
         If baseOpt.UsabilityProbability(d) = 0.0 Then
            wholeBlockOk = False
            Exit For
         End If
      Next

      ' Ok, this stuff does not really belong here, because it is all about
      ' relating between the GUI and the SOS world.  Yes, it does seem to get
      ' tedious to pass in the optionIndex...I figure this entire menu system
      ' will totally be re-done in ASP.NET, so I save my "refactoring" till
      ' later.
      ' Figure out what options can be chosen instead of the currently selected
      ' option.
      Dim atDates As New SortedIndexSet(Of Date)(1)
      atDates.Add(blkStrt)
      Dim scDSMap As DesignSpaceMap = myMgr.DesignSpace.SubMap(_entity)
      Dim scMap As SingleOptionDesignSpaceMap = scDSMap.SingleChoiceOptionDesignSpaceMap
      Dim uList As IList(Of Double) = myMgr.CurrentUpgradeList
      Dim uOffset As Integer = myMgr.DesignSpace.Bounds(_entity).First
      Dim varInd As Integer = scDSMap.GetSingleChangeOptionVariableIndex(tecOpt)
      ' A value of -1 means there is no variable, so the loop below skips no index.
      Dim curChoice As Integer = If(varInd >= 0, CInt(uList(varInd + uOffset)), -1)

      Dim subOptToUse As New UIDHashSet(Of TechnologySuboption)(tecOpt.Suboptions.Count)
      Dim wholeBlockPoss As Boolean = False
      Dim subOpt As TechnologySuboption = Nothing
      Dim atDate As Date = Nothing

      ' A constant option has no alternatives, so the menu falls through to "No Alternate
      ' Choices".
      If Not scMap.TryRetrieveOptionConstant(tecOpt, subOpt, atDate) Then
         ' subTotal includes the "keep the baseline" option, so we exclude that here...
         Dim subTotal As Integer = scMap.TotalOptionChoiceIndices(tecOpt)
         ' Candidates exclude the current choice, the baseline, and any choice whose switch date
         ' differs from the clicked block start.
         For i As Integer = 0 To subTotal - 1
            If i = curChoice Then
               Continue For
            End If
            If scMap.TryRetrieveOptionChoice(tecOpt, i, subOpt, atDate) AndAlso subOpt IsNot baseOpt AndAlso _
                  atDate = blkStrt Then
               subOptToUse.Add(subOpt)
            End If
         Next
         ' The baseline-throughout entry is also withheld when the current choice is already index
         ' 0, the baseline.
         wholeBlockPoss = (wholeBlockOk AndAlso curChoice <> 0) ' 0 is the baseline subop index.
      End If

      ' If the menu is going to be empty...
      If Not wholeBlockPoss AndAlso subOptToUse.Count = 0 Then
         ' A ToolStripLabel gets no Click handler, so this menu only informs and cannot change
         ' anything.
         Dim noChoices As New ToolStripLabel("No Alternate Choices")
         With cmsEditSchedule.Items
            .Add(noChoices)
            .Add(New ToolStripLabel("No Alternate Choices"))
            .RemoveAt(1)
         End With
      Else
         For Each sub1 As TechnologySuboption In subOptToUse
            Dim changer As New OptionChangeData()
            changer.tecOpt = tecOpt
            changer.subOpt = sub1
            changer.atDates = atDates

            Dim curMI As New ToolStripMenuItem
            ' An asterisk marks the baseline suboption.
            curMI.Text = If(sub1 Is baseOpt, "*", String.Empty) & CType(sub1, Entity).StringID
            curMI.ToolTipText = CType(sub1, Entity).Notes
            ' mnuItem_Click reads this Tag back to learn which change was picked.
            curMI.Tag = changer
            Dim chooseMI As ToolStripMenuItem = curMI
            cmsEditSchedule.Items.Add(chooseMI)

            AddHandler chooseMI.Click, AddressOf Me.mnuItem_Click
         Next

         If wholeBlockPoss Then
            If cmsEditSchedule.Items.Count > 0 Then
               ' Adding the text "-" creates a separator. It is added only when suboption items
               ' appear above it.
               cmsEditSchedule.Items.Add("-")
            End If

            Dim changer As New OptionChangeData()
            changer.tecOpt = tecOpt
            changer.subOpt = baseOpt
            changer.atDates = atDates

            Dim curMI As New ToolStripMenuItem
            curMI.Text = "Use """ & CType(baseOpt, Entity).StringID & """ Throughout"
            curMI.ToolTipText = CType(baseOpt, Entity).Notes
            curMI.Tag = changer
            Dim chooseMI As ToolStripMenuItem = curMI
            cmsEditSchedule.Items.Add(chooseMI)

            AddHandler chooseMI.Click, AddressOf Me.mnuItem_Click
         End If
      End If

   End Sub

   ' This is the menu that appears if there is one multi-change option in a chart.
   ' End result:  hashset of designSpaceMapItems to use.
   Private Sub LoadMenuForMCOption(ByVal optIndex As Integer, _
                                   ByVal blkStrt As Date, _
                                   ByVal blkEnd As Date)

      Dim tProv As ITimeframeProvider = _dsMap.TimeframeProvider
      Dim mcMap As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap
      Dim optLst As IReadOnlyList(Of TechnologyOption) = mcMap.Options
      Dim tecOpt As TechnologyOption = optLst(optIndex)

      Dim baseOpt As TechnologySuboption = tecOpt.BaselineSuboption
      ' The menu starts from every suboption. The current choice is then removed, and the set is
      ' intersected with the usable choices at every interval date in the block.
      Dim subOptToUse As New UIDHashSet(Of TechnologySuboption)(tecOpt.Suboptions)
      Dim varIndex As Integer = _dsMap.GetMultiOptionVariableIndex(tecOpt, blkStrt)
      Dim atDates As New SortedIndexSet(Of Date)(tProv.NumTimeIntervals)

      ' This code implements the set intersection algorithm from
      ' hell.  Ultimately, when we figure out "the set of options we can choose for this
      ' block", we understand it to be defined as: "the options that can follow from and
      ' precede the current options for all applicable dates."
      If varIndex = -1 Then
         ' No menu to load since no variable to edit.
         subOptToUse.Clear()
      Else
         ' Get all relevant dates for this block.
         Dim resetDate As Date = blkStrt
         ' The loop collects the start of every interval in the half-open range from blkStrt up to
         ' blkEnd, and blkEnd itself is excluded.
         While resetDate < blkEnd
            atDates.Add(resetDate)
            resetDate = tProv.IncrementDate(resetDate, 1)
         End While

         Dim uList As IList(Of Double) = myMgr.CurrentUpgradeList
         ' Multi-change variables follow the single-change variables inside this entity's slice of
         ' the upgrade list. varIndex already counts the single-change variables, so only the slice
         ' start is added. For example, a slice starting at 10 with 3 single-change variables puts
         ' multi-change variable 1 (varIndex 4) at element 14.
         Dim uOffset As Integer = DesignSpace.Bounds(_entity).First
         Dim uDouble As Double = uList(uOffset + varIndex)
         Dim uInt As Integer = CInt(uDouble)

         ' The current choice is removed so that the menu offers only real changes.
         Dim curItem As TechnologySuboption = mcMap.GetOptionChoice(tecOpt, blkStrt, uInt)
         subOptToUse.Remove(curItem)

         ' Get the (latest version of the) scDSMap--after all, it's the most
         ' recent edit info about the selected tree node.
         Dim scDSMap As DesignSpaceMap = myMgr.DesignSpace.SubMap(_entity)

         ' Intersect the options we found above will all other options available
         ' at different options.
         For Each atDate As Date In atDates

            ' If we have stopped deleting things, we can quit running.
            If subOptToUse.Count = 0 Then
               ' An empty set cannot regain members, so checking further dates is pointless.
               Exit For
            End If

            ' Get number of options for this date.
            Dim optionPopulation As Integer = mcMap.TotalOptionChoiceIndices(optIndex, atDate)

            ' If the option is "constant," just remove all iterated-over options 
            ' from the "isUsadeOption" hash.
            If optionPopulation = 0 Then
               Dim datedOption As TechnologySuboption = Nothing
               If mcMap.TryRetrieveOptionConstant(tecOpt, atDate, datedOption) Then
                  For Each subOpt As TechnologySuboption In tecOpt.Suboptions
                     If subOpt Is datedOption Then
                        Continue For
                     End If
                     subOptToUse.Remove(subOpt)
                  Next
               Else
                  subOptToUse.Clear()
               End If
               Continue For
            End If

            ' Get usable options for this date.  (i.e. Allowable is for everything)
            Dim usableOptions As New UIDHashSet(Of TechnologySuboption)(optionPopulation)
            For i As Integer = 0 To optionPopulation - 1
               Dim optChoice As TechnologySuboption = mcMap.GetOptionChoice(optIndex, atDate, i)
               usableOptions.Add(optChoice)
            Next

            ' "Enumerate" across all options that have not been thru the intersection process yet.
            Dim curChoices As List(Of TechnologySuboption) = _
               New Common.Collections.List(Of TechnologySuboption)(subOptToUse)
            For Each curOpt As TechnologySuboption In curChoices
               If Not usableOptions.Contains(curOpt) Then
                  subOptToUse.Remove(curOpt)
               End If
            Next
         Next
      End If

      ' If the subOptToUse hash table now has nothing, that means we have
      ' no choices for the user.
      If subOptToUse.Count = 0 Then

         Dim noChoices As New ToolStripLabel("No Alternate Choices")
         With cmsEditSchedule.Items
            .Add(noChoices)
            .Add(New ToolStripLabel("No Alternate Choices"))
            .RemoveAt(1)
         End With

      Else
         For Each sub1 As TechnologySuboption In subOptToUse
            Dim changer As New OptionChangeData
            changer.tecOpt = tecOpt
            changer.subOpt = sub1
            changer.atDates = atDates

            Dim curMI As New ToolStripMenuItem
            curMI.Text = If(sub1 Is baseOpt, "*", String.Empty) & CType(sub1, Entity).StringID
            curMI.ToolTipText = CType(sub1, Entity).Notes
            curMI.Tag = changer
            Dim chooseMI As ToolStripMenuItem = curMI
            cmsEditSchedule.Items.Add(chooseMI)

            AddHandler chooseMI.Click, AddressOf Me.mnuItem_Click
         Next
      End If

   End Sub

   Private Sub LoadMenuForOption(ByVal optIndex As Integer, _
                                 ByVal blkStrt As Date, _
                                 ByVal blkEnd As Date)

      Dim mcMap As MultiOptionDesignSpaceMap = _dsMap.MultiChoiceOptionDesignSpaceMap
      Dim optLst As IReadOnlyList(Of TechnologyOption) = mcMap.Options
      Dim tecOpt As TechnologyOption = optLst(optIndex)

      If tecOpt.IsSingleUpdate Then
         LoadMenuForSCOption(optIndex, blkStrt, blkEnd)
      Else
         LoadMenuForMCOption(optIndex, blkStrt, blkEnd)
      End If

   End Sub

   Private Sub ClearCurrentMenu()
      For Each currItem As Object In cmsEditSchedule.Items
         ' Textboxes are skipped. For labels and separators, RemoveHandler on a handler that was
         ' never added does nothing.
         Dim menuItem As ToolStripItem = CType(currItem, ToolStripItem)
         Dim lastClickTBox As ToolStripTextBox = TryCast(currItem, ToolStripTextBox)
         If lastClickTBox IsNot Nothing Then
            Continue For
         End If
         RemoveHandler menuItem.Click, AddressOf Me.mnuItem_Click
      Next
      ' Handlers are detached before the items are cleared, so the discarded items hold no
      ' delegate back to this control.
      cmsEditSchedule.Items.Clear()
   End Sub

#End Region ' Chart Context Menu Functions

#Region " Chart Highlighting Functions "

   Private Sub series_PostDraw(ByVal sender As Object, ByVal e As PostDrawSeriesEventArgs)
      If _hiliteTsk Is Nothing Then
         Return
      End If

      ' Guts of function:  draw two rects...one for the "whole bar", one for the "selected block."
      ' And then just outline and draw them.
      Dim wholeBar As Rectangle = _
         gntSchedule.ChartGroups(0).DataIndexToRect(_hiliteTsk.series, _hiliteTsk.point)

      ' Determine pixel locations, (need this to pull time->rect).
      Dim lineStartX As Integer = gntSchedule.GetPixelYLoc(_hiliteTsk.startDate)
      ' When GetPixelYLoc returns -1, the highlight falls back to the bar's own edge. On this
      ' chart, time is the Y axis, but the bars run horizontally, so the result is used as an X
      ' pixel.
      If lineStartX = -1 Then
         lineStartX = wholeBar.X
      End If
      Dim lineEndX As Integer = gntSchedule.GetPixelYLoc(_hiliteTsk.endDate)
      If lineEndX = -1 Then
         lineEndX = wholeBar.X + wholeBar.Width
      End If

      Dim partialBar As New Rectangle(lineStartX, wholeBar.Y, lineEndX - lineStartX, wholeBar.Height)

      ' An alpha of 128 keeps the bar and its label visible beneath the highlight.
      Dim myFillBrush As New SolidBrush(Color.FromArgb(128, Yellow))
      e.Graphics.FillRectangle(myFillBrush, partialBar)
      myFillBrush.Dispose()

      Dim myPen As New Pen(Color.Black)
      myPen.DashStyle = Drawing2D.DashStyle.Dash
      e.Graphics.DrawRectangle(myPen, partialBar)
      myPen.Dispose()

   End Sub

#End Region ' Chart Highlighting Functions

#Region " Chart Gantt Mouse-Down Functions "

   Private Sub gntSchedule_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
               Handles gntSchedule.MouseDown

      ' If we have "hilited" tasks, we do not need to hilte them 
      ' anymore.
      If _hiliteTsk IsNot Nothing Then
         _hiliteTsk = Nothing
      End If

      ' Only care about right-click.
      If e.Button <> System.Windows.Forms.MouseButtons.Right Then
         Return
      End If

      ' A click that misses every bar leaves _hiliteTsk as Nothing, and the Opening handler then
      ' cancels the menu.
      Dim hti As ExtendedGanttChart.HitTestInfo = gntSchedule.HitTest(e.X, e.Y)
      If hti Is Nothing Then
         Return
      End If

      ' If we get here, we can legitimately show the "drop down" menu,
      ' so look at what we've clicked.
      Dim tProv As ITimeframeProvider = _dsMap.TimeframeProvider
      Dim ctrlPressed As Boolean = ((Control.ModifierKeys And Keys.Control) <> 0)
      Dim blkStrt As Date = hti.StartDate
      Dim blkEnd As Date = hti.EndDate

      Dim optLst As IReadOnlyList(Of TechnologyOption) = _dsMap.MultiChoiceOptionDesignSpaceMap.Options

      ' The series index is checked against the option count before indexing, so a series past the
      ' option list counts as not single-change.
      Dim isScOpt As Boolean = hti.Series < optLst.Count AndAlso optLst(hti.Series).IsSingleUpdate
      ' Ensure the the start of the block is the current policy end date.
      If isScOpt OrElse Not ctrlPressed Then
         ' This snaps the clicked date back to the start of the interval that contains it. For
         ' example, with monthly intervals starting in January, a click in mid-March gives index
         ' 2, and the block starts on 1 March.
         Dim tIndex As Integer = tProv.NumTimeIntervals(tProv.StartDate, hti.StrikeDate, False)
         blkStrt = tProv.IncrementDate(tProv.StartDate, tIndex)
      End If

      ' A single-change option switches only once, so its block always runs to the end of the
      ' timeframe. A multi-change option covers one interval without Ctrl. With Ctrl, it keeps the
      ' whole bar's extent from the hit test.
      If isScOpt Then
         blkEnd = tProv.EndDate
      ElseIf Not ctrlPressed Then
         blkEnd = tProv.IncrementDate(blkStrt, 1)
      End If

      _hiliteTsk = New HiliteTaskInfo
      _hiliteTsk.startDate = blkStrt
      _hiliteTsk.endDate = blkEnd
      _hiliteTsk.series = hti.Series
      _hiliteTsk.point = hti.Point
      ' Set a handler here, for the drop down menu trigger
      ' is right mouse down, thus invalidating the gantt
      ' chart.
      Dim curSeries As C1.Win.C1Chart.ChartDataSeries = gntSchedule.ChartGroups(0).ChartData.SeriesList(hti.Series)
      ' The handler is attached for each right-click and detached in cmsEditSchedule_Closed.
      ' series_PostDraw draws nothing once _hiliteTsk is Nothing.
      AddHandler curSeries.PostDraw, AddressOf Me.series_PostDraw
      Me.gntSchedule.Refresh()

   End Sub

#End Region ' Chart Gantt Mouse-Down Functions

#End Region ' Public Functions

#Region " Constructors "

   Public Sub New()
      'Constructor for designer support
      InitializeComponent()
   End Sub

   Public Sub New(ByVal viewMgr As ResultViewManager, ByVal schedEditMgr As IScheduleEditorManager, _
                  ByVal structEnt As Common.Identified.IUniquelyIdentified, _
                  ByVal umpExtractor As IUpgradeMapProviderExtractor)
      MyBase.New(viewMgr)
      InitializeComponent()

      _entity = structEnt
      ' Assigning a WithEvents field hooks the Handles myMgr methods.
      myMgr = schedEditMgr
      _umpExtractor = umpExtractor

      ' Initial data set up.
      Dim dSpace As DesignSpace = myMgr?.DesignSpace
      ' Without a design space or an entity, _dsMap stays Nothing until ResetDSMap is called.
      If dSpace IsNot Nothing AndAlso _entity IsNot Nothing Then
         _dsMap = dSpace.SubMap(_entity)
      End If

      For i As Integer = 0 To gntSchedule.ChartGroups.Count - 1
         If gntSchedule.ChartGroups(i).ChartType = ChartTypeEnum.Gantt Then
            gntSchedule.ChartGroups(i).Gantt.Width = 75
            Exit For
         End If
      Next

   End Sub

#End Region ' Constructors

End Class
