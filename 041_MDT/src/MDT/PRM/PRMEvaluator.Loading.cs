/*
 * Copies the statistics the native simulation gathered into the managed statistics of a site
 * realization, its microgrids, buses and parts. LoadAllGridStatistics walks each microgrid and
 * fills its grid figures. It then hands each bus to LoadBusStatistics and each tank, line,
 * transformer and switch to its own loader. Separate loaders cover the power utility, missions,
 * thermal loads and controllers. Each managed part is looked up in the MDTPRMMap: the native
 * struct's _Ptr holds its statistics block and its _Rep, through Module1.SharedTarget, gives the
 * simulation object. Parts with no native counterpart are skipped, and all accumulator reads go
 * through the Put overloads.
 */
using System;
using System.Collections.Generic;

using boost.accumulators;

using PRM.Simulation;

namespace MDT.PRM
{
    /// <summary>
    /// The loaders that copy what the native model gathered into the statistics of the realized
    /// site, its microgrids and their parts.
    /// </summary>
    public partial class PRMEvaluator
    {
        // ---------- one accumulator into the forms the managed statistics take ----------

        /// <summary>Minimum, maximum, sum and count.</summary>
        private static unsafe void Put(Action<double, double, double, ulong> set, FullAccumulator* a)
        {
            set(Module1.MinOf(a), Module1.MaxOf(a), a->sum, a->count);
        }

        /// <summary>Minimum, maximum, sum, count, mean and variance.</summary>
        private static unsafe void Put(Action<double, double, double, ulong, double, double> set, FullAccumulator* a)
        {
            set(Module1.MinOf(a), Module1.MaxOf(a), a->sum, a->count, a->mean, Module1.VarianceOf(a));
        }

        /// <summary>Minimum, maximum, sum and count with the weighted sums, mean and variance.</summary>
        private static unsafe void Put(Action<double, double, double, ulong, double, double, double, double> set, FullAccumulator* a)
        {
            set(Module1.MinOf(a), Module1.MaxOf(a), a->sum, a->count, a->sumOfWeights, a->weightedSum, a->weightedMean, Module1.WeightedVarianceOf(a));
        }

        // ---------- histograms ----------

        /// <summary>Copies an integer-binned table into a histogram (bins in ascending order).</summary>
        private static unsafe void LoadIntegerValueHistogram(global::PRM.EntryTable* table, HistogramStat into)
        {
            // A null table or target leaves the histogram untouched, so a part without this
            // histogram keeps whatever bins it already had.
            if (table == null || into == null) return;
            NativeLayouts.EntryVector* v = &table->table;
            // The pointer difference between the vector's last and first entries is the entry
            // count, so the histogram reserves exactly as many bins as it will be given.
            into.ReserveBins((int)(v->_Mylast - v->_Myfirst));
            for (NativeLayouts.VectorEntry* e = v->_Myfirst; e != v->_Mylast; e++) into.AddDataPoint(e->first, e->second);
        }

        /// <summary>Copies a fuel-level histogram (bins are whole percents) into a histogram.</summary>
        private static unsafe void LoadIntegerValueHistogram(global::PRM.DieselTankStatistics.Histogram* table, HistogramStat into)
        {
            // Same null guard as the entry-table overload: nothing is copied when either side is
            // missing.
            if (table == null || into == null) return;
            NativeLayouts.HandleVector* v = &table->bins;
            into.ReserveBins((int)(v->_Mylast - v->_Myfirst));
            // The bin keys are reals here and are rounded to whole percents. Math.Round with no
            // mode rounds halves to even, so 49.5 and 50.5 both become 50, and two such bins land
            // on the same key.
            for (NativeLayouts.NativeHandle* e = v->_Myfirst; e != v->_Mylast; e++) into.AddDataPoint(Math.Round(e->first), e->second);
        }

        /// <summary>Copies a real-binned table into a histogram (bins in ascending order).</summary>
        private static unsafe void LoadRealValueHistogram(global::PRM.HandleTable* table, HistogramStat into)
        {
            // Same null guard as the integer overloads.
            if (table == null || into == null) return;
            NativeLayouts.HandleVector* v = &table->table;
            into.ReserveBins((int)(v->_Mylast - v->_Myfirst));
            for (NativeLayouts.NativeHandle* e = v->_Myfirst; e != v->_Mylast; e++) into.AddDataPoint(e->first, e->second);
        }

        // ---------- loads ----------

