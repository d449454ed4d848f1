' Holds one chosen design of a microgrid and its simulated results. Lines, switches, transformers
' and diesel and propane tanks each map to a pair of chosen specification and statistics. Nodes,
' paths and thermal loads carry statistics only, and each bus has a BusRealization that owns its
' generators, batteries, inverters, UPSs and load sections. The Microgrid constructor seeds every
' collection, preselects a spec where an asset offers exactly one, and installs design options
' that have a single choice; callers then set specs and statistics through the indexed properties.
' Totals of cost, weight, volume and generation add this object's own specs to sums over its bus
' realizations. SaveStatistics and LoadStatistics write and read the statistics under the
' microgrid's GUID, matching them back by GUID and, for paths, by node pair, GUID or PropertyHash.
Imports System.ComponentModel
Imports MDT.DesignOptimmization
Imports MDT.Microgrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Util

''' <summary>
''' Represents a single feasible solution to a Microgrid Design Problem, including
''' the selected design options, all microgrid assets, flows throughout the microgrid
''' for a set period of time, along with all final operational statistics for that 
''' period of time.
''' </summary>
Public Class MicrogridRealization
    Inherits BasicUniquelyIdentified

#Region "Constants"

    ''' <summary>
    ''' Texts for the Description attributes on the fixed and total cost and volume properties;
    ''' FixedVolumeDescription and FixedCostDescription return two of them directly.
    ''' </summary>
    Public Const FIXED_COST_DESC As String = "The total cost of all non-variable assets and components of this microgrid solution"
    Public Const FIXED_VOL_DESC As String = "The total volume of all non-variable assets and components of this microgrid solution"
    Public Const TOTAL_COST_DESC As String = "The total cost of all assets and components of this microgrid solution"

    ''' <summary>
    ''' Description texts for the FixedXxxGeneration properties, one per generation kind; each
    ''' property's *Description companion reads them back through GetDisplayValue by property name.
    ''' </summary>
    Public Const FIXED_DGEN_DESC As String = "The total amount of diesel generation on this grid that is not subject to modification by the model."
    Public Const FIXED_NGEN_DESC As String = "The total amount of natural gas generation on this grid that is not subject to modification by the model."
    Public Const FIXED_PGEN_DESC As String = "The total amount of propane generation on this grid that is not subject to modification by the model."
    Public Const FIXED_SGEN_DESC As String = "The total amount of solar generation on this grid that is not subject to modification by the model."
    Public Const FIXED_WGEN_DESC As String = "The total amount of wind generation on this grid that is not subject to modification by the model."
    Public Const FIXED_HGEN_DESC As String = "The total amount of hydro generation on this grid that is not subject to modification by the model."

    ''' <summary>
    ''' Used by the Description attributes on TotalWeight and TotalVolume, whose *Description
    ''' properties look the text up by name.
    ''' </summary>
    Public Const TOT_WGHT_DESC As String = "The total weight of all assets and components of this microgrid solution"
    Public Const TOT_VOL_DESC As String = "The total volume of all assets and components of this microgrid solution"

    ''' <summary>
    ''' Keys of the entries inside the per-microgrid DataStore. SaveStatistics writes under them and
    ''' LoadStatistics reads under them, so both sides must use the same strings; changing one
    ''' leaves statistics saved under the old key unreadable.
    ''' </summary>
    Private Const GRID_STATS_TAG As String = "GridStatistics"
    Private Const LINE_STATS_TAG As String = "LineStats"
    Private Const PATH_STATS_TAG As String = "PathStats"
    Private Const NODE_STATS_TAG As String = "NodeStats"
    Private Const SW_STATS_TAG As String = "SwitchStats"
    Private Const TRANS_STATS_TAG As String = "TransformerStats"
    Private Const DTANK_STATS_TAG As String = "DieselTankStats"
    Private Const PTANK_STATS_TAG As String = "PropaneTankStats"
    Private Const TLOAD_STATS_TAG As String = "ThermalLoadStats"

    ''' <summary>
    ''' Controller statistics keys; SaveStatistics writes these three unconditionally, even when the
    ''' property is Nothing.
    ''' </summary>
    Private Const MG_CONT_STATS_TAG As String = "MGControllerStats"
    Private Const STRT_CONT_STATS_TAG As String = "StartControllerStats"
    Private Const TIED_CONT_STATS_TAG As String = "TiedControllerStats"

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Chosen realization per design option. SetRealization creates it on first use, so it stays
    ''' Nothing until an option is selected or installed.
    ''' </summary>
    Private _desOptSels As IKeyedCollection(Of MicrogridDesignOption, MicrogridDesignOptionRealization)
    ''' <summary>
    ''' Statistics per node. Keys come from the microgrid's nodes, skipping Nothing entries, and
    ''' values stay Nothing until set or loaded.
    ''' </summary>
    Private ReadOnly _nodes As Dictionary(Of Node, NodeStatistics)
    ''' <summary>
    ''' One BusRealization per bus, keyed by GUID. Every generator, battery, inverter, UPS and
    ''' load-section figure in this class is gathered from here.
    ''' </summary>
    Private ReadOnly _busses As UIDKeyedCollection(Of BusRealization)
    ''' <summary>
    ''' Each line maps to a mutable pair: First is the chosen LineSpec, or Nothing while unchosen,
    ''' and Second is its statistics. Setters change the pair in place, so any holder of the pair
    ''' sees the update.
    ''' </summary>
    Private ReadOnly _lines As Dictionary(Of Line, Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics))
    ''' <summary>
    ''' Switches, transformers and both tank kinds use the same spec/statistics pair layout as
    ''' lines, with their own spec and statistics types.
    ''' </summary>
    Private ReadOnly _switches As Dictionary(Of Switch, Tuple(Of SwitchSpec, UnreliableOperableStatistics))
    ''' <summary>
    ''' Thermal loads have no specification, only statistics.
    ''' </summary>
    Private ReadOnly _thermLoads As Dictionary(Of ThermalLoad, ThermalLoadStatistics)
    Private ReadOnly _transformers As Dictionary(Of Transformer, Tuple(Of TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics))
    Private ReadOnly _dieselTanks As Dictionary(Of DieselTank, Tuple(Of DieselTankSpec, DieselTankStatistics))
    Private ReadOnly _propaneTanks As Dictionary(Of PropaneTank, Tuple(Of PropaneTankSpec, PropaneTankStatistics))
    ''' <summary>
    ''' Starts empty after construction. LoadStatistics fills it from BuildAllPaths, and callers can
    ''' add paths directly.
    ''' </summary>
    Private ReadOnly _paths As Dictionary(Of Path, PathStatistics)
    ''' <summary>
    ''' Cache behind FixedLoadValues; Nothing until that property is first read.
    ''' </summary>
    Private _lStatCache As Tuple(Of Double, Double, Double) = Nothing

#End Region

#Region "Properties"

    ''' <summary>
    ''' The microgrid this realization was built from. FixedVolume, FixedWeight, FixedCost, ToString
    ''' and the save/load key all read it.
    ''' </summary>
    Public Property Microgrid As Microgrid

    ''' <summary>
    ''' Whole-grid results. They are saved and loaded under GRID_STATS_TAG and, when set, add their
    ''' own rows in LoadPropertyEntries.
    ''' </summary>
    Public Property GridStatistics As GridStatistics

    Public Property MicrogridControllerStatistics As MicrogridControllerStatistics

    Public Property StartupControllerStatistics As StartupControllerStatistics

    Public Property GridTiedControllerStatistics As GridTiedControllerStatistics

#End Region

#Region "Functions"

    ''' <summary>
    ''' Identity hash built from which assets are present and which spec each holds, not from any
    ''' statistics; paths and thermal loads take no part. The order of the calls below is part of
    ''' the value, so reordering them changes every hash.
    ''' </summary>
    Public Function MakeRealizationHash() As Integer
        Dim retInt As Integer = 0

        retInt = ExecuteRealHash(retInt, _lines)
        retInt = ExecuteRealHash(retInt, _switches)
        retInt = ExecuteRealHash(retInt, _transformers)
        retInt = ExecuteRealHash(retInt, _dieselTanks)
        retInt = ExecuteRealHash(retInt, _propaneTanks)
        ' Nodes carry no spec, so this resolves to the overload that mixes in key StringIDs only.
        retInt = ExecuteRealHash(retInt, _nodes)

        ' Bus realizations are folded in the collection's enumeration order, each contributing its
        ' own realization hash.
        For Each bsr As BusRealization In _busses
            retInt = HashCombine(retInt, bsr.MakeRealizationHash())
        Next

        Return retInt
    End Function

    ''' <summary>
    ''' Uses the microgrid's StringID when one is set, which the parameterless constructor leaves
    ''' unset.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Microgrid IsNot Nothing Then
            Return Microgrid.StringID
        Else
            Return MyBase.ToString()
        End If
    End Function

#End Region

