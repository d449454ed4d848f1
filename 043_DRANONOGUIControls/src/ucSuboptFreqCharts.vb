' Shows suboption frequency histograms in a docking tab control, with one tab per selected
' structure (the main system of systems and each selected model) plus an "Enterprise View" tab
' that is kept at index 0. Most view-manager events, check boxes and radio buttons only set the
' inherited NeedIdleRefresh flag. RefreshContents then rebuilds the tabs through
' ReloadTecOptHistograms, which reuses existing pages and drops pages whose structure is no longer
' selected. _structPageMap maps each structure to its page, and _allPages holds every page,
' including the enterprise page and pages docked elsewhere. Both collections must change together
' whenever a page is added or removed.
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.FlexChart

Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Util

Imports DRANONO
Imports TMO.UnitConvert
Imports DRANONO.GUI.Controls.SeriesExtensionMethods
Imports TMO.Common
Imports TMO.TMO

Public Class ucSuboptFreqCharts
  Inherits ucViewManaged


#Region "Public Entities"

  ''' <summary>
  ''' Gives each child chart read access to this control's current settings and the shared section
  ''' colors, without handing the charts the control itself. Each property reads the live value on
  ''' every call, so the charts always see the current check box and radio state.
  ''' </summary>
  Public Class ControlProxy

    ''' <summary>
    ''' The owning control, set once by the constructor; every property reads through it.
    ''' </summary>
    Private _chrts As ucSuboptFreqCharts

    Public ReadOnly Property SectionColors As Color()
      Get
        Return SECT_COLORS
      End Get
    End Property

    Public ReadOnly Property ShowSingleSuboptions As Boolean
      Get
        Return _chrts.ckbShowSingleSubopts.Checked
      End Get
    End Property
    Public ReadOnly Property ShowBaselineSuboptions As Boolean
      Get
        Return _chrts.ckbShowBaselineSubopts.Checked
      End Get
    End Property
    Public ReadOnly Property ShowSuboptionLabels As Boolean
      Get
        Return _chrts.ckbShowSuboptLabs.Checked
      End Get
    End Property
    Public ReadOnly Property ViewType As ViewTypeEnum
      Get
        Return _chrts._viewType
      End Get
    End Property
    Public ReadOnly Property DataType As DataTypeEnum
      Get
        Return _chrts._dataType
      End Get
    End Property
    Public Sub New(chrts As ucSuboptFreqCharts)
      _chrts = chrts
    End Sub


  End Class

#End Region


#Region "Control Properties"

  ''' <summary>
  ''' Tells the child charts, through ControlProxy, how to weight counts; each value is tied to one
  ''' radio button in ResetViewRadios.
  ''' </summary>
  Public Enum ViewTypeEnum
    Unweighted
    TimeWeighted
    UnweightedPercentage
    TimeWeightedPercentage
  End Enum
  Public Enum DataTypeEnum
    All
    VisibleOnly
    SelectedOnly
  End Enum

  Private _viewType As ViewTypeEnum = ViewTypeEnum.Unweighted
  ''' <summary>
  ''' An equal value returns early, so no extra refresh is flagged. A new value flags a refresh and
  ''' re-syncs the radio buttons. ResetViewRadios detaches the radio handlers first, because those
  ''' handlers call back into this setter.
  ''' </summary>
  Public Property ViewType As ViewTypeEnum
    Get
      Return _viewType
    End Get
    Set(value As ViewTypeEnum)
      If value = _viewType Then
        Return
      End If
      _viewType = value
      Me.NeedIdleRefresh = True
      ResetViewRadios()
    End Set
  End Property

  ''' <summary>
  ''' The default matters because the visibility-filter handlers below only flag a refresh while
  ''' rbVisOnly is checked.
  ''' </summary>
  Private _dataType As DataTypeEnum = DataTypeEnum.VisibleOnly
  Public Property DataType As DataTypeEnum
    Get
      Return _dataType
    End Get
    Set(value As DataTypeEnum)
      If value = _dataType Then
        Return
      End If
      _dataType = value
      Me.NeedIdleRefresh = True
      ResetDataRadios()
    End Set
  End Property


  Public Overrides Sub RefreshContents()
    ReloadTecOptHistograms()
  End Sub

  ''' <summary>
  ''' Pushes the stored enum values onto the radio buttons after load, so the radios match the
  ''' fields whatever state the designer left them in, and flags the first refresh.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    NeedIdleRefresh = True
    ResetViewRadios()
    ResetDataRadios()
  End Sub

