// Stands in for the simulation of the native performance-reliability model (the C++ PRM
// library), which can't be had. It simulates a site over the configured number of years:
// outages of the power utility arrive and end as its failure modes' time-to-failure and
// time-to-repair distributions say; during each outage every microgrid runs islanded, hour by
// hour, serving its loads from renewable output (by its resource profile), then batteries, then
// fuel-burning generators (started with their per-attempt start probabilities, fed from their
// tanks, refueled after a delay), shedding the lowest-priority load tiers first when short.
// With reliability on, each part fails and is repaired by its own failure modes while the
// outage lasts. Parts are assumed restored, tanks refilled and batteries recharged by the
// utility between outages. Each part gathers its statistics into its native block
// (Native/PRM.cs), which the evaluator reads through Module1.
// It balances power and energy only and computes no power flow: the PRM settings' "DC/AC
// Powerflow Calculations" choices change nothing here, the voltage, loss and delta-V statistics
// (read in PRMEvaluator's LoadPowerflowStatistics and LoadVoltageStatistics) stay empty, and the
// results show no power-flow section.
using System;
using System.Collections.Generic;
using System.Globalization;
using Common.Distributions;
using Common.Random;

namespace PRM.Simulation
{
    /// <summary>
    /// The random source of the engine (a 64-bit SplitMix generator). Its whole state is one
    /// number, so it can be saved with a solution and restored to replay it.
    /// </summary>
    internal sealed class EngineRandom : IRandomNumberGenerator
    {
        /// <summary>
        /// The whole generator state. State reads and writes it as 16 hex digits, so saving and
        /// restoring this one value replays the same sequence of variates.
        /// </summary>
        private ulong _state;

        /// <summary>
        /// Any seed is accepted, zero included. SimEngine passes a clock-derived seed when it is
        /// given zero.
        /// </summary>
        public EngineRandom(ulong seed) { _state = seed; }

        /// <summary>
        /// Each call adds a fixed increment to the state, then mixes the new state with shifts,
        /// xors and multiplies into the output. The state itself only ever advances by the
        /// increment.
        /// </summary>
        private ulong NextBits()
        {
            // The state advances before mixing, so even the first output is a mixed value and not
            // the seed.
            ulong z = (_state += 0x9E3779B97F4A7C15UL);
            z = (z ^ (z >> 30)) * 0xBF58476D1CE4E5B9UL;
            z = (z ^ (z >> 27)) * 0x94D049BB133111EBUL;
            return z ^ (z >> 31);
        }

        /// <summary>A uniform variate in [0, 1).</summary>
        public double Next() { return (NextBits() >> 11) * (1.0 / 9007199254740992.0); }

        /// <summary>
        /// Min and Max describe the range for IRandomNumberGenerator users. Next never returns Max
        /// itself, because the largest 53-bit value times 2^-53 is just below 1.
        /// </summary>
        public double Min { get { return 0.0; } }

        public double Max { get { return 1.0; } }

        /// <summary>The state, as hexadecimal text.</summary>
        public string State
        {
            // "X16" pads to 16 digits, so a state of 10 reads "000000000000000A" and parses back
            // to the same value.
            get { return _state.ToString("X16", CultureInfo.InvariantCulture); }
            // With NumberStyles.HexNumber a "0x" prefix is rejected. Non-hex text throws
            // FormatException, and more than 16 significant digits throws OverflowException.
            set { _state = ulong.Parse(value, NumberStyles.HexNumber, CultureInfo.InvariantCulture); }
        }
    }

    /// <summary>
    /// One failure mode of a part: a time to failure and a time to repair, each drawn from its
    /// distribution, with the outages it caused.
    /// </summary>
    internal sealed unsafe class FailureProcess : IDisposable
    {
        /// <summary>
        /// The model object the mode came from, kept for callers to map results back; nothing in
        /// this file reads it.
        /// </summary>
        public readonly object Source;
        /// <summary>
        /// Either distribution may be null. Draw turns a missing one into infinity, so a null time
        /// to failure means the mode never fails and a null time to repair means it never comes
        /// back.
        /// </summary>
        public readonly IDistribution TimeToFailure;
        public readonly IDistribution TimeToRepair;
        /// <summary>
        /// While Down, UntilRepair counts down in hours; otherwise UntilFailure does. DownSince is
        /// the simulated hour the current failure began, used to measure its length for
        /// Attribution.
        /// </summary>
        public bool Down;
        public double UntilFailure;
        public double UntilRepair;
        public double DownSince;

        /// <summary>The native failure mode (its first slot holds this process).</summary>
        public readonly FailureMode* Native;

        /// <summary>The durations of the outages this mode caused.</summary>
        public PRM.Utility.FullStatistics* Attribution;

        public FailureProcess(object source, IDistribution ttf, IDistribution ttr)
        {
            Source = source;
            TimeToFailure = ttf;
            TimeToRepair = ttr;
            // Native memory from Module1.@new, paired with Module1.delete in Dispose. The slot
            // handle stored in the native mode ties it to this managed object.
            Native = (FailureMode*)Module1.@new((ulong)sizeof(FailureMode));
            // The slot handle must be freed with FreeSlot before the native mode holding it is
            // deleted, as Dispose does.
            Native->handle = Module1.AllocSlot(this);
            // The attribution block is zeroed right after allocation so its statistics start
            // empty.
            Attribution = (PRM.Utility.FullStatistics*)Module1.@new((ulong)sizeof(PRM.Utility.FullStatistics));
            *Attribution = default(PRM.Utility.FullStatistics);
        }

        /// <summary>A positive variate of a distribution (a missing one never happens).</summary>
        public static double Draw(IDistribution d, IRandomNumberGenerator rng)
        {
            // Infinity stands for "never" in every caller: a mode that never fails, a repair that
            // never ends, or an outage that runs to the horizon.
            if (d == null) return double.PositiveInfinity;
            double v = d.NextRandom(rng);
            // NaN is mapped like a missing distribution, so it can't reach the countdown
            // comparisons, where NaN <= 0 is always false.
            if (double.IsNaN(v)) return double.PositiveInfinity;
            // Zero and negative draws are raised to 1e-6 hours, so every countdown is positive and
            // every failure or repair lasts some time. A draw of -3 becomes 0.000001.
            return Math.Max(v, 1e-6);
        }

        /// <summary>Starts the mode afresh: working, with a new time to failure.</summary>
        public void Reset(IRandomNumberGenerator rng)
        {
            // Only the state and countdowns restart. DownSince and the accumulated Attribution
            // samples are kept.
            Down = false;
            UntilFailure = Draw(TimeToFailure, rng);
            UntilRepair = 0.0;
        }

        public void Dispose()
        {
            // Attribution doubles as the disposed flag because it is nulled last, so a second
            // Dispose returns here and nothing is freed twice.
            if (Attribution == null) return;
            if (Native != null)
            {
                // The slot is released before the block holding its handle is deleted.
                Module1.FreeSlot(&Native->handle);
                Module1.delete(Native, (ulong)sizeof(FailureMode));
            }
            if (Attribution != null) Module1.delete(Attribution, (ulong)sizeof(PRM.Utility.FullStatistics));
            Attribution = null;
        }
    }

    /// <summary>
    /// A simulated part that can fail: its failure modes and where it records its outage and
    /// operating stretches.
    /// </summary>
    internal abstract unsafe class SimPart : IDisposable
    {
        /// <summary>
        /// Each mode fails and is repaired independently of the others. The part is up only while
        /// none of them is down.
        /// </summary>
        public readonly List<FailureProcess> Failures = new List<FailureProcess>();
        public object Source;
        /// <summary>
        /// Unreliable and Operable point into the derived part's own native block. They stay null
        /// in derived classes whose constructor doesn't set them, and every push through them
        /// checks for that.
        /// </summary>
        protected UnreliableStatistics* Unreliable;
        protected OperableStatistics* Operable;
        /// <summary>
        /// _stretch is the length of the current run of up or down hours, and _stretchUp says
        /// which. _runStretch and _running do the same for running versus not running. Each run is
        /// pushed as one sample when its state flips or the outage ends.
        /// </summary>
        private double _stretch;
        private bool _stretchUp = true;
        private bool _running;
        private double _runStretch;

        /// <summary>Whether failures accrue only while the part runs (true for generators).</summary>
        public virtual bool FailsWhileRunningOnly { get { return false; } }

        /// <summary>
        /// Recomputed on each read by scanning every mode. A part with no modes is always up.
        /// </summary>
        public bool Up
        {
            get
            {
                foreach (FailureProcess f in Failures) if (f.Down) return false;
                return true;
            }
        }

        /// <summary>Brings the part up at the start of an outage, with fresh failure times.</summary>
        public virtual void BeginOutage(IRandomNumberGenerator rng)
        {
            // Every outage starts with all modes working and fresh times to failure, matching the
            // assumption that parts are restored between outages.
            foreach (FailureProcess f in Failures) f.Reset(rng);
            // The stretches are zeroed without being pushed, so EndOutage must run at the end of
            // each outage or its last stretches are lost.
            _stretch = 0.0;
            _stretchUp = true;
            _running = false;
            _runStretch = 0.0;
        }

        /// <summary>
        /// Advances the failure modes by dt hours (only the running hours of a part that fails
        /// only while running); a mode that fails draws its repair time.
        /// </summary>
        public void AdvanceFailures(double dt, bool running, double now, IRandomNumberGenerator rng, bool useReliability)
        {
            // With reliability off, no mode ever changes state, but stretches are still recorded,
            // so the up and running statistics still fill.
            if (useReliability)
            {
                foreach (FailureProcess f in Failures)
                {
                    // A down mode only counts down its repair; it can't fail again until it is
                    // repaired.
                    if (f.Down)
                    {
                        f.UntilRepair -= dt;
                        if (f.UntilRepair <= 0.0)
                        {
                            f.Down = false;
                            // The finished failure's length goes to the mode's attribution. Both
                            // now and DownSince are step-end times, so a failure starting in the
                            // step ending at hour 5 and repaired in the step ending at hour 8
                            // gives a sample of 3.
                            Module1.Push(f.Attribution, now - f.DownSince);
                            f.UntilFailure = FailureProcess.Draw(f.TimeToFailure, rng);
                        }
                    }
                    else if (!FailsWhileRunningOnly || running)
                    {
                        f.UntilFailure -= dt;
                        // Overshoot below zero is discarded: a mode due 0.3 hours into a 1-hour
                        // step fails at the step's end, not partway through.
                        if (f.UntilFailure <= 0.0)
                        {
                            f.Down = true;
                            f.DownSince = now;
                            f.UntilRepair = FailureProcess.Draw(f.TimeToRepair, rng);
                            // Only failures are counted, not repairs. Parts without an Unreliable
                            // block are not counted.
                            if (Unreliable != null) Unreliable->failures++;
                        }
                    }
                }
            }
            // Stretches are recorded after the modes have changed, so a step in which the part
            // failed counts wholly as down.
            RecordStretch(dt, Up, running);
        }

