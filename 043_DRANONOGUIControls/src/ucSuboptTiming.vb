' Shows one timing chart per selected structure (the main system of systems and each selected
' model) as tabs of a docking tab control, plus an enterprise-wide tab that is kept first. Reload
' builds a fresh entity-to-page map on each pass, reusing existing pages by entity, then drops
' pages whose structure is gone, including docking containers they were dragged into. Most option
' controls and view-manager events only set NeedIdleRefresh, while the label checkbox pushes its
' value straight into every chart. Charts read the current options and palette through the nested
' ControlProxy. _allPages, _structPageMap and _entTimePage must be kept in step with the tabs.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Common.Events
Imports Common.Collections
Imports C1.Win.C1Command
Imports Common.Entities
Imports Common.Undoing
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports Common.Exceptions
Imports Common.Databinding

Public Class ucSuboptTiming
	Inherits ucViewManaged

	Private ReadOnly _lastUpgrades As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) = Nothing


#Region "  Fields  "

    ''' <summary>
    ''' Holds every page this control created, including the enterprise page and pages dragged out
    ''' of cdtMain, so the label toggle and FindTab can reach them wherever they are docked; 20 is
    ''' only the initial capacity.
    ''' </summary>
    Private ReadOnly _allPages As New HashSet(Of C1DockingTabPage)(20)
    ''' <summary>
    ''' Maps each charted structure to its page; Reload replaces it wholesale, so it holds only the
    ''' structures charted by the last reload.
    ''' </summary>
    Private _structPageMap As UIDDictionary(Of IEntity, C1DockingTabPage) = New UIDDictionary(Of IEntity, C1DockingTabPage)(20)
    ''' <summary>
    ''' Created on the first ManageEnterpriseView and kept afterwards; ClearContents detaches it but
    ''' does not discard it, so its chart is reused.
    ''' </summary>
    Private _entTimePage As C1DockingTabPage = Nothing
#End Region

    ''' <summary>
    ''' Read by the charts through ControlProxy.DataType; the filter event handlers below only
    ''' request a refresh when the matching mode is active.
    ''' </summary>
    Public Enum DataTypeEnum
        All = 0
        VisibleOnly = 1
        SelectedOnly = 2
    End Enum

    Private _dataType As DataTypeEnum = DataTypeEnum.VisibleOnly
    Public Property DataType() As DataTypeEnum
        Get
            Return _dataType
        End Get
        Set(ByVal value As DataTypeEnum)
            ' Setting the current value again exits here and so requests no refresh.
            If value = _dataType Then Exit Property
            _dataType = value
            NeedIdleRefresh = True
            ' Syncs the radio buttons to the new value without their handlers running again.
            ResetDataRadios()
        End Set
    End Property

    ''' <summary>
    ''' The whole tab set is rebuilt or reused by Reload; no partial refresh exists here.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        Reload()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Requests the first load and shows the default VisibleOnly mode on the radios.
        NeedIdleRefresh = True
        ResetDataRadios()
    End Sub


#Region "  Constructor(s)  "

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        InitializeComponent()
    End Sub

    ''' <summary>Provides an abstraction that keeps the layout of this control separate from the rest of the application</summary>
    Public Class ControlProxy
        Private _chrts As ucSuboptTiming
        Public ReadOnly Property SectionColors() As Color()
            Get
                Return SECT_COLORS
            End Get
        End Property

        Public ReadOnly Property ShowSuboptionLabels() As Boolean
            Get
                Return _chrts.ckbShowSuboptLabs.Checked
            End Get
        End Property

        Public ReadOnly Property ShowImplementationDatesOnly() As Boolean
            Get
                Return _chrts.rbImplDtOnly.Checked
            End Get
        End Property

        Public ReadOnly Property ShowBaselineSuboptions() As Boolean
            Get
                Return _chrts.ckbShowBaselineSubopts.Checked
            End Get
        End Property

        Public ReadOnly Property DataType() As DataTypeEnum
            Get
                Return _chrts._dataType
            End Get
        End Property

        Public Sub New(ByVal chrts As ucSuboptTiming)
            _chrts = chrts
        End Sub
    End Class
