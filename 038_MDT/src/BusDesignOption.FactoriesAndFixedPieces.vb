' Provides BusDesignOption's copy constructor and its per-kind asset factories, and defines
' FixedPieces, which holds assets mapped to their specs and answers queries over all of them
' together. The copy constructor clones the source bus into the target microgrid and hands that
' clone to the base constructor. It then records the old-to-new bus GUID pair and duplicates each
' asset collection into this instance's own lists. Each factory builds one asset attached to this
' option's bus, with a name produced from the matching existing collection. FixedPieces keys nine
' dictionaries by asset and keeps load sections apart, and its membership, bounds, cost and
' reliability queries each run over a fixed set of those collections.
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Progress
Imports Common.Random
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Units
Imports Common.Util

Partial Public Class BusDesignOption
    Inherits BusEntity

    ''' <summary>
    ''' Builds this option from copy for forMG: copy's bus is cloned (keeping its UID when copyUID
    ''' is True), and the clone goes to the base constructor together with copy and copyUID.
    ''' </summary>
    Public Sub New(copy As BusDesignOption, forMG As Microgrid, Optional copyUID As Boolean = False)
        MyBase.New(copy, CType(copy.Bus.Clone(forMG, copyUID), Bus), copyUID)
        ' Runs before any DuplicateAll call, so the private collections are tied up before they
        ' are filled.
        TieAllCollections()
        ' Stores this option's bus GUID under the source bus's GUID in IDMapManager, and does so
        ' before any asset is duplicated.
        IDMapManager(copy.Bus.GUID) = myBus.GUID
        ' Each DuplicateAll reads one of copy's public collections and fills the matching private
        ' field of this instance, passing copyUID through. The ten calls cover load sections, six
        ' generator kinds, batteries, inverters and UPS units.
        Me.DuplicateAll(Of ILoadSection)(copy.LoadSections, myLoadSects, copyUID)
        Me.DuplicateAll(Of DieselGenerator)(copy.DieselGenerators, myDGens, copyUID)
        Me.DuplicateAll(Of NaturalGasGenerator)(copy.NaturalGasGenerators, myNGGens, copyUID)
        Me.DuplicateAll(Of PropaneGenerator)(copy.PropaneGenerators, myPGens, copyUID)
        Me.DuplicateAll(Of SolarGenerator)(copy.SolarGenerators, mySGens, copyUID)
        Me.DuplicateAll(Of WindGenerator)(copy.WindGenerators, myWGens, copyUID)
        Me.DuplicateAll(Of HydroGenerator)(copy.HydroGenerators, myHGens, copyUID)
        Me.DuplicateAll(Of Battery)(copy.Batteries, myBats, copyUID)
        Me.DuplicateAll(Of Inverter)(copy.Inverters, myInverters, copyUID)
        Me.DuplicateAll(Of UninterruptiblePowerSupply)(copy.UninterruptiblePowerSupplies, myUPSs, copyUID)
    End Sub

    ''' <summary>
    ''' Builds a load section on this option's bus, named by GenerateTempName from the base text and
    ''' the current contents of myLoadSects. The name therefore depends on what the collection holds
    ''' when this is called. The other factories below follow the same pattern, each with its own
    ''' base text and collection.
    ''' </summary>
    Private Function CreateLoadSection() As ILoadSection
        Return New LoadSection(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of ILoadSection)("Load Section", 1, myLoadSects, False, False))
    End Function

    Private Function CreateDieselGenerator() As DieselGenerator
        Return New DieselGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of DieselGenerator)("Diesel Generator", 1, myDGens, False, False))
    End Function

    Private Function CreateNaturalGasGenerator() As NaturalGasGenerator
        Return New NaturalGasGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of NaturalGasGenerator)("Natural Gas Generator", 1, myNGGens, False, False))
    End Function

    Private Function CreatePropaneGenerator() As PropaneGenerator
        Return New PropaneGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of PropaneGenerator)("Propane Generator", 1, myPGens, False, False))
    End Function

    Private Function CreateSolarGenerator() As SolarGenerator
        Return New SolarGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of SolarGenerator)("Solar Generator", 1, mySGens, False, False))
    End Function

    Private Function CreateWindGenerator() As WindGenerator
        Return New WindGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of WindGenerator)("Wind Generator", 1, myWGens, False, False))
    End Function

    Private Function CreateHydroGenerator() As HydroGenerator
        Return New HydroGenerator(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of HydroGenerator)("Hydro Generator", 1, myHGens, False, False))
    End Function

    Private Function CreateBattery() As Battery
        Return New Battery(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of Battery)("Battery", 1, myBats, False, False))
    End Function

    Private Function CreateInverter() As Inverter
        Return New Inverter(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of Inverter)("Inverter", 1, myInverters, False, False))
    End Function

    Private Function CreateUninterruptiblePowerSupply() As UninterruptiblePowerSupply
        Return New UninterruptiblePowerSupply(Me.Bus, Common.Identified.UtilFuncs.GenerateTempName(Of UninterruptiblePowerSupply)("Uninterruptible Power Supply", 1, myUPSs, False, False))
    End Function