#Region "Design option-related Functions and Properties"

    ''' <summary>
    ''' Returns a set of all MicrogridDesignOptionRealizations that correspond to selections
    ''' of design options for this Microgrid.
    ''' </summary>
    Public ReadOnly Property DesignOptionSelections As IReadOnlyKeyedCollection(Of MicrogridDesignOption, MicrogridDesignOptionRealization)
        Get
            ' Can be Nothing when no option has been selected or installed yet.
            Return _desOptSels
        End Get
    End Property

    ''' <summary>
    ''' Returns the MicrogridDesignOptionRealization that corresponds to a selection of the given
    ''' MicrogridDesignOption for this Microgrid.
    ''' </summary>
    Default Public ReadOnly Property DesignOptionSelection(forMDO As MicrogridDesignOption) As MicrogridDesignOptionRealization
        Get
            ' Returns Nothing when no selection exists at all; ret starts as Nothing for the case
            ' where forMDO itself has no selection.
            If _desOptSels Is Nothing Then Return Nothing
            Dim ret As MicrogridDesignOptionRealization = Nothing
            _desOptSels.TryGetItem(forMDO, ret)
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Keyed collection that indexes realizations by their MicrogridOption, compared by unique
    ''' identity, so it holds at most one realization per option.
    ''' </summary>
    Private Class MDOCol
        Inherits Common.Collections.KeyedCollection(Of MicrogridDesignOption, MicrogridDesignOptionRealization)

        Protected Overrides Function GetKeyForItem(ByVal item As MicrogridDesignOptionRealization) As MicrogridDesignOption
            Return item.MicrogridOption
        End Function

        Public Sub New()
            MyBase.New(UniquelyIdentifiedComparer(Of MicrogridDesignOption).INSTANCE, 8)
        End Sub

    End Class

    ''' <summary>
    ''' Replaces any earlier realization for the same option. Removing by key first keeps Add from
    ''' meeting a duplicate key.
    ''' </summary>
    Protected Friend Sub SetRealization(real As MicrogridDesignOptionRealization)
        If _desOptSels Is Nothing Then _desOptSels = New MDOCol()
        _desOptSels.Remove(real.MicrogridOption)
        _desOptSels.Add(real)
    End Sub

#End Region

