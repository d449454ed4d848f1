' Edits a market's pricing data through text fields bound via MarketBindingSource and five grids
' for electricity rates, peak demand rates, natural gas prices, electricity sellback prices and
' other fuel prices. Assigning the Market property drives everything else. It detaches per-row
' handlers from the old market and rebinds the binding source and grids, falling back to a
' placeholder market and shared empty lists when the value is Nothing. It then lays out the rate
' tabs and excess-price controls, reattaches handlers and enables the control only when a market
' is present. Error display is refreshed on demand through UpdateAllErrorIndicators, and market
' change events keep the tab layout and excess-price controls in step afterwards.
Imports MDT.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Threading
Imports Common.Threading.UtilFuncs
Imports Common.GUI.Util.GraphicalMessageManager
Imports C1Common.UtilFuncs
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.UtilFuncs

Public Class ucMarket
    Inherits MDTUserControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the per-grid tooltip dictionaries once per type, keyed by the bound column name that
    ''' the MouseMove handlers look up. Each dictionary is then passed to
    ''' AddEntityColumnDescriptions together with a noun phrase for the row kind, so the common
    ''' entity columns are described in the same wording.
    ''' </summary>
    Shared Sub New()
        ER_PROP_DESC = New Dictionary(Of String, String) From {
            {"StartMonth", "Starting month for this electricity usage rate."},
            {"EndMonth", "Ending month for this electricity usage rate."},
            {"StartHour", "Starting hour for this electricity usage rate."},
            {"EndHour", "Ending hour for this electricity usage rate."},
            {"DemandPeriod", "Period Type for the electricity usage rate.  Valid values include on-peak, off-peak, and mid-peak."},
            {"Rate", "Dollar amount for this electricity usage rate."}}
        AddEntityColumnDescriptions(ER_PROP_DESC, "electricity rate")

        DR_PROP_DESC = New Dictionary(Of String, String) From {
            {"StartMonth", "Starting month for this peak demand rate."},
            {"EndMonth", "Ending month for this peak demand rate."},
            {"StartHour", "Starting hour for this peak demand rate."},
            {"EndHour", "Ending hour for this peak demand rate."},
            {"DemandType", "Peak demand type for the peak demand rate. Valid values include on-peak, off-peak, mid-peak, coincident, and non-coincident"},
            {"DailyRate", "Dollar amount for the daily peak demand rate."},
            {"MonthlyRate", "Dollar amount for the monthly peak demand rate."}}
        AddEntityColumnDescriptions(DR_PROP_DESC, "peak demand rate")

        NG_PROP_DESC = New Dictionary(Of String, String) From {
            {"StartMonth", "Starting month for this natural gas rate."},
            {"EndMonth", "Ending month for this natural gas rate."},
            {"Rate", "Dollar amount for this natural gas rate."}}
        AddEntityColumnDescriptions(NG_PROP_DESC, "natural gas rate")

        EM_PROP_DESC = New Dictionary(Of String, String) From {
            {"StartMonth", "Starting month for this electricity sellback rate."},
            {"EndMonth", "Ending month for this electricity sellback rate."},
            {"StartHour", "Starting hour for this electricity sellback rate."},
            {"EndHour", "Ending hour for this electricity sellback rate."},
            {"DayType", "Day of week for this electricity sellback rate."},
            {"Rate", "Dollar amount for this electricity sellback rate."}}
        AddEntityColumnDescriptions(EM_PROP_DESC, "electricity sellback rate")

        OF_PROP_DESC = New Dictionary(Of String, String) From {
            {"Rate", "Dollar amount for this fuel."}}
        AddEntityColumnDescriptions(OF_PROP_DESC, "fuel type")
    End Sub


