' Builds a per-run view of one power bus: the load sections and each kind of asset taken from a
' Bus, with each asset paired to its chosen specification and, later, its simulated statistics.
' The constructor fills one dictionary per asset kind. An empty kind shares a static empty
' sentinel, and the Add methods replace that sentinel with a real dictionary before their first
' insert. Query properties (Has*, totals, fixed capacity, energy) read only entries whose
' specification is present and not IsNull. SaveStatistics and LoadStatistics move the statistics
' halves to and from an archive node keyed by the bus GUID, and match them back to assets by GUID.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Util

Public Class BusRealization
    Inherits BasicUniquelyIdentified

    ''' <summary>
    ''' Shared zero-capacity sentinels, one per asset kind, used in place of a dictionary when the
    ''' bus has none of that kind. Code compares against them by reference (Is) to know when a real
    ''' dictionary must be allocated, so nothing may be added to them directly.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LSDICT As New Dictionary(Of ILoadSection, LoadSectionStatistics)(0)
    Private Shared ReadOnly EMPTY_DGDICT As New Dictionary(Of DieselGenerator, Tuple(Of DieselGeneratorSpec, FuelBasedGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_NGDICT As New Dictionary(Of NaturalGasGenerator, Tuple(Of NaturalGasGeneratorSpec, FuelBasedGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_PDICT As New Dictionary(Of PropaneGenerator, Tuple(Of PropaneGeneratorSpec, FuelBasedGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_SGDICT As New Dictionary(Of SolarGenerator, Tuple(Of SolarGeneratorSpec, RenewableGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_WGDICT As New Dictionary(Of WindGenerator, Tuple(Of WindGeneratorSpec, RenewableGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_HGDICT As New Dictionary(Of HydroGenerator, Tuple(Of HydroGeneratorSpec, RenewableGeneratorStatistics))(0)
    Private Shared ReadOnly EMPTY_BTDICT As New Dictionary(Of Battery, Tuple(Of BatterySpec, BatteryStatistics))(0)
    Private Shared ReadOnly EMPTY_INVDICT As New Dictionary(Of Inverter, Tuple(Of InverterSpec, UnreliableOperableStatistics))(0)
    Private Shared ReadOnly EMPTY_UPSDICT As New Dictionary(Of UninterruptiblePowerSupply, Tuple(Of UPSSpec, BatteryStatistics))(0)

    ''' <summary>
    ''' Load sections carry only statistics, with no specification, so the values here are the
    ''' statistics themselves rather than spec/statistics tuples.
    ''' </summary>
    Private _loadSects As Dictionary(Of ILoadSection, LoadSectionStatistics)
    ''' <summary>
    ''' Each asset dictionary maps the asset to a mutable pair: First is the specification (may be
    ''' Nothing), and Second is the statistics (Nothing until set or loaded).
    ''' </summary>
    Private _dGens As Dictionary(Of DieselGenerator, Tuple(Of DieselGeneratorSpec, FuelBasedGeneratorStatistics))
    Private _ngGens As Dictionary(Of NaturalGasGenerator, Tuple(Of NaturalGasGeneratorSpec, FuelBasedGeneratorStatistics))
    Private _pGens As Dictionary(Of PropaneGenerator, Tuple(Of PropaneGeneratorSpec, FuelBasedGeneratorStatistics))
    Private _wGens As Dictionary(Of WindGenerator, Tuple(Of WindGeneratorSpec, RenewableGeneratorStatistics))
    Private _hGens As Dictionary(Of HydroGenerator, Tuple(Of HydroGeneratorSpec, RenewableGeneratorStatistics))
    Private _sGens As Dictionary(Of SolarGenerator, Tuple(Of SolarGeneratorSpec, RenewableGeneratorStatistics))
    Private _bats As Dictionary(Of Battery, Tuple(Of BatterySpec, BatteryStatistics))
    Private _inverters As Dictionary(Of Inverter, Tuple(Of InverterSpec, UnreliableOperableStatistics))
    Private _upss As Dictionary(Of UninterruptiblePowerSupply, Tuple(Of UPSSpec, BatteryStatistics))
    Private _Bus As Bus
    Private _BusStatistics As BusStatistics

    ''' <summary>
    ''' Copied from the source bus in the constructor; the class does not read it anywhere else.
    ''' </summary>
    Private _Priority As Integer

#Region "Properties"

    Public Property Bus As Bus
        Get
            Return _Bus
        End Get
        Set(value As Bus)
            _Bus = value
        End Set
    End Property

    Public Property BusStatistics As BusStatistics
        Get
            Return _BusStatistics
        End Get
        Set(value As BusStatistics)
            _BusStatistics = value
        End Set
    End Property

    Public Property Priority As Integer
        Get
            Return Me._Priority
        End Get
        Set(ByVal value As Integer)
            Me._Priority = value
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Shows the bus's StringID when a bus is attached, and otherwise falls back to the base
    ''' representation.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.Bus IsNot Nothing Then
            Return Me.Bus.StringID
        End If
        Return MyBase.ToString()
    End Function

    ''' <summary>
    ''' Makes a hash from the devices that were realized as part of this power distribution bus; does not offer 
    ''' any insight into their ranges.
    ''' </summary>
    Public Function MakeRealizationHash() As Integer
        ' Folds every asset dictionary into one running seed in a fixed order, starting from 0:
        ' diesel, natural gas, propane, wind, solar, hydro, batteries, inverters, UPSes, then load
        ' sections. Reordering these calls changes the resulting hash.
        Dim res As Integer = ExecuteRealHash(0, _dGens)
        res = ExecuteRealHash(res, _ngGens)
        res = ExecuteRealHash(res, _pGens)
        res = ExecuteRealHash(res, _wGens)
        res = ExecuteRealHash(res, _sGens)
        res = ExecuteRealHash(res, _hGens)
        res = ExecuteRealHash(res, _bats)
        res = ExecuteRealHash(res, _inverters)
        res = ExecuteRealHash(res, _upss)
        res = ExecuteRealHash(res, _loadSects)
        ' The bus's own StringID is combined last, so Bus must be set; two realizations of
        ' different buses with identical assets still hash differently.
        Return Common.Util.UtilFuncs.HashCombine(res, Bus.StringID)
    End Function

#Region "IHasLoadSections implementation"

    ''' <summary>
    ''' Exposes only the keys; the per-section statistics are reached through the default indexer or
    ''' AllLoadSectionInfo.
    ''' </summary>
    Public ReadOnly Property LoadSections As IReadOnlyCollection(Of ILoadSection)
        Get
            Return _loadSects.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddLoadSection(ls As ILoadSection)
        ' A bus with no load sections at construction shares EMPTY_LSDICT, so a private dictionary
        ' is allocated before the first add, with capacity 2.
        If _loadSects Is EMPTY_LSDICT Then _loadSects = New UIDDictionary(Of ILoadSection, LoadSectionStatistics)(2)
        ' A new section starts with Nothing statistics until the indexer or LoadStatistics fills
        ' it in.
        _loadSects.Add(ls, Nothing)
    End Sub

    ''' <summary>
    ''' The getter uses TryGetValue, so it returns Nothing both for a section not on this bus and
    ''' for a registered section whose statistics are not yet set.
    ''' </summary>
    Default Public Property LoadSectionStatistics(forLS As ILoadSection) As LoadSectionStatistics
        Get
            Dim res As LoadSectionStatistics = Nothing
            _loadSects.TryGetValue(forLS, res)
            Return res
        End Get
        Set(value As LoadSectionStatistics)
            _loadSects(forLS) = value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the backing dictionary itself under a read-only interface. Later adds and
    ''' statistics assignments show through it.
    ''' </summary>
    Public ReadOnly Property AllLoadSectionInfo() As IReadOnlyDictionary(Of ILoadSection, LoadSectionStatistics)
        Get
            Return _loadSects
        End Get
    End Property

#End Region

#Region "IHasDieselGenerators implementation"

    ''' <summary>
    ''' Diesel members set the pattern that every asset region below repeats: Add with an optional
    ''' spec, Remove, spec and statistics accessors through the pair, and a live read-only view of
    ''' the whole dictionary.
    ''' </summary>
    Public ReadOnly Property DieselGenerators As IReadOnlyCollection(Of DieselGenerator)
        Get
            Return _dGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddDieselGenerator(gen As DieselGenerator)
        ' Registers the generator with a Nothing spec. CheckHasGens and the totals ignore such an
        ' entry until a specification is assigned.
        AddDieselGenerator(gen, Nothing)
    End Sub

    Public Sub AddDieselGenerator(gen As DieselGenerator, spec As DieselGeneratorSpec)
        ' ValidateDict swaps the shared sentinel for a private dictionary when needed and returns
        ' the dictionary to insert into. The statistics half starts as Nothing.
        ValidateDict(_dGens, EMPTY_DGDICT).Add(gen, New Tuple(Of DieselGeneratorSpec, FuelBasedGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveDieselGenerator(gen As DieselGenerator)
        ' Removing from the sentinel or removing an absent generator changes nothing.
        _dGens.Remove(gen)
    End Sub

    Public Function GetDieselGeneratorSpecification(gen As DieselGenerator) As DieselGeneratorSpec
        Return DieselGeneratorSpecification(gen)
    End Function

    Public Property DieselGeneratorSpecification(gen As DieselGenerator) As DieselGeneratorSpec
        Get
            ' GetResultPair returns Nothing for an unregistered generator, so the null-conditional
            ' yields Nothing instead of throwing.
            Return GetResultPair(gen, _dGens)?.First
        End Get
        Set(value As DieselGeneratorSpec)
            ' Unlike the getter, the setter uses the dictionary indexer, so the generator must
            ' already be registered or a KeyNotFoundException is raised. The pair is changed in
            ' place, so views from AllDieselGeneratorInfo see the new value.
            _dGens(gen).First = value
        End Set
    End Property

    Public Property DieselGeneratorStatistics(gen As DieselGenerator) As FuelBasedGeneratorStatistics
        Get
            Return GetResultPair(gen, _dGens)?.Second
        End Get
        Set(value As FuelBasedGeneratorStatistics)
            _dGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllDieselGeneratorInfo() As IReadOnlyDictionary(Of DieselGenerator, Tuple(Of DieselGeneratorSpec, FuelBasedGeneratorStatistics))
        Get
            Return _dGens
        End Get
    End Property

#End Region

#Region "IHasNaturalGasGenerators implementation"

    ''' <summary>
    ''' Natural gas generators follow the diesel pattern and share FuelBasedGeneratorStatistics with
    ''' diesel and propane.
    ''' </summary>
    Public ReadOnly Property NaturalGasGenerators As IReadOnlyCollection(Of NaturalGasGenerator)
        Get
            Return _ngGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddNaturalGasGenerator(gen As NaturalGasGenerator)
        Me.AddNaturalGasGenerator(gen, Nothing)
    End Sub

    Public Sub AddNaturalGasGenerator(gen As NaturalGasGenerator, spec As NaturalGasGeneratorSpec)
        ' As with diesel, the natural gas dictionary may still be the sentinel here, so insertion
        ' goes through ValidateDict.
        ValidateDict(_ngGens, EMPTY_NGDICT).Add(gen, New Tuple(Of NaturalGasGeneratorSpec, FuelBasedGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveNaturalGasGenerator(gen As NaturalGasGenerator)
        _ngGens.Remove(gen)
    End Sub

    Public Function GetNaturalGasGeneratorSpecification(gen As NaturalGasGenerator) As NaturalGasGeneratorSpec
        Return NaturalGasGeneratorSpecification(gen)
    End Function

    Public Property NaturalGasGeneratorSpecification(gen As NaturalGasGenerator) As NaturalGasGeneratorSpec
        Get
            Return GetResultPair(gen, _ngGens)?.First
        End Get
        Set(value As NaturalGasGeneratorSpec)
            _ngGens(gen).First = value
        End Set
    End Property

    Public Property NaturalGasGeneratorStatistics(gen As NaturalGasGenerator) As FuelBasedGeneratorStatistics
        Get
            Return GetResultPair(gen, _ngGens)?.Second
        End Get
        Set(value As FuelBasedGeneratorStatistics)
            _ngGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllNaturalGasGeneratorInfo() As IReadOnlyDictionary(Of NaturalGasGenerator, Tuple(Of NaturalGasGeneratorSpec, FuelBasedGeneratorStatistics))
        Get
            Return _ngGens
        End Get
    End Property

#End Region

#Region "IHasPropaneGenerators implementation"

    ''' <summary>
    ''' Propane generators follow the same fuel-based pattern as diesel and natural gas.
    ''' </summary>
    Public ReadOnly Property PropaneGenerators As IReadOnlyCollection(Of PropaneGenerator)
        Get
            Return _pGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddPropaneGenerator(gen As PropaneGenerator)
        Me.AddPropaneGenerator(gen, Nothing)
    End Sub

    Public Sub AddPropaneGenerator(gen As PropaneGenerator, spec As PropaneGeneratorSpec)
        ValidateDict(_pGens, EMPTY_PDICT).Add(gen, New Tuple(Of PropaneGeneratorSpec, FuelBasedGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemovePropaneGenerator(gen As PropaneGenerator)
        _pGens.Remove(gen)
    End Sub

    Public Function GetPropaneGeneratorSpecification(gen As PropaneGenerator) As PropaneGeneratorSpec
        Return PropaneGeneratorSpecification(gen)
    End Function

    Public Property PropaneGeneratorSpecification(gen As PropaneGenerator) As PropaneGeneratorSpec
        Get
            Return GetResultPair(gen, _pGens)?.First
        End Get
        Set(value As PropaneGeneratorSpec)
            _pGens(gen).First = value
        End Set
    End Property

    Public Property PropaneGeneratorStatistics(gen As PropaneGenerator) As FuelBasedGeneratorStatistics
        Get
            Return GetResultPair(gen, _pGens)?.Second
        End Get
        Set(value As FuelBasedGeneratorStatistics)
            _pGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllPropaneGeneratorInfo() As IReadOnlyDictionary(Of PropaneGenerator, Tuple(Of PropaneGeneratorSpec, FuelBasedGeneratorStatistics))
        Get
            Return _pGens
        End Get
    End Property

#End Region

#Region "IHasWindGenerators implementation"

    ''' <summary>
    ''' Wind generators follow the same pattern but pair their spec with
    ''' RenewableGeneratorStatistics, as solar and hydro do.
    ''' </summary>
    Public ReadOnly Property WindGenerators As IReadOnlyCollection(Of WindGenerator)
        Get
            Return _wGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddWindGenerator(gen As WindGenerator)
        Me.AddWindGenerator(gen, Nothing)
    End Sub

    Public Sub AddWindGenerator(gen As WindGenerator, spec As WindGeneratorSpec)
        ValidateDict(_wGens, EMPTY_WGDICT).Add(gen, New Tuple(Of WindGeneratorSpec, RenewableGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveWindGenerator(gen As WindGenerator)
        _wGens.Remove(gen)
    End Sub

    Public Function GetWindGeneratorSpecification(gen As WindGenerator) As WindGeneratorSpec
        Return WindGeneratorSpecification(gen)
    End Function

    Public Property WindGeneratorSpecification(gen As WindGenerator) As WindGeneratorSpec
        Get
            Return GetResultPair(gen, _wGens)?.First
        End Get
        Set(value As WindGeneratorSpec)
            _wGens(gen).First = value
        End Set
    End Property

    Public Property WindGeneratorStatistics(gen As WindGenerator) As RenewableGeneratorStatistics
        Get
            Return GetResultPair(gen, _wGens)?.Second
        End Get
        Set(value As RenewableGeneratorStatistics)
            _wGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllWindGeneratorInfo() As IReadOnlyDictionary(Of WindGenerator, Tuple(Of WindGeneratorSpec, RenewableGeneratorStatistics))
        Get
            Return _wGens
        End Get
    End Property

#End Region

#Region "IHasHydroGenerators implementation"

    ''' <summary>
    ''' Hydro generators use RenewableGeneratorStatistics, like wind and solar.
    ''' </summary>
    Public ReadOnly Property HydroGenerators As IReadOnlyCollection(Of HydroGenerator)
        Get
            Return _hGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddHydroGenerator(gen As HydroGenerator)
        AddHydroGenerator(gen, Nothing)
    End Sub

    Public Sub AddHydroGenerator(gen As HydroGenerator, spec As HydroGeneratorSpec)
        ValidateDict(_hGens, EMPTY_HGDICT).Add(gen, New Tuple(Of HydroGeneratorSpec, RenewableGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveHydroGenerator(gen As HydroGenerator)
        _hGens.Remove(gen)
    End Sub

    Public Function GetHydroGeneratorSpecification(gen As HydroGenerator) As HydroGeneratorSpec
        Return HydroGeneratorSpecification(gen)
    End Function

    Public Property HydroGeneratorSpecification(gen As HydroGenerator) As HydroGeneratorSpec
        Get
            Return GetResultPair(gen, _hGens)?.First
        End Get
        Set(value As HydroGeneratorSpec)
            _hGens(gen).First = value
        End Set
    End Property

    Public Property HydroGeneratorStatistics(gen As HydroGenerator) As RenewableGeneratorStatistics
        Get
            Return GetResultPair(gen, _hGens)?.Second
        End Get
        Set(value As RenewableGeneratorStatistics)
            _hGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllHydroGeneratorInfo() As IReadOnlyDictionary(Of HydroGenerator, Tuple(Of HydroGeneratorSpec, RenewableGeneratorStatistics))
        Get
            Return _hGens
        End Get
    End Property

#End Region

#Region "IHasSolarGenerators implementation"

    ''' <summary>
    ''' Solar generators use RenewableGeneratorStatistics, like wind and hydro.
    ''' </summary>
    Public ReadOnly Property SolarGenerators As IReadOnlyCollection(Of SolarGenerator)
        Get
            Return _sGens.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddSolarGenerator(gen As SolarGenerator)
        AddSolarGenerator(gen, Nothing)
    End Sub

    Public Sub AddSolarGenerator(gen As SolarGenerator, spec As SolarGeneratorSpec)
        ValidateDict(_sGens, EMPTY_SGDICT).Add(gen, New Tuple(Of SolarGeneratorSpec, RenewableGeneratorStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveSolarGenerator(gen As SolarGenerator)
        _sGens.Remove(gen)
    End Sub

    Public Function GetSolarGeneratorSpecification(gen As SolarGenerator) As SolarGeneratorSpec
        Return SolarGeneratorSpecification(gen)
    End Function

    Public Property SolarGeneratorSpecification(gen As SolarGenerator) As SolarGeneratorSpec
        Get
            Return GetResultPair(gen, _sGens)?.First
        End Get
        Set(value As SolarGeneratorSpec)
            _sGens(gen).First = value
        End Set
    End Property

    Public Property SolarGeneratorStatistics(gen As SolarGenerator) As RenewableGeneratorStatistics
        Get
            Return GetResultPair(gen, _sGens)?.Second
        End Get
        Set(value As RenewableGeneratorStatistics)
            _sGens(gen).Second = value
        End Set
    End Property

    Public ReadOnly Property AllSolarGeneratorInfo() As IReadOnlyDictionary(Of SolarGenerator, Tuple(Of SolarGeneratorSpec, RenewableGeneratorStatistics))
        Get
            Return _sGens
        End Get
    End Property

#End Region

    ''' <summary>
    ''' True only if at least one solar, wind or hydro entry has a usable specification. Registered
    ''' generators with Nothing or IsNull specs do not count.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators As Boolean
        Get
            Return HasSolarGenerators OrElse HasWindGenerators OrElse HasHydroGenerators
        End Get
    End Property

    ''' <summary>
    ''' The fossil counterpart of HasRenewableGenerators: diesel, natural gas or propane, each
    ''' checked through CheckHasGens.
    ''' </summary>
    Public ReadOnly Property HasFossilGenerators As Boolean
        Get
            Return HasDieselGenerators OrElse HasNaturalGasGenerators OrElse HasPropaneGenerators
        End Get
    End Property

    ''' <summary>
    ''' Each Has* property answers through CheckHasGens, so it reflects usable specifications, not
    ''' mere registration.
    ''' </summary>
    Public ReadOnly Property HasDieselGenerators As Boolean
        Get
            Return CheckHasGens(_dGens)
        End Get
    End Property
    Public ReadOnly Property HasNaturalGasGenerators As Boolean
        Get
            Return CheckHasGens(_ngGens)
        End Get
    End Property
    Public ReadOnly Property HasPropaneGenerators As Boolean
        Get
            Return CheckHasGens(_pGens)
        End Get
    End Property
    Public ReadOnly Property HasSolarGenerators As Boolean
        Get
            Return CheckHasGens(_sGens)
        End Get
    End Property
    Public ReadOnly Property HasWindGenerators As Boolean
        Get
            Return CheckHasGens(_wGens)
        End Get
    End Property
    Public ReadOnly Property HasHydroGenerators As Boolean
        Get
            Return CheckHasGens(_hGens)
        End Get
    End Property

#Region "IHasBatteries implementation"

    ''' <summary>
    ''' Batteries reuse CheckHasGens; only the spec half of each pair is examined, so the name does
    ''' not limit it to generators.
    ''' </summary>
    Public ReadOnly Property HasBatteries As Boolean
        Get
            Return CheckHasGens(_bats)
        End Get
    End Property

    ''' <summary>
    ''' Batteries follow the same spec/statistics pattern as the generator regions, with
    ''' BatteryStatistics as the second half.
    ''' </summary>
    Public ReadOnly Property Batteries As IReadOnlyCollection(Of Battery)
        Get
            Return _bats.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddBattery(bat As Battery)
        AddBattery(bat, Nothing)
    End Sub

    Public Sub AddBattery(bat As Battery, spec As BatterySpec)
        ValidateDict(_bats, EMPTY_BTDICT).Add(bat, New Tuple(Of BatterySpec, BatteryStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveBattery(bat As Battery)
        _bats.Remove(bat)
    End Sub

    Public Function GetBatterySpecification(bat As Battery) As BatterySpec
        Return BatterySpecification(bat)
    End Function

    Public Property BatterySpecification(bat As Battery) As BatterySpec
        Get
            Return GetResultPair(bat, _bats)?.First
        End Get
        Set(value As BatterySpec)
            _bats(bat).First = value
        End Set
    End Property

    Public Property BatteryStatistics(bat As Battery) As BatteryStatistics
        Get
            Return GetResultPair(bat, _bats)?.Second
        End Get
        Set(value As BatteryStatistics)
            _bats(bat).Second = value
        End Set
    End Property

    Public ReadOnly Property AllBatteryInfo() As IReadOnlyDictionary(Of Battery, Tuple(Of BatterySpec, BatteryStatistics))
        Get
            Return _bats
        End Get
    End Property

#End Region

#Region "IHasInverters implementation"

    ''' <summary>
    ''' Inverters pair their spec with UnreliableOperableStatistics.
    ''' </summary>
    Public ReadOnly Property Inverters As IReadOnlyCollection(Of Inverter)
        Get
            Return _inverters.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddInverter(inv As Inverter)
        AddInverter(inv, Nothing)
    End Sub

    Public Sub AddInverter(inv As Inverter, spec As InverterSpec)
        ValidateDict(_inverters, EMPTY_INVDICT).Add(inv, New Tuple(Of InverterSpec, UnreliableOperableStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveInverter(inv As Inverter)
        _inverters.Remove(inv)
    End Sub

    Public Function GetInverterSpecification(inv As Inverter) As InverterSpec
        Return InverterSpecification(inv)
    End Function

    Public Property InverterSpecification(inv As Inverter) As InverterSpec
        Get
            Return GetResultPair(inv, _inverters)?.First
        End Get
        Set(value As InverterSpec)
            _inverters(inv).First = value
        End Set
    End Property

    Public Property InverterStatistics(inv As Inverter) As UnreliableOperableStatistics
        Get
            Return GetResultPair(inv, _inverters)?.Second
        End Get
        Set(value As UnreliableOperableStatistics)
            _inverters(inv).Second = value
        End Set
    End Property

    Public ReadOnly Property AllInverterInfo() As IReadOnlyDictionary(Of Inverter, Tuple(Of InverterSpec, UnreliableOperableStatistics))
        Get
            Return _inverters
        End Get
    End Property

#End Region

#Region "IHasUPSes implementation"

    ''' <summary>
    ''' UPS units pair a UPSSpec with BatteryStatistics, the same statistics type batteries use.
    ''' </summary>
    Public ReadOnly Property UninterruptiblePowerSupplies As IReadOnlyCollection(Of UninterruptiblePowerSupply)
        Get
            Return _upss.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddUPS(ups As UninterruptiblePowerSupply)
        AddUPS(ups, Nothing)
    End Sub

    Public Sub AddUPS(ups As UninterruptiblePowerSupply, spec As UPSSpec)
        ValidateDict(_upss, EMPTY_UPSDICT).Add(ups, New Tuple(Of UPSSpec, BatteryStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveUPS(ups As UninterruptiblePowerSupply)
        _upss.Remove(ups)
    End Sub

    Public Function GetUPSSpecification(ups As UninterruptiblePowerSupply) As UPSSpec
        Return UPSSpecification(ups)
    End Function

    Public Property UPSSpecification(ups As UninterruptiblePowerSupply) As UPSSpec
        Get
            Return GetResultPair(ups, _upss)?.First
        End Get
        Set(value As UPSSpec)
            _upss(ups).First = value
        End Set
    End Property

    Public Property UPSStatistics(ups As UninterruptiblePowerSupply) As BatteryStatistics
        Get
            Return GetResultPair(ups, _upss)?.Second
        End Get
        Set(value As BatteryStatistics)
            _upss(ups).Second = value
        End Set
    End Property

    Public ReadOnly Property AllUPSInfo() As IReadOnlyDictionary(Of UninterruptiblePowerSupply, Tuple(Of UPSSpec, BatteryStatistics))
        Get
            Return _upss
        End Get
    End Property

#End Region

#Region "IHasGeneratorSpecifications implementation"

    ''' <summary>
    ''' Sums each usable specification's Volume across all nine asset kinds. Load sections have no
    ''' specification and are not included.
    ''' </summary>
    Public ReadOnly Property TotalVolume As Double
        Get
            Return TotalSpecValue(Function(s) s.Volume)
        End Get
    End Property

    ''' <summary>
    ''' Same walk as TotalVolume, summing Weight.
    ''' </summary>
    Public ReadOnly Property TotalWeight As Double
        Get
            Return TotalSpecValue(Function(s) s.Weight)
        End Get
    End Property

    ''' <summary>
    ''' Adds the capital cost of the nine asset dictionaries as a Decimal. Load sections are not
    ''' part of the sum.
    ''' </summary>
    Public ReadOnly Property TotalCost As Decimal
        Get
            Return ComputeTotalCapitalCost(_dGens) + ComputeTotalCapitalCost(_pGens) + ComputeTotalCapitalCost(_ngGens) + _
                   ComputeTotalCapitalCost(_sGens) + ComputeTotalCapitalCost(_wGens) + ComputeTotalCapitalCost(_hGens) + _
                   ComputeTotalCapitalCost(_bats) + ComputeTotalCapitalCost(_upss) + ComputeTotalCapitalCost(_inverters)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Built from the load section keys only. Water-pump sections are absent if they came from the
    ''' constructor, but a section added later with AddLoadSection is included whatever its kind.
    ''' </summary>
    Public ReadOnly Property AggregatedFixedLoadProfile As Dictionary(Of Double, Double)
        Get
            Return UtilFuncs.ComputeAggregatedLoadProfile(LoadSections)
        End Get
    End Property

    ''' <summary>
    ''' Same as the untiered profile, with ofTier passed through to the aggregation.
    ''' </summary>
    Public ReadOnly Property AggregatedFixedLoadProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
        Get
            Return UtilFuncs.ComputeAggregatedLoadProfile(LoadSections, ofTier)
        End Get
    End Property

    ''' <summary>
    ''' The three-value tuple comes straight from UtilFuncs.ComputeLoadStats over the current load
    ''' sections.
    ''' </summary>
    Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
        Get
            Return UtilFuncs.ComputeLoadStats(LoadSections)
        End Get
    End Property

    Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
        Get
            Return UtilFuncs.ComputeLoadStats(LoadSections, ofTier)
        End Get
    End Property

    ''' <summary>
    ''' "Fixed" generation here is the sum of spec Capacity over usable diesel entries. For example,
    ''' two diesel units with capacities 50 and 30 plus one with a Nothing spec give 80.
    ''' </summary>
    <Description("The total amount of diesel generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedDieselGeneration As Double
        Get
            Return FixedGeneration(_dGens)
        End Get
    End Property

    ''' <summary>
    ''' Sums each usable diesel entry's statistics Energy. Every diesel entry with a usable spec
    ''' must already have statistics set or loaded, since Second is read without a null check.
    ''' </summary>
    Public ReadOnly Property TotalDieselEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_dGens)
        End Get
    End Property

    ''' <summary>
    ''' Capacity sum over usable natural gas specifications, computed the same way as the diesel
    ''' figure.
    ''' </summary>
    <Description("The total amount of natural gas generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedNaturalGasGeneration As Double
        Get
            Return FixedGeneration(_ngGens)
        End Get
    End Property

    ''' <summary>
    ''' Like the diesel total, this needs statistics on every natural gas entry that has a usable
    ''' spec.
    ''' </summary>
    Public ReadOnly Property TotalNaturalGasEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_ngGens)
        End Get
    End Property

    ''' <summary>
    ''' Capacity sum over usable propane specifications.
    ''' </summary>
    <Description("The total amount of propane generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedPropaneGeneration As Double
        Get
            Return FixedGeneration(_pGens)
        End Get
    End Property

    Public ReadOnly Property TotalPropaneEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_pGens)
        End Get
    End Property

    ''' <summary>
    ''' Capacity sum over usable solar specifications. The statistics half plays no part in it.
    ''' </summary>
    <Description("The total amount of solar generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedSolarGeneration As Double
        Get
            Return FixedGeneration(_sGens)
        End Get
    End Property

    ''' <summary>
    ''' Requires statistics on every solar entry with a usable spec.
    ''' </summary>
    Public ReadOnly Property TotalSolarEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_sGens)
        End Get
    End Property

    ''' <summary>
    ''' Capacity sum over usable wind specifications.
    ''' </summary>
    <Description("The total amount of wind generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedWindGeneration As Double
        Get
            Return FixedGeneration(_wGens)
        End Get
    End Property

    Public ReadOnly Property TotalWindEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_wGens)
        End Get
    End Property

    ''' <summary>
    ''' Capacity sum over usable hydro specifications.
    ''' </summary>
    <Description("The total amount of hydro generation on this bus that is not subject to modification by the model.")>
    Public ReadOnly Property FixedHydroGeneration As Double
        Get
            Return FixedGeneration(_hGens)
        End Get
    End Property

    ''' <summary>
    ''' Requires statistics on every hydro entry with a usable spec.
    ''' </summary>
    Public ReadOnly Property TotalHydroEnergyProduced As Double
        Get
            Return TotalEnergyProduced(_hGens)
        End Get
    End Property

    Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
        Get
            ' Returns Nothing instead of an empty collection when there is no Driver instance, so
            ' callers must handle a Nothing result.
            If (Driver.INSTANCE Is Nothing) Then Return Nothing
            Return UtilFuncs.GetUsedLoadTiers(LoadSections)
        End Get
    End Property

    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization)
        ' Forwards to the bus along with the site realization. With no bus attached, nothing is
        ' loaded.
        Bus?.LoadPropertyEntries(pe, sr)
    End Sub

    ''' <summary>
    ''' Packs the bus statistics and the statistics half of every non-empty asset dictionary into a
    ''' string-keyed DataStore, then files that store in the archive under the bus GUID.
    ''' </summary>
    Public Overridable Function SaveStatistics(into As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim sPack As New DataStore(Of String)()

        ' Written unconditionally, even when BusStatistics is Nothing, so LoadStatistics always
        ' finds this tag in a saved pack.
        sPack.AddObject("BusStatistics", BusStatistics)
        ' Empty groups, including the shared sentinels, are skipped entirely. The tag strings here
        ' must match the ones LoadStatistics reads, or that group's statistics are silently not
        ' restored.
        If Not _loadSects.IsNullOrEmpty Then sPack.AddObject("LoadSectionStats", ExtractStats(_loadSects))
        If Not _dGens.IsNullOrEmpty Then sPack.AddObject("DieselGenStats", ExtractStats(_dGens))
        If Not _pGens.IsNullOrEmpty Then sPack.AddObject("PropaneGenStats", ExtractStats(_pGens))
        If Not _ngGens.IsNullOrEmpty Then sPack.AddObject("NatGasGenStats", ExtractStats(_ngGens))
        If Not _wGens.IsNullOrEmpty Then sPack.AddObject("WindGenStats", ExtractStats(_wGens))
        If Not _hGens.IsNullOrEmpty Then sPack.AddObject("HydroGenStats", ExtractStats(_hGens))
        If Not _sGens.IsNullOrEmpty Then sPack.AddObject("SolarGenStats", ExtractStats(_sGens))
        If Not _bats.IsNullOrEmpty Then sPack.AddObject("BatteryStats", ExtractStats(_bats))
        If Not _inverters.IsNullOrEmpty Then sPack.AddObject("InverterStats", ExtractStats(_inverters))
        If Not _upss.IsNullOrEmpty Then sPack.AddObject("UPSStats", ExtractStats(_upss))

        ' The bus GUID string is the key LoadStatistics looks up, so several bus realizations can
        ' be saved side by side in one archive node.
        into.AddObject(Bus.GUID.ToString(), sPack)
        Return errLog
    End Function

    ''' <summary>
    ''' Reverses SaveStatistics: finds this bus's pack by GUID, restores BusStatistics, and then
    ''' copies each saved group's statistics onto the assets with matching GUIDs.
    ''' </summary>
    Public Overridable Function LoadStatistics(from As IInputArchiveNode, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' When no pack is stored under this bus's GUID, the method returns early and leaves every
        ' existing statistic untouched.
        Dim sPack As DataStore(Of String) = ExtractObject(Of DataStore(Of String))(from, Bus.GUID.ToString(), Nothing, errLog, "Microgrid Realization", "No Statistics Recorded")
        If sPack Is Nothing Then Return errLog

        Dim fltV As Object = Nothing
        sPack.TryGetObject("BusStatistics", fltV)
        ' TryCast turns a missing tag or an object of another type into Nothing, and that value
        ' replaces whatever BusStatistics held before.
        BusStatistics = TryCast(fltV, BusStatistics)

        ' Each group is restored on its own; a missing or mistyped tag skips only that group.
        ResolveStatistics("LoadSectionStats", sPack, _loadSects)
        ResolveStatistics("DieselGenStats", sPack, _dGens)
        ResolveStatistics("PropaneGenStats", sPack, _pGens)
        ResolveStatistics("NatGasGenStats", sPack, _ngGens)
        ResolveStatistics("WindGenStats", sPack, _wGens)
        ResolveStatistics("HydroGenStats", sPack, _hGens)
        ResolveStatistics("SolarGenStats", sPack, _sGens)
        ResolveStatistics("BatteryStats", sPack, _bats)
        ResolveStatistics("InverterStats", sPack, _inverters)
        ResolveStatistics("UPSStats", sPack, _upss)

        Return errLog
    End Function

#Region "Utility Functions"

    ''' <summary>
    ''' Returns True at the first pair whose spec is neither Nothing nor IsNull. An empty
    ''' dictionary, or one such as {gen1: Nothing spec, gen2: IsNull spec}, gives False.
    ''' </summary>
    Private Shared Function CheckHasGens(Of GenT, SpecT As Specification, StatT)(genDict As Dictionary(Of GenT, Tuple(Of SpecT, StatT))) As Boolean
        For Each kvp As KeyValuePair(Of GenT, Tuple(Of SpecT, StatT)) In genDict
            Dim spec As SpecT = kvp.Value.First
            If (spec IsNot Nothing) AndAlso (Not spec.IsNull) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Shared lookup behind every spec and statistics getter. It returns the whole pair, or Nothing
    ''' when the entity is not in the dictionary.
    ''' </summary>
    Private Shared Function GetResultPair(Of EntT, SpecT, StatT)(ent As EntT, cont As IReadOnlyDictionary(Of EntT, Tuple(Of SpecT, StatT))) As Tuple(Of SpecT, StatT)
        Dim res As Tuple(Of SpecT, StatT) = Nothing
        cont.TryGetValue(ent, res)
        Return res
    End Function

    ''' <summary>
    ''' Sorts the keys with StringIdentifiedComparer before combining, so the result depends on
    ''' which assets and specs are held, not on the dictionary's enumeration order. Each step folds
    ''' in the asset's StringID and its spec's StringID.
    ''' </summary>
    Private Shared Function ExecuteRealHash(Of KeyT As IStringIdentified, SpecT As IStringIdentified, StatT)(seed As Integer,
                                                                                                             col As IReadOnlyDictionary(Of KeyT, Tuple(Of SpecT, StatT))) As Integer
        ' Copies the keys into a new list, so sorting it leaves the dictionary untouched.
        Dim keys As New List(Of KeyT)(col.Keys)
        keys.Sort(StringIdentifiedComparer(Of KeyT).INSTANCE)
        For Each k As KeyT In keys
            seed = Common.Util.UtilFuncs.HashCombine(seed, k.StringID, col(k).First.StringID)
        Next
        Return seed
    End Function

    ''' <summary>
    ''' Keys-only variant for dictionaries whose values are not spec pairs, such as the load
    ''' sections: only each key's StringID is folded in, in sorted order.
    ''' </summary>
    Private Shared Function ExecuteRealHash(Of KeyT As IStringIdentified, StatT)(seed As Integer, col As IReadOnlyDictionary(Of KeyT, StatT)) As Integer
        Dim keys As New List(Of KeyT)(col.Keys)
        keys.Sort(StringIdentifiedComparer(Of KeyT).INSTANCE)
        For Each k As KeyT In keys
            seed = Common.Util.UtilFuncs.HashCombine(seed, k.StringID)
        Next
        Return seed
    End Function

    ''' <summary>
    ''' Takes the field ByRef so it can swap the caller's field from the shared sentinel to a
    ''' private UIDDictionary, and returns that dictionary so callers can Add in one expression.
    ''' </summary>
    Private Shared Function ValidateDict(Of AssetT As IUniquelyIdentified,
                                            SpecT, StatT)(ByRef dict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)),
                                                          ByVal emptyDict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)),
                                                          Optional ByVal initCap As Int32 = 2) As Dictionary(Of AssetT, Tuple(Of SpecT, StatT))
        ' The check is by reference: a real dictionary that is merely empty is kept, and only the
        ' shared sentinel is replaced.
        If dict Is emptyDict Then dict = New UIDDictionary(Of AssetT, Tuple(Of SpecT, StatT))(initCap)
        Return dict
    End Function

    ''' <summary>
    ''' Applies one spec accessor across all nine asset dictionaries and adds the results, so
    ''' TotalVolume and TotalWeight share a single walk.
    ''' </summary>
    Private Function TotalSpecValue(valFunc As Func(Of Specification, Double)) As Double
        Return ComputeSumOfValues(_dGens, valFunc) + ComputeSumOfValues(_pGens, valFunc) + ComputeSumOfValues(_ngGens, valFunc) +
               ComputeSumOfValues(_sGens, valFunc) + ComputeSumOfValues(_wGens, valFunc) + ComputeSumOfValues(_hGens, valFunc) +
               ComputeSumOfValues(_bats, valFunc) + ComputeSumOfValues(_upss, valFunc) + ComputeSumOfValues(_inverters, valFunc)
    End Function

    ''' <summary>
    ''' Skips pairs whose spec is Nothing or IsNull, so assets registered without a usable
    ''' specification add 0.
    ''' </summary>
    Private Shared Function ComputeSumOfValues(Of GenT, SpecT As Specification, StatT)(col As Dictionary(Of GenT, Tuple(Of SpecT, StatT)),
                                                                                      valFunc As Func(Of SpecT, Double)) As Double
        Dim total As Double = 0
        For Each p As Tuple(Of SpecT, StatT) In col.Values
            If (p.First IsNot Nothing) AndAlso (Not p.First.IsNull) Then total += valFunc(p.First)
        Next
        Return total
    End Function

    ''' <summary>
    ''' Only pairs with a usable spec contribute, and their statistics' Energy is summed. The
    ''' statistics half must be non-Nothing for those pairs.
    ''' </summary>
    Private Shared Function TotalEnergyProduced(Of SpecT As GeneratorSpec, GenT As ISpecified(Of SpecT), StatT As GeneratorStatistics)(gens As IReadOnlyDictionary(Of GenT, Tuple(Of SpecT, StatT))) As Double
        Dim total As Double = 0
        For Each p As Tuple(Of SpecT, StatT) In gens.Values
            If (p.First IsNot Nothing) AndAlso (Not p.First.IsNull) Then
                total += p.Second.Energy.Sum
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Adds spec Capacity for usable pairs and never reads the statistics, so it works before any
    ''' simulation results exist.
    ''' </summary>
    Private Shared Function FixedGeneration(Of SpecT As GeneratorSpec, GenT As ISpecified(Of SpecT), StatT)(gens As IReadOnlyDictionary(Of GenT, Tuple(Of SpecT, StatT))) As Double
        Dim total As Double = 0
        For Each p As Tuple(Of SpecT, StatT) In gens.Values
            If (p.First IsNot Nothing) AndAlso (Not p.First.IsNull) Then
                total += DirectCast(p.First, GeneratorSpec).Capacity
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Tag-based entry point for plain asset-to-statistics dictionaries (load sections). A missing
    ''' tag or a value of another type leaves results unchanged.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified,
                                           StatT)(dictTag As String,
                                                  sPack As DataStore(Of String),
                                                  results As Dictionary(Of AssetT, StatT))
        Dim dictV As Object = Nothing
        sPack.TryGetObject(dictTag, dictV)
        Dim typedDict As Dictionary(Of Guid, StatT) = TryCast(dictV, Dictionary(Of Guid, StatT))
        If typedDict IsNot Nothing Then ResolveStatistics(typedDict, results)
    End Sub

    ''' <summary>
    ''' Tag-based entry point for spec/statistics pair dictionaries. Only the statistics halves are
    ''' restored, and the specs stay as they were.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified,
                                           SpecT,
                                           StatT)(dictTag As String,
                                                  sPack As DataStore(Of String),
                                                  results As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)))
        Dim dictV As Object = Nothing
        sPack.TryGetObject(dictTag, dictV)
        ' The stored object must be exactly a Dictionary(Of Guid, StatT), which is the shape
        ' ExtractStats produces; anything else fails the TryCast and the group is skipped.
        Dim typedDict As Dictionary(Of Guid, StatT) = TryCast(dictV, Dictionary(Of Guid, StatT))
        If typedDict IsNot Nothing Then ResolveStatistics(typedDict, results)
    End Sub

    ''' <summary>
    ''' Matches saved GUIDs against asset GUIDs with a nested scan. Saved entries with no matching
    ''' asset are ignored, and assets with no saved entry keep their current statistics.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified,
                                           SpecT,
                                           StatT)(fromDict As Dictionary(Of Guid, StatT),
                                                  intoDict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)))
        For Each kvp In fromDict
            For Each assetKvp In intoDict
                If kvp.Key = assetKvp.Key.GUID Then
                    ' Changes the existing pair in place rather than replacing the dictionary
                    ' value, so the assignment does not alter the dictionary itself.
                    assetKvp.Value.Second = kvp.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Plain-dictionary counterpart: the matching key's value is replaced through the indexer.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified, StatT)(fromDict As Dictionary(Of Guid, StatT),
                                                                                  intoDict As Dictionary(Of AssetT, StatT))
        Dim assetColl As Dictionary(Of AssetT, StatT).KeyCollection = intoDict.Keys
        For Each kvp In fromDict
            For Each asset As AssetT In assetColl
                If kvp.Key = asset.GUID Then
                    ' The Exit For right after the write stops the inner scan at the first GUID
                    ' match, so the key enumeration never advances after intoDict has been written
                    ' to.
                    intoDict(asset) = kvp.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Flattens a pair dictionary into GUID-to-statistics, dropping the specs. It returns Nothing
    ''' for an empty dictionary, though SaveStatistics already skips empty groups.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As IUniquelyIdentified, SpecT, StatT)(dict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT))) As Dictionary(Of Guid, StatT)
        If dict.Count = 0 Then Return Nothing

        Dim res As New Dictionary(Of Guid, StatT)(dict.Count)
        For Each kvp As KeyValuePair(Of AssetT, Tuple(Of SpecT, StatT)) In dict
            ' Dictionary.Add throws if two assets share a GUID.
            res.Add(kvp.Key.GUID, kvp.Value.Second)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Same flattening for plain asset-to-statistics dictionaries; the statistics are stored as
    ''' they are, Nothing included.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As IUniquelyIdentified, StatT)(dict As Dictionary(Of AssetT, StatT)) As Dictionary(Of Guid, StatT)
        If dict.Count = 0 Then Return Nothing

        Dim res As New Dictionary(Of Guid, StatT)(dict.Count)
        For Each kvp As KeyValuePair(Of AssetT, StatT) In dict
            res.Add(kvp.Key.GUID, kvp.Value)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Builds the initial pair dictionary for one asset kind from the bus's asset list. An asset
    ''' with exactly one specification is paired with it; an asset with zero or several
    ''' specifications gets a Nothing spec. For example, with items having one normal spec, one
    ''' IsNull spec, and two specs, the result holds the first with its spec, drops the second
    ''' (skipNulls defaults to True), and keeps the third with Nothing.
    ''' </summary>
    Private Shared Function MakeDictionary(Of T As {ISpecified(Of SpecT), IUniquelyIdentified}, SpecT As Specification, StatT)(fromList As IReadOnlyCollection(Of T),
                                                                                                              emptyDict As Dictionary(Of T, Tuple(Of SpecT, StatT)),
                                                                                                              Optional skipNulls As Boolean = True) As Dictionary(Of T, Tuple(Of SpecT, StatT))
        ' An empty list yields the shared sentinel, which lets ValidateDict recognize the group as
        ' unallocated later.
        If fromList.Count = 0 Then Return emptyDict

        Dim res As New UIDDictionary(Of T, Tuple(Of SpecT, StatT))(fromList.Count)
        For Each itm In fromList
            Dim spec As SpecT = Nothing
            If itm.Specifications.Count = 1 Then
                spec = itm.Specifications(0)

                ' Only a single IsNull spec can cause a skip; assets without exactly one spec are
                ' always added.
                If spec.IsNull Then
                    If skipNulls Then Continue For
                End If
            End If
            res.Add(itm, New Tuple(Of SpecT, StatT)(spec, Nothing))
        Next
        Return res
    End Function

    ''' <summary>
    ''' The realization keeps a reference to the source bus and copies its priority. The
    ''' dictionaries start with specs taken from the bus, and every statistic starts as Nothing.
    ''' </summary>
    Public Sub New(fromBus As Bus)
        MyBase.New(fromBus, True)

        Me.Bus = fromBus

        ' Capacity is sized from the full section count, including water pumps that the loop below
        ' leaves out. If every section is a water pump, the result is an empty private dictionary,
        ' not the sentinel.
        Me._loadSects = If(fromBus.LoadSections.Count = 0, EMPTY_LSDICT, New UIDDictionary(Of ILoadSection, LoadSectionStatistics)(fromBus.LoadSections.Count))
        For Each ls As ILoadSection In fromBus.LoadSections
            ' Water-pump sections are not carried into the realization, so the load profile and
            ' load statistics properties never see them.
            If Not ls.IsWaterPump Then Me._loadSects.Add(ls, Nothing)
        Next

        ' Each asset kind gets its own sentinel when the bus has none of that kind.
        _dGens = MakeDictionary(fromBus.DieselGenerators, EMPTY_DGDICT)
        _ngGens = MakeDictionary(fromBus.NaturalGasGenerators, EMPTY_NGDICT)
        _pGens = MakeDictionary(fromBus.PropaneGenerators, EMPTY_PDICT)
        _wGens = MakeDictionary(fromBus.WindGenerators, EMPTY_WGDICT)
        _hGens = MakeDictionary(fromBus.HydroGenerators, EMPTY_HGDICT)
        _sGens = MakeDictionary(fromBus.SolarGenerators, EMPTY_SGDICT)
        _bats = MakeDictionary(fromBus.Batteries, EMPTY_BTDICT)
        _inverters = MakeDictionary(fromBus.Inverters, EMPTY_INVDICT)
        _upss = MakeDictionary(fromBus.UninterruptiblePowerSupplies, EMPTY_UPSDICT)

        ' Priority is copied once. Later changes to the bus's priority are not reflected here.
        Me.Priority = fromBus.Priority
    End Sub

#End Region

#End Region

End Class