#Region "Lines"

    ''' <summary>
    ''' When built from a Microgrid, these are its lines minus any whose single specification is a
    ''' null spec.
    ''' </summary>
    Public ReadOnly Property Lines As IReadOnlyCollection(Of Line)
        Get
            Return _lines.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' Adds the line with no spec chosen. In both overloads statistics start as Nothing, and
    ''' Dictionary.Add throws if the line is already present.
    ''' </summary>
    Public Sub AddLine(l As Line)
        AddLine(l, Nothing)
    End Sub

    Public Sub AddLine(l As Line, spec As LineSpec)
        _lines.Add(l, New Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveLine(l As Line)
        _lines.Remove(l)
    End Sub

    ''' <summary>
    ''' Delegates to the LineSpecification getter, so it returns Nothing for a line not in this
    ''' realization.
    ''' </summary>
    Public Function GetLineSpecification(l As Line) As LineSpec
        Return LineSpecification(l)
    End Function

    ''' <summary>
    ''' The getter tolerates unknown lines and returns Nothing. The setter indexes _lines directly,
    ''' so it throws KeyNotFoundException for a line never added, and it replaces First of the
    ''' existing pair in place.
    ''' </summary>
    Public Property LineSpecification(l As Line) As LineSpec
        Get
            Dim pair As Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics) = GetResultPair(l, _lines)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.First
            End If
        End Get
        Set(value As LineSpec)
            _lines(l).First = value
        End Set
    End Property

    ''' <summary>
    ''' Same access rules as LineSpecification, applied to the statistics half; LoadStatistics fills
    ''' these through ResolveStatistics.
    ''' </summary>
    Public Property LineStatistics(l As Line) As CapacityLimitedUnreliableOperablePowerflowStatistics
        Get
            Dim pair As Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics) = GetResultPair(l, _lines)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.Second
            End If
        End Get
        Set(value As CapacityLimitedUnreliableOperablePowerflowStatistics)
            _lines(l).Second = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read by constructing a graph and walking it, so hold on to the result when
    ''' it is read repeatedly.
    ''' </summary>
    Public ReadOnly Property VoltageAreas As IReadOnlyCollection(Of VoltageArea)
        Get
            Return BuildAllVoltageAreas()
        End Get
    End Property

#End Region

#Region "Paths"

    Public ReadOnly Property Paths As IReadOnlyCollection(Of Path)
        Get
            ' Empty until paths are added or LoadStatistics rebuilds them.
            Return _paths.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' The path starts with Nothing statistics; adding a path already present throws in
    ''' Dictionary.Add.
    ''' </summary>
    Public Sub AddPath(l As Path)
        AddPathStats(l, Nothing)
    End Sub

    Public Sub AddPathStats(l As Path, stats As PathStatistics)
        _paths.Add(l, stats)
    End Sub

    Public Sub RemovePath(l As Path)
        _paths.Remove(l)
    End Sub

    ''' <summary>
    ''' Unlike NodeStatistics, the getter indexes directly and throws for a path not in this
    ''' realization. The setter adds the path if it is absent.
    ''' </summary>
    Public Property PathStatistics(l As Path) As PathStatistics
        Get
            Return _paths(l)
        End Get
        Set(value As PathStatistics)
            _paths(l) = value
        End Set
    End Property

#End Region

#Region "Node"

    ''' <summary>
    ''' Keys seeded from the microgrid's nodes in the constructor.
    ''' </summary>
    Public ReadOnly Property Nodes As IReadOnlyCollection(Of Node)
        Get
            Return _nodes.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' Same as AddNodeStats with Nothing statistics; a duplicate node throws.
    ''' </summary>
    Public Sub AddNode(n As Node)
        AddNodeStats(n, Nothing)
    End Sub

    Public Sub AddNodeStats(n As Node, stats As NodeStatistics)
        _nodes.Add(n, stats)
    End Sub

    Public Sub RemoveNode(n As Node)
        _nodes.Remove(n)
    End Sub

    ''' <summary>
    ''' The getter returns Nothing for an unknown node. The setter assigns through the indexer, so
    ''' it adds the node when absent instead of throwing, unlike the line and switch setters.
    ''' </summary>
    Public Property NodeStatistics(n As Node) As NodeStatistics
        Get
            Dim ret As NodeStatistics = Nothing
            _nodes.TryGetValue(n, ret)
            Return ret
        End Get
        Set(value As NodeStatistics)
            _nodes(n) = value
        End Set
    End Property

#End Region

#Region "Buses"

    ''' <summary>
    ''' Exposes the live collection through a mutable interface, not a copy.
    ''' </summary>
    Public ReadOnly Property BusRealizations As IKeyedCollection(Of Guid, BusRealization)
        Get
            Return _busses
        End Get
    End Property

    ''' <summary>
    ''' Looks up by the bus's GUID and returns Nothing when the bus has no realization here.
    ''' </summary>
    Public ReadOnly Property BusRealization(ofBus As Bus) As BusRealization
        Get
            Dim ret As BusRealization = Nothing
            _busses.TryGetItem(ofBus.GUID, ret)
            Return ret
        End Get
    End Property

#End Region

#Region "Switch"

    ''' <summary>
    ''' Keys seeded from the microgrid's switches, minus those whose only spec is null.
    ''' </summary>
    Public ReadOnly Property Switches As IReadOnlyCollection(Of Switch)
        Get
            Return _switches.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddSwitch(sw As Switch)
        AddSwitch(sw, Nothing)
    End Sub

    ''' <summary>
    ''' Adds the switch with the given spec, which may be Nothing, and Nothing statistics; a
    ''' duplicate switch throws.
    ''' </summary>
    Public Sub AddSwitch(sw As Switch, spec As SwitchSpec)
        _switches.Add(sw, New Tuple(Of SwitchSpec, UnreliableOperableStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveSwitch(t As Switch)
        _switches.Remove(t)
    End Sub

    Public Function GetSwitchSpecification(sw As Switch) As SwitchSpec
        Return SwitchSpecification(sw)
    End Function

    ''' <summary>
    ''' Nothing for an unknown switch on read; the setter throws for a switch never added and
    ''' replaces First of its pair in place.
    ''' </summary>
    Public Property SwitchSpecification(sw As Switch) As SwitchSpec
        Get
            Dim pair As Tuple(Of SwitchSpec, UnreliableOperableStatistics) = GetResultPair(sw, _switches)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.First
            End If
        End Get
        Set(value As SwitchSpec)
            _switches(sw).First = value
        End Set
    End Property

    ''' <summary>
    ''' Statistics half of the switch pair, with the same read-tolerant, write-strict rule as the
    ''' spec.
    ''' </summary>
    Public Property SwitchStatistics(sw As Switch) As UnreliableOperableStatistics
        Get
            Dim pair As Tuple(Of SwitchSpec, UnreliableOperableStatistics) = GetResultPair(sw, _switches)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.Second
            End If
        End Get
        Set(value As UnreliableOperableStatistics)
            _switches(sw).Second = value
        End Set
    End Property

#End Region

#Region "Transformer"

    ''' <summary>
    ''' Keys seeded from the microgrid's transformers, minus those whose only spec is null.
    ''' </summary>
    Public ReadOnly Property Transformers As IReadOnlyCollection(Of Transformer)
        Get
            Return _transformers.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddTransformer(t As Transformer)
        AddTransformer(t, Nothing)
    End Sub

    ''' <summary>
    ''' Adds the transformer with the given spec, which may be Nothing, and Nothing statistics; a
    ''' duplicate transformer throws.
    ''' </summary>
    Public Sub AddTransformer(t As Transformer, spec As TransformerSpec)
        _transformers.Add(t, New Tuple(Of TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveTransformer(t As Transformer)
        _transformers.Remove(t)
    End Sub

    Public Function GetTransformerSpecification(t As Transformer) As TransformerSpec
        Return TransformerSpecification(t)
    End Function

    ''' <summary>
    ''' Returns Nothing on read for an unknown transformer; the setter throws for one never added.
    ''' </summary>
    Public Property TransformerSpecification(t As Transformer) As TransformerSpec
        Get
            Dim pair As Tuple(Of TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics) = GetResultPair(t, _transformers)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.First
            End If
        End Get
        Set(value As TransformerSpec)
            _transformers(t).First = value
        End Set
    End Property

    ''' <summary>
    ''' Transformers share the line statistics type; the same read-tolerant, write-strict rule
    ''' applies.
    ''' </summary>
    Public Property TransformerStatistics(t As Transformer) As CapacityLimitedUnreliableOperablePowerflowStatistics
        Get
            Dim pair As Tuple(Of TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics) = GetResultPair(t, _transformers)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.Second
            End If
        End Get
        Set(value As CapacityLimitedUnreliableOperablePowerflowStatistics)
            _transformers(t).Second = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the live dictionary. The pairs inside are the same mutable tuples, so
    ''' changing First or Second through them changes this realization.
    ''' </summary>
    Public ReadOnly Property AllTransformerInfo As IReadOnlyDictionary(Of Transformer, Tuple(Of TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics))
        Get
            Return _transformers
        End Get
    End Property

#End Region

#Region "DieselTank"

    ''' <summary>
    ''' Keys seeded from the microgrid's diesel tanks, minus those whose only spec is null.
    ''' </summary>
    Public ReadOnly Property DieselTanks As IReadOnlyCollection(Of DieselTank)
        Get
            Return _dieselTanks.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddDieselTank(dt As DieselTank)
        AddDieselTank(dt, Nothing)
    End Sub

    ''' <summary>
    ''' Adds the tank with the given spec, which may be Nothing, and Nothing statistics; a duplicate
    ''' tank throws.
    ''' </summary>
    Public Sub AddDieselTank(dt As DieselTank, spec As DieselTankSpec)
        _dieselTanks.Add(dt, New Tuple(Of DieselTankSpec, DieselTankStatistics)(spec, Nothing))
    End Sub

    Public Sub RemoveDieselTank(dt As DieselTank)
        _dieselTanks.Remove(dt)
    End Sub

    Public Function GetDieselTankSpecification(dt As DieselTank) As DieselTankSpec
        Return DieselTankSpecification(dt)
    End Function

    ''' <summary>
    ''' Returns Nothing on read for an unknown tank; the setter throws for one never added.
    ''' </summary>
    Public Property DieselTankSpecification(dt As DieselTank) As DieselTankSpec
        Get
            Dim pair As Tuple(Of DieselTankSpec, DieselTankStatistics) = GetResultPair(dt, _dieselTanks)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.First
            End If
        End Get
        Set(value As DieselTankSpec)
            _dieselTanks(dt).First = value
        End Set
    End Property

    ''' <summary>
    ''' Statistics half of the diesel tank pair, filled by LoadStatistics when saved data exists.
    ''' </summary>
    Public Property DieselTankStatistics(dt As DieselTank) As DieselTankStatistics
        Get
            Dim pair As Tuple(Of DieselTankSpec, DieselTankStatistics) = GetResultPair(dt, _dieselTanks)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.Second
            End If
        End Get
        Set(value As DieselTankStatistics)
            _dieselTanks(dt).Second = value
        End Set
    End Property

    ''' <summary>
    ''' Live pairs, as with AllTransformerInfo.
    ''' </summary>
    Public ReadOnly Property AllDieselTankInfo As IReadOnlyDictionary(Of DieselTank, Tuple(Of DieselTankSpec, DieselTankStatistics))
        Get
            Return _dieselTanks
        End Get
    End Property

#End Region

#Region "PropaneTank"

    ''' <summary>
    ''' Keys seeded from the microgrid's propane tanks, minus those whose only spec is null.
    ''' </summary>
    Public ReadOnly Property PropaneTanks As IReadOnlyCollection(Of PropaneTank)
        Get
            Return _propaneTanks.ReadOnlyKeys
        End Get
    End Property

    Public Sub AddPropaneTank(dt As PropaneTank)
        AddPropaneTank(dt, Nothing)
    End Sub

    ''' <summary>
    ''' Adds the tank with the given spec, which may be Nothing, and Nothing statistics; a duplicate
    ''' tank throws.
    ''' </summary>
    Public Sub AddPropaneTank(dt As PropaneTank, spec As PropaneTankSpec)
        _propaneTanks.Add(dt, New Tuple(Of PropaneTankSpec, PropaneTankStatistics)(spec, Nothing))
    End Sub

    Public Sub RemovePropaneTank(dt As PropaneTank)
        _propaneTanks.Remove(dt)
    End Sub

    Public Function GetPropaneTankSpecification(dt As PropaneTank) As PropaneTankSpec
        Return PropaneTankSpecification(dt)
    End Function

    ''' <summary>
    ''' Returns Nothing on read for an unknown tank; the setter throws for one never added.
    ''' </summary>
    Public Property PropaneTankSpecification(pt As PropaneTank) As PropaneTankSpec
        Get
            Dim pair As Tuple(Of PropaneTankSpec, PropaneTankStatistics) = GetResultPair(pt, _propaneTanks)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.First
            End If
        End Get
        Set(value As PropaneTankSpec)
            _propaneTanks(pt).First = value
        End Set
    End Property

    ''' <summary>
    ''' Statistics half of the propane tank pair, with the same access rules as the spec.
    ''' </summary>
    Public Property PropaneTankStatistics(pt As PropaneTank) As PropaneTankStatistics
        Get
            Dim pair As Tuple(Of PropaneTankSpec, PropaneTankStatistics) = GetResultPair(pt, _propaneTanks)
            If pair Is Nothing Then
                Return Nothing
            Else
                Return pair.Second
            End If
        End Get
        Set(value As PropaneTankStatistics)
            _propaneTanks(pt).Second = value
        End Set
    End Property

    ''' <summary>
    ''' Live pairs, as with AllTransformerInfo.
    ''' </summary>
    Public ReadOnly Property AllPropaneTankInfo As IReadOnlyDictionary(Of PropaneTank, Tuple(Of PropaneTankSpec, PropaneTankStatistics))
        Get
            Return _propaneTanks
        End Get
    End Property

#End Region

#Region "Thermal Load"

    Public ReadOnly Property ThermalLoads As IReadOnlyCollection(Of ThermalLoad)
        Get
            Return _thermLoads.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' Thermal loads carry no spec, so only a Nothing statistics slot is added; a duplicate load
    ''' throws.
    ''' </summary>
    Public Sub AddThermalLoad(tl As ThermalLoad)
        _thermLoads.Add(tl, Nothing)
    End Sub

    Public Sub RemoveThermalLoad(tl As ThermalLoad)
        _thermLoads.Remove(tl)
    End Sub

    ''' <summary>
    ''' The getter indexes directly and throws for an unknown thermal load; the setter adds when
    ''' absent.
    ''' </summary>
    Public Property ThermalLoadStatistics(tl As ThermalLoad) As ThermalLoadStatistics
        Get
            Return _thermLoads(tl)
        End Get
        Set(value As ThermalLoadStatistics)
            _thermLoads(tl) = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the live dictionary, so it reflects later statistics updates.
    ''' </summary>
    Public ReadOnly Property AllThermalLoadInfo As IReadOnlyDictionary(Of ThermalLoad, ThermalLoadStatistics)
        Get
            Return _thermLoads
        End Get
    End Property

#End Region

#Region "Inverters"

    ''' <summary>
    ''' Rebuilt on each read by merging every bus realization's inverters into one Guid-keyed
    ''' collection (see GetBusAssets).
    ''' </summary>
    Public ReadOnly Property Inverters As IReadOnlyKeyedCollection(Of Guid, Inverter)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.Inverters)
        End Get
    End Property

#End Region

#Region "Uninterruptible Power Supplies"

    ''' <summary>
    ''' UPSs merged from all bus realizations on each read, in the same way as inverters.
    ''' </summary>
    Public ReadOnly Property UPSs As IReadOnlyKeyedCollection(Of Guid, UninterruptiblePowerSupply)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.UninterruptiblePowerSupplies)
        End Get
    End Property

#End Region

#Region "Diesel Generators"

    ''' <summary>
    ''' Diesel generators merged from all bus realizations on each read.
    ''' </summary>
    Public ReadOnly Property DieselGenerators As IReadOnlyKeyedCollection(Of Guid, DieselGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.DieselGenerators)
        End Get
    End Property

#End Region

#Region "Solar Generators"

    Public ReadOnly Property SolarGenerators As IReadOnlyKeyedCollection(Of Guid, SolarGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.SolarGenerators)
        End Get
    End Property

#End Region

#Region "Wind Generators"

    Public ReadOnly Property WindGenerators As IReadOnlyKeyedCollection(Of Guid, WindGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.WindGenerators)
        End Get
    End Property

#End Region

#Region "Hydro Generators"

    Public ReadOnly Property HydroGenerators As IReadOnlyKeyedCollection(Of Guid, HydroGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.HydroGenerators)
        End Get
    End Property

#End Region

#Region "Renewable Generators"

    ''' <summary>
    ''' True as soon as one bus realization reports renewable generators; False when there are none,
    ''' including when there are no buses.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasRenewableGenerators)
        End Get
    End Property

#End Region

#Region "Fossil Generators"

    ''' <summary>
    ''' True when any bus realization reports fossil generators; each bus's own flag decides what
    ''' counts.
    ''' </summary>
    Public ReadOnly Property HasFossilGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasFossilGenerators)
        End Get
    End Property

