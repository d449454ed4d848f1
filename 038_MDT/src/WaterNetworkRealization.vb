' Holds one concrete choice of specifications and per-component simulation statistics for a
' WaterNetwork. Each pipe, pump, valve and tank maps to a mutable (spec, statistics) tuple, while
' reservoirs and junctions map straight to their statistics. The constructor seeds these
' dictionaries from the network, keeps single-spec components fixed, and installs every design
' option that has only one enumerated choice; option realizations then report back through
' SetRealization. Adding pumps or valves splices temporary junctions between them and their
' neighbouring pipes, and these are tracked so they can be uninstalled later. The stored
' specifications feed the volume, weight and cost totals and BuildGraph, and the statistics are
' saved to and restored from an archive keyed by component GUIDs.
Imports System.ComponentModel
Imports Common
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Identified
Imports Common.Entities
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Util
Imports Common.Units
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Collections
Imports Common.Tuples
Imports Common.Numeric


<Serializable>
Partial Public Class WaterNetworkRealization
    Inherits BasicUniquelyIdentified

#Region "Constants"

    ''' <summary>
    ''' Description texts used by the Description attributes and the *Description properties below;
    ''' FixedVolumeDescription and FixedCostDescription return FIXED_VOL_DESC and FIXED_COST_DESC
    ''' directly.
    ''' </summary>
    Public Const FIXED_COST_DESC As String = "The total cost of all non-variable assets and components of this water network solution"
    Public Const FIXED_VOL_DESC As String = "The total volume of all non-variable assets and components of this water network solution"
    Public Const TOTAL_COST_DESC As String = "The total cost of all assets and components of this water network solution"
    Public Const TOT_WGHT_DESC As String = "The total weight of all assets and components of this water network solution"
    Public Const TOT_VOL_DESC As String = "The total volume of all assets and components of this water network solution"

#Region "Statistics Storage Tags"

    ''' <summary>
    ''' Keys of the per-realization DataStore that SaveStatistics writes and LoadStatistics reads
    ''' back. Renaming one leaves statistics saved earlier under a key that is no longer looked up.
    ''' </summary>
    Private Const WATER_NET_STATS_TAG As String = "WaterNetworkStatistics"

    Private Const VALVE_STATS_TAG As String = "ValveStats"

    Private Const PUMP_STATS_TAG As String = "PumpStats"

    Private Const PIPE_STATS_TAG As String = "PipeStats"

    Private Const TANK_STATS_TAG As String = "TankStats"

    Private Const RES_STATS_TAG As String = "ReservoirStats"

    Private Const JUNCTION_STATS_TAG As String = "JunctionStats"

#End Region 'Statistics Storage Tags

#End Region 'Constants

#Region "Fields"

    ''' <summary>
    ''' Selected option realizations keyed by their design option. It stays Nothing until
    ''' SetRealization first runs, which is why DesignOptionSelection checks for Nothing.
    ''' </summary>
    Private _desOptSels As IKeyedCollection(Of WaterNetworkDesignOption, WaterNetworkDesignOptionRealization)

    ''' <summary>Internal storage of Pipes and their specifications</summary>
    Private ReadOnly _pipes As Dictionary(Of WaterPipe, Tuple(Of WaterPipeSpec, WaterPipeStatistics))
    ''' <summary>Internal storage of pumps and their specifications</summary>
    Private ReadOnly _pumps As Dictionary(Of WaterPump, Tuple(Of WaterPumpSpec, WaterPumpStatistics))
    ''' <summary>Internal storage of valves and their specifications</summary>
    Private ReadOnly _valves As Dictionary(Of WaterValve, Tuple(Of WaterValveSpec, WaterValveStatistics))
    ''' <summary>Internal storage of Tanks and their specifications</summary>
    Private ReadOnly _tanks As Dictionary(Of WaterStorageTank, Tuple(Of WaterStorageTankSpec, WaterTankStatistics))
    ''' <summary>Internal storage of Reservoirs</summary>
    Private ReadOnly _reservoirs As Dictionary(Of WaterReservoir, WaterReservoirStatistics)
    ''' <summary>Internal storage of Junctions</summary>
    Private ReadOnly _junctions As Dictionary(Of WaterJunction, WaterJunctionStatistics)

    ''' <summary>Internal storage of TemporaryJunctions</summary>
    Private _TemporaryJunctions As IList(Of TemporaryWaterJunction) = New List(Of TemporaryWaterJunction)(8)

    ''' <summary>
    ''' Cached result of the parameterless FixedLoadValues. ConvertAllResultUnits resets it to
    ''' Nothing so the next read recomputes in the new unit system.
    ''' </summary>
    Private _lStatCache As Tuple(Of Double, Double, Double) = Nothing

#End Region 'Fields