        /// <summary>
        /// Copies the per-tier load served and not served (in all, after start-up, and over
        /// outages only) for each tier the statistics hold.
        /// </summary>
        private static unsafe void LoadLoadedStatistics(global::PRM.LoadedStatistics* nativeStat, ILoadedStatistics managedStat, ulong minNZTier, ulong maxTier)
        {
            // The tier count comes from the served vector alone. The other four vectors are read
            // at the same tier indexes, so each must hold at least that many entries.
            ulong tiers = (ulong)(nativeStat->served._Mylast - nativeStat->served._Myfirst);
            for (ulong tier = 0UL; tier < tiers; tier++)
            {
                // The managed setters take an int tier. Each iteration declares its own t, and Put
                // calls the lambda at once, so every setter sees the current tier.
                int t = (int)tier;
                // This uses the six-value Put overload. The lambda passes on minimum, maximum,
                // sum, count and variance, but not the mean argument.
                Put((mn, mx, s, c, mean, var) => managedStat.SetTotalLoadServedStatistics(t, mn, mx, s, c, var), &Module1.TierStatistics(&nativeStat->served, tier)->acc);
                Put((mn, mx, s, c, mean, var) => managedStat.SetTotalLoadNotServedStatistics(t, mn, mx, s, c, var), &Module1.TierStatistics(&nativeStat->not_served, tier)->acc);
                Put((mn, mx, s, c, mean, var) => managedStat.SetPostStartupLoadServedStatistics(t, mn, mx, s, c, var), &Module1.TierStatistics(&nativeStat->post_startup_served, tier)->acc);
                Put((mn, mx, s, c, mean, var) => managedStat.SetPostStartupLoadNotServedStatistics(t, mn, mx, s, c, var), &Module1.TierStatistics(&nativeStat->post_startup_not_served, tier)->acc);
                Put((mn, mx, s, c, mean, var) => managedStat.SetOutagesOnlyLoadNotServedStatistics(t, mn, mx, s, c, var), &Module1.TierStatistics(&nativeStat->outages_only_not_served, tier)->acc);
            }
        }

        // ---------- reliability and operation ----------

        /// <summary>Copies the outage and operating stretches of an unreliable part.</summary>
        private static unsafe void LoadUnreliableStatistics(global::PRM.UnreliableStatistics* nativeStat, IUnreliableStatistics managedStat)
        {
            // Method groups bind directly to a Put overload whose delegate shape matches the
            // setter's parameters.
            Put(managedStat.SetOutageDurationStatistics, &nativeStat->outage.acc.full);
            Put(managedStat.SetOperationalDurationStatistics, &nativeStat->operational.acc.full);
        }

        /// <summary>Copies the outages each of a part's failure modes caused.</summary>
        private static unsafe void LoadOutageAttributions(MDTPRMMap sMap, SimPart part, IUnreliableStatistics managedStat)
        {
            // Each failure process of the part yields one attribution entry, keyed by the managed
            // failure mode it maps to.
            foreach (FailureProcess process in part.Failures)
            {
                // If the map has no managed mode for the native process, the process's Source is
                // tried as a FailureMode. A Source of another type gives null.
                FailureMode fm = sMap.get_ManagedFailureMode(process.Native) ?? process.Source as FailureMode;
                // Casting to object forces a reference comparison, avoiding any overloaded
                // equality on FailureMode. Processes with no mode from either lookup are dropped.
                if ((object)fm != null) Put((mn, mx, s, c) => managedStat.SetOutageAttributionStatistics(fm, mn, mx, s, c), &process.Attribution->acc);
            }
        }

        /// <summary>
        /// Copies what a generator did: reliability and operation (with its operational cost),
        /// energy, utilization and efficiency.
        /// </summary>
        private static unsafe void LoadGeneratorStatistics(MDTPRMMap sMap, decimal opex, double totalSimTime, global::PRM.GeneratorStatistics* nativeStat, GeneratorStatistics managedStat)
        {
            // The generator statistics object serves as the unreliable, operable and generator
            // target all at once, so each sub-loader fills its own slice of the same object.
            LoadUnreliableStatistics(&nativeStat->unreliable, managedStat);
            LoadOperableStatistics(opex, totalSimTime, &nativeStat->operable, managedStat);
            Put(managedStat.SetEnergyStatistics, &nativeStat->energy.acc.full);
            // Utilization and efficiency go through lambdas, so the six-value Put overload (with
            // mean and variance) is the one chosen.
            Put((mn, mx, s, c, mean, var) => managedStat.SetUtilizationStatistics(mn, mx, s, c, mean, var), &nativeStat->utilization.acc.full);
            Put((mn, mx, s, c, mean, var) => managedStat.SetEfficiencyStatistics(mn, mx, s, c, mean, var), &nativeStat->efficiency.acc.full);
        }

