' Keeps the PRM settings form's grids, bound text boxes and tooltips in step with the settings
' objects they show. Events from the power utility, the site, the PRM settings and the selected
' microgrid's settings arrive through Handles clauses. Each handler first passes the event to the
' base class's entity_ChangedProp_ForAll, entity_AfterChangingProp or entity_ChangePropCanceled,
' then redraws or re-reads the grid column or text field it affects. The central step is
' gridMicrogrids_SelChange, which swaps the per-microgrid WithEvents fields and so changes whose
' events reach the other handlers, then rebuilds the tank lists and the two controller settings
' grids. The InfiniteFuel columns of the tank grids are unbound, and each cell is read from and
' written to mySettings for its row's tank.
Imports MDT.ComboBoxItems
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Distributions
Imports Common.Util
Imports Common.GUI.Util
Imports C1Common.FlexGrid
Imports Common.Logging
Imports Common.Validation
Imports Common.DateAndTime
Imports Common.Asserts
Imports Common.Undoing
Imports Common.Events
Imports DRANONO

Partial Public Class frmPRMSettings
    Inherits MDTSiteForm

#Region " Event Handlers "

#Region " Generator Grid "

    ''' <summary>
    ''' Handler for changing the mean time to repair for a dieselGen 
    ''' </summary>
    ''' <param name="args">The event data</param>
    Private Sub fm_ChangedMTTR(ByVal fm As FailureMode, ByVal args As ModifiedValueWithUndoEventArgs(Of IDistribution))

        ' Remove the old Property Change Handler
        If args.OldValue IsNot Nothing Then RemoveHandler args.OldValue.ChangedParameter, AddressOf entity_ChangedProp_ForAll(Of IDistribution)

        ' Add a new Property Change Handler
        If fm.MTTR IsNot Nothing Then AddHandler fm.MTTR.ChangedParameter, AddressOf entity_ChangedProp_ForAll(Of IDistribution)

        ' Reset the approximate outage amount.
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text))

    End Sub

    ''' <summary>
    ''' Handler for changing the mean time between failures for a dieselGen 
    ''' </summary>
    ''' <param name="args">The event data</param>
    Private Sub fm_ChangedMTBF(ByVal fm As FailureMode, ByVal args As ModifiedValueWithUndoEventArgs(Of IDistribution))

        ' Remove the old Property Change Handler
        If args.OldValue IsNot Nothing Then RemoveHandler args.OldValue.ChangedParameter, AddressOf entity_ChangedProp_ForAll(Of IDistribution)

        ' Add a new Property Change Handler
        If fm.MTBF IsNot Nothing Then AddHandler fm.MTBF.ChangedParameter, AddressOf entity_ChangedProp_ForAll(Of IDistribution)

        ' Reset the approximate outage amount.
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text))

    End Sub

    ''' <summary>
    ''' Handles changing the properties of the powerUtility. These properties may change the number of failure events approximations.
    ''' </summary>
    ''' <param name="sender">The object calling this subroutine.</param>
    ''' <param name="args">The arguments provided by the PRM extension.</param>
    Private Sub pUtilFailMode_ChangedProp(ByVal sender As Object, ByVal args As EventArgs)

        ' Reset the approximate outage amount.
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text))

    End Sub

#End Region

#Region " Major Event Grid "

    ''' <summary>
    ''' Adding a design basis threat to the utility can change the outage estimate, so the estimate
    ''' field is re-read. AddFailureModeHandlers then subscribes to the new item so that its later
    ''' edits also reach this form.
    ''' </summary>
    Private Sub myPowerUtility_AddedFailureModes(ByVal sender As IUnreliable(Of DesignBasisThreat), ByVal args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) Handles myPowerUtility.AddedFailureMode
        ' Reset the approximate outage amount.
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text))

        AddFailureModeHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' This mirrors the add handler. The outage estimate is re-read, and the removed threat is
    ''' unsubscribed so that it no longer drives this form once it has left the utility.
    ''' </summary>
    Private Sub myPowerUtility_RemovedFailureModes(ByVal sender As IUnreliable(Of DesignBasisThreat), ByVal args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) Handles myPowerUtility.RemovedFailureMode
        ' Reset the approximate outage amount.
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text))

        RemoveFailureModeHandlers(args.Item)
    End Sub
#End Region

