Option Strict On
Option Explicit On

Imports System.Reflection
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Units.Conversion
Imports Common.Util
Imports Common.Events.UtilFuncs
Imports NAMEPLT = Common.Entities.MetaData.Nameplate
Imports DESCPT = Common.Entities.MetaData.Description
Imports ABBRV = Common.Entities.MetaData.Abbreviation
Imports Common.Entities.MetaData
Imports MDT.SpecificMarketPriceFx
Imports MDT.HastySerialization

<TypeNameAttribute("sizing inputs market")>
Partial Public Class Market
    Inherits MSCEntity

#Region "Market Inputs"

    ''' <summary>
    ''' Every scalar setting has the same four events. Changing and AfterChanging share
    ''' ModifyingValueEventArgs. Changed alone carries the undo-capable
    ''' ModifiedValueWithUndoEventArgs. Canceled uses ModifyValueCanceledEventArgs. A new
    ''' setting should declare all four with matching types so listeners can treat every setting
    ''' alike.
    ''' </summary>
    Public Event ChangingCarbonEmissionRate As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' AfterChangingCarbonEmissionRate uses the same delegate type as ChangingCarbonEmissionRate.
    ''' One handler method with that signature can therefore be attached to both events with
    ''' AddHandler, and the argument type alone will not tell it which of the two called it.
    ''' </summary>
    Public Event AfterChangingCarbonEmissionRate As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' A handler written against ModifyingValueEventArgs(Of Double) does not match this delegate
    ''' type. Code that reacts once the value has changed has to be written against
    ''' ModifiedValueWithUndoEventArgs(Of Double).
    ''' </summary>
    Public Event ChangedCarbonEmissionRate As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' As with every event declared here, only code inside Market can raise this event with
    ''' RaiseEvent, and that includes any other part of this partial class. Derived classes and
    ''' outside code can only attach or detach handlers.
    ''' </summary>
    Public Event ChangeCarbonEmissionRateCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' NGCarbonEmissionRate is a separate setting from CarbonEmissionRate and has its own four
    ''' events. A handler attached to the CarbonEmissionRate events is not attached to these.
    ''' </summary>
    Public Event ChangingNGCarbonEmissionRate As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingNGCarbonEmissionRate As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedNGCarbonEmissionRate As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeNGCarbonEmissionRateCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Each of the three monthly fee settings that start here gets its own event group. A listener
    ''' that tracks every fee must attach to all three groups, because this file declares no
    ''' combined fee event.
    ''' </summary>
    Public Event ChangingMonthlyElectricFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingMonthlyElectricFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedMonthlyElectricFee As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeMonthlyElectricFeeCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingMonthlyNGBasicFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingMonthlyNGBasicFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedMonthlyNGBasicFee As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeMonthlyNGBasicFeeCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingMonthlyNGDieselFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingMonthlyNGDieselFee As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedMonthlyNGDieselFee As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeMonthlyNGDieselFeeCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' ContractDemandCharge and StandbyCharge are Double settings that follow the same pattern.
    ''' Their tags, CONTRACT_DEM_CHRG_TAG and STDBY_CHRG_TAG, hold strings equal to these event name
    ''' stems.
    ''' </summary>
    Public Event ChangingContractDemandCharge As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingContractDemandCharge As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedContractDemandCharge As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeContractDemandChargeCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    Public Event ChangingStandbyCharge As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingStandbyCharge As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedStandbyCharge As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeStandbyChargeCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' CarbonTax is the eighth and last Double setting in the Market Inputs region. Its cached
    ''' PropertyInfo is CARBONTAX_PROP and its serialization key is CARB_TAX_TAG.
    ''' </summary>
    Public Event ChangingCarbonTax As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingCarbonTax As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedCarbonTax As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeCarbonTaxCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region "Electricity Rate Collection"

    ''' <summary>
    ''' Each collection exposes Add, Remove and Move groups of four events. Add and Remove share
    ''' the list-modify argument types. Move uses MovingListItemEventArgs and
    ''' MovedListItemWithUndoEventArgs instead, so a handler written for add or remove cannot be
    ''' attached to a move event of the same collection.
    ''' </summary>
    Public Event AddingElectricityRate As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityRate))
    ''' <summary>
    ''' The Add, Remove and Move groups of the other four collections have this same shape. Only the
    ''' item type argument changes: ElectricityRate here, and DemandRate, NaturalGasPrice,
    ''' ElectricityMarketPrice or FuelType below.
    ''' </summary>
    Public Event AfterAddingElectricityRate As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityRate))
    Public Event AddedElectricityRate As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of ElectricityRate))
    Public Event AddElectricityRateCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of ElectricityRate))

    ''' <summary>
    ''' Remove reuses the argument types of Add, so one handler method can be attached to both
    ''' AddingElectricityRate and RemovingElectricityRate. The argument type alone does not show
    ''' which operation is under way.
    ''' </summary>
    Public Event RemovingElectricityRate As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityRate))
    Public Event AfterRemovingElectricityRate As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityRate))
    Public Event RemovedElectricityRate As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of ElectricityRate))
    Public Event RemoveElectricityRateCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of ElectricityRate))

    ''' <summary>
    ''' Declaring Move events makes the position of an ElectricityRate within its collection
    ''' something listeners can observe, separately from which items the collection holds.
    ''' </summary>
    Public Event MovingElectricityRate As EventHandler(Of Market, MovingListItemEventArgs(Of ElectricityRate))
    Public Event AfterMovingElectricityRate As EventHandler(Of Market, MovingListItemEventArgs(Of ElectricityRate))
    Public Event MovedElectricityRate As EventHandler(Of Market, MovedListItemWithUndoEventArgs(Of ElectricityRate))
    Public Event MoveElectricityRateCanceled As EventHandler(Of Market, MoveListItemCanceledEventArgs(Of ElectricityRate))