        /// <summary>Copies what a battery (or UPS) did.</summary>
        private static unsafe void LoadBatteryStatistics(MDTPRMMap sMap, BatterySpec spec, double totalSimTime, global::PRM.BatteryStatistics* nativeStat, BatteryStatistics managedStat)
        {
            LoadUnreliableStatistics(&nativeStat->unreliable, managedStat);
            Put(managedStat.SetStateOfChargeStatistics, &nativeStat->state_of_charge.acc.full);
            Put(managedStat.SetChargeRateStatistics, &nativeStat->charge_rate.acc.full);
            Put(managedStat.SetDischargeRateStatistics, &nativeStat->discharge_rate.acc.full);
            // The four energy accumulators are read only for their sums, from which whole-run
            // efficiencies are derived below.
            FullAccumulator* inA = &nativeStat->charge_energy_in.acc;
            FullAccumulator* storedA = &nativeStat->charge_energy_stored.acc;
            FullAccumulator* outA = &nativeStat->discharge_energy_out.acc;
            FullAccumulator* drawnA = &nativeStat->discharge_energy_drawn.acc;
            // Each efficiency is a single ratio over the whole run: stored over input energy for
            // charge, output over drawn energy for discharge, both taken from Module1.Proportion.
            double chargeEff = Module1.Proportion(storedA->sum, inA->sum);
            double dischargeEff = Module1.Proportion(outA->sum, drawnA->sum);
            // With one ratio for the run, the ratio is passed as minimum, maximum and mean, with
            // variance 0. The sum is the stored energy and the count is the number of charge
            // samples.
            managedStat.SetChargeEfficiencyStatistics(chargeEff, chargeEff, storedA->sum, inA->count, chargeEff, 0.0);
            managedStat.SetDischargeEfficiencyStatistics(dischargeEff, dischargeEff, outA->sum, outA->count, dischargeEff, 0.0);
            // The state-of-charge histogram has real-valued bins, so it uses the real-value
            // loader.
            LoadRealValueHistogram(&nativeStat->soc_hist, managedStat.StateOfChargeHistogram);
        }

        // ---------- the site ----------

        /// <summary>
        /// Copies the power utility's outages (its failures) and up-times, the outages each of its
        /// failure modes caused, and how the site's missions and mission functions fared in them.
        /// </summary>
        private static unsafe void LoadPowerUtilityStatistics(MDTPRMMap sMap, NativeLayouts.NativeSiteStruct* nativeMGSln, SiteRealization site)
        {
            // The native site handle's _Rep resolves to the shared simulation site. If that target
            // is not a SimSite, no utility figures or missions are copied.
            SimSite sim = Module1.SharedTarget(nativeMGSln->_Rep) as SimSite;
            PowerUtilityStatistics pus = new PowerUtilityStatistics();
            // Without a simulation site the utility statistics stay empty but are still attached
            // to the site below.
            if (sim != null)
            {
                LoadUnreliableStatistics(sim.UtilityStats, pus);
                // The operating and non-operating durations repeat the operational and outage
                // accumulators already loaded as reliability figures, under the utility's own
                // names.
                Put(pus.SetOperatingDurationStatistics, &sim.UtilityStats->operational.acc.full);
                Put(pus.SetNonOperatingDurationStatistics, &sim.UtilityStats->outage.acc.full);
                // Utility failure processes are matched only through the map; unlike
                // LoadOutageAttributions, there is no fallback to the process's Source.
                foreach (FailureProcess process in sim.UtilityFailures)
                {
                    FailureMode fm = sMap.get_ManagedFailureMode(process.Native);
                    if ((object)fm != null) Put((mn, mx, s, c) => pus.SetOutageAttributionStatistics(fm, mn, mx, s, c), &process.Attribution->acc);
                }
            }
            // The utility statistics are set even when empty, so the site always ends up with a
            // PowerUtilityStatistics object after this call.
            site.PowerUtilityStatistics = pus;
            // Mission figures are gathered during utility outages, so they are loaded only when
            // the simulation site was found.
            if (sim != null) LoadMissionStatistics(sim, site);
        }

