' Keeps the constraint editor's category grids and summary grid in step with the constraints held
' by a microgrid and its site. Constraints flow from the two model lists into typed per-category
' collections through a chain of type tests. Model add and remove events then update those
' collections, the undo stack and the summary list. Double-clicking an available-metric prototype
' creates a new constraint and adds it to the model, while the Delete key sends the selected
' constraints to a shared delete routine. Unbound load tier, phase and mission cells are displayed
' and edited here, and tab changes copy the available-metrics panel layout across tabs.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SplitContainer
Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.Util
Imports MDT.GUI.C1Common.FlexGrid.UtilFuncs
Imports DRANONO

Partial Public Class ucEditMGConstraints
	Inherits MDTUserControl

#Region "List Handling"

	''' <summary>
	''' Rebuilds every category collection from scratch: microgrid constraints first, then site
	''' constraints, then the summary list. With no microgrid it returns before any grid is touched.
	''' </summary>
	Private Sub ReloadMetricLists()

		If myMicrogrid Is Nothing Then Return

		' Suspending redraw on each grid keeps the clears and refills below from repainting once
		' per item.
		gridCostMetrics.BeginUpdate()
		gridLoadMetrics.BeginUpdate()
		gridFuelMetrics.BeginUpdate()
		gridFaultMetrics.BeginUpdate()
		gridEffMetrics.BeginUpdate()
		gridRenewMetrics.BeginUpdate()
		gridFootMetrics.BeginUpdate()
		gridOpMetrics.BeginUpdate()
		gridPFMetrics.BeginUpdate()
		gridMissionMetrics.BeginUpdate()

		Try

			' Each collection is cleared before refilling, so reloading twice never duplicates
			' entries.
			myCostMetrics.Clear()
			myLoadMetrics.Clear()
			myFuelMetrics.Clear()
			myEffMetrics.Clear()
			myRenewMetrics.Clear()
			myFootMetrics.Clear()
			myOpMetrics.Clear()
			myPFMetrics.Clear()
			myMissionMetrics.Clear()
			myMissionFuncMetrics.Clear()

			For Each con As ModelConstraint In myMicrogrid.Constraints
				AddConstraintToMetricList(con)
			Next

			For Each con In mySite.Constraints
				AddConstraintToMetricList(con)
			Next

		Finally

			' These calls sit in Finally so the grids resume drawing even if sorting a constraint
			' throws.
			gridCostMetrics.EndUpdate()
			gridLoadMetrics.EndUpdate()
			gridFuelMetrics.EndUpdate()
			gridFaultMetrics.EndUpdate()
			gridEffMetrics.EndUpdate()
			gridRenewMetrics.EndUpdate()
			gridFootMetrics.EndUpdate()
			gridOpMetrics.EndUpdate()
			gridPFMetrics.EndUpdate()
			gridMissionMetrics.EndUpdate()

		End Try

		RebuildSummaryList()

	End Sub

	''' <summary>
	''' Returns True only when con is a ConT, after adding it to col. The caller uses this result to
	''' stop at the first matching category.
	''' </summary>
	Private Shared Function TryAddConstraint(Of ConT As DRANONO.Constraint)(con As DRANONO.Constraint, col As ICollection(Of ConT)) As Boolean
		Dim toCol As ConT = TryCast(con, ConT)
		If toCol IsNot Nothing Then
			col.Add(toCol)
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' The tests run in a fixed order and stop at the first match. If one listed type derived from
	''' another, the earlier test would claim it. A constraint matching none of the types lands in
	''' no category list.
	''' </summary>
	Private Sub AddConstraintToMetricList(con As Constraint)
		If TryAddConstraint(Of MicrogridLoadConstraint)(con, myLoadMetrics) Then Return
		If TryAddConstraint(Of MicrogridCostConstraint)(con, myCostMetrics) Then Return
		If TryAddConstraint(Of MicrogridFuelConstraint)(con, myFuelMetrics) Then Return
		If TryAddConstraint(Of MicrogridEfficiencyConstraint)(con, myEffMetrics) Then Return
		If TryAddConstraint(Of MicrogridRenewableConstraint)(con, myRenewMetrics) Then Return
		If TryAddConstraint(Of MicrogridFootprintConstraint)(con, myFootMetrics) Then Return
		If TryAddConstraint(Of MicrogridOperationsConstraint)(con, myOpMetrics) Then Return
		If TryAddConstraint(Of MicrogridPowerflowConstraint)(con, myPFMetrics) Then Return
		If TryAddConstraint(Of SiteMissionConstraint)(con, myMissionMetrics) Then Return
		If TryAddConstraint(Of SiteMissionFunctionConstraint)(con, myMissionFuncMetrics) Then Return
	End Sub

	''' <summary>
	''' Mirror of TryAddConstraint. It returns True once the type matches, whether or not the item
	''' was actually present in col.
	''' </summary>
	Private Shared Function TryRemoveConstraint(Of ConT As DRANONO.Constraint)(con As DRANONO.Constraint, col As ICollection(Of ConT)) As Boolean
		Dim fromCol As ConT = TryCast(con, ConT)
		If fromCol IsNot Nothing Then
			col.Remove(fromCol)
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Uses the same type order as AddConstraintToMetricList, so a constraint is removed from the
	''' same collection it was added to.
	''' </summary>
	Private Sub RemoveConstraintFromMetricList(con As Constraint)
		If TryRemoveConstraint(Of MicrogridLoadConstraint)(con, myLoadMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridCostConstraint)(con, myCostMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridFuelConstraint)(con, myFuelMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridEfficiencyConstraint)(con, myEffMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridRenewableConstraint)(con, myRenewMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridFootprintConstraint)(con, myFootMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridOperationsConstraint)(con, myOpMetrics) Then Return
		If TryRemoveConstraint(Of MicrogridPowerflowConstraint)(con, myPFMetrics) Then Return
		If TryRemoveConstraint(Of SiteMissionConstraint)(con, myMissionMetrics) Then Return
		If TryRemoveConstraint(Of SiteMissionFunctionConstraint)(con, myMissionFuncMetrics) Then Return
	End Sub

#End Region

	''' <summary>
	''' Seeds the mission selector with the site's missions and with the mission of the row under
	''' the cursor, so the dropdown opens showing the current value.
	''' </summary>
	Private Sub cddcMissions_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcMissions.BeforeDropDownOpen

		_missionSelector.Missions = mySite.Missions

		Dim rInd As Integer = gridMissionMetrics.Row
		Dim row As SiteMissionConstraint = GetBoundRowItem(Of SiteMissionConstraint)(gridMissionMetrics, rInd)
		_missionSelector.SelectedMission = row.Mission

	End Sub

	''' <summary>
	''' Moves focus into the selector once it is visible, so the keyboard works in the dropdown
	''' immediately.
	''' </summary>
	Private Sub cddcMissions_DropDownOpened(sender As Object, e As EventArgs) Handles cddcMissions.DropDownOpened
		_missionSelector.GrabFocus()
	End Sub

	''' <summary>
	''' Runs only when the current cell is in the mission column. It stores the chosen mission on
	''' the bound row and then reuses the grid's own unbound-value handler to get the display text.
	''' That text is pushed into the dropdown so the cell shows the same string the grid would draw.
	''' </summary>
	Private Sub cddcMissions_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcMissions.DropDownClosed
		'Propogate the mission back to the current cell value.

		Dim missCInd As Integer = gridMissionMetrics.Cols("MissionCol").Index

		Dim rInd As Integer = gridMissionMetrics.Row
		Dim cInd As Integer = gridMissionMetrics.Col

		If cInd <> missCInd Then Return

		Dim row As SiteMissionConstraint = GetBoundRowItem(Of SiteMissionConstraint)(gridMissionMetrics, rInd)

		If row IsNot Nothing AndAlso cInd = missCInd Then
			row.Mission = _missionSelector.SelectedMission
			Dim args As UnboundValueEventArgs = New UnboundValueEventArgs(rInd, cInd, Nothing)
			gridMissionMetrics_GetUnboundValue(gridMissionMetrics, args)
			cddcMissions.Value = args.Value
		End If

	End Sub


	''' <summary>
	''' Limits the tier choices to the microgrid's used load tiers and preselects the current row's
	''' tier.
	''' </summary>
	Private Sub cddcLoadTier_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcLoadTier.BeforeDropDownOpen

		_tierSelector.AllowedTiers = myMicrogrid.UsedLoadTiers

		Dim rInd As Integer = gridLoadMetrics.Row
		Dim row As MicrogridLoadConstraint = GetBoundRowItem(Of MicrogridLoadConstraint)(gridLoadMetrics, rInd)
		_tierSelector.SelectedLoadTier = row.LoadTier

	End Sub

	Private Sub cddcLoadTier_DropDownOpened(sender As Object, e As EventArgs) Handles cddcLoadTier.DropDownOpened
		_tierSelector.GrabFocus()
	End Sub

	''' <summary>
	''' Load-tier counterpart of the mission handler: writes the selected tier to the bound row,
	''' then fills the dropdown value from gridLoadMetrics_GetUnboundValue so the cell text matches
	''' the grid's rendering.
	''' </summary>
	Private Sub cddcLoadTiers_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcLoadTier.DropDownClosed
		'Propogate the load tier back to the current cell value.

		Dim loadCInd As Integer = gridLoadMetrics.Cols("LoadTierCol").Index

		Dim rInd As Integer = gridLoadMetrics.Row
		Dim cInd As Integer = gridLoadMetrics.Col

		If cInd <> loadCInd Then Return

		Dim row As MicrogridLoadConstraint = GetBoundRowItem(Of MicrogridLoadConstraint)(gridLoadMetrics, rInd)

		If row IsNot Nothing AndAlso cInd = loadCInd Then
			row.LoadTier = _tierSelector.SelectedLoadTier
			Dim args As New UnboundValueEventArgs(rInd, cInd, Nothing)
			gridLoadMetrics_GetUnboundValue(gridLoadMetrics, args)
			cddcLoadTier.Value = args.Value
		End If
	End Sub


	''' <summary>
	''' Supplies text for the two unbound load columns. The tier column shows the tier's StringID,
	''' or an empty string when no tier is set. The phase column shows the enum member's display
	''' value, read under the "Name" key.
	''' </summary>
	Private Sub gridLoadMetrics_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridLoadMetrics.GetUnboundValue
		Dim loadCInd As Integer = gridLoadMetrics.Cols("LoadTierCol").Index
		Dim phase As Integer = gridLoadMetrics.Cols("PhaseCol").Index

		Dim row As MicrogridLoadConstraint = GetBoundRowItem(Of MicrogridLoadConstraint)(gridLoadMetrics, e.Row)
		If row IsNot Nothing Then
			If e.Col = loadCInd Then
				Dim tier As LoadTier = row.LoadTier
				e.Value = If(tier Is Nothing, String.Empty, tier.StringID)
			ElseIf e.Col = phase Then
				e.Value = Common.Util.UtilFuncs.GetEnumDisplayValue(Of MicrogridLoadConstraint.PHASE_ENUM)(row.Phase, "Name")
			End If
		End If
	End Sub

	''' <summary>
	''' Only the phase column is written back here; its display text is turned back into the enum
	''' member using the same "Name" key used for display.
	''' </summary>
	Private Sub gridLoadMetrics_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridLoadMetrics.SetUnboundValue
		Dim phase As Integer = gridLoadMetrics.Cols("PhaseCol").Index
		If e.Col = phase Then
			Dim row As MicrogridLoadConstraint = GetBoundRowItem(Of MicrogridLoadConstraint)(gridLoadMetrics, e.Row)
			If row IsNot Nothing Then
				'load tiers set on ddcLoadTiers dropdown close
				row.Phase = Common.Util.UtilFuncs.FindEnumMemberByDisplay(Of MicrogridLoadConstraint.PHASE_ENUM)(e.Value.ToString(), Nothing, "Name")
			End If
		End If
	End Sub

	''' <summary>
	''' Shows the mission's StringID in the mission column, or an empty string when the row has no
	''' mission. Other columns are left to the grid's default handling.
	''' </summary>
	Private Sub gridMissionMetrics_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridMissionMetrics.GetUnboundValue

		Dim msnCInd As Integer = gridMissionMetrics.Cols("MissionCol").Index

		Dim row As SiteMissionConstraint = GetBoundRowItem(Of SiteMissionConstraint)(gridMissionMetrics, e.Row)
		If row IsNot Nothing AndAlso e.Col = msnCInd Then
			Dim msn As Mission = row.Mission
			e.Value = If(msn Is Nothing, String.Empty, msn.StringID)
		End If

	End Sub

	''' <summary>
	''' Gives each constraint row a display format taken from its PreferredFormat. The format is
	''' applied to both the limit and objective cells. Grids lacking either column are skipped
	''' entirely, and rows not bound to a ResponseFunction keep their existing style.
	''' </summary>
	Private Sub ResetCellFormats(conGrid As C1FlexGrid)
		If conGrid.Cols.Contains("SingleValueLimit") AndAlso conGrid.Cols.Contains("SingleValueObjective") Then
			Dim lCPos As Integer = conGrid.Cols("SingleValueLimit").Index
			Dim oCPos As Integer = conGrid.Cols("SingleValueObjective").Index

			'Interate through rows and reset cell's formats.
			For i As Integer = conGrid.Rows.Fixed To conGrid.Rows.Count - 1
				Dim curCon As ResponseFunction = GetBoundRowItem(Of ResponseFunction)(conGrid, i)
				If curCon IsNot Nothing Then
					Dim lf As String = curCon.PreferredFormat
					'fix previous C1 auto escaping bug.
					lf = lf.Replace("\%", "%")

					' Each row gets its own new unnamed style, so rows with different formats do
					' not overwrite one another.
					Dim cFormat As CellStyle = conGrid.Styles.Add(String.Empty)
					cFormat.Format = lf
					conGrid.SetCellStyle(i, lCPos, cFormat)
					conGrid.SetCellStyle(i, oCPos, cFormat)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' One tooltip handler shared by every available, chosen and summary grid; the tooltip text is
	''' drawn from CON_PROP_DESC.
	''' </summary>
	Private Sub conGrid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridAvailCostMetrics.MouseMove, gridCostMetrics.MouseMove, gridAvailLoadMetrics.MouseMove, gridLoadMetrics.MouseMove, gridAvailFuelMetrics.MouseMove, gridFuelMetrics.MouseMove, gridAvailRenewMetrics.MouseMove, gridRenewMetrics.MouseMove, gridAvailEffMetrics.MouseMove, gridEffMetrics.MouseMove, gridAvailFaultMetrics.MouseMove, gridFaultMetrics.MouseMove, gridAvailFootMetrics.MouseMove, gridFootMetrics.MouseMove, gridAvailOpMetrics.MouseMove, gridOpMetrics.MouseMove, gridSummary.MouseMove, gridAvailPFMetrics.MouseMove, gridAvailMissionMetrics.MouseMove, gridMissionMetrics.MouseMove
		Dim conGrid As C1FlexGrid = TryCast(sender, C1FlexGrid)
		If conGrid IsNot Nothing Then
			C1Common.UtilFuncs.HandleAllToolTip(conGrid, CON_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
		End If
	End Sub

#Region "Events"

	''' <summary>
	''' A newly added microgrid constraint gets its handlers and category placement, marks the
	''' control for an error check and records its undo pack. The summary is rebuilt rather than
	''' appended to, keeping microgrid constraints ahead of site ones.
	''' </summary>
	Private Sub myMicrogrid_AddedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myMicrogrid.AddedConstraint
		AddConstraintHandlers(args.Item)
		AddConstraintToMetricList(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
		RebuildSummaryList()
	End Sub

	''' <summary>
	''' Removing an item keeps the relative order of the rest, so the summary entry is removed
	''' directly instead of rebuilding the list.
	''' </summary>
	Private Sub myMicrogrid_RemovedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myMicrogrid.RemovedConstraint
		RemoveConstraintHandlers(args.Item)
		RemoveConstraintFromMetricList(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
		_summaryList.Remove(args.Item)
	End Sub

	''' <summary>
	''' A canceled add or remove changes nothing; it only shows the reasons.
	''' </summary>
	Private Sub myMicrogrid_AddConstraintCanceled(sender As Model, args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myMicrogrid.AddConstraintCanceled
		DisplayCancellationReasons(args)
	End Sub

	Private Sub myMicrogrid_RemoveConstraintCanceled(sender As Model, args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myMicrogrid.RemoveConstraintCanceled
		DisplayCancellationReasons(args)
	End Sub

	''' <summary>
	''' Order matters: gridSummary_MouseDoubleClick maps a row index to microgrid constraints first
	''' and site constraints after.
	''' </summary>
	Private Sub RebuildSummaryList()

		_summaryList.Clear()

		For Each mCon In myMicrogrid.Constraints
			_summaryList.Add(mCon)
		Next

		For Each sCon In mySite.Constraints
			_summaryList.Add(sCon)
		Next

	End Sub

	''' <summary>
	''' Site counterpart of myMicrogrid_AddedConstraint, with the same steps in the same order.
	''' </summary>
	Private Sub mySite_AddedConstraint(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySite.AddedConstraint
		AddConstraintHandlers(args.Item)
		AddConstraintToMetricList(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
		RebuildSummaryList()
	End Sub

	''' <summary>
	''' Site counterpart of myMicrogrid_RemovedConstraint.
	''' </summary>
	Private Sub mySite_RemovedConstraint(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySite.RemovedConstraint
		RemoveConstraintHandlers(args.Item)
		RemoveConstraintFromMetricList(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
		_summaryList.Remove(args.Item)
	End Sub

	Private Sub mySite_AddConstraintCanceled(sender As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySite.AddConstraintCanceled
		DisplayCancellationReasons(args)
	End Sub

	Private Sub mySite_RemoveConstraintCanceled(sender As SystemOfSystems, args As ModifyListCanceledEventArgs(Of SOSConstraint)) Handles mySite.RemoveConstraintCanceled
		DisplayCancellationReasons(args)
	End Sub

	''' <summary>
	''' Only the available mission grid uses the site path. All other available grids go through
	''' mgProtoGrid_MouseDoubleClick.
	''' </summary>
	Private Sub siteProtoGrid_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridAvailMissionMetrics.MouseDoubleClick
		Dim conGrid As C1FlexGrid = TryCast(sender, C1FlexGrid)
		If conGrid IsNot Nothing Then
			Dim ht As HitTestInfo = conGrid.HitTest(e.Location)
			AddSiteMetricToChosen(conGrid, ht.Row)
		End If
	End Sub

	Private Sub mgProtoGrid_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridAvailCostMetrics.MouseDoubleClick, gridAvailLoadMetrics.MouseDoubleClick, gridAvailFuelMetrics.MouseDoubleClick, gridAvailRenewMetrics.MouseDoubleClick, gridAvailEffMetrics.MouseDoubleClick, gridAvailFaultMetrics.MouseDoubleClick, gridAvailFootMetrics.MouseDoubleClick, gridAvailOpMetrics.MouseDoubleClick, gridAvailPFMetrics.MouseDoubleClick
		Dim conGrid As C1FlexGrid = TryCast(sender, C1FlexGrid)
		If conGrid IsNot Nothing Then
			Dim ht As HitTestInfo = conGrid.HitTest(e.Location)
			AddMicrogridMetricToChosen(conGrid, ht.Row)
		End If
	End Sub

	''' <summary>
	''' The row test rejects fixed header rows and hit rows outside the data. No grid is updated
	''' here directly; the category lists and summary are refreshed by the AddedConstraint handlers.
	''' </summary>
	Private Sub AddMicrogridMetricToChosen(grid As C1FlexGrid, r As Integer)
		Dim rBounds As RowCollection = grid.Rows
		If r >= rBounds.Fixed AndAlso r < rBounds.Count Then
			rBounds = Nothing
			Dim prot As MicrogridConstraint.Prototype = GetBoundRowItem(Of MicrogridConstraint.Prototype)(grid, r)

			If prot IsNot Nothing Then
				Dim baseName As String = prot.StringID


				Dim indic As Integer = 1
				' The new name is built from the prototype's StringID, a counter starting at 1 and
				' the microgrid's existing constraints.
				Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of ModelConstraint)(baseName, indic, myMicrogrid.Constraints, True, False)
				Dim newCon As MicrogridConstraint = prot.CreateImpl(myMicrogrid)
				newCon.StringID = newName
				myMicrogrid.Constraints.Add(newCon)
			End If
		End If
	End Sub

	''' <summary>
	''' Same flow as AddMicrogridMetricToChosen, but the prototype is a site prototype and the
	''' constraint is added to the site's list.
	''' </summary>
	Private Sub AddSiteMetricToChosen(grid As C1FlexGrid, r As Integer)
		Dim rBounds As RowCollection = grid.Rows
		If r >= rBounds.Fixed AndAlso r < rBounds.Count Then
			rBounds = Nothing

			Dim prot As SiteConstraint.Prototype = GetBoundRowItem(Of SiteConstraint.Prototype)(grid, r)

			If prot IsNot Nothing Then
				Dim baseName As String = prot.StringID

				Dim indic As Integer = 1
				Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of SOSConstraint)(baseName, indic, mySite.Constraints, True, False)
				Dim newCon As SiteConstraint = prot.CreateImpl(mySite)
				newCon.StringID = newName
				mySite.Constraints.Add(newCon)
			End If
		End If
	End Sub

	''' <summary>
	''' Adds the current row of whichever grid opened the context menu, using the microgrid path.
	''' </summary>
	Private Sub cmsItemAddToChosen_Click(sender As Object, e As EventArgs) Handles cmsItemAddToChosen.Click
		Dim clCGrid As C1FlexGrid = TryCast(cmsAddMetric.SourceControl, C1FlexGrid)
		If clCGrid IsNot Nothing Then
			AddMicrogridMetricToChosen(clCGrid, clCGrid.Row)
		End If
	End Sub

	''' <summary>
	''' Because the list is ByRef, a caller can pass a field that is still Nothing; the list is
	''' created on first registration. The prototype records the constraint type, its display name,
	''' the units and the improvement type.
	''' </summary>
	Private Shared Sub RegisterMGCon(Of ConT)(ByRef into As BindingList(Of MicrogridConstraint.Prototype), units As String, impType As ImprovementType)

		Dim cT As Type = GetType(ConT)
		Dim cName As String = Util.UtilFuncs.GetDisplayName(cT, "DisplayName")


		If into Is Nothing Then
			into = New BindingList(Of MicrogridConstraint.Prototype)
		End If

		into.Add(New MicrogridConstraint.Prototype(cT, cName, units, impType, Nothing))

	End Sub

	''' <summary>
	''' Site-prototype counterpart of RegisterMGCon, with the same lazy creation of the list.
	''' </summary>
	Private Shared Sub RegisterSiteCon(Of ConT)(ByRef into As BindingList(Of SiteConstraint.Prototype), units As String, impType As ImprovementType)

		Dim cT As Type = GetType(ConT)
		Dim cName As String = Util.UtilFuncs.GetDisplayName(cT, "DisplayName")


		If into Is Nothing Then
			into = New BindingList(Of SiteConstraint.Prototype)
		End If

		into.Add(New SiteConstraint.Prototype(cT, cName, units, impType, Nothing))

	End Sub

	''' <summary>
	''' Summary rows are laid out as microgrid constraints followed by site constraints. For
	''' example, with 1 fixed row and 3 microgrid constraints, row 5 gives index 4. Since 4 is not
	''' below 3, it becomes site index 1.
	''' </summary>
	Private Sub gridSummary_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridSummary.MouseDoubleClick

		'Get the hit test info
		Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridSummary.HitTest(e.Location)
		Dim rInd As Integer = ht.Row
		Dim cCount As Integer = gridSummary.Rows.Count
		Dim fCount As Integer = gridSummary.Rows.Fixed

		If rInd < cCount AndAlso rInd >= fCount Then
			Dim grRInd As Integer = rInd - fCount

			Dim con As Object = Nothing
			If grRInd < myMicrogrid.Constraints.Count Then
				con = myMicrogrid.Constraints(grRInd)
			Else
				grRInd -= myMicrogrid.Constraints.Count
				con = mySite.Constraints(grRInd)
			End If

			' The navigation target carries the constraint and its index within its own list, not
			' the summary row.
			Dim nav As New UtilFuncs.ObjectNavigation(con, grRInd)
			NavigateTo(New Pair(Of String, UtilFuncs.BasicNavigation)("<unknown>", nav))
		End If

	End Sub

	''' <summary>
	''' Depth-first search for the first splitter panel whose name contains "Avail". A matching
	''' panel is returned without searching inside it. A non-matching one has its children searched
	''' in control order.
	''' </summary>
	Private Function FindAvailMetricsPanel(inCont As Control) As C1SplitterPanel
		Dim cPan As C1SplitterPanel = TryCast(inCont, C1SplitterPanel)
		If cPan IsNot Nothing AndAlso cPan.Name.Contains("Avail") Then
			Return cPan
		Else
			For Each chCont As Control In inCont.Controls
				Dim retCPan As C1SplitterPanel = FindAvailMetricsPanel(chCont)
				If retCPan IsNot Nothing Then
					Return retCPan
				End If
			Next

			Return Nothing
		End If
	End Function

	''' <summary>
	''' Returns the control itself when it is a split container, otherwise the first one found
	''' depth-first among its children.
	''' </summary>
	Private Function FindSplitContainer(inCont As Control) As C1SplitContainer
		Dim cCont As C1SplitContainer = TryCast(inCont, C1SplitContainer)
		If cCont IsNot Nothing Then
			Return cCont
		Else
			For Each chCont As Control In inCont.Controls
				Dim retCCont As C1SplitContainer = FindSplitContainer(chCont)
				If retCCont IsNot Nothing Then
					Return retCCont
				End If
			Next

			Return Nothing
		End If
	End Function

	''' <summary>
	''' Before the tab switches, the available-metrics panel on the tab being left becomes the
	''' layout source. Every other panel in _availPans copies its collapsed state and width, so all
	''' tabs look alike after switching.
	''' </summary>
	Private Sub cdtMain_SelectedIndexChanging(sender As Object, e As C1.Win.C1Command.SelectedIndexChangingEventArgs) Handles cdtMain.SelectedIndexChanging
		'Need to get old tab and find sub container, find available metric and use to set others:

		Dim curSplCon As C1SplitContainer = FindSplitContainer(cdtMain.SelectedTab)

		'Get panel to set to.
		Dim newIndex As Integer = e.NewIndex
		Dim newTab As C1.Win.C1Command.C1DockingTabPage = cdtMain.TabPages(newIndex)

		Dim otherPan As C1SplitterPanel = FindAvailMetricsPanel(curSplCon)

		For Each avPan As C1SplitterPanel In _availPans
			If avPan IsNot otherPan Then
				' For a panel whose own name contains "Avail", the search returns that panel
				' itself; otherwise it looks inside it.
				Dim setTo As C1SplitterPanel = FindAvailMetricsPanel(avPan)
				CopyLayout(otherPan, setTo)
			End If
		Next

	End Sub

	''' <summary>
	''' Container overload: locates the available-metrics panel on each side, then copies collapsed
	''' state and width.
	''' </summary>
	Private Sub CopyLayout(fromSP As C1SplitContainer, toSP As C1SplitContainer)
		Dim fromAvPan As C1SplitterPanel = FindAvailMetricsPanel(fromSP)
		Dim toAvPan As C1SplitterPanel = FindAvailMetricsPanel(toSP)
		toAvPan.Collapsed = fromAvPan.Collapsed
		toAvPan.Width = fromAvPan.Width
	End Sub

	Private Sub CopyLayout(fromSP As C1SplitterPanel, toSP As C1SplitterPanel)
		toSP.Collapsed = fromSP.Collapsed
		toSP.Width = fromSP.Width
	End Sub

	''' <summary>
	''' Before a phase cell is edited, its combo list is limited to the row's AllowedPhases. When no
	''' constraint is bound to the row, the full phase list is offered.
	''' </summary>
	Private Sub gridLoadMetrics_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridLoadMetrics.BeforeEdit
		Dim phaseC As Integer = gridLoadMetrics.Cols("PhaseCol").Index
		If e.Col = phaseC Then
			Dim row As MicrogridLoadConstraint = GetBoundRowItem(Of MicrogridLoadConstraint)(gridLoadMetrics, e.Row)
			Dim phIncl As String = If(row Is Nothing, GetEnumSubsetComboList(Of MicrogridLoadConstraint.PHASE_ENUM)(False, "Name", Nothing), GetEnumSubsetComboList(Of MicrogridLoadConstraint.PHASE_ENUM)(False, "Name", row.AllowedPhases))
			gridLoadMetrics.Cols(e.Col).ComboList = phIncl
		End If
	End Sub

	''' <summary>
	''' Delete on any chosen-metric grid gathers the selected bound constraints. They are passed to
	''' ExecuteItemDeletes together with the key event.
	''' </summary>
	Private Sub metricGrid_KeyDown(sender As Object, e As KeyEventArgs) Handles gridCostMetrics.KeyDown, gridLoadMetrics.KeyDown, gridFuelMetrics.KeyDown, gridRenewMetrics.KeyDown, gridEffMetrics.KeyDown, gridFaultMetrics.KeyDown, gridFootMetrics.KeyDown, gridOpMetrics.KeyDown, gridPFMetrics.KeyDown, gridMissionMetrics.KeyDown
		If e.KeyCode = Keys.Delete Then
			Dim selCon As IReadOnlyCollection(Of Constraint) = GetSelectedBoundRowItems(Of Constraint)(TryCast(sender, C1FlexGrid), True)
			ExecuteItemDeletes(selCon, e)
		End If
	End Sub

	Private Sub gridSummary_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSummary.KeyDown
		If e.KeyCode = Keys.Delete Then
			DeleteSummaryItems(e)
		End If
	End Sub

	''' <summary>
	''' Summary rows are bound to both microgrid and site constraints, so one selection can delete
	''' from both lists.
	''' </summary>
	Private Sub DeleteSummaryItems(e As KeyEventArgs)
		Dim selItems As IReadOnlyCollection(Of Constraint) = GetSelectedBoundRowItems(Of Constraint)(gridSummary, True)
		ExecuteItemDeletes(selItems, e)
	End Sub

#End Region

End Class
