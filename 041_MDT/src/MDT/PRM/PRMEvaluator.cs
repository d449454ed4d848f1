/*
 * Turns the results of a native simulation into managed statistics objects and holds per-resource
 * caches for series data. A single shared instance owns a native driver pointer, five caches and
 * one reader-writer lock per cache. EnsurePRMEvaluated runs the native evaluation at most once per
 * configuration while its flag stays set. LoadSolutionStatistics then walks the native solution,
 * and each Load helper copies one native statistics struct into its managed counterpart through
 * Module1 accessors. Cache clearing takes that cache's writer lock. Dispose tears everything down
 * and leaves both static references null.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Numerics;

using Common.Exceptions;
using Common.Identified;
using Common.Util;

using MDT.RAMM;

using Driver = MDT.Driver;

namespace MDT.PRM
{
    public partial class PRMEvaluator : IDisposable
    {
        /// <summary>
        /// Shared instance used by callers; the constructor is protected, so this field is how
        /// other code reaches the evaluator. destruct sets it to null, so any code reading it after
        /// Dispose gets null.
        /// </summary>
        public static PRMEvaluator INSTANCE = new PRMEvaluator();
        /// <summary>
        /// Captured from Driver.INSTANCE when the type is initialized, not on each use; destruct
        /// sets it to null.
        /// </summary>
        private static Driver DVR = Driver.INSTANCE;

        /// <summary>
        /// Native driver owned by this instance; destruct releases it through Module1.delete and
        /// then sets it to null so the released pointer is not held.
        /// </summary>
        private unsafe global::PRM.Driver* _native;
        private uint _prmSeed;

        /// <summary>
        /// Each cache starts with room for 25 entries and grows past that as needed; destruct
        /// clears and nulls all five.
        /// </summary>
        private ThermalLoadCache _thermLoadCache = new ThermalLoadCache(25);
        private LoadCache _loadCache = new LoadCache(25);
        private WindCache _windCache = new WindCache(25);
        private HydroCache _hydroCache = new HydroCache(25);
        private SolarCache _solarCache = new SolarCache(25);

        /// <summary>
        /// One lock per cache, paired by the Clear methods: _lcLock with _loadCache, _tlLock with
        /// _thermLoadCache, _wcLock with _windCache, _hcLock with _hydroCache and _scLock with
        /// _solarCache.
        /// </summary>
        private ReaderWriterLock _lcLock = new ReaderWriterLock();
        private ReaderWriterLock _tlLock = new ReaderWriterLock();
        private ReaderWriterLock _wcLock = new ReaderWriterLock();
        private ReaderWriterLock _hcLock = new ReaderWriterLock();
        private ReaderWriterLock _scLock = new ReaderWriterLock();

        /// <summary>
        /// Null until settings are assigned, and set back to null by destruct.
        /// </summary>
        private PRMSettings _currSettings = null;

        protected PRMEvaluator()
        {
        }

        /// <summary>
        /// Convenience overload that always passes the same fixed seed, 123456u; callers that need
        /// any other seed must call the two-argument overload.
        /// </summary>
        public void ResetNativePRM(PRMSettings prmSets)
        {
            ResetNativePRM(prmSets, 123456u);
        }

        public void EnsurePRMEvaluated(SiteUpgradeConfiguration siteConfig)
        {
            // Locking on the configuration object serializes evaluation of that one configuration
            // while leaving different configurations free to run in parallel. The IsEvaluated test
            // is made while holding the lock, so a thread that waited sees any change the previous
            // holder made before deciding whether to run the native evaluation.
            lock (siteConfig)
            {
                // Currently unevaluated - execute the native PRM
                if (!siteConfig.IsEvaluated)
                {
                    ExecuteNativePRM(siteConfig);
                }
            }
        }

        /// <summary>
        /// The five ClearThe methods each hand one instance cache and its matching lock to a static
        /// helper; after Dispose the fields are null, so these must not be called on a disposed
        /// instance.
        /// </summary>
        protected void ClearTheLoadCache()
        {
            PRMEvaluator.clearLoadCache(_loadCache, _lcLock);
        }

        protected void ClearTheThermalLoadCache()
        {
            PRMEvaluator.clearThermalLoadCache(_thermLoadCache, _tlLock);
        }

        protected void ClearTheWindCache()
        {
            PRMEvaluator.clearWindCache(_windCache, _wcLock);
        }

        protected void ClearTheHydroCache()
        {
            PRMEvaluator.clearHydroCache(_hydroCache, _hcLock);
        }

        protected void ClearTheSolarCache()
        {
            PRMEvaluator.clearSolarCache(_solarCache, _scLock);
        }
        /// <summary>
        /// Takes the writer lock, which waits until no reader or other writer holds it (up to
        /// Int32.MaxValue milliseconds), so the cache is never emptied while another thread is
        /// reading it. The release in finally frees the lock even if Clear throws. The four helpers
        /// below follow the same pattern for the other cache types.
        /// </summary>
        private static void clearThermalLoadCache(ThermalLoadCache cache, ReaderWriterLock @lock)
        {
            @lock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                cache.Clear();
            }
            finally
            {
                @lock.ReleaseWriterLock();
            }
        }

        private static void clearLoadCache(LoadCache cache, ReaderWriterLock @lock)
        {
            @lock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                cache.Clear();
            }
            finally
            {
                @lock.ReleaseWriterLock();
            }
        }

        private static void clearWindCache(WindCache cache, ReaderWriterLock @lock)
        {
            @lock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                cache.Clear();
            }
            finally
            {
                @lock.ReleaseWriterLock();
            }
        }

        private static void clearHydroCache(HydroCache cache, ReaderWriterLock @lock)
        {
            @lock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                cache.Clear();
            }
            finally
            {
                @lock.ReleaseWriterLock();
            }
        }

        private static void clearSolarCache(SolarCache cache, ReaderWriterLock @lock)
        {
            @lock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                cache.Clear();
            }
            finally
            {
                @lock.ReleaseWriterLock();
            }
        }

        /// <summary>
        /// The ref parameter lets the helper null the caller's field itself, not just a local copy;
        /// a null field is skipped, so a second call does nothing. The same body is repeated for
        /// each cache type below.
        /// </summary>
        private static void freeCache(ref LoadCache cache)
        {
            if (!ReferenceEquals(cache, null))
            {
                cache.Clear();
                cache = null;
            }
        }

        private static void freeCache(ref WindCache cache)
        {
            if (!ReferenceEquals(cache, null))
            {
                cache.Clear();
                cache = null;
            }
        }

        private static void freeCache(ref HydroCache cache)
        {
            if (!ReferenceEquals(cache, null))
            {
                cache.Clear();
                cache = null;
            }
        }

        private static void freeCache(ref SolarCache cache)
        {
            if (!ReferenceEquals(cache, null))
            {
                cache.Clear();
                cache = null;
            }
        }

        private static void freeCache(ref ThermalLoadCache cache)
        {
            if (!ReferenceEquals(cache, null))
            {
                cache.Clear();
                cache = null;
            }
        }

        /// <summary>
        /// Releases everything the evaluator holds, in order: the static references, the native
        /// driver, the current settings, then all five caches. Nulling INSTANCE and DVR affects
        /// every caller in the process, not just this object. Because each freeCache skips a field
        /// that is already null, a repeated call leaves the caches unchanged.
        /// </summary>
        private unsafe void destruct()
        {
            INSTANCE = null;
            DVR = null;

            Module1.delete(_native, 24ul);
            _native = null;
            _currSettings = null;

            PRMEvaluator.freeCache(ref _loadCache);
            PRMEvaluator.freeCache(ref _windCache);
            PRMEvaluator.freeCache(ref _hydroCache);
            PRMEvaluator.freeCache(ref _solarCache);
            PRMEvaluator.freeCache(ref _thermLoadCache);

            // Keeps this instance reachable until every field above has been released.
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Converts every failure mode from up to two optional lists into native form and records
        /// each native pointer against its managed failure mode in sMap. A null list is skipped.
        /// mUnrel is processed before unrelSpec, and both loops share the same nUnrel and rng
        /// pointers. A failure mode that appears in both lists is converted twice, producing two
        /// native entries.
        /// </summary>
        private static unsafe void MakeAllNativeFailureModes(MDTPRMMap sMap, Unreliable<FailureMode> mUnrel, Unreliable<FailureMode> unrelSpec, NativeLayouts.NativeUnreliableStruct* nUnrel, NativeLayouts.NativeRngStruct* rng)
        {
            if (!ReferenceEquals(mUnrel, null))
            {
                foreach (FailureMode fm in mUnrel.FailureModes)
                {
                    global::PRM.FailureMode* nFm = MakeNativeFailureMode(fm, nUnrel, rng);
                    sMap.set_ManagedFailureMode(nFm, fm);
                }
            }
            if (!ReferenceEquals(unrelSpec, null))
            {
                foreach (FailureMode fm in unrelSpec.FailureModes)
                {
                    global::PRM.FailureMode* nFm = MakeNativeFailureMode(fm, nUnrel, rng);
                    sMap.set_ManagedFailureMode(nFm, fm);
                }
            }
        }

        /// <summary>
        /// Fills a new SiteStatistics from the native solution and attaches it to the
        /// configuration's realized site. The site object is built from the solution's site entry,
        /// using its minimum non-zero tier and maximum tier. Utility, grid, controller and
        /// thermal-load statistics are then loaded into sMap and the realized site. Site
        /// thermal-load totals are added to the same object last.
        /// </summary>
        private static unsafe void LoadSolutionStatistics(MDTPRMMap sMap, global::PRM.hispeed_solution_t* results, SiteUpgradeConfiguration siteConfig)
        {
            NativeLayouts.NativeSiteStruct* nativeMGSln = Module1.get_microgrid_solutions(results);

            // Load up site statistics
            global::PRM.SiteStatistics* nativeSiteStat = Module1.get_site_statistics(Module1.get_site(nativeMGSln));
            SiteStatistics siteStat = new SiteStatistics();
            PRMEvaluator.LoadSiteStatistics(nativeSiteStat, siteStat, results, Module1.get_min_non_zero(Module1.get_site(nativeMGSln)), Module1.get_max(Module1.get_site(nativeMGSln)));

            // Load up power utility statistics
            PRMEvaluator.LoadPowerUtilityStatistics(sMap, nativeMGSln, siteConfig.RealizedSite);

            // Load up grid statistics
            PRMEvaluator.LoadAllGridStatistics(sMap, siteConfig.RealizedSite, results);

            // Load up controller statistics
            PRMEvaluator.LoadAllControllerStatistics(sMap, nativeMGSln, siteConfig.RealizedSite);

            // Load up load statistics
            PRMEvaluator.LoadAllThermalLoadStatistics(sMap, nativeMGSln, siteConfig.RealizedSite);

            // Load up site thermal load statistics
            PRMEvaluator.LoadSiteThermalLoadStatistics(nativeMGSln, siteStat);

            // The new object replaces RealizedSite.SiteStatistics only after every loader above
            // has returned, so if one throws, the site keeps its previous statistics.
            siteConfig.RealizedSite.SiteStatistics = siteStat;
        }

        /// <summary>
        /// UPS statistics are loaded exactly as battery statistics, using the same spec, simulation
        /// time and native struct.
        /// </summary>
        private static unsafe void LoadUPSStatistics(MDTPRMMap sMap, UPSSpec spec, double totalSimTime, global::PRM.BatteryStatistics* nativeStat, BatteryStatistics managedStat)
        {
            PRMEvaluator.LoadBatteryStatistics(sMap, spec, totalSimTime, nativeStat, managedStat);
        }

        /// <summary>
        /// Overload figures are passed as minimum, maximum, total, count, then sow, wsum, wmean and
        /// wvar. Overload-period figures carry a plain variance and no weighted terms. Histogram
        /// bins come last, into the managed statistics' own OverloadHistogram.
        /// </summary>
        private static unsafe void LoadCapacityLimitedStatistics(global::PRM.CapacityLimitedStatistics* nativeStat, ICapacityLimitedStatistics managedStat)
        {
            managedStat.SetOverloadStatistics(Module1.get_min_overload(nativeStat), Module1.get_max_overload(nativeStat), Module1.get_total_overload(nativeStat), Module1.get_num_overload(nativeStat), Module1.get_sow_overload(nativeStat), Module1.get_wsum_overload(nativeStat), Module1.get_wmean_overload(nativeStat), Module1.get_wvar_overload(nativeStat));
            managedStat.SetOverloadPeriodStatistics(Module1.get_min_overload_period(nativeStat), Module1.get_max_overload_period(nativeStat), Module1.get_total_overload_period(nativeStat), Module1.get_num_overload_period(nativeStat), Module1.get_var_overload_period(nativeStat));

            PRMEvaluator.LoadIntegerValueHistogram(Module1.get_overload_hist(nativeStat), managedStat.OverloadHistogram);
        }

        /// <summary>
        /// Outflow and losses each receive the same eight-value set: minimum, maximum, total,
        /// count, sow, wsum, wmean and wvar.
        /// </summary>
        private static unsafe void LoadPowerflowStatistics(global::PRM.PowerflowStatistics* nativeStat, IPowerflowStatistics managedStat)
        {
            managedStat.SetPowerStatistics(Module1.get_min_outflow(nativeStat), Module1.get_max_outflow(nativeStat), Module1.get_total_outflow(nativeStat), Module1.get_num_outflow(nativeStat), Module1.get_sow_outflow(nativeStat), Module1.get_wsum_outflow(nativeStat), Module1.get_wmean_outflow(nativeStat), Module1.get_wvar_outflow(nativeStat));
            managedStat.SetLossStatistics(Module1.get_min_losses(nativeStat), Module1.get_max_losses(nativeStat), Module1.get_total_losses(nativeStat), Module1.get_num_losses(nativeStat), Module1.get_sow_losses(nativeStat), Module1.get_wsum_losses(nativeStat), Module1.get_wmean_losses(nativeStat), Module1.get_wvar_losses(nativeStat));
        }

        private static unsafe void LoadVoltageStatistics(global::PRM.VoltageNodeStatistics* nativeStat, IVoltageStatistics managedStat)
        {
            // Voltage uses the same eight-value weighted layout as the powerflow setters.
            managedStat.SetVoltageStatistics(Module1.get_min_voltage(nativeStat), Module1.get_max_voltage(nativeStat), Module1.get_total_voltage(nativeStat), Module1.get_num_voltage(nativeStat), Module1.get_sow_voltage(nativeStat), Module1.get_wsum_voltage(nativeStat), Module1.get_wmean_voltage(nativeStat), Module1.get_wvar_voltage(nativeStat));
        }

        private static unsafe void LoadControllerStatistics(global::PRM.ControllerStatistics* nativeStat, ControllerStatistics managedStat)
        {
        }

        /// <summary>
        /// Reads the operational cost from the spec and reinterprets the diesel pointer as its
        /// fuel-based base layout; this relies on the native diesel struct beginning with that
        /// layout.
        /// </summary>
        private static unsafe void LoadDieselGeneratorStatistics(MDTPRMMap sMap, DieselGeneratorSpec spec, double totalSimTime, global::PRM.DieselGeneratorStatistics* nativeStat, FuelBasedGeneratorStatistics managedStat)
        {
            decimal opex = spec.OperationalCost;
            PRMEvaluator.LoadFuelBasedGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.FuelBasedGeneratorStatistics*)nativeStat, managedStat);
        }

        /// <summary>
        /// Generator-level statistics go first through a further cast to the generator base layout.
        /// Then fuel use, start attempts and starts are added. Fuel use carries mean and variance,
        /// while the two start counters carry only minimum, maximum, total and count.
        /// </summary>
        private static unsafe void LoadFuelBasedGeneratorStatistics(MDTPRMMap sMap, decimal opex, double totalSimTime, global::PRM.FuelBasedGeneratorStatistics* nativeStat, FuelBasedGeneratorStatistics managedStat)
        {
            PRMEvaluator.LoadGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.GeneratorStatistics*)nativeStat, managedStat);

            managedStat.SetFuelUsedStatistics(Module1.get_min_used_fuel(nativeStat), Module1.get_max_used_fuel(nativeStat), Module1.get_total_used_fuel(nativeStat), Module1.get_num_used_fuel(nativeStat), Module1.get_mean_used_fuel(nativeStat), Module1.get_var_used_fuel(nativeStat));
            managedStat.SetStartAttemptsStatistics(Module1.get_min_start_attempts(nativeStat), Module1.get_max_start_attempts(nativeStat), Module1.get_total_start_attempts(nativeStat), Module1.get_num_start_attempts(nativeStat));
            managedStat.SetStartsStatistics(Module1.get_min_starts(nativeStat), Module1.get_max_starts(nativeStat), Module1.get_total_starts(nativeStat), Module1.get_num_starts(nativeStat));
        }

        private static unsafe void LoadThermalLoadStatistics(ThermalLoad tl, NativeLayouts.NativeThermalLoadStruct* nativeTLoad, MicrogridRealization mgr)
        {
            // The statistics struct is reached in two steps: first the load's statistics block,
            // then the thermal-load statistics inside it.
            global::PRM.ThermalLoadStatistics* nativeStat = Module1.get_thermal_load_statistics(Module1.get_tload_stats(nativeTLoad));
            ThermalLoadStatistics managedStat = new ThermalLoadStatistics();

            managedStat.SetTotalLoadServedStatistics(Module1.get_min_total_load_served(nativeStat), Module1.get_max_total_load_served(nativeStat), Module1.get_total_load_served(nativeStat), Module1.get_num_total_load_served(nativeStat));
            managedStat.SetTotalLoadNotServedStatistics(Module1.get_min_total_load_not_served(nativeStat), Module1.get_max_total_load_not_served(nativeStat), Module1.get_total_load_not_served(nativeStat), Module1.get_num_total_load_not_served(nativeStat));
            // Each post-startup and outages-only setter receives its minimum, maximum, total and
            // number of periods.
            managedStat.SetTotalPostStartupLoadServedStatistics(Module1.get_min_post_startup_total_load_served(nativeStat), Module1.get_max_post_startup_total_load_served(nativeStat), Module1.get_post_startup_total_load_served(nativeStat), Module1.get_num_post_startup_total_load_served(nativeStat));
            managedStat.SetTotalPostStartupLoadNotServedStatistics(Module1.get_min_post_startup_total_load_not_served(nativeStat), Module1.get_max_post_startup_total_load_not_served(nativeStat), Module1.get_post_startup_total_load_not_served(nativeStat), Module1.get_num_post_startup_total_load_not_served(nativeStat));
            managedStat.SetOutagesOnlyLoadNotServedStatistics(Module1.get_min_outages_only_total_load_not_served(nativeStat), Module1.get_max_outages_only_total_load_not_served(nativeStat), Module1.get_outages_only_total_load_not_served(nativeStat), Module1.get_num_outages_only_total_load_not_served(nativeStat));
            managedStat.SetEnergySpilledStatistics(Module1.get_min_spilled(nativeStat), Module1.get_max_spilled(nativeStat), Module1.get_total_spilled(nativeStat), Module1.get_num_spilled(nativeStat), Module1.get_mean_spilled(nativeStat), Module1.get_var_spilled(nativeStat));
            managedStat.SetEnergySpilledStatistics(Module1.get_min_spilled(nativeStat), Module1.get_max_spilled(nativeStat), Module1.get_total_spilled(nativeStat), Module1.get_num_spilled(nativeStat), Module1.get_mean_spilled(nativeStat), Module1.get_var_spilled(nativeStat));
            managedStat.SetHeatRateStatistics(Module1.get_min_heat_rate(nativeStat), Module1.get_max_heat_rate(nativeStat), Module1.get_total_heat_rate(nativeStat), Module1.get_num_heat_rate(nativeStat));

            // A fresh managed object is built on every call and stored on the realization keyed by
            // the thermal load, so any object previously stored for that key is no longer the one
            // the realization holds.
            mgr.set_ThermalLoadStatistics(tl, managedStat);
        }

        private static unsafe void LoadMicrogridControllerStatistics(global::PRM.MicrogridControllerStatistics* nativeStat, MicrogridControllerStatistics managedStat)
        {
        }

        private static unsafe void LoadGridTiedControllerStatistics(global::PRM.GridTiedControllerStatistics* nativeStat, GridTiedControllerStatistics managedStat)
        {
        }

        /// <summary>
        /// Same path as the diesel loader: operational cost from the spec, and the natural gas
        /// struct read through its fuel-based base layout.
        /// </summary>
        private static unsafe void LoadNaturalGasGeneratorStatistics(MDTPRMMap sMap, NaturalGasGeneratorSpec spec, double totalSimTime, global::PRM.NaturalGasGeneratorStatistics* nativeStat, FuelBasedGeneratorStatistics managedStat)
        {
            decimal opex = spec.OperationalCost;
            PRMEvaluator.LoadFuelBasedGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.FuelBasedGeneratorStatistics*)nativeStat, managedStat);
        }

        private static unsafe void LoadRefuelerStatistics(global::PRM.RefuelerStatistics* nativeStat, RefuelerStatistics managedStat)
        {
            // Three groups of delivery figures, each as minimum, maximum, total, count, mean and
            // variance: quantity per delivery, quantity per outage, and deliveries per outage.
            managedStat.SetPerDeliveryQuantityStatistics(Module1.get_min_delivery(nativeStat), Module1.get_max_delivery(nativeStat), Module1.get_total_delivered(nativeStat), Module1.get_num_delivery(nativeStat), Module1.get_mean_delivery(nativeStat), Module1.get_var_delivery(nativeStat));
            managedStat.SetPerOutageDeliveryQuantityStatistics(Module1.get_outage_min_delivery(nativeStat), Module1.get_outage_max_delivery(nativeStat), Module1.get_outage_total_delivered(nativeStat), Module1.get_num_outage_delivery(nativeStat), Module1.get_outage_mean_delivery(nativeStat), Module1.get_var_outage_delivery(nativeStat));
            managedStat.SetPerOutageDeliveriesStatistics(Module1.get_outage_min_deliveries(nativeStat), Module1.get_outage_max_deliveries(nativeStat), Module1.get_outage_total_deliveries(nativeStat), Module1.get_num_outage_deliveries(nativeStat), Module1.get_outage_mean_deliveries(nativeStat), Module1.get_var_outage_deliveries(nativeStat));
        }

        /// <summary>
        /// Generator-level statistics are loaded first through the shared generator base layout,
        /// then energy spilled is added. Solar, wind and hydro all come through this method.
        /// </summary>
        private static unsafe void LoadRenewableGeneratorStatistics(MDTPRMMap sMap, decimal opex, double totalSimTime, global::PRM.RenewableGeneratorStatistics* nativeStat, RenewableGeneratorStatistics managedStat)
        {
            PRMEvaluator.LoadGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.GeneratorStatistics*)nativeStat, managedStat);

            managedStat.SetEnergySpilledStatistics(Module1.get_min_energy_spilled(nativeStat), Module1.get_max_energy_spilled(nativeStat), Module1.get_total_energy_spilled(nativeStat), Module1.get_num_energy_spilled(nativeStat), Module1.get_mean_energy_spilled(nativeStat), Module1.get_var_energy_spilled(nativeStat));
        }

        /// <summary>
        /// The loaded-statistics base part of the site struct is filled first, bounded by the tiers
        /// passed in. Fuel, energy, spill and penetration figures follow.
        /// </summary>
        private static unsafe void LoadSiteStatistics(global::PRM.SiteStatistics* nativeStat, SiteStatistics managedStat, global::PRM.hispeed_solution_t* results, ulong minNZTier, ulong maxTier)
        {
            PRMEvaluator.LoadLoadedStatistics((global::PRM.LoadedStatistics*)nativeStat, managedStat, minNZTier, maxTier);

            managedStat.SetDieselUsedStatistics(Module1.get_min_diesel_fuel_used(nativeStat), Module1.get_max_diesel_fuel_used(nativeStat), Module1.get_total_diesel_fuel_used(nativeStat), Module1.get_num_diesel_fuel_used(nativeStat), Module1.get_mean_diesel_fuel_used(nativeStat), Module1.get_var_diesel_fuel_used(nativeStat));
            managedStat.SetNaturalGasUsedStatistics(Module1.get_min_ng_fuel_used(nativeStat), Module1.get_max_ng_fuel_used(nativeStat), Module1.get_total_ng_fuel_used(nativeStat), Module1.get_num_ng_fuel_used(nativeStat), Module1.get_mean_ng_fuel_used(nativeStat), Module1.get_var_ng_fuel_used(nativeStat));
            managedStat.SetDieselEnergyGeneratedStatistics(Module1.get_min_diesel_energy_generated(nativeStat), Module1.get_max_diesel_energy_generated(nativeStat), Module1.get_total_diesel_energy_generated(nativeStat), Module1.get_num_diesel_energy_generated(nativeStat), Module1.get_mean_diesel_energy_generated(nativeStat), Module1.get_var_diesel_energy_generated(nativeStat));
            managedStat.SetNaturalGasEnergyGeneratedStatistics(Module1.get_min_ng_energy_generated(nativeStat), Module1.get_max_ng_energy_generated(nativeStat), Module1.get_total_ng_energy_generated(nativeStat), Module1.get_num_ng_energy_generated(nativeStat), Module1.get_mean_ng_energy_generated(nativeStat), Module1.get_var_ng_energy_generated(nativeStat));
            // Unlike the other fields, propane figures go through Put with a setter delegate and a
            // pointer straight into the native struct's accumulator field, rather than through
            // Module1 accessors.
            Put(managedStat.SetPropaneUsedStatistics, &nativeStat->propane_fuel_used.acc.full);
            Put(managedStat.SetPropaneEnergyGeneratedStatistics, &nativeStat->propane_energy_generated.acc.full);
            managedStat.SetSolarGeneratedStatistics(Module1.get_min_solar_gen(nativeStat), Module1.get_max_solar_gen(nativeStat), Module1.get_total_solar_gen(nativeStat), Module1.get_num_solar_gen(nativeStat), Module1.get_mean_solar_gen(nativeStat), Module1.get_var_solar_gen(nativeStat));
            managedStat.SetSolarEnergySpilledStatistics(Module1.get_min_solar_spilled(nativeStat), Module1.get_max_solar_spilled(nativeStat), Module1.get_total_solar_spilled(nativeStat), Module1.get_num_solar_spilled(nativeStat), Module1.get_mean_solar_spilled(nativeStat), Module1.get_var_solar_spilled(nativeStat));
            // Maximum spilled power per source is a single value rather than a full statistics
            // set.
            managedStat.SetMaxSolarPowerSpilledStatistics(Module1.get_max_pow_spilled_base_solar(nativeStat));
            managedStat.SetWindGeneratedStatistics(Module1.get_min_wind_gen(nativeStat), Module1.get_max_wind_gen(nativeStat), Module1.get_total_wind_gen(nativeStat), Module1.get_num_wind_gen(nativeStat), Module1.get_mean_wind_gen(nativeStat), Module1.get_var_wind_gen(nativeStat));
            managedStat.SetWindEnergySpilledStatistics(Module1.get_min_wind_spilled(nativeStat), Module1.get_max_wind_spilled(nativeStat), Module1.get_total_wind_spilled(nativeStat), Module1.get_num_wind_spilled(nativeStat), Module1.get_mean_wind_spilled(nativeStat), Module1.get_var_wind_spilled(nativeStat));
            managedStat.SetMaxWindPowerSpilledStatistics(Module1.get_max_pow_spilled_base_wind(nativeStat));
            managedStat.SetHydroGeneratedStatistics(Module1.get_min_hydro_gen(nativeStat), Module1.get_max_hydro_gen(nativeStat), Module1.get_total_hydro_gen(nativeStat), Module1.get_num_hydro_gen(nativeStat), Module1.get_mean_hydro_gen(nativeStat), Module1.get_var_hydro_gen(nativeStat));
            managedStat.SetHydroEnergySpilledStatistics(Module1.get_min_hydro_spilled(nativeStat), Module1.get_max_hydro_spilled(nativeStat), Module1.get_total_hydro_spilled(nativeStat), Module1.get_num_hydro_spilled(nativeStat), Module1.get_mean_hydro_spilled(nativeStat), Module1.get_var_hydro_spilled(nativeStat));
            managedStat.SetMaxHydroPowerSpilledStatistics(Module1.get_max_pow_spilled_base_hydro(nativeStat));
            managedStat.SetRenewablesPenetrationStatistics(Module1.get_min_pen(nativeStat), Module1.get_max_pen(nativeStat), Module1.get_total_pen(nativeStat), Module1.get_num_pen(nativeStat), Module1.get_sow_pen(nativeStat), Module1.get_wsum_pen(nativeStat), Module1.get_wmean_pen(nativeStat), Module1.get_wvar_pen(nativeStat));
            // The real-valued histogram is written into the managed statistics' own
            // RenewablesPenetrationHistogram instance.
            PRMEvaluator.LoadRealValueHistogram(Module1.get_pen_hist(nativeStat), managedStat.RenewablesPenetrationHistogram);
            // The overall efficiencies and utilizations come from the solution results, not from
            // the site statistics struct.
            managedStat.OverallDieselEfficiency = Module1.get_diesel_eff(results);
            managedStat.OverallNaturalGasEfficiency = Module1.get_ng_eff(results);
            managedStat.OverallDieselUtilization = Module1.get_diesel_util(results);
            managedStat.OverallNaturalGasUtilization = Module1.get_ng_util(results);
            managedStat.OverallBatteryChargeEfficiency = Module1.get_bat_charge_eff(results);
            managedStat.OverallBatteryDischargeEfficiency = Module1.get_bat_disch_eff(results);
        }
        /// <summary>
        /// Solar, wind and hydro loaders all take the operational cost from their spec and
        /// reinterpret the native pointer as the renewable base layout.
        /// </summary>
        private static unsafe void LoadSolarGeneratorStatistics(MDTPRMMap sMap, SolarGeneratorSpec spec, double totalSimTime, global::PRM.SolarGeneratorStatistics* nativeStat, RenewableGeneratorStatistics managedStat)
        {
            decimal opex = spec.OperationalCost;
            PRMEvaluator.LoadRenewableGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.RenewableGeneratorStatistics*)nativeStat, managedStat);
        }

        private static unsafe void LoadStartupControllerStatistics(global::PRM.StartupControllerStatistics* nativeStat, StartupControllerStatistics managedStat)
        {
        }

        /// <summary>
        /// Nothing is set when the native struct recorded neither operating nor non-operating
        /// periods. In that case the managed object keeps whatever it already had.
        /// </summary>
        private static unsafe void LoadOperableStatistics(decimal opex, double totalSimTime, global::PRM.OperableStatistics* nativeStat, IOperableStatistics managedStat)
        {
            int zero = 0;
            if (Module1.get_num_operating(nativeStat) != 0 || Module1.get_num_not_operating(nativeStat) != 0)
            {
                decimal z = zero;
                // Cost is computed only when both opex and totalSimTime are positive, which also
                // keeps the division below from dividing by zero. Otherwise the duration
                // statistics are still set but no cost is recorded.
                if (opex > z && totalSimTime > 0)
                {
                    // Worked example: a mean operating duration of 100 with totalSimTime 17520
                    // gives 17520 / 8760.0 = 2 and op_yrs = 50, so the cost is opex × 50.
                    // Converting a double that is NaN, infinite or out of decimal range throws
                    // OverflowException.
                    decimal op_yrs = (decimal)(Module1.get_mean_operating_duration(nativeStat) / (totalSimTime / 8760.0));
                    decimal cost = opex * op_yrs;
                    managedStat.SetOperationalCost(cost);
                }

                // The counts passed here are the same operating and non-operating counts tested
                // above.
                managedStat.SetOperatingDurationStatistics(Module1.get_min_operating_duration(nativeStat), Module1.get_max_operating_duration(nativeStat), Module1.get_total_operating_duration(nativeStat), Module1.get_num_operating(nativeStat), Module1.get_mean_operating_duration(nativeStat), Module1.get_var_operating_duration(nativeStat));
                managedStat.SetNonOperatingDurationStatistics(Module1.get_min_non_operating_duration(nativeStat), Module1.get_max_non_operating_duration(nativeStat), Module1.get_total_non_operating_duration(nativeStat), Module1.get_num_not_operating(nativeStat), Module1.get_mean_non_operating_duration(nativeStat), Module1.get_var_non_operating_duration(nativeStat));
            }
        }

        private static unsafe void LoadWindGeneratorStatistics(MDTPRMMap sMap, WindGeneratorSpec spec, double totalSimTime, global::PRM.WindGeneratorStatistics* nativeStat, RenewableGeneratorStatistics managedStat)
        {
            decimal opex = spec.OperationalCost;
            PRMEvaluator.LoadRenewableGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.RenewableGeneratorStatistics*)nativeStat, managedStat);
        }

        private static unsafe void LoadHydroGeneratorStatistics(MDTPRMMap sMap, HydroGeneratorSpec spec, double totalSimTime, global::PRM.HydroGeneratorStatistics* nativeStat, RenewableGeneratorStatistics managedStat)
        {
            decimal opex = spec.OperationalCost;
            PRMEvaluator.LoadRenewableGeneratorStatistics(sMap, opex, totalSimTime, (global::PRM.RenewableGeneratorStatistics*)nativeStat, managedStat);
        }

        /// <summary>
        /// Path statistics are loaded as plain powerflow statistics. The native pointer is
        /// reinterpreted as its powerflow base layout, and the managed object is cast through
        /// Statistics, which throws InvalidCastException if it is not a PowerflowStatistics.
        /// </summary>
        private static unsafe void LoadPathStatistics(global::PRM.PathStatistics* nativeStat, PathStatistics managedStat)
        {
            PRMEvaluator.LoadPowerflowStatistics((global::PRM.PowerflowStatistics*)nativeStat, (PowerflowStatistics)(Statistics)managedStat);
        }

        private static unsafe void LoadDieselTankStatistics(global::PRM.DieselTankStatistics* nativeStat, DieselTankStatistics managedStat)
        {
            // Usage uses the minimum and maximum usage accessors, but the total, count, mean and
            // variance of diesel used.
            managedStat.SetQuantityUsedStatistics(Module1.get_min_usage(nativeStat), Module1.get_max_usage(nativeStat), Module1.get_total_diesel_used(nativeStat), Module1.get_num_diesel_used(nativeStat), Module1.get_mean_diesel_used(nativeStat), Module1.get_var_diesel_used(nativeStat));

            // Fuel-level bins are copied into the managed statistics' own FuelLevel integer
            // histogram.
            PRMEvaluator.LoadIntegerValueHistogram(Module1.get_fuel_level(nativeStat), managedStat.FuelLevel);
        }

        /// <summary>
        /// The disposing flag is not consulted; every path ends in destruct.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            destruct();
        }

        public void Dispose()
        {
            // Suppressing finalization here means the runtime will not finalize this object after
            // an explicit Dispose.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Maps each load section to a pair of cached series. The dictionary's equality comes from
        /// UniquelyIdentifiedComparer rather than default object equality.
        /// </summary>
        private class LoadCache
        {
            private Dictionary<LoadSection, Pair<Utilities.CachedSeries, Utilities.CachedSeries>> _cache;
            /// <summary>
            /// A counter that callers read and write freely. It starts at 0, and Clear does not
            /// reset it.
            /// </summary>
            private int _loaded;

            public int loaded
            {
                get { return _loaded; }
                set { _loaded = value; }
            }

            public int Count
            {
                get { return _cache.Count; }
            }

            /// <summary>
            /// Dictionary.Add throws ArgumentException if the comparer already finds an equal key.
            /// </summary>
            public void Add(LoadSection key, Pair<Utilities.CachedSeries, Utilities.CachedSeries> val)
            {
                _cache.Add(key, val);
            }

            /// <summary>
            /// Takes ref but forwards to out, so on a miss val is overwritten with default (null
            /// for a reference type) and false is returned.
            /// </summary>
            public bool TryGetValue(LoadSection key, ref Pair<Utilities.CachedSeries, Utilities.CachedSeries> val)
            {
                return _cache.TryGetValue(key, out val);
            }

            /// <summary>
            /// Removes the entries only; the dictionary itself stays allocated and usable.
            /// </summary>
            public void Clear()
            {
                _cache.Clear();
            }

            public LoadCache(int initSize)
            {
                // The initial capacity is a sizing hint only; the dictionary grows past it.
                _cache = new Dictionary<LoadSection, Pair<Utilities.CachedSeries, Utilities.CachedSeries>>(initSize, UniquelyIdentifiedComparer<LoadSection>.INSTANCE);
                _loaded = 0;
            }
        }

        /// <summary>
        /// Thermal loads map to one cached value each, matched by UniquelyIdentifiedComparer. Add,
        /// TryGetValue and Clear behave as in LoadCache.
        /// </summary>
        private class ThermalLoadCache
        {
            private Dictionary<ThermalLoad, Utilities.CachedValue> _cache;
            private int _loaded;

            public int loaded
            {
                get { return _loaded; }
                set { _loaded = value; }
            }

            public int Count
            {
                get { return _cache.Count; }
            }

            public void Add(ThermalLoad key, Utilities.CachedValue val)
            {
                _cache.Add(key, val);
            }

            /// <summary>
            /// As in LoadCache, a miss overwrites val with default.
            /// </summary>
            public bool TryGetValue(ThermalLoad key, ref Utilities.CachedValue val)
            {
                return _cache.TryGetValue(key, out val);
            }

            public void Clear()
            {
                _cache.Clear();
            }

            public ThermalLoadCache(int initSize)
            {
                _cache = new Dictionary<ThermalLoad, Utilities.CachedValue>(initSize, UniquelyIdentifiedComparer<ThermalLoad>.INSTANCE);
                _loaded = 0;
            }
        }

        /// <summary>
        /// Wind resources map to a cached value with the same add, lookup, clear and counter rules
        /// as the other caches.
        /// </summary>
        private class WindCache
        {
            private Dictionary<WindResource, Utilities.CachedValue> _cache;
            private int _loaded;

            public int loaded
            {
                get { return _loaded; }
                set { _loaded = value; }
            }

            public int Count
            {
                get { return _cache.Count; }
            }

            public void Add(WindResource key, Utilities.CachedValue val)
            {
                _cache.Add(key, val);
            }

            /// <summary>
            /// A miss overwrites val with default and returns false.
            /// </summary>
            public bool TryGetValue(WindResource key, ref Utilities.CachedValue val)
            {
                return _cache.TryGetValue(key, out val);
            }

            public void Clear()
            {
                _cache.Clear();
            }

            public WindCache(int initSize)
            {
                _cache = new Dictionary<WindResource, Utilities.CachedValue>(initSize, UniquelyIdentifiedComparer<WindResource>.INSTANCE);
                _loaded = 0;
            }
        }

        /// <summary>
        /// Hydro resources map to a cached value; a duplicate key makes Add throw.
        /// </summary>
        private class HydroCache
        {
            private Dictionary<HydroResource, Utilities.CachedValue> _cache;
            private int _loaded;

            public int loaded
            {
                get { return _loaded; }
                set { _loaded = value; }
            }

            public int Count
            {
                get { return _cache.Count; }
            }

            public void Add(HydroResource key, Utilities.CachedValue val)
            {
                _cache.Add(key, val);
            }

            /// <summary>
            /// A miss overwrites val with default and returns false.
            /// </summary>
            public bool TryGetValue(HydroResource key, ref Utilities.CachedValue val)
            {
                return _cache.TryGetValue(key, out val);
            }

            public void Clear()
            {
                _cache.Clear();
            }

            public HydroCache(int initSize)
            {
                _cache = new Dictionary<HydroResource, Utilities.CachedValue>(initSize, UniquelyIdentifiedComparer<HydroResource>.INSTANCE);
                _loaded = 0;
            }
        }

        /// <summary>
        /// Solar resources map to a cached value. Equality comes from UniquelyIdentifiedComparer,
        /// and the loaded counter starts at 0.
        /// </summary>
        private class SolarCache
        {
            private Dictionary<SolarResource, Utilities.CachedValue> _cache;
            private int _loaded;

            public int loaded
            {
                get { return _loaded; }
                set { _loaded = value; }
            }

            public int Count
            {
                get { return _cache.Count; }
            }

            public void Add(SolarResource key, Utilities.CachedValue val)
            {
                _cache.Add(key, val);
            }

            /// <summary>
            /// A miss overwrites val with default and returns false.
            /// </summary>
            public bool TryGetValue(SolarResource key, ref Utilities.CachedValue val)
            {
                return _cache.TryGetValue(key, out val);
            }

            public void Clear()
            {
                _cache.Clear();
            }

            public SolarCache(int initSize)
            {
                // Starts with room for initSize entries and a loaded counter of zero.
                _cache = new Dictionary<SolarResource, Utilities.CachedValue>(initSize, UniquelyIdentifiedComparer<SolarResource>.INSTANCE);
                _loaded = 0;
            }
        }
    }
}