        /// <summary>
        /// Copies each mission's and mission function's availability (over all outage time, and
        /// after it first came up in each outage), its own outages, and those outages by the
        /// length of the utility outage they fell in.
        /// </summary>
        private static void LoadMissionStatistics(SimSite sim, SiteRealization site)
        {
            // Each simulated mission's Source decides its statistics type. Sources that are
            // neither a Mission nor a MissionFunction are skipped.
            foreach (SimMission m in sim.Missions)
            {
                MissionStatisticBase stats;
                Mission mission = m.Source as Mission;
                MissionFunction function = m.Source as MissionFunction;
                // The chosen concrete type is cast back in the setter call at the end of the loop,
                // so the two branches must stay paired.
                if ((object)mission != null) stats = new MissionStatistics();
                else if ((object)function != null) stats = new MissionFunctionStatistics();
                else continue;
                // Availability is up time over observed time. For example, 90 up in 100 gives 0.9,
                // while zero observed time counts as fully available (1.0) rather than dividing by
                // zero.
                stats.TotalAvailability = m.Time > 0.0 ? m.UpTime / m.Time : 1.0;
                // The same ratio is taken only over the time after the mission first came up, with
                // the same 1.0 default when that time is zero.
                stats.PostStartupAvailability = m.PostStartupTime > 0.0 ? m.PostStartupUpTime / m.PostStartupTime : 1.0;
                // Each drop length is one value, so the count is the number of drops and the sum
                // is their total duration.
                Summarize(m.Drops, stats.SetOutageDurationStatistics);
                // Drops are grouped by the utility-outage key they fell in. Each group adds one
                // record with its own minimum, maximum, sum and count.
                foreach (KeyValuePair<double, List<double>> bin in m.DropsByOutage)
                {
                    double key = bin.Key;
                    Summarize(bin.Value, (mn, mx, s, c) => stats.AddDropDataRecord(key, mn, mx, s, c));
                }
                // A Mission source stores MissionStatistics and a MissionFunction source stores
                // MissionFunctionStatistics, matching the types created at the top of the loop.
                if ((object)mission != null) site.set_MissionStatistics(mission, (MissionStatistics)stats);
                else site.set_MissionFunctionStatistics(function, (MissionFunctionStatistics)stats);
            }
        }

        /// <summary>The minimum, maximum, sum and count of some values (all 0 for none).</summary>
        private static void Summarize(List<double> values, Action<double, double, double, ulong> set)
        {
            // All figures start at 0, so an empty list reports minimum, maximum and sum as 0 with
            // count 0.
            double min = 0.0, max = 0.0, sum = 0.0;
            for (int i = 0; i < values.Count; i++)
            {
                // The first value seeds both extremes before any comparison. For example, {3, 1,
                // 4} gives minimum 1, maximum 4, sum 8 and count 3.
                if (i == 0 || values[i] < min) min = values[i];
                if (i == 0 || values[i] > max) max = values[i];
                sum += values[i];
            }
            set(min, max, sum, (ulong)values.Count);
        }

        /// <summary>
        /// Copies the site-wide figures that come with the thermal loads: the heat served and not
        /// served over all thermal loads, and the fuel deliveries of the diesel and propane supply.
        /// </summary>
        private static unsafe void LoadSiteThermalLoadStatistics(NativeLayouts.NativeSiteStruct* nativeMGSln, SiteStatistics siteStat)
        {
            // Like the utility loader, this resolves the simulation site from the handle's _Rep
            // and does nothing if it is not a SimSite.
            SimSite sim = Module1.SharedTarget(nativeMGSln->_Rep) as SimSite;
            if (sim == null) return;
            // The site-wide thermal figures come from one block on the simulation site, not from
            // any single thermal load.
            global::PRM.ThermalLoadStatistics* t = sim.ThermalStats;
            ThermalLoadStatistics thermal = new ThermalLoadStatistics();
            // Served, not-served and outages-only figures take the accumulator itself, while the
            // spilled figure below takes its .full member; the two native fields are laid out
            // differently.
            Put(thermal.SetTotalLoadServedStatistics, &t->served.acc);
            Put(thermal.SetTotalLoadNotServedStatistics, &t->not_served.acc);
            Put(thermal.SetOutagesOnlyLoadNotServedStatistics, &t->outages_only_not_served.acc);
            // The thermal statistics are attached only after all four figures are set.
            Put(thermal.SetEnergySpilledStatistics, &t->spilled.acc.full);
            siteStat.ThermalStats = thermal;
            // Diesel and propane deliveries are loaded into statistics objects the site statistics
            // already hold.
            LoadRefuelerStatistics(sim.DieselRefueler, siteStat.DieselRefuelerStats);
            LoadRefuelerStatistics(sim.PropaneRefueler, siteStat.PropaneRefuelerStats);
        }

        /// <summary>Copies what each thermal load of each microgrid was served.</summary>
        private static unsafe void LoadAllThermalLoadStatistics(MDTPRMMap sMap, NativeLayouts.NativeSiteStruct* nativeMGSln, SiteRealization site)
        {
            // Every thermal load of every microgrid is visited. Loads the map has no native struct
            // for are skipped without creating statistics.
            foreach (MicrogridRealization mgr in site.MicrogridRealizations)
                foreach (ThermalLoad tl in mgr.ThermalLoads)
                {
                    // The native thermal-load struct is passed on together with the owning
                    // microgrid realization, which receives the result.
                    NativeLayouts.NativeThermalLoadStruct* nTl = sMap.get_NativeThermalLoad(tl);
                    if (nTl != null) LoadThermalLoadStatistics(tl, nTl, mgr);
                }
        }

