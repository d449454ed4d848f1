Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing

Partial Public Class Market
    Inherits MSCEntity

#Disable Warning IDE0051 ' Remove unused private members

    Private Enum ERRS
        CARBONEMISSIONRATE_LT_0
        NGCARBONEMISSIONRATE_LT_0
        MONTHLYELECTRICFEE_LT_0
        MONTHLYNGBASICFEE_LT_0
        MONTHLYNGDIESELFEE_LT_0
        CONTRACTDEMANDCHARGE_LT_0
        STANDBYCHARGE_LT_0
        CARBONTAX_LT_0
        NO_ELEC_RATES
        NO_DEMAND_RATES
        EXCESS_SALES_PRICE_EQ_REG
    End Enum

    Private _carbonEmissionRate As Double = 0

    Private _ngCarbonEmissionRate As Double = 0

    Private _monthlyElectricFee As Double = 0

    Private _monthlyNGBasicFee As Double = 0

    Private _monthlyNGDieselFee As Double = 0

    Private _contractDemandCharge As Double = 0

    Private _standbyCharge As Double = 0

    Private _carbonTax As Double = 0

    Private _useNetMetering As Boolean = False

    Private _excessSalePriceDiffers As Boolean = False

    Private _excessSalePrice As Double = 0

    Private _simplePurchaseSalePrice As Double = 0

    Private _constrainSales As Boolean = False

#Region "Constructors"


    ''' <summary>
    ''' Creates a new <see cref="Market">market</see> with its member variables initialized
    ''' to the values of that of the given <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="Market">market</see> to copy.</param>
    ''' <param name="forMSC">THe <see cref="MicrogridSizingCapability"/> for which this object is being copied.</param>
    Public Sub New(copy As Market, forMSC As MicrogridSizingCapability, Optional copyUID As Boolean = False)

        ' The base copy runs first so the inherited entity state exists before the market
        ' fields are set.
        MyBase.New(copy, forMSC, copyUID)
        ' This market's own lists, as New(msc, name) makes them, for the duplicates below.
        myElectricityRates = New UIDObservableKeyedBindingListWithUndo(Of ElectricityRate)(8, Common.Collections.SortType.Default)
        myDemandRates = New UIDObservableKeyedBindingListWithUndo(Of DemandRate)(8, Common.Collections.SortType.Default)
        myNaturalGasPrices = New UIDObservableKeyedBindingListWithUndo(Of NaturalGasPrice)(8, Common.Collections.SortType.Default)
        myElectricityMarketPrices = New UIDObservableKeyedBindingListWithUndo(Of ElectricityMarketPrice)(8, Common.Collections.SortType.Default)
        myFuelTypes = New UIDObservableKeyedBindingListWithUndo(Of FuelType)(8, Common.Collections.SortType.Default)

        ' These fields are Doubles and Booleans, so plain assignment gives independent values.
        _carbonEmissionRate = copy._carbonEmissionRate

        _ngCarbonEmissionRate = copy._ngCarbonEmissionRate

        _monthlyElectricFee = copy._monthlyElectricFee

        _monthlyNGBasicFee = copy._monthlyNGBasicFee

        _monthlyNGDieselFee = copy._monthlyNGDieselFee

        _contractDemandCharge = copy._contractDemandCharge

        _standbyCharge = copy._standbyCharge

        _carbonTax = copy._carbonTax

        _useNetMetering = copy._useNetMetering

        _excessSalePriceDiffers = copy._excessSalePriceDiffers

        _excessSalePrice = copy._excessSalePrice

        _simplePurchaseSalePrice = copy._simplePurchaseSalePrice

        _constrainSales = copy._constrainSales

        ' The rate collections are duplicated item by item into this market's own collections
        ' rather than shared with the source. copyUID is passed on so the items follow the
        ' same identity choice as the market itself.
        Me.DuplicateAll(copy.ElectricityRates, myElectricityRates, copyUID)

        Me.DuplicateAll(copy.DemandRates, myDemandRates, copyUID)

        Me.DuplicateAll(copy.NaturalGasPrices, myNaturalGasPrices, copyUID)

        Me.DuplicateAll(copy.ElectricityMarketPrices, myElectricityMarketPrices, copyUID)

        Me.DuplicateAll(copy.FuelTypes, myFuelTypes, copyUID)

    End Sub

#End Region 'Constructors

End Class

