' Validates the PRM settings form, shows error icons on its fields, grid rows and tab pages, and
' keeps its event subscriptions to the site, microgrids and failure modes in step.
' UpdateAllErrorIndicators runs the base check, then the field checks, then the grid row checks,
' passing one log through all three. Each tab icon shows the most serious category found on that
' tab, or -1 when its log is empty. Closing the form removes failure-mode and site handlers before
' the base close, then drops every settings reference.
#Region "Imports"


Imports Common
Imports Common.Collections.Extensions
Imports Common.Distributions
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events.Extensions
Imports Common.Logging
Imports MDT.Collections.Extensions
Imports MDT.Entities
Imports MDT.GUI.GridCells
Imports DRANONO
Imports DRANONO.GUI

#End Region ' Imports

Partial Public Class frmPRMSettings
    Inherits MDTSiteForm

#Region "Properties"

#Region "Data"

#Region "General"

    ''' <summary>
    ''' Source for the failure-mode handler removal on close, so it must still be set when
    ''' OnFormClosed starts.
    ''' </summary>
    Private WithEvents myPowerUtility As PowerUtility

#End Region ' General

#End Region ' Data

#End Region ' Properties

#Region "Methods"

#Region "Utility Functions"

    ''' <summary> Creates a <see cref="MyDataTester">data tester</see> for the given set of
    ''' <paramref name="forSets"/>. </summary>
    ''' <param name="forSets">  [in] The settings against which to test. </param>
    ''' <see cref="MyDataTester"/>
    Public Shared Function CreateDataTester(ByVal forSets As PRMSettings) _
                                                                As Wizard.GUI.IWizardGridEntryTester
        ' The tester keeps the given settings, and the wizard uses it through the
        ' IWizardGridEntryTester interface.
        Return New MyDataTester(forSets)
    End Function

#Region "Error Indicators"

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The base result is passed on, so the base, field and row passes all build on one log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        UpdateFieldErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)

    End Function

#End Region ' Error Indicators

#Region "Form"


#End Region ' Form

#End Region ' Utility Functions

#Region "Event Handlers"

#Region "Form"


    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Handlers are removed first, while myPowerUtility and mySite still hold their objects,
        ' because the removal walks those objects.
        Me.RemoveAllFailureModeHandlers(Of DesignBasisThreat)(myPowerUtility)

        Me.RemoveSiteHandlers()

        MyBase.OnFormClosed(e)

        ' Clear data
        mySettings = Nothing
        myPRMMGSettings = Nothing
        myStartupContSettings = Nothing
        myMGContSettings = Nothing
        myGTContSettings = Nothing
        myDieselRefuelerSets = Nothing
        myPropaneRefuelerSets = Nothing

        ' Cleared last, after the handler removal above has used it.
        myPowerUtility = Nothing

    End Sub

#End Region ' Form