#End Region

#Region "Diesel Generators"

    Public ReadOnly Property HasDieselGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasDieselGenerators)
        End Get
    End Property

#End Region

#Region "Natural Gas Generators"

    Public ReadOnly Property HasNaturalGasGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasNaturalGasGenerators)
        End Get
    End Property

#End Region

#Region "Propane Generators"

    Public ReadOnly Property HasPropaneGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasPropaneGenerators)
        End Get
    End Property

#End Region

#Region "Solar Generators"

    Public ReadOnly Property HasSolarGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasSolarGenerators)
        End Get
    End Property

#End Region

#Region "Wind Generators"

    Public ReadOnly Property HasWindGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasWindGenerators)
        End Get
    End Property

#End Region

#Region "Hydro Generators"

    Public ReadOnly Property HasHydroGenerators As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasHydroGenerators)
        End Get
    End Property

#End Region

#Region "Batteries"

    ''' <summary>
    ''' Batteries reuse CheckHasGen, since that helper only applies the given predicate to each bus
    ''' realization.
    ''' </summary>
    Public ReadOnly Property HasBatteries As Boolean
        Get
            Return CheckHasGen(Function(br As BusRealization) br.HasBatteries)
        End Get
    End Property

#End Region

#Region "Natural Gas Generators"

    ''' <summary>
    ''' Natural gas generators merged from all bus realizations on each read.
    ''' </summary>
    Public ReadOnly Property NaturalGasGenerators As IReadOnlyKeyedCollection(Of Guid, NaturalGasGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.NaturalGasGenerators)
        End Get
    End Property

#End Region

#Region "Propane Generators"

    Public ReadOnly Property PropaneGenerators As IReadOnlyKeyedCollection(Of Guid, PropaneGenerator)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.PropaneGenerators)
        End Get
    End Property

#End Region

#Region "Batteries"

    ''' <summary>
    ''' Batteries merged from all bus realizations on each read.
    ''' </summary>
    Public ReadOnly Property Batteries As IReadOnlyKeyedCollection(Of Guid, Battery)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.Batteries)
        End Get
    End Property

#End Region

#Region "Total Volume & Weight"

    ''' <summary>
    ''' Read straight from the Microgrid, so it requires Microgrid to be set.
    ''' </summary>
    <Description(FIXED_VOL_DESC)>
    Public ReadOnly Property FixedVolume() As Double
        Get
            Return Microgrid.FixedVolume
        End Get
    End Property

    ''' <summary>
    ''' Returns the constant directly instead of looking it up by name.
    ''' </summary>
    Public Shared ReadOnly Property FixedVolumeDescription() As String
        Get
            Return FIXED_VOL_DESC
        End Get
    End Property

    ''' <summary>
    ''' Sums the volume of chosen specs for transformers, diesel tanks, switches and propane tanks,
    ''' skipping unchosen or null specs. It then adds each line's spec volume scaled by line length
    ''' and each bus realization's own total.
    ''' </summary>
    <Description(TOT_VOL_DESC)>
    Public ReadOnly Property TotalVolume() As Double
        Get
            Dim tVol As Double = 0.0
            tVol += ComputeValueAdder(_transformers.Values, Function(spec) spec.Volume)
            tVol += ComputeValueAdder(_dieselTanks.Values, Function(spec) spec.Volume)
            tVol += ComputeValueAdder(_switches.Values, Function(spec) spec.Volume)
            tVol += ComputeValueAdder(_propaneTanks.Values, Function(spec) spec.Volume)

            For Each lPair As KeyValuePair(Of Line, Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)) In _lines
                Dim spec As LineSpec = lPair.Value.First

                ' A line's spec volume is scaled by its length, so Volume 0.5 on a line of Length
                ' 120 adds 60. Lines with no spec or a null spec add nothing.
                If spec IsNot Nothing AndAlso Not spec.IsNull Then
                    tVol += spec.Volume * lPair.Key.Length
                End If
            Next

            tVol += SumOfBusRealizationValues(Function(br As BusRealization) br.TotalVolume)

            Return tVol
        End Get
    End Property

    ''' <summary>
    ''' Looks the text up by property name, so this string must follow any rename of TotalVolume.
    ''' </summary>
    Public Shared ReadOnly Property TotalVolumeDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "TotalVolume")
        End Get
    End Property

    ''' <summary>
    ''' This text is written inline, while the other totals take theirs from constants.
    ''' </summary>
    <Description("The total weight of all non-variable assets and components of this microgrid solution")>
    Public ReadOnly Property FixedWeight() As Double
        Get
            Return Microgrid.FixedWeight
        End Get
    End Property

    Public Shared ReadOnly Property FixedWeightDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedWeight")
        End Get
    End Property

    ''' <summary>
    ''' Same structure as TotalVolume, summing Weight instead of Volume.
    ''' </summary>
    <Description(TOT_WGHT_DESC)>
    Public ReadOnly Property TotalWeight() As Double
        Get
            Dim tWeight As Double = 0.0
            tWeight += ComputeValueAdder(_transformers.Values, Function(spec) spec.Weight)
            tWeight += ComputeValueAdder(_dieselTanks.Values, Function(spec) spec.Weight)
            tWeight += ComputeValueAdder(_switches.Values, Function(spec) spec.Weight)
            tWeight += ComputeValueAdder(_propaneTanks.Values, Function(spec) spec.Weight)

            For Each lPair As KeyValuePair(Of Line, Tuple(Of LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)) In _lines
                Dim spec As LineSpec = lPair.Value.First

                ' Spec weight is scaled by line length: Weight 2 on a line of Length 300 adds 600.
                If spec IsNot Nothing AndAlso Not spec.IsNull Then
                    tWeight += spec.Weight * lPair.Key.Length
                End If
            Next

            tWeight += SumOfBusRealizationValues(Function(br As BusRealization) br.TotalWeight)

            Return tWeight
        End Get
    End Property

    Public Shared ReadOnly Property TotalWeightDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "TotalWeight")
        End Get
    End Property

#End Region

#Region "Total Cost"

    <Description(FIXED_COST_DESC)>
    Public ReadOnly Property FixedCost() As Double
        Get
            ' Microgrid.FixedCost is converted to Double here, while TotalCost and
            ' LoadPropertyEntries keep Decimal.
            Return CDbl(Microgrid.FixedCost)
        End Get
    End Property

    Public Shared ReadOnly Property FixedCostDescription() As String
        Get
            Return FIXED_COST_DESC
        End Get
    End Property

    <Description(TOTAL_COST_DESC)>
    Public ReadOnly Property TotalCost() As Decimal
        Get
            ' Capital cost of the chosen specs for transformers, both tank kinds, lines and
            ' switches, all in Decimal; lines have their own routine, separate from the other
            ' assets.
            Dim retCost As Decimal = ComputeTotalCapitalCost(_transformers) + ComputeTotalCapitalCost(_dieselTanks) + ComputeTotalCapitalCost(_propaneTanks) + ComputeTotalCapitalLineCost(_lines) + ComputeTotalCapitalCost(_switches)

            ' Each bus realization adds its own TotalCost; with no buses this adds 0.
            retCost += BusRealizations.Sum(Function(br As BusRealization) br.TotalCost)

            Return retCost
        End Get
    End Property

    Public Shared ReadOnly Property TotalCostDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "TotalCost")
        End Get
    End Property

#End Region

#Region "Generation Properties"

