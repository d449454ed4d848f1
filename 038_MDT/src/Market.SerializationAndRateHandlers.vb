' Saves and restores a Market's fees, emission rates, pricing flags and its five child
' collections, and lets the entity framework resolve and then check references held by those
' children. The Changing handlers check each proposed fee or rate with its Test function and
' cancel the change when that check reports errors. The Reset methods write the same fields
' directly and bypass those checks. For electricity rates, demand rates and natural gas prices,
' the list events are passed on as Market events. Adding checks for a unique name and builds a
' context only when someone listens, a completed add or remove records an undo pack and raises
' property change, and each member's rename check is attached while the member is in the list.
Imports System.Drawing

Imports Common
Imports Common.Util
Imports Common.Logging
Imports Common.Entities
Imports Common.Identified
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Serialization

Partial Public Class Market
  Inherits MSCEntity

#Region " Serialization "

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Writes the base entity's data first, then eight doubles, the net-metering and excess-sale
  ''' settings, the sales constraint flag and the five collections. Deserialize reads these same
  ''' tags, so any field added here must be added there under the same tag and type.
  ''' </summary>
  Public Overloads Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    ' errLog is reassigned from the base call, so any log the base creates or fills is carried
    ' through the writes below and returned.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    Call into.AddDouble(CARBON_EMM_RATE_TAG, _carbonEmissionRate)
    Call into.AddDouble(NG_CARBON_EMM_RATE_TAG, _ngCarbonEmissionRate)
    Call into.AddDouble(MON_ELEC_FEE_TAG, _monthlyElectricFee)
    Call into.AddDouble(MON_NG_BASIC_FEE_TAG, _monthlyNGBasicFee)
    Call into.AddDouble(MON_NG_DIESEL_FEE_TAG, _monthlyNGDieselFee)
    Call into.AddDouble(CONTRACT_DEM_CHRG_TAG, _contractDemandCharge)
    Call into.AddDouble(STDBY_CHRG_TAG, _standbyCharge)
    Call into.AddDouble(CARB_TAX_TAG, _carbonTax)

    Call into.AddBoolean(USE_NET_METERING_TAG, _useNetMetering)
    Call into.AddBoolean(EXCESS_SALE_PRICE_DIFFERS_TAG, _excessSalePriceDiffers)
    Call into.AddDouble(EXCESS_SALE_PRICE_TAG, _excessSalePrice)
    Call into.AddDouble(SIMPLE_PURCHASE_PRICE_TAG, _simplePurchaseSalePrice)

    Call into.AddBoolean(CONSTRAIN_SALES_TAG, _constrainSales)

    ' Each collection is written by its own element type. MonthlyDemandRate entries are never
    ' written, so on load they come only from archives that already contain them.
    Call Common.Entities.UtilFuncs.SerializeEntities(Of ElectricityRate)(into, myElectricityRates, typeTag, errLog)
    Call Common.Entities.UtilFuncs.SerializeEntities(Of DemandRate)(into, myDemandRates, typeTag, errLog)
    Call Common.Entities.UtilFuncs.SerializeEntities(Of NaturalGasPrice)(into, myNaturalGasPrices, typeTag, errLog)
    Call Common.Entities.UtilFuncs.SerializeEntities(Of ElectricityMarketPrice)(into, myElectricityMarketPrices, typeTag, errLog)
    Call Common.Entities.UtilFuncs.SerializeEntities(Of FuelType)(into, myFuelTypes, typeTag, errLog)

    Return errLog
  End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Function doesn't return a value on all code paths

  ''' <summary>
  ''' Reads the base data, then each scalar by its tag, passing 0.0 or False as the default value
  ''' with errLog and this market's StringID. Then it fills the collections and turns any
  ''' MonthlyDemandRate entries into DemandRates when no DemandRates were read.
  ''' </summary>
  Public Overloads Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    _carbonEmissionRate = ExtractDouble(from, CARBON_EMM_RATE_TAG, 0.0, errLog, StringID)
    _ngCarbonEmissionRate = ExtractDouble(from, NG_CARBON_EMM_RATE_TAG, 0.0, errLog, StringID)
    _monthlyElectricFee = ExtractDouble(from, MON_ELEC_FEE_TAG, 0.0, errLog, StringID)
    _monthlyNGBasicFee = ExtractDouble(from, MON_NG_BASIC_FEE_TAG, 0.0, errLog, StringID)
    _monthlyNGDieselFee = ExtractDouble(from, MON_NG_DIESEL_FEE_TAG, 0.0, errLog, StringID)
    _contractDemandCharge = ExtractDouble(from, CONTRACT_DEM_CHRG_TAG, 0.0, errLog, StringID)
    _standbyCharge = ExtractDouble(from, STDBY_CHRG_TAG, 0.0, errLog, StringID)
    _carbonTax = ExtractDouble(from, CARB_TAX_TAG, 0.0, errLog, StringID)

    _useNetMetering = ExtractBoolean(from, USE_NET_METERING_TAG, False, errLog, StringID)
    _excessSalePriceDiffers = ExtractBoolean(from, EXCESS_SALE_PRICE_DIFFERS_TAG, False, errLog, StringID)
    _excessSalePrice = ExtractDouble(from, EXCESS_SALE_PRICE_TAG, 0.0, errLog, StringID)
    _simplePurchaseSalePrice = ExtractDouble(from, SIMPLE_PURCHASE_PRICE_TAG, 0.0, errLog, StringID)

    _constrainSales = ExtractBoolean(from, CONSTRAIN_SALES_TAG, False, errLog, StringID)

    ' The extra argument array {Me} matches the child constructors that take the owning market, as
    ' New DemandRate(Me) does below, so each loaded child is tied to this Market.
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of ElectricityRate)(
      typeTag, from, errLog, myElectricityRates,
      False, New Object() {Me})
    ' A temporary list, not kept on the Market, that holds MonthlyDemandRate entries only so they
    ' can be converted below.
    Dim mdrs As New UIDObservableKeyedBindingListWithUndo(Of MonthlyDemandRate)
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of MonthlyDemandRate)(
      typeTag, from, errLog, mdrs,
      False, New Object() {Me})
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of DemandRate)(
      typeTag, from, errLog, myDemandRates,
      False, New Object() {Me})
    ' Conversion happens only when the archive gave no DemandRate entries and at least one
    ' MonthlyDemandRate. For example, 0 DemandRates and 2 monthly entries give 2 new DemandRates.
    ' If both kinds were read, the monthly entries are dropped without being converted.
    If myDemandRates.Count = 0 AndAlso mdrs.Count > 0 Then
      For Each mdr In mdrs
        ' Each converted entry keeps its name, month range and demand type, takes its Rate as
        ' MonthlyRate, and has DailyRate set to 0.0 because the monthly entry has no daily value.
        Dim dr As New DemandRate(Me)
        dr.StringID = mdr.StringID
        dr.StartMonth = mdr.StartMonth
        dr.EndMonth = mdr.EndMonth
        dr.DemandType = mdr.DemandType
        dr.MonthlyRate = mdr.Rate
        dr.DailyRate = 0.0
        ' Adding through the list runs the myDemandRates AddingItem and AddedItem handlers below.
        ' A StringID repeated among the monthly entries is therefore refused by the uniqueness
        ' check, and each accepted rate gets its rename check attached.
        myDemandRates.Add(dr)
      Next
    End If
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of NaturalGasPrice)(
      typeTag, from, errLog, myNaturalGasPrices,
      False, New Object() {Me})
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of ElectricityMarketPrice)(
      typeTag, from, errLog, myElectricityMarketPrices,
      False, New Object() {Me})
    Call Common.Entities.UtilFuncs.DeserializeEntities(Of FuelType)(
      typeTag, from, errLog, myFuelTypes,
      False, New Object() {Me})
    Return errLog
  End Function

  ''' <summary>
  ''' Resolves the base references first, then those in all five child collections, each passed as a
  ''' sequence of IEntity.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    Call Entities.UtilFuncs.ResolveAllReferences(
      CType(myElectricityRates, IEnumerable(Of IEntity)),
      CType(myDemandRates, IEnumerable(Of IEntity)),
      CType(myNaturalGasPrices, IEnumerable(Of IEntity)),
      CType(myElectricityMarketPrices, IEnumerable(Of IEntity)),
      CType(myFuelTypes, IEnumerable(Of IEntity))
    )
  End Sub

  ''' <summary>
  ''' Checks the same five collections that ResolveAllReferences walks, adding any problem to the
  ''' log it returns. It assumes resolution has already run.
  ''' </summary>
  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    Call Entities.UtilFuncs.VerifyAllReferencesResolved(errLog,
      CType(myElectricityRates, IEnumerable(Of IEntity)),
      CType(myDemandRates, IEnumerable(Of IEntity)),
      CType(myNaturalGasPrices, IEnumerable(Of IEntity)),
      CType(myElectricityMarketPrices, IEnumerable(Of IEntity)),
      CType(myFuelTypes, IEnumerable(Of IEntity))
    )

    Return errLog
  End Function

#End Region

  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetCarbonEmissionRate(ByVal toVal As Double)
    ' Assigns the field directly, so no ChangingCarbonEmissionRate event fires and
    ' TestCarbonEmissionRate is not applied. The other Reset methods below behave the same way for
    ' their fields.
    _carbonEmissionRate = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetNGCarbonEmissionRate(ByVal toVal As Double)
    _ngCarbonEmissionRate = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetMonthlyElectricFee(ByVal toVal As Double)
    _monthlyElectricFee = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetMonthlyNGBasicFee(ByVal toVal As Double)
    _monthlyNGBasicFee = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetMonthlyNGDieselFee(ByVal toVal As Double)
    _monthlyNGDieselFee = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetContractDemandCharge(ByVal toVal As Double)
    _contractDemandCharge = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetStandbyCharge(ByVal toVal As Double)
    _standbyCharge = toVal
  End Sub
  ' CAN'T BE READONLY, needed on construction
  Protected Sub ResetCarbonTax(ByVal toVal As Double)
    ' Like the other Reset methods, this skips the ChangingCarbonTax handler, so a value that
    ' TestCarbonTax would reject can still be stored.
    _carbonTax = toVal
  End Sub

  ''' <summary>
  ''' Tests the proposed value with Nothing as the second argument. CancelIfErrors cancels the
  ''' change when the test result contains errors, so the old value stays.
  ''' </summary>
  Private Sub me_ChangingCarbonEmissionRate(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingCarbonEmissionRate
    args.CancelIfErrors(TestCarbonEmissionRate(args.NewValue, Nothing))
  End Sub

  ''' <summary>
  ''' Guards the natural gas emission rate in the same way, through TestNGCarbonEmissionRate.
  ''' </summary>
  Private Sub me_ChangingMNGCarbonEmissionRate(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingNGCarbonEmissionRate
    args.CancelIfErrors(TestNGCarbonEmissionRate(args.NewValue, Nothing))
  End Sub
  ''' <summary>
  ''' Each handler from here on pairs one Changing event with the Test function for the same field,
  ''' so changing the rule for a field means changing its Test function.
  ''' </summary>
  Private Sub me_ChangingMonthlyElectricFee(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMonthlyElectricFee
    args.CancelIfErrors(TestMonthlyElectricFee(args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingMonthlyNGBasicFee(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMonthlyNGBasicFee
    args.CancelIfErrors(TestMonthlyNGBasicFee(args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingMonthlyNGDieselFee(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMonthlyNGDieselFee
    args.CancelIfErrors(TestMonthlyNGDieselFee(args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingContractDemandCharge(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingContractDemandCharge
    args.CancelIfErrors(TestContractDemandCharge(args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingStandbyCharge(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingStandbyCharge
    args.CancelIfErrors(TestStandbyCharge(args.NewValue, Nothing))
  End Sub

  Private Sub me_ChangingCarbonTax(sender As Market, args As Events.ModifyingValueEventArgs(Of Double)) Handles Me.ChangingCarbonTax
    args.CancelIfErrors(TestCarbonTax(args.NewValue, Nothing))
  End Sub


#Region "Electricity Rate Edit"

  ' Electricity Rates
  Private Sub electricityRate_ChangingStringID(ByVal who As IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String))
    ' Passes a rename to the shared helper with this market, the electricity rate list and the
    ' type name, so a new name can be checked against the other entries. It is attached only while
    ' the item is in the list.
    UtilFuncs.entity_ChangingStringID(Of Guid, ElectricityRate)(CType(who, ElectricityRate), Me, Me.myElectricityRates, "ElectricityRate", args)
  End Sub
  Private Sub myElectricityRates_AddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ElectricityRate)) Handles myElectricityRates.AddingItem
    ' Checks the candidate's StringID against the current list and cancels with an error-level
    ' reason when the name is already used.
    If Not Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, Me.myElectricityRates) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the market.", LogCategories.Error)
    End If

    ' The hidden event field is Nothing when nothing is subscribed, so the addition context is
    ' built only when a listener exists. The event is still raised after a uniqueness
    ' cancellation, and the args show that cancellation.
    If AddingElectricityRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args)
      RaiseEvent AddingElectricityRate(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' Passed on without a listener check, because RaiseEvent does nothing when there are no
  ''' subscribers.
  ''' </summary>
  Private Sub myElectricityRates_AfterAddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ElectricityRate)) Handles myElectricityRates.AfterAddingItem
    RaiseEvent AfterAddingElectricityRate(Me, args)
  End Sub

  Private Sub myElectricityRates_AddedItem(sender As Object, args As Events.ModifiedListEventArgs(Of ElectricityRate)) Handles myElectricityRates.AddedItem
    ' Subscribed here and unsubscribed in RemovedItem, so only current members have their renames
    ' checked against this list.
    AddHandler args.Item.ChangingStringID, AddressOf electricityRate_ChangingStringID

    ' Property change is raised after the list has changed so that bound views refresh
    ' ElectricityRates.
    Call MyBase.RaisePropertyChanged("ElectricityRates")

    ' Builds an undo pack for the insert. AddedElectricityRate is raised only when a pack comes
    ' back, so its subscribers always receive one.
    Dim addElectricityRate As IUndoPack = Entities.UtilFuncs.CreateUndoableListInsert(Of ElectricityRate)(myElectricityRates, AddedElectricityRateEvent, args, Me, "")
    If addElectricityRate IsNot Nothing Then RaiseEvent AddedElectricityRate(Me, New Events.ModifiedListWithUndoEventArgs(Of ElectricityRate)(args, addElectricityRate))
  End Sub

  Private Sub myElectricityRates_AddItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of ElectricityRate)) Handles myElectricityRates.AddItemCanceled
    RaiseEvent AddElectricityRateCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' As with adding, the removal context is built only when RemovingElectricityRate has
  ''' subscribers.
  ''' </summary>
  Private Sub myElectricityRates_RemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ElectricityRate)) Handles myElectricityRates.RemovingItem
    If RemovingElectricityRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, args)
      RaiseEvent RemovingElectricityRate(Me, args)
    End If
  End Sub

  Private Sub myElectricityRates_AfterRemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of ElectricityRate)) Handles myElectricityRates.AfterRemovingItem
    RaiseEvent AfterRemovingElectricityRate(Me, args)
  End Sub

  Private Sub myElectricityRates_RemovedItem(sender As Object, args As Events.ModifiedListEventArgs(Of ElectricityRate)) Handles myElectricityRates.RemovedItem
    ' Detaching here stops a removed rate's later renames from being checked against a list it no
    ' longer belongs to.
    RemoveHandler args.Item.ChangingStringID, AddressOf electricityRate_ChangingStringID

    Call MyBase.RaisePropertyChanged("ElectricityRates")

    ' Uses the checked remove variant and raises RemovedElectricityRate only when it returns an
    ' undo pack.
    Dim removeElectricityRate As IUndoPack = Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ElectricityRate)(myElectricityRates, RemovedElectricityRateEvent, args, Me, "")
    If removeElectricityRate IsNot Nothing Then RaiseEvent RemovedElectricityRate(Me, New Events.ModifiedListWithUndoEventArgs(Of ElectricityRate)(args, removeElectricityRate))
  End Sub

  Private Sub myElectricityRates_RemoveItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of ElectricityRate)) Handles myElectricityRates.RemoveItemCanceled
    RaiseEvent RemoveElectricityRateCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' The move context is built only when MovingElectricityRate has listeners, which matches the
  ''' adding and removing handlers.
  ''' </summary>
  Private Sub myElectricityRates_MovingItem(sender As Object, args As Databinding.MovingListItemEventArgs(Of ElectricityRate)) Handles myElectricityRates.MovingItem
    If MovingElectricityRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of ElectricityRate)(Me, args)
      RaiseEvent MovingElectricityRate(Me, args)
    End If
  End Sub

  Private Sub myElectricityRates_AfterMovingItem(sender As Object, args As Databinding.MovingListItemEventArgs(Of ElectricityRate)) Handles myElectricityRates.AfterMovingItem
    RaiseEvent AfterMovingElectricityRate(Me, args)
  End Sub

  ''' <summary>
  ''' Property change is raised for every move. The undo for a move is built only when
  ''' MovedElectricityRate has listeners, unlike adds and removes, where the pack is requested every
  ''' time.
  ''' </summary>
  Private Sub myElectricityRates_MovedItem(sender As Object, args As Databinding.MovedListItemEventArgs(Of ElectricityRate)) Handles myElectricityRates.MovedItem
    Call MyBase.RaisePropertyChanged("ElectricityRates")

    If MovedElectricityRateEvent IsNot Nothing Then
      Dim moveElectricityRate As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ElectricityRate)(Me, myElectricityRates, args)
      RaiseEvent MovedElectricityRate(Me, New Databinding.MovedListItemWithUndoEventArgs(Of ElectricityRate)(args, moveElectricityRate))
    End If
  End Sub

  ''' <summary>
  ''' A cancelled move is passed on without changing anything, so the list order stays as it was.
  ''' </summary>
  Private Sub myElectricityRates_MoveItemCanceled(sender As Object, args As Databinding.MoveListItemCanceledEventArgs(Of ElectricityRate)) Handles myElectricityRates.MoveItemCanceled
    RaiseEvent MoveElectricityRateCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Supplies new rows for the list. The default name comes from the text "Electricity Rate", a
  ''' starting number 1 and the current list, so it is chosen with the existing names in view.
  ''' </summary>
  Private Sub myElectricityRates_CreateNewItem(ByVal forList As Object, ByRef item As ElectricityRate) Handles myElectricityRates.CreateNewItem
    item = New ElectricityRate(Me, Identified.UtilFuncs.GenerateTempName(Of ElectricityRate)("Electricity Rate", 1, Me.myElectricityRates, False, False))
  End Sub