#End Region

#Region "Structure Charts"

  ''' <summary>
  ''' Builds a fresh structure-to-page map and reuses a page from _structPageMap for every structure
  ''' that is still selected and has options. Any old page missing from the new map is detached, and
  ''' then the new map replaces the old one.
  ''' </summary>
  Protected Sub ReloadTecOptHistograms()
    If Not IsConfigured Then
      Return
    End If
    ' ResumeLayout sits in the Finally block, so the early returns and any exception still resume
    ' layout.
    cdtMain.SuspendLayout()
    Try
      ' With no time periods or no runs, every tab is cleared, the enterprise tab included;
      ' _entHistPage keeps its reference so it can be re-added later.
      If myViewMgr.SelectedTimePeriods.Count = 0 Then
        'don't need any data loaded if there is nothing to display it over
        ClearContents()
        Return
      End If

      Dim numRuns = myViewMgr.NumCurrentSolutions
      If numRuns = 0 Then
        ClearContents()
        Return
      End If

      ' Sized from the old map, because most reloads keep roughly the same structures.
      Dim newStructMap As New UIDDictionary(Of IEntity, C1.Win.C1Command.C1DockingTabPage)(_structPageMap.Count)

      Dim sos = myViewMgr.MainSystemOfSystems
      ' The system of systems charts all of its selected options, while each model below charts
      ' only its selected local options, each with its own extractor type.
      If myViewMgr.IsSelected(sos) Then
        LoadTecOptHistogram(sos, sos.SelectedTechnologyOptions,
                          New MultiSameSOSUpgradeMapProviderExtractor(sos), newStructMap)
      End If
      For Each mdl In sos.SelectedModels
        If myViewMgr.IsSelected(mdl) Then
          LoadTecOptHistogram(mdl, mdl.SelectedLocalTechnologyOptions,
                            New MultiSameModelUpgradeMapProviderExtractor(mdl), newStructMap)
        End If
      Next

      'remove extra struct pages

      For Each kvp In _structPageMap
        ' A page can sit in cdtMain or in another C1DockingTab it was dragged into. It is removed
        ' from whichever parent holds it, and an emptied docking tab other than cdtMain is removed
        ' from its own parent.
        If Not newStructMap.ContainsKey(kvp.Key) Then
          'remove this tec hist because it's structure has become unselected
          _allPages.Remove(kvp.Value)
          Dim p = TryCast(kvp.Value.Parent, C1DockingTab)
          If p IsNot Nothing Then
            p.TabPages.Remove(kvp.Value)
            If p IsNot cdtMain Then
              If p.TabPages.Count = 0 AndAlso p.Parent IsNot Nothing Then
                p.Parent.Controls.Remove(p)
              End If
            End If
          End If
        End If
      Next

      ' didNewTab is True only when the enterprise page was created on this pass, so the initial
      ' tab selection runs once per creation and never overrides the user's later choice.
      Dim didNewTab = ManageEnterpriseView()
      _structPageMap = newStructMap
      If didNewTab Then
        ManageInitialTabSelection()
      End If

    Finally
      cdtMain.ResumeLayout()
    End Try
  End Sub

  ''' <summary>
  ''' Returns before touching newStructMap when a structure has no options, so the caller removes
  ''' any existing page for it. A new page always goes into cdtMain. An existing page is reused and
  ''' its chart is refreshed with the current options.
  ''' </summary>
  Protected Sub LoadTecOptHistogram(Of TecOptT As TechnologyOption)(forStruct As IEntity,
                                                           tecOpts As IReadOnlyCollection(Of TecOptT),
                                                           extractor As IUpgradeMapProviderExtractor,
                                                           newStructMap As Dictionary(Of IEntity, C1DockingTabPage))
    If tecOpts.Count = 0 Then
      Return
    End If
    Dim tecHistPage As C1DockingTabPage = Nothing
    Dim tecHist As ucSuboptFreqChart = Nothing
    If Not _structPageMap.TryGetValue(forStruct, tecHistPage) Then
      'pane doesn't exist yet create one
      tecHistPage = New C1.Win.C1Command.C1DockingTabPage()
      _allPages.Add(tecHistPage)
      Me.cdtMain.TabPages.Add(tecHistPage)
      Me.cdtMain.Visible = True

      tecHist = New ucSuboptFreqChart(myViewMgr, _contProx, extractor)
      tecHist.Tag = forStruct
      tecHist.Dock = DockStyle.Fill
      tecHistPage.Controls.Add(tecHist)
    Else
      ' Relies on the chart being the page's first control, as it is added below when the page is
      ' created.
      tecHist = TryCast(tecHistPage.Controls(0), ucSuboptFreqChart)
    End If
    ' The page Tag is set on every pass because FindTab finds pages by this Tag.
    tecHistPage.Text = forStruct.GetTypeAndIDString.FirstCharUpper
    tecHistPage.Tag = forStruct
    newStructMap(forStruct) = tecHistPage
    ' Wraps the typed option collection as a view of the base TechnologyOption type, so one chart
    ' type serves both system and model options.
    tecHist.RefreshContents(New CollectionBaseView(Of TecOptT, TechnologyOption)(tecOpts))
    tecHist.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
  End Sub

  Private Sub myViewMgr_AddedSelectedStructure(sender As ResultViewManager,
                                               args As ModifiedListWithUndoEventArgs(Of IEntity)) _
    Handles myViewMgr.AddedSelectedStructure
    'always need to reload histograms to manage when it is an upgraded move
    Me.NeedIdleRefresh = True
  End Sub
  ''' <summary>
  ''' Removes the page immediately instead of waiting for the idle refresh, because the page may be
  ''' floating in a separate form that must be re-docked or closed.
  ''' </summary>
  Private Sub myViewMgr_RemovedSelectedStructure(sender As ResultViewManager,
                                                 args As ModifiedListWithUndoEventArgs(Of IEntity)) _
    Handles myViewMgr.RemovedSelectedStructure
    Dim tecHistPage = FindTab(args.Item)
    If tecHistPage Is Nothing Then
      Return
    End If
    ' Captured before the page is detached, because afterwards its TopLevelControl no longer leads
    ' to the floating form.
    Dim frm = TryCast(tecHistPage.TopLevelControl, Form)

    Dim tp = TryCast(tecHistPage.Parent, C1DockingTab)
    Dim floating = False
    If tp IsNot Nothing Then
      floating = tp.Floating
      tp.TabPages.Remove(tecHistPage)
      If tp.TabPages.Count = 0 AndAlso tp.Parent IsNot Nothing AndAlso
         tp IsNot cdtMain Then
        tp.Parent.Controls.Remove(tp)
      End If
    End If

    ' Both collections drop the page, so a later reload or label toggle never reaches it.
    _structPageMap.Remove(args.Item)
    _allPages.Remove(tecHistPage)
    ManageEnterpriseView()
    'canot use isFloating b/c it has already changed to false by this point,
    'instead we saved the value prior to the control being garbaged 
    If frm IsNot Nothing AndAlso floating Then
      'moving control back to the other form will automatically dispose this form
      'must do this to avoid breaking the controling form
      'dock back in the form, and close it if nothing in it anymore
      If frm.Controls.Count = 1 AndAlso frm.Controls(0) Is cdtMain Then
        Me.ccdMain.Controls.Add(cdtMain)
      End If
      If frm IsNot Nothing AndAlso frm.Controls.Count = 0 Then
        frm.Close()
      End If
    End If
  End Sub
  ''' <summary>
  ''' Scans _allPages by Tag and matches with NonGUIDEquals rather than by reference. Untagged
  ''' pages, such as the enterprise page, are skipped. A Tag that is not an IEntity ends the search
  ''' with Nothing.
  ''' </summary>
  Private Function FindTab(ofStruct As IEntity) As C1DockingTabPage
    For Each tp In _allPages
      If tp.Tag Is Nothing Then
        Continue For
      End If
      Dim histEntStruct = TryCast(tp.Tag, IEntity)
      If histEntStruct Is Nothing Then
        'was a sub category (e.g. locations or counties)
        Return Nothing
      End If
      If ofStruct.NonGUIDEquals(histEntStruct) Then
        'ok we found the tab with the corresponding structure
        Return tp
      End If
    Next
    Return Nothing
  End Function
#Region "Enterprise View"
  ''' <summary>
  ''' Kept after its page is removed from cdtMain, so the same page and chart are reused the next
  ''' time the enterprise view is needed.
  ''' </summary>
  Private _entHistPage As C1.Win.C1Command.C1DockingTabPage = Nothing
  'returns true if new Tab created
  Private Function ManageEnterpriseView() As Boolean
    ' The enterprise tab is needed when the whole system has its own options or more than one
    ' model. For example, zero system options and two models gives True. The check uses
    ' SystemOfSystems and all of its models, not just the selected ones.
    Dim sos = myViewMgr.SystemOfSystems
    Dim hasEnt = sos.TechnologyOptions.Count > 0 OrElse sos.Models.Count > 1
    ' Remembered so that re-inserting the enterprise page at index 0 does not change the user's
    ' selected tab.
    Dim selTP = cdtMain.SelectedTab
    If Not hasEnt Then
      'maybe delete enterprise histogram tab
      If _entHistPage IsNot Nothing Then
        _allPages.Remove(_entHistPage)
        cdtMain.TabPages.Remove(_entHistPage)
      End If
      Return False
    End If
    Dim entHist As ucEnterpriseSuboptFreqChart = Nothing
    If _entHistPage IsNot Nothing Then
      ' Looks for an existing chart so that a reused page is refreshed, not duplicated.
      For Each c In _entHistPage.Controls
        entHist = TryCast(c, ucEnterpriseSuboptFreqChart)
        If entHist IsNot Nothing Then
          Exit For
        End If
      Next
    End If

    Dim newTab = False
    If _entHistPage Is Nothing Then
      'need to load enterprise histogram
      _entHistPage = New C1.Win.C1Command.C1DockingTabPage() With {
          .Text = "Enterprise View"
              }
      cdtMain.TabPages.Add(_entHistPage)
      newTab = True
    End If

    ' A new chart loads its data when it is built; an existing chart needs an explicit
    ' RefreshContents.
    If entHist Is Nothing Then
      entHist = New ucEnterpriseSuboptFreqChart(myViewMgr, _contProx) With {
         .Dock = DockStyle.Fill
          }
      _entHistPage.Controls.Add(entHist)
      _entHistPage.Text = "Enterprise View"
    Else
      entHist.RefreshContents()
    End If

    ' Re-added here because ClearContents or the no-enterprise branch above may have dropped it.
    If Not _allPages.Contains(_entHistPage) Then
      _allPages.Add(_entHistPage)
    End If

    ' Moves the enterprise page to the front. If i = 0, nothing changes. If i = -1 (the page was
    ' cleared out of cdtMain), it is inserted at 0. If i = 3, it is removed and then inserted at
    ' 0.
    With cdtMain.TabPages
      Dim i = .IndexOf(_entHistPage)
      If i > 0 Then
        'remov in order to put it back in the right position
        .RemoveAt(i)
      End If
      If i <> 0 Then
        .Insert(0, _entHistPage)
      End If
    End With
    entHist.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
    Me.cdtMain.Visible = True
    ' Restores the earlier selection only if that page is still in cdtMain.
    If cdtMain.TabPages.Contains(selTP) Then
      cdtMain.SelectedTab = selTP
    End If
    Return newTab
  End Function
  ''' <summary>
  ''' With more than two tabs, the enterprise tab is selected. With exactly two, ti Xor 1 selects
  ''' the other tab: the enterprise page is at index 0, so index 1, the single structure tab, is
  ''' chosen.
  ''' </summary>
  Private Sub ManageInitialTabSelection()
    With cdtMain.TabPages
      If .Count > 2 Then
        'the user gets no choice, jump to enterprise view whenever the moment we differentiate options
        Dim ti = .IndexOf(_entHistPage)
        If ti >= 0 Then
          cdtMain.SelectedIndex = ti
        End If
      ElseIf .Count = 2 Then
        'just swap back and forth, they only have two to choose from.
        Dim ti = (.IndexOf(_entHistPage))
        If ti >= 0 Then
          cdtMain.SelectedIndex = ti Xor &H1
        End If
      End If
    End With
  End Sub