        private void RecordStretch(double dt, bool up, bool running)
        {
            // A flip between up and down closes the previous stretch before this step's hours go
            // into the new one.
            if (up != _stretchUp) FlushStretch();
            _stretchUp = up;
            _stretch += dt;
            // Run stretches are pushed only when an Operable block exists. Without one, the flag
            // and length are still tracked but never pushed.
            if (running != _running && Operable != null)
            {
                // Zero-length stretches are skipped, such as the empty one at the first step of an
                // outage when the part starts running at once.
                if (_runStretch > 0.0) Module1.Push(_running ? &Operable->operating : &Operable->not_operating, _runStretch);
                _runStretch = 0.0;
            }
            _running = running;
            _runStretch += dt;
        }

        private void FlushStretch()
        {
            // An empty stretch or a missing Unreliable block pushes nothing, but the stretch is
            // still zeroed.
            if (_stretch > 0.0 && Unreliable != null)
                Module1.Push(_stretchUp ? &Unreliable->operational : &Unreliable->outage, _stretch);
            _stretch = 0.0;
        }

        /// <summary>Closes the stretches open at the end of an outage.</summary>
        public virtual void EndOutage(double now)
        {
            // Closes the last up or down stretch, which would otherwise be dropped when
            // BeginOutage zeroes it.
            FlushStretch();
            if (Operable != null && _runStretch > 0.0)
                Module1.Push(_running ? &Operable->operating : &Operable->not_operating, _runStretch);
            _runStretch = 0.0;
            // Failures still open when the outage ends are attributed with their length so far.
            // Their modes are reset at the next outage, so the rest of such a repair is never
            // counted.
            foreach (FailureProcess f in Failures)
                if (f.Down) Module1.Push(f.Attribution, now - f.DownSince);
        }

        /// <summary>
        /// Allocates a zeroed native block of T. The derived class that stores the pointer owns the
        /// block and deletes it in its own Dispose.
        /// </summary>
        protected static T* NewBlock<T>() where T : unmanaged
        {
            T* block = (T*)Module1.@new((ulong)sizeof(T));
            *block = default(T);
            return block;
        }

        /// <summary>
        /// Frees only the accumulator inside a statistics set. The set's memory belongs to its
        /// parent block.
        /// </summary>
        protected static void FreeSet(PRM.Utility.StatisticsSet* s)
        {
            Module1.DestroyStatisticsAccumulator(&s->acc);
        }

        protected static void FreeUnreliable(UnreliableStatistics* u)
        {
            FreeSet(&u->outage);
            FreeSet(&u->operational);
        }

        protected static void FreeOperable(OperableStatistics* o)
        {
            FreeSet(&o->operating);
            FreeSet(&o->not_operating);
        }

        /// <summary>Whether the part's native block was freed (a part is freed once).</summary>
        protected bool Disposed;

        public virtual void Dispose()
        {
            Disposed = true;
            // Each failure mode then frees its own native blocks.
            foreach (FailureProcess f in Failures) f.Dispose();
            Failures.Clear();
        }
    }

    /// <summary>The fuels the generators burn.</summary>
    internal enum FuelKind { Diesel, NaturalGas, Propane }

    /// <summary>The renewable resources.</summary>
    internal enum RenewableKind { Solar, Wind, Hydro }

    /// <summary>A fuel tank (diesel or propane), refueled by delivery during an outage.</summary>
    internal sealed unsafe class SimTank : SimPart
    {
        /// <summary>
        /// Capacity and Level are in the fuel units the generators' FuelUse curves use. An Infinite
        /// tank ignores both and never runs short.
        /// </summary>
        public double Capacity;
        public bool Infinite;
        public double Level;
        /// <summary>
        /// RefuelThreshold is a fraction of Capacity, and RefuelDelay is the hours from ordering to
        /// delivery. With capacity 1000, a level under 250 orders a delivery due 24 hours later.
        /// </summary>
        public double RefuelThreshold = 0.25;
        public double RefuelDelay = 24.0;
        public bool Refuel = true;
        /// <summary>
        /// Negative means no delivery is pending. Otherwise it is the elapsed outage hour at which
        /// the delivery arrives.
        /// </summary>
        public double DeliveryDue = -1.0;
        public int OutageDeliveries;
        /// <summary>
        /// Tanks set neither Unreliable nor Operable, so their stretches are never pushed; their
        /// own block holds fuel use, level bins and hours.
        /// </summary>
        public readonly DieselTankStatistics* Stats;

        public SimTank()
        {
            Stats = NewBlock<DieselTankStatistics>();
        }

        public override void BeginOutage(IRandomNumberGenerator rng)
        {
            base.BeginOutage(rng);
            // Every outage begins with a full tank, since the utility refills tanks between
            // outages.
            Level = Capacity;
            DeliveryDue = -1.0;
            OutageDeliveries = 0;
        }

        /// <summary>Draws up to the amount asked for and returns what was drawn.</summary>
        public double Draw(double amount)
        {
            // An infinite tank returns the whole amount and its level never changes.
            if (Infinite) return amount;
            // A partial draw empties the tank: asking for 30 with 20 left returns 20 and leaves 0.
            // The generator then scales its output by 20/30.
            double drawn = Math.Min(amount, Level);
            Level -= drawn;
            return drawn;
        }

        public override void Dispose()
        {
            if (Disposed) return;
            FreeSet(&Stats->used);
            Module1.TidyHandleVector(&Stats->fuel_level.bins);
            Module1.delete(Stats, (ulong)sizeof(DieselTankStatistics));
            base.Dispose();
        }
    }

    /// <summary>A fuel-burning generator.</summary>
    internal sealed unsafe class SimGenerator : SimPart
    {
        public FuelKind Fuel;
        /// <summary>
        /// RatedKw sets both the commitment order and each generator's share of load and overload.
        /// </summary>
        public double RatedKw;
        /// <summary>Fuel use at evenly spaced load fractions from 0 to 1, as the spec gives it: per
        /// hour when idle (fraction 0), per kW of output per hour at the others.</summary>
        public double[] FuelUse = new double[0];
        /// <summary>Efficiency at evenly spaced load fractions from 0 to 1.</summary>
        public double[] Efficiency = new double[0];
        /// <summary>The probability of starting on each attempt, given the earlier ones failed.</summary>
        public double[] StartProbabilities = new double[0];
        /// <summary>
        /// The repair time after every start attempt fails. A null one gives an infinite draw and
        /// blocks the generator for good.
        /// </summary>
        public IDistribution StartFailureRepair;
        /// <summary>
        /// The hours from a successful start to full output. ReadyAt marks when that is reached.
        /// </summary>
        public double StartupTime;
        /// <summary>
        /// The fraction of burned fuel's energy content recovered as heat for thermal loads.
        /// </summary>
        public double RecoverableHeatRate;
        /// <summary>
        /// A generator with no tank never runs short of fuel.
        /// </summary>
        public SimTank Tank;
        public readonly FuelBasedGeneratorStatistics* Stats;

        /// <summary>
        /// These are per-outage state reset by BeginOutage, except RunHours, which keeps growing
        /// across every outage of every run.
        /// </summary>
        public bool Running;
        public double StartBlockedUntil;
        public double ReadyAt;
        public double OutageFuel;
        public double OutageEnergy;
        public int OutageAttempts;
        public int OutageStarts;
        public double RunHours;

        /// <summary>
        /// Generators age only while running, so standby hours never bring them closer to failure.
        /// </summary>
        public override bool FailsWhileRunningOnly { get { return true; } }

        public SimGenerator()
        {
            Stats = NewBlock<FuelBasedGeneratorStatistics>();
            Unreliable = &Stats->generator.unreliable;
            Operable = &Stats->generator.operable;
        }

        public override void BeginOutage(IRandomNumberGenerator rng)
        {
            base.BeginOutage(rng);
            Running = false;
            // A start block left over from an earlier outage is cleared, so every outage starts
            // with each generator startable.
            StartBlockedUntil = 0.0;
            ReadyAt = 0.0;
            OutageFuel = 0.0;
            OutageEnergy = 0.0;
            OutageAttempts = 0;
            OutageStarts = 0;
        }

        /// <summary>A value of a curve given at evenly spaced load fractions, interpolated.</summary>
        public static double Interpolate(double[] curve, double fraction)
        {
            // A null or empty curve reads as zero, and a one-point curve is constant.
            if (curve == null || curve.Length == 0) return 0.0;
            if (curve.Length == 1) return curve[0];
            // The fraction is clamped to [0, 1] and scaled to a position between points. With 5
            // points and fraction 0.6, pos is 2.4, lo is 2 and hi is 3, so the result is curve[2]
            // + 0.4 * (curve[3] - curve[2]).
            double pos = Math.Max(0.0, Math.Min(1.0, fraction)) * (curve.Length - 1);
            int lo = (int)Math.Floor(pos);
            // At fraction 1, lo is the last index and hi is clamped to it, so the result is the
            // last point.
            int hi = Math.Min(lo + 1, curve.Length - 1);
            return curve[lo] + (pos - lo) * (curve[hi] - curve[lo]);
        }

        /// <summary>Fuel used per hour at a load fraction: between the spec's points, the per-hour
        /// amounts they give at their fractions of the rated output.</summary>
        public double FuelPerHour(double fraction)
        {
            int n = FuelUse.Length;
            // With fewer than two points, none gives zero fuel and one gives a constant per-hour
            // amount.
            if (n < 2) return n == 0 ? 0.0 : FuelUse[0];
            double pos = Math.Max(0.0, Math.Min(1.0, fraction)) * (n - 1);
            // lo is kept at or below n - 2 so that lo + 1 stays in range. At fraction 1, pos - lo
            // is then 1 and the result is the last point's amount.
            int lo = Math.Min((int)Math.Floor(pos), n - 2);
            // Point 0 is already per hour, while point i above 0 is per kW per hour and is
            // multiplied by its kW, RatedKw * i / (n - 1). For FuelUse {2, 0.3, 0.25}, RatedKw 100
            // and fraction 0.75: pos 1.5, lo 1, atLo 15, atHi 25, result 20 per hour.
            double atLo = lo == 0 ? FuelUse[0] : FuelUse[lo] * RatedKw * lo / (n - 1);
            double atHi = FuelUse[lo + 1] * RatedKw * (lo + 1) / (n - 1);
            return atLo + (pos - lo) * (atHi - atLo);
        }

