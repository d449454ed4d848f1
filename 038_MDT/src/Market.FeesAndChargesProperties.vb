' Holds the market's fee, charge, carbon-rate and metering settings as undoable properties of
' Market, plus a routine that rebuilds flat electricity rate and sale-price lists. Most settings
' come as a pair. A plain property's getter returns a backing field, and its setter builds a new
' UndoPack and forwards to a write-only overload that takes an IUndoPack. That overload checks for
' inequality and then calls UndoManager.ExecuteUndoablePropertyChange with the setting's tag,
' event set, property name, label and description. UseTimeOfUseRates keeps no state of its own and
' reads and writes the inverse of the net-metering field, and ManageElectricityMarketPrices reads
' it to decide whether to rebuild the lists.
Imports MDT.ElectricUtilityCostModel
Imports System.ComponentModel
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Util

Partial Public Class Market
    Inherits MSCEntity

    ''' <summary>
    ''' Undo-aware keyed list of sale prices, emptied and refilled by ManageElectricityMarketPrices
    ''' when net metering is in force; WithEvents lets methods of the class subscribe to its events
    ''' through Handles clauses.
    ''' </summary>
    Private WithEvents myElectricityMarketPrices As _
        UIDObservableKeyedBindingListWithUndo(Of ElectricityMarketPrice)

    ''' <summary>
    ''' Undo-aware keyed list of fuel types, declared WithEvents so methods of the class can handle
    ''' its events through Handles clauses.
    ''' </summary>
    Private WithEvents myFuelTypes As UIDObservableKeyedBindingListWithUndo(Of FuelType)

#Region " Carbon Emission Rate (.CarbonEmissionRate) "

    ''' <summary>
    ''' The display type name comes from UtilFuncs.GetTypeName, given this instance and the key
    ''' "Name", rather than from a literal here.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The getter reads the backing field directly. The setter wraps the assignment in a new
    ''' UndoPack with an empty description and sends it through the indexed overload, so plain
    ''' assignment and pack-based assignment share one undoable path.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property CarbonEmissionRate() As Double
        Get
            Return _carbonEmissionRate
        End Get
        Set(value As Double)
            CarbonEmissionRate(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' market.CarbonEmissionRate(undos) = x sets the electricity carbon emission rate within the
    ''' given pack.
    ''' </summary>
    Public WriteOnly Property CarbonEmissionRate(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Exact Double comparison: an unchanged value fires no events and reaches no undo
            ' call, but values that differ only by rounding, such as 0.1 + 0.2
            ' (0.30000000000000004) against 0.3, count as a change.
            If value <> _carbonEmissionRate Then
                ' Arguments in order: owner, tag, current field value, new value, the changing,
                ' after-changing, changed and canceled events, a callback that raises
                ' PropertyChanged, the property name, a display label and a description. The
                ' description reads CarbonEmissionRate while the arguments are evaluated, before
                ' the call runs, so it pairs the old rate with the new one.
                UndoManager.ExecuteUndoablePropertyChange(Me, CARBON_EMM_RATE_TAG,
                                                         _carbonEmissionRate, value,
                                                         ChangingCarbonEmissionRateEvent,
                                                         AfterChangingCarbonEmissionRateEvent,
                                                         ChangedCarbonEmissionRateEvent,
                                                         ChangeCarbonEmissionRateCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         CARBONEMISSIONRATE_PROP,
                                                         "Electricity Carbon Emission Rate",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "electricity carbon emission rate",
                                                             Me,
                                                             CarbonEmissionRate,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same getter and pack-wrapping setter shape as CarbonEmissionRate, backed by the natural gas
    ''' field instead.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property NGCarbonEmissionRate() As Double
        Get
            Return _ngCarbonEmissionRate
        End Get
        Set(value As Double)
            NGCarbonEmissionRate(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' This follows the same pattern as CarbonEmissionRate(undos), using the natural gas tag,
    ''' events and property name.
    ''' </summary>
    Public WriteOnly Property NGCarbonEmissionRate(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Exact inequality guard on the natural gas field; an equal value leaves events and
            ' undo untouched.
            If value <> _ngCarbonEmissionRate Then
                ' The description is built before the change executes, so NGCarbonEmissionRate
                ' here still yields the old natural gas rate alongside the new value.
                UndoManager.ExecuteUndoablePropertyChange(Me, NG_CARBON_EMM_RATE_TAG,
                                                         _ngCarbonEmissionRate, value,
                                                         ChangingNGCarbonEmissionRateEvent,
                                                         AfterChangingNGCarbonEmissionRateEvent,
                                                         ChangedNGCarbonEmissionRateEvent,
                                                         ChangeNGCarbonEmissionRateCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         NGCARBONEMISSIONRATE_PROP,
                                                         "Natural Gas Carbon Emission Rate",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "natural gas carbon emission rate",
                                                             Me,
                                                             NGCarbonEmissionRate,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

#End Region

#Region " Monthly Electric Connection Fee"

    ''' <summary>
    ''' Monthly electric connection fee; plain assignment routes through the pack overload below
    ''' with a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property MonthlyElectricFee() As Double
        Get
            Return _monthlyElectricFee
        End Get
        Set(value As Double)
            MonthlyElectricFee(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter for the electric fee, letting a caller group this change with others in
    ''' one undo pack.
    ''' </summary>
    Public WriteOnly Property MonthlyElectricFee(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Skips all event and undo work when the new fee exactly equals the stored one.
            If value <> _monthlyElectricFee Then
                ' Uses MON_ELEC_FEE_TAG and the MonthlyElectricFee event set; the description
                ' pairs the pre-change fee with the new value.
                UndoManager.ExecuteUndoablePropertyChange(Me, MON_ELEC_FEE_TAG,
                                                         _monthlyElectricFee, value,
                                                         ChangingMonthlyElectricFeeEvent,
                                                         AfterChangingMonthlyElectricFeeEvent,
                                                         ChangedMonthlyElectricFeeEvent,
                                                         ChangeMonthlyElectricFeeCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         MONTHLYELECTRICFEE_PROP,
                                                         "Monthly Electric Connection Fee",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "monthly electric connection fee",
                                                             Me,
                                                             MonthlyElectricFee,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

#End Region

#Region " Monthly Natural Gas Connection Fee"

    ''' <summary>
    ''' Monthly natural gas connection fee, stored in _monthlyNGBasicFee; plain assignment goes
    ''' through a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property MonthlyNGBasicFee() As Double
        Get
            Return _monthlyNGBasicFee
        End Get
        Set(value As Double)
            MonthlyNGBasicFee(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter with the same flow as the electric fee, using the natural gas basic fee
    ''' tag, events and label.
    ''' </summary>
    Public WriteOnly Property MonthlyNGBasicFee(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Equal values are ignored before any event or undo work.
            If value <> _monthlyNGBasicFee Then
                UndoManager.ExecuteUndoablePropertyChange(Me, MON_NG_BASIC_FEE_TAG,
                                                         _monthlyNGBasicFee, value,
                                                         ChangingMonthlyNGBasicFeeEvent,
                                                         AfterChangingMonthlyNGBasicFeeEvent,
                                                         ChangedMonthlyNGBasicFeeEvent,
                                                         ChangeMonthlyNGBasicFeeCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         MONTHLYNGBASICFEE_PROP,
                                                         "Monthly Natural Gas Connection Fee",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "monthly natural gas connection fee",
                                                             Me,
                                                             MonthlyNGBasicFee,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Monthly NG diesel fee, held in its own field apart from the natural gas basic fee; plain
    ''' assignment wraps a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property MonthlyNGDieselFee() As Double
        Get
            Return _monthlyNGDieselFee
        End Get
        Set(value As Double)
            MonthlyNGDieselFee(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Pack-taking setter for the diesel fee, recorded under MON_NG_DIESEL_FEE_TAG with its own
    ''' event set.
    ''' </summary>
    Public WriteOnly Property MonthlyNGDieselFee(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' No-op when the diesel fee is unchanged.
            If value <> _monthlyNGDieselFee Then
                UndoManager.ExecuteUndoablePropertyChange(Me, MON_NG_DIESEL_FEE_TAG,
                                                         _monthlyNGDieselFee, value,
                                                         ChangingMonthlyNGDieselFeeEvent,
                                                         AfterChangingMonthlyNGDieselFeeEvent,
                                                         ChangedMonthlyNGDieselFeeEvent,
                                                         ChangeMonthlyNGDieselFeeCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         MONTHLYNGDIESELFEE_PROP,
                                                         "Monthly NG Diesel Fee",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "monthly NG diesel fee",
                                                             Me,
                                                             MonthlyNGDieselFee,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

#End Region

#Region " Contract Demand Charge"

    ''' <summary>
    ''' Contract demand charge; the getter reads the field and the setter forwards with a new
    ''' UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property ContractDemandCharge() As Double
        Get
            Return _contractDemandCharge
        End Get
        Set(value As Double)
            ContractDemandCharge(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter that records the change under CONTRACT_DEM_CHRG_TAG with the contract
    ''' demand charge events.
    ''' </summary>
    Public WriteOnly Property ContractDemandCharge(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Exact comparison gate, as for the other charges.
            If value <> _contractDemandCharge Then
                UndoManager.ExecuteUndoablePropertyChange(Me, CONTRACT_DEM_CHRG_TAG,
                                                         _contractDemandCharge, value,
                                                         ChangingContractDemandChargeEvent,
                                                         AfterChangingContractDemandChargeEvent,
                                                         ChangedContractDemandChargeEvent,
                                                         ChangeContractDemandChargeCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         CONTRACTDEMANDCHARGE_PROP,
                                                         "Contract Demand Charge",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "contract demand charge",
                                                             Me,
                                                             ContractDemandCharge,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

#End Region


#Region " Standby Charge"

    ''' <summary>
    ''' Standby charge; same plain-to-pack forwarding as the other charges.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property StandbyCharge() As Double
        Get
            Return _standbyCharge
        End Get
        Set(value As Double)
            StandbyCharge(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter, recorded under STDBY_CHRG_TAG.
    ''' </summary>
    Public WriteOnly Property StandbyCharge(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' An unchanged charge raises nothing and adds nothing to the pack.
            If value <> _standbyCharge Then
                UndoManager.ExecuteUndoablePropertyChange(Me, STDBY_CHRG_TAG,
                                                         _standbyCharge, value,
                                                         ChangingStandbyChargeEvent,
                                                         AfterChangingStandbyChargeEvent,
                                                         ChangedStandbyChargeEvent,
                                                         ChangeStandbyChargeCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         STANDBYCHARGE_PROP,
                                                         "Standby Charge",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "standby charge ",
                                                             Me,
                                                             StandbyCharge,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

#End Region

#Region " Carbon Tax"

    ''' <summary>
    ''' Carbon tax; the setter forwards through a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property CarbonTax() As Double
        Get
            Return _carbonTax
        End Get
        Set(value As Double)
            CarbonTax(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter under CARB_TAX_TAG, with the carbon tax events and label.
    ''' </summary>
    Public WriteOnly Property CarbonTax(undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Returns without events when the tax is unchanged.
            If value <> _carbonTax Then
                UndoManager.ExecuteUndoablePropertyChange(Me, CARB_TAX_TAG,
                                                         _carbonTax, value,
                                                         ChangingCarbonTaxEvent,
                                                         AfterChangingCarbonTaxEvent,
                                                         ChangedCarbonTaxEvent,
                                                         ChangeCarbonTaxCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         CARBONTAX_PROP,
                                                        "Carbon Tax",
                                                        Common.Entities.UtilFuncs.BuildChangeDescription(
                                                            "carbon tax",
                                                            Me,
                                                            CarbonTax,
                                                            value),
                                                        undos, Nothing,
                                                        True)
            End If
        End Set
    End Property

#End Region

#Region " Electricity Market Prices "

    ''' <summary>
    ''' Acts only when UseTimeOfUseRates is False, that is, when _useNetMetering is True. With
    ''' time-of-use rates on, both lists keep whatever entries they hold. Otherwise it replaces both
    ''' lists with flat entries running from hour 1 to 24 and month 1 to 12 at SimplePurchasePrice,
    ''' one rate per demand period value and one sale price per day type value. Any rates or prices
    ''' entered earlier are discarded.
    ''' </summary>
    Public Sub ManageElectricityMarketPrices()
        If Not UseTimeOfUseRates Then
            ' Both lists are cleared before refilling, so calling this twice leaves one set of
            ' entries rather than duplicates.
            myElectricityRates.Clear()
            myElectricityMarketPrices.Clear()
            ' Steps through the underlying values of DemandPeriodEnum from ON_PEAK to OFF_PEAK
            ' inclusive, adding a net-metering rate for each.
            For pd As DemandPeriodEnum = DemandPeriodEnum.ON_PEAK To DemandPeriodEnum.OFF_PEAK
                ' StringID joins "Net Metering " with the period's display value for "Name". Hours
                ' and months are built by casting the integers 1, 24, 1 and 12, so the span
                ' follows the enums' underlying numbering.
                myElectricityRates.Add(New ElectricityRate(Me) With {.StringID = "Net Metering " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of DemandPeriodEnum)(pd, "Name"),
                                                                     .StartHour = CType(1, HourEnum),
                                                                     .EndHour = CType(24, HourEnum),
                                                                     .StartMonth = CType(1, MonthEnum),
                                                                     .EndMonth = CType(12, MonthEnum),
                                                                       .DemandPeriod = pd,
                                                                     .Rate = SimplePurchasePrice})
            Next
            ' Steps through DayTypeEnum values from Sunday to Saturday inclusive, adding a sale
            ' price for each day at the same purchase price as the rates.
            For day As DayTypeEnum = DayTypeEnum.Sunday To DayTypeEnum.Saturday
                myElectricityMarketPrices.Add(New ElectricityMarketPrice(Me) With {.StringID = "Sales on " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of DayTypeEnum)(day, "Name"),
                                                                                  .StartHour = CType(1, HourEnum),
                                                                                  .EndHour = CType(24, HourEnum),
                                                                                  .StartMonth = CType(1, MonthEnum),
                                                                                  .EndMonth = CType(12, MonthEnum),
                                                                                  .DayType = day,
                                                                                  .Rate = SimplePurchasePrice})

            Next
        End If
    End Sub

    ''' <summary>
    ''' Has no field of its own; it reads and writes the negation of _useNetMetering. For example,
    ''' setting it to True while _useNetMetering is True runs UseNetMetering(pack) = False. The
    ''' change is then recorded and announced under the net-metering tag, events and property name.
    ''' </summary>
    Public Property UseTimeOfUseRates() As Boolean
        Get
            Return Not _useNetMetering
        End Get
        Set(ByVal value As Boolean)
            UseNetMetering(New UndoPack("")) = Not value
        End Set
    End Property

    ''' <summary>
    ''' Passes the caller's pack through with the value inverted, so a time-of-use change can join a
    ''' larger undo group.
    ''' </summary>
    Public WriteOnly Property UseTimeOfUseRates(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            UseNetMetering(undos) = Not value
        End Set
    End Property


    ''' <summary>
    ''' Backing flag for both UseNetMetering and the inverse UseTimeOfUseRates; the setter forwards
    ''' with a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property UseNetMetering() As Boolean
        Get
            Return _useNetMetering
        End Get
        Set(value As Boolean)
            UseNetMetering(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter; assignments to UseTimeOfUseRates also arrive here, with the value
    ''' inverted.
    ''' </summary>
    Public WriteOnly Property UseNetMetering(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Only a real flip of the flag reaches the undo manager.
            If value <> _useNetMetering Then
                ' Nothing in this setter rebuilds the rate or sale-price lists; they change only
                ' when ManageElectricityMarketPrices is invoked.
                UndoManager.ExecuteUndoablePropertyChange(Me, USE_NET_METERING_TAG,
                                                         _useNetMetering, value,
                                                         ChangingUseNetMeteringEvent,
                                                         AfterChangingUseNetMeteringEvent,
                                                         ChangedUseNetMeteringEvent,
                                                         ChangeUseNetMeteringCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         USENETMETERING_PROP,
                                                         "Use Net Metering",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "use net metering",
                                                             Me,
                                                             UseNetMetering,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flag backed by _excessSalePriceDiffers; plain assignment wraps a new UndoPack.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property ExcessSalePriceIsDifferent() As Boolean
        Get
            Return _excessSalePriceDiffers
        End Get
        Set(value As Boolean)
            ExcessSalePriceIsDifferent(New UndoPack("")) = value
        End Set
    End Property
    ''' <summary>
    ''' Pack-taking setter for the flag, recorded under EXCESS_SALE_PRICE_DIFFERS_TAG.
    ''' </summary>
    Public WriteOnly Property ExcessSalePriceIsDifferent(undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' An unchanged flag raises no events.
            If value <> _excessSalePriceDiffers Then
                UndoManager.ExecuteUndoablePropertyChange(Me, EXCESS_SALE_PRICE_DIFFERS_TAG,
                                                         _excessSalePriceDiffers, value,
                                                         ChangingExcessSalePriceIsDifferentEvent,
                                                         AfterChangingExcessSalePriceIsDifferentEvent,
                                                         ChangedExcessSalePriceIsDifferentEvent,
                                                         ChangeExcessSalePriceIsDifferentCanceledEvent,
                                                         Sub(s) RaisePropertyChanged(s),
                                                         EXCESSSALEPRICEISDIFFERENT_PROP,
                                                         "Excess Sales Price is Different",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(
                                                             "excess sales price is different",
                                                             Me,
                                                             ExcessSalePriceIsDifferent,
                                                             value),
                                                         undos, Nothing,
                                                         True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Derived from ConstrainSales on every read. It has no field, tag or events of its own, so
    ''' nothing in this property announces its change.
    ''' </summary>
    Public ReadOnly Property SalesNotConstrained() As Boolean
        Get
            Return Not ConstrainSales
        End Get
    End Property

#End Region

#Region " Constrain Sales"

    ''' <summary>
    ''' The getter returns _constrainSales, and the setter forwards to ConstrainSales with a new
    ''' UndoPack, like the other settings.
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property ConstrainSales() As Boolean
        Get
            Return _constrainSales
        End Get
        Set(value As Boolean)
            ConstrainSales(New UndoPack("")) = value
        End Set
    End Property

#End Region

End Class
