Imports C1.Win.C1FlexGrid
Imports DRANONO

Partial Public Class frmPRMSettings

    ''' <summary>
    ''' Binds the settings and the site's microgrids when the screen first shows, and gives each
    ''' of the five grids its column tooltips (grid_MouseMove reads them from _propDescs).
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If DesignMode Then Return

        For Each grid As C1FlexGrid In {gridMicrogrids, gridDieselTanks, gridPropaneTanks, gridStartupSettings, gridMicrogridSettings}
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(grid, True, True)
        Next
        _propDescs(gridMicrogrids) = MG_PROP_DESC
        _propDescs(gridDieselTanks) = DT_PROP_DESC
        _propDescs(gridPropaneTanks) = PT_PROP_DESC
        _propDescs(gridStartupSettings) = SCS_PROP_DESC
        _propDescs(gridMicrogridSettings) = MCS_PROP_DESC

        ' The combos list the raw enum values (Format shows their names), none selected, so no
        ' setting is written before the bindings read it.
        comboPFType.Items.AddRange([Enum].GetValues(GetType(PRMSettings.PowerflowTypeEnum)).Cast(Of Object).ToArray())
        comboPFPrec.Items.AddRange([Enum].GetValues(GetType(PRMSettings.PowerflowPrecisionEnum)).Cast(Of Object).ToArray())
        comboMGController.Items.AddRange([Enum].GetValues(GetType(MicrogridControllerSettings.ControllerTypeEnum)).Cast(Of Object).ToArray())
        PRMSettingsBindingSource.DataSource = mySettings
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of Microgrid, Model, Microgrid)(gridMicrogrids, mySite.Microgrids, EMPTY_MG_SRC,
                                                                             AddressOf list_SortApplied(Of Microgrid))
        gridMicrogrids_SelChange(gridMicrogrids, EventArgs.Empty)
    End Sub

End Class