#Region " Microgrid Asset Grid "

    ''' <summary>
    ''' The InfiniteFuel column is not a property of DieselTank, so the grid asks for each of its
    ''' cells here. The value comes from mySettings.UseInfiniteDieselFuel for the tank bound to that
    ''' row. Cells in other columns are left to the grid's own binding.
    ''' </summary>
    Private Sub gridDieselTanks_GetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridDieselTanks.GetUnboundValue

        ' The column is found by name on every call rather than by a fixed index, so moving the
        ' column does not break this check.
        Dim ifCol As Integer = gridDieselTanks.Cols("InfiniteFuel").Index

        If e.Col = ifCol Then

            ' Rows below Rows.Fixed are header rows. For example, with one fixed row, row 0 is the
            ' header and data rows run from 1 to Rows.Count - 1, so a request for row 0 or for
            ' Rows.Count returns without setting e.Value.
            Dim fRow As Integer = gridDieselTanks.Rows.Fixed

            ' If we're out of bounds bail out
            If (e.Row < fRow) OrElse (e.Row >= gridDieselTanks.Rows.Count) Then Exit Sub

            ' GetBoundRowItem gives the DieselTank bound at this grid row, which is the key into
            ' the per-tank setting.
            Dim dt As DieselTank = GetBoundRowItem(Of DieselTank)(gridDieselTanks, e.Row)

            e.Value = mySettings.UseInfiniteDieselFuel(dt)

        End If

    End Sub

    ''' <summary>
    ''' Writes a checkbox edit in the InfiniteFuel column back to mySettings for the row's tank. The
    ''' grid keeps no copy of the value, so what it shows afterwards is whatever GetUnboundValue
    ''' reads back from the settings.
    ''' </summary>
    Private Sub gridDieselTanks_SetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridDieselTanks.SetUnboundValue

        Dim ifCol As Integer = gridDieselTanks.Cols("InfiniteFuel").Index

        If e.Col = ifCol Then

            Dim fRow As Integer = gridDieselTanks.Rows.Fixed

            ' If we're out of bounds bail out
            If (e.Row < fRow) OrElse (e.Row >= gridDieselTanks.Rows.Count) Then Exit Sub

            Dim dt As DieselTank = GetBoundRowItem(Of DieselTank)(gridDieselTanks, e.Row)

            ' CBool converts the edited cell value. The column is repainted only by the
            ' myPRMMGSettings change and cancel handlers below, which invalidate it so the grid
            ' asks GetUnboundValue again.
            mySettings.UseInfiniteDieselFuel(dt) = CBool(e.Value)

        End If

    End Sub

    ''' <summary>
    ''' Propane counterpart of the diesel getter, reading mySettings.UseInfinitePropane for the
    ''' row's PropaneTank with the same column and header-row checks.
    ''' </summary>
    Private Sub gridPropaneTanks_GetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridPropaneTanks.GetUnboundValue

        Dim ifCol As Integer = gridPropaneTanks.Cols("InfiniteFuel").Index

        If e.Col = ifCol Then

            Dim fRow As Integer = gridPropaneTanks.Rows.Fixed

            ' If we're out of bounds bail out
            If (e.Row < fRow) OrElse (e.Row >= gridPropaneTanks.Rows.Count) Then Exit Sub

            Dim pt As PropaneTank = GetBoundRowItem(Of PropaneTank)(gridPropaneTanks, e.Row)

            e.Value = mySettings.UseInfinitePropane(pt)

        End If

    End Sub

    ''' <summary>
    ''' Propane counterpart of the diesel setter. The edited checkbox value is stored per tank in
    ''' mySettings.UseInfinitePropane.
    ''' </summary>
    Private Sub gridPropaneTanks_SetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridPropaneTanks.SetUnboundValue

        Dim ifCol As Integer = gridPropaneTanks.Cols("InfiniteFuel").Index

        If e.Col = ifCol Then

            Dim fRow As Integer = gridPropaneTanks.Rows.Fixed

            ' If we're out of bounds bail out
            If (e.Row < fRow) OrElse (e.Row >= gridPropaneTanks.Rows.Count) Then Exit Sub

            Dim pt As PropaneTank = GetBoundRowItem(Of PropaneTank)(gridPropaneTanks, e.Row)

            mySettings.UseInfinitePropane(pt) = CBool(e.Value)

        End If

    End Sub

    ''' <summary>
    ''' Settings are shown only when exactly one microgrid is selected. With none or several, every
    ''' per-microgrid field is cleared, the tank grids get the empty sources and the settings panel
    ''' is disabled. Because these fields are WithEvents, assigning them also moves the Handles
    ''' subscriptions in this file to the new objects, or drops them when the field is set to
    ''' Nothing.
    ''' </summary>
    Private Sub gridMicrogrids_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridMicrogrids.SelChange
        Dim selMgs = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)

        If selMgs.Count <> 1 Then
            myPRMMGSettings = Nothing
            myStartupContSettings = Nothing
            myDieselRefuelerSets = Nothing
            myPropaneRefuelerSets = Nothing
            myMGContSettings = Nothing
            myGTContSettings = Nothing
            ' The tank grids are pointed at the empty sources so that they stop showing the
            ' previously selected microgrid's tanks.
            DieselTankBindingSource.DataSource = EMPTY_DTANK_SRC
            PropaneTankBindingSource.DataSource = EMPTY_PTANK_SRC
            cspSettings.Enabled = False

            ' There can be various types of Microgrid Controller Settings
            MicrogridControllerSettingsBindingSource.DataSource = GetType(MicrogridControllerSettings)
        Else
            Dim mg As Microgrid = selMgs.First
            ' mySettings.MicrogridSettings(mg) supplies the PRM settings for this microgrid, and
            ' every controller and refueling settings field below is read from it.
            myPRMMGSettings = mySettings.MicrogridSettings(mg)

            ' Both reload methods query the grid selection again rather than using mg. With
            ' exactly one microgrid selected, they reach the same microgrid.
            ReloadDieselTankList()
            ReloadPropaneTankList()

            With myPRMMGSettings
                myStartupContSettings = .StartupControllerSettings
                myDieselRefuelerSets = .DieselRefuelingStrategySettings
                myPropaneRefuelerSets = .PropaneRefuelingStrategySettings
                myMGContSettings = .MicrogridControllerSettings
                myGTContSettings = .GridTiedControllerSettings
            End With

            ' Here the binding source gets the settings object. In the other branch it gets the
            ' type instead, which leaves the bound controls with the type's schema and no item.
            MicrogridControllerSettingsBindingSource.DataSource = myMGContSettings

            cspSettings.Enabled = True
        End If

        ' Both branches meet here. Refueler settings are Nothing when the selection is not a
        ' single microgrid or when the microgrid's settings hold none, and binding to the type
        ' then keeps the controls bound with no value.
        If myDieselRefuelerSets Is Nothing Then
            DieselRefuelingStrategySettingsBindingSource.DataSource = GetType(RefuelingStrategySettings)
        Else
            DieselRefuelingStrategySettingsBindingSource.DataSource = myDieselRefuelerSets
        End If

        If myPropaneRefuelerSets Is Nothing Then
            PropaneRefuelingStrategySettingsBindingSource.DataSource = GetType(RefuelingStrategySettings)
        Else
            PropaneRefuelingStrategySettingsBindingSource.DataSource = myPropaneRefuelerSets
        End If

        ' These calls read the fields just assigned, so they must come after both branches. The
        ' tooltip refresh and the two grid reloads each handle a Nothing field themselves.
        RefreshControllerComboTooltip()
        ReloadStartupControllerSettingsGrid()
        ReloadMicrogridControllerSettingsGrid()
        UpdateAllGridTiedFailureChecks()
        ' Called with no argument, so the label method reads the grid selection once more.
        ManageMGPanelLabel()

        ' Needs Error Check on input and output elements.
        NeedsErrorCheck() = True
    End Sub

    ''' <summary>
    ''' Sets the panel caption from the selection. Callers that already hold the selection can pass
    ''' it; otherwise it is read from gridMicrogrids. With one microgrid, the caption is "Settings
    ''' of " followed by its type-and-ID string with the first character upper-cased.
    ''' </summary>
    Private Sub ManageMGPanelLabel(Optional ByVal selMGs As IReadOnlyCollection(Of Microgrid) = Nothing)

        If selMGs Is Nothing Then selMGs = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)

        If selMGs.Count <> 1 Then
            cspSettings.Text = "Select a Microgrid in the List above to see its settings."
        Else
            cspSettings.Text = "Settings of " & Common.Util.UtilFuncs.FirstCharUpper(selMGs.First.GetTypeAndIDString)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the startup grid as one row per delay property of myStartupContSettings. Each
    ''' SettingRowWrapper pairs a label, a unit, the property name, the settings object's own check
    ''' method and a format string. The grid binds to the wrappers in _startupSettings, not to the
    ''' settings object itself.
    ''' </summary>
    Private Sub ReloadStartupControllerSettingsGrid()

        Dim startupSets As StartupControllerSettings = myStartupContSettings

        ' A With block on a Nothing reference is allowed. Its member accesses, the AddressOf
        ' .Check calls, run only after the Nothing check below.
        With startupSets

            ' Prevent redraws while the rows are rebuilt
            gridStartupSettings.BeginUpdate()

            ' EndUpdate sits in Finally, so it runs on every exit, including the early Exit Sub
            ' when the settings are Nothing. Clearing comes before that check, so a deselection
            ' leaves an empty, disabled grid.
            Try

                ' Clear all the existing data
                _startupSettings.Clear()

                ' Prevent edits when there is nothing to display
                gridStartupSettings.Enabled = (startupSets IsNot Nothing)

                ' Check that there is something to do
                If startupSets Is Nothing Then Exit Sub

                ' Add new data
                _startupSettings.Add(New SettingRowWrapper("Grid Formation Delay - Without Generator Failures", "Seconds", NameOf(StartupControllerSettings.NoGeneratorFailedGridFormationDelay), AddressOf .CheckNoGeneratorFailedGridFormationDelay, startupSets, ""))
                ' The rows are added in the order they appear in the grid. All six use an empty
                ' format string.
                _startupSettings.Add(New SettingRowWrapper("Grid Formation Delay - With Generator Failures", "Seconds", NameOf(StartupControllerSettings.GeneratorFailedGridFormationDelay), AddressOf .CheckGeneratorFailedGridFormationDelay, startupSets, ""))
                _startupSettings.Add(New SettingRowWrapper("Generator Restart Delay", "Seconds", NameOf(StartupControllerSettings.GeneratorRestartDelay), AddressOf .CheckGeneratorRestartDelay, startupSets, ""))
                _startupSettings.Add(New SettingRowWrapper("Generator Synchronization Delay", "Seconds", NameOf(StartupControllerSettings.GeneratorSyncDelay), AddressOf .CheckGeneratorSyncDelay, startupSets, ""))
                _startupSettings.Add(New SettingRowWrapper("Bus Synchronization Delay", "Seconds", NameOf(StartupControllerSettings.BusSyncDelay), AddressOf .CheckBusSyncDelay, startupSets, ""))
                _startupSettings.Add(New SettingRowWrapper("Renewables Restart Delay", "Seconds", NameOf(StartupControllerSettings.RenewablesStartDelay), AddressOf .CheckRenewablesStartDelay, startupSets, ""))

                ' Assign the data source
                gridStartupSettings.DataSource = _startupSettings

                ' Automatically size the second column
                gridStartupSettings.AutoSizeCol(1)

            Finally
                ' Unfreeze the data source
                gridStartupSettings.EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Same scheme as the startup grid, applied to myMGContSettings, with five rows: three delays
    ''' in seconds, a forecast duration in hours and a dispatch threshold.
    ''' </summary>
    Private Sub ReloadMicrogridControllerSettingsGrid()

        Dim mgSets As MicrogridControllerSettings = myMGContSettings

        With mgSets

            ' Prevent redraws while the rows are rebuilt
            gridMicrogridSettings.BeginUpdate()

            ' As in the startup grid, EndUpdate runs even on the early exit for Nothing settings.
            Try

                ' Clear all the existing data
                _mgSettings.Clear()

                ' Prevent edits when there is nothing to display
                gridMicrogridSettings.Enabled = (mgSets IsNot Nothing)

                ' Check that there is something to do
                If mgSets Is Nothing Then Exit Sub

                ' Add new data
                _mgSettings.Add(New SettingRowWrapper("Generator Restart Delay", "Seconds", NameOf(MicrogridControllerSettings.GeneratorRestartDelay), AddressOf .CheckGeneratorRestartDelay, mgSets, ""))
                _mgSettings.Add(New SettingRowWrapper("Generator Synchronization Delay", "Seconds", NameOf(MicrogridControllerSettings.GeneratorSyncDelay), AddressOf .CheckGeneratorSyncDelay, mgSets, ""))
                _mgSettings.Add(New SettingRowWrapper("Bus Synchronization Delay", "Seconds", NameOf(MicrogridControllerSettings.BusSyncDelay), AddressOf .CheckBusSyncDelay, mgSets, ""))
                _mgSettings.Add(New SettingRowWrapper("Forecast Duration for Generator Dispatch", "Hours", NameOf(MicrogridControllerSettings.ForecastDuration), AddressOf .CheckForecastDuration, mgSets, ""))
                ' Only this row has a format. "#0.##%" multiplies by 100, so a stored 0.25 shows
                ' as 25% and 0.125 as 12.5%.
                _mgSettings.Add(New SettingRowWrapper("Minimum Power Demand Before Dispatch", "%", NameOf(MicrogridControllerSettings.MinimumPowerDispatchThreshold), AddressOf .CheckMinimumPowerDispatchThreshold, mgSets, "#0.##%"))

                ' Assign the data source
                gridMicrogridSettings.DataSource = _mgSettings

                ' Automatically size the second column
                gridMicrogridSettings.AutoSizeCol(1)

            Finally
                ' Unfreeze the data source
                gridMicrogridSettings.EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The InfiniteFuel column holds no bound data. After the base class records the change, the
    ''' column is invalidated so the grid fetches each cell again through GetUnboundValue.
    ''' </summary>
    Private Sub myPRMMGSettings_ChangedUseInfiniteDieselFuel(ByVal sender As PRMMicrogridSettings, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of DieselTank, Boolean)) Handles myPRMMGSettings.ChangedUseInfiniteDieselFuel

        MyBase.entity_ChangedProp_ForAll(Of PRMMicrogridSettings)(sender, args)

        gridDieselTanks.Cols("InfiniteFuel").Invalidate()

    End Sub

    ''' <summary>
    ''' A refused change also repaints the column, so each checkbox shows the value actually kept in
    ''' the settings.
    ''' </summary>
    Private Sub myPRMMGSettings_ChangeUseInfiniteDieselFuelCanceled(ByVal sender As PRMMicrogridSettings, ByVal args As ReasonedCancelEventArgs) Handles myPRMMGSettings.ChangeUseInfiniteDieselFuelCanceled

        entity_ChangePropCanceled(sender, args)

        gridDieselTanks.Cols("InfiniteFuel").Invalidate()

    End Sub

    ''' <summary>
    ''' Propane version of the infinite-fuel change handler. It repaints gridPropaneTanks'
    ''' InfiniteFuel column after the base handling.
    ''' </summary>
    Private Sub myPRMMGSettings_ChangedUseInfinitePropane(ByVal sender As PRMMicrogridSettings, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of PropaneTank, Boolean)) Handles myPRMMGSettings.ChangedUseInfinitePropane

        MyBase.entity_ChangedProp_ForAll(Of PRMMicrogridSettings)(sender, args)

        gridPropaneTanks.Cols("InfiniteFuel").Invalidate()

    End Sub

    ''' <summary>
    ''' Propane version of the cancel handler. The repaint brings back the kept per-tank values.
    ''' </summary>
    Private Sub myPRMMGSettings_ChangeUseInfinitePropaneCanceled(ByVal sender As PRMMicrogridSettings, ByVal args As ReasonedCancelEventArgs) Handles myPRMMGSettings.ChangeUseInfinitePropaneCanceled

        entity_ChangePropCanceled(sender, args)

        gridPropaneTanks.Cols("InfiniteFuel").Invalidate()

    End Sub

    ''' <summary>
    ''' Models that are not microgrids make TryCast return Nothing and are ignored. Only microgrids
    ''' get handlers, such as the tank added and removed handlers below.
    ''' </summary>
    Private Sub mySite_AddedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.AddedModel
        Dim mg As Microgrid = TryCast(args.Item, Microgrid)

        If mg IsNot Nothing Then
            AddMicrogridHandlers(mg)
        End If
    End Sub

    ''' <summary>
    ''' Unsubscribes a microgrid as it leaves the site so that its tank events stop reloading the
    ''' lists here.
    ''' </summary>
    Private Sub mySite_RemovedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.RemovedModel
        Dim mg As Microgrid = TryCast(args.Item, Microgrid)

        If mg IsNot Nothing Then
            RemoveMicrogridHandlers(mg)
        End If

    End Sub

    ''' <summary>
    ''' The sender is not used. A tank change on any subscribed microgrid reloads the list for the
    ''' current selection, whichever microgrid raised it.
    ''' </summary>
    Private Sub microgrid_AddedDieselTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        ReloadDieselTankList()
    End Sub

    Private Sub microgrid_RemovedDieselTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        ReloadDieselTankList()
    End Sub

    ''' <summary>
    ''' Lists the selected microgrid's own diesel tanks, then those of each design option, with each
    ''' tank listed once. For example, own tanks A and B plus an option holding B and C give A, B,
    ''' C. The source is reset to the empty one first, so with zero or several microgrids selected
    ''' the grid stays empty.
    ''' </summary>
    Private Sub ReloadDieselTankList()

        DieselTankBindingSource.DataSource = EMPTY_DTANK_SRC

        Dim selMGs = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)

        If selMGs.Count = 1 Then
            Dim selMG = selMGs.First

            ' A new BindingList is built on each call. Later changes to the microgrid's
            ' collections show only when their events cause another reload.
            Dim allDiesels As New BindingList(Of DieselTank)
            Common.Collections.UtilFuncs.CopyTo(selMG.DieselTanks, allDiesels)
            For Each mgOption In selMG.DesignOptions
                For Each dt In mgOption.DieselTanks
                    ' Contains uses the tank type's equality. A tank shared by the microgrid and
                    ' an option, or by two options, therefore appears once, at its first position.
                    If Not allDiesels.Contains(dt) Then allDiesels.Add(dt)
                Next
            Next

            DieselTankBindingSource.DataSource = allDiesels
        End If

    End Sub

    Private Sub microgrid_AddedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        ReloadPropaneTankList()
    End Sub

    Private Sub microgrid_RemovedPropaneTank(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        ReloadPropaneTankList()
    End Sub

    ''' <summary>
    ''' Propane counterpart of ReloadDieselTankList, with the same order, de-duplication and
    ''' empty-source reset.
    ''' </summary>
    Private Sub ReloadPropaneTankList()

        PropaneTankBindingSource.DataSource = EMPTY_PTANK_SRC

        Dim selMGs = GetSelectedBoundRowItems(Of Microgrid)(gridMicrogrids, False)
        If selMGs.Count = 1 Then
            Dim selMG = selMGs.First()
            Dim allPropanes As New BindingList(Of PropaneTank)
            Common.Collections.UtilFuncs.CopyTo(selMG.PropaneTanks, allPropanes)
            For Each mgOption In selMG.DesignOptions
                For Each pt In mgOption.PropaneTanks
                    If Not allPropanes.Contains(pt) Then allPropanes.Add(pt)
                Next
            Next
            PropaneTankBindingSource.DataSource = allPropanes
        End If

    End Sub

    ''' <summary>
    ''' One handler serves all six startup delay events. The whole PropertyValue column is
    ''' invalidated rather than locating the one row that changed.
    ''' </summary>
    Private Sub myStartupSettings_ChangedProperty(ByVal sender As StartupControllerSettings, ByVal args As UndoPackEventArgs) _
        Handles myStartupContSettings.ChangedNoGeneratorFailedGridFormationDelay,
                myStartupContSettings.ChangedGeneratorFailedGridFormationDelay,
                myStartupContSettings.ChangedGeneratorRestartDelay,
                myStartupContSettings.ChangedGeneratorSyncDelay,
                myStartupContSettings.ChangedBusSyncDelay,
                myStartupContSettings.ChangedRenewablesStartDelay

        MyBase.entity_ChangedProp_ForAll(Of StartupControllerSettings)(sender, args)

        ' Reload the row.
        gridStartupSettings.Cols("PropertyValue").Invalidate()
    End Sub
    ''' <summary>
    ''' A canceled delay change repaints the same column, so the wrapper rows show the kept values
    ''' again.
    ''' </summary>
    Private Sub myStartupSettings_ChangePropertyCanceled(ByVal sender As StartupControllerSettings, ByVal args As ReasonedCancelEventArgs) _
        Handles myStartupContSettings.ChangeNoGeneratorFailedGridFormationDelayCanceled,
                myStartupContSettings.ChangeGeneratorFailedGridFormationDelayCanceled,
                myStartupContSettings.ChangeGeneratorRestartDelayCanceled,
                myStartupContSettings.ChangeGeneratorSyncDelayCanceled,
                myStartupContSettings.ChangeBusSyncDelayCanceled,
                myStartupContSettings.ChangeRenewablesStartDelayCanceled

        entity_ChangePropCanceled(sender, args)

        ' Reload the canceled row.
        gridStartupSettings.Cols("PropertyValue").Invalidate()
    End Sub

    ''' <summary>
    ''' All five grids share one tooltip handler. The sender is cast to C1FlexGrid, and _propDescs
    ''' is indexed by that grid to get its descriptions, so each grid listed here is expected to
    ''' have an entry there.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles gridMicrogrids.MouseMove,
                gridDieselTanks.MouseMove,
                gridPropaneTanks.MouseMove,
                gridStartupSettings.MouseMove,
                gridMicrogridSettings.MouseMove

        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)

        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub
    ''' <summary>
    ''' Handles the five value properties shown as rows in gridMicrogridSettings. The controller
    ''' type has a separate handler below.
    ''' </summary>
    Private Sub myMicrogridSettings_ChangedProperty(ByVal sender As MicrogridControllerSettings, ByVal args As UndoPackEventArgs) _
        Handles myMGContSettings.ChangedForecastDuration,
                myMGContSettings.ChangedMinimumPowerDispatchThreshold,
                myMGContSettings.ChangedGeneratorRestartDelay,
                myMGContSettings.ChangedGeneratorSyncDelay,
                myMGContSettings.ChangedBusSyncDelay

        MyBase.entity_ChangedProp_ForAll(Of MicrogridControllerSettings)(sender, args)

        ' Reload the row.
        gridMicrogridSettings.Cols("PropertyValue").Invalidate()
    End Sub
    ''' <summary>
    ''' Besides recording the change, a new controller type needs the combo's tooltip to show that
    ''' type's description.
    ''' </summary>
    Private Sub myMicrogridSettings_ChangedControllerType(ByVal sender As MicrogridControllerSettings, ByVal args As UndoPackEventArgs) _
        Handles myMGContSettings.ChangedControllerType

        MyBase.entity_ChangedProp_ForAll(Of MicrogridControllerSettings)(sender, args)

        RefreshControllerComboTooltip()

    End Sub
    ''' <summary>
    ''' Powerflow type and precision get only the base class handling; no grid or text field here is
    ''' refreshed for them.
    ''' </summary>
    Private Sub mySettings_ChangedPowerflowType(ByVal sender As PRMSettings, ByVal args As ModifiedValueWithUndoEventArgs(Of PRMSettings.PowerflowTypeEnum)) Handles mySettings.ChangedPowerflowType

        MyBase.entity_ChangedProp_ForAll(Of PRMSettings)(sender, args)

    End Sub

    Private Sub mySettings_ChangedPowerflowPrecision(ByVal sender As PRMSettings, ByVal args As ModifiedValueWithUndoEventArgs(Of PRMSettings.PowerflowPrecisionEnum)) Handles mySettings.ChangedPowerflowPrecision

        MyBase.entity_ChangedProp_ForAll(Of PRMSettings)(sender, args)

    End Sub


    ''' <summary>
    ''' Reads the DescriptionAttribute text of the current ControllerType value. With no selected
    ''' microgrid, tt stays Nothing, and passing Nothing to SetToolTip clears the combo's tooltip.
    ''' </summary>
    Private Sub RefreshControllerComboTooltip()

        Dim tt As String = Nothing

        If myMGContSettings IsNot Nothing Then
            tt = GetEnumAttributeValue(Of MicrogridControllerSettings.ControllerTypeEnum, DescriptionAttribute)(myMGContSettings.ControllerType,
                                                                                                                "Description")
        End If

        toolTip.SetToolTip(comboMGController, tt)

    End Sub

    ''' <summary>
    ''' ChangeControllerTypeCanceled is also handled here. A refused type change therefore
    ''' invalidates the value column as well, and unlike the change handler it does not refresh the
    ''' combo tooltip.
    ''' </summary>
    Private Sub myMicrogridSettings_ChangePropertyCanceled(ByVal sender As MicrogridControllerSettings, ByVal args As ReasonedCancelEventArgs) _
        Handles myMGContSettings.ChangeForecastDurationCanceled,
                myMGContSettings.ChangeMinimumPowerDispatchThresholdCanceled,
                myMGContSettings.ChangeGeneratorRestartDelayCanceled,
                myMGContSettings.ChangeControllerTypeCanceled,
                myMGContSettings.ChangeGeneratorSyncDelayCanceled,
                myMGContSettings.ChangeBusSyncDelayCanceled

        entity_ChangePropCanceled(sender, args)

        'Reload Everything. Values may need to be substituted.
        gridMicrogridSettings.Cols("PropertyValue").Invalidate()

    End Sub

    ''' <summary>
    ''' Diesel refueling changes get only the base class handling. No grid is invalidated, unlike
    ''' the controller settings.
    ''' </summary>
    Private Sub myDieselRefuelerSets_ChangedProperty(ByVal sender As RefuelingStrategySettings, ByVal args As UndoPackEventArgs) _
        Handles myDieselRefuelerSets.ChangedRefuelingPeriod,
                myDieselRefuelerSets.ChangedRefuelingTimeOfDay,
                myDieselRefuelerSets.ChangedRefuelingQuantity

        MyBase.entity_ChangedProp_ForAll(Of RefuelingStrategySettings)(sender, args)

    End Sub

    ''' <summary>
    ''' Cancels of the three diesel refueling values also go only to the base class.
    ''' </summary>
    Private Sub myDieselRefuelerSets_ChangePropertyCanceled(ByVal sender As RefuelingStrategySettings, ByVal args As ReasonedCancelEventArgs) _
        Handles myDieselRefuelerSets.ChangeRefuelingPeriodCanceled,
                myDieselRefuelerSets.ChangeRefuelingTimeOfDayCanceled,
                myDieselRefuelerSets.ChangeRefuelingQuantityCanceled

        entity_ChangePropCanceled(sender, args)

    End Sub

    ''' <summary>
    ''' Same handling for the propane refueling settings, which share the RefuelingStrategySettings
    ''' type with diesel.
    ''' </summary>
    Private Sub myPropaneRefuelerSets_ChangedProperty(ByVal sender As RefuelingStrategySettings, ByVal args As UndoPackEventArgs) _
        Handles myPropaneRefuelerSets.ChangedRefuelingPeriod,
                myPropaneRefuelerSets.ChangedRefuelingTimeOfDay,
                myPropaneRefuelerSets.ChangedRefuelingQuantity

        MyBase.entity_ChangedProp_ForAll(Of RefuelingStrategySettings)(sender, args)

    End Sub

    ''' <summary>
    ''' Propane cancels, forwarded like the diesel ones.
    ''' </summary>
    Private Sub myPropaneRefuelerSets_ChangePropertyCanceled(ByVal sender As RefuelingStrategySettings, ByVal args As ReasonedCancelEventArgs) _
        Handles myPropaneRefuelerSets.ChangeRefuelingPeriodCanceled,
                myPropaneRefuelerSets.ChangeRefuelingTimeOfDayCanceled,
                myPropaneRefuelerSets.ChangeRefuelingQuantityCanceled

        entity_ChangePropCanceled(sender, args)

    End Sub

