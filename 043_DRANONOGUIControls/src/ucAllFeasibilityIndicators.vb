' Shows one feasibility-indicator tab page for each selected structure that has responses: the
' system of systems, every echelon found by walking the tree recursively, and the selected models.
' Pages are reused across rebuilds through a structure-to-page map. RebuildDisplays fills a fresh
' map via LoadFeasibilityPlots, then detaches and disposes pages whose structure was not
' revisited, then ColorTabs tints the tabs. Pages can be dragged into other docking tabs, so
' removal code detaches a page from whatever tab holds it and drops that tab once it is empty,
' except cdtMain. _allPages and _structPageMap must be kept in step.
Imports C1.Win.C1Command

Imports Common
Imports Common.Data
Imports Common.Collections
Imports Common.Events
Imports Common.Databinding
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.Identified
Imports Common.Util.UtilFuncs

Public Class ucAllFeasibilityIndicators

	Inherits DRANONO.GUI.Controls.ucViewManaged


	#Region " Constructors "

	Public Sub New()
		Call MyBase.New()

		Me.InitializeComponent()

	End Sub
	Public Sub New(ByVal viewMgr As ResultViewManager)
		Call MyBase.New(viewMgr)

		Me.InitializeComponent()

	End Sub

	#End Region ' Constructors


	#Region " Methods "

	Public Overrides Sub RefreshContents()
		Me.RebuildDisplays()
	End Sub

	''' <summary>
	''' Rebuilds by visiting the current selection: a page found in the old map is moved into
	''' newStructMap, and whatever is left only in the old map is stale.
	''' </summary>
	Public Sub RebuildDisplays()
		' not yet configured: can't do anything!
		If IsConfigured = False OrElse (myViewMgr.CurrentSolution Is Nothing) Then
			ClearContents()
			Return
		End If

		' Sized to the old count because most pages are expected to carry over from the previous
		' rebuild.
		Dim newStructMap As New UIDDictionary(Of IEntity, C1DockingTabPage)(_structPageMap.Count)

		Dim sos As SystemOfSystems = myViewMgr.SystemOfSystems
		Dim sol As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

		If myViewMgr.IsSelected(sos) AndAlso sos.HasResponses Then
			Me.LoadFeasibilityPlots(sos, ucAllFeasibilityIndicators.SOS_RS_EXTRACT, newStructMap)
		End If

		For Each sel As Echelon In sos.Subechelons
			Me.LoadEchelonFeasIndicators(sel, newStructMap)
		Next

		Dim models As System.Collections.Generic.List(Of Model) = sos.SelectedModels
		For Each sel As Model In models
			If myViewMgr.IsSelected(sel) AndAlso sel.HasResponses Then
				Me.LoadFeasibilityPlots(sel, New ModelResponseSetExtractor(sel), newStructMap)
			End If
		Next sel

		' For example, if echelon E had a page last time but is now deselected, E is in
		' _structPageMap but not in newStructMap, so its page is detached and disposed here.
		For Each kvp As System.Collections.Generic.KeyValuePair(Of IEntity, C1.Win.C1Command.C1DockingTabPage) In _structPageMap
			If (newStructMap.ContainsKey(kvp.Key) = False) Then
				Me._allPages.Remove(kvp.Value)

				Dim parentTab As C1DockingTab = TryCast(kvp.Value.Parent, C1DockingTab)
				If (parentTab IsNot Nothing) Then
					parentTab.TabPages.Remove(kvp.Value)

					' cdtMain is the home tab and stays in place even when it becomes empty.
					If (parentTab IsNot Me.cdtMain) Then
						If (parentTab.TabPages.Count = 0) AndAlso (parentTab.Parent IsNot Nothing) Then
							parentTab.Parent.Controls.Remove(parentTab)
						End If
					End If
				End If

				kvp.Value.Dispose()
			End If
		Next kvp

		' The new map replaces the old one only after stale pages are gone, so later lookups see
		' just the live structures.
		Me._structPageMap = newStructMap
		Me.ColorTabs()
	End Sub

   ''' <summary>
   ''' Every tab is first reset to its plain back colour so a tab whose violations have cleared
   ''' loses the highlight. It then turns OrangeRed when the matching part of the current solution
   ''' reports any limit violation.
   ''' </summary>
   Private Sub ColorTabs()
      Dim theSolution As SOSUpgradeConfiguration = myViewMgr.CurrentSolution

      For Each tabPage As C1DockingTabPage In Me._allPages
         tabPage.TabBackColor = tabPage.BackColor
         tabPage.TabBackColorSelected = tabPage.TabBackColor
         ' Without a solution every tab keeps the plain colour.
         If theSolution Is Nothing Then Continue For

         If tabPage.Tag Is Nothing Then Continue For
         Dim theEntity As Entity = TryCast(tabPage.Tag, Entity)
         If theEntity Is Nothing Then Continue For

         ' Checked in the order system of systems, model, echelon; a tag of any other type leaves
         ' the reset colour.
         Dim sos As SystemOfSystems = TryCast(theEntity, SystemOfSystems)
         Dim mod1 As Model = TryCast(theEntity, Model)
         Dim ech As Echelon = TryCast(theEntity, Echelon)

         If sos IsNot Nothing Then
            tabPage.TabBackColor = If(theSolution.HasAnyLimitViolations(False, False), Color.OrangeRed, tabPage.BackColor)
            tabPage.TabBackColorSelected = tabPage.TabBackColor
         Else
            If mod1 IsNot Nothing Then
               Dim theModResponse As ModelUpgradeConfiguration = theSolution.ModelUpgradeConfig(mod1)
               ' A model with no upgrade configuration in this solution keeps the plain colour.
               If theModResponse Is Nothing Then Continue For
               tabPage.TabBackColor = If(theModResponse.HasAnyLimitViolations(False, False), Color.OrangeRed, tabPage.BackColor)
               tabPage.TabBackColorSelected = tabPage.TabBackColor
            Else
               If ech IsNot Nothing Then
                  Dim theEchResponse As EchelonResponseSet = theSolution.EchelonResponse(ech)
                  If theEchResponse Is Nothing Then Continue For
                  tabPage.TabBackColor = If(theEchResponse.HasAnyLimitViolations(False, False), Color.OrangeRed, tabPage.BackColor)
                  tabPage.TabBackColorSelected = tabPage.TabBackColor
               Else
                  ' won't come here... i don't think. But it's always cool to have an else.
               End If
            End If
         End If
      Next tabPage
   End Sub

	''' <summary>Loads up all of the feasibility indicator plots
	''' for this echelon and all its subechelons, both selected and
	''' otherwise.</summary>
	''' <param name="ech">The echelon to load up the subtree for.</param>
	''' <param name="newStructMap">The collection of echelon/tabpage pairs
	''' to add the echelons to upon creation.</param>
	''' <remarks></remarks>
	Private Sub LoadEchelonFeasIndicators( _
	 ByVal ech As Echelon, _
	 ByVal newStructMap As Common.Collections.Dictionary(Of IEntity, C1DockingTabPage))

		' Recursion continues into subechelons even when this echelon is unselected or has no
		' responses, so a selected subechelon still gets a page.
		If (myViewMgr.IsSelected(ech) AndAlso ech.HasResponses) Then
			Me.LoadFeasibilityPlots(ech, New EchelonResponseSetExtractor(ech), newStructMap)
		End If

		For Each subEch As Echelon In ech.Subechelons
			Me.LoadEchelonFeasIndicators(subEch, newStructMap)
		Next

	End Sub
	''' <summary>
	''' On a cache hit the existing page and control are reused and rsExtract is ignored, so a
	''' reused page keeps the extractor it was created with. New pages always go into cdtMain.
	''' </summary>
	Private Sub LoadFeasibilityPlots( _
	 ByVal forStruct As IEntity, _
	 ByVal rsExtract As IResponseSetExtractor, _
	 ByVal newStructMap As Common.Collections.Dictionary(Of IEntity, C1DockingTabPage))

		' get tab page and display object from cache if possible
		Dim newPage As C1DockingTabPage = Nothing
		Dim ctrl As ucFeasibilityIndicator = Nothing

		If (Me._structPageMap.TryGetValue(forStruct, newPage) = False) Then

			newPage = New C1DockingTabPage()
			Me._allPages.Add(newPage)
			' Keeps _allPages in step if a page is disposed by the docking framework rather than
			' by this control.
			AddHandler newPage.Disposed, AddressOf tabPage_Disposed
			Me.cdtMain.TabPages.Add(newPage)

			' cdtMain may have been hidden; adding a page makes it visible again.
			Me.cdtMain.Visible = True

			ctrl = New ucFeasibilityIndicator(myViewMgr, rsExtract)

			' initialize the new tab page and display
			ctrl.Dock = DockStyle.Fill
			newPage.Controls.Add(ctrl)

		Else
			' Relies on the indicator being the only control added to the page at creation.
			ctrl = TryCast(newPage.Controls(0), ucFeasibilityIndicator)
		End If

		' set up the display for the new structure
		newPage.Text = forStruct.GetTypeAndIDString.FirstCharUpper
		newPage.Tag = forStruct

		newStructMap(forStruct) = newPage

	End Sub
	''' <summary>
	''' Pages moved into other docking tabs are detached one by one, removing any such tab that ends
	''' up empty. Pages in cdtMain are cleared all at once, and both collections are emptied.
	''' </summary>
	Private Sub ClearContents()
		For Each page As C1DockingTabPage In Me._allPages
			Dim parentTab As C1DockingTab = TryCast(page.Parent, C1DockingTab)
			If (parentTab IsNot Nothing) AndAlso (parentTab IsNot Me.cdtMain) Then
				parentTab.TabPages.Remove(page)
				If (parentTab.TabPages.Count = 0) AndAlso (parentTab.Parent IsNot Nothing) Then
					parentTab.Parent.Controls.Remove(parentTab)
				End If
			End If
		Next page
		Me.cdtMain.TabPages.Clear()

		Me._allPages.Clear()
		Me._structPageMap.Clear()
	End Sub

	#End Region ' Methods

	#Region " Event Listeners "

	''' <summary>
	''' Forces the container back to Fill. The handler is unhooked first so that setting Dock does
	''' not re-enter it.
	''' </summary>
	Private Sub ccdMain_DockChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ccdMain.DockChanged

		RemoveHandler Me.ccdMain.DockChanged, AddressOf Me.ccdMain_DockChanged
		Me.ccdMain.Dock = DockStyle.Fill
		AddHandler Me.ccdMain.DockChanged, AddressOf Me.ccdMain_DockChanged

	End Sub

	Private Sub tabPage_Disposed(ByVal sender As Object, ByVal args As EventArgs)
		Me._allPages.Remove(CType(sender, C1DockingTabPage))

	End Sub
	''' <summary>
	''' Marks the view for an idle refresh instead of rebuilding at once, so a burst of events leads
	''' to one rebuild.
	''' </summary>
	Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged

		' redraw this view or at least mark it as needing to be redrawn
		Me.NeedIdleRefresh = True

	End Sub
	Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.AddedSelectedStructure

		' redraw this view or at least mark it as needing to be redrawn
		Me.NeedIdleRefresh = True

	End Sub
	''' <summary>
	''' Removes only the deselected structure's page rather than waiting for a full rebuild.
	''' </summary>
	Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.RemovedSelectedStructure

		Dim aTab As C1.Win.C1Command.C1DockingTabPage = Me.FindTab(args.Item)
		If (aTab Is Nothing) Then Return

		' The form and floating state are read before the page is detached, since detaching
		' changes its parent chain.
		Dim theForm As System.Windows.Forms.Form = TryCast(aTab.TopLevelControl, System.Windows.Forms.Form)
		Dim aParentTab As C1DockingTab = TryCast(aTab.Parent, C1DockingTab)
		Dim aTabIsFloating As Boolean = False
		If (aParentTab IsNot Nothing) Then
			aTabIsFloating = aParentTab.Floating
			aParentTab.TabPages.Remove(aTab)
			If (aParentTab.TabPages.Count = 0) Then
				If (aParentTab.Parent IsNot Nothing) Then
					If aParentTab IsNot Me.cdtMain Then aParentTab.Parent.Controls.Remove(aParentTab)
				End If
			End If
		End If

		Me._structPageMap.Remove(args.Item)
		Me._allPages.Remove(aTab)
		aTab.Dispose()

		' If the page was floating and its form now holds only cdtMain, cdtMain is moved back into
		' ccdMain. The form is closed once it has no controls left.
		If (theForm IsNot Nothing AndAlso aTabIsFloating = True) Then
			If (theForm.Controls.Count = 1) AndAlso (theForm.Controls.Item(0) Is Me.cdtMain) Then
				Me.ccdMain.Controls.Add(Me.cdtMain)
			End If
			If (theForm IsNot Nothing) AndAlso (theForm.Controls.Count = 0) Then theForm.Close()
		End If

	End Sub

	#End Region ' Event Listeners

	#Region " Helper Methods "

	''' <summary>
	''' Linear scan over _allPages, matching by NonGUIDEquals rather than by the map's key lookup.
	''' </summary>
	Private Function FindTab(ByVal ofStruct As IEntity) As C1DockingTabPage

		For Each aTab As C1DockingTabPage In Me._allPages
			If (aTab.Tag Is Nothing) Then Continue For

			Dim aStruct As IEntity = TryCast(aTab.Tag, IEntity)
			If (aStruct Is Nothing) Then Return Nothing

			If ofStruct.NonGUIDEquals(aStruct) Then Return aTab

		Next

		Return Nothing
	End Function

	#End Region ' Helper Methods

	#Region " Fields "

	''' <summary>
	''' Every page this control created, whichever docking tab currently holds it.
	''' </summary>
	Private ReadOnly _allPages As New Common.Collections.HashSet(Of C1DockingTabPage)(20)
   ''' <summary>
   ''' Maps each displayed structure to its page; the whole map is replaced on each rebuild.
   ''' </summary>
   Private _structPageMap As New UIDDictionary(Of IEntity, C1DockingTabPage)(20)

	#End Region ' Fields

	#Region " SOS Response-set Extractor "
   ''' <summary>
   ''' A single shared extractor serves the system-of-systems page in every instance.
   ''' </summary>
   Private Shared ReadOnly SOS_RS_EXTRACT As New SOSResponseSetExtractor
	#End Region ' SOS Response-set Extractor

End Class