#Region "StaticFixedPieces & RealFixedPieces"

    Partial Public Class FixedPieces

        ''' <summary>
        ''' Shared and ReadOnly, so it can be assigned only by a shared initializer or shared
        ''' constructor. Every caller then sees the same instance.
        ''' </summary>
        Public Shared ReadOnly EMPTY As FixedPieces

        ''' <summary>
        ''' Each asset-kind dictionary is created once per FixedPieces with the argument 3. Keys are
        ''' assets and values are their specs. Being ReadOnly, the property's dictionary reference
        ''' cannot be replaced.
        ''' </summary>
        Public ReadOnly Property DieselGenerators() As New UIDDictionary(Of DieselGenerator, DieselGeneratorSpec)(3)

        Public ReadOnly Property NaturalGasGenerators() As New UIDDictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(3)

        Public ReadOnly Property PropaneGenerators() As New UIDDictionary(Of PropaneGenerator, PropaneGeneratorSpec)(3)

        Public ReadOnly Property WindGenerators() As New UIDDictionary(Of WindGenerator, WindGeneratorSpec)(3)

        Public ReadOnly Property HydroGenerators() As New UIDDictionary(Of HydroGenerator, HydroGeneratorSpec)(3)

        Public ReadOnly Property SolarGenerators() As New UIDDictionary(Of SolarGenerator, SolarGeneratorSpec)(3)

        Public ReadOnly Property Batteries() As New UIDDictionary(Of Battery, BatterySpec)(3)

        Public ReadOnly Property Inverters() As New UIDDictionary(Of Inverter, InverterSpec)(3)

        Public ReadOnly Property UPSs() As New UIDDictionary(Of UninterruptiblePowerSupply, UPSSpec)(3)

        ''' <summary>
        ''' Unlike the dictionaries, this has no initializer, so it stays Nothing until it is
        ''' assigned, and it is passed as-is to the queries that include it.
        ''' </summary>
        Public Property LoadSections As IReadOnlyKeyedCollection(Of System.Guid, ILoadSection)

        ''' <summary>
        ''' Casts asset to IUniquelyIdentified and searches LoadSections plus the key sets of all
        ''' nine dictionaries. Spec values are never searched.
        ''' </summary>
        Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(asset As AssetT) As Boolean
            Return FindAsset(CType(asset, Common.Identified.IUniquelyIdentified),
                             LoadSections, DieselGenerators.Keys, NaturalGasGenerators.Keys,
                             WindGenerators.Keys, HydroGenerators.Keys,
                             SolarGenerators.Keys, Batteries.Keys, Inverters.Keys, UPSs.Keys, PropaneGenerators.Keys)
        End Function


        ''' <summary>
        ''' Overridable; gathers bounds over the same ten collections that ContainsAsset searches,
        ''' LoadSections included.
        ''' </summary>
        Public Overridable Function ComputeBounds() As System.Drawing.RectangleF
            Return UtilFuncs.ComputeBounds(LoadSections, DieselGenerators.Keys, NaturalGasGenerators.Keys,
                             WindGenerators.Keys, HydroGenerators.Keys,
                             SolarGenerators.Keys, Batteries.Keys, Inverters.Keys, UPSs.Keys, PropaneGenerators.Keys)
        End Function

        ''' <summary>
        ''' Sums ComputeTotalCapitalCost over the nine asset dictionaries. Each whole dictionary,
        ''' specs included, is passed in. LoadSections adds nothing, and with every dictionary empty
        ''' the total is whatever those nine calls give for empty input.
        ''' </summary>
        Public ReadOnly Property FixedCost As Decimal
            Get
                Dim rVal As Decimal =
                    ComputeTotalCapitalCost(DieselGenerators) _
                    + ComputeTotalCapitalCost(NaturalGasGenerators) _
                    + ComputeTotalCapitalCost(PropaneGenerators) _
                    + ComputeTotalCapitalCost(WindGenerators) _
                    + ComputeTotalCapitalCost(HydroGenerators) _
                    + ComputeTotalCapitalCost(SolarGenerators) _
                    + ComputeTotalCapitalCost(Batteries) _
                    + ComputeTotalCapitalCost(Inverters) _
                    + ComputeTotalCapitalCost(UPSs)
                Return rVal
            End Get
        End Property

        ''' <summary>
        ''' Appends fragile elements found among the nine asset key sets to into and returns that
        ''' same collection. A caller can therefore pass one collection through several calls to
        ''' accumulate results. When into is Nothing, a new list with initial capacity 64 is used
        ''' instead. Load sections are not scanned.
        ''' </summary>
        Public Function GatherAllFragileElements(Optional into As Common.Collections.ICollection(Of IFragile) = Nothing) As IEnumerable(Of IFragile)
            If into Is Nothing Then into = New Common.Collections.List(Of IFragile)(64)
            UtilFuncs.GatherAllFragileElements(into, Batteries.Keys, DieselGenerators.Keys, NaturalGasGenerators.Keys, UPSs.Keys, WindGenerators.Keys, HydroGenerators.Keys, SolarGenerators.Keys, Inverters.Keys, PropaneGenerators.Keys)
            Return into
        End Function

        ''' <summary>
        ''' Checks the same nine key sets as GatherAllFragileElements, again leaving LoadSections
        ''' out.
        ''' </summary>
        Public ReadOnly Property HasAnyFragility() As Boolean
            Get
                Return UtilFuncs.HasAnyFragility(Batteries.Keys, DieselGenerators.Keys, NaturalGasGenerators.Keys, UPSs.Keys, WindGenerators.Keys, HydroGenerators.Keys, SolarGenerators.Keys, Inverters.Keys, PropaneGenerators.Keys)
            End Get
        End Property

        ''' <summary>
        ''' Collects elements that can fail with a FailureMode, one call per asset kind. Results are
        ''' appended in the order batteries, diesel, natural gas, UPS, wind, hydro, solar,
        ''' inverters, propane. As above, a Nothing into is replaced by a new list of capacity 64,
        ''' and the same collection is returned.
        ''' </summary>
        Public Function GatherAllFailureElements(Optional into As Common.Collections.ICollection(Of IUnreliable(Of FailureMode)) = Nothing) As IEnumerable(Of IUnreliable(Of FailureMode))
            If into Is Nothing Then into = New Common.Collections.List(Of IUnreliable(Of FailureMode))(64)
            UtilFuncs.GatherAllFailureElements(into, Batteries.Keys)
            UtilFuncs.GatherAllFailureElements(into, DieselGenerators.Keys)
            UtilFuncs.GatherAllFailureElements(into, NaturalGasGenerators.Keys)
            UtilFuncs.GatherAllFailureElements(into, UPSs.Keys)
            UtilFuncs.GatherAllFailureElements(into, WindGenerators.Keys)
            UtilFuncs.GatherAllFailureElements(into, HydroGenerators.Keys)
            UtilFuncs.GatherAllFailureElements(into, SolarGenerators.Keys)
            UtilFuncs.GatherAllFailureElements(into, Inverters.Keys)
            UtilFuncs.GatherAllFailureElements(into, PropaneGenerators.Keys)
            Return into
        End Function

    End Class

#End Region 'StaticFixedPieces & RealFixedPieces

End Class 'BusDesignOption