#End Region '/Electricity Rate Edit

#Region "Demand Rate Edit"

  ' Demand Rates
  Private Sub demandRate_ChangingStringID(ByVal who As IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String))
    ' Works like the electricity rate rename check, but against myDemandRates, and it also guards
    ' the DemandRates created by converting monthly entries in Deserialize.
    UtilFuncs.entity_ChangingStringID(Of Guid, DemandRate)(CType(who, DemandRate), Me, Me.myDemandRates, "DemandRate", args)
  End Sub
  Private Sub myDemandRates_AddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of DemandRate)) Handles myDemandRates.AddingItem
    ' This same check refuses a converted monthly demand rate whose StringID repeats an earlier
    ' one.
    If Not Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, Me.myDemandRates) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the market.", LogCategories.Error)
    End If

    ' The context is built only when AddingDemandRate has subscribers.
    If AddingDemandRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args)
      RaiseEvent AddingDemandRate(Me, args)
    End If
  End Sub

  Private Sub myDemandRates_AfterAddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of DemandRate)) Handles myDemandRates.AfterAddingItem
    RaiseEvent AfterAddingDemandRate(Me, args)
  End Sub

  Private Sub myDemandRates_AddedItem(sender As Object, args As Events.ModifiedListEventArgs(Of DemandRate)) Handles myDemandRates.AddedItem
    ' Hooks the rename check when a demand rate is added, which includes each one added during
    ' Deserialize.
    AddHandler args.Item.ChangingStringID, AddressOf demandRate_ChangingStringID

    Call MyBase.RaisePropertyChanged("DemandRates")

    ' AddedDemandRate is raised only when the insert produces an undo pack.
    Dim addDemandRate As IUndoPack = Entities.UtilFuncs.CreateUndoableListInsert(Of DemandRate)(myDemandRates, AddedDemandRateEvent, args, Me, "")
    If addDemandRate IsNot Nothing Then RaiseEvent AddedDemandRate(Me, New Events.ModifiedListWithUndoEventArgs(Of DemandRate)(args, addDemandRate))
  End Sub

  Private Sub myDemandRates_AddItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of DemandRate)) Handles myDemandRates.AddItemCanceled
    RaiseEvent AddDemandRateCanceled(Me, args)
  End Sub

  Private Sub myDemandRates_RemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of DemandRate)) Handles myDemandRates.RemovingItem
    ' The removal context is built only when RemovingDemandRate is subscribed.
    If RemovingDemandRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, args)
      RaiseEvent RemovingDemandRate(Me, args)
    End If
  End Sub

  Private Sub myDemandRates_AfterRemovingItem(sender As Object, args As Events.ModifyingListEventArgs(Of DemandRate)) Handles myDemandRates.AfterRemovingItem
    RaiseEvent AfterRemovingDemandRate(Me, args)
  End Sub

  Private Sub myDemandRates_RemovedItem(sender As Object, args As Events.ModifiedListEventArgs(Of DemandRate)) Handles myDemandRates.RemovedItem
    ' Unhooks the rename check so a removed demand rate is no longer tied to this list.
    RemoveHandler args.Item.ChangingStringID, AddressOf demandRate_ChangingStringID

    Call MyBase.RaisePropertyChanged("DemandRates")

    ' Uses the checked remove variant, and RemovedDemandRate is raised only when an undo pack is
    ' returned.
    Dim removeDemandRate As IUndoPack = Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of DemandRate)(myDemandRates, RemovedDemandRateEvent, args, Me, "")
    If removeDemandRate IsNot Nothing Then RaiseEvent RemovedDemandRate(Me, New Events.ModifiedListWithUndoEventArgs(Of DemandRate)(args, removeDemandRate))
  End Sub

  Private Sub myDemandRates_RemoveItemCanceled(sender As Object, args As Events.ModifyListCanceledEventArgs(Of DemandRate)) Handles myDemandRates.RemoveItemCanceled
    RaiseEvent RemoveDemandRateCanceled(Me, args)
  End Sub

  Private Sub myDemandRates_MovingItem(sender As Object, args As Databinding.MovingListItemEventArgs(Of DemandRate)) Handles myDemandRates.MovingItem
    ' The move context is built only when someone listens for MovingDemandRate.
    If MovingDemandRateEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of DemandRate)(Me, args)
      RaiseEvent MovingDemandRate(Me, args)
    End If
  End Sub

  Private Sub myDemandRates_AfterMovingItem(sender As Object, args As Databinding.MovingListItemEventArgs(Of DemandRate)) Handles myDemandRates.AfterMovingItem
    RaiseEvent AfterMovingDemandRate(Me, args)
  End Sub

  Private Sub myDemandRates_MovedItem(sender As Object, args As Databinding.MovedListItemEventArgs(Of DemandRate)) Handles myDemandRates.MovedItem
    Call MyBase.RaisePropertyChanged("DemandRates")

    ' Property change has already been raised, and the undo pack is built only when
    ' MovedDemandRate has listeners.
    If MovedDemandRateEvent IsNot Nothing Then
      Dim moveDemandRate As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of DemandRate)(Me, myDemandRates, args)
      RaiseEvent MovedDemandRate(Me, New Databinding.MovedListItemWithUndoEventArgs(Of DemandRate)(args, moveDemandRate))
    End If
  End Sub

  Private Sub myDemandRates_MoveItemCanceled(sender As Object, args As Databinding.MoveListItemCanceledEventArgs(Of DemandRate)) Handles myDemandRates.MoveItemCanceled
    RaiseEvent MoveDemandRateCanceled(Me, args)
  End Sub

  Private Sub myDemandRates_CreateNewItem(ByVal forList As Object, ByRef item As DemandRate) Handles myDemandRates.CreateNewItem
    ' The default name starts from "Demand Rate" and number 1 and is chosen with the existing
    ' demand rates in view.
    item = New DemandRate(Me, Identified.UtilFuncs.GenerateTempName(Of DemandRate)("Demand Rate", 1, Me.myDemandRates, False, False))
  End Sub