#Region "Properties"

    ''' <summary>Read-only list of the temporary junctions installed into this WaterNetworkRealization</summary>
    Public ReadOnly Property TemporaryJunctions As IList(Of TemporaryWaterJunction)
        Get
            Return _TemporaryJunctions
        End Get
    End Property

    ''' <summary>The WaterNetwork for which this WaterNetworkRealization stores realization information</summary>
    Public Property WaterNetwork As WaterNetwork

    ''' <summary>The statistics object for the overall WaterNetworkRealization.</summary>
    Public Property WaterNetworkStatistics As WaterNetworkStatistics


    Public Overrides Function ToString() As String
        ' Falls back to the base text when no network is attached, as happens with the
        ' parameterless constructor.
        If WaterNetwork IsNot Nothing Then Return WaterNetwork.StringID

        Return MyBase.ToString
    End Function


#Region "Option Sections"

    ''' <summary>The set of realized options a selected for this realization</summary>
    Public ReadOnly Property DesignOptionSelections As IReadOnlyKeyedCollection(Of WaterNetworkDesignOption, WaterNetworkDesignOptionRealization)
        Get
            Return _desOptSels
        End Get
    End Property

    ''' <summary>The realized option selected for the given design option, or Nothing if there is none</summary>
    Default Public ReadOnly Property DesignOptionSelection(forMDO As WaterNetworkDesignOption) As WaterNetworkDesignOptionRealization
        Get
            ' No selection has been installed yet, so no option can have one.
            If _desOptSels Is Nothing Then Return Nothing

            Dim sel As WaterNetworkDesignOptionRealization = Nothing
            ' The field is typed as IKeyedCollection, so it is cast to the read-only interface to
            ' reach TryGetItem. sel stays Nothing when the option has no selection.
            DirectCast(_desOptSels, IReadOnlyKeyedCollection(Of WaterNetworkDesignOption, WaterNetworkDesignOptionRealization)).TryGetItem(forMDO, sel)
            Return sel
        End Get
    End Property
#End Region 'Option Sections

#End Region 'Properties

#Region "Methods"

    ''' <summary>Makes all temporary water junctions needed for this water network realization.</summary>
    Public Sub MakeAllTemporaryJunctions()
        ' Pumps and valves are the only node kinds passed to the junction builder. Each must have
        ' at most two neighbouring nodes, or an ApplicationError is thrown.
        MakeAllTemporaryJunctions(Pumps)
        MakeAllTemporaryJunctions(Valves)
    End Sub
    ''' <summary>Uninstalls all temporary junctions, and clears the _
    ''' collection</summary>
    Public Sub UninstallAllTemporaryJunctions()

        ' Each temporary junction undoes its own pipe relinking against this realization. The list
        ' is cleared only after every junction has been uninstalled, so the loop never walks a
        ' list that is being emptied.
        For Each temp As TemporaryWaterJunction In TemporaryJunctions
            temp.UninstallSelf(Me, Nothing)
        Next

        TemporaryJunctions.Clear()
    End Sub


    ''' <summary>
    ''' Converts the result units of every component's statistics between the two unit systems.
    ''' Pipes, valves, pumps and tanks keep their statistics as the second item of their tuple;
    ''' reservoirs and junctions store them directly.
    ''' </summary>
    Public Sub ConvertAllResultUnits(fromSys As Managed.System, toSys As Managed.System)
        For Each pTup As Tuple(Of WaterPipeSpec, WaterPipeStatistics) In _pipes.Values
            pTup.Second.ConvertAllResultUnits(fromSys, toSys)
        Next
        For Each vTup As Tuple(Of WaterValveSpec, WaterValveStatistics) In _valves.Values
            vTup.Second.ConvertAllResultUnits(fromSys, toSys)
        Next
        For Each puTup As Tuple(Of WaterPumpSpec, WaterPumpStatistics) In _pumps.Values
            puTup.Second.ConvertAllResultUnits(fromSys, toSys)
        Next
        For Each tTup As Tuple(Of WaterStorageTankSpec, WaterTankStatistics) In _tanks.Values
            tTup.Second.ConvertAllResultUnits(fromSys, toSys)
        Next
        For Each wrStat As WaterReservoirStatistics In _reservoirs.Values()
            wrStat.ConvertAllResultUnits(fromSys, toSys)
        Next
        For Each jStat As WaterJunctionStatistics In _junctions.Values()
            jStat.ConvertAllResultUnits(fromSys, toSys)
        Next

        ' FixedLoadValues was computed in the old units, so its cache is dropped.
        _lStatCache = Nothing
    End Sub

#Region "Asset Associations"

#Region "Pipes"

    Public ReadOnly Property Pipes As IReadOnlyCollection(Of WaterPipe)
        Get
            Return _pipes.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddPipe(p As WaterPipe)
        AddPipe(p, Nothing)
    End Sub

    Public Sub AddPipe(p As WaterPipe, spec As WaterPipeSpec)
        ' Statistics start as Nothing until simulation results or LoadStatistics fill them.
        ' Dictionary.Add throws on a pipe that is already present. Unlike pumps and valves, adding
        ' a pipe makes no temporary junctions.
        _pipes.Add(p, New Tuple(Of WaterPipeSpec, WaterPipeStatistics)(spec, Nothing))
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemovePipe(p As WaterPipe)
        ' Removing a pipe that is not present does nothing.
        _pipes.Remove(p)
    End Sub

#End Region 'Remove

#Region "Specification"

    ''' <summary>
    ''' Method form of PipeSpecification; it returns Nothing for an unknown pipe.
    ''' </summary>
    Public Function GetPipeSpecification(p As WaterPipe) As WaterPipeSpec
        Return PipeSpecification(p)
    End Function
    Public Property PipeSpecification(p As WaterPipe) As WaterPipeSpec
        Get
            Dim t As Tuple(Of WaterPipeSpec, WaterPipeStatistics) = Nothing
            ' TryGetValue leaves t as Nothing for an unknown pipe, so the getter returns Nothing
            ' instead of throwing.
            _pipes.TryGetValue(p, t)
            Return t?.First
        End Get
        Set
            ' The setter changes the stored tuple in place and throws KeyNotFoundException when
            ' the pipe was never added.
            _pipes(p).First = Value
        End Set
    End Property

#End Region 'Specification

#Region "Statistics"

    Public Property PipeStatistics(p As WaterPipe) As WaterPipeStatistics
        Get
            Dim t As Tuple(Of WaterPipeSpec, WaterPipeStatistics) = Nothing
            _pipes.TryGetValue(p, t)
            Return t?.Second
        End Get
        Set
            ' Same in-place update as the specification setter: the spec is kept and only the
            ' statistics slot changes.
            _pipes(p).Second = Value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Pipes

#Region "Pumps"

    Public ReadOnly Property Pumps As IReadOnlyCollection(Of WaterPump)
        Get
            Return _pumps.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddPump(p As WaterPump)
        AddPump(p, Nothing)
    End Sub

    Public Sub AddPump(p As WaterPump, spec As WaterPumpSpec)
        _pumps.Add(p, New Tuple(Of WaterPumpSpec, WaterPumpStatistics)(spec, Nothing))
        ' Temporary junctions are made for the new pump only after it is stored. An
        ' ApplicationError for more than two neighbours propagates out of this call.
        MakeAllTemporaryJunctions(p)
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemovePump(p As WaterPump)
        ' Only the pump's entry is dropped; any temporary junctions made for it stay in
        ' TemporaryJunctions until UninstallAllTemporaryJunctions runs.
        _pumps.Remove(p)
    End Sub

#End Region 'Remove

#Region "Specification"

    Public Function GetPumpSpecification(p As WaterPump) As WaterPumpSpec
        Return PumpSpecification(p)
    End Function

    Public Property PumpSpecification(p As WaterPump) As WaterPumpSpec
        Get
            Dim t As Tuple(Of WaterPumpSpec, WaterPumpStatistics) = Nothing
            _pumps.TryGetValue(p, t)
            Return t?.First
        End Get
        Set
            _pumps(p).First = Value
        End Set
    End Property

#End Region 'Specification

#Region "Statistics"

    Public Property PumpStatistics(p As WaterPump) As WaterPumpStatistics
        Get
            Dim t As Tuple(Of WaterPumpSpec, WaterPumpStatistics) = Nothing
            _pumps.TryGetValue(p, t)
            Return t?.Second
        End Get
        Set
            _pumps(p).Second = Value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Pumps