#End Region

#Region "Demand Rate Collection"

    ''' <summary>
    ''' The DemandRate collection events mirror the ElectricityRate ones exactly, with DemandRate as
    ''' the item type throughout.
    ''' </summary>
    Public Event AddingDemandRate As EventHandler(Of Market, ModifyingListEventArgs(Of DemandRate))
    Public Event AfterAddingDemandRate As EventHandler(Of Market, ModifyingListEventArgs(Of DemandRate))
    Public Event AddedDemandRate As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of DemandRate))
    Public Event AddDemandRateCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of DemandRate))

    Public Event RemovingDemandRate As EventHandler(Of Market, ModifyingListEventArgs(Of DemandRate))
    Public Event AfterRemovingDemandRate As EventHandler(Of Market, ModifyingListEventArgs(Of DemandRate))
    Public Event RemovedDemandRate As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of DemandRate))
    Public Event RemoveDemandRateCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of DemandRate))

    Public Event MovingDemandRate As EventHandler(Of Market, MovingListItemEventArgs(Of DemandRate))
    Public Event AfterMovingDemandRate As EventHandler(Of Market, MovingListItemEventArgs(Of DemandRate))
    Public Event MovedDemandRate As EventHandler(Of Market, MovedListItemWithUndoEventArgs(Of DemandRate))
    Public Event MoveDemandRateCanceled As EventHandler(Of Market, MoveListItemCanceledEventArgs(Of DemandRate))

#End Region

