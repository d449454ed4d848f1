// Stands in for the native objects of the performance-reliability model (the C++ PRM library:
// its driver, solution, site and the statistics each simulated part gathers), which can't be
// had: each is a plain unsafe struct holding what the native object holds. The simulation that
// fills them is Native/Engine.cs; Module1 (Native/Module1.Statistics.cs) reads them for the
// evaluator. The types stay internal, so no public top-level namespace PRM is seen by the
// Visual Basic callers of MDT.PRM.
using System.Runtime.InteropServices;
using NativeLayouts;
using boost.accumulators;

namespace PRM.Utility
{
    /// <summary>A full statistic (104 bytes): a full accumulator set.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct FullStatistics { public FullAccumulator acc; }

    /// <summary>A mean statistic (40 bytes): a mean accumulator set.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct MeanStatistics { public MeanAccumulator acc; }

    /// <summary>A count statistic.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct CountStatistics { public CountAccumulator acc; }

    /// <summary>A statistic that also keeps its samples, for quantiles.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct StatisticsSet { public StatisticsAccumulator acc; }
}

namespace PRM
{
    using PRM.Utility;

    /// <summary>
    /// The count block of a shared handle: the number of holders and the handle of the engine
    /// object they share.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct SharedBlock { public long uses; public long handle; }

    /// <summary>
    /// The native driver of the model (24 bytes): the handle of the engine that runs the
    /// simulations, the seed it was made with, and the number of runs made.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    internal struct Driver { public long engine; public uint seed; public uint reserved; public long runs; }

    /// <summary>A native failure mode: the handle of the engine's failure process.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct FailureMode { public long handle; }

    /// <summary>
    /// The solution of one simulation: the simulated site and the efficiencies and utilizations
    /// measured over the whole run.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct hispeed_solution_t
    {
        public NativeSiteStruct microgrid_solutions;
        public double diesel_eff;
        public double ng_eff;
        public double diesel_util;
        public double ng_util;
        public double bat_charge_eff;
        public double bat_disch_eff;
        public double sim_time;
    }

    /// <summary>
    /// The native site of a solution: its statistics and the lowest non-zero and highest load
    /// tier it holds.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal unsafe struct Site { public SiteStatistics* stats; public ulong min_non_zero; public ulong max; }

    /// <summary>The statistics holder of a thermal load.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal unsafe struct ThermalLoadHolder { public ThermalLoadStatistics* stats; }

    /// <summary>Whether a part is connected to its grid.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    internal struct Connectable { public byte connected; }

    /// <summary>A sorted table of real-valued bins (a histogram): bin and weight pairs.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct HandleTable
    {
        public HandleVector table;

        /// <summary>Orders the entries by their bin.</summary>
        [StructLayout(LayoutKind.Sequential, Size = 1)]
        internal struct first_comp { }
    }

    /// <summary>A sorted table of integer bins (a histogram): bin and weight pairs.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct EntryTable
    {
        public EntryVector table;

        /// <summary>Orders the entries by their bin.</summary>
        [StructLayout(LayoutKind.Sequential, Size = 1)]
        internal struct first_comp { }
    }

    /// <summary>Outage and operating durations of an unreliable part.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct UnreliableStatistics { public StatisticsSet outage; public StatisticsSet operational; public ulong failures; }

    /// <summary>Operating and idle durations of an operable part.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct OperableStatistics { public StatisticsSet operating; public StatisticsSet not_operating; }

    /// <summary>Overloads of a part with a capacity: the overload, its periods and the gaps between them.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct CapacityLimitedStatistics
    {
        public StatisticsSet overload;
        public StatisticsSet overload_period;
        public StatisticsSet inter_overload;
        public EntryTable overload_hist;
    }

    /// <summary>Power moved through a part and what it lost.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct PowerflowStatistics
    {
        public StatisticsSet power_off;
        public FullStatistics inflow;
        public FullStatistics outflow;
        public FullStatistics excess_inflow;
        public FullStatistics excess_outflow;
        public FullStatistics deltav;
        public FullStatistics losses;
        public FullStatistics excess_deltav;
        public FullStatistics excess_losses;
    }