        /// <summary>
        /// Tries to start the generator: each attempt succeeds with its probability; when all
        /// fail, the generator is blocked for a repair time drawn from its start-failure repair.
        /// </summary>
        public bool TryStart(double now, IRandomNumberGenerator rng)
        {
            // While blocked after a failed start, calls return false without drawing or counting
            // any attempts.
            if (now < StartBlockedUntil) return false;
            int attempts = 0;
            // With no start probabilities, a single attempt always succeeds.
            bool started = StartProbabilities.Length == 0;
            if (started) attempts = 1;
            // Attempts stop at the first success. With probabilities {0.5, 0.8} and draws 0.7 then
            // 0.3, the second attempt succeeds, counting 2 attempts and one start.
            for (int i = 0; i < StartProbabilities.Length && !started; i++)
            {
                attempts++;
                if (rng.Next() < StartProbabilities[i]) started = true;
            }
            OutageAttempts += attempts;
            if (started)
            {
                OutageStarts++;
                Running = true;
            }
            else
            {
                // Only a fully failed sequence adds to the failed counts, and it adds every
                // attempt it made.
                Stats->failed_attempts += (ulong)attempts;
                Stats->failed_starts++;
                double repair = FailureProcess.Draw(StartFailureRepair, rng);
                // An infinite repair becomes a finite time far beyond any horizon, so the
                // generator stays blocked for the rest of the simulation.
                StartBlockedUntil = now + (double.IsInfinity(repair) ? double.MaxValue / 2.0 : repair);
            }
            return started;
        }

        public override void Dispose()
        {
            if (Disposed) return;
            Module1.DestroyGeneratorStatistics(&Stats->generator);
            FreeSet(&Stats->used_fuel);
            Module1.delete(Stats, (ulong)sizeof(DieselGeneratorStatistics));
            base.Dispose();
        }
    }

    /// <summary>A renewable generator: its rating and its hourly output as a fraction of it.</summary>
    internal sealed unsafe class SimRenewable : SimPart
    {
        public RenewableKind Kind;
        public double RatedKw;
        /// <summary>
        /// An hourly output profile as a fraction of the rating, repeated by hour modulo its
        /// length; an 8760-entry profile covers one year.
        /// </summary>
        public double[] Factor = new double[0];
        public readonly RenewableGeneratorStatistics* Stats;
        public double OutageGenerated;
        public double OutageSpilled;

        public SimRenewable()
        {
            Stats = NewBlock<RenewableGeneratorStatistics>();
            Unreliable = &Stats->generator.unreliable;
            Operable = &Stats->generator.operable;
        }

        /// <summary>The output available at an hour of the year (0 while down).</summary>
        public double Available(long hour)
        {
            // A down renewable or an empty profile yields nothing.
            if (!Up || Factor.Length == 0) return 0.0;
            // Negative factors are clamped to zero, and factors above 1 are not capped. RatedKw 50
            // with a factor of 0.4 gives 20 kW.
            return RatedKw * Math.Max(0.0, Factor[(int)(hour % Factor.Length)]);
        }

        public override void BeginOutage(IRandomNumberGenerator rng)
        {
            base.BeginOutage(rng);
            OutageGenerated = 0.0;
            OutageSpilled = 0.0;
        }

        public override void Dispose()
        {
            if (Disposed) return;
            Module1.DestroyGeneratorStatistics(&Stats->generator);
            FreeSet(&Stats->part_a.generated);
            FreeSet(&Stats->part_b.spilled);
            FreeSet(&Stats->part_c.available);
            Module1.delete(Stats, (ulong)sizeof(RenewableGeneratorStatistics));
            base.Dispose();
        }
    }

    /// <summary>A battery or uninterruptible power supply.</summary>
    internal sealed unsafe class SimBattery : SimPart
    {
        public double CapacityKwh;
        public double MaxChargeKw;
        public double MaxDischargeKw;
        public double ChargeEfficiency = 1.0;
        public double DischargeEfficiency = 1.0;
        /// <summary>
        /// MinSoc and MaxSoc bound the state of charge Soc, all as fractions of CapacityKwh. Each
        /// outage starts at MaxSoc.
        /// </summary>
        public double MinSoc;
        public double MaxSoc = 1.0;
        public double Soc;
        public readonly BatteryStatistics* Stats;

        public SimBattery()
        {
            Stats = NewBlock<BatteryStatistics>();
            Unreliable = &Stats->unreliable;
            Operable = &Stats->operable;
        }

        public override void BeginOutage(IRandomNumberGenerator rng)
        {
            base.BeginOutage(rng);
            Soc = MaxSoc;
        }

        /// <summary>The power it can deliver for dt hours.</summary>
        public double DischargeAvailable(double dt)
        {
            // Zero capacity or a non-positive step yields nothing, which also keeps the division
            // below from dividing by zero.
            if (!Up || CapacityKwh <= 0.0 || dt <= 0.0) return 0.0;
            // Usable energy is the charge above MinSoc times the discharge efficiency. Capacity
            // 100 kWh, Soc 0.8, MinSoc 0.2 and efficiency 0.9 give 54 kWh, so at most 54 kW over a
            // 1-hour step, before the MaxDischargeKw cap.
            double energy = Math.Max(0.0, (Soc - MinSoc) * CapacityKwh) * DischargeEfficiency;
            return Math.Min(MaxDischargeKw, energy / dt);
        }

        /// <summary>The power it can take in for dt hours.</summary>
        public double ChargeAvailable(double dt)
        {
            if (!Up || CapacityKwh <= 0.0 || dt <= 0.0 || ChargeEfficiency <= 0.0) return 0.0;
            // Room below MaxSoc is grossed up by the charge efficiency, because only that share of
            // the input is stored. Capacity 100, Soc 0.5 and efficiency 0.8 accept 62.5 kWh of
            // input.
            double room = Math.Max(0.0, (MaxSoc - Soc) * CapacityKwh) / ChargeEfficiency;
            return Math.Min(MaxChargeKw, room / dt);
        }

        public void Discharge(double kw, double dt)
        {
            if (kw <= 0.0) return;
            // Delivering kw for dt draws more from storage when efficiency is below 1, with
            // efficiency floored at 1e-9. Callers pass at most DischargeAvailable, which keeps Soc
            // at or above MinSoc, and that is zero when capacity is zero, so kw is then 0 and the
            // division is never reached.
            double drawn = kw * dt / Math.Max(DischargeEfficiency, 1e-9);
            Soc -= drawn / CapacityKwh;
            Module1.Push(&Stats->discharge_rate, kw);
            Module1.Push(&Stats->discharge_energy_out, kw * dt);
            Module1.Push(&Stats->discharge_energy_drawn, drawn);
        }

        public void Charge(double kw, double dt)
        {
            if (kw <= 0.0) return;
            // Only ChargeEfficiency of the input is stored. Callers pass at most ChargeAvailable,
            // which keeps Soc at or below MaxSoc.
            double stored = kw * dt * ChargeEfficiency;
            Soc += stored / CapacityKwh;
            Module1.Push(&Stats->charge_rate, kw);
            Module1.Push(&Stats->charge_energy_in, kw * dt);
            Module1.Push(&Stats->charge_energy_stored, stored);
        }

        public override void Dispose()
        {
            if (Disposed) return;
            FreeUnreliable(&Stats->unreliable);
            FreeOperable(&Stats->operable);
            FreeSet(&Stats->state_of_charge);
            FreeSet(&Stats->charge_rate);
            FreeSet(&Stats->discharge_rate);
            Module1.TidyHandleVector(&Stats->soc_hist.table);
            Module1.delete(Stats, (ulong)sizeof(BatteryStatistics));
            base.Dispose();
        }
    }

    /// <summary>A load section: its hourly demand and its load tier.</summary>
    internal sealed unsafe class SimLoad : SimPart
    {
        /// <summary>
        /// An hourly demand profile in kW, read like the renewable profile by hour modulo its
        /// length.
        /// </summary>
        public double[] Kw = new double[0];
        /// <summary>
        /// Higher tier values are shed first. Negative tiers are clamped to 0 wherever a tier
        /// becomes a statistics key.
        /// </summary>
        public int Tier;
        public readonly LoadedStatistics* Stats;
        /// <summary>
        /// Energy served and not served in the current outage, in kWh, both in total and from the
        /// end of the microgrid's start-up.
        /// </summary>
        public double OutageServed;
        public double OutageNotServed;
        public double OutagePostStartupServed;
        public double OutagePostStartupNotServed;
        /// <summary>Whether the load was fully served, step by step, in the current outage.</summary>
        public readonly List<bool> ServedSteps = new List<bool>();

        public SimLoad()
        {
            Stats = NewBlock<LoadedStatistics>();
        }

        public double Demand(long hour)
        {
            // An empty profile gives zero demand, and negative entries are clamped to zero.
            if (Kw.Length == 0) return 0.0;
            return Math.Max(0.0, Kw[(int)(hour % Kw.Length)]);
        }

        public override void BeginOutage(IRandomNumberGenerator rng)
        {
            base.BeginOutage(rng);
            OutageServed = OutageNotServed = OutagePostStartupServed = OutagePostStartupNotServed = 0.0;
            // Cleared each outage, so EvaluateMissions, which runs after every grid of an outage,
            // reads only that outage's steps.
            ServedSteps.Clear();
        }

        public override void Dispose()
        {
            if (Disposed) return;
            SimSite.FreeLoaded(Stats);
            Module1.delete(Stats, (ulong)sizeof(LoadedStatistics));
            base.Dispose();
        }
    }

    /// <summary>A thermal load, served by the heat the generators of its microgrid recover.</summary>
    internal sealed unsafe class SimThermalLoad : SimPart
    {
        public double[] Kw = new double[0];
        /// <summary>
        /// The holder points at this part's statistics block. Both blocks are zeroed on allocation
        /// and deleted in Dispose.
        /// </summary>
        public readonly ThermalLoadHolder* Holder;
        public readonly ThermalLoadStatistics* Stats;

        public SimThermalLoad()
        {
            Stats = NewBlock<ThermalLoadStatistics>();
            Holder = NewBlock<ThermalLoadHolder>();
            Holder->stats = Stats;
        }

        public double Demand(long hour)
        {
            if (Kw.Length == 0) return 0.0;
            return Math.Max(0.0, Kw[(int)(hour % Kw.Length)]);
        }

        public override void Dispose()
        {
            if (Disposed) return;
            FreeSet(&Stats->spilled);
            FreeSet(&Stats->heat_rate);
            Module1.delete(Stats, (ulong)sizeof(ThermalLoadStatistics));
            Module1.delete(Holder, (ulong)sizeof(ThermalLoadHolder));
            base.Dispose();
        }
    }

    /// <summary>
    /// A part of a microgrid's network (bus, line, switch, transformer, inverter or path): it
    /// fails and is repaired by its failure modes; the power it carries is its share of the
    /// microgrid's load.
    /// </summary>
    internal sealed unsafe class SimNetworkPart : SimPart
    {
        public double CapacityKw;
        public readonly NetworkPartStatistics* Stats;

        public SimNetworkPart()
        {
            // Network parts are not used in dispatch. They take part only through their failure
            // modes and up and running stretches.
            Stats = NewBlock<NetworkPartStatistics>();
            Unreliable = &Stats->unreliable;
            Operable = &Stats->operable;
        }