''' <summary>
''' Base for <see cref="Market"/> <see cref="MSCEntity">Entities</see>.
''' </summary>
Public MustInherit Class MarketEntity
    Inherits MSCEntity
    Implements IMarketEntity

#Region "Fields"

    ''' <summary>
    ''' For Serialization of <see cref="Market" />
    ''' </summary>
    Private Const MSCID_TAG As String = "MSCID"

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' Gets/sets the <see cref="Market"/> object for which <c>this</c> <see cref="MarketEntity"/> holds data.
    ''' </summary>
    Protected WithEvents myMarket As Market

    ''' <inheritdoc/>
    Public ReadOnly Property Market As Market Implements IMarketEntity.Market
        Get
            ' Nothing when the entity was built with a Nothing market.
            Return myMarket
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <inheritdoc/>
    Public MustOverride Overloads Sub Install(into As Market, Optional undos As IUndoPack = Nothing) Implements IMarketEntity.Install

    ''' <inheritdoc/>
    Public MustOverride Overloads Function Clone(forMG As Market, Optional copyUID As Boolean = False) As IMarketEntity Implements IMarketEntity.Clone

    ''' <summary>
    ''' One manager is shared by every derived type and keyed to MarketEntity, so its prototypes
    ''' belong to this level only.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(MarketEntity), False)

    ''' <inheritdoc/>
    ''' <remarks>
    ''' Derived classes that override this method should call the base class implementation first (in their method)
    ''' so that the <see cref="List(Of LogEntryPrototype)">entry prototypes list</see>
    ''' is filled in from the bottom up.
    ''' <example>
    ''' <code>
    '''Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    ''' MyBase.GetEntryPrototypes(List(Of LogEntryPrototype)) ' call this FIRST
    ''' into.AddRange({myENtryPrototypes}) ' then call this.
    ''' End Sub
    ''' </code>
    ''' </example>
    ''' </remarks>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        ' The base comes first so the list fills from the most basic type upward, as the
        ' remarks require.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <inheritdoc/>
    ''' <remarks>Subclasses should call this down their own version</remarks>
    Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' MSCEntity entries are registered before this type's own, in the same bottom-up order
        ' as GetEntryPrototypes.
        MSCEntity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <inheritdoc/>
    ''' <remarks>
    ''' A MarketEntity cannot be cloned with just a MSC. <see cref="MarketEntity.Clone(Market, Boolean)"/>.
    ''' </remarks>
    Public Overrides Function Clone(forSite As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity
        ' Cloning needs a target Market, so this overload always throws. Callers must use
        ' Clone(Market, Boolean), which the derived classes supply.
        Throw New ApplicationError("A MarketEntity cannot be cloned without a Market.")
    End Function


    ''' <inheritdoc/>
    ''' <remarks>Derived classes need to register a log entry for a failed output.</remarks>
    Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' The base writes its fields first and may replace errLog, so the returned log is the
        ' one the base gave back.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The owning market is saved by GUID under MSCID_TAG, not as a nested object. An
        ' entity whose myMarket is Nothing throws here.
        into.AddGuid(MSCID_TAG, myMarket.GUID)
        Return errLog
    End Function

#Region "Constructors"

    ''' <summary>
    ''' Creates a new MarketEntity with its member variables initialized to their default values.
    ''' </summary>
    ''' <param name="msc">The <see cref="Market"/> to put <c>this</c> MarketEntity on.</param>
    Public Sub New(msc As Market)
        ' A market given without a name gets an empty name rather than Nothing.
        Me.New(msc, String.Empty)

    End Sub

    ''' <summary>
    ''' Creates a new MarketEntity on <paramref name="msc"/> with its
    ''' property values initialized to default values.
    ''' </summary>
    ''' <param name="msc">The <see cref="Market"/> the new MarketEntity will be put on.</param>
    ''' <param name="name">The new name of the new MarketEntity; can be <c>Nothing</c>.</param>
    Public Sub New(msc As Market, name As String)
        ' The null-conditional lets a Nothing market through: the base then gets Nothing for
        ' its capability, and myMarket stays Nothing.
        MyBase.New(msc?.MicrogridSizingCapability, name)
        myMarket = msc

    End Sub

    ''' <summary>
    ''' Creates a new MarketEntity with the same value as <paramref name="copy"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="MarketEntity"/> to copy.</param>
    Public Sub New(copy As MarketEntity, Optional copyUID As Boolean = False)
        ' Keeps the copy on the same Market as the source. A Nothing copy throws when
        ' copy.Market is read.
        Me.New(copy, copy.Market, copyUID)

    End Sub

    ''' <summary>
    ''' Creates a new MarketEntity with the same value as <paramref name="copy"/> and onto the new <paramref name="forMSC"/>.
    ''' </summary>
    ''' <param name="copy">The <see cref="MarketEntity"/> to copy.</param>
    ''' <param name="forMSC">The <see cref="Market"/> the <c><paramref name="copy"/></c> object should be on
    ''' (which may be a different <see cref="Market"/> than that of the <c><paramref name="copy"/></c>).</param>
    Public Sub New(copy As MarketEntity, forMSC As Market, Optional copyUID As Boolean = False)
        ' Unlike the name-based constructor, this has no null check. A Nothing forMSC throws
        ' here before any state is set.
        MyBase.New(copy, forMSC.MicrogridSizingCapability, copyUID)
        myMarket = forMSC
    End Sub

#End Region 'Constructors


#Region "Deserialization"

    ''' <summary>
    ''' Temporary data needed for deserializing and resolving a <see cref="MarketEntity"/>
    ''' </summary>
    Private Class ResolveData

        ''' <inheritdoc cref="MSCID_TAG"/>
        Public Property MSCID As Guid = Guid.Empty

    End Class 'ResolveData

#End Region 'Deserialization

#End Region 'Methods

End Class
