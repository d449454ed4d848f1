Option Strict On

Imports Common
Imports Common.Undoing

Partial Public Class Market
    Inherits MSCEntity

#Region "Properties"

#Region "Backing Store"

#End Region 'Backing Store

#Region "Dictionary Properties"

    ''' <summary>
    ''' Gets the list of electricity rates in this market, where each one is keyed by its GUID.
    ''' </summary>
    Public ReadOnly Property ElectricityRates As Databinding.IKeyedCollectionWithUndo(Of Guid, ElectricityRate)
        Get
            ' Returns the stored collection itself, not a copy, so edits through it change this
            ' market.
            Return myElectricityRates
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of demand rates in this market, where each one is keyed by its GUID.
    ''' </summary>
    Public ReadOnly Property DemandRates As Databinding.IKeyedCollectionWithUndo(Of Guid, DemandRate)
        Get
            ' Returns the stored collection itself, not a copy.
            Return myDemandRates
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of natural gas price records in this market, where each one is keyed by its GUID.
    ''' </summary>
    Public ReadOnly Property NaturalGasPrices As Databinding.IKeyedCollectionWithUndo(Of Guid, NaturalGasPrice)
        Get
            ' Returns the stored collection itself, not a copy.
            Return myNaturalGasPrices
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of electricity Market Price prices in this market, where each one is keyed by its GUID.
    ''' </summary>
    Public ReadOnly Property ElectricityMarketPrices As Databinding.IKeyedCollectionWithUndo(Of Guid, ElectricityMarketPrice)
        Get
            ' Returns the stored collection itself, not a copy.
            Return myElectricityMarketPrices
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of fuel types in this market, where each one is keyed by its GUID.
    ''' </summary>
    Public ReadOnly Property FuelTypes As Databinding.IKeyedCollectionWithUndo(Of Guid, FuelType)
        Get
            ' Returns the stored collection itself, not a copy.
            Return myFuelTypes
        End Get
    End Property

#End Region 'Dictionary Properties

    ''' <summary> Gets or sets the excess sale price. </summary>
    <Events.EventAffiliatedValue>
    Public Property ExcessSalePrice As Double
        Get
            Return Me._excessSalePrice
        End Get
        Set(value As Double)
            ' Each plain assignment is recorded in a new pack of its own. To put several edits
            ' into one caller-supplied pack, use the indexed form instead.
            Me.ExcessSalePrice(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary> Sets the excess sale price, recording the change in the given undo pack. </summary>
    Public WriteOnly Property ExcessSalePrice(undos As IUndoPack) As Double
        Set(value As Double)
            ' Assigning the current value returns here, so no events fire and nothing is added to
            ' the undo pack. The comparison is exact: assigning 0.1 + 0.2 over a stored 0.3 still
            ' counts as a change, because the sum is 0.30000000000000004.
            If value = Me._excessSalePrice Then Return

            ' The old value is passed with the new one so the change can be undone. The
            ' description is built before the call runs, so Me.ExcessSalePrice there still reads
            ' the old price.
            UndoManager.ExecuteUndoablePropertyChange(Of Market, Double)(Me,
                                                                         EXCESS_SALE_PRICE_TAG,
                                                                         Me._excessSalePrice,
                                                                         value,
                                                                         ChangingExcessSalePriceEvent,
                                                                         AfterChangingExcessSalePriceEvent,
                                                                         ChangedExcessSalePriceEvent,
                                                                         ChangeExcessSalePriceCanceledEvent,
                                                                         Sub(s) RaisePropertyChanged(s),
                                                                         EXCESSSALEPRICE_PROP,
                                                                         "Excess Sales Price",
                                                                         Entities.UtilFuncs.BuildChangeDescription("excess sales price ", Me, Me.ExcessSalePrice, value),
                                                                         undos,
                                                                         Nothing,
                                                                         True)

        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the simple purchase price.
    ''' </summary>
    <Events.EventAffiliatedValue>
    Public Property SimplePurchasePrice As Double
        Get
            Return Me._simplePurchaseSalePrice
        End Get
        Set(value As Double)
            ' Each plain assignment is recorded in a new pack of its own. Use the indexed form to
            ' share a pack across edits.
            Me.SimplePurchasePrice(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary> Sets the simple purchase price, recording the change in the given undo pack. </summary>
    Public WriteOnly Property SimplePurchasePrice(undos As IUndoPack) As Double
        Set(value As Double)

            ' An unchanged value returns here with no events and no undo record. The comparison is
            ' exact on the Double.
            If value = _simplePurchaseSalePrice Then Return

            ' The description is built before the call, so Me.SimplePurchasePrice there still
            ' reads the old price.
            UndoManager.ExecuteUndoablePropertyChange(Of Market, Double)(Me,
                                                                         SIMPLE_PURCHASE_PRICE_TAG,
                                                                         Me._simplePurchaseSalePrice,
                                                                         value,
                                                                         ChangingSimplePurchasePriceEvent,
                                                                         AfterChangingSimplePurchasePriceEvent,
                                                                         ChangedSimplePurchasePriceEvent,
                                                                         ChangeSimplePurchasePriceCanceledEvent,
                                                                         Sub(s) RaisePropertyChanged(s),
                                                                         SIMPLEPURCHASEPRICE_PROP,
                                                                         "Simple Purchase/Sales Price",
                                                                         Entities.UtilFuncs.BuildChangeDescription("simple purchase/sales price ", Me, Me.SimplePurchasePrice, value),
                                                                         undos,
                                                                         Nothing,
                                                                         True)

        End Set
    End Property

    ''' <summary> Sets whether sales are constrained, recording the change in the given undo pack. </summary>
    Public WriteOnly Property ConstrainSales(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            ' Setting the current flag again returns here with no events and no undo record.
            If value = Me._constrainSales Then Return

            UndoManager.ExecuteUndoablePropertyChange(Of Market, Boolean)(Me,
                                                                          "ConstrainSales",
                                                                          Me._constrainSales,
                                                                          value,
                                                                          ChangingConstrainSalesEvent,
                                                                          AfterChangingConstrainSalesEvent,
                                                                          ChangedConstrainSalesEvent,
                                                                          ChangeConstrainSalesCanceledEvent,
                                                                          Sub(s) RaisePropertyChanged(s),
                                                                          CONSTRAIN_SALES_PROP,
                                                                          CONSTRAIN_SALES_TAG,
                                                                          Entities.UtilFuncs.BuildChangeDescription("constrain sales", Me, Me.ConstrainSales, value),
                                                                          undos,
                                                                          Nothing,
                                                                          True)

        End Set
    End Property

#End Region 'Properties

#Region "Methods"

#Region "Installation"

    ''' <summary>
    ''' Markets cannot be installed directly into an MSC.
    ''' </summary>
    Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)
        ' Always throws, whatever undos holds, and changes nothing before throwing.
        Throw New Exceptions.ApplicationError("Cannot install a market directly into an MSC.")
    End Sub

    ''' <summary>
    ''' Markets cannot be installed directly into a site.
    ''' </summary>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        ' Always throws, whatever undos holds, and changes nothing before throwing.
        Throw New Exceptions.ApplicationError("Cannot install a market directly into a site.")
    End Sub

#End Region 'Installation

#Region "Copy/Merge Methods"

    ''' <summary>
    ''' Creates a copy of this object installed into the specified MSC.
    ''' </summary>
    ''' <param name="forMSC"> The MSC that will hold the copy. </param>
    ''' <param name="copyUID"> True to use the same UID, False to have the clone generate its own UID. </param>
    Public Overrides Function Clone(forMSC As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity
        ' The copy is tied to forMSC. With copyUID False it gets its own UID, so it will not match
        ' this market under operator = or Equals(Object), which include the UID.
        Return New Market(Me, forMSC, copyUID) 'call copy ctor, then let it install itself
    End Function

    ''' <summary>
    ''' Creates a copy of this entity outside of any parents.  Installation into a parent is the responsibility of the caller.
    ''' </summary>
    ''' <param name="copyUID"> True to use the same UID, False to have the clone generate its own UID. </param>
    ''' <returns> The new object. </returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Entities.IEntity
        ' The copy has no parent, so the caller must install it.
        Return New Market(Me, copyUID)
    End Function

#End Region 'Copy/Merge Methods

#Region "Checks"

#Region "Logging"

    ''' <summary>
    ''' Base prototypes are added first, then this class's own.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shared members cannot be overridden, so this shadows the base version and calls it
    ''' explicitly. A derived class must do the same, or the entries registered here and in the base
    ''' will be left out.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As Common.Logging.LogEntryRegistry(Of Integer, String))
        ' Base entries are registered before this class's own.
        MSCEntity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'Logging Info

    ''' <summary>
    ''' Check methods validate the stored value. The matching Test method accepts any candidate, so
    ''' a value can be checked before it is assigned.
    ''' </summary>
    Public Overridable Function CheckCarbonEmissionRate(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestCarbonEmissionRate(Me._carbonEmissionRate, errLog)
    End Function

    ''' <summary>
    ''' Returns the log it was given, or a new one when errLog is Nothing. This lets several checks
    ''' be chained onto one log.
    ''' </summary>
    Public Overridable Function TestCarbonEmissionRate(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Zero passes, and only strictly negative values are logged. NaN also passes, because any
        ' comparison with NaN is false.
        If potential < 0 Then
            ' Entry 0 is this check's key in LOGENTMGR. The checks in this class use 0 through 10,
            ' one number each, so a new check needs an unused number. The MSC's name is only read
            ' when the value is negative.
            LOGENTMGR.AddEntryIf(ERRS.CARBONEMISSIONRATE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckNGCarbonEmissionRate(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestNGCarbonEmissionRate(Me._ngCarbonEmissionRate, errLog)
    End Function

    Public Overridable Function TestNGCarbonEmissionRate(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule as TestCarbonEmissionRate, logged under entry 1.
            LOGENTMGR.AddEntryIf(ERRS.NGCARBONEMISSIONRATE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckMonthlyElectricFee(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestMonthlyElectricFee(Me._monthlyElectricFee, errLog)
    End Function

    Public Overridable Function TestMonthlyElectricFee(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 2.
            LOGENTMGR.AddEntryIf(ERRS.MONTHLYELECTRICFEE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckMonthlyNGBasicFee(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestMonthlyNGBasicFee(Me._monthlyNGBasicFee, errLog)
    End Function

    Public Overridable Function TestMonthlyNGBasicFee(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 3.
            LOGENTMGR.AddEntryIf(ERRS.MONTHLYNGBASICFEE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckMonthlyNGDieselFee(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestMonthlyNGDieselFee(Me._monthlyNGDieselFee, errLog)
    End Function

    Public Overridable Function TestMonthlyNGDieselFee(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 4.
            LOGENTMGR.AddEntryIf(ERRS.MONTHLYNGDIESELFEE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckContractDemandCharge(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestContractDemandCharge(Me._contractDemandCharge, errLog)
    End Function

    Public Overridable Function TestContractDemandCharge(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 5.
            LOGENTMGR.AddEntryIf(ERRS.CONTRACTDEMANDCHARGE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckStandbyCharge(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestStandbyCharge(Me._standbyCharge, errLog)
    End Function

    Public Overridable Function TestStandbyCharge(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 6.
            LOGENTMGR.AddEntryIf(ERRS.STANDBYCHARGE_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckCarbonTax(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Return TestCarbonTax(Me._carbonTax, errLog)
    End Function

    Public Overridable Function TestCarbonTax(potential As Double, Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        If potential < 0 Then
            ' Same rule, entry 7.
            LOGENTMGR.AddEntryIf(ERRS.CARBONTAX_LT_0, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Checks if this market has electricity rates.
    ''' </summary>
    ''' <param name="errLog">Log to add messages to, or Nothing if one should be created.</param>
    ''' <returns> The log holding any messages. </returns>
    Public Overridable Function CheckHasElectricityRates(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' When ExcessSalePriceIsDifferent is true, an empty electricity rate list is not reported.
        If Me.ExcessSalePriceIsDifferent Then Return errLog

        ' Only an empty collection is reported here. Rates that exist but are unusable are
        ' reported by CheckElectricityRates.
        If Me.myElectricityRates.Count = 0 Then
            LOGENTMGR.AddEntryIf(ERRS.NO_ELEC_RATES, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Checks all electricity rates in this market.
    ''' </summary>
    ''' <param name="errLog">Log to add messages to, or Nothing if one should be created.</param>
    ''' <returns> The log holding any messages. </returns>
    Public Overridable Function CheckElectricityRates(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Every rate is verified even after one fails, so the log collects all of their problems
        ' in one pass.
        For Each item In Me.myElectricityRates
            item.VerifyUsability(errLog)
        Next item
        Return errLog
    End Function

    Public Overridable Function CheckNaturalGasPrices(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Every item is verified in turn, and all of them write into errLog.
        For Each item In Me.myNaturalGasPrices
            item.VerifyUsability(errLog)
        Next item
        Return errLog
    End Function

    Public Overridable Function CheckElectricityMarketPrices(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        For Each item In Me.myElectricityMarketPrices
            item.VerifyUsability(errLog)
        Next item
        Return errLog
    End Function

    Public Overridable Function CheckFuelPrices(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        For Each item In Me.myFuelTypes
            item.VerifyUsability(errLog)
        Next item
        Return errLog
    End Function

    ''' <summary>
    ''' Checks if this market has demand rates.
    ''' </summary>
    ''' <param name="errLog">Log to add messages to, or Nothing if one should be created.</param>
    ''' <returns> The log holding any messages. </returns>
    Public Overridable Function CheckHasDemandRates(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Unlike the electricity rate check, this one has no exemption. An empty demand rate list
        ' is always reported.
        If Me.myDemandRates.Count = 0 Then
            ' Entry 9 is reserved for this check.
            LOGENTMGR.AddEntryIf(ERRS.NO_DEMAND_RATES, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Checks all demand rates in this market.
    ''' </summary>
    ''' <param name="errLog">Log to add messages to, or Nothing if one should be created.</param>
    ''' <returns> The log holding any messages. </returns>
    Public Overridable Function CheckDemandRates(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Every demand rate is verified, and failures do not stop the loop.
        For Each item In Me.myDemandRates
            item.VerifyUsability(errLog)
        Next item
        Return errLog
    End Function

    Public Overridable Function CheckElectricityRateNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        Return Entities.UtilFuncs.CheckNotesForToDos(Me.ElectricityRates, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckDemandRateNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        Return Entities.UtilFuncs.CheckNotesForToDos(Me.DemandRates, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckNaturalGasPriceNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        Return Entities.UtilFuncs.CheckNotesForToDos(Me.NaturalGasPrices, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckElectricityMarketPriceNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        Return Entities.UtilFuncs.CheckNotesForToDos(Me.ElectricityMarketPrices, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckFuelTypeNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        Return Entities.UtilFuncs.CheckNotesForToDos(Me.FuelTypes, toDoLog, ignoreCase)
    End Function

    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
        ' The base check runs first. The log it returns is the one every collection below writes
        ' into.
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

        ' Each collection's notes are scanned with the same ignoreCase setting as the market's
        ' own.
        Me.CheckFuelTypeNotesForToDos(toDoLog, ignoreCase)
        Me.CheckElectricityMarketPriceNotesForToDos(toDoLog, ignoreCase)
        Me.CheckNaturalGasPriceNotesForToDos(toDoLog, ignoreCase)
        Me.CheckDemandRateNotesForToDos(toDoLog, ignoreCase)
        Me.CheckElectricityRateNotesForToDos(toDoLog, ignoreCase)

        Return toDoLog
    End Function

    Public Overridable Function CheckElectricityPrice(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog
    End Function

    Public Overridable Function CheckExcessElectricityPrice(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' This check applies only when net metering is on and a separate excess sale price is set.
        ' If either is off, nothing is logged.
        If Not Me.UseNetMetering OrElse Not Me._excessSalePriceDiffers Then Return errLog
        ' The comparison is exact. An excess price of 0.12 against a simple price of 0.12 is
        ' reported, but 0.12 against 0.1200001 is not.
        If Me._excessSalePrice = Me.SimplePurchasePrice Then
            LOGENTMGR.AddEntryIf(ERRS.EXCESS_SALES_PRICE_EQ_REG, errLog, Me, Driver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                                 Util.UtilFuncs.FirstCharUpper(Me.MicrogridSizingCapability.GetTypeAndIDString))
        End If
        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base checks run first, then the market's own. All checks write to one log and none
        ' stops the rest, so a single call reports every problem found.
        errLog = MyBase.VerifyUsability(errLog)
        CheckCarbonEmissionRate(errLog)
        CheckNGCarbonEmissionRate(errLog)
        CheckMonthlyElectricFee(errLog)
        CheckMonthlyNGBasicFee(errLog)
        CheckMonthlyNGDieselFee(errLog)
        CheckContractDemandCharge(errLog)
        CheckStandbyCharge(errLog)
        CheckCarbonTax(errLog)
        ' The "has rates" checks only look at emptiness. The item checks next to them verify each
        ' rate itself.
        CheckHasElectricityRates(errLog)
        CheckElectricityRates(errLog)
        CheckDemandRates(errLog)
        CheckHasDemandRates(errLog)
        CheckNaturalGasPrices(errLog)
        CheckElectricityMarketPrices(errLog)
        CheckFuelPrices(errLog)
        CheckElectricityPrice(errLog)
        CheckExcessElectricityPrice(errLog)
        Return errLog
    End Function

#End Region 'Checks

#Region "Comparisons"

    ''' <summary>
    ''' Determines if this object is fully equivalent to the possible other one, including the UID.
    ''' </summary>
    ''' <param name="obj"> The object to compare to this one. </param>
    ''' <returns>
    ''' True if obj is a market whose corresponding properties are identical to this one's.  False if else.
    ''' </returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' The same instance returns True at once. A Nothing or non-Market obj fails the TryCast
        ' and gives False.
        If obj Is Me Then Return True
        Dim otherMarket = TryCast(obj, Market)
        ' Compares through operator =, which includes the UID and compares the collections with no
        ' comparer.
        Return otherMarket IsNot Nothing AndAlso Me = otherMarket
    End Function

    ''' <summary>
    ''' Determines if this object is fully equivalent to the possible other one, modulo the UID.
    ''' </summary>
    ''' <param name="other"> The object to compare to this one. </param>
    ''' <returns>
    ''' True if all corresponding properties of this and other are equal.  False if else.
    ''' </returns>
    Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
        ' The same instance is equal without reading any field.
        If other Is Me Then Return True
        ' Base parts are compared first, with the same idMap. A mismatch there skips every field
        ' below.
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim otherMarket = TryCast(other, Market)
        If otherMarket Is Nothing Then Return False

        ' Doubles are compared exactly, so 0.30000000000000004 and 0.3 differ. The child
        ' collections receive idMap, unlike operator =, which passes no comparer.
        Return otherMarket._carbonEmissionRate = Me._carbonEmissionRate AndAlso
            otherMarket._ngCarbonEmissionRate = Me._ngCarbonEmissionRate AndAlso
            otherMarket._monthlyElectricFee = Me._monthlyElectricFee AndAlso
            otherMarket._monthlyNGBasicFee = Me._monthlyNGBasicFee AndAlso
            otherMarket._monthlyNGDieselFee = Me._monthlyNGDieselFee AndAlso
            otherMarket._contractDemandCharge = Me._contractDemandCharge AndAlso
            otherMarket._standbyCharge = Me._standbyCharge AndAlso
            otherMarket._carbonTax = Me._carbonTax AndAlso
            otherMarket._useNetMetering = Me._useNetMetering AndAlso
            otherMarket._excessSalePriceDiffers = Me._excessSalePriceDiffers AndAlso
            otherMarket._excessSalePrice = Me._excessSalePrice AndAlso
            otherMarket._simplePurchaseSalePrice = Me._simplePurchaseSalePrice AndAlso
            otherMarket._constrainSales = Me._constrainSales AndAlso
            Entities.UtilFuncs.ItemListEquality(Of ElectricityRate, ElectricityRate)(otherMarket.myElectricityRates, Me.myElectricityRates, idMap, True) AndAlso
            Entities.UtilFuncs.ItemListEquality(Of DemandRate, DemandRate)(otherMarket.myDemandRates, Me.myDemandRates, idMap, True) AndAlso
            Entities.UtilFuncs.ItemListEquality(Of NaturalGasPrice, NaturalGasPrice)(otherMarket.myNaturalGasPrices, Me.myNaturalGasPrices, idMap, True) AndAlso
            Entities.UtilFuncs.ItemListEquality(Of ElectricityMarketPrice, ElectricityMarketPrice)(otherMarket.myElectricityMarketPrices, Me.myElectricityMarketPrices, idMap, True) AndAlso
            Entities.UtilFuncs.ItemListEquality(Of FuelType, FuelType)(otherMarket.myFuelTypes, Me.myFuelTypes, idMap, True)
    End Function

    ''' <summary>
    ''' Determines if this object is fully equivalent to the possible other one, modulo GUIDs.
    ''' </summary>
    ''' <param name="other"> The object to compare to this one. </param>
    ''' <returns>
    ''' True if all corresponding properties of this and other are equal.  False if else.
    ''' </returns>
    Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' Base parts are compared first, also without GUIDs.
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim otherMarket = TryCast(other, Market)
        If otherMarket Is Nothing Then Return False

        ' Child items are compared with the NonGUID comparer, so GUIDs are ignored both for the
        ' market and for every item in its collections.
        Return otherMarket._carbonEmissionRate = Me._carbonEmissionRate AndAlso
            otherMarket._ngCarbonEmissionRate = Me._ngCarbonEmissionRate AndAlso
            otherMarket._monthlyElectricFee = Me._monthlyElectricFee AndAlso
            otherMarket._monthlyNGBasicFee = Me._monthlyNGBasicFee AndAlso
            otherMarket._monthlyNGDieselFee = Me._monthlyNGDieselFee AndAlso
            otherMarket._contractDemandCharge = Me._contractDemandCharge AndAlso
            otherMarket._standbyCharge = Me._standbyCharge AndAlso
            otherMarket._carbonTax = Me._carbonTax AndAlso
            otherMarket._useNetMetering = Me._useNetMetering AndAlso
            otherMarket._excessSalePriceDiffers = Me._excessSalePriceDiffers AndAlso
            otherMarket._excessSalePrice = Me._excessSalePrice AndAlso
            otherMarket._simplePurchaseSalePrice = Me._simplePurchaseSalePrice AndAlso
            otherMarket._constrainSales = Me._constrainSales AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of ElectricityRate, ElectricityRate)(otherMarket.myElectricityRates, Me.myElectricityRates, Identified.IUniquelyIdentified.NonGUIDComparer(Of ElectricityRate).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of DemandRate, DemandRate)(otherMarket.myDemandRates, Me.myDemandRates, Identified.IUniquelyIdentified.NonGUIDComparer(Of DemandRate).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of NaturalGasPrice, NaturalGasPrice)(otherMarket.myNaturalGasPrices, Me.myNaturalGasPrices, Identified.IUniquelyIdentified.NonGUIDComparer(Of NaturalGasPrice).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of ElectricityMarketPrice, ElectricityMarketPrice)(otherMarket.myElectricityMarketPrices, Me.myElectricityMarketPrices, Identified.IUniquelyIdentified.NonGUIDComparer(Of ElectricityMarketPrice).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(Of FuelType, FuelType)(otherMarket.myFuelTypes, Me.myFuelTypes, Identified.IUniquelyIdentified.NonGUIDComparer(Of FuelType).INSTANCE)
    End Function

#End Region 'Comparisons

#Region "Comparison Operators"

    ''' <summary>
    ''' Determines if this object is fully equivalent to the possible other one, including the UID.
    ''' </summary>
    ''' <param name="o1"> The object on the left-hand-side. </param>
    ''' <param name="o2"> The object on the right-hand-side. </param>
    ''' <returns>
    ''' True if all corresponding properties of this and other are identical.  False if else.
    ''' </returns>
    Public Shared Operator =(o1 As Market, o2 As Market) As Boolean
        ' Two Nothing references, or the same instance, compare equal here without reading any
        ' field.
        If o1 Is o2 Then Return True
        ' The base Entity comparison runs before any market field is read.
        If CType(o1, Entities.Entity) = CType(o2, Entities.Entity) Then
            ' Reached only when the base parts match. Fields are compared exactly, and the
            ' collections are compared with no comparer.
            Return o1._carbonEmissionRate = o2._carbonEmissionRate AndAlso
                o1._ngCarbonEmissionRate = o2._ngCarbonEmissionRate AndAlso
                o1._monthlyElectricFee = o2._monthlyElectricFee AndAlso
                o1._monthlyNGBasicFee = o2._monthlyNGBasicFee AndAlso
                o1._monthlyNGDieselFee = o2._monthlyNGDieselFee AndAlso
                o1._contractDemandCharge = o2._contractDemandCharge AndAlso
                o1._standbyCharge = o2._standbyCharge AndAlso
                o1._carbonTax = o2._carbonTax AndAlso
                o1._useNetMetering = o2._useNetMetering AndAlso
                o1._excessSalePriceDiffers = o2._excessSalePriceDiffers AndAlso
                o1._excessSalePrice = o2._excessSalePrice AndAlso
                o1._simplePurchaseSalePrice = o2._simplePurchaseSalePrice AndAlso
                o1._constrainSales = o2._constrainSales AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(Of ElectricityRate, ElectricityRate)(o1.myElectricityRates, o2.myElectricityRates, Nothing) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(Of DemandRate, DemandRate)(o1.myDemandRates, o2.myDemandRates, Nothing) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(Of NaturalGasPrice, NaturalGasPrice)(o1.myNaturalGasPrices, o2.myNaturalGasPrices, Nothing) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(Of ElectricityMarketPrice, ElectricityMarketPrice)(o1.myElectricityMarketPrices, o2.myElectricityMarketPrices, Nothing) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(Of FuelType, FuelType)(o1.myFuelTypes, o2.myFuelTypes, Nothing)
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Determines if this object differs from the possible other one, including the UID.
    ''' </summary>
    ''' <param name="o1"> The object on the left-hand-side. </param>
    ''' <param name="o2"> The object on the right-hand-side. </param>
    ''' <returns>
    ''' True if any corresponding properties of this and other differ.  False if else.
    ''' </returns>
    Public Shared Operator <>(o1 As Market, o2 As Market) As Boolean
        ' Defined as the negation of =, so the two operators never disagree.
        Return Not o1 = o2
    End Operator

#End Region 'Comparison Operators

#End Region 'Methods

End Class