#Region "Fixed Diesel"

    <Description(FIXED_DGEN_DESC)>
    Public ReadOnly Property FixedDieselGeneration() As Double
        Get
            ' Sum over bus realizations, 0 when there are none; the other fixed-generation and
            ' energy totals below follow the same pattern for their fuel or source.
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedDieselGeneration)
        End Get
    End Property

    Public Shared ReadOnly Property FixedDieselGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedDieselGeneration")
        End Get
    End Property

    Public ReadOnly Property TotalDieselEnergyProduced As Double
        Get
            ' Energy actually produced by diesel units across all buses, as opposed to the fixed
            ' capacity above.
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalDieselEnergyProduced)
        End Get
    End Property


#End Region

#Region "Fixed Natural Gas"

    <Description(FIXED_NGEN_DESC)>
    Public ReadOnly Property FixedNaturalGasGeneration() As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedNaturalGasGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalNaturalGasEnergyProduced As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalNaturalGasEnergyProduced)
        End Get
    End Property

    Public Shared ReadOnly Property FixedNaturalGasGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedNaturalGasGeneration")
        End Get
    End Property

#End Region

#Region "Fixed Propane"

    <Description(FIXED_PGEN_DESC)>
    Public ReadOnly Property FixedPropaneGeneration() As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedPropaneGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalPropaneEnergyProduced As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalPropaneEnergyProduced)
        End Get
    End Property

    Public Shared ReadOnly Property FixedPropaneGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedPropaneGeneration")
        End Get
    End Property

#End Region

#Region "Fixed Solar"

    <Description(FIXED_SGEN_DESC)>
    Public ReadOnly Property FixedSolarGeneration() As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedSolarGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalSolarEnergyProduced As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalSolarEnergyProduced)
        End Get
    End Property

    Public Shared ReadOnly Property FixedSolarGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedSolarGeneration")
        End Get
    End Property

#End Region

#Region "Fixed Wind"

    <Description(FIXED_WGEN_DESC)>
    Public ReadOnly Property FixedWindGeneration() As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedWindGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalWindEnergyProduced As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalWindEnergyProduced)
        End Get
    End Property

    Public Shared ReadOnly Property FixedWindGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedWindGeneration")
        End Get
    End Property

#End Region

#Region "Fixed Hydro"

    <Description(FIXED_HGEN_DESC)>
    Public ReadOnly Property FixedHydroGeneration() As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.FixedHydroGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalHydroEnergyProduced As Double
        Get
            Return SumOfBusRealizationValues(Function(br As BusRealization) br.TotalHydroEnergyProduced)
        End Get
    End Property

    Public Shared ReadOnly Property FixedHydroGenerationDescription() As String
        Get
            Return GetDisplayValue(GetType(MicrogridRealization), "FixedHydroGeneration")
        End Get
    End Property

#End Region

#End Region