#End Region '/Demand Rate Edit

#Region "Natural Gas Price Edit"

  ' Natural Gas Prices
  Private Sub naturalGasPrice_ChangingStringID(ByVal who As IStringIdentified, ByVal args As Events.ModifyingValueEventArgs(Of String))
    ' Passes the rename to the shared helper with myNaturalGasPrices and the type name
    ' "NaturalGasPrice" to check the new name.
    UtilFuncs.entity_ChangingStringID(Of Guid, NaturalGasPrice)(CType(who, NaturalGasPrice), Me, Me.myNaturalGasPrices, "NaturalGasPrice", args)
  End Sub
  Private Sub myNaturalGasPrices_AddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AddingItem
    ' Refuses a natural gas price whose name is already in the list, with an error-level reason.
    If Not Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, Me.myNaturalGasPrices) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the market.", LogCategories.Error)
    End If

    ' The context is built only when AddingNaturalGasPrice has subscribers.
    If AddingNaturalGasPriceEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, args)
      RaiseEvent AddingNaturalGasPrice(Me, args)
    End If
  End Sub

  Private Sub myNaturalGasPrices_AfterAddingItem(sender As Object, args As Events.ModifyingListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AfterAddingItem
    RaiseEvent AfterAddingNaturalGasPrice(Me, args)
  End Sub

  Private Sub myNaturalGasPrices_AddedItem(sender As Object, args As Events.ModifiedListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AddedItem
    ' The rename check is attached here. For natural gas prices this part of the class has no
    ' matching removal handler, so the handler is never detached.
    AddHandler args.Item.ChangingStringID, AddressOf naturalGasPrice_ChangingStringID

    Call MyBase.RaisePropertyChanged("NaturalGasPrices")

    ' AddedNaturalGasPrice is raised only when an undo pack is returned for the insert.
    Dim addNaturalGasPrice As IUndoPack = Entities.UtilFuncs.CreateUndoableListInsert(Of NaturalGasPrice)(myNaturalGasPrices, AddedNaturalGasPriceEvent, args, Me, "")
    If addNaturalGasPrice IsNot Nothing Then RaiseEvent AddedNaturalGasPrice(Me, New Events.ModifiedListWithUndoEventArgs(Of NaturalGasPrice)(args, addNaturalGasPrice))
  End Sub

#End Region '/Natural Gas Price Edit

End Class