#End Region
  ''' <summary>
  ''' Leaves _entHistPage set, so ManageEnterpriseView later re-inserts the same page instead of
  ''' building a new one.
  ''' </summary>
  Private Sub ClearContents()
    cdtMain.TabPages.Clear()
    _allPages.Clear()
    _structPageMap.Clear()
  End Sub

#End Region

#Region "Events"

  Private Sub ckbShowBaselineSubopts_CheckedChanged(sender As System.Object,
                                                e As System.EventArgs) _
    Handles ckbShowBaselineSubopts.CheckedChanged
    NeedIdleRefresh = True
  End Sub

  ''' <summary>
  ''' Label visibility is pushed straight into every existing chart without a data reload; only each
  ''' page's first control is checked, against both chart types.
  ''' </summary>
  Private Sub ckbShowSuboptLabs_CheckedChanged(sender As System.Object,
                                                e As System.EventArgs) _
    Handles ckbShowSuboptLabs.CheckedChanged

    For Each tp In _allPages
      If tp.Controls.Count = 0 Then
        Continue For
      End If
      Dim tc = TryCast(tp.Controls(0), ucSuboptFreqChart)
      If tc Is Nothing Then
        Dim tce = TryCast(tp.Controls(0), ucEnterpriseSuboptFreqChart)
        If tce IsNot Nothing Then
          tce.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
        End If
      Else
        tc.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
      End If
    Next
  End Sub