        public override void Dispose()
        {
            if (Disposed) return;
            FreeUnreliable(&Stats->unreliable);
            FreeOperable(&Stats->operable);
            FreeSet(&Stats->capacity.overload);
            FreeSet(&Stats->capacity.overload_period);
            FreeSet(&Stats->capacity.inter_overload);
            Module1.TidyEntryVector(&Stats->capacity.overload_hist.table);
            FreeSet(&Stats->path.flow.power_off);
            FreeSet(&Stats->voltage.voltage);
            FreeSet(&Stats->voltage.voltage_dev);
            Module1.delete(Stats, (ulong)sizeof(NetworkPartStatistics));
            base.Dispose();
        }
    }

    /// <summary>
    /// A mission (or mission function) of the site: up while the load sections it needs are
    /// served, as its expression over them says. It gathers its availability over the outages,
    /// the lengths of its own outages, and those lengths by the length of the utility outage they
    /// fell in (its drop data, by whole hours).
    /// </summary>
    internal sealed class SimMission
    {
        public object Source;
        /// <summary>Whether the mission is up, given whether each load section is served.</summary>
        public Func<Func<object, bool>, bool> IsUp;
        /// <summary>
        /// Time and UpTime sum every outage hour and the up ones among them. The PostStartup pair
        /// counts only hours from the mission's first up hour in each outage.
        /// </summary>
        public double UpTime;
        public double Time;
        public double PostStartupUpTime;
        public double PostStartupTime;
        /// <summary>
        /// Drops holds the length of each stretch the mission was down. DropsByOutage files the
        /// same lengths under the utility outage's duration rounded up to whole hours.
        /// </summary>
        public readonly List<double> Drops = new List<double>();
        public readonly SortedDictionary<double, List<double>> DropsByOutage = new SortedDictionary<double, List<double>>();
    }

    /// <summary>A microgrid: its parts and how its controller dispatches them.</summary>
    internal sealed unsafe class SimGrid : IDisposable
    {
        public object Source;
        public readonly List<SimLoad> Loads = new List<SimLoad>();
        public readonly List<SimThermalLoad> ThermalLoads = new List<SimThermalLoad>();
        public readonly List<SimGenerator> Generators = new List<SimGenerator>();
        public readonly List<SimRenewable> Renewables = new List<SimRenewable>();
        public readonly List<SimBattery> Batteries = new List<SimBattery>();
        public readonly List<SimTank> Tanks = new List<SimTank>();
        public readonly List<SimNetworkPart> NetworkParts = new List<SimNetworkPart>();
        /// <summary>The reserve the controller keeps on line, as a fraction of the load.</summary>
        public double SpinningReserveTarget = 0.1;
        /// <summary>
        /// The grid's native statistics, zeroed on allocation. Its resourced block holds this
        /// grid's own fuel, energy, penetration and tier totals.
        /// </summary>
        public readonly GridStatistics* Stats;
        private bool _disposed;

        public SimGrid()
        {
            Stats = (GridStatistics*)Module1.@new((ulong)sizeof(GridStatistics));
            *Stats = default(GridStatistics);
        }

        /// <summary>
        /// Parts are yielded in a fixed order, loads first and network parts last. BeginOutage and
        /// AdvanceFailures follow this order, so the random draws do too, and reordering the lists
        /// changes which run a seed replays.
        /// </summary>
        public IEnumerable<SimPart> AllParts()
        {
            foreach (SimPart p in Loads) yield return p;
            foreach (SimPart p in ThermalLoads) yield return p;
            foreach (SimPart p in Generators) yield return p;
            foreach (SimPart p in Renewables) yield return p;
            foreach (SimPart p in Batteries) yield return p;
            foreach (SimPart p in Tanks) yield return p;
            foreach (SimPart p in NetworkParts) yield return p;
        }

        /// <summary>
        /// Frees only the grid's own statistics. SimSite.Dispose disposes the grid's parts before
        /// calling this.
        /// </summary>
        public void Dispose()
        {
            if (_disposed) return;
            _disposed = true;
            SimSite.FreeSiteStatistics(&Stats->resourced);
            Module1.DestroyStatisticsAccumulator(&Stats->fossil_off_time.acc);
            Module1.DestroyStatisticsAccumulator(&Stats->startup_time.acc);
            Module1.DestroyStatisticsAccumulator(&Stats->spinning_reserve.acc);
            Module1.DestroyStatisticsAccumulator(&Stats->time_steps.acc);
            Module1.TidyHandleVector(&Stats->spin_hist.table);
            Module1.delete(Stats, (ulong)sizeof(GridStatistics));
        }
    }

    /// <summary>
    /// The site: its microgrids and its power utility, with the site-wide statistics (the native
    /// site block the solution's site handle shares).
    /// </summary>
    internal sealed unsafe class SimSite : IDisposable
    {
        public object Source;
        public readonly List<SimGrid> Grids = new List<SimGrid>();
        /// <summary>
        /// The utility's failure modes compete: the first to fail starts an outage, and its repair
        /// distribution sets the outage's length.
        /// </summary>
        public readonly List<FailureProcess> UtilityFailures = new List<FailureProcess>();
        public readonly List<SimMission> Missions = new List<SimMission>();
        /// <summary>
        /// The site block handed out through the solution. It points at Stats and carries the tier
        /// range that Run computes.
        /// </summary>
        public readonly Site* Native;
        public readonly SiteStatistics* Stats;
        public readonly UnreliableStatistics* UtilityStats;
        public readonly RefuelerStatistics* DieselRefueler;
        public readonly RefuelerStatistics* PropaneRefueler;
        public readonly ThermalLoadStatistics* ThermalStats;
        /// <summary>
        /// Energy contents multiply fuel amounts into fuel energy. Efficiencies divide by that
        /// energy, and recovered heat is a share of it.
        /// </summary>
        public double DieselEnergyContent = 40.7;
        public double PropaneEnergyContent = 26.8;
        public double NaturalGasEnergyContent = 293.07;
        private bool _disposed;

        public SimSite()
        {
            Stats = (SiteStatistics*)Module1.@new((ulong)sizeof(SiteStatistics));
            *Stats = default(SiteStatistics);
            Native = (Site*)Module1.@new((ulong)sizeof(Site));
            Native->stats = Stats;
            // The tier range stays zero until Run sets it.
            Native->min_non_zero = 0UL;
            Native->max = 0UL;
            UtilityStats = (UnreliableStatistics*)Module1.@new((ulong)sizeof(UnreliableStatistics));
            *UtilityStats = default(UnreliableStatistics);
            DieselRefueler = (RefuelerStatistics*)Module1.@new((ulong)sizeof(RefuelerStatistics));
            *DieselRefueler = default(RefuelerStatistics);
            PropaneRefueler = (RefuelerStatistics*)Module1.@new((ulong)sizeof(RefuelerStatistics));
            *PropaneRefueler = default(RefuelerStatistics);
            ThermalStats = (ThermalLoadStatistics*)Module1.@new((ulong)sizeof(ThermalLoadStatistics));
            *ThermalStats = default(ThermalLoadStatistics);
        }

        /// <summary>
        /// Frees the per-tier statistics vectors of a load block but not the block itself.
        /// </summary>
        internal static void FreeLoaded(LoadedStatistics* l)
        {
            Module1.TidyFullStatisticsVector(&l->served);
            Module1.TidyFullStatisticsVector(&l->not_served);
            Module1.TidyFullStatisticsVector(&l->post_startup_served);
            Module1.TidyFullStatisticsVector(&l->post_startup_not_served);
            Module1.TidyFullStatisticsVector(&l->outages_only_not_served);
        }

        /// <summary>
        /// Frees the accumulators and histogram inside a site statistics block. The block's memory
        /// is deleted by whoever owns it.
        /// </summary>
        internal static void FreeSiteStatistics(SiteStatistics* s)
        {
            FreeLoaded(&s->loaded);
            PRM.Utility.StatisticsSet*[] sets =
            {
                &s->diesel_fuel_used, &s->ng_fuel_used, &s->diesel_energy_generated, &s->ng_energy_generated,
                &s->propane_fuel_used, &s->propane_energy_generated, &s->solar_gen, &s->solar_spilled,
                &s->wind_gen, &s->wind_spilled, &s->hydro_gen, &s->hydro_spilled, &s->pen, &s->wind_pen, &s->solar_pen
            };
            foreach (PRM.Utility.StatisticsSet* set in sets) Module1.DestroyStatisticsAccumulator(&set->acc);
            Module1.TidyHandleVector(&s->pen_hist.table);
        }

        private static void FreeRefueler(RefuelerStatistics* r)
        {
            Module1.DestroyStatisticsAccumulator(&r->delivery.acc);
            Module1.DestroyStatisticsAccumulator(&r->outage_delivery.acc);
            Module1.DestroyStatisticsAccumulator(&r->outage_deliveries.acc);
        }

        /// <summary>
        /// Parts go first, then each grid's statistics, then the site's own blocks. _disposed makes
        /// a second call do nothing.
        /// </summary>
        public void Dispose()
        {
            if (_disposed) return;
            _disposed = true;
            foreach (SimGrid g in Grids)
            {
                foreach (SimPart p in g.AllParts()) p.Dispose();
                g.Dispose();
            }
            Grids.Clear();
            foreach (FailureProcess f in UtilityFailures) f.Dispose();
            UtilityFailures.Clear();
            FreeSiteStatistics(Stats);
            Module1.delete(Stats, (ulong)sizeof(SiteStatistics));
            Module1.delete(Native, (ulong)sizeof(Site));
            Module1.DestroyStatisticsAccumulator(&UtilityStats->outage.acc);
            Module1.DestroyStatisticsAccumulator(&UtilityStats->operational.acc);
            Module1.delete(UtilityStats, (ulong)sizeof(UnreliableStatistics));
            FreeRefueler(DieselRefueler);
            Module1.delete(DieselRefueler, (ulong)sizeof(RefuelerStatistics));
            FreeRefueler(PropaneRefueler);
            Module1.delete(PropaneRefueler, (ulong)sizeof(RefuelerStatistics));
            Module1.DestroyStatisticsAccumulator(&ThermalStats->spilled.acc);
            Module1.DestroyStatisticsAccumulator(&ThermalStats->heat_rate.acc);
            Module1.delete(ThermalStats, (ulong)sizeof(ThermalLoadStatistics));
        }
    }

    /// <summary>
    /// The engine: the random source and the settings of the runs, and the simulation itself.
    /// </summary>
    internal sealed unsafe class SimEngine
    {
        public readonly EngineRandom Random;
        /// <summary>
        /// The horizon is 8760 hours per year. Negative values give a zero horizon, so the run
        /// simulates nothing.
        /// </summary>
        public double Years = 1.0;
        /// <summary>
        /// When false, parts never fail during outages, but the utility still fails and starts
        /// outages.
        /// </summary>
        public bool UseReliability = true;
        /// <summary>
        /// Counts Run calls. Each run continues the same random sequence rather than restarting it.
        /// </summary>
        public int Runs;