#End Region

    Private ReadOnly _contProx As New ControlProxy(Me)

    ''' <summary>
    ''' Alpha 60 of 255 makes each section color translucent; charts get this ten-color palette
    ''' through ControlProxy.SectionColors.
    ''' </summary>
    Private Shared ReadOnly SECT_COLORS As Color() = { _
    Color.FromArgb(60, 38, 100, 193), _
    Color.FromArgb(60, 199, 56, 0), _
    Color.FromArgb(60, 70, 177, 194), _
    Color.FromArgb(60, 118, 200, 45), _
    Color.FromArgb(60, 236, 179, 70), _
    Color.FromArgb(60, 186, 163, 240), _
    Color.FromArgb(60, 34, 137, 153), _
    Color.FromArgb(60, 250, 117, 80), _
    Color.FromArgb(60, 154, 206, 214), _
    Color.FromArgb(60, 30, 84, 92)}

    ''' <summary>
    ''' Does nothing until the base view is configured. Tabs are reused by entity, so a chart keeps
    ''' its page, and any floating position, across reloads.
    ''' </summary>
    Protected Sub Reload()
        If Not IsConfigured Then Return
        cdtMain.SuspendLayout()
        Try
            ' With no time period selected, every tab is removed rather than charting an empty
            ' range.
            If myViewMgr.SelectedTimePeriods.Count = 0 Then
                ClearContents()
                Exit Sub
            End If
            ' Captured before any tab is added, so the initial tab selection runs only when
            ' cdtMain started empty.
            Dim isAdd As Boolean = cdtMain.TabPages.Count = 0
            ' LoadTimingChart fills this map; any structure in the old map but not in this one
            ' loses its page below.
            Dim newStructMap As New UIDDictionary(Of IEntity, C1DockingTabPage)(_structPageMap.Count)
            Dim sos As SystemOfSystems
            Dim mdl As Model
            sos = myViewMgr.MainSystemOfSystems
            If myViewMgr.IsSelected(sos) Then
                LoadTimingChart(sos, sos, sos.SelectedTechnologyOptions, _
                    New MultiSameSOSUpgradeMapProviderExtractor(sos), _
                    newStructMap)
            End If
            For Each mdl In sos.SelectedModels
                If myViewMgr.IsSelected(mdl) Then
                    LoadTimingChart(mdl, mdl, mdl.SelectedLocalTechnologyOptions, _
                        New MultiSameModelUpgradeMapProviderExtractor(mdl), _
                        newStructMap)
                End If
            Next

            ' Pruning: each page of a structure no longer charted leaves _allPages and whichever
            ' docking tab holds it, which may be a floating one rather than cdtMain.
            For Each pagePair As KeyValuePair(Of IEntity, C1DockingTabPage) In _structPageMap
                If newStructMap.ContainsKey(pagePair.Key) Then Continue For
                _allPages.Remove(pagePair.Value)
                Dim dt As C1DockingTab = TryCast(DirectCast(pagePair.Value, Control).Parent, C1DockingTab)
                If dt Is Nothing Then Continue For

                dt.TabPages.Remove(pagePair.Value)
                ' cdtMain itself is never removed, even when empty; only other docking tabs
                ' emptied here are taken out of their parent.
                If dt Is cdtMain Then Continue For
                If dt.TabPages.Count = 0 Then
                    If dt.Parent IsNot Nothing Then
                        dt.Parent.Controls.Remove(dt)
                    End If
                End If
            Next
            ' Runs after pruning so the enterprise page ends at index 0 of the remaining tabs.
            ManageEnterpriseView()

            ' Swapped in only after the loop, since the loop walks the old map.
            _structPageMap = newStructMap

            If isAdd Then
                ManageInitialTabSelection()
            End If
		Finally
			' Runs on the early exit for no time periods as well.
			cdtMain.ResumeLayout()
		End Try
    End Sub

    ''' <summary>
    ''' Reuses the enterprise chart if its page already holds one and refreshes it, otherwise builds
    ''' one. It then moves the page to index 0 of cdtMain and restores the previously selected tab,
    ''' which the remove and insert could change. An index of 0 needs no move.
    ''' </summary>
    Private Sub ManageEnterpriseView()
        Dim timeChart As ucEnterpriseSuboptTimingChart = Nothing
        If _entTimePage Is Nothing Then
            _entTimePage = New C1DockingTabPage()
        Else
            For Each ctrl As Object In _entTimePage.Controls
                timeChart = TryCast(ctrl, ucEnterpriseSuboptTimingChart)
                If timeChart IsNot Nothing Then Exit For
            Next
        End If
        If timeChart Is Nothing Then
            timeChart = New ucEnterpriseSuboptTimingChart(myViewMgr, _contProx)
            _entTimePage.Controls.Add(timeChart)
            _entTimePage.Text = "Enterprise View"
        Else
            timeChart.RefreshContents()
        End If

        If Not _allPages.Contains(_entTimePage) Then _allPages.Add(_entTimePage)

        With cdtMain.TabPages
            Dim indx As Integer = .IndexOf(_entTimePage)
            Dim selPg As C1DockingTabPage = cdtMain.SelectedTab
            If indx >= 1 Then
                .RemoveAt(indx)
                .Insert(0, _entTimePage)
                cdtMain.SelectedTab = selPg
            ElseIf indx < 0 Then
                .Insert(0, _entTimePage)
                cdtMain.SelectedTab = selPg
            End If
        End With
        cdtMain.Visible = True
    End Sub

    ''' <summary>
    ''' With more than two tabs the enterprise tab is selected. With exactly two (enterprise plus
    ''' one structure), the other tab is chosen: indx Xor 1 turns 0 into 1, so with the enterprise
    ''' page at 0 the structure tab at 1 is selected. With one tab or none the selection is left
    ''' alone.
    ''' </summary>
    Private Sub ManageInitialTabSelection()
        With cdtMain.TabPages
            If .Count > 2 Then
                Dim indx As Integer = .IndexOf(_entTimePage)
                If indx >= 0 Then cdtMain.SelectedIndex = indx
            ElseIf .Count = 2 Then
                Dim indx As Integer = .IndexOf(_entTimePage)
                If indx >= 0 Then cdtMain.SelectedIndex = indx Xor 1
            End If
        End With
    End Sub

    ''' <summary>
    ''' The handlers are detached while Checked is set so the programmatic change does not run them
    ''' again to rewrite _dataType and request another refresh.
    ''' </summary>
    Private Sub ResetDataRadios()
        RemoveHandler rbAllData.CheckedChanged, AddressOf rbAllData_CheckedChanged
        RemoveHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
        RemoveHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
        Select Case Me._dataType
            Case Is = DataTypeEnum.All
                rbAllData.Checked = True
            Case Is = DataTypeEnum.VisibleOnly
                rbVisOnly.Checked = True
            Case Is = DataTypeEnum.SelectedOnly
                rbSelOnly.Checked = True
        End Select
        AddHandler rbAllData.CheckedChanged, AddressOf rbAllData_CheckedChanged
        AddHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
        AddHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
    End Sub

    Private Sub ClearContents()
        cdtMain.TabPages.Clear()
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    ''' <summary>
    ''' Structures with no technology options get no entry in newStructMap, so Reload prunes their
    ''' page. An existing page is assumed to hold its chart as Controls(0). The extractor argument
    ''' is accepted but not passed on here.
    ''' </summary>
    Private Sub LoadTimingChart(Of TecOptT As TechnologyOption)(ByVal forStruct As IEntity, ByVal tfp As ITimeframeProvider, ByVal tecOpts As IReadOnlyCollection(Of TecOptT), _
                        ByVal extractor As IUpgradeMapProviderExtractor, _
                        ByVal newStructMap As Dictionary(Of IEntity, C1DockingTabPage))
        If tecOpts.Count = 0 Then Exit Sub
        Dim newTab As C1DockingTabPage = Nothing
        Dim chrt As ucSuboptTimingChart = Nothing
        If Not _structPageMap.TryGetValue(forStruct, newTab) Then
            newTab = New C1DockingTabPage()
            _allPages.Add(newTab)
            cdtMain.TabPages.Add(newTab)
            cdtMain.Visible = True
            chrt = New ucSuboptTimingChart(myViewMgr, _contProx)
            newTab.Controls.Add(chrt)
        Else
            chrt = TryCast(newTab.Controls(0), ucSuboptTimingChart)
        End If
        ' Tab text is rewritten on every reload, so it follows changes to the entity's type or ID.
        newTab.Text = Global.Common.Util.UtilFuncs.FirstCharUpper(forStruct.GetTypeAndIDString())
        ' FindTab locates pages through this Tag; the enterprise page has none.
        newTab.Tag = forStruct
        chrt.Tag = forStruct
        ' Recording the page here is what keeps it from being pruned in Reload.
        newStructMap(forStruct) = newTab
        chrt.RefreshContents(New CollectionBaseView(Of TecOptT, TechnologyOption)(tecOpts))
    End Sub

    ''' <summary>
    ''' Switching between implementation dates only and all data changes what the charts draw, so a
    ''' refresh is requested.
    ''' </summary>
    Private Sub rbDisp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbImplDtOnly.CheckedChanged, rbDispAllDat.CheckedChanged
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' This and the two handlers below set _dataType from the radio; ControlProxy then hands that
    ''' mode to the charts on the next refresh.
    ''' </summary>
    Private Sub rbAllData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAllData.CheckedChanged
        _dataType = DataTypeEnum.All
        NeedIdleRefresh = True
    End Sub

    Private Sub rbVisOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVisOnly.CheckedChanged
        _dataType = DataTypeEnum.VisibleOnly
        NeedIdleRefresh = True
    End Sub


    Private Sub rbSelOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelOnly.CheckedChanged
        _dataType = DataTypeEnum.SelectedOnly
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Applied directly to the first control of every page, enterprise or per-structure and docked
    ''' anywhere, with no reload.
    ''' </summary>
    Private Sub ckbShowSuboptLabs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowSuboptLabs.CheckedChanged
        Dim entTmLn As ucEnterpriseSuboptTimingChart = Nothing
        Dim timeLn As ucSuboptTimingChart = Nothing
        For Each pg As C1DockingTabPage In _allPages
            If pg.Controls.Count = 0 Then
                Continue For
            End If
            entTmLn = TryCast(pg.Controls(0), ucEnterpriseSuboptTimingChart)
            If entTmLn IsNot Nothing Then
                entTmLn.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
            Else
                timeLn = TryCast(pg.Controls(0), ucSuboptTimingChart)
                If timeLn IsNot Nothing Then
                    timeLn.ShowSuboptionLabels = ckbShowSuboptLabs.Checked
                End If
            End If
        Next
    End Sub

    Private Sub ckbShowBaselineSubopts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowBaselineSubopts.CheckedChanged
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectedRunInfos(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedVisibilityFilters(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedVisibilityFilter, myViewMgr.RemovedVisibilityFilter
        ' Visibility filters only affect what is charted in visible-only mode.
        If rbVisOnly.Checked Then NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectionFilters(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedSelectionFilter, myViewMgr.RemovedSelectionFilter
        ' Selection filters only affect what is charted in selected-only mode.
        If rbSelOnly.Checked Then NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectedTimePeriods(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod, myViewMgr.RemovedSelectedTimePeriod
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Forces ccdMain to Fill whenever its docking changes; the handler is detached first because
    ''' setting Dock raises DockChanged again.
    ''' </summary>
    Private Sub ccdMain_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ccdMain.DockChanged
        RemoveHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
        ccdMain.Dock = DockStyle.Fill
        AddHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
    End Sub

    ''' <summary>
    ''' Additions wait for the next reload to build a page, while removals below are handled at
    ''' once.
    ''' </summary>
    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.AddedSelectedStructure
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Removes the page of a deselected structure at once and updates the bookkeeping and the
    ''' enterprise tab. The hosting form and floating state are read first, because detaching the
    ''' page changes its parent and top-level control.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.RemovedSelectedStructure

        Dim pg As C1DockingTabPage = FindTab(args.Item)
        If pg Is Nothing Then Return

        Dim fctParent As Form = TryCast(DirectCast(pg, Control).TopLevelControl, Form)
        Dim dctNavbar As C1DockingTab = TryCast(DirectCast(pg, Control).Parent, C1DockingTab)

        Dim wasFloat As Boolean = False
        If dctNavbar IsNot Nothing Then
            wasFloat = dctNavbar.Floating
            dctNavbar.TabPages.Remove(pg)
            ' An emptied docking tab other than cdtMain is taken out of its parent.
            If dctNavbar.TabPages.Count = 0 AndAlso dctNavbar.Parent IsNot Nothing AndAlso dctNavbar IsNot cdtMain Then dctNavbar.Parent.Controls.Remove(dctNavbar)
        End If

        _structPageMap.Remove(args.Item)
        _allPages.Remove(pg)

        ManageEnterpriseView()

        ' When the page was floating, cdtMain is put back into ccdMain if it is the form's only
        ' control, and a form left with no controls is closed.
        If fctParent IsNot Nothing AndAlso wasFloat Then
            If fctParent.Controls.Count = 1 AndAlso fctParent.Controls(0) Is cdtMain Then
                ccdMain.Controls.Add(cdtMain)
            End If
            If fctParent IsNot Nothing AndAlso fctParent.Controls.Count = 0 Then
                fctParent.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches on NonGUIDEquals rather than the map's key, so an entity equal apart from its GUID
    ''' still finds its page. Pages without a Tag, such as the enterprise page, are skipped, and a
    ''' Tag that is not an IEntity ends the search with Nothing.
    ''' </summary>
    Private Function FindTab(ByVal ofStruct As IEntity) As C1DockingTabPage
        Dim struct As IEntity

        For Each pg As C1DockingTabPage In _allPages
            If pg.Tag Is Nothing Then Continue For
            struct = TryCast(pg.Tag, IEntity)
            If struct Is Nothing Then Return Nothing
            If ofStruct.NonGUIDEquals(struct) Then Return pg
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Redoes the layout of the chart on the newly selected tab, choosing the enterprise or
    ''' structure chart type by page.
    ''' </summary>
    Private Sub cdtMain_SelectedTabChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cdtMain.SelectedTabChanged
        Dim pg As C1DockingTabPage = cdtMain.SelectedTab
        If pg Is Nothing Then Exit Sub
        Dim ctrl As Control = If(pg.Controls.Count = 0, Nothing, pg.Controls(0))
        If ctrl Is Nothing Then Exit Sub
        If cdtMain.SelectedTab Is _entTimePage Then
            Dim entTmLn As ucEnterpriseSuboptTimingChart = TryCast(ctrl, ucEnterpriseSuboptTimingChart)
            If entTmLn IsNot Nothing Then entTmLn.RefreshLayout()
        Else
            Dim timeLn As ucSuboptTimingChart = TryCast(ctrl, ucSuboptTimingChart)
            If timeLn IsNot Nothing Then timeLn.RefreshLayout()
        End If
    End Sub
End Class
