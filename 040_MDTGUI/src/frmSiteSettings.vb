' Provides a settings form for one site: its name, notes, diesel, propane and natural gas costs,
' and its power utility with a grid of design basis threats (failure modes). OnLoad binds the site
' and utility to binding sources, binds the grid to the utility's live FailureModes list and
' subscribes to every threat, its distributions and its hazards. Grid edits go through shared
' drop-down editors, and the resulting change events push undo packs, refit columns and refresh
' the utility reliability text boxes. The nested tester turns model checks into logs tagged with a
' control name and navigation. OnFormClosed must reverse OnLoad while myPowerUtility is still set.
#Region "Imports statements"
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Distributions.Entities
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports System.Linq.Enumerable
Imports DRANONO
Imports DRANONO.GUI.Controls
#End Region

Public Class frmSiteSettings
#Region "Nested types"

	''' <summary>
	''' Validates a site for wizard tree entries, attaching each check result to a control name and
	''' a navigation so the entry can point at the offending text box or grid row.
	''' </summary>
	Private Class MyDataTester
		Inherits DataTester

		''' <summary>
		''' Site read by both TestEntry overrides and by Test; it is fixed at construction.
		''' </summary>
		Private ReadOnly _site As Site

		''' <summary>
		''' Error pass: delegates to ErrorTest with the stored site, and the manager argument is not
		''' used.
		''' </summary>
		Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
			Return ErrorTest(entry, _site)
		End Function

		''' <summary>
		''' Builds one log of all field errors. Name and notes checks use the overload that takes rv
		''' directly, while the cost checks return a log that is merged into rv. One
		''' TextBoxNavigation(0) instance is shared by every text field.
		''' </summary>
		Public Function ErrorTest(entry As WizardTreeEntry, s As Site) As Log
			Dim rv As Log = New Log()
			Dim nav As UtilFuncs.TextBoxNavigation = New UtilFuncs.TextBoxNavigation(0)

			UpdateUserData(rv, s.CheckStringID(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtSiteName", nav))
			UpdateUserData(rv, s.CheckNotes(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtSiteNotes", nav))

			rv.Merge(UpdateUserData(s.CheckDieselDeliveryCharge(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtDieselDeliveryCost", nav)))
			rv.Merge(UpdateUserData(s.CheckDieselFuelCost(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtDieselCostPerGallon", nav)))

			rv.Merge(UpdateUserData(s.CheckPropaneDeliveryCharge(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPropaneDeliveryCost", nav)))
			rv.Merge(UpdateUserData(s.CheckPropaneFuelCost(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtPropaneCostPerGallon", nav)))

			rv.Merge(UpdateUserData(s.CheckNaturalGasCost(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtNatGasCostPerMMBTU", nav)))

			Dim util As PowerUtility = s.PowerUtility

			UpdateUserData(rv, util.CheckStringID(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtUtilName", nav))
			' The utility-wide check has row -1 rather than the index of a real threat, so it
			' points at the grid itself instead of a single row.
			rv.Merge(UpdateUserData(util.CheckHasFailureModes(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridUtilDBTs", New UtilFuncs.C1FlexGridRowColNavigation(-1, Nothing, 0))))

			' Each threat gets its own log tagged with its list index i as the navigation row, so
			' threat i = 2 is reported with row argument 2.
			For i = 0 To util.FailureModes.Count - 1
				Dim log As Log = Test(util.FailureModes(i))
				Dim nav_grid As UtilFuncs.C1FlexGridRowColNavigation = New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)

				UpdateUserData(log, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridUtilDBTs", nav_grid))

				rv.Merge(log)
			Next

			Return rv
		End Function

		''' <summary>
		''' Row check for a single threat against the stored site's utility;
		''' UpdateRowErrorIndicators also passes it as the per-row callback.
		''' </summary>
		Public Function Test(dbt As DesignBasisThreat) As Log
			Return dbt.VerifyUsability(_site.PowerUtility)
		End Function

		''' <summary>
		''' Task pass for to-dos rather than errors; delegates to the shared TaskTest with the
		''' stored site.
		''' </summary>
		Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
			Return TaskTest(entry, _site)
		End Function

		''' <summary>
		''' The to-do check for a single threat looks only at its notes.
		''' </summary>
		Public Overloads Shared Function TaskTest(dbt As DesignBasisThreat) As Log
			Return dbt.CheckNotesForToDos()
		End Function

		''' <summary>
		''' Per-threat to-do logs are tagged with grid row i, then the site-notes log is merged
		''' last, and the result of that merge is what gets returned.
		''' </summary>
		Public Overloads Shared Function TaskTest(entry As WizardTreeEntry, s As Site) As Log
			Dim rv As Log = New Log()

			Dim util As PowerUtility = s.PowerUtility

			For i = 0 To util.FailureModes.Count - 1
				Dim log As Log = TaskTest(util.FailureModes(i))
				Dim nav_grid As UtilFuncs.C1FlexGridRowColNavigation = New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)

				UpdateUserData(log, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridUtilDBTs", nav_grid))

				rv.Merge(log)
			Next

			Dim nav As UtilFuncs.TextBoxNavigation = New UtilFuncs.TextBoxNavigation(0)

			Return rv.Merge(
				UpdateUserData(s.CheckSiteNotesForToDos(), entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtSiteNotes", nav))
			)
		End Function

		Public Sub New(s As Site)
			_site = s
		End Sub

	End Class

#End Region

	''' <summary>
	''' Lets wizard code test a site through the interface without seeing the private tester type.
	''' </summary>
	Public Shared Function CreateDataTester(s As Site) As IWizardGridEntryTester
		Return New MyDataTester(s)
	End Function

	''' <summary>
	''' Order: base indicators first, then the field icons, then the row icons, all added to one log
	''' that is returned.
	''' </summary>
	Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)

		UpdateFieldErrorIndicators(errLog)

		Return UpdateRowErrorIndicators(errLog)
	End Function

	''' <summary>
	''' mySite must be set before load, because binding, grid rebinding and handler setup all read
	''' it. AddAllDBTHandlers reads myPowerUtility.FailureModes, so a form built without a site
	''' fails here.
	''' </summary>
	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

        SiteBindingSource.DataSource = mySite
		DefaultInitializeGrid(gridUtilDBTs)
		' Binds the grid to the utility's live list, so adds and removes in the model show up as
		' rows. The empty shared list is passed as the second source.
		RebindGrid(gridUtilDBTs, mySite.PowerUtility.FailureModes, EMPTY_FM_SRC, AddressOf list_SortApplied)
		AddAllDBTHandlers(myPowerUtility)
        PowerUtilityBindingSource.DataSource = myPowerUtility

		gridUtilDBTs.AutoSizeCol(gridUtilDBTs.Cols("MTTRCol").Index, 25)
		gridUtilDBTs.AutoSizeCol(gridUtilDBTs.Cols("MTBFCol").Index, 25)

		' A single distribution editor serves both the MTTR and MTBF columns. BeforeEdit chooses
		' which distribution it edits, and BeforeDropDownOpen chooses which distributions are
		' allowed.
		ucDistEdit.ParamUnits = "hrs"
		cddcDistEdit.DropDownForm = ucDistEdit
		cddcHazards.DropDownForm = ucHazEdit
        gridUtilDBTs.Cols("MTTRCol").Editor = cddcDistEdit
        gridUtilDBTs.Cols("MTBFCol").Editor = cddcDistEdit
        gridUtilDBTs.Cols("HazardsCol").Editor = cddcHazards

		' For example, 1234.5 shows as "1,234.5" under "#,#0.0#", and 0.123456789 shows as
		' "0.123457" under "#,#0.0#####". SetToolTip shows the full value whenever the text is
		' rounded.
		txtUtilOutPerYear.DataBindings("Text").FormatString = "#,#0.0#####"
		txtUtilMTTR.DataBindings("Text").FormatString = "#,#0.0#"
		txtUtilMTBF.DataBindings("Text").FormatString = "#,#0.0#"
		' Ties the grid's Notes column to a note editor; OnFormClosed closes it.
		_notesBinder = New Global.Common.Entities.GUI.FlexGridNoteEditorTie(gridUtilDBTs, "Notes")
		C1Common.UtilFuncs.InstallErrorIcons(ilErrors)
    End Sub

	''' <summary>
	''' Reverses OnLoad. The grid is pointed at the empty list so it drops the utility's list.
	''' Handlers are removed before myPowerUtility is cleared, because RemoveAllDBTHandlers reads
	''' FailureModes from it and would throw on Nothing.
	''' </summary>
	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)

		RebindGrid(gridUtilDBTs, EMPTY_FM_SRC, EMPTY_FM_SRC, AddressOf list_SortApplied)
        RemoveAllDBTHandlers(myPowerUtility)
        myPowerUtility = Nothing
		_notesBinder.Close()
	End Sub

	''' <summary>
	''' Also clears the per-row grid errors and the group-box icon that UpdateRowErrorIndicators
	''' sets.
	''' </summary>
	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridUtilDBTs, True)
		gbUtilFailModes.Image = Nothing
    End Sub

    ''' <summary>
    ''' Refits the MTTR column to its content with the argument 25. Called after an MTTR change and
    ''' after any threat is added or removed; sender and args are ignored.
    ''' </summary>
    Protected Overridable Sub failMode_MTTRColResize(sender As Object, args As EventArgs)
		gridUtilDBTs.AutoSizeCol(gridUtilDBTs.Cols("MTTRCol").Index, 25)
	End Sub

	''' <summary>
	''' MTBF counterpart of failMode_MTTRColResize, with the same callers and the same ignored
	''' arguments.
	''' </summary>
	Protected Overridable Sub failMode_MTBFColResize(failMode As Object, args As EventArgs)
		gridUtilDBTs.AutoSizeCol(gridUtilDBTs.Cols("MTBFCol").Index, 25)
	End Sub

	''' <summary>
	''' Fuel fields are grouped into one log per fuel, so each fuel's picker icon shows the most
	''' serious category of its own fields, or -1 (no image) when the log is empty. A diesel cost
	''' warning alone therefore sets cdtpDieselCost to that warning's category.
	''' </summary>
	Protected Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.AddEntry(SetError(txtSiteName, mySite.CheckStringID(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(SetError(txtUtilName, myPowerUtility.CheckStringID(), ErrorIconAlignment.MiddleRight))

        Dim dslog As Log = New Log()

        dslog.AddEntry(SetError(txtDieselCostPerGallon, mySite.CheckDieselFuelCost(), ErrorIconAlignment.MiddleRight, 12))
        dslog.AddEntry(SetError(txtDieselDeliveryCost, mySite.CheckDieselDeliveryCharge(), ErrorIconAlignment.MiddleRight, 12))

        errLog.AddEntry(dslog)

        cdtpDieselCost.ImageIndex = If(dslog.IsEmpty, -1, dslog.MostSeriousEntryCategory)

        Dim pslog As Log = New Log()

        pslog.AddEntry(SetError(txtPropaneCostPerGallon, mySite.CheckPropaneFuelCost(), ErrorIconAlignment.MiddleRight, 12))
        pslog.AddEntry(SetError(txtPropaneDeliveryCost, mySite.CheckPropaneDeliveryCharge(), ErrorIconAlignment.MiddleRight, 12))

        errLog.AddEntry(pslog)

        cdtpPropaneCost.ImageIndex = If(pslog.IsEmpty, -1, pslog.MostSeriousEntryCategory)

        Dim ngslog As Log = New Log()

        ngslog.AddEntry(SetError(txtNatGasCostPerMMBTU, mySite.CheckNaturalGasCost(), ErrorIconAlignment.MiddleRight, 12))

        errLog.AddEntry(ngslog)

        cdtpNatGasCost.ImageIndex = If(ngslog.IsEmpty, -1, ngslog.MostSeriousEntryCategory)

		Return errLog
	End Function

	''' <summary>
	''' RemoveSiteHandlers must list the same property names, or subscriptions for StringID and
	''' Notes would outlive the form.
	''' </summary>
	Protected Overrides Sub AddSiteHandlers()
		MyBase.AddSiteHandlers()

		UtilFuncs.AddAllAffiliatedValueEvents(Of frmSiteSettings, Site)(mySite, Me)
		' The bound name and description boxes change these, which the checks and tasks read.
		UtilFuncs.AddAllValueChangeEvents(mySite, Me, "StringID", "Notes")
	End Sub

	Protected Overrides Sub RemoveSiteHandlers()
		MyBase.RemoveSiteHandlers()

		UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmSiteSettings, Site)(mySite, Me)
		UtilFuncs.RemoveAllValueChangeEvents(mySite, Me, "StringID", "Notes")
	End Sub

	''' <summary>
	''' Ends any in-progress cell edit once the undo has been applied.
	''' </summary>
	Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
		MyBase.OnAfterUndo(e)

		gridUtilDBTs.FinishEditing()
	End Sub

	''' <summary>
	''' Same as after undo: ends any open cell edit once the redo has been applied.
	''' </summary>
	Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
		MyBase.OnAfterRedo(e)

		gridUtilDBTs.FinishEditing()
	End Sub

	''' <summary>
	''' Called in OnLoad for the threats already present; later additions are subscribed in
	''' myPowerUtility_AddedFailureMode.
	''' </summary>
	Protected Sub AddAllDBTHandlers(unrel As IUnreliable(Of DesignBasisThreat))
		For Each dbt In unrel.FailureModes
			AddDBTHandlers(dbt)
		Next
	End Sub

	''' <summary>
	''' Subscribes to the MTTR and MTBF objects present at this moment, skipping either one when it
	''' is Nothing. It also subscribes to hazard list changes and every current hazard.
	''' RemoveDBTHandlers must mirror this exactly.
	''' </summary>
	Protected Overridable Sub AddDBTHandlers(dbt As DesignBasisThreat)
		MyBase.AddFailureModeHandlers(dbt)

		If dbt.MTTR IsNot Nothing Then
			AddHandler dbt.MTTR.ChangedParameter, AddressOf fm_ChangedParameter
		End If

		If dbt.MTBF IsNot Nothing Then
			AddHandler dbt.MTBF.ChangedParameter, AddressOf fm_ChangedParameter
		End If

		AddHandler dbt.AddedHazard, AddressOf dbt_AddedHazard
		AddHandler dbt.RemovedHazard, AddressOf dbt_RemovedHazard

		AddAllHazardHandlers(dbt)
	End Sub

	Protected Sub AddAllHazardHandlers(dbt As DesignBasisThreat)
		For Each haz In dbt.Hazards
			AddHazardHandlers(haz)
		Next
	End Sub

	''' <summary>
	''' Hazards are subscribed here when present at setup or added later (dbt_AddedHazard), and
	''' unsubscribed when removed.
	''' </summary>
	Protected Sub AddHazardHandlers(haz As Hazard)
		UtilFuncs.AddAllAffiliatedValueEvents(Of frmSiteSettings, Hazard)(haz, Me)
	End Sub

	''' <summary>
	''' Used on close and mirrors AddAllDBTHandlers over the same list.
	''' </summary>
	Protected Sub RemoveAllDBTHandlers(unrel As IUnreliable(Of DesignBasisThreat))
		For Each dbt In unrel.FailureModes
			RemoveDBTHandlers(dbt)
		Next
	End Sub

	''' <summary>
	''' Undoes AddDBTHandlers step for step, including the Nothing checks on each distribution.
	''' </summary>
	Protected Overridable Sub RemoveDBTHandlers(dbt As DesignBasisThreat)
        MyBase.RemoveFailureModeHandlers(dbt)
        If dbt.MTTR IsNot Nothing Then
            RemoveHandler dbt.MTTR.ChangedParameter, AddressOf fm_ChangedParameter
        End If

        If dbt.MTBF IsNot Nothing Then
            RemoveHandler dbt.MTBF.ChangedParameter, AddressOf fm_ChangedParameter
        End If
		RemoveHandler dbt.AddedHazard, AddressOf dbt_AddedHazard
		RemoveHandler dbt.RemovedHazard, AddressOf dbt_RemovedHazard

		RemoveAllHazardHandlers(dbt)
	End Sub

	Protected Sub RemoveAllHazardHandlers(dbt As DesignBasisThreat)
		For Each haz In dbt.Hazards
			RemoveHazardHandlers(haz)
		Next
	End Sub

	Protected Sub RemoveHazardHandlers(haz As Hazard)
		UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmSiteSettings, Hazard)(haz, Me)
	End Sub

	''' <summary>
	''' Beyond the base handling, the MTTR column is refitted to the new distribution's text.
	''' </summary>
	Protected Overrides Sub ChangedMTTR(fm As Object, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
		MyBase.ChangedMTTR(fm, args)

		failMode_MTTRColResize(fm, args)
	End Sub

	''' <summary>
	''' Beyond the base handling, the MTBF column is refitted to the new distribution's text.
	''' </summary>
	Protected Overrides Sub ChangedMTBF(fm As FailureMode, args As ModifiedValueWithUndoEventArgs(Of IDistribution))
		MyBase.ChangedMTBF(fm, args)

		failMode_MTBFColResize(fm, args)
	End Sub

	''' <summary>
	''' The new hazard is subscribed before the change is propagated, so its own edits are caught
	''' from then on.
	''' </summary>
	Private Sub dbt_AddedHazard(sender As DesignBasisThreat, args As ModifiedListWithUndoEventArgs(Of Hazard))
        AddHazardHandlers(args.Item)
		entity_ChangedProp_ForAll(sender, args)
	End Sub

	''' <summary>
	''' The removed hazard is unsubscribed before the change is propagated.
	''' </summary>
	Private Sub dbt_RemovedHazard(sender As DesignBasisThreat, args As ModifiedListWithUndoEventArgs(Of Hazard))
		RemoveHazardHandlers(args.Item)
		entity_ChangedProp_ForAll(sender, args)
	End Sub

	''' <summary>
	''' Fires when a parameter inside a distribution changes without the distribution object being
	''' replaced. Both columns are invalidated so their cells redraw from GetUnboundValue.
	''' </summary>
	Private Sub fm_ChangedParameter(dist As IDistribution, args As ModifiedValueWithUndoEventArgs(Of Double))
		entity_ChangedProp_ForAll(dist, args)

		gridUtilDBTs.Cols("MTBFCol").Invalidate()
		gridUtilDBTs.Cols("MTTRCol").Invalidate()
	End Sub

	''' <summary>
	''' Refreshes the three utility reliability text boxes. Called after every grid edit and after
	''' each threat is added or removed.
	''' </summary>
	Private Sub RevertReliabilityFields()
		RevertBoundTextField(txtUtilMTBF)
		RevertBoundTextField(txtUtilMTTR)
		RevertBoundTextField(txtUtilOutPerYear)
	End Sub

	Private Sub gridUtilDBTs_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridUtilDBTs.AfterEdit
		RevertReliabilityFields()
	End Sub

	''' <summary>
	''' Routes the row's objects to the drop-down editors before they open: the MTTR or MTBF
	''' distribution into ucDistEdit, or the whole threat into ucHazEdit.
	''' </summary>
	Private Sub gridUtilDBTs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridUtilDBTs.BeforeEdit
        'I have to cancel edit on the MTBF and MTTR columns since they are uneditabble, but as of
        'a later version of the C1FlexGrid, this doesn't work in AfterEdit, so I have to do it here.
        Dim mttrcol As Integer = gridUtilDBTs.Cols("MTTRCol").Index
        Dim mtbfcol As Integer = gridUtilDBTs.Cols("MTBFCol").Index
        Dim hazcol As Integer = gridUtilDBTs.Cols("HazardsCol").Index
        Dim row As DesignBasisThreat = GetBoundRowItem(Of DesignBasisThreat)(gridUtilDBTs, e.Row)

        If row Is Nothing Then
            'Welp, this is potentially a close shave here.  Because of the event ordering, there's a 
            'real possibility that an add to the current last row is currently in the process of creating
            'the row.  Its failure mode has been added, but the row has not yet been added to the grid.
            'This would throw an exception on the GetBoundRowItem, so we can't check that the item is not
            'type-correct.  This shouldn't really be a supported feature anyway, so we'll just cancel the edit
            'no matter what (illegal) column is clicked on.

            e.Cancel = (e.Col = mtbfcol OrElse e.Col = mttrcol OrElse e.Col = hazcol)
        ElseIf e.Col = mttrcol Then
            ucDistEdit.Distribution = row.MTTR
        ElseIf e.Col = mtbfcol Then
            ucDistEdit.Distribution = row.MTBF
        ElseIf e.Col = hazcol Then
            ucHazEdit.DesignBasisThreat = row
        End If
    End Sub
	
    ''' <summary>
    ''' Limits the distribution choices by column: MTTR_DISTS for MTTR and MTBF_DISTS for MTBF, both
    ''' shown as a PDF curve.
    ''' </summary>
    Private Sub cddcDistEdit_BeforeDropDownOpen(sender As Object, e As EventArgs) Handles cddcDistEdit.BeforeDropDownOpen
        Dim col As Integer = gridUtilDBTs.Col

        If col = gridUtilDBTs.Cols("MTTRCol").Index Then
            ucDistEdit.AllowedDistributions = FailureMode.MTTR_DISTS
            ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
        ElseIf col = gridUtilDBTs.Cols("MTBFCOL").Index Then
            ucDistEdit.AllowedDistributions = FailureMode.MTBF_DISTS
            ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
        End If
    End Sub

    ''' <summary>
    ''' Moves keyboard focus into the hazard editor once its drop-down is showing.
    ''' </summary>
    Private Sub cddcHazardEdit_DropDownOpened(sender As Object, e As EventArgs) Handles cddcHazards.DropDownOpened
        ucHazEdit.GrabFocus()
	End Sub
	
    ''' <summary>
    ''' StoreInput runs first so pending input in the editor is committed before Distribution is
    ''' read and assigned to the threat. The cell value is then rebuilt through GetUnboundValue and
    ''' placed in the drop-down control so the cell shows the new distribution.
    ''' </summary>
    Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
        Dim row As Integer = gridUtilDBTs.Row
        Dim col As Integer = gridUtilDBTs.Col
        Dim dbt As DesignBasisThreat = GetBoundRowItem(Of DesignBasisThreat)(gridUtilDBTs, row)

        ucDistEdit.StoreInput()

        If col = gridUtilDBTs.Cols("MTTRCol").Index Then
            dbt.MTTR = ucDistEdit.Distribution
        ElseIf col = gridUtilDBTs.Cols("MTBFCol").Index Then
            dbt.MTBF = ucDistEdit.Distribution
        End If

        Dim args As UnboundValueEventArgs = New UnboundValueEventArgs(row, col, Nothing)

        gridUtilDBTs_GetUnboundValue(gridUtilDBTs, args)
        cddcDistEdit.Value = args.Value
    End Sub
	
    ''' <summary>
    ''' ucHazEdit works on the threat itself, so on close only the cell text is refreshed, namely
    ''' the hazard-count phrase from GetUnboundValue.
    ''' </summary>
    Private Sub cddcHazards_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcHazards.DropDownClosed
        Dim row As Integer = gridUtilDBTs.Row
        Dim col As Integer = gridUtilDBTs.Col
        Dim dbt As DesignBasisThreat = GetBoundRowItem(Of DesignBasisThreat)(gridUtilDBTs, row)
        Dim args As UnboundValueEventArgs = New UnboundValueEventArgs(row, col, Nothing)

        gridUtilDBTs_GetUnboundValue(gridUtilDBTs, args)
        cddcHazards.Value = args.Value
	End Sub

	''' <summary>
	''' BeforeGridSort records into _ufmSortUndo, using the column caption for the description, and
	''' AfterGridSort completes it. The two handlers must stay paired.
	''' </summary>
	Private Sub gridUtilDBTs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridUtilDBTs.BeforeSort
		BeforeGridSort(Of DesignBasisThreat)(gridUtilDBTs, _ufmSortUndo, "utility failure mode", gridUtilDBTs.Cols(e.Col).Caption)
	End Sub

	Private Sub gridUtilDBTs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridUtilDBTs.AfterSort
		AfterGridSort(Of DesignBasisThreat)(gridUtilDBTs, _ufmSortUndo)
	End Sub

	Private Sub gbUtilFailModes_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gbUtilFailModes.MouseMove
		UtilFuncs.HandleAllToolTip(gbUtilFailModes, toolTip, e, True)
	End Sub

	''' <summary>
	''' A new tester is built from the current mySite on each call, and Test runs on every bound
	''' row. The log is stored in the group box's Tag and shown as a 13x13 icon, or as no image when
	''' empty.
	''' </summary>
	Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		Dim tester As MyDataTester = New MyDataTester(mySite)
		Dim dbtErrors As Log = UpdateRowErrors(Of DesignBasisThreat)(gridUtilDBTs, AddressOf tester.Test)

		errLog.Merge(dbtErrors)
		myPowerUtility.CheckHasFailureModes(dbtErrors)
		gbUtilFailModes.Tag = dbtErrors
		gbUtilFailModes.Image = If(dbtErrors.IsEmpty, Nothing, dbtErrors.IconImage(13, 13))

		Return errLog
	End Function

	Private Sub gridUtilDBTs_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridUtilDBTs.MouseMove
		C1Common.UtilFuncs.HandleAllToolTip(gridUtilDBTs, FM_PROP_DESC, toolTip, 13, e)
	End Sub

	''' <summary>
	''' Ctrl+C copies and Ctrl+V pastes. Delete is matched without checking modifiers, so
	''' Ctrl+Delete also deletes.
	''' </summary>
	Private Sub gridUtilDBTs_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridUtilDBTs.KeyDown
		Dim ctrl As Boolean = e.Control

		If ctrl AndAlso e.KeyCode = Keys.C Then
			CopySelectedItemsToClipboard(e)
		ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
			PasteSelectedItemsFromClipboard(e)
		ElseIf e.KeyCode = Keys.Delete Then
			DeleteSelectedItems(e)
		End If
	End Sub

	''' <summary>
	''' Marks the key handled only when the count deleted is above zero; otherwise the grid still
	''' receives the key.
	''' </summary>
	Private Sub DeleteSelectedItems(e As System.Windows.Forms.KeyEventArgs)
		e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, DesignBasisThreat)(gridUtilDBTs, _
			mySite.PowerUtility.FailureModes,
			EachWordUpper(GetTypeName(Of DesignBasisThreat)("Name")),
			mySite.PowerUtility.GetTypeAndIDString()) > 0
	End Sub

	''' <summary>
	''' Pastes into the utility's live list, so rows appear through the list binding. The key is
	''' always marked handled, even when nothing is pasted.
	''' </summary>
	Private Sub PasteSelectedItemsFromClipboard(e As System.Windows.Forms.KeyEventArgs)
		UtilFuncs.PasteItemsFromClipboard(Of Guid, DesignBasisThreat)(
			mySite.PowerUtility.FailureModes,
			gridUtilDBTs,
			True,
			EachWordUpper(GetTypeName(Of DesignBasisThreat)("Name")),
			mySite.PowerUtility.GetTypeAndIDString(),
			MMPasteErrors
		)

		e.Handled = True
	End Sub

	''' <summary>
	''' Items are read as FailureMode, and the key is marked handled only when at least one row is
	''' selected.
	''' </summary>
	Private Sub CopySelectedItemsToClipboard(e As System.Windows.Forms.KeyEventArgs)
		Dim selItems As IReadOnlyCollection(Of FailureMode) = GetSelectedBoundRowItems(Of FailureMode)(gridUtilDBTs, True)

		If selItems.Count > 0 Then
			UtilFuncs.CopyItemsToClipboard(selItems, "Archive")
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Fills the three unbound columns: the MTTR and MTBF distribution objects, and a count phrase
	''' for hazards. Rows with no bound threat are left unchanged.
	''' </summary>
	private Sub gridUtilDBTs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
        Handles gridUtilDBTs.GetUnboundValue
		Dim item As DesignBasisThreat = GetBoundRowItem(Of DesignBasisThreat)(gridUtilDBTs, e.Row)

		If item IsNot Nothing Then
			If e.Col = gridUtilDBTs.Cols("MTTRCol").Index Then
				e.Value = item.MTTR
            ElseIf e.Col = gridUtilDBTs.Cols("MTBFCol").Index Then
                e.Value = item.MTBF
            ElseIf e.Col = gridUtilDBTs.Cols("HazardsCol").Index Then
				e.Value = MakePluralPhrase("Hazard", item.Hazards.Count, False)
			End If
		End If
	End Sub

    Private Sub gridUtilDBTs_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
        Handles gridUtilDBTs.SetUnboundValue

    End Sub

    ''' <summary>
    ''' A threat joined the list: it is subscribed, the add is pushed onto the undo stack, both
    ''' distribution columns are refitted and the reliability fields are refreshed.
    ''' </summary>
    Private Sub myPowerUtility_AddedFailureMode(sender As IUnreliable(Of DesignBasisThreat), args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) _
    Handles myPowerUtility.AddedFailureMode
        AddDBTHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
		failMode_MTBFColResize(sender, args)
		failMode_MTTRColResize(sender, args)
		RevertReliabilityFields()
	End Sub

	''' <summary>
	''' Shows why the add was refused. The flags differ from the success path only in the third one.
	''' </summary>
	Private Sub myPowerUtility_AddFailureModeCanceled(
		sender As IUnreliable(Of DesignBasisThreat),
		args As ModifyListCanceledEventArgs(Of DesignBasisThreat)
	) Handles myPowerUtility.AddFailureModeCanceled
		DisplayCancellationReasons(args, MMAddFailed)

		Me(False, True, False, True) = True
	End Sub

	''' <summary>
	''' Mirror of the added case: unsubscribes the threat, pushes the undo pack, refits the columns
	''' and refreshes the reliability fields.
	''' </summary>
	Private Sub myPowerUtility_RemovedFailureMode(sender As IUnreliable(Of DesignBasisThreat), args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) _
    Handles myPowerUtility.RemovedFailureMode
		RemoveDBTHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
		failMode_MTBFColResize(sender, args)
		failMode_MTTRColResize(sender, args)

		RevertReliabilityFields()
	End Sub

	''' <summary>
	''' Shows why the removal was refused; the flags match those in the refused-add case.
	''' </summary>
	Private Sub myPowerUtility_RemoveFailureModeCanceled(
		sender As IUnreliable(Of DesignBasisThreat),
		args As ModifyListCanceledEventArgs(Of DesignBasisThreat)
	) Handles myPowerUtility.RemoveFailureModeCanceled
		DisplayCancellationReasons(args, MMRemoveFailed)

		Me(False, True, False, True) = True
	End Sub

	''' <summary>
	''' Passes the utility's name change on to the shared change handling, so checks that read the
	''' name are updated.
	''' </summary>
	Private Sub myPowerUtility_ChangedStringID(sender As Common.Identified.IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myPowerUtility.ChangedStringID
		entity_ChangedProp_ForAll(Of Common.Identified.IStringIdentified)(sender, args)
	End Sub

	Private Sub txtUtilMTBF_MouseEnter(sender As Object, e As EventArgs) Handles txtUtilMTBF.MouseEnter
		SetToolTip(txtUtilMTBF, myPowerUtility.MTBF)
	End Sub

	Private Sub txtUtilMTTR_MouseEnter(sender As Object, e As EventArgs) Handles txtUtilMTTR.MouseEnter
		SetToolTip(txtUtilMTTR, myPowerUtility.MTTR)
	End Sub

	Private Sub txtUtilOutPerYear_MouseEnter(sender As Object, e As EventArgs) Handles txtUtilOutPerYear.MouseEnter
		SetToolTip(txtUtilOutPerYear, myPowerUtility.ApproximateOutagesPerYear)
	End Sub

	''' <summary>
	''' Shows the full-precision value only when the text box shows a rounded value. For example,
	''' MTBF 1234.56789 displays as "1,234.57", so the tooltip is "1234.56789". The tooltip is not
	''' reset when it already holds that text.
	''' </summary>
	Private Sub SetToolTip(onTxt As TextBox, fullVal As Double)
		If fullVal.ToString <> onTxt.Text AndAlso toolTip.GetToolTip(onTxt) <> fullVal.ToString Then
			toolTip.SetToolTip(onTxt, fullVal.ToString)
		End If
	End Sub

	''' <summary>
	''' Clears the tooltip on leave, so a later entry works out the value again.
	''' </summary>
	Private Sub txtUtil_MouseLeave(sender As Object, e As EventArgs) Handles txtUtilOutPerYear.MouseLeave,
																			txtUtilMTTR.MouseLeave,
																			txtUtilMTBF.MouseLeave
		toolTip.SetToolTip(sender, String.Empty)
	End Sub

	''' <summary>
	''' Declared WithEvents so the Handles clauses attach to whichever utility is assigned. It stays
	''' Nothing in constructors that take no site.
	''' </summary>
	Protected WithEvents myPowerUtility As PowerUtility

	''' <summary>
	''' Sort undo state shared between gridUtilDBTs_BeforeSort and gridUtilDBTs_AfterSort.
	''' </summary>
	Private _ufmSortUndo As Global.Common.Undoing.UndoableSort(Of Global.MDT.DesignBasisThreat)

	''' <summary>
	''' A single editor instance reused by the MTTR and MTBF drop-down column editors.
	''' </summary>
	Private WithEvents ucDistEdit As ucEditDistribution = New ucEditDistribution()

	Private WithEvents ucHazEdit As ucEditHazards = New ucEditHazards()

	Private _notesBinder As Global.Common.Entities.GUI.FlexGridNoteEditorTie

	''' <summary>
	''' Tooltip texts keyed by grid column name, filled once in the shared constructor.
	''' </summary>
	Private Shared ReadOnly FM_PROP_DESC As IDictionary(Of String, String)

	Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER,
																					GraphicalMessageManager.Style.OK,
																					New Size(500, 125),
																						title:="Deletion Failed")

	Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER,
		GraphicalMessageManager.Style.OK,
		New Size(500, 125),
			title:="Addition Failed")

	''' <summary>
	''' Always-empty list used to detach the grid from the utility's list on close.
	''' </summary>
	Private Shared ReadOnly EMPTY_FM_SRC As UIDObservableKeyedBindingList(Of DesignBasisThreat) = New UIDObservableKeyedBindingList(Of DesignBasisThreat)

	''' <summary>
	''' The column texts are added first, then AddEntityColumnDescriptions adds the common entity
	''' column texts under "failure mode".
	''' </summary>
	Shared Sub New()
		Dim tmp As Dictionary(Of String, String) = New Dictionary(Of String, String)

		tmp.Add("MTBFCol", "A distribution describing the <b>mean time between failures</b> of the DBT to the utility to which this site is connected.")
		tmp.Add("MTTRCol", "A distribution describing the <b>mean time to repair</b> of the DBT to the utility to which this site is connected.")
		tmp.Add("HazardsCol", "The hazards associated with this DBT.  Only needed if there are assets with fragility curves in the model.")

		FM_PROP_DESC = tmp

		AddEntityColumnDescriptions(FM_PROP_DESC, "failure mode")
	End Sub

	''' <summary>
	''' Without a site, myPowerUtility stays Nothing, and it must be set before OnLoad runs.
	''' </summary>
	Public Sub New()
		InitializeComponent()

		myPowerUtility = Nothing
	End Sub

	''' <summary>
	''' myPowerUtility is taken from the given site, so the WithEvents handlers attach to that
	''' site's utility.
	''' </summary>
	Public Sub New(ByVal s As Site)
		MyBase.New(s)
		InitializeComponent()

		myPowerUtility = s.PowerUtility
	End Sub

	Public Sub New(ByVal parent As Form)
		MyBase.New(parent)
		InitializeComponent()

		myPowerUtility = Nothing
	End Sub

	Public Sub New(s As Site, ByVal parent As Form)
		MyBase.New(s, parent)
		InitializeComponent()

		myPowerUtility = s.PowerUtility
	End Sub

	Public Sub New(ByVal parent As Form, utils As SubformUtilities)
		MyBase.New(parent, utils)
		InitializeComponent()

		myPowerUtility = Nothing
	End Sub

	Public Sub New(s As Site, ByVal parent As Form, utils As SubformUtilities)
		MyBase.New(s, parent, utils)
		InitializeComponent()

        myPowerUtility = s.PowerUtility
	End Sub

End Class