    /// <summary>The power-flow statistics of a path.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct PathStatistics { public PowerflowStatistics flow; }

    /// <summary>The voltage and its deviation at a node.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct VoltageNodeStatistics
    {
        public StatisticsSet voltage;
        public StatisticsSet voltage_dev;
        public outage_stats outages;

        /// <summary>Whether outages are counted, and the outage durations seen.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct outage_stats { public byte enabled; public FullStatistics durations; }

        /// <summary>A statistic gathered only over outages.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct stat_set { public StatisticsSet set; }
    }

    /// <summary>
    /// What a part of a microgrid's network did: its reliability and operation, its overloads,
    /// the power it carried and the voltage at it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct NetworkPartStatistics
    {
        public UnreliableStatistics unreliable;
        public OperableStatistics operable;
        public CapacityLimitedStatistics capacity;
        public PathStatistics path;
        public VoltageNodeStatistics voltage;
    }

    /// <summary>Decisions made by a controller.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct ControllerStatistics { public FullStatistics decisions; }

    /// <summary>The statistics of a microgrid's dispatch controller.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct MicrogridControllerStatistics { public ControllerStatistics controller; }

    /// <summary>The statistics of a microgrid's start-up controller.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct StartupControllerStatistics { public ControllerStatistics controller; }

    /// <summary>The statistics of a microgrid's grid-tied controller.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct GridTiedControllerStatistics { public ControllerStatistics controller; }

    /// <summary>What a generator did: reliability, operation, overloads, energy and utilization.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct GeneratorStatistics
    {
        public UnreliableStatistics unreliable;
        public OperableStatistics operable;
        public CapacityLimitedStatistics capacity;
        public StatisticsSet energy;
        public StatisticsSet utilization;
        public StatisticsSet efficiency;
    }

    /// <summary>What a fuel-burning generator did: fuel used, start attempts and starts.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct FuelBasedGeneratorStatistics
    {
        public GeneratorStatistics generator;
        public StatisticsSet used_fuel;
        public FullStatistics start_attempts;
        public FullStatistics starts;
        public ulong failed_attempts;
        public ulong failed_starts;
    }

    /// <summary>The statistics of a diesel generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct DieselGeneratorStatistics { public FuelBasedGeneratorStatistics fuel; }

    /// <summary>The statistics of a natural gas generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct NaturalGasGeneratorStatistics { public FuelBasedGeneratorStatistics fuel; }

    /// <summary>The generated-energy part of a renewable generator's statistics.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct RenewableStatisticsPartA { public StatisticsSet generated; }

    /// <summary>The spilled-energy part of a renewable generator's statistics.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct RenewableStatisticsPartB { public StatisticsSet spilled; }

    /// <summary>The available-energy part of a renewable generator's statistics.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct RenewableStatisticsPartC { public StatisticsSet available; }

    /// <summary>What a renewable generator did, with the energy it spilled.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct RenewableGeneratorStatistics
    {
        public GeneratorStatistics generator;
        public RenewableStatisticsPartA part_a;
        public RenewableStatisticsPartB part_b;
        public RenewableStatisticsPartC part_c;
    }

    /// <summary>The statistics of a solar generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct SolarGeneratorStatistics { public RenewableGeneratorStatistics renewable; }

    /// <summary>The statistics of a wind generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct WindGeneratorStatistics { public RenewableGeneratorStatistics renewable; }

    /// <summary>The statistics of a hydro generator.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct HydroGeneratorStatistics { public RenewableGeneratorStatistics renewable; }

    /// <summary>What a battery (or UPS) did: state of charge, charging and discharging.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct BatteryStatistics
    {
        public UnreliableStatistics unreliable;
        public OperableStatistics operable;
        public StatisticsSet state_of_charge;
        public StatisticsSet charge_rate;
        public StatisticsSet discharge_rate;
        public FullStatistics charge_energy_in;
        public FullStatistics charge_energy_stored;
        public FullStatistics discharge_energy_out;
        public FullStatistics discharge_energy_drawn;
        public HandleTable soc_hist;
        public outage_stats outages;

        /// <summary>Whether outages are counted, and the outage durations seen.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct outage_stats { public byte enabled; public FullStatistics durations; }

        /// <summary>A statistic gathered only over outages.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct stat_set { public StatisticsSet set; }
    }