#Region " Refueler Grid "

#Region " Diesel Refueler "

    ''' <summary>
    ''' Each diesel Parse handler passes the current diesel settings to a shared parser, so both
    ''' fuels parse the same way. The settings are read at parse time, so they follow the current
    ''' selection.
    ''' </summary>
    Private Sub dieselMaxQtyBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        maxQtyBinding_Parse(myDieselRefuelerSets, e)

    End Sub

    Private Sub dieselPeriodBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        periodBinding_Parse(myDieselRefuelerSets, e)

    End Sub

    Private Sub dieselTodBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        todBinding_Parse(myDieselRefuelerSets, e)

    End Sub

#End Region

#Region " Propane Refueler "

    ''' <summary>
    ''' Propane Parse handlers, the same as the diesel ones but passing myPropaneRefuelerSets.
    ''' </summary>
    Private Sub propaneMaxQtyBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        maxQtyBinding_Parse(myPropaneRefuelerSets, e)

    End Sub

    Private Sub propanePeriodBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        periodBinding_Parse(myPropaneRefuelerSets, e)

    End Sub

    Private Sub propaneTodBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        todBinding_Parse(myPropaneRefuelerSets, e)

    End Sub

#End Region

#Region " Refuelers "

    ''' <summary>
    ''' Parses the maximum allowed fuel refueling quantity text into a maximum allowed fuel refueling quantity value.
    ''' </summary>
    ''' <param name="rfs">The Refueling Settings to modify.</param>
    ''' <param name="e">The ConvertEventArgs.</param>
    Private Sub maxQtyBinding_Parse(ByVal rfs As RefuelingStrategySettings, e As ConvertEventArgs)
        ' With no single microgrid selected, rfs is Nothing and the parse does nothing, leaving e
        ' as it was.
        If rfs IsNot Nothing Then
            MyBase.realBinding_Parse("maximum fuel quantity", e, rfs.RefuelingQuantity)
        End If
    End Sub

    ''' <summary>
    ''' Parses the refueling period text into a refueling period value.
    ''' </summary>
    ''' <param name="rfs">The Refueling Settings to modify.</param>
    ''' <param name="e">The ConvertEventArgs.</param>
    Private Sub periodBinding_Parse(ByVal rfs As RefuelingStrategySettings, e As ConvertEventArgs)
        ' Same Nothing guard, for the refueling period.
        If rfs IsNot Nothing Then
            MyBase.realBinding_Parse("refueling period", e, rfs.RefuelingPeriod)
        End If
    End Sub

    ''' <summary>
    ''' Parses the refueling Time of Day text into a refueling Time of Day value.
    ''' </summary>
    ''' <param name="rfs">The Refueling Settings to modify.</param>
    ''' <param name="e">The ConvertEventArgs.</param>
    Private Sub todBinding_Parse(ByVal rfs As RefuelingStrategySettings, e As ConvertEventArgs)
        ' Same Nothing guard, for the time of day.
        If rfs IsNot Nothing Then
            MyBase.realBinding_Parse("refueling time of day", e, rfs.RefuelingTimeOfDay)
        End If
    End Sub

#End Region

#End Region

#Region " Simulation "

    ''' <summary>
    ''' Simulation years go through uRealBinding_Parse, a different base parser from the
    ''' realBinding_Parse used by the refueler fields.
    ''' </summary>
    Private Sub simYrsBinding_Parse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        MyBase.uRealBinding_Parse("simulation years", e, mySettings.SimulationYears)

    End Sub

    ''' <summary>
    ''' Each PRMSettings value here follows three stages, AfterChanging, Changed and Canceled, and
    ''' each stage is forwarded to the matching base class handler.
    ''' </summary>
    Private Sub mySettings_AfterChangingSimulationYears(ByVal sender As PRMSettings, ByVal args As ModifyingValueEventArgs(Of Double)) _
        Handles mySettings.AfterChangingSimulationYears

        entity_AfterChangingProp(sender, args)

    End Sub

    ''' <summary>
    ''' After the base handling, the outage estimate field is re-read.
    ''' </summary>
    Private Sub mySettings_ChangedSimulationYears(ByVal sender As PRMSettings, ByVal args As ModifiedValueWithUndoEventArgs(Of Double)) _
        Handles mySettings.ChangedSimulationYears

        MyBase.entity_ChangedProp_ForAll(Of PRMSettings)(sender, args)
        RevertBoundTextField(txtApproxOuts, NameOf(txtApproxOuts.Text)) ' the outage estimate counts the years

    End Sub

    ''' <summary>
    ''' After the base cancel handling, txtSimYrs is re-read.
    ''' </summary>
    Private Sub mySettings_ChangeSimulationYearsCanceled(ByVal sender As PRMSettings, ByVal args As ModifyValueCanceledEventArgs(Of Double)) _
        Handles mySettings.ChangeSimulationYearsCanceled

        entity_ChangePropCanceled(sender, args)
        RevertBoundTextField(txtSimYrs) ' the box shows the kept number again

    End Sub

    ''' <summary>
    ''' Use-reliability stages forward to the base class only.
    ''' </summary>
    Private Sub mySettings_AfterChangingUseReliability(ByVal sender As PRMSettings, ByVal args As ModifyingValueEventArgs(Of Boolean)) _
        Handles mySettings.AfterChangingUseReliability

        entity_AfterChangingProp(sender, args)

    End Sub

    Private Sub mySettings_ChangedUseReliability(ByVal sender As PRMSettings, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
        Handles mySettings.ChangedUseReliability

        MyBase.entity_ChangedProp_ForAll(Of PRMSettings)(sender, args)

    End Sub

    Private Sub mySettings_ChangeUseReliabilityCanceled(ByVal sender As PRMSettings, ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) _
        Handles mySettings.ChangeUseReliabilityCanceled

        entity_ChangePropCanceled(sender, args)

    End Sub

    ''' <summary>
    ''' Use-fragility stages forward to the base class only.
    ''' </summary>
    Private Sub mySettings_AfterChangingUseFragility(ByVal sender As PRMSettings, ByVal args As ModifyingValueEventArgs(Of Boolean)) _
        Handles mySettings.AfterChangingUseFragility

        entity_AfterChangingProp(sender, args)

    End Sub

    Private Sub mySettings_ChangedUseFragility(ByVal sender As PRMSettings, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
        Handles mySettings.ChangedUseFragility

        MyBase.entity_ChangedProp_ForAll(Of PRMSettings)(sender, args)

    End Sub

    Private Sub mySettings_ChangeUseFragilityCanceled(ByVal sender As PRMSettings, ByVal args As ModifyValueCanceledEventArgs(Of Boolean)) _
        Handles mySettings.ChangeUseFragilityCanceled

        entity_ChangePropCanceled(sender, args)

    End Sub

#End Region

#End Region

#Region " Grid-Tied Checkbox Events "

    ''' <summary>
    ''' Sets all eight grid-tied tracking flags at once from one checkbox. With no selected
    ''' microgrid there is nothing to set. The Indeterminate state is skipped, so putting the box
    ''' into a mixed state never overwrites the flags.
    ''' </summary>
    Private Sub ckbTrackAllFailures_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ckbTrackAllFailures.CheckedChanged

        If myGTContSettings Is Nothing OrElse ckbTrackAllFailures.CheckState = CheckState.Indeterminate Then Exit Sub

        Dim state = ckbTrackAllFailures.Checked ' If the button is checked, we want to track all of the failures. Otherwise, track none of the failures.

        ' All eight setters are recorded under this one UndoPack. For example, checking the box
        ' gives "Track all failures during grid-tied portions of the islanded simulation."
        Dim pk As New UndoPack((If(state, "Track all", "Do not track any")) & " failures during grid-tied portions of the islanded simulation.")

        myGTContSettings.TrackLineFailures(pk) = state
        myGTContSettings.TrackSwitchFailures(pk) = state
        myGTContSettings.TrackTransformerFailures(pk) = state
        myGTContSettings.TrackSolarGeneratorFailures(pk) = state
        myGTContSettings.TrackWindGeneratorFailures(pk) = state
        myGTContSettings.TrackBatteryFailures(pk) = state
        myGTContSettings.TrackUPSFailures(pk) = state
        myGTContSettings.TrackInverterFailures(pk) = state

    End Sub

#End Region

#End Region

End Class