        /// <summary>Raised as simulated time advances (hours simulated, hours to simulate).</summary>
        public Action<double, double> Advanced;

        public SimEngine(uint seed)
        {
            // A zero seed takes the current clock ticks, so those runs differ each time. Any other
            // seed is widened and replays the same runs.
            ulong s = seed != 0u ? seed : (ulong)DateTime.UtcNow.Ticks;
            Random = new EngineRandom(s);
        }

        /// <summary>
        /// Fuel, energy, rated energy and battery energy sums for one run, kept per grid and for
        /// the whole site, from which the efficiency and utilization ratios are computed.
        /// </summary>
        private sealed class Totals
        {
            public double DieselFuel, DieselEnergy, NgFuel, NgEnergy, PropaneFuel, PropaneEnergy;
            public double DieselRated, NgRated, PropaneRated;
            public double BatteryIn, BatteryStored, BatteryDrawn, BatteryOut;
        }

        /// <summary>
        /// Simulates the site and returns its solution (a native block the caller frees with
        /// Module1.FreeSolution).
        /// </summary>
        public hispeed_solution_t* Run(SimSite site)
        {
            Runs++;
            IRandomNumberGenerator rng = Random;
            // Two years give a horizon of 17520 hours.
            double horizon = Math.Max(0.0, Years) * 8760.0;
            Totals site_t = new Totals();
            Dictionary<SimGrid, Totals> gridTotals = new Dictionary<SimGrid, Totals>();
            // The Totals start at zero every run, but the native statistics blocks keep
            // accumulating across runs.
            foreach (SimGrid g in site.Grids) gridTotals[g] = new Totals();

            // The lowest non-zero and the highest load tier of the site.
            ulong minTier = 0UL, maxTier = 0UL;
            // Tier 0 is left out of the minimum. Loads with tiers 0, 3, 2 and 5 give min_non_zero
            // 2 and max 5.
            foreach (SimGrid g in site.Grids)
                foreach (SimLoad l in g.Loads)
                {
                    ulong tier = (ulong)Math.Max(0, l.Tier);
                    if (tier != 0UL && (minTier == 0UL || tier < minTier)) minTier = tier;
                    if (tier > maxTier) maxTier = tier;
                }
            site.Native->min_non_zero = minTier;
            site.Native->max = maxTier;

            // t is the current hour, and lastUp is when the utility last came back, the start of
            // its current up stretch.
            double t = 0.0;
            double lastUp = 0.0;
            double nextReport = 0.0;
            // Each pass is one up stretch of the utility followed by one outage.
            while (t < horizon)
            {
                // Time to the next utility failure: the first of its modes to fail.
                FailureProcess cause = null;
                double ttf = double.PositiveInfinity;
                // Every mode draws a fresh time to failure on each pass. The earliest one wins and
                // becomes the outage's cause.
                foreach (FailureProcess f in site.UtilityFailures)
                {
                    double d = FailureProcess.Draw(f.TimeToFailure, rng);
                    if (d < ttf) { ttf = d; cause = f; }
                }
                // The run ends when there are no modes, every draw is infinite, or the next
                // failure falls at or beyond the horizon. The last up stretch is then closed at
                // the horizon.
                if (cause == null || t + ttf >= horizon)
                {
                    Module1.Push(&site.UtilityStats->operational, horizon - lastUp);
                    break;
                }
                t += ttf;
                Module1.Push(&site.UtilityStats->operational, t - lastUp);
                // The outage lasts for the cause's repair draw, cut at the horizon, and an
                // infinite repair lasts to the horizon. With a horizon of 8760, a failure at hour
                // 8750 and a repair of 20, the duration is 10.
                double duration = FailureProcess.Draw(cause.TimeToRepair, rng);
                if (double.IsInfinity(duration)) duration = horizon - t;
                duration = Math.Min(duration, horizon - t);
                site.UtilityStats->failures++;
                Module1.Push(&site.UtilityStats->outage, duration);
                Module1.Push(cause.Attribution, duration);
                Module1.Push(&site.Stats->outages.gen.durations, duration);

                // Parts are simulated only during outages; nothing runs between them.
                SimulateOutage(site, t, duration, rng, site_t, gridTotals);

                t += duration;
                lastUp = t;
                // Progress is reported about every hundredth of the horizon, checked only at the
                // end of each outage, and once more at the finish.
                if (Advanced != null && t >= nextReport)
                {
                    Advanced(t, horizon);
                    nextReport = t + horizon / 100.0;
                }
            }
            if (Advanced != null) Advanced(horizon, horizon);

            // Per-grid ratios are written once per run, replacing those of earlier runs.
            foreach (SimGrid g in site.Grids) FinishGrid(site, g, gridTotals[g]);

            hispeed_solution_t* solution = (hispeed_solution_t*)Module1.@new((ulong)sizeof(hispeed_solution_t));
            *solution = default(hispeed_solution_t);
            // The solution refers to the site's native block rather than holding a copy, together
            // with a shared block from Module1 tied to the site.
            solution->microgrid_solutions._Ptr = (long)site.Native;
            solution->microgrid_solutions._Rep = Module1.NewSharedBlock(site);
            // Efficiency is energy out over fuel energy in, and -1 marks that no fuel was burned.
            solution->diesel_eff = Ratio(site_t.DieselEnergy, site_t.DieselFuel * site.DieselEnergyContent, -1.0);
            solution->ng_eff = Ratio(site_t.NgEnergy, site_t.NgFuel * site.NaturalGasEnergyContent, -1.0);
            // Utilization is energy over rated energy across running hours. A 100 kW unit running
            // 10 hours and giving 600 kWh has 0.6.
            solution->diesel_util = Ratio(site_t.DieselEnergy, site_t.DieselRated, -1.0);
            solution->ng_util = Ratio(site_t.NgEnergy, site_t.NgRated, -1.0);
            solution->bat_charge_eff = Ratio(site_t.BatteryStored, site_t.BatteryIn, -1.0);
            solution->bat_disch_eff = Ratio(site_t.BatteryOut, site_t.BatteryDrawn, -1.0);
            solution->sim_time = horizon;
            return solution;
        }

        /// <summary>
        /// Gives none when whole is zero or negative, so empty totals read as -1 rather than NaN or
        /// infinity.
        /// </summary>
        private static double Ratio(double part, double whole, double none)
        {
            return whole > 0.0 ? part / whole : none;
        }

        private void FinishGrid(SimSite site, SimGrid g, Totals tot)
        {
            GridStatistics* s = g.Stats;
            s->diesel_eff = Ratio(tot.DieselEnergy, tot.DieselFuel * site.DieselEnergyContent, -1.0);
            s->ng_eff = Ratio(tot.NgEnergy, tot.NgFuel * site.NaturalGasEnergyContent, -1.0);
            s->propane_eff = Ratio(tot.PropaneEnergy, tot.PropaneFuel * site.PropaneEnergyContent, -1.0);
            s->diesel_util = Ratio(tot.DieselEnergy, tot.DieselRated, -1.0);
            s->ng_util = Ratio(tot.NgEnergy, tot.NgRated, -1.0);
            s->propane_util = Ratio(tot.PropaneEnergy, tot.PropaneRated, -1.0);
            s->bat_charge_eff = Ratio(tot.BatteryStored, tot.BatteryIn, -1.0);
            s->bat_disch_eff = Ratio(tot.BatteryOut, tot.BatteryDrawn, -1.0);
        }