        /// <summary>
        /// Gives each microgrid its controller statistics. The controllers of the native model
        /// dispatch by fixed rules and record nothing of their own, so they start empty.
        /// </summary>
        private static unsafe void LoadAllControllerStatistics(MDTPRMMap sMap, NativeLayouts.NativeSiteStruct* nativeMGSln, SiteRealization site)
        {
            foreach (MicrogridRealization mgr in site.MicrogridRealizations)
            {
                // Fresh, empty objects replace anything previously set, so each microgrid always
                // has all three controller statistics after this call.
                mgr.MicrogridControllerStatistics = new MicrogridControllerStatistics();
                mgr.StartupControllerStatistics = new StartupControllerStatistics();
                mgr.GridTiedControllerStatistics = new GridTiedControllerStatistics();
            }
        }

        // ---------- the microgrids and their parts ----------

        /// <summary>
        /// Copies what each microgrid and each of its parts did: the grid's loads, fuels,
        /// generation, fossil-off and start-up times, reserve, dispatch and overloads; then its
        /// generators, batteries, load sections, tanks and network parts.
        /// </summary>
        private static unsafe void LoadAllGridStatistics(MDTPRMMap sMap, SiteRealization site, global::PRM.hispeed_solution_t* results)
        {
            // The total simulated time is read once and passed to the operable loaders of every
            // bus part and switch.
            double totalSimTime = results->sim_time;
            foreach (MicrogridRealization mgr in site.MicrogridRealizations)
            {
                // A microgrid with no native grid is skipped entirely: no grid statistics, bus,
                // tank or network part figures are set for it.
                NativeLayouts.NativeGridStruct* ng = sMap.get_NativeGrid(mgr.Microgrid);
                if (ng == null) continue;
                // The same native handle gives both views: _Ptr is cast to the grid's statistics
                // block and _Rep resolves to the simulation grid, which may be null.
                global::PRM.GridStatistics* gs = (global::PRM.GridStatistics*)ng->_Ptr;
                SimGrid grid = Module1.SharedTarget(ng->_Rep) as SimGrid;

                GridStatistics g = new GridStatistics();
                global::PRM.SiteStatistics* r = &gs->resourced;
                // The grid's load, fuel, generation and penetration figures all come from its
                // resourced sub-block.
                LoadLoadedStatistics(&r->loaded, g, 0UL, 0UL);
                Put(g.SetDieselUsedStatistics, &r->diesel_fuel_used.acc.full);
                Put(g.SetNaturalGasUsedStatistics, &r->ng_fuel_used.acc.full);
                Put(g.SetPropaneUsedStatistics, &r->propane_fuel_used.acc.full);
                Put(g.SetDieselEnergyGeneratedStatistics, &r->diesel_energy_generated.acc.full);
                Put(g.SetNaturalGasEnergyGeneratedStatistics, &r->ng_energy_generated.acc.full);
                Put(g.SetPropaneEnergyGeneratedStatistics, &r->propane_energy_generated.acc.full);
                Put(g.SetSolarGeneratedStatistics, &r->solar_gen.acc.full);
                Put(g.SetSolarEnergySpilledStatistics, &r->solar_spilled.acc.full);
                Put(g.SetWindGeneratedStatistics, &r->wind_gen.acc.full);
                Put(g.SetWindEnergySpilledStatistics, &r->wind_spilled.acc.full);
                Put(g.SetHydroGeneratedStatistics, &r->hydro_gen.acc.full);
                Put(g.SetHydroEnergySpilledStatistics, &r->hydro_spilled.acc.full);
                // The maximum spilled powers are single values, not accumulators, so they go
                // straight to their setters.
                g.SetMaxSolarPowerSpilledStatistics(r->max_pow_spilled_base_solar);
                g.SetMaxWindPowerSpilledStatistics(r->max_pow_spilled_base_wind);
                g.SetMaxHydroPowerSpilledStatistics(r->max_pow_spilled_base_hydro);
                Put(g.SetRenewablesPenetrationStatistics, &r->pen.acc.full);
                LoadRealValueHistogram(&r->pen_hist, g.RenewablesPenetrationHistogram);
                // The overall efficiencies and utilizations are single values, held by the native
                // grid rather than accumulated per step.
                g.OverallDieselEfficiency = gs->diesel_eff;
                g.OverallNaturalGasEfficiency = gs->ng_eff;
                g.OverallPropaneEfficiency = gs->propane_eff;
                g.OverallDieselUtilization = gs->diesel_util;
                g.OverallNaturalGasUtilization = gs->ng_util;
                g.OverallPropaneUtilization = gs->propane_util;
                g.OverallBatteryChargeEfficiency = gs->bat_charge_eff;
                g.OverallBatteryDischargeEfficiency = gs->bat_disch_eff;
                // Time steps, fossil-off time, start-up time and spinning reserve are accumulated
                // per grid, outside the resourced sub-block.
                Put(g.SetTimeStepsStatistics, &gs->time_steps.acc.full);
                Put(g.SetFossilOffTimeStatistics, &gs->fossil_off_time.acc.full);
                Put(g.SetStartUpTimeStatistics, &gs->startup_time.acc.full);
                Put(g.SetSpinningReserveStatistics, &gs->spinning_reserve.acc.full);
                // Dispatch attempts and changes are counts, so their accumulated sum is cast to
                // ulong, which drops any fraction (12.0 becomes 12), and is passed with the sample
                // count.
                g.SetDispatchAttemptsStatistics((ulong)gs->dispatch_attempts.acc.sum, gs->dispatch_attempts.acc.count);
                g.SetDispatchChangesStatistics((ulong)gs->dispatch_changes.acc.sum, gs->dispatch_changes.acc.count);
                // The same overload durations are given both through the setters and through the
                // asset properties, so both views carry the same numbers.
                g.SetAverageOverloadDuration(gs->avg_overload_duration);
                g.SetMaximumOverloadDuration(gs->max_overload_duration);
                g.AverageAssetOverloadDuration = gs->avg_overload_duration;
                g.MaximumAssetOverloadDuration = gs->max_overload_duration;
                // Spinning reserve bins are real-valued and use the real-value histogram loader.
                LoadRealValueHistogram(&gs->spin_hist, g.SpinReserveHistogram);
                mgr.GridStatistics = g;

                // Bus parts are loaded after the grid statistics are attached. The simulation
                // grid, possibly null, is passed for the propane generators it holds.
                foreach (BusRealization br in mgr.BusRealizations)
                    LoadBusStatistics(sMap, br, grid, totalSimTime);

                // Diesel tanks are found through the map, and a tank without a native struct is
                // skipped.
                foreach (DieselTank dt in mgr.DieselTanks)
                {
                    NativeLayouts.NativeDieselTankStruct* nt = sMap.get_NativeDieselTank(dt);
                    if (nt == null) continue;
                    DieselTankStatistics ts = new DieselTankStatistics();
                    // The tank's _Ptr is cast to its diesel-tank statistics block, which its own
                    // loader reads.
                    LoadDieselTankStatistics((global::PRM.DieselTankStatistics*)nt->_Ptr, ts);
                    mgr.set_DieselTankStatistics(dt, ts);
                }
                // Propane tanks exist only on the simulation grid, so none are loaded when the
                // grid did not resolve.
                if (grid != null)
                    foreach (SimTank tank in grid.Tanks)
                    {
                        // Simulation tanks whose Source is not a PropaneTank are passed over.
                        PropaneTank pt = tank.Source as PropaneTank;
                        if ((object)pt == null) continue;
                        PropaneTankStatistics ps = new PropaneTankStatistics();
                        // Propane use comes from the simulation tank's own statistics rather than
                        // from a mapped native struct.
                        Put(ps.SetQuantityUsedStatistics, &tank.Stats->used.acc.full);
                        // The fuel-level field selects the whole-percent histogram overload, which
                        // rounds each bin key.
                        LoadIntegerValueHistogram(&tank.Stats->fuel_level, ps.FuelLevel);
                        mgr.set_PropaneTankStatistics(pt, ps);
                    }
                // Lines and transformers share one statistics type and one loader. Only the native
                // struct they are looked up from differs.
                foreach (Line l in mgr.Lines)
                {
                    NativeLayouts.NativeLineStruct* nl = sMap.get_NativeLine(l);
                    if (nl == null) continue;
                    CapacityLimitedUnreliableOperablePowerflowStatistics ls = new CapacityLimitedUnreliableOperablePowerflowStatistics();
                    // The _Rep target may not be a SimPart, in which case null is passed and
                    // outage attributions are skipped.
                    LoadNetworkPartStatistics(sMap, (global::PRM.NetworkPartStatistics*)nl->_Ptr, Module1.SharedTarget(nl->_Rep) as SimPart, ls);
                    mgr.set_LineStatistics(l, ls);
                }
                foreach (Transformer t in mgr.Transformers)
                {
                    NativeLayouts.NativeTransformerStruct* nt = sMap.get_NativeTransformer(t);
                    if (nt == null) continue;
                    CapacityLimitedUnreliableOperablePowerflowStatistics ts = new CapacityLimitedUnreliableOperablePowerflowStatistics();
                    LoadNetworkPartStatistics(sMap, (global::PRM.NetworkPartStatistics*)nt->_Ptr, Module1.SharedTarget(nt->_Rep) as SimPart, ts);
                    mgr.set_TransformerStatistics(t, ts);
                }
                // Switches get reliability and operation figures only, without capacity or
                // power-flow figures.
                foreach (Switch sw in mgr.Switches)
                {
                    NativeLayouts.NativeSwitchStruct* ns = sMap.get_NativeSwitch(sw);
                    if (ns == null) continue;
                    UnreliableOperableStatistics ss = new UnreliableOperableStatistics();
                    global::PRM.NetworkPartStatistics* n = (global::PRM.NetworkPartStatistics*)ns->_Ptr;
                    LoadUnreliableStatistics(&n->unreliable, ss);
                    // Switches carry no operating cost, so 0 is passed with the real total time.
                    LoadOperableStatistics(0m, totalSimTime, &n->operable, ss);
                    SimPart part = Module1.SharedTarget(ns->_Rep) as SimPart;
                    // Attributions are loaded only when the handle resolves to a simulation part.
                    if (part != null) LoadOutageAttributions(sMap, part, ss);
                    mgr.set_SwitchStatistics(sw, ss);
                }
            }
        }