#Region "Reservoirs"

    Public Sub AddReservoirStats(wr As WaterReservoir, stats As WaterReservoirStatistics)
        ' Adds a reservoir and its statistics in one step; Dictionary.Add throws on a reservoir
        ' that is already present.
        _reservoirs.Add(wr, stats)
    End Sub

    Public ReadOnly Property Reservoirs As IReadOnlyCollection(Of WaterReservoir)
        Get
            Return _reservoirs.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddReservoir(wr As WaterReservoir)
        ' The statistics slot starts as Nothing.
        _reservoirs.Add(wr, Nothing)
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemoveReservoir(wr As WaterReservoir)
        _reservoirs.Remove(wr)
    End Sub

#End Region 'Remove

#Region "Statistics"

    Public Property ReservoirStatistics(wr As WaterReservoir) As WaterReservoirStatistics
        Get
            ' Unlike the other statistics getters, this one indexes the dictionary directly. An
            ' unknown reservoir therefore throws KeyNotFoundException instead of returning
            ' Nothing.
            Return _reservoirs(wr)
        End Get
        Set(value As WaterReservoirStatistics)
            ' Assigning through the indexer adds the reservoir if it is not yet present.
            _reservoirs(wr) = value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Reservoirs

#Region "Valves"

    Public ReadOnly Property Valves As IReadOnlyCollection(Of WaterValve)
        Get
            Return _valves.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddValve(v As WaterValve)
        AddValve(v, Nothing)
    End Sub

    Public Sub AddValve(v As WaterValve, spec As WaterValveSpec)
        _valves.Add(v, New Tuple(Of WaterValveSpec, WaterValveStatistics)(spec, Nothing))
        ' As with pumps, temporary junctions are made for the valve straight after it is stored.
        MakeAllTemporaryJunctions(v)
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemoveValve(v As WaterValve)
        _valves.Remove(v)
    End Sub

#End Region 'Remove

#Region "Specification"

    Public Function GetValveSpecification(v As WaterValve) As WaterValveSpec
        Return ValveSpecification(v)
    End Function

    Public Property ValveSpecification(v As WaterValve) As WaterValveSpec
        Get
            Dim t As Tuple(Of WaterValveSpec, WaterValveStatistics) = Nothing
            _valves.TryGetValue(v, t)
            Return t?.First
        End Get
        Set
            _valves(v).First = Value
        End Set
    End Property

#End Region 'Specification

#Region "Statistics"

    Public Property ValveStatistics(v As WaterValve) As WaterValveStatistics
        Get
            Dim t As Tuple(Of WaterValveSpec, WaterValveStatistics) = Nothing
            _valves.TryGetValue(v, t)
            Return t?.Second
        End Get
        Set
            _valves(v).Second = Value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Valves

#Region "Tanks"

    Public ReadOnly Property Tanks As IReadOnlyCollection(Of WaterStorageTank)
        Get
            Return _tanks.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddTank(v As WaterStorageTank)
        AddTank(v, Nothing)
    End Sub

    Public Sub AddTank(v As WaterStorageTank, spec As WaterStorageTankSpec)
        ' Tanks, like pipes, get no temporary junctions when added.
        _tanks.Add(v, New Tuple(Of WaterStorageTankSpec, WaterTankStatistics)(spec, Nothing))
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemoveTank(v As WaterStorageTank)
        _tanks.Remove(v)
    End Sub

#End Region 'Remove

#Region "Specification"

    Public Function GetTankSpecification(v As WaterStorageTank) As WaterStorageTankSpec
        Return TankSpecification(v)
    End Function

    Public Property TankSpecification(t As WaterStorageTank) As WaterStorageTankSpec
        Get
            Dim tTup As Tuple(Of WaterStorageTankSpec, WaterTankStatistics) = Nothing
            _tanks.TryGetValue(t, tTup)
            Return tTup?.First
        End Get
        Set
            _tanks(t).First = Value
        End Set
    End Property

#End Region 'Specification

#Region "Statistics"

    Public Property TankStatistics(v As WaterStorageTank) As WaterTankStatistics
        Get
            Dim t As Tuple(Of WaterStorageTankSpec, WaterTankStatistics) = Nothing
            _tanks.TryGetValue(v, t)
            Return t?.Second
        End Get
        Set
            _tanks(v).Second = Value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Tanks

#Region "Junctions"

    Public Sub AddJunctionStats(n As WaterJunction, stats As WaterJunctionStatistics)
        ' Adds a junction with its statistics; Dictionary.Add throws if the junction is already
        ' present.
        _junctions.Add(n, stats)
    End Sub

    Public ReadOnly Property Junctions As IReadOnlyCollection(Of WaterJunction)
        Get
            Return _junctions.ReadOnlyKeys
        End Get
    End Property

#Region "Add"

    Public Sub AddJunction(sw As WaterJunction)
        ' MakeTemporaryJunction also calls this, so temporary junctions appear in Junctions and
        ' get statistics slots like real ones.
        _junctions.Add(sw, Nothing)
    End Sub

#End Region 'Add

#Region "Remove"

    Public Sub RemoveJunction(t As WaterJunction)
        _junctions.Remove(t)
    End Sub

#End Region 'Remove

#Region "Statistics"

    Public Property JunctionStatistics(sw As WaterJunction) As WaterJunctionStatistics
        Get
            Dim tTup As WaterJunctionStatistics = Nothing
            ' Returns Nothing for an unknown junction, matching the getters of the other component
            ' kinds.
            _junctions.TryGetValue(sw, tTup)
            Return tTup
        End Get
        Set(value As WaterJunctionStatistics)
            ' Assigning through the indexer adds the junction if it is missing.
            _junctions(sw) = value
        End Set
    End Property

#End Region 'Statistics

#End Region 'Junctions

#End Region 'Asset Associations

#Region "Overall Statistics"