#Region "Gas Rate Collection"

    ''' <summary>
    ''' The region is titled Gas Rate Collection, but handlers bind to these event names, which use
    ''' NaturalGasPrice. Region titles have no effect on compiled code.
    ''' </summary>
    Public Event AddingNaturalGasPrice As EventHandler(Of Market, ModifyingListEventArgs(Of NaturalGasPrice))
    Public Event AfterAddingNaturalGasPrice As EventHandler(Of Market, ModifyingListEventArgs(Of NaturalGasPrice))
    Public Event AddedNaturalGasPrice As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of NaturalGasPrice))
    Public Event AddNaturalGasPriceCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of NaturalGasPrice))

    Public Event RemovingNaturalGasPrice As EventHandler(Of Market, ModifyingListEventArgs(Of NaturalGasPrice))
    Public Event AfterRemovingNaturalGasPrice As EventHandler(Of Market, ModifyingListEventArgs(Of NaturalGasPrice))
    Public Event RemovedNaturalGasPrice As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of NaturalGasPrice))
    Public Event RemoveNaturalGasPriceCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of NaturalGasPrice))

    Public Event MovingNaturalGasPrice As EventHandler(Of Market, MovingListItemEventArgs(Of NaturalGasPrice))
    Public Event AfterMovingNaturalGasPrice As EventHandler(Of Market, MovingListItemEventArgs(Of NaturalGasPrice))
    Public Event MovedNaturalGasPrice As EventHandler(Of Market, MovedListItemWithUndoEventArgs(Of NaturalGasPrice))
    Public Event MoveNaturalGasPriceCanceled As EventHandler(Of Market, MoveListItemCanceledEventArgs(Of NaturalGasPrice))

#End Region