#Region "View Manager Changes"
  Private Sub myViewMgr_ChangedSelectedRunInfos(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
    Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
    Me.NeedIdleRefresh = True
  End Sub

  Private Sub myViewMgr_ChangedSelectedTimePeriods(sender As ResultViewManager,
                                                   args As ModifiedListWithUndoEventArgs(Of DateRange)) _
    Handles myViewMgr.AddedSelectedTimePeriod, myViewMgr.RemovedSelectedTimePeriod
    Me.NeedIdleRefresh = True
  End Sub

  ''' <summary>
  ''' Filter changes only affect the charts when the matching data mode is active, so refresh is
  ''' flagged only then; the selection-filter handlers below follow the same rule.
  ''' </summary>
  Private Sub myViewMgr_ChangedVisibilityFilters(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) _
    Handles myViewMgr.AddedVisibilityFilter, myViewMgr.RemovedVisibilityFilter
    If rbVisOnly.Checked Then
      Me.NeedIdleRefresh = True
    End If
  End Sub

  Private Sub myViewMgr_VisibilityFilterUpdated(sender As ResultViewManager,
                                                args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) _
    Handles myViewMgr.VisibilityFilterUpdated
    If rbVisOnly.Checked Then
      Me.NeedIdleRefresh = True
    End If
  End Sub

  Private Sub myViewMgr_ChangedSelectionFilters(sender As ResultViewManager, args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) _
    Handles myViewMgr.AddedSelectionFilter, myViewMgr.RemovedSelectionFilter
    If rbSelOnly.Checked Then
      Me.NeedIdleRefresh = True
    End If
  End Sub

  Private Sub myViewMgr_SelectionFilterUpdated(sender As ResultViewManager,
                                               args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) _
    Handles myViewMgr.SelectionFilterUpdated
    If rbSelOnly.Checked Then
      Me.NeedIdleRefresh = True
    End If
  End Sub

#End Region

#Region "Top Level Controls"

  ''' <summary>
  ''' Unlike the other option check boxes, this one rebuilds at once instead of flagging an idle
  ''' refresh.
  ''' </summary>
  Private Sub ckbShowSingleSuboptions_CheckedChanged(sender As Object, e As EventArgs) Handles ckbShowSingleSubopts.CheckedChanged
    ReloadTecOptHistograms()
  End Sub

#End Region
  
#Region "Specific to Option Histograms"

  ''' <summary>
  ''' CheckedChanged also fires on the radio that becomes unchecked, so each handler acts only when
  ''' its own radio becomes checked.
  ''' </summary>
  Private Sub rbUnweighted_CheckedChanged(sender As Object, e As EventArgs) Handles rbUnweighted.CheckedChanged
    If rbUnweighted.Checked Then
      ViewType = ViewTypeEnum.Unweighted
    End If
  End Sub
  Private Sub rbTimeWeighted_CheckedChanged(sender As Object, e As EventArgs) Handles rbTimeWeighted.CheckedChanged
    If rbTimeWeighted.Checked Then
      ViewType = ViewTypeEnum.TimeWeighted
    End If
  End Sub
  Private Sub rbUnweightedPct_CheckedChanged(sender As Object, e As EventArgs) Handles rbUnweightedPct.CheckedChanged
    If rbUnweightedPct.Checked Then
      ViewType = ViewTypeEnum.UnweightedPercentage
    End If
  End Sub
  Private Sub rbTimeWeightedPct_CheckedChanged(sender As Object, e As EventArgs) Handles rbTimeWeightedPct.CheckedChanged
    If rbTimeWeightedPct.Checked Then
      ViewType = ViewTypeEnum.TimeWeightedPercentage
    End If
  End Sub
  ''' <summary>
  ''' Detaches the handlers while the radio matching _viewType is checked, so setting Checked from
  ''' code does not call back into the ViewType setter. The handlers are then re-attached.
  ''' </summary>
  Private Sub ResetViewRadios()
    RemoveHandler rbUnweighted.CheckedChanged, AddressOf rbUnweighted_CheckedChanged
    RemoveHandler rbTimeWeighted.CheckedChanged, AddressOf rbTimeWeighted_CheckedChanged
    RemoveHandler rbUnweightedPct.CheckedChanged, AddressOf rbUnweightedPct_CheckedChanged
    RemoveHandler rbTimeWeightedPct.CheckedChanged, AddressOf rbTimeWeightedPct_CheckedChanged
    Select Case _viewType
      Case ViewTypeEnum.TimeWeighted
        rbTimeWeighted.Checked = True
      Case ViewTypeEnum.TimeWeightedPercentage
        rbTimeWeightedPct.Checked = True
      Case ViewTypeEnum.Unweighted
        rbUnweighted.Checked = True
      Case ViewTypeEnum.UnweightedPercentage
        rbUnweightedPct.Checked = True
    End Select
    AddHandler rbUnweighted.CheckedChanged, AddressOf rbUnweighted_CheckedChanged
    AddHandler rbTimeWeighted.CheckedChanged, AddressOf rbTimeWeighted_CheckedChanged
    AddHandler rbUnweightedPct.CheckedChanged, AddressOf rbUnweightedPct_CheckedChanged
    AddHandler rbTimeWeightedPct.CheckedChanged, AddressOf rbTimeWeightedPct_CheckedChanged
  End Sub
  ''' <summary>
  ''' Does the same as ResetViewRadios for the data-type radios and _dataType.
  ''' </summary>
  Private Sub ResetDataRadios()
    RemoveHandler rbAllData.CheckedChanged, AddressOf rbAllData_CheckedChanged
    RemoveHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
    RemoveHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
    Select Case _dataType
      Case DataTypeEnum.All
        rbAllData.Checked = True
      Case DataTypeEnum.VisibleOnly
        rbVisOnly.Checked = True
      Case DataTypeEnum.SelectedOnly
        rbSelOnly.Checked = True
    End Select
    AddHandler rbAllData.CheckedChanged, AddressOf rbAllData_CheckedChanged
    AddHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
    AddHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
  End Sub



  Private Sub rbAllData_CheckedChanged(sender As Object, e As EventArgs) Handles rbAllData.CheckedChanged
    If rbAllData.Checked Then
      DataType = DataTypeEnum.All
    End If
  End Sub

  Private Sub rbVisOnly_CheckedChanged(sender As Object, e As EventArgs) Handles rbVisOnly.CheckedChanged
    If rbVisOnly.Checked Then
      DataType = DataTypeEnum.VisibleOnly
    End If
  End Sub

  Private Sub rbSelOnly_CheckedChanged(sender As Object, e As EventArgs) Handles rbSelOnly.CheckedChanged
    If rbSelOnly.Checked Then
      DataType = DataTypeEnum.SelectedOnly
    End If
  End Sub
  ''' <summary>
  ''' Asks the chart on the newly shown tab to recompute its layout, casting to the enterprise chart
  ''' type for the enterprise page and to the structure chart type otherwise.
  ''' </summary>
  Private Sub cdtMain_SelectedTabChanged(sender As System.Object,
                             e As System.EventArgs) Handles cdtMain.SelectedTabChanged
    Dim tpg = cdtMain.SelectedTab
    If tpg Is Nothing Then
      Return
    End If
    Dim child = If(tpg.Controls.Count = 0, Nothing, tpg.Controls(0))
    If child Is Nothing Then
      Return
    End If
    If cdtMain.SelectedTab Is _entHistPage Then
      Dim cr = TryCast(child, ucEnterpriseSuboptFreqChart)
      If cr IsNot Nothing Then
        cr.RefreshLayout()
      End If
    Else
      Dim cr = TryCast(child, ucSuboptFreqChart)
      If cr IsNot Nothing Then
        cr.RefreshLayout()
      End If
    End If

  End Sub
#End Region


#End Region

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(viewMgr As ResultViewManager)
    MyBase.New(viewMgr)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub


#Region "Member variable"

  Private ReadOnly _optionCache As New UIDDictionary(Of TechnologyOption,
      Dictionary(Of SolverRunInfo, TechnologyOption))(10)
  Private ReadOnly _varCache As New UIDDictionary(Of TechnologyVariable,
  Dictionary(Of SolverRunInfo, TechnologyVariable))(10)
  ''' <summary>
  ''' Holds every page this control created, including pages docked outside cdtMain, so the label
  ''' toggle and FindTab can still reach them.
  ''' </summary>
  Private ReadOnly _allPages As New HashSet(Of C1.Win.C1Command.C1DockingTabPage)(20)

  ''' <summary>
  ''' Shared with the child charts through ControlProxy; the alpha value of 60 makes each color
  ''' mostly transparent.
  ''' </summary>
  Private Shared ReadOnly SECT_COLORS() As Color =
{
Color.FromArgb(60, 38, 100, 193), ' Deep Azure
Color.FromArgb(60, 199, 56, 0), ' Rust Orange
Color.FromArgb(60, 70, 177, 194), ' Azure
Color.FromArgb(60, 118, 200, 45), ' Crisp Lime-Green
Color.FromArgb(60, 236, 179, 70), ' Honey Tan
Color.FromArgb(60, 186, 163, 240), ' Lavendar
Color.FromArgb(60, 34, 137, 153), ' Sea Green
Color.FromArgb(60, 250, 117, 80), ' Coral
Color.FromArgb(60, 154, 206, 214), ' Seafoam Blue
Color.FromArgb(60, 30, 84, 92) ' Deep Green
}
  ''' <summary>
  ''' A single proxy shared by every child chart.
  ''' </summary>
  Private ReadOnly _contProx As New ControlProxy(Me)

  ''' <summary>
  ''' Replaced as a whole by ReloadTecOptHistograms and trimmed by the structure-removal handler.
  ''' </summary>
  Private _structPageMap As New UIDDictionary(Of IEntity, C1.Win.C1Command.C1DockingTabPage)(20)

#End Region

End Class