#Region "Volume"

    '''<summary>Gets the total fixed volume of this water network realization</summary>
    <Description(FIXED_VOL_DESC)>
    Public ReadOnly Property FixedVolume As Double
        Get
            ' Fixed values come from the network itself, not from this realization's selections.
            Return WaterNetwork.FixedVolume
        End Get
    End Property
    Public Shared ReadOnly Property FixedVolumeDescription As String
        Get
            Return FIXED_VOL_DESC
        End Get
    End Property

    '''<summary>This computes the total volume of this water network
    ''' realization from the specifications of its pumps, valves, tanks _
    ''' and pipes.</summary>
    <Description(TOT_VOL_DESC)>
    Public ReadOnly Property TotalVolume As Double
        Get
            ' Sums the Volume of every pump, valve and tank specification, then adds the pipes,
            ' whose specification volume is multiplied by the pipe Length. For example, a pipe
            ' spec volume of 0.05 on a pipe of length 200 adds 10. Components whose spec is
            ' Nothing or IsNull add nothing.
            Dim tot As Double = 0.0

            'First, compute all of the specified or variable components (Just numbers)
            tot += ComputeValueAdder(_pumps.Values, Function(spec As Specification) spec.Volume)
            tot += ComputeValueAdder(_valves.Values, Function(spec As Specification) spec.Volume)
            tot += ComputeValueAdder(_tanks.Values, Function(spec As Specification) spec.Volume)

            'Now get the pipe volume (need to multiply by pipe's length)
            For Each pSpec As KeyValuePair(Of WaterPipe, Tuple(Of WaterPipeSpec, WaterPipeStatistics)) In _pipes
                Dim pipeSpec As WaterPipeSpec = pSpec.Value.First
                If (pipeSpec IsNot Nothing) AndAlso (Not pipeSpec.IsNull) Then tot += pipeSpec.Volume * pSpec.Key.Length
            Next

            Return tot
        End Get
    End Property
    Public Shared ReadOnly Property TotalVolumeDescription As String
        Get
            Return GetDisplayValue(GetType(WaterNetworkRealization), "TotalVolume")
        End Get
    End Property

#End Region 'Volume

#Region "Weight"

    '''<summary>Gets the total fixed weight of this water network realization</summary>
    <Description("The total weight of all non-variable assets and components of this microgrid solution")>
    Public ReadOnly Property FixedWeight As Double
        Get
            Return WaterNetwork.FixedWeight
        End Get
    End Property
    Public Shared ReadOnly Property FixedWeightDescription As String
        Get
            Return GetDisplayValue(GetType(WaterNetworkRealization), "FixedWeight")
        End Get
    End Property
    '''<summary>This computes the total weight of this water network
    ''' realization from the specifications of its pumps, valves, tanks _
    ''' and pipes.</summary>
    <Description(TOT_WGHT_DESC)>
    Public ReadOnly Property TotalWeight As Double
        Get
            ' Same summation as TotalVolume but over Weight: per-item values for pumps, valves and
            ' tanks, and per-length values times Length for pipes.
            Dim tot As Double = 0.0

            'First, compute all of the specified or variable components (Just numbers)
            tot += ComputeValueAdder(_pumps.Values, Function(spec As Specification) spec.Weight)
            tot += ComputeValueAdder(_valves.Values, Function(spec As Specification) spec.Weight)
            tot += ComputeValueAdder(_tanks.Values, Function(spec As Specification) spec.Weight)

            'Now get the pipe weight (need to multiply by pipe's length)
            For Each pSpec As KeyValuePair(Of WaterPipe, Tuple(Of WaterPipeSpec, WaterPipeStatistics)) In _pipes
                Dim pipeSpec As WaterPipeSpec = pSpec.Value.First
                If (pipeSpec IsNot Nothing) AndAlso (Not pipeSpec.IsNull) Then tot += pipeSpec.Weight * pSpec.Key.Length
            Next

            Return tot
        End Get
    End Property
    Public Shared ReadOnly Property TotalWeightDescription As String
        Get
            Return GetDisplayValue(GetType(WaterNetworkRealization), "TotalWeight")
        End Get
    End Property

#End Region 'Weight

#Region "Cost"

    ''' <summary>Gets teh total fixed cost of this water network realization</summary>
    <Description("The total cost of all non-variable assets and components of this water network solution")>
    Public ReadOnly Property FixedCost As Double
        Get
            Return WaterNetwork.FixedCost
        End Get
    End Property
    Public Shared ReadOnly Property FixedCostDescription As String
        Get
            Return FIXED_COST_DESC
        End Get
    End Property
    '''<summary>This computes the total capital cost of the pumps, valves, _
    ''' pipes and tanks of this water network realization.</summary>
    '''
    <Description("The total cost of all assets and components of this water network solution")>
    Public ReadOnly Property TotalCost As Decimal
        Get
            ' Returned as Decimal, unlike volume and weight. Pumps, valves and tanks share one
            ' helper over their spec/statistics dictionaries, while pipes go through
            ' ComputeTotalCapitalPipeCost.
            Return UtilFuncs.ComputeTotalCapitalCost(_pumps) +
                UtilFuncs.ComputeTotalCapitalCost(_valves) +
                UtilFuncs.ComputeTotalCapitalPipeCost(_pipes) +
                UtilFuncs.ComputeTotalCapitalCost(_tanks)
        End Get
    End Property
    Public Shared ReadOnly Property TotalCostDescription As String
        Get
            Return GetDisplayValue(GetType(WaterNetworkRealization), "TotalCost")
        End Get
    End Property

#End Region 'Cost

#End Region 'Overall Statistics