#Region "Load Sections"

    ''' <summary>
    ''' Load sections from every bus merged by GUID, rebuilt on each read.
    ''' </summary>
    Public ReadOnly Property LoadSections As IReadOnlyKeyedCollection(Of Guid, ILoadSection)
        Get
            Return GetBusAssets(Function(b As BusRealization) b.LoadSections)
        End Get
    End Property

    Public ReadOnly Property AggregatedFixedLoadProfile() As Dictionary(Of Double, Double)
        Get
            ' Recomputed on each read from the merged load sections, across all tiers.
            Return ComputeAggregatedLoadProfile(LoadSections)
        End Get
    End Property

    Public ReadOnly Property AggregatedFixedLoadProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
        Get
            ' Same computation restricted to one load tier.
            Return ComputeAggregatedLoadProfile(LoadSections, ofTier)
        End Get
    End Property

    Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
        Get
            ' Returns Nothing when no Driver instance exists, so callers must handle a missing
            ' tier set.
            If Driver.INSTANCE Is Nothing Then
                Return Nothing
            End If

            ' Sized to the driver's tier count. Being a set, each tier appears once however many
            ' buses use it.
            Dim ret As New UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count)


            For Each bsr As BusRealization In BusRealizations
                GetUsedLoadTiers(bsr.LoadSections, ret)
            Next

            Return ret
        End Get
    End Property

    Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
        Get
            ' Computed on the first read and kept, so later reads return the same tuple even if
            ' load sections change afterwards.
            If _lStatCache IsNot Nothing Then Return _lStatCache

            _lStatCache = ComputeLoadStats(LoadSections)

            Return _lStatCache
        End Get
    End Property

    Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
        Get
            ' The per-tier overload is not cached and is recomputed on each call.
            Return ComputeLoadStats(LoadSections, ofTier)
        End Get
    End Property

#End Region
#Region "Microgrid"

    ''' <summary>
    ''' One VoltageArea per connected component of the graph built without transformers, so each
    ''' area is a region the transformers separate. Components that yield no paths get no area and
    ''' consume no number.
    ''' </summary>
    Public Function BuildAllVoltageAreas() As IList(Of VoltageArea)
        Dim retLst As New List(Of VoltageArea)(150)
        Dim nHash As New HashSet(Of Integer)(150)
        Dim comps As IList(Of Graph) = BuildGraph(False).ConnectedComponents()

        ' A grid with no components yields an empty list.
        If comps.Count = 0 Then Return retLst

        Dim vc As Integer = 1

        For Each g As Graph In comps
            Dim vaPaths As IList(Of Path) = BuildAllPaths(g, True)

            If vaPaths.Count > 0 Then
                ' Names are "Voltage Area" joined directly to the counter. For components A, B, C
                ' where B has no paths, A is named "Voltage Area1" and C "Voltage Area2".
                retLst.Add(New VoltageArea(Microgrid, "Voltage Area" & vc, vaPaths))
                vc += 1
            End If
        Next

        Return retLst
    End Function

    Public Function BuildAllPaths() As IList(Of Path)
        ' Paths over the full graph, transformers included, started only from Node entries.
        Return BuildAllPaths(BuildGraph())
    End Function

    ''' <summary>
    ''' Adds a GNode for each node, switch and, optionally, transformer, and for each bus with its
    ''' generators, batteries, UPSs, inverters and load sections. It then joins them with one edge
    ''' per non-null line.
    ''' </summary>
    Public Function BuildGraph(Optional includeTransformers As Boolean = True) As Graph
        Dim gr As New Graph()

        ' Nodes, buses and load sections are always added as CannotBeNull; spec-bearing assets
        ' take their status from the spec through LoadGraphNodes.
        For Each nd As Node In _nodes.Keys
            gr.Add(New GNode(nd, INullable.NullStatusEnum.CannotBeNull))
        Next

        LoadGraphNodes(_switches, gr)

        ' Leaving transformers out breaks the graph at them, which is how BuildAllVoltageAreas
        ' separates voltage areas.
        If includeTransformers Then
            LoadGraphNodes(_transformers, gr)
        End If

        For Each br As BusRealization In BusRealizations
            gr.Add(New GNode(br.Bus, INullable.NullStatusEnum.CannotBeNull))

            LoadGraphNodes(br.AllDieselGeneratorInfo, gr)
            LoadGraphNodes(br.AllNaturalGasGeneratorInfo, gr)
            LoadGraphNodes(br.AllPropaneGeneratorInfo, gr)
            LoadGraphNodes(br.AllSolarGeneratorInfo, gr)
            LoadGraphNodes(br.AllWindGeneratorInfo, gr)
            LoadGraphNodes(br.AllHydroGeneratorInfo, gr)
            LoadGraphNodes(br.AllBatteryInfo, gr)
            LoadGraphNodes(br.AllUPSInfo, gr)
            LoadGraphNodes(br.AllInverterInfo, gr)

            For Each ls As ILoadSection In br.LoadSections
                gr.Add(New GNode(ls, INullable.NullStatusEnum.CannotBeNull))
            Next
        Next

        ' Each non-null line becomes a directed edge: an out-edge at FirstNode and an in-edge at
        ' SecondNode.
        For Each l As Line In _lines.Keys
            If Not l.IsNull Then
                Dim le As New GEdge(l, Nothing, Nothing)
                Dim g1 As GNode = gr(l.FirstNode)
                Dim g2 As GNode = gr(l.SecondNode)

                ' When the lookup for an end yields an empty GNode, it gets a BlankNode at that
                ' end's location, so the edge still has two endpoints.
                If g1.IsEmpty Then g1.MGNode = New BlankNode(l.Microgrid, l.FirstNode.Location)
                If g2.IsEmpty Then g2.MGNode = New BlankNode(l.Microgrid, l.SecondNode.Location)

                le.Node1 = g1
                le.Node2 = g2

                g1.OutEdges.Add(le)
                g2.InEdges.Add(le)
            End If
        Next

        Return gr
    End Function

    ''' <summary>
    ''' Starts a path search from each Node in the graph and, when isTransBroken is set, also from
    ''' each IVoltageNode. Every FindPaths call shares the same result list and hash set.
    ''' </summary>
    Private Function BuildAllPaths(forGraph As Graph, Optional isTransBroken As Boolean = False) As IList(Of Path)
        Dim retLst As New List(Of Path)(150)
        Dim nHash As New HashSet(Of Integer)(150)

        For Each gn As GNode In forGraph
            If TypeOf gn.MGNode Is Node OrElse (isTransBroken AndAlso TypeOf gn.MGNode Is IVoltageNode) Then
                FindPaths(gn, retLst, nHash)
            End If
        Next

        Return retLst
    End Function

#Region "AssetDict Utils"

    ''' <summary>
    ''' Short-circuits on the first bus realization for which the predicate holds.
    ''' </summary>
    Private Function CheckHasGen(hasFunc As Func(Of BusRealization, Boolean)) As Boolean
        For Each br As BusRealization In BusRealizations
            If hasFunc(br) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing for an entity not in cont, which is what makes the spec and statistics
    ''' getters tolerate unknown assets.
    ''' </summary>
    Private Shared Function GetResultPair(Of EntT, SpecT, StatT)(ent As EntT, cont As IReadOnlyDictionary(Of EntT, Tuple(Of SpecT, StatT))) As Tuple(Of SpecT, StatT)
        Dim ret As Tuple(Of SpecT, StatT) = Nothing

        cont.TryGetValue(ent, ret)

        Return ret
    End Function

    ''' <summary>
    ''' Sorts a copy of the keys by StringID so the hash does not depend on dictionary order. Each
    ''' step mixes in the key's StringID and its spec's StringID, so swapping a spec changes the
    ''' hash.
    ''' </summary>
    Private Shared Function ExecuteRealHash(Of KeyT As IStringIdentified, SpecT As IStringIdentified, StatT)(seed As Integer, col As IReadOnlyDictionary(Of KeyT, Tuple(Of SpecT, StatT))) As Integer
        Dim sortedKeys As New List(Of KeyT)(col.Keys)
        sortedKeys.Sort(StringIdentifiedComparer(Of KeyT).INSTANCE)

        For Each ent As KeyT In sortedKeys
            seed = Common.Util.UtilFuncs.HashCombine(seed, ent.StringID, col(ent).First.StringID)
        Next

        Return seed
    End Function

    ''' <summary>
    ''' Mixes in key StringIDs only, for collections with no spec half.
    ''' </summary>
    Private Shared Function ExecuteRealHash(Of KeyT As IStringIdentified, StatT)(seed As Integer, col As IReadOnlyDictionary(Of KeyT, StatT)) As Integer
        Dim sortedKeys As New List(Of KeyT)(col.Keys)
        sortedKeys.Sort(StringIdentifiedComparer(Of KeyT).INSTANCE)

        For Each ent As KeyT In sortedKeys
            seed = Common.Util.UtilFuncs.HashCombine(seed, ent.StringID)
        Next

        Return seed
    End Function

    ''' <summary>
    ''' Sums the extracted value over pairs whose spec is set and not null; specs with Volume 3,
    ''' Nothing, and a null spec give 3.
    ''' </summary>
    Private Shared Function ComputeValueAdder(Of SpecT As Specification, StatT)(items As IEnumerable(Of Tuple(Of SpecT, StatT)), valExtract As Func(Of Specification, Double)) As Double
        Dim retVal As Double = 0.0

        For Each pair As Tuple(Of SpecT, StatT) In items
            Dim spec As SpecT = pair.First

            If spec IsNot Nothing AndAlso Not spec.IsNull Then
                retVal += valExtract(CType(spec, Specification))
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Builds a new collection on every call, copying each bus realization's assets into one
    ''' Guid-keyed set.
    ''' </summary>
    Private Function GetBusAssets(Of AssetT As Identified.IUniquelyIdentified)(getSetFunc As Func(Of BusRealization, IEnumerable(Of AssetT))) As IReadOnlyKeyedCollection(Of Guid, AssetT)
        Dim retByID As New UIDKeyedCollection(Of AssetT)

        For Each br As BusRealization In BusRealizations
            getSetFunc(br).CopyTo(retByID)
        Next

        Return retByID
    End Function

    ''' <summary>
    ''' Copies saved statistics onto the assets with matching GUIDs. Saved GUIDs with no asset are
    ''' ignored, and assets without a saved entry keep their current statistics. The scan is nested,
    ''' so the cost grows with the product of the two sizes.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As Identified.IUniquelyIdentified, SpecT, StatT)(fromDict As Dictionary(Of Guid, StatT), intoDict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)))
        If intoDict.Count = 0 Then Return

        For Each ePair As KeyValuePair(Of Guid, StatT) In fromDict
            For Each line As KeyValuePair(Of AssetT, Tuple(Of SpecT, StatT)) In intoDict
                If ePair.Key = line.Key.GUID Then
                    ' Sets Second on the existing pair, so intoDict itself is not written during
                    ' the enumeration.
                    line.Value.Second = ePair.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same matching by GUID for collections with no spec half.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As Identified.IUniquelyIdentified, StatT)(fromDict As Dictionary(Of Guid, StatT), intoDict As Dictionary(Of AssetT, StatT))
        If intoDict.Count = 0 Then Return

        For Each ePair As KeyValuePair(Of Guid, StatT) In fromDict
            For Each line As KeyValuePair(Of AssetT, StatT) In intoDict
                If ePair.Key = line.Key.GUID Then
                    ' Writes through the indexer while enumerating intoDict, then leaves the inner
                    ' loop at once so that enumeration is not continued after the write.
                    intoDict(line.Key) = ePair.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Matches each saved entry to the path whose two end nodes have those GUIDs in that order; a
    ''' missing end compares as Guid.Empty. A saved key (A, B) does not match a path running from B
    ''' to A.
    ''' </summary>
    Private Shared Sub ResolvePathStatistics(fromDict As Dictionary(Of Pair(Of Guid, Guid), PathStatistics), intoDict As Dictionary(Of Path, PathStatistics))
        If intoDict.Count = 0 Then Return

        For Each ePair As KeyValuePair(Of Pair(Of Guid, Guid), PathStatistics) In fromDict
            Dim gID1 As Guid = ePair.Key.First
            Dim gID2 As Guid = ePair.Key.Second

            For Each line As KeyValuePair(Of Path, PathStatistics) In intoDict
                Dim check1 As Guid = If(line.Key.Node1 Is Nothing, Guid.Empty, line.Key.Node1.GUID)
                Dim check2 As Guid = If(line.Key.Node2 Is Nothing, Guid.Empty, line.Key.Node2.GUID)

                If gID1 = check1 AndAlso gID2 = check2 Then
                    intoDict(line.Key) = ePair.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Matches by Path.PropertyHash, the key form SaveStatistics writes.
    ''' </summary>
    Private Shared Sub ResolvePathStatistics(fromDict As Dictionary(Of Integer, PathStatistics), intoDict As Dictionary(Of Path, PathStatistics))
        If intoDict.Count = 0 Then Return

        For Each ePair As KeyValuePair(Of Integer, PathStatistics) In fromDict
            For Each line As KeyValuePair(Of Path, PathStatistics) In intoDict
                If line.Key.PropertyHash = ePair.Key Then
                    intoDict(line.Key) = ePair.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Matches by the path's own GUID.
    ''' </summary>
    Private Shared Sub ResolvePathStatistics(fromDict As Dictionary(Of Guid, PathStatistics), intoDict As Dictionary(Of Path, PathStatistics))
        If intoDict.Count = 0 Then Return

        For Each ePair As KeyValuePair(Of Guid, PathStatistics) In fromDict
            For Each line As KeyValuePair(Of Path, PathStatistics) In intoDict
                If line.Key.GUID = ePair.Key Then
                    intoDict(line.Key) = ePair.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keys statistics by asset GUID for saving; Dictionary.Add throws if two assets share a GUID.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As Identified.IUniquelyIdentified, StatT)(dict As Dictionary(Of AssetT, StatT)) As Dictionary(Of Guid, StatT)
        Dim retDict As New Dictionary(Of Guid, StatT)(dict.Count)

        For Each pair In dict
            retDict.Add(pair.Key.GUID, pair.Value)
        Next

        Return retDict
    End Function

    ''' <summary>
    ''' Keys path statistics by PropertyHash, so two paths with equal PropertyHash would make Add
    ''' throw.
    ''' </summary>
    Private Shared Function ExtractPathStats(dict As Dictionary(Of Path, PathStatistics)) As Dictionary(Of Integer, PathStatistics)
        Dim retDict As New Dictionary(Of Integer, PathStatistics)(dict.Count)

        For Each pair In dict
            retDict.Add(pair.Key.PropertyHash, pair.Value)
        Next

        Return retDict
    End Function

    ''' <summary>
    ''' Saves only the statistics half of each pair; specs are not stored with them.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As Identified.IUniquelyIdentified, SpecT, StatT)(dict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT))) As Dictionary(Of Guid, StatT)
        Dim retDict As New Dictionary(Of Guid, StatT)(dict.Count)

        For Each pair In dict
            retDict.Add(pair.Key.GUID, pair.Value.Second)
        Next

        Return retDict
    End Function

    Private Shared Sub LoadGraphNodes(Of EntT As IMicrogridNode, SpecT As Specification, StatT)(fromList As IEnumerable(Of KeyValuePair(Of EntT, Tuple(Of SpecT, StatT))), intoGraph As Graph)
        For Each pair As KeyValuePair(Of EntT, Tuple(Of SpecT, StatT)) In fromList
            ' Each asset becomes a GNode carrying its spec/statistics pair, with its null status
            ' taken from the spec.
            intoGraph.Add(New GNode(pair.Key, GetNullStatus(pair.Value.First), pair.Value))
        Next
    End Sub

    ''' <summary>
    ''' An unchosen spec (Nothing) or a null spec marks the node IsNull; any other spec marks it
    ''' CannotBeNull.
    ''' </summary>
    Private Shared Function GetNullStatus(Of SpecT As Specification)(spec As SpecT) As INullable.NullStatusEnum
        If spec Is Nothing Then
            Return INullable.NullStatusEnum.IsNull
        Else
            Return If(spec.IsNull, INullable.NullStatusEnum.IsNull, INullable.NullStatusEnum.CannotBeNull)
        End If
    End Function

    ''' <summary>
    ''' Every key starts with Nothing statistics. Nothing items are dropped unless skipNulls is
    ''' False.
    ''' </summary>
    Private Shared Function MakeDictionary(Of T As IUniquelyIdentified, StatT)(fromList As IEnumerable(Of T), Optional skipNulls As Boolean = True) As Dictionary(Of T, StatT)
        Dim retDict As New UIDDictionary(Of T, StatT)(fromList.Count)

        For Each itm As T In fromList
            If itm IsNot Nothing OrElse Not skipNulls Then retDict.Add(itm, Nothing)
        Next

        Return retDict
    End Function

    ''' <summary>
    ''' An asset with exactly one specification gets it preselected; if that spec is null and
    ''' skipNulls holds, the asset is left out entirely, so it is absent from totals, hashes and the
    ''' graph. Assets with no spec or several specs are kept with a Nothing spec, to be chosen
    ''' later.
    ''' </summary>
    Private Shared Function MakeDictionary(Of T As {ISpecified(Of SpecT), IUniquelyIdentified}, SpecT As Specification, StatT)(fromList As IReadOnlyCollection(Of T), Optional skipNulls As Boolean = True) As Dictionary(Of T, Tuple(Of SpecT, StatT))
        Dim retDict As New UIDDictionary(Of T, Tuple(Of SpecT, StatT))(fromList.Count)

        For Each itm As T In fromList
            Dim defSpec As SpecT = Nothing

            If itm.Specifications.Count = 1 Then
                defSpec = itm.Specifications(0)

                If defSpec.IsNull AndAlso skipNulls Then Continue For
            End If

            retDict.Add(itm, New Tuple(Of SpecT, StatT)(defSpec, Nothing))
        Next

        Return retDict
    End Function

#End Region

    Protected Function SumOfBusRealizationValues(tepFunc As Func(Of BusRealization, Double)) As Double
        ' LINQ Sum over the bus realizations; 0 when there are none.
        Return BusRealizations.Sum(tepFunc)
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves Microgrid and every asset collection unset; only the Microgrid constructor fills
    ''' them.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(fromMG As Microgrid)
        MyBase.New(fromMG, True)

        Microgrid = fromMG

        ' Spec-bearing assets go through the MakeDictionary overload that preselects single specs
        ' and drops null-only assets.
        _lines = MakeDictionary(Of Line, LineSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)(Microgrid.Lines)
        _switches = MakeDictionary(Of Switch, SwitchSpec, UnreliableOperableStatistics)(Microgrid.Switches)
        _transformers = MakeDictionary(Of Transformer, TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics)(Microgrid.Transformers)
        _dieselTanks = MakeDictionary(Of DieselTank, DieselTankSpec, DieselTankStatistics)(Microgrid.DieselTanks)
        _propaneTanks = MakeDictionary(Of PropaneTank, PropaneTankSpec, PropaneTankStatistics)(Microgrid.PropaneTanks)
        _thermLoads = MakeDictionary(Of ThermalLoad, ThermalLoadStatistics)(Microgrid.ThermalLoads)
        _busses = New UIDKeyedCollection(Of BusRealization)

        ' One realization per bus, with no selection logic applied here.
        For Each b As Bus In Microgrid.Busses
            _busses.Add(New BusRealization(b))
        Next

        ' Options with exactly one enumerated choice are installed at once, since there is nothing
        ' to select. This runs after the asset and bus collections exist and before _paths and
        ' _nodes are created.
        For Each mdo As MicrogridDesignOption In Microgrid.DesignOptions
            If mdo.EnumeratedSize = 1 Then
                CType(mdo.Enumerate(False).First(), MicrogridDesignOptionRealization).Install(Me)
            End If
        Next

        ' Paths start empty; they are filled later through AddPath or LoadStatistics.
        _paths = New UIDDictionary(Of Path, PathStatistics)(25)
        _nodes = MakeDictionary(Of Node, NodeStatistics)(fromMG.Nodes)
    End Sub