        /// <summary>Simulates one utility outage, hour by hour, in every microgrid.</summary>
        private void SimulateOutage(SimSite site, double start, double duration, IRandomNumberGenerator rng,
                                    Totals siteTotals, Dictionary<SimGrid, Totals> gridTotals)
        {
            // Site sums for this outage, built from each grid's sums once that grid's steps are
            // done.
            double siteDiesel = 0, siteNg = 0, sitePropane = 0, siteDieselE = 0, siteNgE = 0, sitePropaneE = 0;
            double siteSolar = 0, siteWind = 0, siteHydro = 0, siteSolarSp = 0, siteWindSp = 0, siteHydroSp = 0;
            // Energy per tier for this outage, keyed by tier clamped at zero.
            Dictionary<ulong, double> siteServed = new Dictionary<ulong, double>();
            Dictionary<ulong, double> siteNotServed = new Dictionary<ulong, double>();
            Dictionary<ulong, double> sitePsServed = new Dictionary<ulong, double>();
            Dictionary<ulong, double> sitePsNotServed = new Dictionary<ulong, double>();
            ulong steps = 0UL, postStartupSteps = 0UL;
            double thermalServed = 0, thermalNotServed = 0, thermalSpilled = 0, thermalDemand = 0;
            int dieselDeliveries = 0, propaneDeliveries = 0;
            // Set once any tank of that fuel runs dry in any step, so the outage counts once as
            // failing demand.
            bool dieselShort = false, propaneShort = false;

            // Grids are simulated one after another over the whole outage, and no power passes
            // between them.
            foreach (SimGrid g in site.Grids)
            {
                Totals tot = gridTotals[g];
                foreach (SimPart p in g.AllParts()) p.BeginOutage(rng);

                // fossilOff counts hours with no fossil output. startup is the elapsed hour
                // start-up ended, or -1 until then. overloadRun is the length of the current
                // overload run, and lastOverloadEnd is when the last run ended, or -1 if none has.
                double fossilOff = 0.0, startup = -1.0, overloadRun = 0.0, lastOverloadEnd = -1.0;
                double gDiesel = 0, gNg = 0, gPropane = 0, gDieselE = 0, gNgE = 0, gPropaneE = 0;
                double gSolar = 0, gWind = 0, gHydro = 0, gSolarSp = 0, gWindSp = 0, gHydroSp = 0;
                Dictionary<ulong, double> served = new Dictionary<ulong, double>();
                Dictionary<ulong, double> notServed = new Dictionary<ulong, double>();
                Dictionary<ulong, double> psServed = new Dictionary<ulong, double>();
                Dictionary<ulong, double> psNotServed = new Dictionary<ulong, double>();
                ulong gSteps = 0UL;
                int dispatchChanges = 0;
                List<double> overloadRuns = new List<double>();

                // The generators in order of commitment (largest first) and the loads in order of
                // shedding (least important first).
                List<SimGenerator> order = new List<SimGenerator>(g.Generators);
                // Largest rating first. List.Sort is unstable, so equal ratings may be committed
                // in either order.
                order.Sort((x, y) => y.RatedKw.CompareTo(x.RatedKw));
                List<SimLoad> byTier = new List<SimLoad>(g.Loads);
                // Highest tier value first, so shedding starts with the least important loads.
                byTier.Sort((x, y) => y.Tier.CompareTo(x.Tier));
                Dictionary<SimLoad, double> notServedKw = new Dictionary<SimLoad, double>();

                double elapsed = 0.0;
                // The tolerance keeps rounding leftovers from adding a tiny extra step. A 2.5-hour
                // outage runs steps of 1, 1 and 0.5.
                while (elapsed < duration - 1e-9)
                {
                    double dt = Math.Min(1.0, duration - elapsed);
                    double now = start + elapsed;
                    // Profiles are indexed by hour of the year, counted from the start of the
                    // simulation, so hour 9000.7 reads index 240.
                    long hour = (long)Math.Floor(now) % 8760L;
                    gSteps++;

                    // Demand, by load.
                    double demand = 0.0;
                    // Down loads add no demand here but are counted as wholly unserved further on.
                    foreach (SimLoad l in g.Loads) demand += l.Up ? l.Demand(hour) : 0.0;

                    // Renewables first.
                    double solarAv = 0, windAv = 0, hydroAv = 0;
                    foreach (SimRenewable r in g.Renewables)
                    {
                        double a = r.Available(hour);
                        if (r.Kind == RenewableKind.Solar) solarAv += a;
                        else if (r.Kind == RenewableKind.Wind) windAv += a;
                        else hydroAv += a;
                    }
                    double renewAv = solarAv + windAv + hydroAv;
                    // Renewables serve first. What they can't cover is remaining, and what they
                    // produce beyond demand is excess.
                    double renewUsed = Math.Min(renewAv, demand);
                    double remaining = demand - renewUsed;
                    double excess = renewAv - renewUsed;

                    // Batteries take the excess and cover what is left.
                    foreach (SimBattery b in g.Batteries)
                    {
                        // Batteries charge in list order from the excess only, each up to what it
                        // can take this step.
                        if (excess > 0.0)
                        {
                            double c = Math.Min(excess, b.ChargeAvailable(dt));
                            b.Charge(c, dt);
                            tot.BatteryIn += c * dt; siteTotals.BatteryIn += c * dt;
                            tot.BatteryStored += c * dt * b.ChargeEfficiency; siteTotals.BatteryStored += c * dt * b.ChargeEfficiency;
                            excess -= c;
                        }
                    }
                    // Measured after charging, so energy stored earlier in this step can be
                    // discharged in it.
                    double batteryAvailable = 0.0;
                    foreach (SimBattery b in g.Batteries) batteryAvailable += b.DischargeAvailable(dt);

                    // Fuel-burning generators: commit enough capacity for the remaining load and
                    // the spinning reserve.
                    double need = remaining;
                    // The target is the remaining load plus spinning reserve, less battery
                    // capacity. Need 100 with reserve 0.1 and battery 30 gives 80. With 120 kW of
                    // batteries the target is negative and no generator starts.
                    double target = need > 0.0 ? need * (1.0 + g.SpinningReserveTarget) - batteryAvailable : 0.0;
                    double online = 0.0;
                    foreach (SimGenerator gen in g.Generators)
                    {
                        // Running generators that have failed or whose finite tank is empty stop
                        // before commitment. Only those still running count as online.
                        if (gen.Running && (!gen.Up || (gen.Tank != null && !gen.Tank.Infinite && gen.Tank.Level <= 0.0)))
                        {
                            gen.Running = false;
                            dispatchChanges++;
                        }
                        if (gen.Running) online += gen.RatedKw;
                    }
                    // Generators are committed in size order until online reaches the target. A
                    // generator that fails to start is skipped and the next one is tried.
                    foreach (SimGenerator gen in order)
                    {
                        if (online >= target) break;
                        if (gen.Running || !gen.Up) continue;
                        if (gen.Tank != null && !gen.Tank.Infinite && gen.Tank.Level <= 0.0) continue;
                        if (gen.TryStart(now, rng))
                        {
                            online += gen.RatedKw;
                            dispatchChanges++;
                            // A new start counts as online at once, though it delivers full output
                            // only from ReadyAt.
                            gen.ReadyAt = now + gen.StartupTime;
                        }
                    }
                    // Generators no longer needed stop.
                    if (need <= 0.0)
                        foreach (SimGenerator gen in g.Generators)
                            if (gen.Running) { gen.Running = false; dispatchChanges++; online = 0.0; }

                    double fossilOut = 0.0;
                    // All running generators run at the same load fraction, need over online
                    // capacity, capped at 1. Need 150 with 200 kW online gives 0.75 each.
                    double fraction = online > 0.0 ? Math.Min(1.0, need / online) : 0.0;
                    foreach (SimGenerator gen in g.Generators)
                    {
                        if (!gen.Running) continue;
                        // A generator still starting up delivers only over the rest of the step.
                        double ready = gen.ReadyAt > now ? Math.Max(0.0, 1.0 - (gen.ReadyAt - now) / dt) : 1.0;
                        double outKw = gen.RatedKw * fraction * ready;
                        double fuel = gen.FuelPerHour(fraction) * dt;
                        double got = gen.Tank != null ? gen.Tank.Draw(fuel) : fuel;
                        // Short fuel scales output by what was drawn: needing 10 but getting 4
                        // gives 40% of the planned output.
                        if (fuel > 0.0 && got < fuel) outKw *= got / fuel;
                        double energy = outKw * dt;
                        fossilOut += outKw;
                        gen.OutageFuel += got;
                        gen.OutageEnergy += energy;
                        gen.RunHours += dt;
                        // These are sampled once per running step, not weighted by its length.
                        Module1.Push(&gen.Stats->generator.utilization, gen.RatedKw > 0.0 ? outKw / gen.RatedKw : 0.0);
                        Module1.Push(&gen.Stats->generator.efficiency, SimGenerator.Interpolate(gen.Efficiency, fraction));
                        // Rated energy counts every running step, including start-up and
                        // short-fuel steps, so such steps lower utilization.
                        double rated = gen.RatedKw * dt;
                        switch (gen.Fuel)
                        {
                            case FuelKind.Diesel: gDiesel += got; gDieselE += energy; tot.DieselRated += rated; siteTotals.DieselRated += rated; break;
                            case FuelKind.NaturalGas: gNg += got; gNgE += energy; tot.NgRated += rated; siteTotals.NgRated += rated; break;
                            default: gPropane += got; gPropaneE += energy; tot.PropaneRated += rated; siteTotals.PropaneRated += rated; break;
                        }
                        // Recovered heat of this generator, for the thermal loads.
                        double heat = got * EnergyContent(site, gen.Fuel) * gen.RecoverableHeatRate;
                        thermalSpilled += heat;
                    }
                    if (fossilOut <= 0.0) fossilOff += dt;

                    // Whatever the generators could not cover comes from the batteries.
                    double shortfall = Math.Max(0.0, need - fossilOut);
                    foreach (SimBattery b in g.Batteries)
                    {
                        if (shortfall <= 0.0) break;
                        double d = Math.Min(shortfall, b.DischargeAvailable(dt));
                        // The same formula Discharge uses, repeated here to total the energy
                        // drawn.
                        double drawn = d * dt / Math.Max(b.DischargeEfficiency, 1e-9);
                        b.Discharge(d, dt);
                        tot.BatteryOut += d * dt; siteTotals.BatteryOut += d * dt;
                        tot.BatteryDrawn += drawn; siteTotals.BatteryDrawn += drawn;
                        shortfall -= d;
                    }

                    // Spilled renewable energy, shared by the generators that produced it.
                    foreach (SimRenewable r in g.Renewables)
                    {
                        double a = r.Available(hour);
                        // Each renewable takes its share of the energy used and spilled by its
                        // part of what was available. With 30 of 50 kW available, 40 kW used and
                        // 10 kW of excess left after charging, it gets 24 kWh generated and 6 kWh
                        // spilled over a 1-hour step.
                        double share = renewAv > 0.0 ? a / renewAv : 0.0;
                        double gen = renewUsed * share * dt;
                        double spill = excess * share * dt;
                        r.OutageGenerated += gen;
                        r.OutageSpilled += spill;
                        Module1.Push(&r.Stats->part_c.available, a * dt);
                        // Utilization is generated power over rating.
                        Module1.Push(&r.Stats->generator.utilization, r.RatedKw > 0.0 ? (gen / dt) / r.RatedKw : 0.0);
                        switch (r.Kind)
                        {
                            case RenewableKind.Solar: gSolar += gen; gSolarSp += spill; break;
                            case RenewableKind.Wind: gWind += gen; gWindSp += spill; break;
                            default: gHydro += gen; gHydroSp += spill; break;
                        }
                    }

                    // Shed the least important loads first (the highest tier values; lower values
                    // are more important).
                    double unserved = shortfall;
                    notServedKw.Clear();
                    foreach (SimLoad l in byTier)
                    {
                        double d = l.Up ? l.Demand(hour) : 0.0;
                        // What is left of the shortfall is taken from each load in shedding order.
                        // A shortfall of 70, with a tier-3 load of 50 and a tier-1 load of 40,
                        // sheds all 50 and then 20.
                        double shed = Math.Min(d, unserved);
                        unserved -= shed;
                        // A down load is wholly unserved, added to a shed amount that was computed
                        // from its zero demand.
                        notServedKw[l] = shed + (l.Up ? 0.0 : l.Demand(hour));
                    }
                    bool allServed = shortfall <= 1e-9;
                    // Start-up ends once all load is served or the generators that run are all up
                    // to speed (an undersized set never serves all of it).
                    bool started = fossilOut > 0.0;
                    // A running generator that hasn't yet reached ReadyAt keeps start-up open.
                    foreach (SimGenerator gen in g.Generators) if (gen.Running && gen.ReadyAt > now) started = false;
                    // start-up is set once, at the elapsed hour of the first step that qualifies,
                    // and later steps don't move it.
                    if (startup < 0.0 && (allServed || started)) startup = elapsed;
                    bool postStartup = startup >= 0.0;
                    foreach (SimLoad l in g.Loads)
                    {
                        // Demand here ignores the up state, so a down load's whole demand counts
                        // as unserved.
                        double d = l.Demand(hour) * dt;
                        double ns = notServedKw[l] * dt;
                        // One entry per step, read by step index in EvaluateMissions.
                        l.ServedSteps.Add(ns <= 1e-9);
                        l.OutageServed += d - ns;
                        l.OutageNotServed += ns;
                        if (postStartup)
                        {
                            l.OutagePostStartupServed += d - ns;
                            l.OutagePostStartupNotServed += ns;
                        }
                        ulong tier = (ulong)Math.Max(0, l.Tier);
                        Add(served, tier, d - ns);
                        Add(notServed, tier, ns);
                        if (postStartup)
                        {
                            Add(psServed, tier, d - ns);
                            Add(psNotServed, tier, ns);
                        }
                    }
                    // Summed across grids into the site's post-startup periods.
                    if (postStartup) postStartupSteps++;

                    // Overloads: hours the committed capacity, up to speed, could not carry the
                    // load. The running generators share the overload by their ratings.
                    if (shortfall > 1e-9 && need > 0.0 && started)
                    {
                        // When a new run starts after an earlier one ended, the gap between them
                        // goes to each running generator.
                        if (overloadRun <= 0.0 && lastOverloadEnd >= 0.0)
                            foreach (SimGenerator gen in g.Generators)
                                if (gen.Running) Module1.Push(&gen.Stats->generator.capacity.inter_overload, elapsed - lastOverloadEnd);
                        overloadRun += dt;
                        foreach (SimGenerator gen in g.Generators)
                        {
                            if (!gen.Running || online <= 0.0) continue;
                            // The shortfall is split by rating: 30 short with 100 and 200 kW
                            // online gives shares of 10 and 20.
                            double share = shortfall * gen.RatedKw / online;
                            Module1.Push(&gen.Stats->generator.capacity.overload, share);
                            // The histogram keys the share rounded up to whole kW, weighted by
                            // hours.
                            Module1.AddToTable(&gen.Stats->generator.capacity.overload_hist.table, (long)Math.Ceiling(share), dt);
                        }
                    }
                    else if (overloadRun > 0.0)
                    {
                        // When a run ends, its length goes to each generator still running, and
                        // its end time is kept for the next gap.
                        foreach (SimGenerator gen in g.Generators)
                            if (gen.Running) Module1.Push(&gen.Stats->generator.capacity.overload_period, overloadRun);
                        overloadRuns.Add(overloadRun);
                        overloadRun = 0.0;
                        lastOverloadEnd = elapsed;
                    }

                    // Spinning reserve and penetration.
                    double servedKw = demand - shortfall;
                    if (servedKw > 0.0)
                    {
                        // Reserve is unused online capacity plus battery discharge capacity, over
                        // served load. Online 200, output 150, battery 30 and served 150 give
                        // 80/150, about 0.53. The histogram caps it at 1 and rounds to tenths,
                        // giving 0.5.
                        double reserve = Math.Max(0.0, online - fossilOut) + Math.Max(0.0, batteryAvailable);
                        Module1.PushWeighted(&g.Stats->spinning_reserve, reserve / servedKw, dt);
                        Module1.AddToTable(&g.Stats->spin_hist.table, Math.Round(Math.Min(reserve / servedKw, 1.0) * 10.0) / 10.0, dt);
                        // Penetration is the renewable share of served power.
                        double pen = renewUsed / servedKw;
                        Module1.PushWeighted(&site.Stats->pen, pen, dt);
                        Module1.PushWeighted(&g.Stats->resourced.pen, pen, dt);
                        Module1.AddToTable(&g.Stats->resourced.pen_hist.table, Math.Round(pen * 10.0) / 10.0, dt);
                        if (solarAv + windAv > 0.0)
                        {
                            // Solar and wind penetration split renewUsed by each resource's share
                            // of what was available.
                            Module1.PushWeighted(&site.Stats->solar_pen, renewUsed * (renewAv > 0 ? solarAv / renewAv : 0) / servedKw, dt);
                            Module1.PushWeighted(&site.Stats->wind_pen, renewUsed * (renewAv > 0 ? windAv / renewAv : 0) / servedKw, dt);
                        }
                        Module1.AddToTable(&site.Stats->pen_hist.table, Math.Round(pen * 10.0) / 10.0, dt);
                    }

                    // Thermal loads take recovered heat.
                    foreach (SimThermalLoad th in g.ThermalLoads)
                    {
                        // Thermal loads draw in list order from the heat pool, which holds heat
                        // recovered so far in this outage by this grid and the grids before it.
                        double d = th.Demand(hour) * dt;
                        double take = Math.Min(d, thermalSpilled);
                        thermalSpilled -= take;
                        thermalServed += take;
                        thermalNotServed += d - take;
                        thermalDemand += d;
                        Module1.Push(&th.Stats->served, take);
                        Module1.Push(&th.Stats->not_served, d - take);
                        Module1.Push(&th.Stats->outages_only_not_served, d - take);
                        if (postStartup)
                        {
                            Module1.Push(&th.Stats->post_startup_served, take);
                            Module1.Push(&th.Stats->post_startup_not_served, d - take);
                            th.Stats->post_startup_periods++;
                        }
                        // The heat rate is the served fraction of demand, and zero demand counts
                        // as 0.
                        Module1.Push(&th.Stats->heat_rate, d > 0.0 ? take / d : 0.0);
                        th.Stats->total_demand += d;
                        th.Stats->sim_periods++;
                    }

                    // Battery state of charge, tank levels and deliveries.
                    foreach (SimBattery b in g.Batteries)
                    {
                        // Sampled after this step's charging and discharging.
                        Module1.PushWeighted(&b.Stats->state_of_charge, b.Soc, dt);
                        Module1.AddToTable(&b.Stats->soc_hist.table, Math.Round(b.Soc * 10.0) / 10.0, dt);
                    }
                    foreach (SimTank tank in g.Tanks)
                    {
                        if (tank.Capacity > 0.0)
                            Module1.AddToTable(&tank.Stats->fuel_level.bins, Math.Round(tank.Level / tank.Capacity * 10.0) * 10.0, dt);
                        tank.Stats->hours += dt;
                        if (!tank.Infinite && tank.Refuel && tank.Capacity > 0.0)
                        {
                            // A delivery is ordered once the level drops below the threshold, and
                            // no further order is placed while one is pending.
                            if (tank.DeliveryDue < 0.0 && tank.Level < tank.RefuelThreshold * tank.Capacity)
                                tank.DeliveryDue = elapsed + tank.RefuelDelay;
                            // The delivery arrives in the step whose end reaches the due time and
                            // fills the tank completely.
                            if (tank.DeliveryDue >= 0.0 && elapsed + dt >= tank.DeliveryDue)
                            {
                                double delivered = tank.Capacity - tank.Level;
                                tank.Level = tank.Capacity;
                                tank.DeliveryDue = -1.0;
                                tank.OutageDeliveries++;
                                // The refueler is chosen by the fuel of the tank's first
                                // generator. A tank feeding no generator counts as diesel.
                                RefuelerStatistics* rs = TankFuel(g, tank) == FuelKind.Propane ? site.PropaneRefueler : site.DieselRefueler;
                                Module1.Push(&rs->delivery, delivered);
                                rs->hours += dt;
                                if (TankFuel(g, tank) == FuelKind.Propane) propaneDeliveries++; else dieselDeliveries++;
                            }
                        }
                        if (!tank.Infinite && tank.Level <= 0.0)
                        {
                            if (TankFuel(g, tank) == FuelKind.Propane) propaneShort = true; else dieselShort = true;
                        }
                    }

                    // Failures and repairs over the step.
                    foreach (SimPart p in g.AllParts())
                    {
                        SimGenerator gen = p as SimGenerator;
                        // now + dt is the end of the step, the time failures and repairs are
                        // stamped with.
                        p.AdvanceFailures(dt, gen != null ? gen.Running : true, now + dt, rng, UseReliability);
                    }
                    Module1.Push(&g.Stats->dispatch_attempts, 1.0);
                    elapsed += dt;
                }
                // An overload run still open at the end of the outage is closed into the grid's
                // list.
                if (overloadRun > 0.0) overloadRuns.Add(overloadRun);
                foreach (SimPart p in g.AllParts()) p.EndOutage(start + duration);
                // Grids step through the same outage, so their step counts match, and the site
                // takes the largest.
                steps = Math.Max(steps, gSteps);

                // Per-outage samples of the microgrid and its parts.
                GridStatistics* gs = g.Stats;
                Module1.Push(&gs->fossil_off_time, fossilOff);
                // A grid whose start-up never ended records the whole outage as start-up time.
                Module1.Push(&gs->startup_time, startup < 0.0 ? duration : startup);
                Module1.Push(&gs->time_steps, gSteps);
                Module1.Push(&gs->dispatch_changes, dispatchChanges);
                foreach (double run in overloadRuns)
                {
                    // The running mean and the longest of the overload periods so far.
                    gs->overload_periods++;
                    // A running mean: with a mean of 2 over 3 runs, a run of 6 makes it 2 + (6 -
                    // 2) / 4 = 3.
                    gs->avg_overload_duration += (run - gs->avg_overload_duration) / gs->overload_periods;
                    gs->max_overload_duration = Math.Max(gs->max_overload_duration, run);
                }
                PushResourced(&gs->resourced, gDiesel, gNg, gPropane, gDieselE, gNgE, gPropaneE, gSolar, gWind, gHydro, gSolarSp, gWindSp, gHydroSp);
                // The highest average spill power over any outage: 12 kWh spilled in a 4-hour
                // outage gives 3.
                gs->resourced.max_pow_spilled_base_solar = Math.Max(gs->resourced.max_pow_spilled_base_solar, duration > 0 ? gSolarSp / duration : 0.0);
                gs->resourced.max_pow_spilled_base_wind = Math.Max(gs->resourced.max_pow_spilled_base_wind, duration > 0 ? gWindSp / duration : 0.0);
                gs->resourced.max_pow_spilled_base_hydro = Math.Max(gs->resourced.max_pow_spilled_base_hydro, duration > 0 ? gHydroSp / duration : 0.0);
                PushTiers(&gs->resourced.loaded, served, notServed, psServed, psNotServed, gSteps);
                foreach (SimGenerator gen in g.Generators)
                {
                    Module1.Push(&gen.Stats->used_fuel, gen.OutageFuel);
                    Module1.Push(&gen.Stats->generator.energy, gen.OutageEnergy);
                    Module1.Push(&gen.Stats->start_attempts, gen.OutageAttempts);
                    Module1.Push(&gen.Stats->starts, gen.OutageStarts);
                }
                foreach (SimRenewable r in g.Renewables)
                {
                    Module1.Push(&r.Stats->part_a.generated, r.OutageGenerated);
                    Module1.Push(&r.Stats->generator.energy, r.OutageGenerated);
                    Module1.Push(&r.Stats->part_b.spilled, r.OutageSpilled);
                }
                foreach (SimTank tank in g.Tanks)
                    Module1.Push(&tank.Stats->used, UsedFrom(g, tank));
                foreach (SimLoad l in g.Loads)
                {
                    ulong tier = (ulong)Math.Max(0, l.Tier);
                    // Each load adds one sample per outage to its own tier. A loss sample is added
                    // only when some of its energy went unserved.
                    Module1.Push(Module1.TierStatistics(&l.Stats->served, tier), l.OutageServed);
                    PushLoss(Module1.TierStatistics(&l.Stats->not_served, tier), l.OutageNotServed);
                    Module1.Push(Module1.TierStatistics(&l.Stats->post_startup_served, tier), l.OutagePostStartupServed);
                    PushLoss(Module1.TierStatistics(&l.Stats->post_startup_not_served, tier), l.OutagePostStartupNotServed);
                    PushLoss(Module1.TierStatistics(&l.Stats->outages_only_not_served, tier), l.OutageNotServed);
                    l.Stats->sim_periods += gSteps;
                }

                siteDiesel += gDiesel; siteNg += gNg; sitePropane += gPropane;
                siteDieselE += gDieselE; siteNgE += gNgE; sitePropaneE += gPropaneE;
                siteSolar += gSolar; siteWind += gWind; siteHydro += gHydro;
                siteSolarSp += gSolarSp; siteWindSp += gWindSp; siteHydroSp += gHydroSp;
                tot.DieselFuel += gDiesel; tot.NgFuel += gNg; tot.PropaneFuel += gPropane;
                tot.DieselEnergy += gDieselE; tot.NgEnergy += gNgE; tot.PropaneEnergy += gPropaneE;
                siteTotals.DieselFuel += gDiesel; siteTotals.NgFuel += gNg; siteTotals.PropaneFuel += gPropane;
                siteTotals.DieselEnergy += gDieselE; siteTotals.NgEnergy += gNgE; siteTotals.PropaneEnergy += gPropaneE;
                // The grid's tier sums fold into the site's sums.
                foreach (KeyValuePair<ulong, double> kv in served) Add(siteServed, kv.Key, kv.Value);
                foreach (KeyValuePair<ulong, double> kv in notServed) Add(siteNotServed, kv.Key, kv.Value);
                foreach (KeyValuePair<ulong, double> kv in psServed) Add(sitePsServed, kv.Key, kv.Value);
                foreach (KeyValuePair<ulong, double> kv in psNotServed) Add(sitePsNotServed, kv.Key, kv.Value);
            }

            // Missions are evaluated after every grid is done, since they read each load's
            // ServedSteps for this outage.
            EvaluateMissions(site, duration);

            // Per-outage samples of the site.
            PushResourced(site.Stats, siteDiesel, siteNg, sitePropane, siteDieselE, siteNgE, sitePropaneE,
                          siteSolar, siteWind, siteHydro, siteSolarSp, siteWindSp, siteHydroSp);
            PushTiers(&site.Stats->loaded, siteServed, siteNotServed, sitePsServed, sitePsNotServed, steps);
            // Post-startup steps are summed over grids, while steps takes the largest grid count.
            site.Stats->loaded.post_startup_periods += postStartupSteps;
            site.Stats->max_pow_spilled_base_solar = Math.Max(site.Stats->max_pow_spilled_base_solar, duration > 0 ? siteSolarSp / duration : 0.0);
            site.Stats->max_pow_spilled_base_wind = Math.Max(site.Stats->max_pow_spilled_base_wind, duration > 0 ? siteWindSp / duration : 0.0);
            site.Stats->max_pow_spilled_base_hydro = Math.Max(site.Stats->max_pow_spilled_base_hydro, duration > 0 ? siteHydroSp / duration : 0.0);

            Module1.Push(&site.ThermalStats->served, thermalServed);
            Module1.Push(&site.ThermalStats->not_served, thermalNotServed);
            Module1.Push(&site.ThermalStats->outages_only_not_served, thermalNotServed);
            // Whatever heat is left in the pool after every grid's thermal loads counts as
            // spilled.
            Module1.Push(&site.ThermalStats->spilled, thermalSpilled);
            site.ThermalStats->total_demand += thermalDemand;
            site.ThermalStats->sim_periods += steps;

            // Each outage adds one delivery-count sample per fuel, zero included, and counts
            // itself as one outage.
            Module1.Push(&site.DieselRefueler->outage_delivery, 0.0 + dieselDeliveries);
            Module1.Push(&site.DieselRefueler->outage_deliveries, dieselDeliveries);
            site.DieselRefueler->outages++;
            if (dieselShort) site.DieselRefueler->outages_failing_demand++;
            Module1.Push(&site.PropaneRefueler->outage_delivery, 0.0 + propaneDeliveries);
            Module1.Push(&site.PropaneRefueler->outage_deliveries, propaneDeliveries);
            site.PropaneRefueler->outages++;
            if (propaneShort) site.PropaneRefueler->outages_failing_demand++;
        }