#Region "Load Tier"

    ''' <summary>Gets the set of all load tiers that actually house loads</summary>
    Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
        Get
            ' Returns Nothing when no Driver instance exists.
            If Driver.INSTANCE Is Nothing Then Return Nothing
            Return New UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count)
        End Get
    End Property

    Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
        Get
            ' This overload is cached in _lStatCache and computed only from the pumps. The
            ' per-tier overload below is recomputed on every call.
            If _lStatCache IsNot Nothing Then Return _lStatCache

            _lStatCache = ComputeLoadStats(Pumps)
            Return _lStatCache
        End Get
    End Property
    Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
        Get
            Return ComputeLoadStats(Pumps, ofTier)
        End Get
    End Property


#End Region 'Load Tier

#Region "Period Tools"

    ''' <summary>Computes the greatest common factor period for this water _
    ''' network, which is short enough to use as the accumulation period, _
    ''' but long enough to be reasonable.</summary>
    ''' <returns>The largest whole-unit accumulation period that is a factor _
    ''' of all junctions'. If there are no junctions or reservoirs, then a _
    ''' default period is returned.</returns>
    Public Function FindGreatestCommonFactorPeriod() As TimeAccumulation
        'Check for the no accumulation case
        If Junctions.Count = 0 AndAlso Reservoirs.Count = 0 Then Return New TimeAccumulation

        'Check for the GCF accumulation
        Dim locs As New MultiEnumerableView(Of ILoadContainer)(Junctions, Reservoirs)

        ' Takes the greatest common factor of every junction and reservoir period in whole
        ' seconds; the running value holds seconds. The first container is visited again by the
        ' loop, which changes nothing because GCF(x, x) = x.
        Dim minutes As Long = CLng(locs.First.PeriodInUnits(TimeAccumulation.Units.Seconds))
        For Each jRes As ILoadContainer In locs
            minutes = MathExt.GCF(minutes, CLng(jRes.PeriodInUnits(TimeAccumulation.Units.Seconds)))
        Next

        ' The factor is then expressed in the largest unit in which it is whole. The method moves
        ' up a unit only while the value is whole in that unit and at or above the next unit's
        ' size.
        Dim ta As New TimeAccumulation(minutes, TimeAccumulation.Units.Seconds)

        Dim asMinutes As Double = ta.InMinutes
        ' For example, periods of 90 s and 60 s give 30 s, which is 0.5 minutes, so the seconds
        ' value is returned unchanged.
        If Not asMinutes.IsWhole Then Return ta
        ' For example, periods of 3600 s and 5400 s give 1800 s, which is 30 whole minutes and
        ' under 60, so 30 minutes is returned.
        If asMinutes < 60.0 Then Return New TimeAccumulation(asMinutes, TimeAccumulation.Units.Minutes)

        Dim asHours As Double = ta.InHours
        ' For example, 5400 s is 90 minutes but 1.5 hours, so it stays in minutes.
        If Not asHours.IsWhole Then Return New TimeAccumulation(asMinutes, TimeAccumulation.Units.Minutes)
        ' For example, periods of 7200 s and 10800 s give 3600 s, which is 1 hour, and it is
        ' returned in hours.
        If asHours < 24.0 Then Return New TimeAccumulation(asHours, TimeAccumulation.Units.Hours)

        Dim asDays As Double = ta.InDays
        ' A whole number of hours that is not a whole number of days, such as 36 hours, is
        ' returned in hours.
        If Not asDays.IsWhole Then Return New TimeAccumulation(asHours, TimeAccumulation.Units.Hours)
        If asDays < 7.0 Then Return New TimeAccumulation(asDays, TimeAccumulation.Units.Days)

        ' A whole number of days of 7 or more falls through to a default-constructed
        ' TimeAccumulation. This is the same value returned when there are no junctions or
        ' reservoirs.
        Return New TimeAccumulation
    End Function
    ''' <summary>Finds the load container with the smallest allowed _
    ''' accumulation period from amongst all junctions and reservoirs of _
    ''' this water network realization.</summary>
    ''' <returns>The ILoadContainer that has the least period</returns>
    Public Function FindLeastPeriodDataContainer() As ILoadContainer
        ' Starts at Integer.MaxValue so that any container with a smaller period replaces it. Ties
        ' keep the earlier container, and junctions are checked before reservoirs. With no
        ' junctions or reservoirs the result is Nothing. CInt throws OverflowException for a
        ' period above Integer.MaxValue seconds.
        Dim leastPeriod As Integer = Integer.MaxValue
        Dim retVal As ILoadContainer = Nothing

        For Each sw As WaterJunction In Junctions
            Dim swPer As Integer = CInt(sw.PeriodInUnits(TimeAccumulation.Units.Seconds))
            If swPer < leastPeriod Then
                leastPeriod = swPer
                retVal = sw
            End If
        Next

        For Each res As WaterReservoir In Reservoirs
            Dim resPer As Integer = CInt(res.PeriodInUnits(TimeAccumulation.Units.Seconds))
            If resPer < leastPeriod Then
                leastPeriod = resPer
                retVal = res
            End If
        Next

        Return retVal
    End Function

#End Region 'Period Tools

#Region "Graph"

    ''' <summary>Builds the graph for solving from this realization</summary>
    ''' <returns>A graph object that has nodes for all the junctions, pumps, _
    ''' and tanks, and has edges (partially realized) for the pipes.</returns>
    Public Function BuildGraph() As WaterNetwork.Graph
        ' Nodes are added before edges because each pipe looks up its end nodes in the graph
        ' through FirstNode and SecondNode.
        Dim retVal As New WaterNetwork.Graph

        ' Pumps, tanks and valves become nodes that carry their spec/statistics tuple, with a null
        ' status taken from their specification. Reservoirs and junctions, including temporary
        ' ones, are always CannotBeNull and carry no payload.
        LoadGraphNodes(_pumps, retVal)
        LoadGraphNodes(_tanks, retVal)
        LoadGraphNodes(_valves, retVal)

        For Each res As WaterReservoir In _reservoirs.Keys
            retVal.Add(New WaterNetwork.GNode(res, INullable.NullStatusEnum.CannotBeNull, Nothing))
        Next

        For Each sw As WaterJunction In _junctions.Keys
            retVal.Add(New WaterNetwork.GNode(sw, INullable.NullStatusEnum.CannotBeNull, Nothing))
        Next

        For Each p As WaterPipe In _pipes.Keys
            ' A pipe whose own IsNull flag is set gets no edge.
            If p.IsNull Then Continue For

            Dim ge As New WaterNetwork.GEdge(p, Nothing)

            Dim node1 As WaterNetwork.GNode = retVal(p.FirstNode)
            Dim node2 As WaterNetwork.GNode = retVal(p.SecondNode)
            ' An end with no realized node (IsEmpty) is filled with a BlankNode at that pipe end's
            ' location, so every edge has two usable endpoints.
            If node1.IsEmpty Then node1.WNNode = New WaterNetwork.BlankNode(p.WaterNetwork, p.FirstNode.Location)
            If node2.IsEmpty Then node2.WNNode = New WaterNetwork.BlankNode(p.WaterNetwork, p.SecondNode.Location)

            ge.Node1 = node1
            ge.Node2 = node2

            ' Edges point from FirstNode to SecondNode: the first end lists the pipe as outgoing
            ' and the second as incoming.
            node1.OutEdges.Add(ge)
            node2.InEdges.Add(ge)
        Next

        Return retVal
    End Function

#End Region 'Graph