#Region "Electricity Price Collection"

    ''' <summary>
    ''' ElectricityMarketPrice items have their own collection events, kept apart from the
    ''' ElectricityRate collection. A handler attached to one of these electricity lists is not
    ''' attached to the other.
    ''' </summary>
    Public Event AddingElectricityMarketPrice As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityMarketPrice))
    Public Event AfterAddingElectricityMarketPrice As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityMarketPrice))
    Public Event AddedElectricityMarketPrice As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice))
    Public Event AddElectricityMarketPriceCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of ElectricityMarketPrice))

    Public Event RemovingElectricityMarketPrice As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityMarketPrice))
    Public Event AfterRemovingElectricityMarketPrice As EventHandler(Of Market, ModifyingListEventArgs(Of ElectricityMarketPrice))
    Public Event RemovedElectricityMarketPrice As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice))
    Public Event RemoveElectricityMarketPriceCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of ElectricityMarketPrice))

    Public Event MovingElectricityMarketPrice As EventHandler(Of Market, MovingListItemEventArgs(Of ElectricityMarketPrice))
    Public Event AfterMovingElectricityMarketPrice As EventHandler(Of Market, MovingListItemEventArgs(Of ElectricityMarketPrice))
    Public Event MovedElectricityMarketPrice As EventHandler(Of Market, MovedListItemWithUndoEventArgs(Of ElectricityMarketPrice))
    Public Event MoveElectricityMarketPriceCanceled As EventHandler(Of Market, MoveListItemCanceledEventArgs(Of ElectricityMarketPrice))

#End Region

#Region "Fuel Collection"

    ''' <summary>
    ''' FuelType is the fifth and last collection with events in this class. Like the other four it
    ''' has twelve events: four each for add, remove and move.
    ''' </summary>
    Public Event AddingFuelType As EventHandler(Of Market, ModifyingListEventArgs(Of FuelType))
    Public Event AfterAddingFuelType As EventHandler(Of Market, ModifyingListEventArgs(Of FuelType))
    Public Event AddedFuelType As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of FuelType))
    Public Event AddFuelTypeCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of FuelType))

    Public Event RemovingFuelType As EventHandler(Of Market, ModifyingListEventArgs(Of FuelType))
    Public Event AfterRemovingFuelType As EventHandler(Of Market, ModifyingListEventArgs(Of FuelType))
    Public Event RemovedFuelType As EventHandler(Of Market, ModifiedListWithUndoEventArgs(Of FuelType))
    Public Event RemoveFuelTypeCanceled As EventHandler(Of Market, ModifyListCanceledEventArgs(Of FuelType))

    Public Event MovingFuelType As EventHandler(Of Market, MovingListItemEventArgs(Of FuelType))
    Public Event AfterMovingFuelType As EventHandler(Of Market, MovingListItemEventArgs(Of FuelType))
    Public Event MovedFuelType As EventHandler(Of Market, MovedListItemWithUndoEventArgs(Of FuelType))
    Public Event MoveFuelTypeCanceled As EventHandler(Of Market, MoveListItemCanceledEventArgs(Of FuelType))

#End Region

#Region "Other Settings"

    ''' <summary>
    ''' The Boolean flags raise the same four-event pattern typed Of Boolean. Handlers written
    ''' for the Double settings do not match these signatures.
    ''' </summary>
    Public Event ChangingExcessSalePriceIsDifferent As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' ExcessSalePriceIsDifferent and ExcessSalePrice below have separate event groups with
    ''' different value types. A listener that cares about both the flag and the price must
    ''' subscribe to both groups.
    ''' </summary>
    Public Event AfterChangingExcessSalePriceIsDifferent As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedExcessSalePriceIsDifferent As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeExcessSalePriceIsDifferentCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' ExcessSalePrice is a Double setting placed among the Boolean flags. Its events are typed Of
    ''' Double like the Market Inputs settings, not Of Boolean like its neighbours.
    ''' </summary>
    Public Event ChangingExcessSalePrice As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingExcessSalePrice As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedExcessSalePrice As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeExcessSalePriceCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' SimplePurchasePrice is the other Double setting in this region. That makes ten Double
    ''' settings and three Boolean ones across the thirteen event groups.
    ''' </summary>
    Public Event ChangingSimplePurchasePrice As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingSimplePurchasePrice As EventHandler(Of Market, ModifyingValueEventArgs(Of Double))
    Public Event ChangedSimplePurchasePrice As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeSimplePurchasePriceCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' UseNetMetering is a Boolean flag with its own event group. Its serialization key is
    ''' USE_NET_METERING_TAG, whose value matches this event stem.
    ''' </summary>
    Public Event ChangingUseNetMetering As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingUseNetMetering As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedUseNetMetering As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUseNetMeteringCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' The ConstrainSales events and CONSTRAIN_SALES_PROP spell the name without a space, while
    ''' CONSTRAIN_SALES_TAG holds the key with a space. A text search for one spelling will not find
    ''' the other.
    ''' </summary>
    Public Event ChangingConstrainSales As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingConstrainSales As EventHandler(Of Market, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedConstrainSales As EventHandler(Of Market, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeConstrainSalesCanceled As EventHandler(Of Market, ModifyValueCanceledEventArgs(Of Boolean))

#End Region

#Region "Shared"

    ''' <summary>
    ''' Being Shared ReadOnly, this field and the PropertyInfo fields below can only be assigned
    ''' in their declaration or in the shared constructor. One copy serves every Market
    ''' instance.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

    ''' <summary>
    ''' There is one cached PropertyInfo per scalar setting. These thirteen line up one-for-one
    ''' with the thirteen tags and thirteen backing fields below, and with the thirteen groups
    ''' of value events above. A new setting needs an entry in each group to keep them aligned.
    ''' </summary>
    Private Shared ReadOnly CARBONEMISSIONRATE_PROP As PropertyInfo
    ''' <summary>
    ''' None of these PropertyInfo fields has an initializer, so each holds Nothing until assigned.
    ''' The runtime runs a Shared Sub New of Market before the first instance is created or a shared
    ''' member is used, so any assignment made there is in place before instance code reads these
    ''' fields.
    ''' </summary>
    Private Shared ReadOnly NGCARBONEMISSIONRATE_PROP As PropertyInfo
    Private Shared ReadOnly MONTHLYELECTRICFEE_PROP As PropertyInfo
    Private Shared ReadOnly MONTHLYNGBASICFEE_PROP As PropertyInfo
    Private Shared ReadOnly MONTHLYNGDIESELFEE_PROP As PropertyInfo
    ''' <summary>
    ''' The PropertyInfo fields are paired with their settings by name, not by position. The order
    ''' here does not follow the order of the event groups above.
    ''' </summary>
    Private Shared ReadOnly CONTRACTDEMANDCHARGE_PROP As PropertyInfo
    Private Shared ReadOnly STANDBYCHARGE_PROP As PropertyInfo
    Private Shared ReadOnly CARBONTAX_PROP As PropertyInfo
    ''' <summary>
    ''' USENETMETERING_PROP is declared before the excess-sale and purchase-price fields, whereas
    ''' its events come after those settings. When adding or editing an entry, match it by name
    ''' rather than by counting positions.
    ''' </summary>
    Private Shared ReadOnly USENETMETERING_PROP As PropertyInfo
    Private Shared ReadOnly EXCESSSALEPRICEISDIFFERENT_PROP As PropertyInfo
    Private Shared ReadOnly EXCESSSALEPRICE_PROP As PropertyInfo
    Private Shared ReadOnly SIMPLEPURCHASEPRICE_PROP As PropertyInfo
    ''' <summary>
    ''' CONSTRAIN_SALES_PROP puts an underscore between words, which none of the other twelve
    ''' PropertyInfo fields does. A search for CONSTRAINSALES_PROP will not find it.
    ''' </summary>
    Private Shared ReadOnly CONSTRAIN_SALES_PROP As PropertyInfo

#End Region

#Region "Serialization Tags"

    ''' <summary>
    ''' These strings are the serialization keys for the scalar inputs. They are separate from
    ''' the field and property names, so renaming a field leaves stored keys alone, but editing
    ''' a tag changes which key is written and looked up.
    ''' </summary>
    Private Const CARBON_EMM_RATE_TAG As String = "CarbonEmissionRate"
    ''' <summary>
    ''' Private Const values are compile-time constants visible only inside Market, so every use of
    ''' these keys is in this class. Every tag value equals the stem of its event names except
    ''' CONSTRAIN_SALES_TAG.
    ''' </summary>
    Private Const NG_CARBON_EMM_RATE_TAG As String = "NGCarbonEmissionRate"
    Private Const MON_ELEC_FEE_TAG As String = "MonthlyElectricFee"
    ''' <summary>
    ''' MON_NG_BASIC_FEE_TAG and MON_NG_DIESEL_FEE_TAG differ only in Basic versus Diesel. Using one
    ''' constant where the other was meant compiles without error, since both are Strings, and that
    ''' fee would then be keyed under the other's string.
    ''' </summary>
    Private Const MON_NG_BASIC_FEE_TAG As String = "MonthlyNGBasicFee"
    Private Const MON_NG_DIESEL_FEE_TAG As String = "MonthlyNGDieselFee"
    ''' <summary>
    ''' The constant names abbreviate, for example DEM and CHRG, but the values spell the names out
    ''' in full. Only the value becomes the stored key.
    ''' </summary>
    Private Const CONTRACT_DEM_CHRG_TAG As String = "ContractDemandCharge"
    Private Const STDBY_CHRG_TAG As String = "StandbyCharge"
    Private Const CARB_TAX_TAG As String = "CarbonTax"
    ''' <summary>
    ''' The constant name says DIFFERS, but its value is ExcessSalePriceIsDifferent. The value, not
    ''' the constant name, is the key in serialized data.
    ''' </summary>
    Private Const EXCESS_SALE_PRICE_DIFFERS_TAG As String = "ExcessSalePriceIsDifferent"
    Private Const EXCESS_SALE_PRICE_TAG As String = "ExcessSalePrice"
    Private Const SIMPLE_PURCHASE_PRICE_TAG As String = "SimplePurchasePrice"
    ''' <summary>
    ''' Constants are substituted into each use at compile time. Editing a value here changes the
    ''' key at every site in Market that names the constant, once the code is rebuilt.
    ''' </summary>
    Private Const USE_NET_METERING_TAG As String = "UseNetMetering"
    ''' <summary>
    ''' Unlike the other tags, this one contains a space and differs from the matching event and
    ''' PropertyInfo names. Data written under it is keyed by this exact string, so changing it
    ''' stops data written under the old string from being matched by it.
    ''' </summary>
    Private Const CONSTRAIN_SALES_TAG As String = "Constrain Sales"

#End Region

#Region "Collections"

#End Region

#Region "Fields"

#End Region

End Class