#Region "Fields"

    ''' <summary>
    ''' Placeholder given to MarketBindingSource when no market is assigned, so the bound text
    ''' fields always have an object to bind to; it is built with a Nothing capability.
    ''' </summary>
    Private Shared ReadOnly NULL_MARKET As New MDT.Market(CType(Nothing, MicrogridSizingCapability))
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(MDTUserControl.PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(MDTUserControl.PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")


    ''' <summary>
    ''' Shared empty lists, one per grid, used as the grid data source whenever there is no market
    ''' or the market's collection is Nothing.
    ''' </summary>
    Private Shared ReadOnly EMPTY_ELECRATE_SRC As New UIDObservableKeyedBindingList(Of MDT.ElectricityRate)
    Private Shared ReadOnly ELECRATE_PROP_DESC As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly EMPTY_DEMANDRATE_SRC As New UIDObservableKeyedBindingList(Of MDT.DemandRate)
    Private Shared ReadOnly DEMANDRATE_PROP_DESC As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly EMPTY_NATURALGASPRICE_SRC As New UIDObservableKeyedBindingList(Of MDT.NaturalGasPrice)
    Private Shared ReadOnly NATURALGASPRICE_PROP_DESC As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly EMPTY_ELECTRICITYMARKETPRICE_SRC As New UIDObservableKeyedBindingList(Of MDT.ElectricityMarketPrice)
    Private Shared ReadOnly ELECTRICITYMARKETPRICE_PROP_DESC As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly EMPTY_FUELPRICE_SRC As New UIDObservableKeyedBindingList(Of MDT.FuelType)
    Private Shared ReadOnly FUELPRICE_PROP_DESC As IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Column-name to tooltip-text maps filled by the shared constructor; each is used by exactly
    ''' one grid's MouseMove handler.
    ''' </summary>
    Private Shared ReadOnly ER_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly DR_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly NG_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly EM_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly OF_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whichever market is currently
    ''' assigned, and detach from the old one automatically when the field is replaced.
    ''' </summary>
    Private WithEvents myMarket As MDT.Market
    ''' <summary>
    ''' Note-editor ties attached to each grid's Notes column in OnLoad and closed when the control
    ''' is disposed; they stay Nothing in design mode.
    ''' </summary>
    Private _erNotesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
    Private _drNotesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
    Private _ngNotesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
    Private _epNotesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
    Private _ofNotesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
#End Region  'Fields

#Region "Properties"

    ''' <summary> Gets/sets the Market </summary>
    Public Property Market As Market
        Get
            Return myMarket
        End Get
        Set(value As Market)
            ' Reassigning the same instance does nothing, so grids, tabs and handlers are not
            ' churned.
            If value IsNot myMarket Then
                'Clear all event handlers
                RemoveAllMarketHandlers()

                myMarket = value

                ' With Nothing, the binding source falls back to NULL_MARKET rather than a null
                ' data source.
                MarketBindingSource.DataSource = If(myMarket, NULL_MARKET)
                ' Each grid is first passed through RebindGrid with its shared empty list and then
                ' pointed at the new market's collection (or back at the empty list when there is
                ' none).
                RebindGrid(gridElectricityRates, EMPTY_ELECRATE_SRC, EMPTY_ELECRATE_SRC, Nothing)
                RebindElectricityRateGrid()
                RebindGrid(gridDemandRates, EMPTY_DEMANDRATE_SRC, EMPTY_DEMANDRATE_SRC, Nothing)
                RebindDemandGrid()
                RebindGrid(gridNaturalGasPrices, EMPTY_NATURALGASPRICE_SRC, EMPTY_NATURALGASPRICE_SRC, Nothing)
                RebindNaturalGasPriceGrid()
                RebindGrid(gridElectricityMarketPrices, EMPTY_ELECTRICITYMARKETPRICE_SRC, EMPTY_ELECTRICITYMARKETPRICE_SRC, Nothing)
                RebindElectricityMarketPriceGrid()
                RebindGrid(gridOtherFuels, EMPTY_FUELPRICE_SRC, EMPTY_FUELPRICE_SRC, Nothing)
                RebindFuelPriceGrid()

                ' These three only act when a market is present; with Nothing the tabs, radios and
                ' excess-price controls keep their previous state while Reload disables the whole
                ' control.
                ManageElectrictyRateTabs()
                ResetTimeOfUseRadios()
                ManageExcessPriceControls()


                'Re-add all the event handlers
                AddAllMarketHandlers()

                ' Enabled ends up False exactly when the new value is Nothing.
                Reload()
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <inheritdoc />
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The same log is threaded through base, field and row checks in that order, so the
        ' returned log carries all three sets of entries.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateFieldErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Grid setup needs the runtime grid columns and library helpers, so it is skipped inside
        ' the designer.
        If Not DesignMode Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridElectricityRates, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridDemandRates, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridNaturalGasPrices, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridElectricityMarketPrices, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridOtherFuels, True, True)

            gridDemandRates.Cols("DemandType").DataMap = GetEnumDataMap(Of DemandTypeEnum)("Name")
            gridElectricityRates.Cols("DemandPeriod").DataMap = GetEnumDataMap(Of DemandPeriodEnum)("Name")
            ' The month map is built once and shared by the StartMonth and EndMonth columns of all
            ' four grids that have them, so every grid shows months the same way.
            Dim monthDM As Dictionary(Of MonthEnum, String) = GetEnumDataMap(Of MonthEnum)("Name")
            gridElectricityRates.Cols("StartMonth").DataMap = monthDM
            gridElectricityRates.Cols("EndMonth").DataMap = monthDM
            gridDemandRates.Cols("StartMonth").DataMap = monthDM
            gridDemandRates.Cols("EndMonth").DataMap = monthDM
            gridNaturalGasPrices.Cols("StartMonth").DataMap = monthDM
            gridNaturalGasPrices.Cols("EndMonth").DataMap = monthDM
            gridElectricityMarketPrices.Cols("StartMonth").DataMap = monthDM
            gridElectricityMarketPrices.Cols("EndMonth").DataMap = monthDM
            gridElectricityMarketPrices.Cols("DayType").DataMap = GetEnumDataMap(Of DayTypeEnum)("Name")

            ' Start-hour columns display the "Name" form of HourEnum and end-hour columns the
            ' "ShortName" form; both maps are reused across the three grids with hour ranges.
            Dim hourOfDayNamedDM As Dictionary(Of HourEnum, String) = GetEnumDataMap(Of HourEnum)("Name")
            Dim hourOfDayDM As Dictionary(Of HourEnum, String) = GetEnumDataMap(Of HourEnum)("ShortName")

            gridElectricityMarketPrices.Cols("StartHour").DataMap = hourOfDayNamedDM
            gridElectricityMarketPrices.Cols("EndHour").DataMap = hourOfDayDM


            gridElectricityRates.Cols("StartHour").DataMap = hourOfDayNamedDM
            gridElectricityRates.Cols("EndHour").DataMap = hourOfDayDM
            gridDemandRates.Cols("StartHour").DataMap = hourOfDayNamedDM
            gridDemandRates.Cols("EndHour").DataMap = hourOfDayDM

            ' Each tie is bound to the grid's "Notes" column; all five are closed in
            ' ucMarket_Disposed.
            _erNotesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridElectricityRates, "Notes")
            _drNotesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridDemandRates, "Notes")
            _ngNotesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridNaturalGasPrices, "Notes")
            _epNotesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridElectricityMarketPrices, "Notes")
            _ofNotesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridOtherFuels, "Notes")

            ' The diesel fee box and this label are hidden at load, but txtNGDieselFee is still
            ' validated in UpdateFieldErrorIndicators.
            txtNGDieselFee.Visible = False
            labNGDistributedGenerationFee.Visible = False

            InstallErrorIcons(ilErrors)
            ' Runs again here so the tabs match a market that may already have been assigned
            ' before the control loaded.
            ManageElectrictyRateTabs()
        End If
    End Sub

    ''' <summary>
    ''' Disables the whole control when no market is assigned, so none of the fields or grids can be
    ''' edited without one.
    ''' </summary>
    Protected Sub Reload()
        Enabled = myMarket IsNot Nothing
    End Sub

    Protected Overridable Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' drErrLog collects the demand-rate row results plus the two market-level presence checks
        ' below. Its most serious category then selects the electricity tab's image, and -1 clears
        ' the image when the log is empty.
        Dim drErrLog = UpdateRowErrors(gridDemandRates, Function(e As DemandRate) TestEntity(e), True, False)
        errLog.AddEntry(drErrLog)
        ' Electricity-rate row results go straight into errLog and do not affect the electricity
        ' tab image set below.
        errLog.AddEntry(UpdateRowErrors(gridElectricityRates, Function(e As ElectricityRate) TestEntity(e), True, False))

        myMarket.CheckHasDemandRates(drErrLog)
        myMarket.CheckHasElectricityRates(drErrLog)
        tpElectricity.ImageIndex = If(drErrLog.IsEmpty, -1, drErrLog.MostSeriousEntryCategory)


        ' The remaining three grids are checked row by row with the same TestEntity adapter and
        ' merged into the returned log.
        errLog.Merge(UpdateRowErrors(gridElectricityMarketPrices, Function(e As ElectricityMarketPrice) TestEntity(e), True, False))
        errLog.Merge(UpdateRowErrors(gridNaturalGasPrices, Function(e As NaturalGasPrice) TestEntity(e), True, False))
        Return errLog.Merge(UpdateRowErrors(gridOtherFuels, Function(e As FuelType) TestEntity(e), True, False))

    End Function

    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Each text box gets the error from the matching market check, and the same entries are
        ' merged into errLog. myMarket is used directly here, so these checks assume a market is
        ' assigned.
        errLog.Merge(SetError(txtCarbonEmissionRate, myMarket.CheckCarbonEmissionRate(Nothing)))
        errLog.Merge(SetError(txtNGCarbRate, myMarket.CheckNGCarbonEmissionRate(Nothing)))

        errLog.Merge(SetError(txtElecFee, myMarket.CheckMonthlyElectricFee(Nothing)))
        errLog.Merge(SetError(txtNGBasicFee, myMarket.CheckMonthlyNGBasicFee(Nothing)))
        errLog.Merge(SetError(txtNGDieselFee, myMarket.CheckMonthlyNGDieselFee(Nothing)))

        errLog.Merge(SetError(txtContractDemand, myMarket.CheckContractDemandCharge(Nothing)))

        errLog.Merge(SetError(txtStandbyCharge, myMarket.CheckStandbyCharge(Nothing)))
        errLog.Merge(SetError(txtCarbonTax, myMarket.CheckCarbonTax(Nothing)))

        errLog.Merge(SetError(txtExcessSalePrice, myMarket.CheckExcessElectricityPrice(Nothing)))

        Return errLog
    End Function

    ''' <summary>
    ''' Adapts an entity's VerifyUsability check into the per-row test function that UpdateRowErrors
    ''' expects.
    ''' </summary>
    Private Shared Function TestEntity(Of T As IEntity)(ent As T) As Log
        Return ent.VerifyUsability(Nothing)
    End Function

#Region "Handler Maintenance"

    ''' <summary>
    ''' Walks all five market collections and hooks each row's value events to this control. It is
    ''' called from the Market setter after rebinding, and it does nothing when no market is set.
    ''' </summary>
    Private Sub AddAllMarketHandlers()
        If myMarket IsNot Nothing Then
            ExecuteForEach(myMarket.ElectricityRates, Sub(er) AddElectricityRateHandlers(er), 500)
            ExecuteForEach(myMarket.ElectricityMarketPrices, Sub(ep) AddElectricityMarketPriceHandlers(ep), 500)
            ExecuteForEach(myMarket.DemandRates, Sub(dr) AddDemandRateHandlers(dr), 500)
            ExecuteForEach(myMarket.NaturalGasPrices, Sub(ngp) AddNaturalGasPriceHandlers(ngp), 500)
            ExecuteForEach(myMarket.FuelTypes, Sub(ft) AddFuelTypeHandlers(ft), 500)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddAllMarketHandlers over the same five collections. It must run while myMarket
    ''' still refers to the old market, which the Market setter ensures.
    ''' </summary>
    Private Sub RemoveAllMarketHandlers()
        If myMarket IsNot Nothing Then
            ExecuteForEach(myMarket.ElectricityRates, Sub(er) RemoveElectricityRateHandlers(er), 500)
            ExecuteForEach(myMarket.ElectricityMarketPrices, Sub(ep) RemoveElectricityMarketPriceHandlers(ep), 500)
            ExecuteForEach(myMarket.DemandRates, Sub(dr) RemoveDemandRateHandlers(dr), 500)
            ExecuteForEach(myMarket.NaturalGasPrices, Sub(ngp) RemoveNaturalGasPriceHandlers(ngp), 500)
            ExecuteForEach(myMarket.FuelTypes, Sub(ft) RemoveFuelTypeHandlers(ft), 500)
        End If
    End Sub

    ''' <summary>
    ''' Adds handlers for the given electricity rate.
    ''' </summary>
    Protected Overridable Sub AddElectricityRateHandlers(er As ElectricityRate)
        ' Hooks the rate's affiliated-value events to this control. It is overridable so a
        ' subclass can attach more handlers per row.
        AddAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.ElectricityRate)(er, Me)
    End Sub

    ''' <summary>
    ''' Undoes AddElectricityRateHandlers for the same rate; calls must stay paired so no row keeps
    ''' a reference to this control.
    ''' </summary>
    Protected Overridable Sub RemoveElectricityRateHandlers(er As ElectricityRate)
        RemoveAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.ElectricityRate)(er, Me)
    End Sub

    ''' <summary>
    ''' Adds handlers for the given electricity market price rate.
    ''' </summary>
    Protected Overridable Sub AddElectricityMarketPriceHandlers(er As ElectricityMarketPrice)
        ' Same pattern as the electricity rate handlers, applied to a sellback price row.
        AddAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.ElectricityMarketPrice)(er, Me)
    End Sub

    ''' <summary>
    ''' Paired removal for AddElectricityMarketPriceHandlers.
    ''' </summary>
    Protected Overridable Sub RemoveElectricityMarketPriceHandlers(er As ElectricityMarketPrice)
        RemoveAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.ElectricityMarketPrice)(er, Me)
    End Sub

    ''' <summary>
    ''' Adds handlers for the given demand rate.
    ''' </summary>
    Protected Overridable Sub AddDemandRateHandlers(dr As DemandRate)
        ' Same pattern, applied to a peak demand rate row.
        AddAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.DemandRate)(dr, Me)
    End Sub

    ''' <summary>
    ''' Paired removal for AddDemandRateHandlers.
    ''' </summary>
    Protected Overridable Sub RemoveDemandRateHandlers(dr As DemandRate)
        RemoveAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.DemandRate)(dr, Me)
    End Sub

    ''' <summary>
    ''' Adds handlers for the given natural gas price.
    ''' </summary>
    Protected Overridable Sub AddNaturalGasPriceHandlers(ngp As NaturalGasPrice)
        ' Same pattern, applied to a natural gas price row.
        AddAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.NaturalGasPrice)(ngp, Me)
    End Sub

    ''' <summary>
    ''' Paired removal for AddNaturalGasPriceHandlers.
    ''' </summary>
    Protected Overridable Sub RemoveNaturalGasPriceHandlers(ngp As NaturalGasPrice)
        RemoveAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.NaturalGasPrice)(ngp, Me)
    End Sub

    ''' <summary>
    ''' Adds handlers for the given fuel type.
    ''' </summary>
    Protected Overridable Sub AddFuelTypeHandlers(ft As FuelType)
        ' Same pattern, applied to an other-fuel row.
        AddAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.FuelType)(ft, Me)
    End Sub

    ''' <summary>
    ''' Paired removal for AddFuelTypeHandlers.
    ''' </summary>
    Protected Overridable Sub RemoveFuelTypeHandlers(ft As FuelType)
        RemoveAllAffiliatedValueEvents(Of MDT.GUI.ucMarket, MDT.FuelType)(ft, Me)
    End Sub