#End Region

#Region "Property Entries"

    ''' <summary>
    ''' Fills pe with cost, generation, weight, volume and load rows. Each variable part is the
    ''' total minus the fixed part: a total cost of 1,250,000 with a fixed cost of 800,000 gives a
    ''' variable cost of 450,000.
    ''' </summary>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization)
        Dim totCost As Decimal = TotalCost
        Dim fixCost As Decimal = Microgrid.FixedCost

        pe.AddSubProperty("Fixed Cost", fixCost, "Cost", GetDisplayValue(Me, "FixedCost"), PropertyEntry.COST_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Cost", totCost - fixCost, "Cost", "The portion of the total cost of this solution that is due to variable selections.", PropertyEntry.COST_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Cost", totCost, "Cost", GetDisplayValue(Me, "TotalCost"), PropertyEntry.COST_STYLE, Nothing, Nothing)

        ' Generation rows are added only for positive values, so kinds with no fixed generation
        ' are omitted.
        Dim dGen As Double = FixedDieselGeneration
        If dGen > 0.0 Then
            pe.AddSubProperty("Total Diesel Generation", dGen, "Generation", GetDisplayValue(Me, "FixedDieselGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        Dim pGen As Double = FixedPropaneGeneration
        If pGen > 0.0 Then
            pe.AddSubProperty("Total Propane Generation", pGen, "Generation", GetDisplayValue(Me, "FixedPropaneGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        Dim nGen As Double = FixedNaturalGasGeneration
        If nGen > 0.0 Then
            pe.AddSubProperty("Total Natural Gas Generation", nGen, "Generation", GetDisplayValue(Me, "FixedNaturalGasGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        Dim sGen As Double = FixedSolarGeneration
        If sGen > 0.0 Then
            pe.AddSubProperty("Total Solar Generation", sGen, "Generation", GetDisplayValue(Me, "FixedSolarGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        Dim wGen As Double = FixedWindGeneration
        If wGen > 0.0 Then
            pe.AddSubProperty("Total Wind Generation", wGen, "Generation", GetDisplayValue(Me, "FixedWindGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        Dim hGen As Double = FixedHydroGeneration
        If hGen > 0.0 Then
            pe.AddSubProperty("Total Hydro Generation", hGen, "Generation", GetDisplayValue(Me, "FixedHydroGeneration"), PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End If

        ' The fixed parts of weight and volume are read from Microgrid here, not through this
        ' class's Fixed properties.
        Dim totWeight As Double = TotalWeight
        Dim fixWeight As Double = Microgrid.FixedWeight

        pe.AddSubProperty("Fixed Weight", fixWeight, "Weight", GetDisplayValue(Me, "FixedWeight"), PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Weight", totWeight - fixWeight, "Weight", "The portion of the total weight of this solution that is due to variable selections.", PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Weight", totWeight, "Weight", GetDisplayValue(Me, "TotalWeight"), PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)

        Dim totVol As Double = TotalVolume
        Dim fixVol As Double = Microgrid.FixedVolume

        pe.AddSubProperty("Fixed Volume", fixVol, "Volume", GetDisplayValue(Me, "FixedVolume"), PropertyEntry.VOLUME_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Volume", totVol - fixVol, "Volume", "The portion of the total volume of this solution that is due to variable selections.", PropertyEntry.VOLUME_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Volume", totVol, "Volume", GetDisplayValue(Me, "TotalVolume"), PropertyEntry.VOLUME_STYLE, Nothing, Nothing)

        ' Passes the overall load values, the tiers in use and a per-tier lookup; UsedLoadTiers
        ' can be Nothing when no Driver instance exists.
        GetLoadProperties(pe, FixedLoadValues, UsedLoadTiers, Function(lt As LoadTier) FixedLoadValues(lt), Nothing, "Load")

        ' Grid statistics add their rows only when set.
        GridStatistics?.LoadPropertyEntries(pe, sr, Me)
    End Sub

#End Region

#Region "Statistics Load/Save"

    ''' <summary>
    ''' Writes this realization's statistics into one DataStore under the microgrid's GUID string,
    ''' then has each bus realization write its own into the same archive node. LoadStatistics reads
    ''' the same layout back.
    ''' </summary>
    Public Overridable Function SaveStatistics(into As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim resStore As New DataStore(Of String)

        resStore.AddObject(GRID_STATS_TAG, GridStatistics)
        ' Empty collections are not written, so LoadStatistics finds no entry for them and leaves
        ' those statistics unchanged.
        If Not IsNullOrEmpty(_lines) Then resStore.AddObject(LINE_STATS_TAG, ExtractStats(_lines))
        If Not IsNullOrEmpty(_paths) Then
            resStore.AddObject(PATH_STATS_TAG, ExtractPathStats(_paths))
        End If

        If Not IsNullOrEmpty(_nodes) Then resStore.AddObject(NODE_STATS_TAG, ExtractStats(_nodes))
        If Not IsNullOrEmpty(_switches) Then resStore.AddObject(SW_STATS_TAG, ExtractStats(_switches))
        If Not IsNullOrEmpty(_transformers) Then resStore.AddObject(TRANS_STATS_TAG, ExtractStats(_transformers))
        If Not IsNullOrEmpty(_dieselTanks) Then resStore.AddObject(DTANK_STATS_TAG, ExtractStats(_dieselTanks))
        If Not IsNullOrEmpty(_propaneTanks) Then resStore.AddObject(PTANK_STATS_TAG, ExtractStats(_propaneTanks))
        If Not IsNullOrEmpty(_thermLoads) Then resStore.AddObject(TLOAD_STATS_TAG, ExtractStats(_thermLoads))
        ' Controller statistics are written even when Nothing, unlike the collection entries
        ' above.
        resStore.AddObject(MG_CONT_STATS_TAG, MicrogridControllerStatistics)
        resStore.AddObject(STRT_CONT_STATS_TAG, StartupControllerStatistics)
        resStore.AddObject(TIED_CONT_STATS_TAG, GridTiedControllerStatistics)

        ' The store is attached to the archive only when it holds any entry.
        If Not resStore.IsEmpty Then
            into.AddObject(Microgrid.GUID.ToString(), resStore)
        End If

        For Each bus As BusRealization In BusRealizations
            bus.SaveStatistics(into, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Reverses SaveStatistics, resolving each stored dictionary onto the current assets. Bus
    ''' realizations then load their own statistics from the same archive node.
    ''' </summary>
    Public Overridable Function LoadStatistics(from As IInputArchiveNode, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim resStore As DataStore(Of String) = Common.Serialization.UtilFuncs.ExtractObject(Of DataStore(Of String))(from, Microgrid.GUID.ToString(), Nothing, errLog, "Microgrid Realization", "No Statistics Recorded")
        ' With no entry for this microgrid, nothing is loaded and every current statistic is kept.
        If resStore Is Nothing Then Return errLog
        Dim genObj As Object = Nothing

        resStore.TryGetObject(GRID_STATS_TAG, genObj)
        ' GridStatistics is replaced by the stored object, or by Nothing when that object is not a
        ' GridStatistics.
        GridStatistics = TryCast(genObj, GridStatistics)

        resStore.TryGetObject(LINE_STATS_TAG, genObj)

        Dim lineStatsOnly As Dictionary(Of Guid, CapacityLimitedUnreliableOperablePowerflowStatistics) = TryCast(genObj, Dictionary(Of Guid, CapacityLimitedUnreliableOperablePowerflowStatistics))

        If lineStatsOnly IsNot Nothing Then
            ResolveStatistics(lineStatsOnly, _lines)
        End If

        ' Paths are rebuilt from the current graph before matching, since stored path statistics
        ' must land on the current Path objects.
        For Each pthToAdd As Path In BuildAllPaths()
            _paths.Add(pthToAdd, Nothing)
        Next

        resStore.TryGetObject(PATH_STATS_TAG, genObj)

        ' The stored path dictionary may be keyed by node pair, path GUID or PropertyHash. Only
        ' the cast matching its actual type is non-Nothing, and they are tried in that order.
        Dim pathStatsOnly As Dictionary(Of Pair(Of Guid, Guid), PathStatistics) = TryCast(genObj, Dictionary(Of Pair(Of Guid, Guid), PathStatistics))
        Dim pathStatsOnlyByGuid As Dictionary(Of Guid, PathStatistics) = TryCast(genObj, Dictionary(Of Guid, PathStatistics))
        Dim pathStatsOnlyByOldHash As Dictionary(Of Integer, PathStatistics) = TryCast(genObj, Dictionary(Of Integer, PathStatistics))

        If pathStatsOnly IsNot Nothing Then
            ResolvePathStatistics(pathStatsOnly, _paths)
        ElseIf pathStatsOnlyByGuid IsNot Nothing Then
            ResolvePathStatistics(pathStatsOnlyByGuid, _paths)
        ElseIf pathStatsOnlyByOldHash IsNot Nothing Then
            ResolvePathStatistics(pathStatsOnlyByOldHash, _paths)
        End If

        ' The remaining collections are resolved by GUID one by one; a missing entry or one of the
        ' wrong type leaves that collection's statistics unchanged.
        resStore.TryGetObject(NODE_STATS_TAG, genObj)

        Dim nodeStatsOnly As Dictionary(Of Guid, NodeStatistics) = TryCast(genObj, Dictionary(Of Guid, NodeStatistics))

        If nodeStatsOnly IsNot Nothing Then
            ResolveStatistics(nodeStatsOnly, _nodes)
        End If

        resStore.TryGetObject(SW_STATS_TAG, genObj)

        Dim swStatsOnly As Dictionary(Of Guid, UnreliableOperableStatistics) = TryCast(genObj, Dictionary(Of Guid, UnreliableOperableStatistics))

        If swStatsOnly IsNot Nothing Then
            ResolveStatistics(swStatsOnly, _switches)
        End If

        resStore.TryGetObject(TRANS_STATS_TAG, genObj)

        Dim transStatsOnly As Dictionary(Of Guid, CapacityLimitedUnreliableOperablePowerflowStatistics) = TryCast(genObj, Dictionary(Of Guid, CapacityLimitedUnreliableOperablePowerflowStatistics))

        If transStatsOnly IsNot Nothing Then
            ResolveStatistics(transStatsOnly, _transformers)
        End If

        resStore.TryGetObject(DTANK_STATS_TAG, genObj)

        Dim dtStatsOnly As Dictionary(Of Guid, DieselTankStatistics) = TryCast(genObj, Dictionary(Of Guid, DieselTankStatistics))

        If dtStatsOnly IsNot Nothing Then
            ResolveStatistics(dtStatsOnly, _dieselTanks)
        End If

        resStore.TryGetObject(PTANK_STATS_TAG, genObj)

        Dim ptStatsOnly As Dictionary(Of Guid, PropaneTankStatistics) = TryCast(genObj, Dictionary(Of Guid, PropaneTankStatistics))

        If ptStatsOnly IsNot Nothing Then
            ResolveStatistics(ptStatsOnly, _propaneTanks)
        End If

        resStore.TryGetObject(TLOAD_STATS_TAG, genObj)

        Dim tlStatsOnly As Dictionary(Of Guid, ThermalLoadStatistics) = TryCast(genObj, Dictionary(Of Guid, ThermalLoadStatistics))

        If tlStatsOnly IsNot Nothing Then
            ResolveStatistics(tlStatsOnly, _thermLoads)
        End If

        ' A missing controller entry is reported through errLog with the given message; DirectCast
        ' requires a stored object to be of the exact statistics type.
        MicrogridControllerStatistics = DirectCast(Common.Serialization.UtilFuncs.ExtractValue(Of Object)(AddressOf resStore.TryGetObject, MG_CONT_STATS_TAG, Nothing, errLog, "Microgrid Realization", "No Microgrid Controller Statistics Recorded"), MicrogridControllerStatistics)
        StartupControllerStatistics = DirectCast(Common.Serialization.UtilFuncs.ExtractValue(Of Object)(AddressOf resStore.TryGetObject, STRT_CONT_STATS_TAG, Nothing, errLog, "Microgrid Realization", "No Startup Controller Statistics Recorded"), StartupControllerStatistics)
        GridTiedControllerStatistics = DirectCast(Common.Serialization.UtilFuncs.ExtractValue(Of Object)(AddressOf resStore.TryGetObject, TIED_CONT_STATS_TAG, Nothing, errLog, "Microgrid Realization", "No Grid Tied Controller Statistics Recorded"), GridTiedControllerStatistics)

        ' Each bus realization reads its own statistics from the same archive node, mirroring
        ' SaveStatistics.
        For Each bus As BusRealization In BusRealizations
            bus.LoadStatistics(from, errLog)
        Next

        Return errLog
    End Function

#End Region

End Class