#Region "Load Property Entries"
    ''' <summary>Adds sub entries containing the property entires of this WaterNetworkRealization</summary>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry)
        'cost
        Dim tC As Decimal = TotalCost
        ' Each variable value is the total minus the network's fixed value. For example, a total
        ' cost of 1500 with a fixed cost of 1000 reports 500 as variable cost.
        Dim fixC As Decimal = WaterNetwork.FixedCost
        pe.AddSubProperty("Fixed Cost", fixC, "Cost", GetDisplayValue(Me, "FixedCost"), PropertyEntry.COST_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Cost", tC - fixC, "Cost", "The portion of the total cost of this solution that is due to variable selections.", PropertyEntry.COST_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Cost", tC, "Cost", GetDisplayValue(Me, "TotalCost"), PropertyEntry.COST_STYLE, Nothing, Nothing)

        'weight
        Dim tW As Double = TotalWeight
        Dim fixW As Double = WaterNetwork.FixedWeight
        pe.AddSubProperty("Fixed Weight", fixW, "Weight", GetDisplayValue(Me, "FixedWeight"), PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Weight", tW - fixW, "Weight", "The portion of the total weight of this solution that is due to variable selections.", PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Weight", tW, "Weight", GetDisplayValue(Me, "TotalWeight"), PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)

        'volume
        Dim tV As Double = TotalVolume
        Dim fixV As Double = WaterNetwork.FixedVolume
        pe.AddSubProperty("Fixed Volume", fixV, "Volume", GetDisplayValue(Me, "FixedVolume"), PropertyEntry.VOLUME_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Variable Volume", tV - fixV, "Volume", "The portion of the total volume of this solution that is due to variable selections.", PropertyEntry.VOLUME_STYLE, Nothing, Nothing)
        pe.AddSubProperty("Total Volume", tV, "Volume", GetDisplayValue(Me, "TotalVolume"), PropertyEntry.VOLUME_STYLE, Nothing, Nothing)

        ' The overall load figure uses the cached FixedLoadValues, and each tier in UsedLoadTiers
        ' uses the uncached per-tier overload.
        GetLoadProperties(pe, FixedLoadValues, UsedLoadTiers, Function(lt As LoadTier) FixedLoadValues(lt), Nothing, "Load")
    End Sub
#End Region 'Load Property Entries

#Region "Statistics Save and Load - uses SimulationResults.wns file"

#Region "Save"

    Public Overridable Function SaveStatistics(into As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Bundles the network statistics, plus a GUID-keyed statistics dictionary for each
        ' non-empty component kind, into one DataStore.
        Dim unique As New DataStore(Of String)
        ' The network-wide statistics are stored even when Nothing. Empty component kinds are left
        ' out, and LoadStatistics only resolves tags whose object casts to the expected dictionary
        ' type.
        unique.AddObject(WATER_NET_STATS_TAG, WaterNetworkStatistics)

#Region "Component-wise"

        'pipes
        If Not IsNullOrEmpty(_pipes) Then unique.AddObject(PIPE_STATS_TAG, ExtractStats(_pipes))

        'valves
        If Not IsNullOrEmpty(_valves) Then unique.AddObject(VALVE_STATS_TAG, ExtractStats(_valves))

        'pumps
        If Not IsNullOrEmpty(_pumps) Then unique.AddObject(PUMP_STATS_TAG, ExtractStats(_pumps))

        'reservoirs
        If Not IsNullOrEmpty(_reservoirs) Then unique.AddObject(RES_STATS_TAG, ExtractStats(_reservoirs))

        'tanks
        If Not IsNullOrEmpty(_tanks) Then unique.AddObject(TANK_STATS_TAG, ExtractStats(_tanks))

        'junctions
        If Not IsNullOrEmpty(_junctions) Then unique.AddObject(JUNCTION_STATS_TAG, ExtractStats(_junctions))

#End Region 'Component-wise

        ' Stored under the network's GUID, which is the same key LoadStatistics looks up.
        ' Statistics saved by one realization therefore load into any realization of the same
        ' network.
        into.AddObject(WaterNetwork.GUID.ToString, unique)

        Return errLog
    End Function

#End Region 'Save

#Region "Load"

    Public Overridable Function LoadStatistics(from As IInputArchiveNode, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim unique As DataStore(Of String) = ExtractObject(Of DataStore(Of String))(from, WaterNetwork.GUID.ToString,
                                                                                    Nothing, errLog, "Water Network Realization", "No Statistics Recorded")
        ' When no DataStore exists under the network GUID, no statistics are changed.
        If unique Is Nothing Then Return errLog

        Dim readObj As Object = Nothing

        'get the water network stats
        unique.TryGetObject(WATER_NET_STATS_TAG, readObj)
        ' TryCast gives Nothing when the stored object is missing or of another type, and that
        ' Nothing replaces any current network statistics.
        WaterNetworkStatistics = TryCast(readObj, WaterNetworkStatistics)

#Region "Component-wise"

        'pipees
        unique.TryGetObject(PIPE_STATS_TAG, readObj)
        ' Each component kind is restored by GUID. A kind whose object is absent or not the
        ' expected dictionary type keeps its current statistics.
        Dim pStats As Dictionary(Of Guid, WaterPipeStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterPipeStatistics))
        If pStats IsNot Nothing Then ResolveStatistics(pStats, _pipes)

        'pumps
        unique.TryGetObject(PUMP_STATS_TAG, readObj)
        Dim puStats As Dictionary(Of Guid, WaterPumpStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterPumpStatistics))
        If puStats IsNot Nothing Then ResolveStatistics(puStats, _pumps)

        'reservoirs
        unique.TryGetObject(RES_STATS_TAG, readObj)
        Dim rStats As Dictionary(Of Guid, WaterReservoirStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterReservoirStatistics))
        If rStats IsNot Nothing Then ResolveStatistics(rStats, _reservoirs)

        'tanks
        unique.TryGetObject(TANK_STATS_TAG, readObj)
        Dim tankStats As Dictionary(Of Guid, WaterTankStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterTankStatistics))
        If tankStats IsNot Nothing Then ResolveStatistics(tankStats, _tanks)

        'junctions
        unique.TryGetObject(JUNCTION_STATS_TAG, readObj)
        Dim jStats As Dictionary(Of Guid, WaterJunctionStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterJunctionStatistics))
        If jStats IsNot Nothing Then ResolveStatistics(jStats, _junctions)

        'valves
        unique.TryGetObject(VALVE_STATS_TAG, readObj)
        Dim vStats As Dictionary(Of Guid, WaterValveStatistics) = TryCast(readObj, Dictionary(Of Guid, WaterValveStatistics))
        If vStats IsNot Nothing Then ResolveStatistics(vStats, _valves)

#End Region 'Component-wise

        Return errLog
    End Function

#End Region 'Load

#End Region 'Statistics Save and Load - uses SimulationResults.wns file

#Region "Option Selection Adder"
    ''' <summary>Copies the necessary information from the water network design option
    ''' realization into this one. Used by the WaterNetworkDesignOptionRealization's
    ''' Install/Uninstall functions only.</summary>
    ''' <param name="real">The option realization that contains the information to-be installed.</param>
    Protected Friend Sub SetRealization(real As WaterNetworkDesignOptionRealization)
        ' Created on the first install.
        If _desOptSels Is Nothing Then _desOptSels = New WNDOCol()

        ' Removing first replaces an earlier selection for the same option, because
        ' KeyedCollection.Add throws on a duplicate key. Removing an absent key does nothing.
        _desOptSels.Remove(real.WaterOption)
        _desOptSels.Add(real)
    End Sub

#End Region  'Option Selection Adder

#Region "Statistics Tools"

    ''' <summary>
    ''' The extractor takes the base Specification, so one lambda such as spec.Volume serves the
    ''' pump, valve and tank spec types alike. Specs that are Nothing or IsNull are skipped.
    ''' </summary>
    Private Shared Function ComputeValueAdder(Of SpecT As {Specification}, StatT)(items As IEnumerable(Of Tuple(Of SpecT, StatT)), valExtract As Func(Of Specification, Double)) As Double
        Dim tot As Double = 0.0
        For Each item As Tuple(Of SpecT, StatT) In items
            Dim it As SpecT = item.First
            If it IsNot Nothing AndAlso Not it.IsNull Then tot += valExtract(it)
        Next
        Return tot
    End Function

    ''' <summary>
    ''' Matches saved GUIDs against the current assets with a nested scan, costing the saved count
    ''' times the asset count in comparisons. Saved entries for assets no longer present are
    ''' ignored, and assets with no saved entry keep their statistics.
    ''' </summary>
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified, SpecT As {Specification}, StatT)(fromDict As Dictionary(Of Guid, StatT), intoDict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT)))
        If intoDict.Count = 0 Then Return

        For Each kvp As KeyValuePair(Of Guid, StatT) In fromDict
            For Each items As KeyValuePair(Of AssetT, Tuple(Of SpecT, StatT)) In intoDict
                If kvp.Key = items.Key.GUID Then
                    ' Changing the tuple in place leaves the dictionary itself untouched, so the
                    ' enumeration is not disturbed.
                    items.Value.Second = kvp.Value
                    Exit For
                End If
            Next
        Next
    End Sub
    Private Shared Sub ResolveStatistics(Of AssetT As IUniquelyIdentified, StatT)(fromDict As Dictionary(Of Guid, StatT), intoDict As Dictionary(Of AssetT, StatT))
        If intoDict.Count = 0 Then Return

        For Each kvp As KeyValuePair(Of Guid, StatT) In fromDict
            For Each items As KeyValuePair(Of AssetT, StatT) In intoDict
                If kvp.Key = items.Key.GUID Then
                    ' Reservoirs and junctions hold statistics directly, so the dictionary entry
                    ' is overwritten. Exit For leaves the inner loop at once, so its enumerator is
                    ' never advanced after the write.
                    intoDict(items.Key) = kvp.Value
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Re-keys statistics by asset GUID, which is what ResolveStatistics matches on when loading.
    ''' Two assets with the same GUID make Add throw.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As IUniquelyIdentified, StatT)(dict As Dictionary(Of AssetT, StatT)) As Dictionary(Of Guid, StatT)
        Dim retVal As New Dictionary(Of Guid, StatT)(dict.Count)
        For Each kvp As KeyValuePair(Of AssetT, StatT) In dict
            retVal.Add(kvp.Key.GUID, kvp.Value)
        Next
        Return retVal
    End Function
    ''' <summary>
    ''' Each path key becomes a pair of end-node GUIDs, with Guid.Empty used for a missing end. Two
    ''' paths with the same pair of ends make Add throw.
    ''' </summary>
    Private Shared Function ExtractPathStats(dict As Dictionary(Of Path, PathStatistics)) As Dictionary(Of Pair(Of Guid, Guid), PathStatistics)
        Dim retVal As New Dictionary(Of Pair(Of Guid, Guid), PathStatistics)(dict.Count)
        For Each kvp As KeyValuePair(Of Path, PathStatistics) In dict
            Dim ID1 As Guid = If(kvp.Key.Node1 Is Nothing, Guid.Empty, kvp.Key.Node1.GUID)
            Dim ID2 As Guid = If(kvp.Key.Node2 Is Nothing, Guid.Empty, kvp.Key.Node2.GUID)

            retVal.Add(MakePair(ID1, ID2), kvp.Value)
        Next
        Return retVal
    End Function
    ''' <summary>
    ''' Keeps only the statistics half of each tuple; specifications are not saved.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As IUniquelyIdentified, SpecT As {Specification}, StatT)(dict As Dictionary(Of AssetT, Tuple(Of SpecT, StatT))) As Dictionary(Of Guid, StatT)
        Dim retVal As New Dictionary(Of Guid, StatT)(dict.Count)
        For Each kvp As KeyValuePair(Of AssetT, Tuple(Of SpecT, StatT)) In dict
            retVal.Add(kvp.Key.GUID, kvp.Value.Second)
        Next
        Return retVal
    End Function

    Private Shared Sub LoadGraphNodes(Of EntT As IWaterNode, SpecT As {Specification}, StatT)(fromList As IEnumerable(Of KeyValuePair(Of EntT, Tuple(Of SpecT, StatT))), intoGraph As WaterNetwork.Graph)
        For Each kvp As KeyValuePair(Of EntT, Tuple(Of SpecT, StatT)) In fromList
            ' The whole spec/statistics tuple becomes the node payload, and the node's null status
            ' follows its specification.
            intoGraph.Add(New WaterNetwork.GNode(kvp.Key, GetNullStatus(kvp.Value.First), kvp.Value))
        Next
    End Sub
    Private Shared Function GetNullStatus(Of SpecT As {Specification})(spec As SpecT) As INullable.NullStatusEnum
        ' A component with no chosen specification is treated the same as one whose specification
        ' is null.
        If spec Is Nothing Then Return INullable.NullStatusEnum.IsNull
        Return If(spec.IsNull, INullable.NullStatusEnum.IsNull, INullable.NullStatusEnum.CannotBeNull)
    End Function

    ''' <summary>
    ''' Builds the statistics-only dictionaries for junctions and reservoirs with every slot set to
    ''' Nothing. Items that are Nothing are skipped unless skipNulls is False.
    ''' </summary>
    Private Shared Function MakeDictionary(Of T As IUniquelyIdentified, StatT)(fromList As IEnumerable(Of T), Optional skipNulls As Boolean = True) As Dictionary(Of T, StatT)
        Dim retVal As New UIDDictionary(Of T, StatT)(fromList.Count)
        For Each item As T In fromList
            If item Is Nothing AndAlso skipNulls Then Continue For

            retVal.Add(item, Nothing)
        Next
        Return retVal
    End Function
    ''' <summary>
    ''' A component with exactly one specification keeps it as fixed, and is left out entirely when
    ''' that specification IsNull and skipNulls is set. With zero or several specifications the spec
    ''' stays Nothing. For example, a pump with one null spec is absent from Pumps, while a pump
    ''' with three specs is kept with spec Nothing.
    ''' </summary>
    Private Shared Function MakeDictionary(Of T As {ISpecified(Of SpecT), IUniquelyIdentified}, SpecT As {Specification}, StatT)(fromList As IReadOnlyCollection(Of T), Optional skipNulls As Boolean = True) As Dictionary(Of T, Tuple(Of SpecT, StatT))
        Dim retVal As New UIDDictionary(Of T, Tuple(Of SpecT, StatT))(fromList.Count)
        For Each item As T In fromList
            Dim spec As SpecT = Nothing
            If item.Specifications.Count = 1 Then
                spec = item.Specifications(0)
                If spec.IsNull AndAlso skipNulls Then Continue For
            End If

            retVal.Add(item, New Tuple(Of SpecT, StatT)(spec, Nothing))
        Next
        Return retVal
    End Function


#End Region 'Statistics Tools

#Region "Temporary Junction Tools"

    ''' <summary>
    ''' Runs the per-node builder on each node in turn. An ApplicationError stops at the offending
    ''' node, and junctions already made for earlier nodes stay in place.
    ''' </summary>
    Private Sub MakeAllTemporaryJunctions(Of NodeT As {Class, IWaterNode, IElevated})(nodeSet As IEnumerable(Of NodeT))
        For Each node As NodeT In nodeSet
            MakeAllTemporaryJunctions(node)
        Next
    End Sub
    Private Sub MakeAllTemporaryJunctions(Of NodeT As {Class, IWaterNode, IElevated})(node As NodeT)
        ' Finds the pipes touching the node, then the nodes at their far ends. Each neighbour gets
        ' its own temporary junction holding the pipes that run to it. For example, a pump joined
        ' to junction A by one pipe and to junction B by two pipes gets two temporary junctions:
        ' one relinks one pipe, the other relinks two.
        Dim connectedPipes As List(Of WaterPipe) = FindAllPipes(node, Pipes)
        Dim connectedNodes As ICollection(Of IWaterNode) = FindAllConnectedNodes(node, connectedPipes, False)

        ' More than two neighbours is an error; one or two are allowed, and a node with none gets
        ' no temporary junction.
        If connectedNodes.Count > 2 Then Throw New ApplicationError(FirstCharUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(node)) & " has too many (>2) other nodes attached to it.  It should have exactly 2.")

        For Each connNode As IWaterNode In connectedNodes
            Dim branPipes As IEnumerable(Of WaterPipe) = FindAllPipes(node, connNode, connectedPipes)
            MakeTemporaryJunction(Of NodeT)(node, branPipes)
        Next

    End Sub

    ''' <summary>
    ''' Puts a temporary junction between node and the given pipes in this realization only: the
    ''' base network's junction list is left alone (UninstallSelf(Me) undoes exactly this).
    ''' </summary>
    Private Sub MakeTemporaryJunction(Of NodeT As {Class, IWaterNode, IElevated})(node As NodeT, pipes As IEnumerable(Of WaterPipe))
        ' Nothing is made when there are no pipes to relink.
        If IsNullOrEmpty(pipes) Then Exit Sub
        Dim pipeList As New List(Of WaterPipe)(pipes)
        Dim tj As New TemporaryWaterJunction(node.WaterNetwork) With {.OriginalNode = node, .RelinkPipes = pipeList}
        ' Copies the node's elevation, so the junction sits at the same height as the node it
        ' replaces on these pipes.
        tj.Elevation = node.Elevation
        For Each p As WaterPipe In pipeList
            ' The pipe objects are changed in place: the end that referred to the node is pointed
            ' at the temporary junction. A pipe whose FirstNode is not the node has its SecondNode
            ' replaced.
            If p.FirstNode Is node Then
                p.FirstNode = tj
            Else
                p.SecondNode = tj
            End If
        Next
        ' Registered as a junction, so it gets a statistics slot and a graph node, and also in
        ' TemporaryJunctions, so UninstallAllTemporaryJunctions can undo it.
        AddJunction(tj)
        TemporaryJunctions.Add(tj)
    End Sub

#End Region 'Temporary Junction Tools

#Region "Construction"

    ''' <summary>Internal use only.  Nudge, nudge.  Wink, wink.</summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Every asset dictionary is built from the network before any design option is installed, so
    ''' installation runs against a fully populated realization. The parameterless constructor
    ''' leaves WaterNetwork and these ReadOnly dictionaries as Nothing.
    ''' </summary>
    Public Sub New(fromWN As WaterNetwork)
        MyBase.New(fromWN, True)

        WaterNetwork = fromWN

        _pipes = MakeDictionary(Of WaterPipe, WaterPipeSpec, WaterPipeStatistics)(WaterNetwork.Pipes)
        _pumps = MakeDictionary(Of WaterPump, WaterPumpSpec, WaterPumpStatistics)(WaterNetwork.Pumps)
        _valves = MakeDictionary(Of WaterValve, WaterValveSpec, WaterValveStatistics)(WaterNetwork.Valves)
        _tanks = MakeDictionary(Of WaterStorageTank, WaterStorageTankSpec, WaterTankStatistics)(WaterNetwork.Tanks)

        _junctions = MakeDictionary(Of WaterJunction, WaterJunctionStatistics)(WaterNetwork.Junctions)

        ' The network's existing temporary junctions are listed here, but this loop does not add
        ' them to the junction dictionary.
        For Each tJunc As TemporaryWaterJunction In WaterNetwork.TemporaryJunctions
            TemporaryJunctions.Add(tJunc)
        Next

        _reservoirs = MakeDictionary(Of WaterReservoir, WaterReservoirStatistics)(WaterNetwork.Reservoirs)

        For Each desOpt As WaterNetworkDesignOption In WaterNetwork.DesignOptions
            ' Design options with exactly one enumerated choice are installed at once, which
            ' records them through SetRealization. Options with more choices are left unselected
            ' here.
            If desOpt.EnumeratedSize = 1 Then
                CType(desOpt.Enumerate(False).First, WaterNetworkDesignOptionRealization).Install(Me)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keys each option realization by its WaterOption, comparing options with
    ''' UniquelyIdentifiedComparer. The 8 passed to KeyedCollection is the item count beyond which
    ''' it builds a lookup dictionary.
    ''' </summary>
    Private Class WNDOCol
        Inherits KeyedCollection(Of WaterNetworkDesignOption, WaterNetworkDesignOptionRealization)

        Protected Overrides Function GetKeyForItem(item As WaterNetworkDesignOptionRealization) As WaterNetworkDesignOption
            Return item.WaterOption
        End Function

        Public Sub New()
            MyBase.New(UniquelyIdentifiedComparer(Of WaterNetworkDesignOption).INSTANCE, 8)
        End Sub

    End Class

#End Region 'Construction

#End Region 'Methods

End Class