#End Region  'Handler Maintenance

#Region "Grid Updating"

    ''' <summary>
    ''' Binds the grid to the market's collection, or to the shared empty list when either the
    ''' market or its collection is Nothing, so the grid never gets a null source.
    ''' </summary>
    Private Sub RebindElectricityRateGrid()
        If Me.Market Is Nothing OrElse Me.Market.ElectricityRates Is Nothing Then
            gridElectricityRates.DataSource = EMPTY_ELECRATE_SRC
        Else
            gridElectricityRates.DataSource = Me.Market.ElectricityRates
        End If
    End Sub

    ''' <summary>
    ''' Same fallback rule as RebindElectricityRateGrid, for demand rates.
    ''' </summary>
    Private Sub RebindDemandGrid()
        If Me.Market Is Nothing OrElse Me.Market.DemandRates Is Nothing Then
            gridDemandRates.DataSource = EMPTY_DEMANDRATE_SRC
        Else
            gridDemandRates.DataSource = Me.Market.DemandRates
        End If
    End Sub


    ''' <summary>
    ''' Same fallback rule, for natural gas prices.
    ''' </summary>
    Private Sub RebindNaturalGasPriceGrid()
        If Me.Market Is Nothing OrElse Me.Market.NaturalGasPrices Is Nothing Then
            gridNaturalGasPrices.DataSource = EMPTY_NATURALGASPRICE_SRC
        Else
            gridNaturalGasPrices.DataSource = Me.Market.NaturalGasPrices
        End If
    End Sub

    ''' <summary>
    ''' Same fallback rule, for sellback prices.
    ''' </summary>
    Private Sub RebindElectricityMarketPriceGrid()
        If Me.Market Is Nothing OrElse Me.Market.ElectricityMarketPrices Is Nothing Then
            gridElectricityMarketPrices.DataSource = EMPTY_ELECTRICITYMARKETPRICE_SRC
        Else
            gridElectricityMarketPrices.DataSource = Me.Market.ElectricityMarketPrices
        End If
    End Sub

    ''' <summary>
    ''' Same fallback rule, for the fuel types grid.
    ''' </summary>
    Private Sub RebindFuelPriceGrid()
        If Me.Market Is Nothing OrElse Me.Market.FuelTypes Is Nothing Then
            gridOtherFuels.DataSource = EMPTY_FUELPRICE_SRC
        Else
            gridOtherFuels.DataSource = Me.Market.FuelTypes
        End If
    End Sub

    Private Sub gridElectricityRates_MouseMove(sender As Object, e As MouseEventArgs) Handles gridElectricityRates.MouseMove
        ' Shows the tooltip for the column under the mouse using ER_PROP_DESC; all five grid
        ' handlers pass identical settings and differ only in grid and dictionary.
        HandleAllToolTip(gridElectricityRates, ER_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridDemandRates_MouseMove(sender As Object, e As MouseEventArgs) Handles gridDemandRates.MouseMove
        HandleAllToolTip(gridDemandRates, DR_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridNaturalGasRates_MouseMove(sender As Object, e As MouseEventArgs) Handles gridNaturalGasPrices.MouseMove
        HandleAllToolTip(gridNaturalGasPrices, NG_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridElectricityMarketPrices_MouseMove(sender As Object, e As MouseEventArgs) Handles gridElectricityMarketPrices.MouseMove
        HandleAllToolTip(gridElectricityMarketPrices, EM_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridOtherFuelTypes_MouseMove(sender As Object, e As MouseEventArgs) Handles gridOtherFuels.MouseMove
        HandleAllToolTip(gridOtherFuels, OF_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Releases the note-editor ties; the null-conditional calls cover a control disposed without
    ''' ever loading outside design mode.
    ''' </summary>
    Private Sub ucMarket_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _erNotesBinder?.Close()
        _drNotesBinder?.Close()
        _ngNotesBinder?.Close()
        _epNotesBinder?.Close()
        _ofNotesBinder?.Close()
    End Sub

    ''' <summary>
    ''' Keeps the visible rate tab in step whenever the net-metering choice changes on the market.
    ''' </summary>
    Private Sub myMarket_ChangedUseNetMetering(sender As Market, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myMarket.ChangedUseNetMetering
        ManageElectrictyRateTabs()
    End Sub

    ''' <summary>
    ''' Detaches the net-metering change handler while the radios are set from the market, so
    ''' setting them does not trigger ManageElectrictyRateTabs midway. The handler is reattached
    ''' afterwards.
    ''' </summary>
    Private Sub ResetTimeOfUseRadios()
        If myMarket IsNot Nothing Then
            RemoveHandler myMarket.ChangedUseNetMetering, AddressOf myMarket_ChangedUseNetMetering
            rbNetMetering.Checked = myMarket.UseNetMetering
            rbTimeOfUse.Checked = myMarket.UseTimeOfUseRates
            AddHandler myMarket.ChangedUseNetMetering, AddressOf myMarket_ChangedUseNetMetering
        End If
    End Sub

    ''' <summary>
    ''' Shows exactly one of the two rate tabs. With net metering on, the time-of-use tab is removed
    ''' and the net-metering tab is appended. Otherwise the net-metering tab is removed and
    ''' time-of-use is inserted at index 0, so it stays first. The Contains checks keep a page from
    ''' being added twice.
    ''' </summary>
    Private Sub ManageElectrictyRateTabs()
        If myMarket IsNot Nothing Then
            Dim tps As TabControl.TabPageCollection = tcElectricityRates.TabPages
            If myMarket.UseNetMetering Then
                tps.Remove(tpTimeOfUse)
                If Not tps.Contains(tpNetMetering) Then tps.Add(tpNetMetering)
            Else
                tps.Remove(tpNetMetering)
                If Not tps.Contains(tpTimeOfUse) Then tps.Insert(0, tpTimeOfUse)
            End If
            ' Forces the tab strip to repaint after pages were removed or added.
            tcElectricityRates.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The checkbox needs only SalesNotConstrained, while the price box needs both flags. For
    ''' example, SalesNotConstrained True with ExcessSalePriceIsDifferent False enables the checkbox
    ''' but leaves txtExcessSalePrice disabled.
    ''' </summary>
    Private Sub ManageExcessPriceControls()
        If myMarket IsNot Nothing Then
            ckbExcessSalesPriceDiff.Enabled = myMarket.SalesNotConstrained
            txtExcessSalePrice.Enabled = myMarket.SalesNotConstrained AndAlso myMarket.ExcessSalePriceIsDifferent
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the excess-price controls when the sales constraint changes on the market.
    ''' </summary>
    Private Sub myMarket_ChangedConstrainSales(sender As Market, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myMarket.ChangedConstrainSales
        ManageExcessPriceControls()
    End Sub

    ''' <summary>
    ''' Re-evaluates the excess-price controls when the price-difference flag changes on the market.
    ''' </summary>
    Private Sub myMarket_ChangedExcessSalePriceIsDifferent(sender As Market, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myMarket.ChangedExcessSalePriceIsDifferent
        ManageExcessPriceControls()
    End Sub

#End Region  'Grid Updating
#End Region 'Methods

End Class