    /// <summary>What a diesel tank did: fuel drawn and the time spent at each fuel level.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct DieselTankStatistics
    {
        public StatisticsSet used;
        public double hours;
        public Histogram fuel_level;

        /// <summary>Hours spent in each fuel-level bin (percent of capacity).</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct Histogram { public HandleVector bins; }
    }

    /// <summary>Deliveries of a refueling strategy, in all and during outages.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct RefuelerStatistics
    {
        public StatisticsSet delivery;
        public StatisticsSet outage_delivery;
        public StatisticsSet outage_deliveries;
        public double hours;
        public ulong outages;
        public ulong outages_failing_demand;
    }

    /// <summary>
    /// Load served and not served, per load tier (one full statistic per tier, index = tier),
    /// with the numbers of simulated and post-start-up periods.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct LoadedStatistics
    {
        public FullStatisticsVector served;
        public FullStatisticsVector not_served;
        public FullStatisticsVector post_startup_served;
        public FullStatisticsVector post_startup_not_served;
        public FullStatisticsVector outages_only_not_served;
        public ulong sim_periods;
        public ulong post_startup_periods;
    }

    /// <summary>The durations of outages of the generation.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct generation_outage_stats { public FullStatistics durations; public FullStatistics energy_short; }

    /// <summary>What the whole site did: loads, fuels, generation, spill and penetration.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct SiteStatistics
    {
        public LoadedStatistics loaded;
        public StatisticsSet diesel_fuel_used;
        public StatisticsSet ng_fuel_used;
        public StatisticsSet diesel_energy_generated;
        public StatisticsSet ng_energy_generated;
        public StatisticsSet propane_fuel_used;
        public StatisticsSet propane_energy_generated;
        public StatisticsSet solar_gen;
        public StatisticsSet solar_spilled;
        public StatisticsSet wind_gen;
        public StatisticsSet wind_spilled;
        public StatisticsSet hydro_gen;
        public StatisticsSet hydro_spilled;
        public double max_pow_spilled_base_solar;
        public double max_pow_spilled_base_wind;
        public double max_pow_spilled_base_hydro;
        public StatisticsSet pen;
        public StatisticsSet wind_pen;
        public StatisticsSet solar_pen;
        public double tgt_wind_pen;
        public double tgt_solar_pen;
        public HandleTable pen_hist;
        public outage_stats outages;

        /// <summary>The outage statistics of the site's generation.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct outage_stats { public generation_outage_stats gen; }
    }

    /// <summary>
    /// What a microgrid did: the site-like figures over its own parts, and the grid's fossil-off
    /// and start-up times, spinning reserve, dispatch counts, overload durations, and the
    /// efficiencies and utilizations of its fuel-burning generators.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct GridStatistics
    {
        public SiteStatistics resourced;
        public StatisticsSet fossil_off_time;
        public StatisticsSet startup_time;
        public StatisticsSet spinning_reserve;
        public StatisticsSet time_steps;
        public FullStatistics dispatch_attempts;
        public FullStatistics dispatch_changes;
        public ulong overload_periods;
        public double avg_overload_duration;
        public double max_overload_duration;
        public double diesel_eff;
        public double diesel_util;
        public double ng_eff;
        public double ng_util;
        public double propane_eff;
        public double propane_util;
        public double bat_charge_eff;
        public double bat_disch_eff;
        public HandleTable spin_hist;
    }

    /// <summary>Heat served and not served to a thermal load, with spilled heat and the heat rate.</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct ThermalLoadStatistics
    {
        public FullStatistics served;
        public FullStatistics not_served;
        public FullStatistics post_startup_served;
        public FullStatistics post_startup_not_served;
        public FullStatistics outages_only_not_served;
        public StatisticsSet spilled;
        public StatisticsSet heat_rate;
        public double total_demand;
        public ulong sim_periods;
        public ulong post_startup_periods;
    }
}
