/*
 * Turns a realized upgrade site into a native simulation, runs it and passes the results back.
 * ResetNativePRM replaces the native driver and its engine under the evaluator's lock, and empties
 * the profile caches. ExecuteNativePRM then takes that engine and records its random state. It
 * builds the site with BuildNativeSite and hands the run's results to LoadSolutionStatistics
 * before freeing them. BuildNativeSite walks each microgrid realization, creates simulation
 * objects for its parts, and registers native handles for most of them in the MDTPRMMap so the
 * gathered statistics can be traced back to managed parts. Hourly load and resource profiles are
 * derived once and shared across evaluations through caches, each guarded by its own reader-writer
 * lock.
 */
using System;
using System.Collections.Generic;

using Common.Distributions;

using DRANONO;

using PRM.Simulation;

namespace MDT.PRM
{
    /// <summary>
    /// Reports how far the simulation of an upgrade configuration has come, in simulated hours.
    /// </summary>
    public delegate void SimulationAdvancedEventHandler(SOSUpgradeConfiguration config, double simTime);

    /// <summary>
    /// The half of the evaluator that runs the native model: it resets the native driver, turns a
    /// realized site into the native site (each part mapped in an MDTPRMMap), runs it and loads
    /// the statistics it gathered back into the realization.
    /// </summary>
    public partial class PRMEvaluator
    {
        /// <summary>Raised as the simulation of a configuration advances.</summary>
        public event SimulationAdvancedEventHandler OnSimulationAdvanced;

        /// <summary>
        /// Makes a new native driver with the given settings and seed (a seed of 0 seeds from the
        /// clock). The cached series are dropped, since they may come from other settings.
        /// </summary>
        public unsafe void ResetNativePRM(PRMSettings prmSets, uint seed)
        {
            // ExecuteNativePRM reads _native under this same lock, so it never sees a
            // half-replaced driver. Monitor locks are reentrant, so ExecuteNativePRM may call this
            // method while it already holds the lock.
            lock (this)
            {
                if (_native != null)
                {
                    // The engine slot is reached through the driver's field, so it is freed before
                    // the driver block itself. The block is released with the same size it was
                    // allocated with below.
                    Module1.FreeSlot(&_native->engine);
                    Module1.delete(_native, 24ul);
                    _native = null;
                }
                // The raw block is zeroed with a default Driver before any field is set, so no
                // leftover bytes survive into the new driver.
                global::PRM.Driver* driver = (global::PRM.Driver*)Module1.@new(24ul);
                *driver = default(global::PRM.Driver);
                // The managed SimEngine is kept reachable from native memory through a slot;
                // ExecuteNativePRM gets it back with SlotTarget.
                driver->engine = Module1.AllocSlot(new SimEngine(seed));
                driver->seed = seed;
                _native = driver;
                _prmSeed = seed;
                _currSettings = prmSets;
                // All five profile caches are emptied, so the next BuildNativeSite derives every
                // load, thermal, wind, hydro and solar series again.
                ClearTheLoadCache();
                ClearTheThermalLoadCache();
                ClearTheWindCache();
                ClearTheHydroCache();
                ClearTheSolarCache();
            }
        }

        /// <summary>
        /// Simulates the realized site of the configuration and loads its statistics. The state of
        /// the random source before the run is kept with the configuration.
        /// </summary>
        private unsafe void ExecuteNativePRM(SiteUpgradeConfiguration siteConfig)
        {
            // Settings and engine are copied out under the evaluator's lock, so the long run below
            // holds only the engine's lock and does not block ResetNativePRM or other readers of
            // the evaluator.
            PRMSettings settings;
            SimEngine engine;
            lock (this)
            {
                // With no driver yet, one is made with the fixed seed 123456u, using the current
                // settings or else the global driver's settings; the nested lock(this) inside
                // ResetNativePRM is allowed because the lock is reentrant.
                if (_native == null) ResetNativePRM(_currSettings ?? Driver.INSTANCE.PRMSettings, 123456u);
                settings = _currSettings ?? Driver.INSTANCE.PRMSettings;
                engine = (SimEngine)Module1.SlotTarget(_native->engine);
            }

            // One run at a time on the shared random source, so each run's state can be replayed.
            lock (engine)
            {
                // The state is read before the site is built or run, so it is the state from which
                // the whole run's draws start; it is stored on both the configuration and the map.
                string rngState = engine.Random.State;
                siteConfig.RandomNumberGeneratorState = rngState;
                SiteRealization realized = siteConfig.RealizedSite;

                // The engine is shared by every run, so years, reliability use and the progress
                // callback are set again for each configuration.
                engine.Years = settings.SimulationYears;
                engine.UseReliability = settings.UseReliability;
                // The callback reports simulated time for this configuration; the event is copied
                // to a local first, so a handler removed between the check and the call cannot
                // turn into a null call.
                engine.Advanced = (t, horizon) =>
                {
                    SimulationAdvancedEventHandler handler = OnSimulationAdvanced;
                    if ((object)handler != null) handler(siteConfig, t);
                };

                // The using block disposes the map only after the finally below has cleared the
                // callback and freed the native results.
                using (MDTPRMMap sMap = new MDTPRMMap(realized.Site))
                {
                    sMap.RandomNumberGeneratorState = rngState;
                    // The site is built from the same engine.Random as the run, so any draws made
                    // while building are part of the sequence the recorded state replays.
                    SimSite site = BuildNativeSite(sMap, realized, settings, engine.Random);
                    // The results live in native memory owned here; they must be freed through
                    // FreeSolution in the finally, whether or not loading the statistics throws.
                    global::PRM.hispeed_solution_t* results = engine.Run(site);
                    try
                    {
                        // The map points into the results' microgrid solutions, so
                        // LoadSolutionStatistics has to finish before FreeSolution releases that
                        // memory.
                        sMap.NativeSite = &results->microgrid_solutions;
                        LoadSolutionStatistics(sMap, results, siteConfig);
                    }
                    finally
                    {
                        // The callback captures siteConfig, so it is cleared so that later runs on
                        // the shared engine do not report progress against this configuration.
                        engine.Advanced = null;
                        Module1.FreeSolution(results);
                    }
                }
            }
        }