        /// <summary>
        /// Steps through the outage just simulated and adds each mission's up time and its own
        /// outages (a mission counts as started up from its first step up).
        /// </summary>
        private static void EvaluateMissions(SimSite site, double duration)
        {
            // With no missions, the section map isn't built at all.
            if (site.Missions.Count == 0) return;
            // Loads are grouped by their source section across all grids. Loads without a source
            // can't affect any mission.
            Dictionary<object, List<SimLoad>> bySection = new Dictionary<object, List<SimLoad>>();
            foreach (SimGrid g in site.Grids)
                foreach (SimLoad l in g.Loads)
                {
                    if (l.Source == null) continue;
                    List<SimLoad> list;
                    if (!bySection.TryGetValue(l.Source, out list)) bySection[l.Source] = list = new List<SimLoad>();
                    list.Add(l);
                }
            // The same step count the grid loop produces: 2.5 hours gives 3 steps.
            int steps = (int)Math.Ceiling(duration - 1e-9);
            // A 2.5-hour outage files its drops under 3.
            double outageBin = Math.Ceiling(duration);
            foreach (SimMission m in site.Missions)
            {
                bool started = false;
                double drop = 0.0;
                for (int k = 0; k < steps; k++)
                {
                    // The last step may be partial: step 2 of a 2.5-hour outage lasts 0.5.
                    double dt = Math.Min(1.0, duration - k);
                    // The copy gives the lambda this step's index.
                    int step = k;
                    bool up = m.IsUp(section =>
                    {
                        List<SimLoad> loads;
                        // A section is down in a step if any of its loads, in any grid, was not
                        // fully served. An unknown section, or a step past a load's list, counts
                        // as served.
                        if (!bySection.TryGetValue(section, out loads)) return true;
                        foreach (SimLoad l in loads)
                            if (step < l.ServedSteps.Count && !l.ServedSteps[step]) return false;
                        return true;
                    });
                    m.Time += dt;
                    if (up) m.UpTime += dt;
                    if (up) started = true;
                    if (started)
                    {
                        m.PostStartupTime += dt;
                        if (up) m.PostStartupUpTime += dt;
                    }
                    // Down hours build up into one drop until the mission comes back up, and then
                    // that drop is recorded.
                    if (!up) drop += dt;
                    else if (drop > 0.0) { RecordDrop(m, drop, outageBin); drop = 0.0; }
                }
                // A drop still running when the outage ends is recorded too.
                if (drop > 0.0) RecordDrop(m, drop, outageBin);
            }
        }

