' Builds a set of docked tab pages, one for the main system of systems and one for each selected
' model that has selected technology options. Each page holds a row of group boxes, one per
' technology option, and each group box holds check boxes, one per usable suboption. Unchecking a
' box adds a hiding suboption filter to the shared ResultViewManager and checking it removes that
' filter; hovering over a checked box adds a highlight filter, and leaving the box removes it.
' View-manager events flow back the other way: they either request a rebuild through
' NeedIdleRefresh, or resync one box's checked state and colour while text and colour refreshes
' wait for the idle pass. Focus and enter handlers on every child control keep the selected tab's
' scroll position when a box takes focus.
Imports C1.Win.C1Command
Imports C1.Win.C1SuperTooltip
Imports Common.Entities
Imports Common.Events

Public Class ucSuboptFilterChecks
    Inherits ucViewManaged
#Region " SpecificSuboptionFilter "
    ''' <summary>
    ''' Because this subclass is private and nested, FindFilter's TryCast matches only filters this
    ''' control created. Other filters in the view manager are never tied to a check box.
    ''' </summary>
    Private Class SpecificSuboptionFilter
        Inherits ResultViewManager.SpecificSuboptionSelRangeFilter
        ''' <summary>
        ''' Passes everything to the base filter. The call sites pass True for hover highlight
        ''' filters and False for the filters that hide solutions when a box is unchecked.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal subOpt As TechnologySuboption, ByVal viewMgr As ResultViewManager, ByVal umExtract As IUpgradeMapProviderExtractor, ByVal desc As String, ByVal trueIfPresent As Boolean)
            MyBase.New(name, subOpt, viewMgr, umExtract, desc, trueIfPresent)
        End Sub
    End Class
#End Region
#Region " Data Members "
    ''' <summary>
    ''' Set by the visibility-filter events and consumed by OnApplicationIdle, so several filter
    ''' changes in a row cost a single text and colour pass.
    ''' </summary>
    Private _needsCBTextUpdate As Boolean = False
    ''' <summary>
    ''' Cached delegate that anyChild_Enter posts through BeginInvoke to restore a panel's scroll
    ''' position later.
    ''' </summary>
    Private ReadOnly _posDel As New Action(Of ScrollableControl, Point)(AddressOf ResetAutoScrollPosition)
    ''' <summary>
    ''' Holds a boxed Point taken at the last LostFocus, or Nothing when no position is waiting to
    ''' be restored.
    ''' </summary>
    Private _lostFocPt As Object = Nothing
    ''' <summary>
    ''' Maps a searched option, then a solver run, to the matching base option that FindOption found
    ''' in that run's upgrade map. Only successful matches are stored.
    ''' </summary>
    Private ReadOnly _optionCache As New Common.Databinding.UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))(10)
    ''' <summary>
    ''' Every tab page this control has created and not yet dropped. FindCheckBox, FindTab and the
    ''' idle update passes walk this set.
    ''' </summary>
    Private ReadOnly _allPages As New Common.Collections.HashSet(Of C1DockingTabPage)(20)
    ''' <summary>
    ''' Structure-to-page map from the last reload. ReloadCheckBoxes replaces it with a freshly
    ''' built map each time.
    ''' </summary>
    Private _structPageMap As New Common.Databinding.UIDDictionary(Of IEntity, C1DockingTabPage)(20)
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)

        InitializeComponent()
    End Sub 'New
    ''' <summary>
    ''' Rebuilds every page from the current selection. Pages for structures that are still selected
    ''' are reused and refilled, while pages whose structure produced no entry this time are
    ''' removed. With no selected time periods or no current solutions, everything is cleared
    ''' instead.
    ''' </summary>
    Public Sub ReloadCheckBoxes()
        cdtMain.SuspendLayout()
        Try
            ' An early Return inside the Try still runs the Finally block, so ResumeLayout always
            ' pairs with the SuspendLayout above.
            If myViewMgr Is Nothing Then Return
            If myViewMgr.SelectedTimePeriods.Count = 0 Then
                ClearContents()
                Return
            End If
            Dim numSols As Integer = myViewMgr.NumCurrentSolutions
            If numSols = 0 Then
                ClearContents()
                Return
            End If

            ' LoadControls adds an entry only for structures that have at least one selected
            ' option. A structure with none therefore loses its page in the removal loop below.
            Dim newStructPageMap As New Common.Databinding.UIDDictionary(Of IEntity, C1DockingTabPage)(_structPageMap.Count)

            Dim sos = myViewMgr.MainSystemOfSystems
            ' The extractor kind must match the structure kind. GetMapExtractor makes the same
            ' choice later from a page's Tag, so counts at load time and at idle time use the same
            ' upgrade maps.
            If myViewMgr.IsSelected(sos) Then
                LoadControls(sos, sos.SelectedTechnologyOptions, New MultiSameSOSUpgradeMapProviderExtractor(sos), newStructPageMap)
            End If
            For Each subsystem In sos.SelectedModels
                If myViewMgr.IsSelected(subsystem) Then
                    LoadControls(subsystem, subsystem.SelectedLocalTechnologyOptions, New MultiSameModelUpgradeMapProviderExtractor(subsystem), newStructPageMap)
                End If
            Next

            ' first, remove dead pages
            For Each kvp As KeyValuePair(Of IEntity, C1DockingTabPage) In _structPageMap
                ' Any structure that was on a page before but was not reloaded this time is
                ' dropped from _allPages and from whichever docking tab holds its page.
                If Not newStructPageMap.ContainsKey(kvp.Key) Then
                    _allPages.Remove(kvp.Value)
                    Dim dt As C1DockingTab = TryCast(kvp.Value.Parent, C1DockingTab)
                    If (dt IsNot Nothing) Then
                        dt.TabPages.Remove(kvp.Value)
                        ' cdtMain is kept even when it is empty. Any other docking tab left with
                        ' no pages is taken off its parent.
                        If Not (dt Is cdtMain) Then
                            If (dt.TabPages.Count = 0) AndAlso (dt.Parent IsNot Nothing) Then dt.Parent.Controls.Remove(dt)
                        End If
                    End If
                End If
            Next
            ' The swap happens only after the loop, so the old map is not replaced while it is
            ' being enumerated.
            _structPageMap = newStructPageMap
        Finally
            cdtMain.ResumeLayout()
        End Try
    End Sub
    Public Overrides Sub RefreshContents()
        ReloadCheckBoxes()
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Flags the content for an idle-time rebuild instead of building the pages during load.
        NeedIdleRefresh = True

        ' Hooks the scroll-preserving focus handlers on the controls that exist now. Pages added
        ' later get their handlers at the end of LoadControls.
        AddChildControlHandlers(ccdControls)
        AddChildControlHandlers(cdtMain)
    End Sub
#Region " Properties "
    ''' <summary>
    ''' Backed by a menu check item. When it is off, options with at most one usable or used
    ''' suboption are skipped in LoadControls. Toggling it triggers a rebuild.
    ''' </summary>
    Protected Property ShowSingles() As Boolean
        Get
            Return ckbItemShowSingAltPSFilters.Checked
        End Get
        Set(ByVal value As Boolean)
            ckbItemShowSingAltPSFilters.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by a menu check item. When it is off, suboptions used by no current solution get no
    ''' check box.
    ''' </summary>
    Protected Property ShowUnused() As Boolean
        Get
            Return ckbItemShowUnusedAlternatives.Checked
        End Get
        Set(ByVal value As Boolean)
            ckbItemShowUnusedAlternatives.Checked = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' A value of -1 for uses or numSols means compute it: uses is counted over visible solutions
    ''' only, and numSols is the visible-solution count. For example, suboption "A" used by 3 of 8
    ''' visible solutions becomes "A (3/8)". SetBackColor looks for "(0/" in this text, so the text
    ''' must be set before the colour.
    ''' </summary>
    Protected Overridable Sub UpdateCheckboxText(ByVal ckb As CheckBox, ByVal extractor As IUpgradeMapProviderExtractor, _
                                                 Optional ByVal uses As Integer = -1, Optional ByVal numSols As Integer = -1)
        Dim cbo As TechnologySuboption = DirectCast(ckb.Tag, TechnologySuboption)
        If uses = -1 Then uses = CountUses(cbo, extractor, True)
        If numSols = -1 Then numSols = myViewMgr.NumVisibleSolutions
        ckb.Text = cbo.StringID & " (" & uses & "/" & numSols & ")"
        ' The 45 pixels leave room for the check glyph and padding. The group box only ever widens
        ' here and is never shrunk.
        Dim desiredWidth As Integer = TextRenderer.MeasureText(ckb.Text, ckb.Font).Width + 45
        ' GroupBox assumes the check box has already been added to the inner panel of its group
        ' box.
        Dim gb As GroupBox = GroupBox(ckb)
        If gb.Width < desiredWidth Then gb.Width = desiredWidth
    End Sub
    Protected Overrides Sub OnApplicationIdle()
        ' This is read before the base call, so it sees NeedIdleRefresh as it was on entry. While
        ' a refresh is pending, the separate text and colour pass is skipped.
        _needsCBTextUpdate = _needsCBTextUpdate AndAlso Not (NeedIdleRefresh)
        MyBase.OnApplicationIdle()
        If _needsCBTextUpdate Then
            ' Text comes first because the grey colour rule reads the "(0/" count from the text.
            UpdateAllCheckboxText()
            UpdateAllCheckboxBackColors()
            _needsCBTextUpdate = False
        End If
    End Sub

    ''' <summary>
    ''' Generic over the option type so one routine accepts both the system-of-systems and the model
    ''' option collections. A reused page keeps its first control as the content panel. Handlers are
    ''' detached before the contents are cleared and reattached at the end, so repeated reloads do
    ''' not stack duplicate subscriptions.
    ''' </summary>
    Private Sub LoadControls(Of TecOptT As TechnologyOption)(ByVal forStruct As IEntity, ByVal tecOpts As Common.Collections.IReadOnlyCollection(Of TecOptT), ByVal extractor As IUpgradeMapProviderExtractor, ByVal newStructMap As Common.Collections.Dictionary(Of IEntity, C1DockingTabPage))
        If tecOpts.Count = 0 Then Return

        Dim ctp As C1DockingTabPage = Nothing
        Dim p As Panel = Nothing ' to contain the CheckBoxes and GroupBoxes
        ' A new page gets a fill-docked, auto-scrolling panel as its only child. The other
        ' routines reach this panel as Controls(0).
        If Not _structPageMap.TryGetValue(forStruct, ctp) Then
            ctp = New C1DockingTabPage
            _allPages.Add(ctp)
            AddHandler ctp.Disposed, AddressOf tabPage_Disposed
            cdtMain.TabPages.Add(ctp)
            cdtMain.Visible = True
            p = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            ctp.Controls.Add(p)
        Else
            p = TryCast(ctp.Controls(0), Panel)
            RemoveChildControlHandlers(ctp)
        End If

        For Each ctrl As Control In p.Controls
            RemoveChildControlHandlers(ctrl)
        Next
        ' Controls.Clear detaches the old group boxes and check boxes without disposing them.
        p.Controls.Clear()
        ctp.Text = Common.Util.UtilFuncs.FirstCharUpper(forStruct.GetTypeAndIDString)
        ctp.Tag = forStruct
        ' Recording the page in the new map is what keeps it alive through the removal loop in
        ' ReloadCheckBoxes.
        newStructMap(forStruct) = ctp

        Dim numSols As Integer = myViewMgr.NumCurrentSolutions
        Dim numVisSols As Integer = myViewMgr.NumVisibleSolutions
        For Each topt As TecOptT In tecOpts
            Dim usable As Integer = CountUsableSuboptions(topt)
            ' With ShowSingles off, an option with at most one usable suboption offers nothing to
            ' filter on, so it is skipped.
            If Not ShowSingles AndAlso usable <= 1 Then Continue For
            ' A threshold of 2 lets the count stop early. For example, with five usable suboptions
            ' where the first two are used, it returns 2 after two checks and the option is shown.
            If Not ShowSingles AndAlso CountUsedSuboptions(topt, extractor, False, 2) <= 1 Then Continue For

            Dim gb As New GroupBox
            gb.Text = topt.StringID
            gb.Dock = DockStyle.Left
            gb.Tag = topt
            Dim dynGB As GroupBox = gb 'borrow a ref for readonlies
            p.Controls.Add(dynGB)
            ' Docking lays out controls from the back of the z-order. Bringing each new
            ' left-docked group to the front places it to the right of the earlier ones, so the
            ' groups read left to right in option order.
            dynGB.BringToFront() ' fill the next size in, if possible
            Dim innerPanel As New Panel With {.AutoScroll = True, .Dock = DockStyle.Fill}
            dynGB.Controls.Add(innerPanel)
            ' The width starts at the title width plus 20, with a minimum of 10.
            ' UpdateCheckboxText widens it further as boxes are added.
            dynGB.Width = Math.Max(10, TextRenderer.MeasureText(dynGB.Text, dynGB.Font).Width + 20)
            For Each ssOpt As TechnologySuboption In topt.SelectedSuboptions
                If Not IsUsable(ssOpt) Then Continue For
                ' When only one suboption is usable, every current solution is taken to use it and
                ' the count is skipped. For example, usable = 1 with 12 current solutions gives
                ' 12.
                Dim usesInGroup As Integer = If(usable = 1, numSols, CountUses(ssOpt, extractor))
                If Not ShowUnused AndAlso usesInGroup = 0 Then Continue For
                ' only show the total number that is a STRICT subset of the
                ' total visible. If the total visible is all of them, just allow
                ' the filter to sit unused.
                Dim visUses As Integer = If(usable = 1, numVisSols, CountUses(ssOpt, extractor, True))
                ' Each box carries its suboption in Tag. FindCheckBox, the event handlers and
                ' SetBackColor all rely on this.
                Dim ckb As New CheckBox
                ckb.Dock = DockStyle.Top
                ckb.Tag = ssOpt
                With ckb
                    Dim filterToUnsee As ResultViewManager.ISolutionFilter = FindVisibilityFilter(ssOpt)
                    Dim filterToSee As ResultViewManager.ISolutionFilter = FindHighlightFilter(ssOpt)
                    ' A box is checked exactly when no visibility filter is hiding its suboption.
                    .Checked = filterToUnsee Is Nothing
                    toolTip.SetToolTip(ckb, Common.Util.UtilFuncs.HTMLify(ssOpt.Notes, True))
                    ' A box is enabled only when filtering would separate solutions, meaning some
                    ' but not all of the current count use the suboption. For example, 3 of 10 is
                    ' enabled, while 0 or 10 of 10 is disabled. A box that already has a filter
                    ' stays enabled so the filter can still be cleared.
                    .Enabled = ((visUses > 0) AndAlso (visUses < numSols)) OrElse (filterToUnsee IsNot Nothing)
                    SetBackColor(ckb, filterToSee, filterToUnsee)
                    innerPanel.Controls.Add(ckb)
                    ' The box is added to the inner panel before this call because
                    ' UpdateCheckboxText reaches the group box through Parent.Parent.
                    UpdateCheckboxText(ckb, extractor, visUses, numVisSols)
                    ' The handlers are attached only after Checked has been set, so setting the
                    ' initial state does not add or remove filters.
                    AddHandler .CheckedChanged, AddressOf subOptCheck_CheckedChanged
                    AddHandler .MouseHover, AddressOf subOptCheck_MouseHover
                    AddHandler .MouseLeave, AddressOf subOptCheck_MouseLeave
                End With
            Next
        Next
        ' Walks the whole page, including the new group boxes and check boxes, to attach the
        ' scroll-preserving focus handlers.
        AddChildControlHandlers(ctp)
    End Sub

    ''' <summary>
    ''' Recursive, so every descendant gets the same three handlers. It is paired with
    ''' RemoveChildControlHandlers to avoid duplicates.
    ''' </summary>
    Private Sub AddChildControlHandlers(ByVal child As Control)
        AddHandler child.Enter, AddressOf anyChild_Enter
        AddHandler child.GotFocus, AddressOf anyChild_GotFocus
        AddHandler child.LostFocus, AddressOf anyChild_LostFocus
        For Each grandChild As Control In child.Controls
            AddChildControlHandlers(grandChild)
        Next
    End Sub
    Private Sub RemoveChildControlHandlers(ByVal child As Control)
        RemoveHandler child.Enter, AddressOf anyChild_Enter
        RemoveHandler child.GotFocus, AddressOf anyChild_GotFocus
        RemoveHandler child.LostFocus, AddressOf anyChild_LostFocus
        For Each grandChild As Control In child.Controls
            RemoveChildControlHandlers(grandChild)
        Next
    End Sub
    ''' <summary>
    ''' Handlers are removed before the pages are cleared. Clearing the map makes the next reload
    ''' create fresh pages.
    ''' </summary>
    Private Sub ClearContents()
        RemoveChildControlHandlers(cdtMain)
        cdtMain.TabPages.Clear()
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    ''' <summary>
    ''' Relies on the layout built in LoadControls: check box, then inner panel, then group box.
    ''' CType throws if a box sits anywhere else.
    ''' </summary>
    Private Function GroupBox(ByVal ofCkb As CheckBox) As GroupBox
        ' actually parent is a panel.
        Return CType(ofCkb.Parent.Parent, GroupBox)
    End Function
    ''' <summary>
    ''' Counts the selected suboptions that pass IsUsable. The result is 0 when none do.
    ''' </summary>
    Private Function CountUsableSuboptions(ByVal tecOpt As TechnologyOption) As Integer
        Dim count As Integer = 0

        For Each ss As TechnologySuboption In tecOpt.SelectedSuboptions
            If IsUsable(ss) Then count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' A suboption is usable when it is selected and has a nonzero usability probability at the
    ''' start date of at least one selected time period. With no selected periods it is not usable.
    ''' </summary>
    Private Function IsUsable(ByVal subOpt As TechnologySuboption) As Boolean
        If Not subOpt.IsSelected Then Return False
        ' First see if the suboption is usable (has a selected time range)
        For Each trng As DateRange In myViewMgr.SelectedTimePeriods
            If subOpt.UsabilityProbability(trng.Lower) > 0 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Counts usable suboptions that at least one solution uses. The threshold lets callers stop
    ''' once the count reaches it, as LoadControls does with 2.
    ''' </summary>
    Private Function CountUsedSuboptions(ByVal tecOpt As TechnologyOption, ByVal extractor As IUpgradeMapProviderExtractor, Optional ByVal visibleOnly As Boolean = False, Optional ByVal threshold As Integer = Integer.MaxValue) As Integer
        Dim used As Integer = 0
        For Each ss As TechnologySuboption In tecOpt.SelectedSuboptions
            If Not IsUsable(ss) Then Continue For

            ' now, check if the suboption is "used"

            ' if any of the selected (and maybe visible) solutions for our configs use this option, then we
            ' are "used" in those solutions.
            Dim usedBySomeSol As Boolean = CountUses(ss, extractor, visibleOnly, 1) >= 1
            If usedBySomeSol Then
                used += 1
                If used >= threshold Then Return used
            End If
        Next
        Return used
    End Function
    ''' <summary>
    ''' Counts configurations, across the current or visible solver runs, that use subOpt in at
    ''' least one selected time period. Each run's option is first mapped to that run's base option
    ''' through the first configuration's upgrade map. Runs with no configurations or no match are
    ''' skipped. For example, a run with three configurations where two pick subOpt in some period
    ''' adds 2.
    ''' </summary>
    Private Function CountUses(ByVal subOpt As TechnologySuboption, ByVal extractor As IUpgradeMapProviderExtractor, Optional ByVal visibleOnly As Boolean = False, Optional ByVal threshold As Integer = Integer.MaxValue) As Integer
        Dim selCache As Common.Databinding.IListWithUndo(Of DateRange) = myViewMgr.SelectedTimePeriods
        If selCache.Count = 0 Then Return 0
        Dim inOpt As TechnologyOption = subOpt.Option
        Dim used As Integer = 0
        Dim solsToUse As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)) = If(visibleOnly, myViewMgr.AllCurrentVisibleViewSolutions, myViewMgr.AllCurrentViewSolutions)
        For Each kvp As KeyValuePair(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)) In solsToUse
            ' Only the first configuration is used to find the run's base option. FindOption then
            ' caches that match per run.
            Dim toOpt As TechnologyOption = If(kvp.Value.Count = 0, Nothing, FindOption(inOpt, kvp.Key, extractor.UpgradeMapProvider(kvp.Value.First)))
            If toOpt Is Nothing Then Continue For
            For Each firstConfig As SOSUpgradeConfiguration In kvp.Value
                Dim ump As IUpgradeMapProvider = extractor.UpgradeMapProvider(firstConfig)
                ' Each configuration's own base upgrade map gives the suboption it picks for toOpt
                ' at each date.
                Dim toDict As IReadOnlyDateRangeMap(Of TechnologySuboption) = ump.GetBaseUpgradeMap(toOpt)
                For Each trng As DateRange In selCache
                    Dim subInSol As TechnologySuboption = Nothing
                    ' A period with no entry at its start date contributes nothing for this
                    ' configuration.
                    If Not toDict.TryGetValue(trng.Lower, subInSol) Then
                        Continue For
                    End If
                    If subInSol.NonGUIDEquals(subOpt) Then
                        used += 1
                        If used >= threshold Then Return used
                        ' Leaves only the time-period loop, so each configuration counts at most
                        ' once before the next one is checked.
                        Exit For
                    End If

                Next
            Next
        Next
        Return used
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no map provider, without touching the cache. A hit returns the
    ''' cached base option. Otherwise it scans the provider's base options for one equal by
    ''' NonGUIDEquals and caches that one. A failed search is not cached and is repeated on later
    ''' calls.
    ''' </summary>
    Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal ump As IUpgradeMapProvider) As TechnologyOption
        If ump Is Nothing Then Return Nothing
        Dim underMap As Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
        If Not _optionCache.TryGetValue(searchOpt, underMap) Then
            underMap = New Common.Databinding.UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
            _optionCache.Add(searchOpt, underMap)
        End If
        Dim asSearched As TechnologyOption = Nothing
        If underMap.TryGetValue(sri, asSearched) Then
            Return asSearched
        End If

        For Each base As TechnologyOption In ump.GetAllBaseOptions
            If base.NonGUIDEquals(searchOpt) Then
                underMap.Add(sri, base)
                Return base
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only checked boxes are highlighted, and only when hover highlighting is turned on. The added
    ''' filter marks solutions that use this suboption (trueIfPresent True). subOptCheck_MouseLeave
    ''' removes it again.
    ''' </summary>
    Private Sub subOptCheck_MouseHover(ByVal sender As Object, ByVal args As System.EventArgs)
        If Not ckbHiliteOnHover.Checked Then Return

        Dim ckb As CheckBox = DirectCast(sender, CheckBox)
        If Not ckb.Checked Then Return
        Dim subOpt As TechnologySuboption = DirectCast(ckb.Tag, TechnologySuboption)
        Dim ssFilter As New SpecificSuboptionFilter("Solutions that use " & subOpt.GetTypeAndIDString & " of " & subOpt.Option.Owner.GetTypeAndIDString & " in any selected time period.", subOpt, myViewMgr, GetMapExtractor(ckb), "", True)
        myViewMgr.HighlightFilters.Add(ssFilter)
    End Sub
    ''' <summary>
    ''' Rebuilds the extractor from the owning page's structure, testing Model before
    ''' SystemOfSystems. This mirrors the choice made in ReloadCheckBoxes. It returns Nothing for a
    ''' control outside any page or for another structure type.
    ''' </summary>
    Private Function GetMapExtractor(ByVal forCont As Control) As IUpgradeMapProviderExtractor
        Dim struct As IEntity = GetStructure(forCont)
        If struct Is Nothing Then Return Nothing
        Dim m As Model = TryCast(struct, Model)
        If m IsNot Nothing Then Return New MultiSameModelUpgradeMapProviderExtractor(m)
        Dim sos As SystemOfSystems = TryCast(struct, SystemOfSystems)
        If sos IsNot Nothing Then Return New MultiSameSOSUpgradeMapProviderExtractor(sos)
        Return Nothing
    End Function
    ''' <summary>
    ''' Walks up the Parent chain recursively until it reaches a docking tab page, or returns
    ''' Nothing when it runs out of parents.
    ''' </summary>
    Private Function GetParentTab(ByVal ofCont As Control) As C1DockingTabPage
        If ofCont Is Nothing Then Return Nothing
        Dim ctp As C1DockingTabPage = TryCast(ofCont, C1DockingTabPage)
        If ctp IsNot Nothing Then Return ctp
        Return GetParentTab(ofCont.Parent)
    End Function
    ''' <summary>
    ''' The Tag is cast to the Entity class, so a Tag of any other type yields Nothing.
    ''' </summary>
    Private Function GetStructure(ByVal forCont As Control) As IEntity
        Dim ctp As C1DockingTabPage = GetParentTab(forCont)
        If ctp Is Nothing Then Return Nothing
        Return TryCast(ctp.Tag, Entity)
    End Function

    ''' <summary>
    ''' Removes this suboption's highlight filter, found by reference, if one is present.
    ''' </summary>
    Private Sub subOptCheck_MouseLeave(ByVal sender As Object, ByVal args As System.EventArgs)
        ' the below cast and .Tag would be null if the checkbox has a child control
        ' hosting the mouse. But this condition does not apply in this case.
        Dim ckb As CheckBox = DirectCast(sender, CheckBox)
        Dim subOpt As TechnologySuboption = DirectCast(ckb.Tag, TechnologySuboption)
        Dim ssFilter As ResultViewManager.ISolutionFilter = FindHighlightFilter(subOpt)
        If ssFilter IsNot Nothing Then
            myViewMgr.HighlightFilters.Remove(ssFilter)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking hides the solutions that use the suboption, and checking removes that hiding
    ''' filter. The view manager's events then come back to this control and reset Checked with this
    ''' handler detached.
    ''' </summary>
    Private Sub subOptCheck_CheckedChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        Dim ckb As CheckBox = DirectCast(sender, CheckBox)
        Dim subOpt As TechnologySuboption = DirectCast(ckb.Tag, TechnologySuboption)
        If Not ckb.Checked Then
            ' Any hover highlight is dropped first. SetBackColor gives a highlight filter priority
            ' over a visibility filter, so leaving it would hide the pink colour.
            subOptCheck_MouseLeave(sender, args)
            Dim ssFilter As New SpecificSuboptionFilter("Solutions that use " & subOpt.GetTypeAndIDString & " of " & subOpt.Option.Owner.GetTypeAndIDString & " in any selected time period.", subOpt, myViewMgr, GetMapExtractor(ckb), "", False)
            myViewMgr.VisibilityFilters.Add(ssFilter)
        Else
            ' if the filter is there and we are checking it, remove it
            Dim ssFilter As ResultViewManager.ISolutionFilter = FindVisibilityFilter(subOpt)
            If ssFilter IsNot Nothing Then
                myViewMgr.VisibilityFilters.Remove(ssFilter)
            End If
        End If
    End Sub

    Private Function FindVisibilityFilter(ByVal forSubOpt As TechnologySuboption) As ResultViewManager.ISolutionFilter
        Return FindFilter(forSubOpt, myViewMgr.VisibilityFilters)
    End Function
    Private Function FindHighlightFilter(ByVal forSubOpt As TechnologySuboption) As ResultViewManager.ISolutionFilter
        Return FindFilter(forSubOpt, myViewMgr.HighlightFilters)
    End Function
    ''' <summary>
    ''' Returns the first SpecificSuboptionFilter in the collection whose suboption is this exact
    ''' object. Filters of any other type are ignored.
    ''' </summary>
    Private Function FindFilter(ByVal forSubOpt As TechnologySuboption, ByVal inCol As Common.Collections.IReadOnlyCollection(Of ResultViewManager.ISolutionFilter)) As ResultViewManager.ISolutionFilter
        For Each sf As ResultViewManager.ISolutionFilter In inCol
            Dim ssFilter As SpecificSuboptionFilter = TryCast(sf, SpecificSuboptionFilter)
            If ssFilter Is Nothing Then Continue For ' not a filter for a specific suboption
            If ssFilter.Suboption Is forSubOpt Then  ' ref equality intentional.
                Return ssFilter
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches every page and returns the first box found. It returns Nothing when no page holds
    ''' one.
    ''' </summary>
    Private Function FindCheckBox(ByVal forSubOpt As TechnologySuboption) As CheckBox
        For Each ctp As C1DockingTabPage In _allPages
            Dim cb As CheckBox = FindCheckBox(forSubOpt, ctp)
            If cb IsNot Nothing Then Return cb
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Descends the layout built by LoadControls. From the page's panel it finds the group box
    ''' tagged with the suboption's option, then that group's first inner panel, then the check box
    ''' tagged with the suboption. Every match is by reference, and any missing step returns
    ''' Nothing.
    ''' </summary>
    Private Function FindCheckBox(ByVal forSubOpt As TechnologySuboption, ByVal inCont As C1DockingTabPage) As CheckBox
        If forSubOpt Is Nothing OrElse inCont Is Nothing Then Return Nothing
        Dim forOpt As TechnologyOption = forSubOpt.Option
        ' search the groups
        Dim panel As Panel = TryCast(inCont.Controls(0), Panel)
        If panel Is Nothing Then Return Nothing
        Dim ctrl As Control = Nothing
        For Each ctrlInPanel As Control In panel.Controls
            Dim optInCtrl As TechnologyOption = TryCast(ctrlInPanel.Tag, TechnologyOption)
            If optInCtrl Is forOpt Then
                ctrl = ctrlInPanel
                Exit For
            End If
        Next
        If ctrl Is Nothing Then Return Nothing
        ' if we've found the option, search its inner panel
        panel = Nothing
        For Each ctrlInCtrl As Object In ctrl.Controls
            Dim innerPanel As Panel = TryCast(ctrlInCtrl, Panel)
            If innerPanel IsNot Nothing Then
                panel = innerPanel
                Exit For
            End If
        Next
        If panel Is Nothing Then Return Nothing
        ' if we've found the innerPanel, search it for the suboption
        For Each ctrlInPanel As Control In panel.Controls
            Dim ssInCtrl As TechnologySuboption = TryCast(ctrlInPanel.Tag, TechnologySuboption)
            If ssInCtrl Is forSubOpt Then
                Dim cb As CheckBox = TryCast(ctrlInPanel, CheckBox)
                If cb IsNot Nothing Then
                    Return cb
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Sub myViewMgr_ChangedSelectedRunInfo(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
        ' Means the total number of solutions across selected runs has changed. Or rather, THAT is how this
        ' is intended to be used. For a similar reason, care must be taken for large number of solutions:
        ' Only raise this event when what is truly a change to data has happened.

        NeedIdleRefresh = True
    End Sub
    ''' <summary>
    ''' Selected time periods decide both usability and the counts, so any change needs a full
    ''' rebuild.
    ''' </summary>
    Private Sub myViewMgr_ChangedSelectedTimePeriods(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod, myViewMgr.RemovedSelectedTimePeriod
        NeedIdleRefresh = True
    End Sub
    ''' <summary>
    ''' A newly selected structure may need a page of its own, which only a rebuild creates.
    ''' </summary>
    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.AddedSelectedStructure
        NeedIdleRefresh = True
    End Sub
    ''' <summary>
    ''' Removes the structure's page right away instead of waiting for a rebuild. An emptied docking
    ''' tab other than cdtMain is detached. If the page was floating in its own form, cdtMain is
    ''' moved back into ccdMain when it is that form's only control, and the form is closed once it
    ''' holds no controls.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.RemovedSelectedStructure
        Dim oldTab As C1DockingTabPage = FindTab(args.Item)
        If oldTab Is Nothing Then Return
        ' The form and the floating state are read before the page is removed, since removing it
        ' changes the page's parent chain.
        Dim tForm As Form = TryCast(oldTab.TopLevelControl, Form)
        Dim dt As C1DockingTab = TryCast(oldTab.Parent, C1DockingTab)
        Dim isFloating As Boolean = False
        If dt IsNot Nothing Then
            isFloating = dt.Floating
            dt.TabPages.Remove(oldTab)
            If (dt.TabPages.Count = 0) AndAlso (dt.Parent IsNot Nothing) AndAlso (Not dt Is cdtMain) Then dt.Parent.Controls.Remove(dt)
        End If
        _structPageMap.Remove(args.Item)
        _allPages.Remove(oldTab)
        If tForm Is Nothing OrElse Not isFloating Then Return

        If (tForm.Controls.Count = 1) AndAlso (tForm.Controls.Item(0) Is cdtMain) Then
            ' Adding cdtMain to ccdMain takes it out of the floating form's controls. This leaves
            ' the form empty, so the check below closes it.
            ccdMain.Controls.Add(cdtMain)
        End If
        If (tForm IsNot Nothing) AndAlso (tForm.Controls.Count = 0) Then
            tForm.Close()
        End If
    End Sub
    ''' <summary>
    ''' Matches structures by NonGUIDEquals and skips pages with no Tag. A Tag that is not an
    ''' IEntity ends the search with Nothing.
    ''' </summary>
    Private Function FindTab(ByVal ofStruct As IEntity) As C1DockingTabPage
        For Each ctp As C1DockingTabPage In _allPages
            If ctp.Tag Is Nothing Then Continue For
            Dim struct As IEntity = TryCast(ctp.Tag, IEntity)
            If struct Is Nothing Then Return Nothing
            If ofStruct.NonGUIDEquals(struct) Then Return ctp
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Unchecks the matching box and recolours it. CheckedChanged is detached around the change so
    ''' that setting Checked does not add a second filter.
    ''' </summary>
    Private Sub myViewMgr_AddedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedVisibilityFilter
        _needsCBTextUpdate = True
        Dim ssFilter As SpecificSuboptionFilter = TryCast(args.Item, SpecificSuboptionFilter)
        If ssFilter Is Nothing Then Return
        Dim added As CheckBox = FindCheckBox(ssFilter.Suboption)
        If added IsNot Nothing Then
            RemoveHandler added.CheckedChanged, AddressOf subOptCheck_CheckedChanged
            added.Checked = False
            SetBackColor(added)
            AddHandler added.CheckedChanged, AddressOf subOptCheck_CheckedChanged
        End If
    End Sub
    ''' <summary>
    ''' The mirror of the added case: the box is rechecked with CheckedChanged detached, so no
    ''' filter is removed twice.
    ''' </summary>
    Private Sub myViewMgr_RemovedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter
        _needsCBTextUpdate = True
        Dim ssFilter As SpecificSuboptionFilter = TryCast(args.Item, SpecificSuboptionFilter)
        If ssFilter Is Nothing Then Return
        Dim removed As CheckBox = FindCheckBox(ssFilter.Suboption)
        If removed IsNot Nothing Then
            RemoveHandler removed.CheckedChanged, AddressOf subOptCheck_CheckedChanged
            removed.Checked = True
            SetBackColor(removed)
            AddHandler removed.CheckedChanged, AddressOf subOptCheck_CheckedChanged
        End If
    End Sub
    ''' <summary>
    ''' Any change to an existing visibility filter can change the visible counts, so the text and
    ''' colours are refreshed on the next idle pass.
    ''' </summary>
    Private Sub myViewMgr_VisibilityFilterUpdated(ByVal sender As ResultViewManager, ByVal args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.VisibilityFilterUpdated
        _needsCBTextUpdate = True
        Return
    End Sub
    ''' <summary>
    ''' Handles both adding and removing a highlight filter. In both cases the box is forced checked
    ''' and recoloured, with CheckedChanged detached so no visibility filter changes.
    ''' </summary>
    Private Sub myViewMgr_ChangedHighlightFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedHighlightFilter, myViewMgr.RemovedHighlightFilter
        Dim ssFilter As SpecificSuboptionFilter = TryCast(args.Item, SpecificSuboptionFilter)
        If ssFilter Is Nothing Then Return
        ' if the filter is added, check its check box for visibility update
        Dim addedRemoved As CheckBox = FindCheckBox(ssFilter.Suboption)
        If addedRemoved IsNot Nothing Then
            RemoveHandler addedRemoved.CheckedChanged, AddressOf subOptCheck_CheckedChanged
            addedRemoved.Checked = True
            SetBackColor(addedRemoved)
            AddHandler addedRemoved.CheckedChanged, AddressOf subOptCheck_CheckedChanged
        End If
    End Sub
    ''' <summary>
    ''' Walks each page's panel, its group boxes, each group's first inner panel and the check boxes
    ''' inside. Every box's use count is recomputed against the visible-solution total, which is
    ''' read once. The extractor is taken from each page's own structure.
    ''' </summary>
    Private Sub UpdateAllCheckboxText()
        Dim numSols As Integer = myViewMgr.NumVisibleSolutions
        For Each ctp As C1DockingTabPage In _allPages
            Dim extractor As IUpgradeMapProviderExtractor = GetMapExtractor(ctp)
            For Each ctrl As Control In ctp.Controls(0).Controls
                Dim gb As GroupBox = TryCast(ctrl, GroupBox)
                If gb Is Nothing Then Continue For

                Dim p As Panel = Nothing
                For Each ssInCtrl As Object In gb.Controls
                    Dim panel As Panel = TryCast(ssInCtrl, Panel)
                    If panel IsNot Nothing Then
                        p = panel
                        Exit For
                    End If
                Next
                If p Is Nothing Then Continue For

                For Each ss As Object In p.Controls
                    Dim ckb As CheckBox = TryCast(ss, CheckBox)
                    If ckb Is Nothing Then Continue For
                    UpdateCheckboxText(ckb, extractor, -1, numSols)
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Uses the same walk as UpdateAllCheckboxText and recolours each box from the filters
    ''' currently in the view manager.
    ''' </summary>
    Private Sub UpdateAllCheckboxBackColors()
        Dim numSols As Integer = myViewMgr.NumVisibleSolutions
        For Each ctp As C1DockingTabPage In _allPages
            Dim extractor As IUpgradeMapProviderExtractor = GetMapExtractor(ctp)
            For Each ctrl As Control In ctp.Controls(0).Controls
                Dim gb As GroupBox = TryCast(ctrl, GroupBox)
                If gb Is Nothing Then Continue For

                Dim p As Panel = Nothing
                For Each ssInCtrl As Object In gb.Controls
                    Dim panel As Panel = TryCast(ssInCtrl, Panel)
                    If panel IsNot Nothing Then
                        p = panel
                        Exit For
                    End If
                Next
                If p Is Nothing Then Continue For

                For Each ss As Object In p.Controls
                    Dim ckb As CheckBox = TryCast(ss, CheckBox)
                    If ckb Is Nothing Then Continue For
                    SetBackColor(ckb)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Handles both menu items. Which group boxes and check boxes exist depends on them, so a full
    ''' rebuild is requested.
    ''' </summary>
    Private Sub ckbItemShowSingAltPSFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbItemShowSingAltPSFilters.CheckedChanged, ckbItemShowUnusedAlternatives.CheckedChanged
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Called through BeginInvoke, so it runs after the current message has been handled.
    ''' </summary>
    Private Sub ResetAutoScrollPosition(ByVal scrollable As ScrollableControl, ByVal asp As Point)
        ' Needed because it looks like auto-scroll will get reset at somewhere
        ' between the end of the mouse enter and the client popup of the 
        ' first client control.
        scrollable.AutoScrollPosition = asp
    End Sub
    ''' <summary>
    ''' Looks only at the selected tab of cdtMain. It returns Nothing when no tab is selected or the
    ''' page has no content panel.
    ''' </summary>
    Private Function GetCurrentPanel() As Panel
        Dim tIdx As Integer = cdtMain.SelectedIndex
        If tIdx < 0 Then Return Nothing
        Dim cdp As C1DockingTabPage = cdtMain.TabPages(tIdx)
        If cdp.Controls.Count = 0 Then Return Nothing
        Return TryCast(cdp.Controls(0), Panel)
    End Function

    ''' <summary>
    ''' AutoScrollPosition reads back negative and must be set with positive values. For example, a
    ''' panel scrolled 120 pixels down reads (0, -120) and is restored as (0, 120). Posting the
    ''' restore lets it run after the reset described in ResetAutoScrollPosition.
    ''' </summary>
    Private Sub anyChild_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim panel As Panel = GetCurrentPanel()
        If panel Is Nothing Then Return

        Dim capture As Point = panel.AutoScrollPosition
        capture.X = -capture.X
        capture.Y = -capture.Y
        BeginInvoke(_posDel, New Object() {panel, capture})
    End Sub

    ''' <summary>
    ''' Restores the position saved at the last LostFocus, then clears it so the restore happens
    ''' only once.
    ''' </summary>
    Private Sub anyChild_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim panel As Panel = GetCurrentPanel()
        If panel Is Nothing Then Return
        If _lostFocPt IsNot Nothing Then
            panel.AutoScrollPosition = CType(_lostFocPt, Point)
        End If
        _lostFocPt = Nothing
    End Sub

    ''' <summary>
    ''' Saves the panel's scroll position, negated so it can be assigned straight back, for the next
    ''' GotFocus.
    ''' </summary>
    Private Sub anyChild_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        _lostFocPt = Nothing
        Dim panel As Panel = GetCurrentPanel()
        If panel Is Nothing Then Return
        Dim capture As Point = panel.AutoScrollPosition
        capture.X = -capture.X
        capture.Y = -capture.Y
        _lostFocPt = capture
    End Sub

#Region " Back Color of Checks "

    ''' <summary>
    ''' Looks up this suboption's current highlight and visibility filters and passes them to the
    ''' full overload. Boxes without a suboption Tag are left unchanged.
    ''' </summary>
    Private Sub SetBackColor(ByVal ofCB As CheckBox)
        ' NOTE, unlike normal SetBackColor routines, this one DOES care whether the
        '       checkbox is added or removed (checked or unchecked)! In particular,
        '       removed highlight filters need to be ignored in favor of added filters
        '       of all types.
        Dim subOpt As TechnologySuboption = TryCast(ofCB.Tag, TechnologySuboption)
        If subOpt Is Nothing Then Return

        SetBackColor(ofCB, FindHighlightFilter(subOpt), FindVisibilityFilter(subOpt))
    End Sub


    ''' <summary>
    ''' Sets the back color of ofCB based on whether the specific CHECKED STATUS of ofCB
    ''' has highlight or visibility filters that change the color of ofCB from the default.
    ''' You can set hf or vf to nothing (null) to test the back color as though the corresponding
    ''' filter was removed instead of added when considering default, UNCHECKED status of ofCB.
    ''' </summary>
    ''' <param name="ofCB">CheckBox to set the backcolor of</param>
    ''' <param name="hf">Filter that makes ofCB a highlight reference (if any) when UNCHECKED, even if it is removed.</param>
    ''' <param name="vf">Filter that makes ofCB a visibility filter (if any) when UNCHECKED, even if it is removed.</param>
    ''' <remarks>Visibility filter assumed selected, and make/keep unselected on an ofCB that has a highlight filter.</remarks>
    Protected Overridable Sub SetBackColor(ByVal ofCB As CheckBox, ByVal hf As ResultViewManager.ISolutionFilter, ByVal vf As ResultViewManager.ISolutionFilter)
        Dim subOpt As TechnologySuboption = TryCast(ofCB.Tag, TechnologySuboption)
        If subOpt Is Nothing Then Return

        ' The priority is highlight colour, then pink for a hiding filter, then grey, then the
        ' default control colour.
        If hf IsNot Nothing Then
            ' if a la carte highlight filter, highlight it
            ofCB.BackColor = SolutionDisplayProperties.RecommendedHighlightedSolProps.Color
        ElseIf vf IsNot Nothing Then
            ' due to no highlight, it MUST be a standard filter that causes
            ' unselection of the box. Mark it pink.
            ofCB.BackColor = Color.Pink
        ElseIf (ofCB.Text.Contains("(0/")) AndAlso (ofCB.Checked AndAlso ofCB.Enabled) Then
            ' Relies on the "(uses/total)" text from UpdateCheckboxText. For example, "X (0/7)"
            ' that is checked and enabled with no filters turns grey.
            ofCB.BackColor = Color.Gray
        Else
            ofCB.BackColor = SystemColors.Control
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Keeps disposed pages out of _allPages, which FindCheckBox, FindTab and the idle passes all
    ''' walk.
    ''' </summary>
    Private Sub tabPage_Disposed(ByVal sender As Object, ByVal args As EventArgs)
        _allPages.Remove(DirectCast(sender, C1DockingTabPage))
    End Sub

    ''' <summary>
    ''' Forces ccdMain back to Fill on any dock change. The handler is detached around the
    ''' assignment so the reset does not call this handler again.
    ''' </summary>
    Private Sub ccdMain_DockChanged(sender As Object, e As EventArgs) Handles ccdMain.DockChanged
        ' don't let dock state get changed
        RemoveHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
        ccdMain.Dock = DockStyle.Fill
        AddHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
    End Sub
End Class