        // ---------- building the native site ----------

        /// <summary>
        /// Builds the native site of a realization: its utility's failure modes and, for each
        /// microgrid, its load sections, thermal loads, generators, batteries, tanks and network
        /// parts, each mapped to its managed part in sMap.
        /// </summary>
        private unsafe SimSite BuildNativeSite(MDTPRMMap sMap, SiteRealization realized, PRMSettings settings, EngineRandom rng)
        {
            // Keeping the realization as Source lets the native site be traced back to what it was
            // built from.
            SimSite site = new SimSite();
            site.Source = realized;
            PowerUtility utility = realized.Site.PowerUtility;
            // A site without a power utility gets no utility failures at all.
            if ((object)utility != null)
                foreach (FailureMode fm in utility.FailureModes)
                {
                    // Each utility failure mode becomes a failure process with its own MTBF and
                    // MTTR, and the process's native pointer is mapped back to the managed mode.
                    FailureProcess process = new FailureProcess(fm, fm.MTBF, fm.MTTR);
                    site.UtilityFailures.Add(process);
                    sMap.set_ManagedFailureMode(process.Native, fm);
                }

            // The missions and mission functions of the site, up while their load sections are.
            foreach (Mission mission in realized.Site.Missions)
            {
                // A fresh local on each pass gives each IsUp lambda its own mission to capture,
                // rather than one shared loop variable.
                Mission m = mission;
                // A mission is up while IsTrue holds over its MissionFunctions tree, with served
                // telling which load sections are supplied.
                site.Missions.Add(new SimMission { Source = m, IsUp = served => IsTrue(m.MissionFunctions, served) });
            }
            foreach (MissionFunction function in realized.Site.MissionFunctions)
            {
                MissionFunction f = function;
                // A mission function is judged by its own TopNode tree.
                site.Missions.Add(new SimMission { Source = f, IsUp = served => IsTrue(f.TopNode, served) });
            }

            foreach (MicrogridRealization mgr in realized.MicrogridRealizations)
            {
                SimGrid grid = new SimGrid();
                grid.Source = mgr;
                site.Grids.Add(grid);
                // With no settings, mgSets stays null, and every later use of it falls back to a
                // default: finite tanks and no refueling strategy.
                PRMMicrogridSettings mgSets = (object)settings == null ? null : settings.get_MicrogridSettings(mgr.Microgrid);

                // Native grid handle: _Ptr holds the address of the grid's statistics and _Rep a
                // new shared block around the grid. The map receives the address of this local
                // struct, and DropHolder is then called on the block. The same steps repeat below
                // for each registered part.
                NativeLayouts.NativeGridStruct gh;
                gh._Ptr = (long)grid.Stats;
                gh._Rep = Module1.NewSharedBlock(grid);
                sMap.set_NativeGrid(mgr.Microgrid, &gh);
                Module1.DropHolder(gh._Rep);

                // Tanks first, so the generators can draw from them.
                Dictionary<object, SimTank> tanks = new Dictionary<object, SimTank>();
                // The tanks dictionary is keyed by the managed tank, so generators on the buses
                // below can find the SimTank of their own microgrid.
                foreach (DieselTank dt in mgr.DieselTanks)
                {
                    DieselTankSpec spec = mgr.GetDieselTankSpecification(dt);
                    SimTank tank = new SimTank();
                    tank.Source = dt;
                    // A tank without a specification gets a capacity of 0.
                    tank.Capacity = (object)spec == null ? 0.0 : spec.Capacity;
                    // Infinite is taken from the microgrid settings' per-tank flag and is false
                    // when there are no settings.
                    tank.Infinite = (object)mgSets != null && mgSets[dt];
                    ApplyRefueling(tank, (object)mgSets == null ? null : mgSets.DieselRefuelingStrategySettings);
                    grid.Tanks.Add(tank);
                    tanks[dt] = tank;
                    NativeLayouts.NativeDieselTankStruct th;
                    th._Ptr = (long)tank.Stats;
                    th._Rep = Module1.NewSharedBlock(tank);
                    sMap.set_NativeDieselTank(dt, &th);
                    Module1.DropHolder(th._Rep);
                }

                // Propane tanks join the grid and the lookup dictionary like diesel ones, but no
                // native handle is registered for them in sMap.
                foreach (PropaneTank pt in mgr.PropaneTanks)
                {
                    PropaneTankSpec spec = mgr.GetPropaneTankSpecification(pt);
                    SimTank tank = new SimTank();
                    tank.Source = pt;
                    tank.Capacity = (object)spec == null ? 0.0 : spec.Capacity;
                    tank.Infinite = (object)mgSets != null && mgSets.get_UseInfinitePropane(pt);
                    ApplyRefueling(tank, (object)mgSets == null ? null : mgSets.PropaneRefuelingStrategySettings);
                    grid.Tanks.Add(tank);
                    tanks[pt] = tank;
                }

                foreach (BusRealization br in mgr.BusRealizations)
                {
                    // A bus becomes a network part with no specification, and no failure modes are
                    // made for it here.
                    SimNetworkPart busPart = AddNetworkPart(grid, br.Bus, null);
                    NativeLayouts.NativeBusStruct bh;
                    bh._Ptr = (long)busPart.Stats;
                    bh._Rep = Module1.NewSharedBlock(busPart);
                    sMap.set_NativeBus(br.Bus, &bh);
                    Module1.DropHolder(bh._Rep);

                    foreach (ILoadSection ls in br.LoadSections)
                    {
                        // A section's demand in two bands: its most important tier, and the rest
                        // of its tiers (shed first, at the least important of them).
                        List<LoadTier> used = new List<LoadTier>();
                        // Only the tiers the microgrid uses and the section actually carries are
                        // kept, in the order of UsedLoadTiers until the sort.
                        foreach (LoadTier tier in mgr.UsedLoadTiers)
                            if (ls.get_HasLoadOfType(tier)) used.Add(tier);
                        // A section with none of the used tiers adds no load to the grid.
                        if (used.Count == 0) continue;
                        // After the ascending sort on Priority, used[0] holds the lowest Priority
                        // value and the last entry holds the highest.
                        used.Sort((x, y) => x.Priority.CompareTo(y.Priority));
                        Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries> bands = LoadBands(ls, used);
                        LoadSection section = ls as LoadSection;
                        // Example: tiers with priorities 1, 3 and 5 give band 0 the tier-1 series
                        // with Tier 1, and band 1 the sum of tiers 3 and 5 with Tier 5. A single
                        // tier leaves band 1 empty, and that band is skipped.
                        for (int band = 0; band < 2; band++)
                        {
                            Utilities.CachedSeries series = band == 0 ? bands.First : bands.Second;
                            if (series == null || series.Count == 0) continue;
                            SimLoad load = new SimLoad();
                            load.Source = ls;
                            load.Tier = band == 0 ? used[0].Priority : used[used.Count - 1].Priority;
                            load.Kw = series.Values;
                            grid.Loads.Add(load);
                            // The section is mapped to the first band that yields a load; the
                            // get_NativeLoadSection check keeps the later band from replacing that
                            // mapping.
                            if ((object)section != null && sMap.get_NativeLoadSection(section) == null)
                            {
                                NativeLayouts.NativeLoadSectionStruct lh;
                                lh._Ptr = (long)load.Stats;
                                lh._Rep = Module1.NewSharedBlock(load);
                                sMap.set_NativeLoadSection(section, &lh);
                                Module1.DropHolder(lh._Rep);
                            }
                        }
                    }

                    // A diesel generator draws from the first of its tanks found in this
                    // microgrid's dictionary; tanks that are not in the dictionary are passed
                    // over, and the search stops at the first match.
                    foreach (DieselGenerator g in br.DieselGenerators)
                    {
                        SimGenerator gen = AddGenerator(sMap, grid, g, br.GetDieselGeneratorSpecification(g), FuelKind.Diesel);
                        foreach (DieselTank dt in g.Tanks)
                        {
                            SimTank tank;
                            if (tanks.TryGetValue(dt, out tank)) { gen.Tank = tank; break; }
                        }
                        NativeLayouts.NativeDieselGeneratorStruct h;
                        h._Ptr = (long)gen.Stats;
                        h._Rep = Module1.NewSharedBlock(gen);
                        sMap.set_NativeDieselGenerator(g, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    // Natural gas generators are given no tank.
                    foreach (NaturalGasGenerator g in br.NaturalGasGenerators)
                    {
                        SimGenerator gen = AddGenerator(sMap, grid, g, br.GetNaturalGasGeneratorSpecification(g), FuelKind.NaturalGas);
                        NativeLayouts.NativeNaturalGasGeneratorStruct h;
                        h._Ptr = (long)gen.Stats;
                        h._Rep = Module1.NewSharedBlock(gen);
                        sMap.set_NativeNaturalGasGenerator(g, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    // Propane generators are linked to a propane tank the same way diesel ones
                    // are, but they are not registered in sMap.
                    foreach (PropaneGenerator g in br.PropaneGenerators)
                    {
                        SimGenerator gen = AddGenerator(sMap, grid, g, br.GetPropaneGeneratorSpecification(g), FuelKind.Propane);
                        foreach (PropaneTank pt in g.Tanks)
                        {
                            SimTank tank;
                            if (tanks.TryGetValue(pt, out tank)) { gen.Tank = tank; break; }
                        }
                    }

                    // Solar, wind and hydro generators are each given the hourly factors of their
                    // resource, taken from that resource's cache.
                    foreach (SolarGenerator g in br.SolarGenerators)
                    {
                        SimRenewable r = AddRenewable(sMap, grid, g, br.GetSolarGeneratorSpecification(g), RenewableKind.Solar, SolarFactors(g.SolarResource));
                        NativeLayouts.NativeSolarGeneratorStruct h;
                        h._Ptr = (long)r.Stats;
                        h._Rep = Module1.NewSharedBlock(r);
                        sMap.set_NativeSolarGenerator(g, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    foreach (WindGenerator g in br.WindGenerators)
                    {
                        SimRenewable r = AddRenewable(sMap, grid, g, br.GetWindGeneratorSpecification(g), RenewableKind.Wind, WindFactors(g.WindResource));
                        NativeLayouts.NativeWindGeneratorStruct h;
                        h._Ptr = (long)r.Stats;
                        h._Rep = Module1.NewSharedBlock(r);
                        sMap.set_NativeWindGenerator(g, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    foreach (HydroGenerator g in br.HydroGenerators)
                    {
                        SimRenewable r = AddRenewable(sMap, grid, g, br.GetHydroGeneratorSpecification(g), RenewableKind.Hydro, HydroFactors(g.HydroResource));
                        NativeLayouts.NativeHydroGeneratorStruct h;
                        h._Ptr = (long)r.Stats;
                        h._Rep = Module1.NewSharedBlock(r);
                        sMap.set_NativeHydroGenerator(g, &h);
                        Module1.DropHolder(h._Rep);
                    }

                    // Batteries and UPS units both become SimBattery entries; the UPS
                    // specification is passed where AddBattery takes a BatterySpec.
                    foreach (Battery b in br.Batteries)
                    {
                        BatterySpec spec = br.GetBatterySpecification(b);
                        SimBattery bat = AddBattery(sMap, grid, b, spec);
                        NativeLayouts.NativeBatteryStruct h;
                        h._Ptr = (long)bat.Stats;
                        h._Rep = Module1.NewSharedBlock(bat);
                        sMap.set_NativeBattery(b, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    foreach (UninterruptiblePowerSupply u in br.UninterruptiblePowerSupplies)
                    {
                        UPSSpec spec = br.GetUPSSpecification(u);
                        SimBattery bat = AddBattery(sMap, grid, u, spec);
                        NativeLayouts.NativeUpsStruct h;
                        h._Ptr = (long)bat.Stats;
                        h._Rep = Module1.NewSharedBlock(bat);
                        sMap.set_NativeUPS(u, &h);
                        Module1.DropHolder(h._Rep);
                    }
                    foreach (Inverter inv in br.Inverters)
                    {
                        // Failure modes are made after the inverter's handle is registered, from
                        // both the inverter and its specification.
                        SimNetworkPart part = AddNetworkPart(grid, inv, br.GetInverterSpecification(inv));
                        NativeLayouts.NativeInverterStruct h;
                        h._Ptr = (long)part.Stats;
                        h._Rep = Module1.NewSharedBlock(part);
                        sMap.set_NativeInverter(inv, &h);
                        Module1.DropHolder(h._Rep);
                        MakeAllNativeFailureModes(sMap, inv, br.GetInverterSpecification(inv), part);
                    }
                }

                // Thermal loads belong to the microgrid, not to a bus; their handle points at
                // Holder rather than at a Stats block.
                foreach (ThermalLoad tl in mgr.ThermalLoads)
                {
                    SimThermalLoad th = new SimThermalLoad();
                    th.Source = tl;
                    th.Kw = ThermalProfile(tl);
                    grid.ThermalLoads.Add(th);
                    NativeLayouts.NativeThermalLoadStruct h;
                    h._Ptr = (long)th.Holder;
                    h._Rep = Module1.NewSharedBlock(th);
                    sMap.set_NativeThermalLoad(tl, &h);
                    Module1.DropHolder(h._Rep);
                }

                // Lines, switches and transformers each become a network part, with failure modes
                // taken from the part and from its specification.
                foreach (Line l in mgr.Lines)
                {
                    SimNetworkPart part = AddNetworkPart(grid, l, mgr.GetLineSpecification(l));
                    NativeLayouts.NativeLineStruct h;
                    h._Ptr = (long)part.Stats;
                    h._Rep = Module1.NewSharedBlock(part);
                    sMap.set_NativeLine(l, &h);
                    Module1.DropHolder(h._Rep);
                    MakeAllNativeFailureModes(sMap, l, mgr.GetLineSpecification(l), part);
                }
                foreach (Switch sw in mgr.Switches)
                {
                    SimNetworkPart part = AddNetworkPart(grid, sw, mgr.GetSwitchSpecification(sw));
                    NativeLayouts.NativeSwitchStruct h;
                    h._Ptr = (long)part.Stats;
                    h._Rep = Module1.NewSharedBlock(part);
                    sMap.set_NativeSwitch(sw, &h);
                    Module1.DropHolder(h._Rep);
                    MakeAllNativeFailureModes(sMap, sw, mgr.GetSwitchSpecification(sw), part);
                }
                foreach (Transformer t in mgr.Transformers)
                {
                    SimNetworkPart part = AddNetworkPart(grid, t, mgr.GetTransformerSpecification(t));
                    NativeLayouts.NativeTransformerStruct h;
                    h._Ptr = (long)part.Stats;
                    h._Rep = Module1.NewSharedBlock(part);
                    sMap.set_NativeTransformer(t, &h);
                    Module1.DropHolder(h._Rep);
                    MakeAllNativeFailureModes(sMap, t, mgr.GetTransformerSpecification(t), part);
                }
            }
            return site;
        }

        /// <summary>
        /// Whether an expression over load sections holds: an AND node needs all its children, an
        /// OR node one, an M-of-N node M, a NOT node the opposite of its child; a load section
        /// holds while it is served, a mission function while its own expression holds.
        /// </summary>
        private static bool IsTrue(Common.Collections.ITreeNode<object> node, Func<object, bool> served)
        {
            // A missing node counts as holding, so a mission without a tree is always up.
            if (node == null) return true;
            if (node is AndNode)
            {
                foreach (Common.Collections.ITreeNode<object> child in node.ChildNodes)
                    if (!IsTrue(child, served)) return false;
                return true;
            }
            // An OR node holds as soon as one child holds; with no children it holds, through the
            // Count check below.
            if (node is OrNode)
            {
                foreach (Common.Collections.ITreeNode<object> child in node.ChildNodes)
                    if (IsTrue(child, served)) return true;
                return node.ChildNodes.Count == 0;
            }
            // A NOT node with no children holds; otherwise only its first child is negated, and
            // any further children are ignored.
            if (node is NotNode)
                return node.ChildNodes.Count == 0 || !IsTrue(node.ChildNodes[0], served);
            // M-of-N counts every child without stopping early. Example: M = 2 with children true,
            // false and true gives a count of 2, so the node holds.
            MofNNode mOfN = node as MofNNode;
            if (mOfN != null)
            {
                int count = 0;
                foreach (Common.Collections.ITreeNode<object> child in node.ChildNodes)
                    if (IsTrue(child, served)) count++;
                return count >= mOfN.M;
            }
            // A leaf is judged by its value: a mission function recurses into its TopNode and a
            // load section asks served. Any other value holds when all its children hold, so a
            // childless one holds.
            object value = node.Value;
            MissionFunction function = value as MissionFunction;
            if ((object)function != null) return IsTrue(function.TopNode, served);
            if (value is ILoadSection) return served(value);
            foreach (Common.Collections.ITreeNode<object> child in node.ChildNodes)
                if (!IsTrue(child, served)) return false;
            return true;
        }

        /// <summary>Sets a tank's refueling from its strategy: a delivery the strategy's period after a low level.</summary>
        private static void ApplyRefueling(SimTank tank, RefuelingStrategySettings strategy)
        {
            // With no strategy the tank keeps whatever refueling it already had.
            if ((object)strategy == null) return;
            // A period of zero or less leaves RefuelDelay at its default.
            if (strategy.RefuelingPeriod > 0.0) tank.RefuelDelay = strategy.RefuelingPeriod;
        }

        /// <summary>
        /// Wraps a managed network part and adds it to the grid's network parts; no settings are
        /// copied from spec here.
        /// </summary>
        private static SimNetworkPart AddNetworkPart(SimGrid grid, object part, object spec)
        {
            SimNetworkPart p = new SimNetworkPart();
            p.Source = part;
            grid.NetworkParts.Add(p);
            return p;
        }

        /// <summary>Makes the native failure modes of a part (its own, then its specification's).</summary>
        private static unsafe void MakeAllNativeFailureModes(MDTPRMMap sMap, object part, object spec, SimPart native)
        {
            // A temporary unreliable handle with a zero _Ptr, whose shared block points at the
            // simulated part, so that failure modes made through it are added to that part.
            NativeLayouts.NativeUnreliableStruct nUnrel;
            nUnrel._Ptr = 0L;
            nUnrel._Rep = Module1.NewSharedBlock(native);
            try
            {
                // The part and the specification are cast to Unreliable<FailureMode>; either
                // becomes null when it is not one. No random source is passed.
                MakeAllNativeFailureModes(sMap, part as Unreliable<FailureMode>, spec as Unreliable<FailureMode>, &nUnrel, null);
            }
            finally
            {
                // The part belongs to its grid: free this temporary handle without disposing it.
                Module1.FreeSlot(&nUnrel._Rep->handle); Module1.delete(nUnrel._Rep, (ulong)sizeof(global::PRM.SharedBlock));
            }
        }

        /// <summary>
        /// Makes a native failure mode of a managed one and adds it to the part the native
        /// unreliable handle shares.
        /// </summary>
        private static unsafe global::PRM.FailureMode* MakeNativeFailureMode(FailureMode fm, NativeLayouts.NativeUnreliableStruct* nUnrel, NativeLayouts.NativeRngStruct* rng)
        {
            // The process is attached only when the handle's shared target is a SimPart; otherwise
            // it is still created, and its native pointer is returned anyway.
            FailureProcess process = new FailureProcess(fm, fm.MTBF, fm.MTTR);
            SimPart part = Module1.SharedTarget(nUnrel->_Rep) as SimPart;
            if (part != null) part.Failures.Add(process);
            return process.Native;
        }

        /// <summary>
        /// Without a specification the generator keeps its default rating, curves and start
        /// behaviour. It is still added to the grid and still gets failure modes from the managed
        /// generator.
        /// </summary>
        private static unsafe SimGenerator AddGenerator(MDTPRMMap sMap, SimGrid grid, object g, FossilGeneratorSpec spec, FuelKind fuel)
        {
            SimGenerator gen = new SimGenerator();
            gen.Source = g;
            gen.Fuel = fuel;
            if ((object)spec != null)
            {
                gen.RatedKw = spec.Capacity;
                // The curves are copied into fresh arrays, and a null curve becomes an empty
                // array.
                gen.FuelUse = ToArray(spec.FuelUseValues);
                gen.Efficiency = ToArray(spec.EfficiencyValues);
                gen.StartProbabilities = ToArray(spec.StartProbabilities);
                gen.StartFailureRepair = spec.StartFailureMTTR;
                gen.StartupTime = spec.StartupTime;
                gen.RecoverableHeatRate = spec.RecoverableHeatRate;
            }
            grid.Generators.Add(gen);
            MakeAllNativeFailureModes(sMap, g, spec, gen);
            return gen;
        }

        private static unsafe SimRenewable AddRenewable(MDTPRMMap sMap, SimGrid grid, object g, GeneratorSpec spec, RenewableKind kind, double[] factors)
        {
            SimRenewable r = new SimRenewable();
            r.Source = g;
            r.Kind = kind;
            // A renewable without a specification is rated at 0 kW.
            r.RatedKw = (object)spec == null ? 0.0 : spec.Capacity;
            r.Factor = factors;
            grid.Renewables.Add(r);
            MakeAllNativeFailureModes(sMap, g, spec, r);
            return r;
        }

        private static unsafe SimBattery AddBattery(MDTPRMMap sMap, SimGrid grid, object b, BatterySpec spec)
        {
            SimBattery bat = new SimBattery();
            bat.Source = b;
            if ((object)spec != null)
            {
                bat.CapacityKwh = spec.EnergyCapacity;
                bat.MaxChargeKw = spec.MaxChargeRate;
                bat.MaxDischargeKw = spec.MaxDischargeRate;
                bat.MinSoc = spec.MinStateOfCharge;
                // A maximum state of charge of 0 or less is read as 1.0, a full charge; each
                // efficiency is the mean of its specification's list.
                bat.MaxSoc = spec.MaxStateOfCharge > 0.0 ? spec.MaxStateOfCharge : 1.0;
                bat.ChargeEfficiency = MeanOrOne(spec.ChargeEfficiencies);
                bat.DischargeEfficiency = MeanOrOne(spec.DischargeEfficiencies);
            }
            grid.Batteries.Add(bat);
            MakeAllNativeFailureModes(sMap, b, spec, bat);
            return bat;
        }

        private static double[] ToArray(IEnumerable<double> values)
        {
            // A null sequence gives an empty array; anything else is copied, so later changes to
            // the source do not reach the simulation.
            return values == null ? new double[0] : new List<double>(values).ToArray();
        }

        private static double MeanOrOne(IEnumerable<double> values)
        {
            double sum = 0.0;
            int n = 0;
            if (values != null) foreach (double v in values) { sum += v; n++; }
            // Example: efficiencies of 0.9 and 0.95 give 0.925. An empty list, or one whose sum is
            // 0 or less, gives 1.0, meaning no loss.
            return n == 0 || sum <= 0.0 ? 1.0 : sum / n;
        }

        // ---------- hourly profiles (cached across evaluations) ----------

        /// <summary>
        /// The hourly demand of a load container for a year: each hour takes the data point of
        /// its period within the container's repeating interval, summed over the data sets of
        /// the tier (all data sets for no tier).
        /// </summary>
        private static double[] HourlyProfile(ILoadContainer container, LoadTier tier)
        {
            // 8760 slots, one per hour of a 365-day year; a null container yields all zeros.
            double[] hours = new double[8760];
            if (container == null) return hours;
            double period = container.get_PeriodInUnits(Common.Time.TimeAccumulation.Units.Hours);
            double interval = container.get_IntervalInUnits(Common.Time.TimeAccumulation.Units.Hours);
            // A period of 0 or less is treated as one hour, and an interval shorter than the
            // period is raised to it, so every hour maps to point 0.
            if (period <= 0.0) period = 1.0;
            if (interval < period) interval = period;
            foreach (LoadDataWithTier data in container.LoadDataSets)
            {
                // With a tier given, only data sets carrying that tier are summed; with null,
                // every data set is.
                if ((object)tier != null && !data.get_HasLoadOfType(tier)) continue;
                IList<double> list = data.LoadDataList;
                if (list == null || list.Count == 0) continue;
                for (int h = 0; h < hours.Length; h++)
                {
                    // Example: with a period of 1 and an interval of 24, hour 25 gives 25 % 24 =
                    // 1, so point 1. With a period of 0.25, hour 1 gives 4, so only every fourth
                    // point is used. Points past the end of the list add nothing.
                    int idx = (int)Math.Floor((h % interval) / period);
                    if (idx < list.Count) hours[h] += list[idx];
                }
            }
            return hours;
        }

        /// <summary>
        /// The hourly demand of a load section in two bands (its most important tier, and its
        /// other tiers), from the load cache; a section not cached yet is derived and cached.
        /// </summary>
        private Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries> LoadBands(ILoadSection ls, List<LoadTier> tiers)
        {
            // Only LoadSection instances are cached; any other ILoadSection has its bands derived
            // again on every call.
            LoadSection section = ls as LoadSection;
            Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries> cached = default(Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries>);
            if ((object)section != null)
            {
                _lcLock.AcquireReaderLock(Int32.MaxValue);
                try
                {
                    // The cache is keyed by the section alone, so a hit returns the stored bands
                    // whatever tiers are passed in.
                    if (_loadCache.TryGetValue(section, ref cached)) return cached;
                }
                finally
                {
                    _lcLock.ReleaseReaderLock();
                }
            }
            // tiers must hold at least one entry, which the caller ensures by skipping sections
            // with no used tiers. The first band comes from tiers[0], and the rest is the
            // hour-by-hour sum of every later tier.
            double[] first = HourlyProfile(ls, tiers[0]);
            double[] rest = new double[first.Length];
            for (int i = 1; i < tiers.Count; i++)
            {
                double[] t = HourlyProfile(ls, tiers[i]);
                for (int h = 0; h < rest.Length; h++) rest[h] += t[h];
            }
            Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries> bands =
                new Common.Util.Pair<Utilities.CachedSeries, Utilities.CachedSeries>(new Utilities.CachedSeries(first), new Utilities.CachedSeries(tiers.Count > 1 ? rest : new double[0]));
            if ((object)section != null)
            {
                _lcLock.AcquireWriterLock(Int32.MaxValue);
                try
                {
                    // The entry is checked again under the writer lock, because another thread may
                    // have added it after the reader lock was released. If it did, that entry
                    // stays, and this call returns its own equal result. loaded counts the entries
                    // added.
                    if (!_loadCache.TryGetValue(section, ref cached))
                    {
                        _loadCache.Add(section, bands);
                        _loadCache.loaded += 1;
                    }
                }
                finally
                {
                    _lcLock.ReleaseWriterLock();
                }
            }
            return bands;
        }

        /// <summary>The hourly heat demand of a thermal load, from the thermal load cache.</summary>
        private double[] ThermalProfile(ThermalLoad tl)
        {
            Utilities.CachedValue cached = null;
            _tlLock.AcquireReaderLock(Int32.MaxValue);
            try
            {
                // The profile is derived outside any lock, so two threads missing at once may both
                // compute it; only the first one to take the writer lock stores its result.
                if (_thermLoadCache.TryGetValue(tl, ref cached)) return cached.Profile;
            }
            finally
            {
                _tlLock.ReleaseReaderLock();
            }
            double[] values = HourlyProfile(tl, null);
            _tlLock.AcquireWriterLock(Int32.MaxValue);
            try
            {
                if (!_thermLoadCache.TryGetValue(tl, ref cached)) _thermLoadCache.Add(tl, new Utilities.CachedValue(values, 1.0));
            }
            finally
            {
                _tlLock.ReleaseWriterLock();
            }
            return values;
        }

        /// <summary>The hourly output fractions of a solar resource, from the solar cache.</summary>
        private double[] SolarFactors(SolarResource resource)
        {
            // A null resource gives an empty factor array and is not cached. The solar, wind and
            // hydro lookups repeat the same read-then-write pattern as the load cache, each with
            // its own lock.
            if ((object)resource == null) return new double[0];
            Utilities.CachedValue cached = null;
            _scLock.AcquireReaderLock(Int32.MaxValue);
            try { if (_solarCache.TryGetValue(resource, ref cached)) return cached.Profile; }
            finally { _scLock.ReleaseReaderLock(); }
            double[] values = ResourceFactors(resource);
            _scLock.AcquireWriterLock(Int32.MaxValue);
            try { if (!_solarCache.TryGetValue(resource, ref cached)) { _solarCache.Add(resource, new Utilities.CachedValue(values, 1.0)); _solarCache.loaded += 1; } }
            finally { _scLock.ReleaseWriterLock(); }
            return values;
        }

        /// <summary>The hourly output fractions of a wind resource, from the wind cache.</summary>
        private double[] WindFactors(WindResource resource)
        {
            if ((object)resource == null) return new double[0];
            Utilities.CachedValue cached = null;
            _wcLock.AcquireReaderLock(Int32.MaxValue);
            try { if (_windCache.TryGetValue(resource, ref cached)) return cached.Profile; }
            finally { _wcLock.ReleaseReaderLock(); }
            double[] values = ResourceFactors(resource);
            _wcLock.AcquireWriterLock(Int32.MaxValue);
            try { if (!_windCache.TryGetValue(resource, ref cached)) { _windCache.Add(resource, new Utilities.CachedValue(values, 1.0)); _windCache.loaded += 1; } }
            finally { _wcLock.ReleaseWriterLock(); }
            return values;
        }

        /// <summary>The hourly output fractions of a hydro resource, from the hydro cache.</summary>
        private double[] HydroFactors(HydroResource resource)
        {
            if ((object)resource == null) return new double[0];
            Utilities.CachedValue cached = null;
            _hcLock.AcquireReaderLock(Int32.MaxValue);
            try { if (_hydroCache.TryGetValue(resource, ref cached)) return cached.Profile; }
            finally { _hcLock.ReleaseReaderLock(); }
            double[] values = ResourceFactors(resource);
            _hcLock.AcquireWriterLock(Int32.MaxValue);
            try { if (!_hydroCache.TryGetValue(resource, ref cached)) { _hydroCache.Add(resource, new Utilities.CachedValue(values, 1.0)); _hydroCache.loaded += 1; } }
            finally { _hcLock.ReleaseWriterLock(); }
            return values;
        }

        /// <summary>
        /// The hourly output of a resource as a fraction of a generator's rating: its data
        /// scaled by the largest value (data already within 0 to 1 is taken as fractions).
        /// </summary>
        private static double[] ResourceFactors(SiteDataResource resource)
        {
            if ((object)resource == null) return new double[0];
            // The hourly values start from the resource's load data sets. When the resource has
            // ResourceData, every hour is overwritten from that list using the same period and
            // interval mapping.
            double[] hours = HourlyProfile(resource, null);
            IList<double> data = resource.ResourceData;
            if (data != null && data.Count > 0)
            {
                double period = resource.get_PeriodInUnits(Common.Time.TimeAccumulation.Units.Hours);
                double interval = resource.get_IntervalInUnits(Common.Time.TimeAccumulation.Units.Hours);
                if (period <= 0.0) period = 1.0;
                if (interval < period) interval = period;
                for (int h = 0; h < hours.Length; h++)
                {
                    int idx = (int)Math.Floor((h % interval) / period);
                    // Unlike HourlyProfile, an hour whose point lies past the end of the data is
                    // set to 0 rather than left as it was.
                    hours[h] = idx < data.Count ? data[idx] : 0.0;
                }
            }
            double max = 0.0;
            foreach (double v in hours) if (v > max) max = v;
            // Only data peaking above 1 is rescaled. Example: with a peak of 800, a value of 400
            // becomes 0.5. Data already within 0 to 1, including all zeros, is returned unchanged.
            if (max > 1.0) for (int h = 0; h < hours.Length; h++) hours[h] /= max;
            return hours;
        }
    }
}