#Region "Error Indicators"

    ''' <summary>
    ''' ImageIndex -1 shows no tab icon, the same value the update methods use for an empty log. The
    ''' tank and microgrid grids only lose their row errors, since no tab icon is tied to them.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()

        MyBase.ClearErrorIndicators()

        tpDieselRefueler.ImageIndex = -1
        tpPropaneRefueler.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridStartupSettings, True, False)
        tpStartup.ImageIndex = -1
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridMicrogridSettings, True, False)
        tpMicrogrid.ImageIndex = -1

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridDieselTanks, True, False)

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPropaneTanks, True, False)


        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridMicrogrids, True, False)


    End Sub

#End Region ' Error Indicators

#Region "Parameters"

#End Region ' Parameters

#Region "Site"

    Protected Overrides Sub AddSiteHandlers()

        MyBase.AddSiteHandlers()

        If mySite IsNot Nothing Then

            ' The AddressOf targets here must match those in RemoveSiteHandlers exactly, or the
            ' site keeps calling into a closed form.
            AddHandler mySite.AddedModel, AddressOf mySite_AddedModel
            AddHandler mySite.RemovedModel, AddressOf mySite_RemovedModel

            ' Covers only the microgrids on the site at the moment of subscription.
            For Each mg As Microgrid In mySite.Microgrids
                Me.AddMicrogridHandlers(mg)
            Next

        End If

    End Sub

    Protected Overrides Sub RemoveSiteHandlers()

        MyBase.RemoveSiteHandlers()

        If mySite IsNot Nothing Then

            ' Mirrors AddSiteHandlers step for step, so each subscription made there is undone
            ' here.
            RemoveHandler mySite.AddedModel, AddressOf mySite_AddedModel
            RemoveHandler mySite.RemovedModel, AddressOf mySite_RemovedModel

            For Each mg As Microgrid In mySite.Microgrids
                Me.RemoveMicrogridHandlers(mg)
            Next

        End If

    End Sub

    Protected Overridable Sub AddMicrogridHandlers(ByVal mg As Microgrid)

        ' A null microgrid is skipped without error.
        If mg Is Nothing Then
            Return
        End If

        ' tanks
        AddHandler mg.AddedDieselTank, AddressOf microgrid_AddedDieselTank
        ' Only diesel tank add and remove events are watched, not propane tank events.
        AddHandler mg.RemovedDieselTank, AddressOf microgrid_RemovedDieselTank
    End Sub

    Protected Overridable Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)

        If mg Is Nothing Then
            Return
        End If

        ' tanks
        RemoveHandler mg.AddedDieselTank, AddressOf microgrid_AddedDieselTank
        RemoveHandler mg.RemovedDieselTank, AddressOf microgrid_RemovedDieselTank
    End Sub

    Protected Overridable Function UpdateRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Runs before any Merge call, so the log must pass ValidateLog first.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim grpErrLog As Common.Logging.Log

        ' Both settings grids hold SettingRowWrapper rows and use the shared MyDataTester.Test.
        ' Each tab icon takes the grid's most serious category, or -1 when the grid is clean.
        grpErrLog = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SettingRowWrapper)(gridStartupSettings, AddressOf MyDataTester.Test, True, False)
        tpStartup.ImageIndex = If(grpErrLog.IsEmpty, -1, CInt(grpErrLog.MostSeriousEntryCategory))
        errLog.Merge(grpErrLog)

        grpErrLog = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SettingRowWrapper)(gridMicrogridSettings, AddressOf MyDataTester.Test, True, False)
        tpMicrogrid.ImageIndex = If(grpErrLog.IsEmpty, -1, CInt(grpErrLog.MostSeriousEntryCategory))
        errLog.Merge(grpErrLog)

        ' The tank and microgrid grids are tested against the current mySettings. Their results
        ' are merged only and set no tab icon.
        Dim settingsTester As New MyDataTester(Me.mySettings)

        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of DieselTank)(gridDieselTanks, AddressOf settingsTester.Test, True, False))

        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of PropaneTank)(gridPropaneTanks, AddressOf settingsTester.Test, True, False))


        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of Microgrid)(gridMicrogrids, AddressOf settingsTester.Test, True, False))


        Return errLog
    End Function

    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each Check method is called with Nothing. SetError places the icon to the right of the
        ' control with padding 12 and returns the entries for that control.
        errLog.Merge(Me.SetError(txtSimYrs, Me.mySettings.CheckSimulationYears(Nothing), ErrorIconAlignment.MiddleRight, 12))


        errLog.Merge(Me.SetError(comboPFType, Me.mySettings.CheckPowerflowType(Nothing), ErrorIconAlignment.MiddleRight, 12))

        errLog.Merge(Me.SetError(comboPFPrec, Me.mySettings.CheckPowerflowPrecision(Nothing), ErrorIconAlignment.MiddleRight, 12))


        errLog.Merge(Me.SetError(ckbUseReliability, Me.mySettings.CheckUseReliability(Nothing), ErrorIconAlignment.MiddleRight, 12))

        errLog.Merge(Me.SetError(ckbUseFragility, Me.mySettings.CheckUseFragility(Nothing), ErrorIconAlignment.MiddleRight, 12))


        ' Stays Nothing when neither refueler has settings, so the final Merge at the end then
        ' receives Nothing.
        Dim curErrLog As Common.Logging.Log = Nothing

        Dim refuelSets As RefuelingStrategySettings = Me.myDieselRefuelerSets

        If refuelSets IsNot Nothing Then
            curErrLog = Me.SetError(txtDieselPeriod, refuelSets.CheckRefuelingPeriod(Nothing), ErrorIconAlignment.MiddleRight, 12)
            ' -1 marks a clean field, so Math.Max below favours any real category.
            Dim periodCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            errLog.Merge(curErrLog)

            curErrLog = Me.SetError(txtDieselTofD, refuelSets.CheckRefuelingTimeOfDay(Nothing), ErrorIconAlignment.MiddleRight, 12)
            Dim timeCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            errLog.Merge(curErrLog)
            ' The icon is the worse of period and time. For example, period -1 and time 2 give
            ' icon 2.
            Me.tpDieselRefueler.ImageIndex = Math.Max(timeCategory, periodCategory)

            curErrLog = Me.SetError(txtDieselMaxQty, refuelSets.CheckRefuelingQuantity(Nothing), ErrorIconAlignment.MiddleRight, 12)
            Dim qtyCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            ' Recomputed with the quantity result added. With quantity 3, the example above
            ' becomes max(3, max(2, -1)) = 3.
            Me.tpDieselRefueler.ImageIndex = Math.Max(qtyCategory, Math.Max(timeCategory, periodCategory))
            errLog.Merge(curErrLog)
            ' Reset because the diesel quantity log is already merged. Without the reset, the
            ' final Merge would add it a second time.
            curErrLog = Nothing
        End If

        refuelSets = Me.myPropaneRefuelerSets
        If refuelSets IsNot Nothing Then
            curErrLog = Me.SetError(txtPropanePeriod, refuelSets.CheckRefuelingPeriod(Nothing), ErrorIconAlignment.MiddleRight, 12)
            Dim periodCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            errLog.Merge(curErrLog)

            curErrLog = Me.SetError(txtPropaneTofD, refuelSets.CheckRefuelingTimeOfDay(Nothing), ErrorIconAlignment.MiddleRight, 12)
            Dim timeCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            errLog.Merge(curErrLog)
            Me.tpPropaneRefueler.ImageIndex = Math.Max(timeCategory, periodCategory)

            curErrLog = Me.SetError(txtPropaneMaxQty, refuelSets.CheckRefuelingQuantity(Nothing), ErrorIconAlignment.MiddleRight, 12)
            Dim qtyCategory As Integer = If(curErrLog.IsEmpty, -1, CInt(curErrLog.MostSeriousEntryCategory))
            ' Unlike the diesel block, the propane quantity log is not merged here. The return
            ' line merges it.
            Me.tpPropaneRefueler.ImageIndex = Math.Max(qtyCategory, Math.Max(timeCategory, periodCategory))
        End If

        ' Adds the propane quantity entries, or Nothing when there are no propane refueler
        ' settings.
        Return errLog.Merge(curErrLog)
    End Function


#End Region ' Site

#Region "FailureModes"

    ''' <summary>
    ''' fm is used without a null check. MTTR and MTBF parameter changes both go to the same
    ''' handler.
    ''' </summary>
    Protected Overrides Sub AddFailureModeHandlers(fm As FailureMode)

        AddHandler fm.ChangedMTBF, AddressOf fm_ChangedMTBF
        AddHandler fm.ChangedMTTR, AddressOf fm_ChangedMTTR

        If fm.MTTR IsNot Nothing Then
            AddHandler fm.MTTR.ChangedParameter, AddressOf pUtilFailMode_ChangedProp
        End If
        If fm.MTBF IsNot Nothing Then
            AddHandler fm.MTBF.ChangedParameter, AddressOf pUtilFailMode_ChangedProp
        End If


    End Sub

    ''' <summary>
    ''' Must undo exactly what AddFailureModeHandlers added. The distribution handlers are removed
    ''' only for the MTTR and MTBF objects fm holds at this moment.
    ''' </summary>
    Protected Overrides Sub RemoveFailureModeHandlers(fm As FailureMode)
        RemoveHandler fm.ChangedMTBF, AddressOf fm_ChangedMTBF
        RemoveHandler fm.ChangedMTTR, AddressOf fm_ChangedMTTR

        If fm.MTTR IsNot Nothing Then
            RemoveHandler fm.MTTR.ChangedParameter, AddressOf pUtilFailMode_ChangedProp
        End If
        If fm.MTBF IsNot Nothing Then
            RemoveHandler fm.MTBF.ChangedParameter, AddressOf pUtilFailMode_ChangedProp
        End If
    End Sub


#End Region ' FailureModes
    ''' <summary>
    ''' Changes only the PropertyValue column of data rows, because header rows and other columns
    ''' return early.
    ''' </summary>
    Private Sub settingsGrid_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles _
                        gridStartupSettings.OwnerDrawCell, gridMicrogridSettings.OwnerDrawCell
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If e.Col <> grid.Cols("PropertyValue").Index OrElse e.Row < grid.Rows.Fixed Then
            Return
        End If

        ' With no DisplayFormat the grid's default text is kept.
        Dim wrapper As SettingRowWrapper = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SettingRowWrapper)(grid, e.Row)
        If String.IsNullOrEmpty(wrapper.DisplayFormat) Then
            Return
        End If

        ' Builds a composite format. For example, DisplayFormat "N2" and value 3.14159 give
        ' "3.14".
        e.Text = String.Format("{0:" + wrapper.DisplayFormat + "}", wrapper.PropertyValue)
        If e.Text.IndexOf("%") >= 0 Then        ' Have to do this since the "percent" value already has a factor of 100 in it, and string.format("p" will multiply the value by 100 again
            ' Drops only the final character, so it relies on the percent sign being last in the
            ' formatted text.
            e.Text = e.Text.Substring(0, e.Text.Length - 1)
        End If
    End Sub

#End Region ' Event Handlers

#Region "Data Sources"


#End Region ' Data Sources

#Region "Data"

#Region "Parameters"

    ''' <summary>
    ''' UpdateFieldErrorIndicators reads the two refueler settings, and a Nothing value skips that
    ''' tab's checks. All three are cleared on close.
    ''' </summary>
    Protected WithEvents myGTContSettings As GridTiedControllerSettings
    Protected WithEvents myDieselRefuelerSets As RefuelingStrategySettings
    Protected WithEvents myPropaneRefuelerSets As RefuelingStrategySettings

#End Region ' Parameters

#Region "Microgrids"


#End Region ' Microgrids


#End Region ' Data

#End Region ' Methods

End Class
