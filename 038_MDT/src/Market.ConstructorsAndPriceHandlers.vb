' Sets up Market's shared metadata and new instances, and re-raises the change notifications of
' its keyed price lists as Market's own events. The shared constructor resolves reflection handles
' for the tagged scalar properties and registers log-message prototypes for three validation
' cases. Instance constructors build five sorted, undoable lists and zero every scalar setting.
' The list handlers follow one pattern per list: "-ing" handlers attach a context and forward only
' when Market has subscribers, and "-ed" handlers hook or unhook the item's rename check, raise
' PropertyChanged and wrap the change in an undo pack. DuplicateAll clones entities into a list
' and records old-to-new GUID mappings in the owner's ID map.
Option Strict On
Option Explicit On
Imports MDT.MicrogridSizingCapabilityTypeName



Imports Common.Databinding
Imports Common.Entities
Imports Common.ErrorLogTools
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Partial Public Class Market
    Inherits MSCEntity

#Region "Constructors"

    ''' <summary>
    ''' Runs once, before Market is first used. Each property is looked up by its tag constant with
    ''' Type.EmptyTypes, so only a non-indexed public property matches. GetProperty returns Nothing
    ''' when no property has that name, so renaming a property without updating its tag leaves the
    ''' matching field Nothing.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR = New LogEntryManager(Of Integer)(GetType(Market), False)
        CARBONEMISSIONRATE_PROP = GetType(Market).GetProperty(CARBON_EMM_RATE_TAG, Type.EmptyTypes)
        NGCARBONEMISSIONRATE_PROP = GetType(Market).GetProperty(NG_CARBON_EMM_RATE_TAG, Type.EmptyTypes)
        MONTHLYELECTRICFEE_PROP = GetType(Market).GetProperty(MON_ELEC_FEE_TAG, Type.EmptyTypes)
        MONTHLYNGBASICFEE_PROP = GetType(Market).GetProperty(MON_NG_BASIC_FEE_TAG, Type.EmptyTypes)
        MONTHLYNGDIESELFEE_PROP = GetType(Market).GetProperty(MON_NG_DIESEL_FEE_TAG, Type.EmptyTypes)
        CONTRACTDEMANDCHARGE_PROP = GetType(Market).GetProperty(CONTRACT_DEM_CHRG_TAG, Type.EmptyTypes)
        STANDBYCHARGE_PROP = GetType(Market).GetProperty(STDBY_CHRG_TAG, Type.EmptyTypes)
        CARBONTAX_PROP = GetType(Market).GetProperty(CARB_TAX_TAG, Type.EmptyTypes)
        USENETMETERING_PROP = GetType(Market).GetProperty(USE_NET_METERING_TAG, Type.EmptyTypes)
        EXCESSSALEPRICEISDIFFERENT_PROP = GetType(Market).GetProperty(EXCESS_SALE_PRICE_DIFFERS_TAG, Type.EmptyTypes)
        EXCESSSALEPRICE_PROP = GetType(Market).GetProperty(EXCESS_SALE_PRICE_TAG, Type.EmptyTypes)
        SIMPLEPURCHASEPRICE_PROP = GetType(Market).GetProperty(SIMPLE_PURCHASE_PRICE_TAG, Type.EmptyTypes)
        ' This lookup uses a literal name instead of a tag constant, so renaming the
        ' ConstrainSales property also means editing this string.
        CONSTRAIN_SALES_PROP = GetType(Market).GetProperty("ConstrainSales", Type.EmptyTypes)

        ' Each prototype is keyed by an ERRS code and holds a category, a message template, an
        ' explanation and a description for each placeholder. Here {0} takes this market's type
        ' and name and {1} takes its owner's. This case is only a Warning because the duplicate
        ' excess price is ignored rather than blocking a solve.
        LOGENTMGR.Prototype(ERRS.EXCESS_SALES_PRICE_EQ_REG) = MakePrototype(LogCategories.Warning,
            "{0} of {1} has an excess sales price that equals the regular sales price.",
            "This is no different than not stipulating that the excess sales price is different from the regular price.  The excess price will be ignored.  If this is the desired input, then this warning can be safely ignored.",
            New String() {"The type and name of this market.", "The type and name of the owner of this market."})
        ' Logged as an Error, unlike the warning above, because the explanation states the solver
        ' cannot run without a demand rate.
        LOGENTMGR.Prototype(ERRS.NO_DEMAND_RATES) = MakePrototype(LogCategories.Error,
            "{0} of {1} must have at least 1 demand rate defined.",
            "Without at least 1 demand rate defined, the solver cannot solve.",
            New String() {"The type and name of this market.", "The type and name of the owner of this market."})
        ' Same shape as the demand-rate prototype, but for an empty set of electricity rates.
        LOGENTMGR.Prototype(ERRS.NO_ELEC_RATES) = MakePrototype(LogCategories.Error,
            "{0} of {1} must have at least 1 electricity rate defined.",
            "Without at least 1 electricity rate defined, the solver cannot solve.",
            New String() {"The type and name of this market.", "The type and name of the owner of this market."})
        ' Called after all three prototypes are registered, with Market as the entity type for
        ' this manager.
        LOGENTMGR.AssertEntityType(GetType(Market))
    End Sub

    ''' <summary>
    ''' The cast gives Nothing a type, so the call binds to the owner-and-name constructor and the
    ''' new market starts with no owner and an empty name.
    ''' </summary>
    Public Sub New()
        Me.New(CType(Nothing, MicrogridSizingCapability), String.Empty)
    End Sub

    ''' <summary>
    ''' Builds a market for the given owner with an empty name.
    ''' </summary>
    Public Sub New(forMSC As MicrogridSizingCapability)
        Me.New(forMSC, String.Empty)
    End Sub

    ''' <summary>
    ''' Does the real set-up for the three constructors above. The list fields carry Handles
    ''' clauses, so assigning a new list here is what connects the private handlers below. Any later
    ''' replacement of a list field moves those handlers to the new list.
    ''' </summary>
    Public Sub New(msc As MicrogridSizingCapability, name As String)
        ' The base constructor receives the owner and name first, so the owner is in place before
        ' the lists are built.
        MyBase.New(msc, name)
        myElectricityRates = New UIDObservableKeyedBindingListWithUndo(Of ElectricityRate)(8, Common.Collections.SortType.Ascending)
        myDemandRates = New UIDObservableKeyedBindingListWithUndo(Of DemandRate)(8, Common.Collections.SortType.Ascending)
        myNaturalGasPrices = New UIDObservableKeyedBindingListWithUndo(Of NaturalGasPrice)(8, Common.Collections.SortType.Ascending)
        myElectricityMarketPrices = New UIDObservableKeyedBindingListWithUndo(Of ElectricityMarketPrice)(8, Common.Collections.SortType.Ascending)
        myFuelTypes = New UIDObservableKeyedBindingListWithUndo(Of FuelType)(8, Common.Collections.SortType.Ascending)
        ' Every scalar starts at zero or False: no fees, no rates, no net metering, no separate
        ' excess price and no sales constraint.
        _carbonEmissionRate = 0.0
        _ngCarbonEmissionRate = 0.0
        _monthlyElectricFee = 0.0
        _monthlyNGBasicFee = 0.0
        _monthlyNGDieselFee = 0.0
        _contractDemandCharge = 0.0
        _standbyCharge = 0.0
        _carbonTax = 0.0
        _useNetMetering = False
        _excessSalePriceDiffers = False
        _excessSalePrice = 0.0
        _simplePurchaseSalePrice = 0.0
        _constrainSales = False
    End Sub

    ''' <summary>
    ''' Chains to a three-argument overload and passes the source's owner, so the copy belongs to
    ''' the same owner. copy must not be Nothing, because copy.myMSC is read here. By default
    ''' copyUID is False, so the copy gets new identifiers.
    ''' </summary>
    Public Sub New(copy As Market, Optional copyUID As Boolean = False)
        Me.New(copy, copy.myMSC, copyUID)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' A canceled add is passed on unchanged, with Market in place of the list as sender.
    ''' </summary>
    Private Sub myNaturalGasPrices_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AddItemCanceled

        RaiseEvent AddNaturalGasPriceCanceled(Me, args)

    End Sub

    ''' <summary>
    ''' The removal context is built only when RemovingNaturalGasPrice has subscribers, so removals
    ''' nobody watches skip that work.
    ''' </summary>
    Private Sub myNaturalGasPrices_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.RemovingItem
        'set the context
        If RemovingNaturalGasPriceEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of Market, NaturalGasPrice)(Me, args)
            RaiseEvent RemovingNaturalGasPrice(Me, args)
        End If
    End Sub

    Private Sub myNaturalGasPrices_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AfterRemovingItem

        RaiseEvent AfterRemovingNaturalGasPrice(Me, args)

    End Sub

    ''' <summary>
    ''' Runs after the item has left the list.
    ''' </summary>
    Private Sub myNaturalGasPrices_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.RemovedItem

        ' Unhooks the rename check, so later renames of the removed price are no longer tested
        ' against this market's list.
        RemoveHandler args.Item.ChangingStringID, AddressOf naturalGasPrice_ChangingStringID
        ' PropertyChanged fires before the undo pack is built, so bound views update even when no
        ' Removed subscriber exists.
        RaisePropertyChanged(NameOf(NaturalGasPrices))

        ' Uses the checked removal helper and passes the event's subscriber field. If the helper
        ' returns Nothing, RemovedNaturalGasPrice is not raised at all.
        Dim myUndo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of NaturalGasPrice)(myNaturalGasPrices, RemovedNaturalGasPriceEvent, args, Me)
        If myUndo IsNot Nothing Then
            RaiseEvent RemovedNaturalGasPrice(Me, New ModifiedListWithUndoEventArgs(Of NaturalGasPrice)(args, myUndo))
        End If

    End Sub

    Private Sub myNaturalGasPrices_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.RemoveItemCanceled

        RaiseEvent RemoveNaturalGasPriceCanceled(Me, args)

    End Sub

    ''' <summary>
    ''' Follows the removal pattern: the context is built only when a MovingNaturalGasPrice
    ''' subscriber exists.
    ''' </summary>
    Private Sub myNaturalGasPrices_MovingItem(sender As Object, args As MovingListItemEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.MovingItem
        'set the context
        If MovingNaturalGasPriceEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of NaturalGasPrice)(Me, args)

            'raise the relevant event
            RaiseEvent MovingNaturalGasPrice(Me, args)
        End If
    End Sub

    Private Sub myNaturalGasPrices_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.AfterMovingItem

        RaiseEvent AfterMovingNaturalGasPrice(Me, args)

    End Sub

    ''' <summary>
    ''' PropertyChanged is always raised for a finished move. The undo for the move is created only
    ''' when MovedNaturalGasPrice has subscribers, so moves nobody watches leave no undo object.
    ''' </summary>
    Private Sub myNaturalGasPrices_MovedItem(sender As Object, args As MovedListItemEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.MovedItem

        RaisePropertyChanged(NameOf(NaturalGasPrices))
        If MovedNaturalGasPriceEvent IsNot Nothing Then RaiseEvent MovedNaturalGasPrice(Me, New MovedListItemWithUndoEventArgs(Of NaturalGasPrice)(args, Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myNaturalGasPrices, args)))

    End Sub

    Private Sub myNaturalGasPrices_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of NaturalGasPrice)) Handles myNaturalGasPrices.MoveItemCanceled

        RaiseEvent MoveNaturalGasPriceCanceled(Me, args)

    End Sub

    ''' <summary>
    ''' Supplies the blank item the list creates for itself, returned through the ByRef parameter.
    ''' The price is owned by this market, and GenerateTempName picks its name from the base text
    ''' "Natural Gas Price", the starting number 1 and the current contents of the list.
    ''' </summary>
    Private Sub myNaturalGasPrices_CreateNewItem(forList As Object, ByRef item As NaturalGasPrice) Handles myNaturalGasPrices.CreateNewItem

        item = New NaturalGasPrice(Me, GenerateTempName(Of NaturalGasPrice)("Natural Gas Price", 1, myNaturalGasPrices, False, False))

    End Sub

    ''' <summary>
    ''' Rename hook attached to each electricity market price while it is in the list. It passes the
    ''' item, this market, the list and the type name to the shared entity_ChangingStringID routine.
    ''' </summary>
    Private Sub electricityMarketPrice_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(Of Guid, ElectricityMarketPrice)(DirectCast(who, ElectricityMarketPrice), Me, myElectricityMarketPrices, NameOf(ElectricityMarketPrice), args)
    End Sub

    Private Sub myElectricityMarketPrices_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AddingItem

        ' A duplicate StringID cancels the add with an Error-category reason, for example adding a
        ' second price named "Peak" when one already exists. The Adding event is still raised
        ' afterwards, so subscribers receive args that already carry the cancellation.
        If Not CheckIDUniqueness(Of ElectricityMarketPrice)(args.Item.StringID, myElectricityMarketPrices) Then
            args.CancelWithReason($"{args.Item.TypeName} names must be unique and one with the name " & $"""{args.Item.StringID}"" already exists in the market.", LogCategories.Error)
        End If

        If AddingElectricityMarketPriceEvent IsNot Nothing Then
            ' The addition context is built only when AddingElectricityMarketPrice has
            ' subscribers.
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of Market, ElectricityMarketPrice)(Me, args)
            RaiseEvent AddingElectricityMarketPrice(Me, args)
        End If

    End Sub

    Private Sub myElectricityMarketPrices_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AfterAddingItem

        RaiseEvent AfterAddingElectricityMarketPrice(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_AddedItem(sender As Object, args As ModifiedListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AddedItem

        ' Hooks the rename check, so a later rename of this price is tested by
        ' electricityMarketPrice_ChangingStringID. The RemovedItem handler unhooks it again.
        AddHandler args.Item.ChangingStringID, AddressOf electricityMarketPrice_ChangingStringID
        RaisePropertyChanged(NameOf(ElectricityMarketPrices))

        ' Additions use CreateUndoableListInsert, while removals use the checked remove helper. No
        ' AddedElectricityMarketPrice event is raised when no undo pack comes back.
        Dim myUndo As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of ElectricityMarketPrice)(myElectricityMarketPrices, AddedElectricityMarketPriceEvent, args, Me)
        If myUndo IsNot Nothing Then
            RaiseEvent AddedElectricityMarketPrice(Me, New ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice)(args, myUndo))
        End If

    End Sub

    Private Sub myElectricityMarketPrices_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AddItemCanceled

        RaiseEvent AddElectricityMarketPriceCanceled(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.RemovingItem

        'set the context
        If RemovingElectricityMarketPriceEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of Market, ElectricityMarketPrice)(Me, args)
            RaiseEvent RemovingElectricityMarketPrice(Me, args)
        End If

    End Sub

    Private Sub myElectricityMarketPrices_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AfterRemovingItem

        RaiseEvent AfterRemovingElectricityMarketPrice(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.RemovedItem

        ' Mirrors the hook attached in the AddedItem handler above. Without this line, a removed
        ' price would keep running rename checks against this market's list.
        RemoveHandler args.Item.ChangingStringID, AddressOf electricityMarketPrice_ChangingStringID
        RaisePropertyChanged(NameOf(ElectricityMarketPrices))

        ' Removal is reported only when the checked helper returns an undo pack.
        Dim myUndo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ElectricityMarketPrice)(myElectricityMarketPrices, RemovedElectricityMarketPriceEvent, args, Me)
        If myUndo IsNot Nothing Then
            RaiseEvent RemovedElectricityMarketPrice(Me, New ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice)(args, myUndo))
        End If

    End Sub

    Private Sub myElectricityMarketPrices_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.RemoveItemCanceled

        RaiseEvent RemoveElectricityMarketPriceCanceled(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.MovingItem
        'set the context
        If MovingElectricityMarketPriceEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of ElectricityMarketPrice)(Me, args)

            'raise the relevant event
            RaiseEvent MovingElectricityMarketPrice(Me, args)
        End If
    End Sub

    Private Sub myElectricityMarketPrices_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.AfterMovingItem

        RaiseEvent AfterMovingElectricityMarketPrice(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.MovedItem

        RaisePropertyChanged(NameOf(ElectricityMarketPrices))
        ' The undo is built inline and only when MovedElectricityMarketPrice has subscribers.
        If MovedElectricityMarketPriceEvent IsNot Nothing Then RaiseEvent MovedElectricityMarketPrice(Me, New MovedListItemWithUndoEventArgs(Of ElectricityMarketPrice)(args, Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myElectricityMarketPrices, args)))

    End Sub

    Private Sub myElectricityMarketPrices_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of ElectricityMarketPrice)) Handles myElectricityMarketPrices.MoveItemCanceled

        RaiseEvent MoveElectricityMarketPriceCanceled(Me, args)

    End Sub

    Private Sub myElectricityMarketPrices_CreateNewItem(forList As Object, ByRef item As ElectricityMarketPrice) Handles myElectricityMarketPrices.CreateNewItem

        ' New electricity market prices get a name generated from "Electricity Market Price",
        ' starting at 1 and checked against this list.
        item = New ElectricityMarketPrice(Me, GenerateTempName(Of ElectricityMarketPrice)("Electricity Market Price", 1, myElectricityMarketPrices, False, False))

    End Sub

    Private Sub fuelPrice_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' Passes the literal "FuelPrice" as the type label instead of NameOf(FuelType), so this
        ' label differs from the FuelType type name.
        entity_ChangingStringID(Of Guid, FuelType)(DirectCast(who, FuelType), Me, myFuelTypes, "FuelPrice", args)
    End Sub

    ''' <summary>
    ''' These handlers are named for fuel prices but handle myFuelTypes. List notifications go
    ''' out under FuelTypes, and the events under FuelType names.
    ''' </summary>
    Private Sub myFuelPrices_AddingItem(sender As Object, args As ModifyingListEventArgs(Of FuelType)) Handles myFuelTypes.AddingItem

        ' The uniqueness rule for fuel types matches the one for electricity market prices: a name
        ' already in myFuelTypes cancels the add. AddingFuelType is still raised when there are
        ' subscribers.
        If Not CheckIDUniqueness(Of FuelType)(args.Item.StringID, myFuelTypes) Then
            args.CancelWithReason($"{args.Item.TypeName} names must be unique and one with the name " & $"""{args.Item.StringID}"" already exists in the market.", LogCategories.Error)
        End If

        If AddingFuelTypeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of Market, FuelType)(Me, args)
            RaiseEvent AddingFuelType(Me, args)
        End If

    End Sub

    Private Sub myFuelPrices_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of FuelType)) Handles myFuelTypes.AfterAddingItem

        RaiseEvent AfterAddingFuelType(Me, args)

    End Sub

    Private Sub myFuelPrices_AddedItem(sender As Object, args As ModifiedListEventArgs(Of FuelType)) Handles myFuelTypes.AddedItem

        ' Hooks fuelPrice_ChangingStringID for the added fuel type. The RemovedItem handler below
        ' unhooks it.
        AddHandler args.Item.ChangingStringID, AddressOf fuelPrice_ChangingStringID
        RaisePropertyChanged(NameOf(FuelTypes))

        ' The undo pack is built against myFuelTypes and the AddedFuelType subscriber field. No
        ' event is raised when the helper returns Nothing.
        Dim myUndo As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of FuelType)(myFuelTypes, AddedFuelTypeEvent, args, Me)
        If myUndo IsNot Nothing Then
            RaiseEvent AddedFuelType(Me, New ModifiedListWithUndoEventArgs(Of FuelType)(args, myUndo))
        End If

    End Sub

    Private Sub myFuelPrices_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of FuelType)) Handles myFuelTypes.AddItemCanceled

        RaiseEvent AddFuelTypeCanceled(Me, args)

    End Sub

    Private Sub myFuelPrices_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of FuelType)) Handles myFuelTypes.RemovingItem

        'set the context
        If RemovingFuelTypeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of Market, FuelType)(Me, args)
            RaiseEvent RemovingFuelType(Me, args)
        End If

    End Sub

    Private Sub myFuelPrices_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of FuelType)) Handles myFuelTypes.AfterRemovingItem

        RaiseEvent AfterRemovingFuelType(Me, args)

    End Sub

    Private Sub myFuelPrices_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of FuelType)) Handles myFuelTypes.RemovedItem

        ' Unhooks the rename check that was attached when this fuel type was added.
        RemoveHandler args.Item.ChangingStringID, AddressOf fuelPrice_ChangingStringID
        RaisePropertyChanged(NameOf(FuelTypes))

        ' Removal is reported only when the checked helper returns an undo pack.
        Dim myUndo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of FuelType)(myFuelTypes, RemovedFuelTypeEvent, args, Me)
        If myUndo IsNot Nothing Then
            RaiseEvent RemovedFuelType(Me, New ModifiedListWithUndoEventArgs(Of FuelType)(args, myUndo))
        End If

    End Sub

    Private Sub myFuelPrices_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of FuelType)) Handles myFuelTypes.RemoveItemCanceled

        RaiseEvent RemoveFuelTypeCanceled(Me, args)

    End Sub

    Private Sub myFuelPrices_MovingItem(sender As Object, args As MovingListItemEventArgs(Of FuelType)) Handles myFuelTypes.MovingItem
        'set the context
        If MovingFuelTypeEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of FuelType)(Me, args)

            'raise the relevant event
            RaiseEvent MovingFuelType(Me, args)
        End If
    End Sub

    Private Sub myFuelPrices_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of FuelType)) Handles myFuelTypes.AfterMovingItem

        RaiseEvent AfterMovingFuelType(Me, args)

    End Sub

    Private Sub myFuelPrices_MovedItem(sender As Object, args As MovedListItemEventArgs(Of FuelType)) Handles myFuelTypes.MovedItem

        RaisePropertyChanged(NameOf(FuelTypes))
        ' The move undo is created only when MovedFuelType has subscribers.
        If MovedFuelTypeEvent IsNot Nothing Then RaiseEvent MovedFuelType(Me, New MovedListItemWithUndoEventArgs(Of FuelType)(args, Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myFuelTypes, args)))

    End Sub

    Private Sub myFuelPrices_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of FuelType)) Handles myFuelTypes.MoveItemCanceled

        RaiseEvent MoveFuelTypeCanceled(Me, args)

    End Sub

    Private Sub myFuelPrices_CreateNewItem(forList As Object, ByRef item As FuelType) Handles myFuelTypes.CreateNewItem

        ' New fuel types are named from the base text "Fuel Price", not "Fuel Type", starting at 1
        ' and checked against myFuelTypes.
        item = New FuelType(Me, GenerateTempName(Of FuelType)("Fuel Price", 1, myFuelTypes, False, False))

    End Sub

    ''' <summary>
    ''' Copies every entity in from into into, with this market as the clones' owner. When into is
    ''' one of this market's lists, each Add goes through that list's handlers, so a clone whose
    ''' name already exists there can be canceled by the uniqueness check. myMSC must be set,
    ''' because the ID map is read on every pass.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {IEntity, IMarketEntity})(from As Common.Collections.IReadOnlyCollection(Of ET),
                                                                          into As Common.Collections.IKeyedCollection(Of Guid, ET),
                                                                          copyUID As Boolean)
        For Each old In from
            ' Clone receives this market as the new owner and the copyUID flag, which decides
            ' whether the clone keeps the original's GUID.
            Dim clone As ET = DirectCast(old.Clone(Me, copyUID), ET)
            into.Add(clone)
            ' The clone's identifiers are absorbed into the owner's ID map only after it has been
            ' added to into.
            myMSC.IDMapManager.AbsorbFrom(clone)
            ' When clones receive new GUIDs, each original is mapped to its clone's GUID. For
            ' example, an original with GUID A whose clone gets GUID B is recorded as A mapped to
            ' B. With copyUID True the GUIDs are the same, so no entry is written.
            If Not copyUID Then _
                myMSC.IDMapManager(old) = clone.GUID
        Next
    End Sub

#End Region

End Class