        /// <summary>Copies what the parts on one bus did.</summary>
        private static unsafe void LoadBusStatistics(MDTPRMMap sMap, BusRealization br, SimGrid grid, double totalSimTime)
        {
            // Diesel and natural-gas generators are found through the map. Each gets a new
            // fuel-based statistics object before its loader runs.
            foreach (DieselGenerator dg in br.DieselGenerators)
            {
                NativeLayouts.NativeDieselGeneratorStruct* n = sMap.get_NativeDieselGenerator(dg);
                if (n == null) continue;
                // Both flags of the fuel-based statistics are set to true for every fuel-burning
                // generator on the bus.
                FuelBasedGeneratorStatistics fs = new FuelBasedGeneratorStatistics(true, true);
                LoadDieselGeneratorStatistics(sMap, br.GetDieselGeneratorSpecification(dg), totalSimTime, (global::PRM.DieselGeneratorStatistics*)n->_Ptr, fs);
                SimPart part = Module1.SharedTarget(n->_Rep) as SimPart;
                // Outage attributions are added after the type-specific loader has filled the rest
                // of the same object.
                if (part != null) LoadOutageAttributions(sMap, part, fs);
                br.set_DieselGeneratorStatistics(dg, fs);
            }
            foreach (NaturalGasGenerator ngg in br.NaturalGasGenerators)
            {
                NativeLayouts.NativeNaturalGasGeneratorStruct* n = sMap.get_NativeNaturalGasGenerator(ngg);
                if (n == null) continue;
                FuelBasedGeneratorStatistics fs = new FuelBasedGeneratorStatistics(true, true);
                LoadNaturalGasGeneratorStatistics(sMap, br.GetNaturalGasGeneratorSpecification(ngg), totalSimTime, (global::PRM.NaturalGasGeneratorStatistics*)n->_Ptr, fs);
                SimPart part = Module1.SharedTarget(n->_Rep) as SimPart;
                if (part != null) LoadOutageAttributions(sMap, part, fs);
                br.set_NaturalGasGeneratorStatistics(ngg, fs);
            }
            // Propane generators are taken from the simulation grid rather than the map, so a null
            // grid means none are loaded.
            if (grid != null)
                foreach (SimGenerator gen in grid.Generators)
                {
                    PropaneGenerator pg = gen.Source as PropaneGenerator;
                    // The grid holds the generators of every bus, so only those listed on this bus
                    // are kept.
                    if ((object)pg == null || !br.PropaneGenerators.Contains(pg)) continue;
                    FuelBasedGeneratorStatistics fs = new FuelBasedGeneratorStatistics(true, true);
                    PropaneGeneratorSpec spec = br.GetPropaneGeneratorSpecification(pg);
                    // A missing specification gives an operational cost of 0. The generator's own
                    // statistics block is read directly.
                    LoadFuelBasedGeneratorStatistics(sMap, (object)spec == null ? 0m : spec.OperationalCost, totalSimTime, gen.Stats, fs);
                    // The simulation generator is itself the part whose failure processes are
                    // attributed.
                    LoadOutageAttributions(sMap, gen, fs);
                    br.set_PropaneGeneratorStatistics(pg, fs);
                }
            // Solar, wind and hydro generators each go to a renewable statistics object through
            // their own loader, without outage attributions.
            foreach (SolarGenerator sg in br.SolarGenerators)
            {
                NativeLayouts.NativeSolarGeneratorStruct* n = sMap.get_NativeSolarGenerator(sg);
                if (n == null) continue;
                RenewableGeneratorStatistics rs = new RenewableGeneratorStatistics();
                LoadSolarGeneratorStatistics(sMap, br.GetSolarGeneratorSpecification(sg), totalSimTime, (global::PRM.SolarGeneratorStatistics*)n->_Ptr, rs);
                br.set_SolarGeneratorStatistics(sg, rs);
            }
            foreach (WindGenerator wg in br.WindGenerators)
            {
                NativeLayouts.NativeWindGeneratorStruct* n = sMap.get_NativeWindGenerator(wg);
                if (n == null) continue;
                RenewableGeneratorStatistics rs = new RenewableGeneratorStatistics();
                LoadWindGeneratorStatistics(sMap, br.GetWindGeneratorSpecification(wg), totalSimTime, (global::PRM.WindGeneratorStatistics*)n->_Ptr, rs);
                br.set_WindGeneratorStatistics(wg, rs);
            }
            foreach (HydroGenerator hg in br.HydroGenerators)
            {
                NativeLayouts.NativeHydroGeneratorStruct* n = sMap.get_NativeHydroGenerator(hg);
                if (n == null) continue;
                RenewableGeneratorStatistics rs = new RenewableGeneratorStatistics();
                LoadHydroGeneratorStatistics(sMap, br.GetHydroGeneratorSpecification(hg), totalSimTime, (global::PRM.HydroGeneratorStatistics*)n->_Ptr, rs);
                br.set_HydroGeneratorStatistics(hg, rs);
            }
            // Batteries and UPS units share BatteryStatistics, but each goes through its own
            // loader.
            foreach (Battery b in br.Batteries)
            {
                NativeLayouts.NativeBatteryStruct* n = sMap.get_NativeBattery(b);
                if (n == null) continue;
                BatteryStatistics bs = new BatteryStatistics();
                LoadBatteryStatistics(sMap, br.GetBatterySpecification(b), totalSimTime, (global::PRM.BatteryStatistics*)n->_Ptr, bs);
                br.set_BatteryStatistics(b, bs);
            }
            // Each UPS is found through the map and skipped when it has no native struct.
            foreach (UninterruptiblePowerSupply u in br.UninterruptiblePowerSupplies)
            {
                NativeLayouts.NativeUpsStruct* n = sMap.get_NativeUPS(u);
                if (n == null) continue;
                BatteryStatistics bs = new BatteryStatistics();
                // The UPS's _Ptr is read as a battery statistics block.
                LoadUPSStatistics(sMap, br.GetUPSSpecification(u), totalSimTime, (global::PRM.BatteryStatistics*)n->_Ptr, bs);
                br.set_UPSStatistics(u, bs);
            }
            // Inverters get only reliability and operation figures, with no operating cost.
            foreach (Inverter inv in br.Inverters)
            {
                NativeLayouts.NativeInverterStruct* n = sMap.get_NativeInverter(inv);
                if (n == null) continue;
                UnreliableOperableStatistics us = new UnreliableOperableStatistics();
                global::PRM.NetworkPartStatistics* p = (global::PRM.NetworkPartStatistics*)n->_Ptr;
                LoadUnreliableStatistics(&p->unreliable, us);
                LoadOperableStatistics(0m, totalSimTime, &p->operable, us);
                br.set_InverterStatistics(inv, us);
            }
            // The loop runs over a copy of the load sections, so results written back through the
            // bus's indexer do not touch the sequence being walked.
            foreach (ILoadSection ls in new List<ILoadSection>(br.LoadSections))
            {
                LoadSection section = ls as LoadSection;
                if ((object)section == null) continue;
                NativeLayouts.NativeLoadSectionStruct* n = sMap.get_NativeLoadSection(section);
                if (n == null) continue;
                LoadSectionStatistics lss = new LoadSectionStatistics();
                // A load section's _Ptr is read as the same per-tier loaded block used for a
                // grid's loads.
                LoadLoadedStatistics((global::PRM.LoadedStatistics*)n->_Ptr, lss, 0UL, 0UL);
                // Results are stored under the interface key from the list, which is the same
                // object as the cast section.
                br[ls] = lss;
            }
        }

        /// <summary>Copies what a line or transformer did: reliability, operation, overloads and power flow.</summary>
        private static unsafe void LoadNetworkPartStatistics(MDTPRMMap sMap, global::PRM.NetworkPartStatistics* nativeStat, SimPart part, CapacityLimitedUnreliableOperablePowerflowStatistics managedStat)
        {
            // The network part's unreliable, operable, capacity and path sub-blocks each go to the
            // matching loader, all filling the one managed object.
            LoadUnreliableStatistics(&nativeStat->unreliable, managedStat);
            LoadOperableStatistics(0m, 0.0, &nativeStat->operable, managedStat);
            LoadCapacityLimitedStatistics(&nativeStat->capacity, managedStat);
            // Power flow comes from the flow member of the part's path sub-block.
            LoadPowerflowStatistics(&nativeStat->path.flow, managedStat);
            // Attributions are loaded last and only when the caller resolved a simulation part.
            if (part != null) LoadOutageAttributions(sMap, part, managedStat);
        }
    }
}