        private static void RecordDrop(SimMission m, double drop, double outageBin)
        {
            m.Drops.Add(drop);
            List<double> list;
            if (!m.DropsByOutage.TryGetValue(outageBin, out list)) m.DropsByOutage[outageBin] = list = new List<double>();
            list.Add(drop);
        }

        /// <summary>
        /// The fuel is that of the first generator, in list order, fed by this tank. A tank feeding
        /// none is taken as diesel.
        /// </summary>
        private static FuelKind TankFuel(SimGrid g, SimTank tank)
        {
            foreach (SimGenerator gen in g.Generators)
                if (gen.Tank == tank) return gen.Fuel;
            return FuelKind.Diesel;
        }

        private static double UsedFrom(SimGrid g, SimTank tank)
        {
            // A tank's fuel use is the sum of what its generators drew in this outage.
            double used = 0.0;
            foreach (SimGenerator gen in g.Generators)
                if (gen.Tank == tank) used += gen.OutageFuel;
            return used;
        }

        private static double EnergyContent(SimSite site, FuelKind fuel)
        {
            switch (fuel)
            {
                case FuelKind.Diesel: return site.DieselEnergyContent;
                case FuelKind.NaturalGas: return site.NaturalGasEnergyContent;
                default: return site.PropaneEnergyContent;
            }
        }

        private static void Add(Dictionary<ulong, double> d, ulong key, double value)
        {
            double v;
            // A missing key starts from zero.
            d.TryGetValue(key, out v);
            d[key] = v + value;
        }

        /// <summary>Adds one outage's served and unserved energy to the statistics of each tier.</summary>
        private static void PushTiers(LoadedStatistics* l, Dictionary<ulong, double> served, Dictionary<ulong, double> notServed,
                                      Dictionary<ulong, double> psServed, Dictionary<ulong, double> psNotServed, ulong steps)
        {
            // Tiers come from served and notServed, sorted ascending. The post-startup sums only
            // ever gain tiers alongside served, so no tier is missed.
            List<ulong> tiers = new List<ulong>(served.Keys);
            foreach (ulong k in notServed.Keys) if (!tiers.Contains(k)) tiers.Add(k);
            tiers.Sort();
            foreach (ulong tier in tiers)
            {
                double s, ns, pss, psns;
                served.TryGetValue(tier, out s);
                notServed.TryGetValue(tier, out ns);
                psServed.TryGetValue(tier, out pss);
                psNotServed.TryGetValue(tier, out psns);
                Module1.Push(Module1.TierStatistics(&l->served, tier), s);
                PushLoss(Module1.TierStatistics(&l->not_served, tier), ns);
                Module1.Push(Module1.TierStatistics(&l->post_startup_served, tier), pss);
                PushLoss(Module1.TierStatistics(&l->post_startup_not_served, tier), psns);
                PushLoss(Module1.TierStatistics(&l->outages_only_not_served, tier), ns);
            }
            // Steps are added once per call, not once per tier.
            l->sim_periods += steps;
        }

        /// <summary>Load not served is a sample of the outages that lost some load only (its count
        /// is the number of those outages).</summary>
        private static void PushLoss(global::PRM.Utility.FullStatistics* into, double notServed)
        {
            // Outages whose loss is within 1e-9 add no sample, so the sample count is the number
            // of outages that lost load.
            if (notServed > 1e-9) Module1.Push(into, notServed);
        }

        private static void PushResourced(SiteStatistics* s, double diesel, double ng, double propane, double dieselE, double ngE, double propaneE,
                                          double solar, double wind, double hydro, double solarSp, double windSp, double hydroSp)
        {
            // One sample per fuel and resource per outage, zero included, so each count equals the
            // number of outages.
            Module1.Push(&s->diesel_fuel_used, diesel);
            Module1.Push(&s->ng_fuel_used, ng);
            Module1.Push(&s->propane_fuel_used, propane);
            Module1.Push(&s->diesel_energy_generated, dieselE);
            Module1.Push(&s->ng_energy_generated, ngE);
            Module1.Push(&s->propane_energy_generated, propaneE);
            Module1.Push(&s->solar_gen, solar);
            Module1.Push(&s->wind_gen, wind);
            Module1.Push(&s->hydro_gen, hydro);
            Module1.Push(&s->solar_spilled, solarSp);
            Module1.Push(&s->wind_spilled, windSp);
            Module1.Push(&s->hydro_spilled, hydroSp);
        }
    }
}
