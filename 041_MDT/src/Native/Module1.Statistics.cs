// Stands in for the accessors of the native performance-reliability model's statistics (the
// get_* functions of the C++ PRM library), which can't be had: each reads what the simulation
// (Native/Engine.cs) gathered in the plain structs of Native/PRM.cs. Means and deviations come
// from the accumulators, totals are sums, rates divide a total by the hours it was gathered
// over, and proportions divide a part by its whole (0 where the whole is 0).

internal static unsafe partial class Module1
{
    /// <summary>A total divided by the hours it was gathered over (0 for no hours).</summary>
    internal static double Rate(double total, double hours) { return hours > 0.0 ? total / hours : 0.0; }

    /// <summary>A part divided by its whole (0 for an empty whole).</summary>
    internal static double Proportion(double part, double whole) { return whole > 0.0 ? part / whole : 0.0; }

    /// <summary>The native site a site handle holds (null for an empty handle).</summary>
    internal static global::PRM.Site* SiteOf(NativeLayouts.NativeSiteStruct* s) { return s->_Rep == null ? null : (global::PRM.Site*)s->_Ptr; }

    /// <summary>The statistics holder a thermal load's handle holds (null for an empty handle).</summary>
    internal static global::PRM.ThermalLoadHolder* ThermalHolderOf(NativeLayouts.NativeThermalLoadStruct* s) { return s->_Rep == null ? null : (global::PRM.ThermalLoadHolder*)s->_Ptr; }

    // ---------- a site's solution ----------
    internal static NativeLayouts.NativeSiteStruct* get_microgrid_solutions(global::PRM.hispeed_solution_t* s) { return &s->microgrid_solutions; }
    /// <summary>
    /// Reads the solution's diesel efficiency field as stored; no value is worked out here, and the
    /// pointer must refer to a live solution because it is dereferenced without a check.
    /// </summary>
    internal static double get_diesel_eff(global::PRM.hispeed_solution_t* s) { return s->diesel_eff; }
    internal static double get_ng_eff(global::PRM.hispeed_solution_t* s) { return s->ng_eff; }
    /// <summary>
    /// Utilisation is returned as the solution recorded it; the diesel and natural-gas pairs read
    /// separate fields, so changing one never alters the other.
    /// </summary>
    internal static double get_diesel_util(global::PRM.hispeed_solution_t* s) { return s->diesel_util; }
    internal static double get_ng_util(global::PRM.hispeed_solution_t* s) { return s->ng_util; }
    /// <summary>
    /// Charge and discharge efficiencies are kept apart, so a round-trip figure would be their
    /// product, for example 0.95 times 0.9 gives 0.855. Neither accessor computes it.
    /// </summary>
    internal static double get_bat_charge_eff(global::PRM.hispeed_solution_t* s) { return s->bat_charge_eff; }
    internal static double get_bat_disch_eff(global::PRM.hispeed_solution_t* s) { return s->bat_disch_eff; }
    /// <summary>
    /// Returns null when the handle's _Rep is null, through SiteOf. Callers must test the result
    /// before passing it to get_site_statistics, get_min_non_zero or get_max, which dereference
    /// without checking.
    /// </summary>
    internal static global::PRM.Site* get_site(NativeLayouts.NativeSiteStruct* s) { return SiteOf(s); }
    /// <summary>
    /// Hands back the stats pointer held by the site. It does not copy it, so the statistics stay
    /// owned by the site, and the site pointer must not be null.
    /// </summary>
    internal static global::PRM.SiteStatistics* get_site_statistics(global::PRM.Site* s) { return s->stats; }
    /// <summary>
    /// A stored unsigned field of the site, returned without conversion. It is not derived from any
    /// accumulator read elsewhere in this class.
    /// </summary>
    internal static ulong get_min_non_zero(global::PRM.Site* s) { return s->min_non_zero; }
    /// <summary>
    /// Like get_min_non_zero, this reads a raw ulong field of the site rather than an accumulator
    /// maximum. It can therefore differ from the MaxOf results used for the site statistics.
    /// </summary>
    internal static ulong get_max(global::PRM.Site* s) { return s->max; }

    // ---------- the site ----------
    internal static double get_mean_diesel_fuel_used(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->diesel_fuel_used.acc.full); }
    /// <summary>
    /// Works from the same full accumulator as the mean, total, min and max of diesel fuel used, so
    /// all five describe one set of recorded samples.
    /// </summary>
    internal static double get_sd_diesel_fuel_used(global::PRM.SiteStatistics* s) { return SdOf(&s->diesel_fuel_used.acc.full); }
    /// <summary>
    /// The total is the accumulator's running sum read directly. It does not go through a helper,
    /// so it is never scaled by count or weight.
    /// </summary>
    internal static double get_total_diesel_fuel_used(global::PRM.SiteStatistics* s) { return (&s->diesel_fuel_used.acc.full)->sum; }
    internal static double get_min_diesel_fuel_used(global::PRM.SiteStatistics* s) { return MinOf(&s->diesel_fuel_used.acc.full); }
    internal static double get_max_diesel_fuel_used(global::PRM.SiteStatistics* s) { return MaxOf(&s->diesel_fuel_used.acc.full); }
    /// <summary>
    /// Natural-gas fuel has the same five statistics as diesel, each taken from its own
    /// ng_fuel_used accumulator.
    /// </summary>
    internal static double get_mean_ng_fuel_used(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->ng_fuel_used.acc.full); }
    internal static double get_sd_ng_fuel_used(global::PRM.SiteStatistics* s) { return SdOf(&s->ng_fuel_used.acc.full); }
    internal static double get_total_ng_fuel_used(global::PRM.SiteStatistics* s) { return (&s->ng_fuel_used.acc.full)->sum; }
    internal static double get_min_ng_fuel_used(global::PRM.SiteStatistics* s) { return MinOf(&s->ng_fuel_used.acc.full); }
    internal static double get_max_ng_fuel_used(global::PRM.SiteStatistics* s) { return MaxOf(&s->ng_fuel_used.acc.full); }
    /// <summary>
    /// Generated diesel energy is kept apart from the diesel fuel burned. Dividing the two totals
    /// would give a yield, but no accessor here does that.
    /// </summary>
    internal static double get_mean_diesel_energy_generated(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->diesel_energy_generated.acc.full); }
    internal static double get_sd_diesel_energy_generated(global::PRM.SiteStatistics* s) { return SdOf(&s->diesel_energy_generated.acc.full); }
    internal static double get_total_diesel_energy_generated(global::PRM.SiteStatistics* s) { return (&s->diesel_energy_generated.acc.full)->sum; }
    internal static double get_min_diesel_energy_generated(global::PRM.SiteStatistics* s) { return MinOf(&s->diesel_energy_generated.acc.full); }
    internal static double get_max_diesel_energy_generated(global::PRM.SiteStatistics* s) { return MaxOf(&s->diesel_energy_generated.acc.full); }
    internal static double get_mean_ng_energy_generated(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->ng_energy_generated.acc.full); }
    internal static double get_sd_ng_energy_generated(global::PRM.SiteStatistics* s) { return SdOf(&s->ng_energy_generated.acc.full); }
    internal static double get_total_ng_energy_generated(global::PRM.SiteStatistics* s) { return (&s->ng_energy_generated.acc.full)->sum; }
    internal static double get_min_ng_energy_generated(global::PRM.SiteStatistics* s) { return MinOf(&s->ng_energy_generated.acc.full); }
    internal static double get_max_ng_energy_generated(global::PRM.SiteStatistics* s) { return MaxOf(&s->ng_energy_generated.acc.full); }
    /// <summary>
    /// The divisor is the summed duration of outages on generation, not the whole simulated span,
    /// so this is fuel per outage hour. For example, 500 units over 20 outage hours gives 25, and
    /// with no outage hours Rate returns 0.
    /// </summary>
    internal static double get_mean_diesel_fuel_use_rate(global::PRM.SiteStatistics* s) { return Rate((&s->diesel_fuel_used.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// Same divisor as the diesel rate, outages.gen.durations.acc.sum. A site with no recorded
    /// outage time reports 0 for every rate of this kind.
    /// </summary>
    internal static double get_mean_ng_fuel_use_rate(global::PRM.SiteStatistics* s) { return Rate((&s->ng_fuel_used.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// Energy per outage hour. For example, a 1200 total over 30 outage hours gives 40.
    /// </summary>
    internal static double get_mean_diesel_generation_rate(global::PRM.SiteStatistics* s) { return Rate((&s->diesel_energy_generated.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    internal static double get_mean_ng_generation_rate(global::PRM.SiteStatistics* s) { return Rate((&s->ng_energy_generated.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// Solar generation is summarised through the full accumulator like the fuel figures. Its rate
    /// accessor further down divides by outage hours as well.
    /// </summary>
    internal static double get_mean_solar_gen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->solar_gen.acc.full); }
    internal static double get_sd_solar_gen(global::PRM.SiteStatistics* s) { return SdOf(&s->solar_gen.acc.full); }
    internal static double get_total_solar_gen(global::PRM.SiteStatistics* s) { return (&s->solar_gen.acc.full)->sum; }
    internal static double get_min_solar_gen(global::PRM.SiteStatistics* s) { return MinOf(&s->solar_gen.acc.full); }
    internal static double get_max_solar_gen(global::PRM.SiteStatistics* s) { return MaxOf(&s->solar_gen.acc.full); }
    /// <summary>
    /// The solar sum is spread over outage hours only. For example, 90 over 45 hours gives 2.
    /// </summary>
    internal static double get_mean_solar_gen_rate(global::PRM.SiteStatistics* s) { return Rate((&s->solar_gen.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// Spilled solar has its own accumulator, separate from solar_gen. The two totals are never
    /// combined in this class.
    /// </summary>
    internal static double get_mean_solar_spilled(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->solar_spilled.acc.full); }
    internal static double get_sd_solar_spilled(global::PRM.SiteStatistics* s) { return SdOf(&s->solar_spilled.acc.full); }
    internal static double get_total_solar_spilled(global::PRM.SiteStatistics* s) { return (&s->solar_spilled.acc.full)->sum; }
    internal static double get_min_solar_spilled(global::PRM.SiteStatistics* s) { return MinOf(&s->solar_spilled.acc.full); }
    internal static double get_max_solar_spilled(global::PRM.SiteStatistics* s) { return MaxOf(&s->solar_spilled.acc.full); }
    internal static double get_mean_solar_spilled_rate(global::PRM.SiteStatistics* s) { return Rate((&s->solar_spilled.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// A single stored maximum-power figure, returned as recorded, with no accumulator or helper
    /// involved.
    /// </summary>
    internal static double get_max_pow_spilled_base_solar(global::PRM.SiteStatistics* s) { return s->max_pow_spilled_base_solar; }
    /// <summary>
    /// Wind statistics repeat the solar set (mean, sd, total, min, max, rate), each over wind_gen's
    /// full accumulator.
    /// </summary>
    internal static double get_mean_wind_gen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->wind_gen.acc.full); }
    internal static double get_sd_wind_gen(global::PRM.SiteStatistics* s) { return SdOf(&s->wind_gen.acc.full); }
    internal static double get_total_wind_gen(global::PRM.SiteStatistics* s) { return (&s->wind_gen.acc.full)->sum; }
    internal static double get_min_wind_gen(global::PRM.SiteStatistics* s) { return MinOf(&s->wind_gen.acc.full); }
    internal static double get_max_wind_gen(global::PRM.SiteStatistics* s) { return MaxOf(&s->wind_gen.acc.full); }
    /// <summary>
    /// The wind rate uses the same outage-hour divisor as the other site rates.
    /// </summary>
    internal static double get_mean_wind_gen_rate(global::PRM.SiteStatistics* s) { return Rate((&s->wind_gen.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    internal static double get_mean_wind_spilled(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->wind_spilled.acc.full); }
    internal static double get_sd_wind_spilled(global::PRM.SiteStatistics* s) { return SdOf(&s->wind_spilled.acc.full); }
    internal static double get_total_wind_spilled(global::PRM.SiteStatistics* s) { return (&s->wind_spilled.acc.full)->sum; }
    internal static double get_min_wind_spilled(global::PRM.SiteStatistics* s) { return MinOf(&s->wind_spilled.acc.full); }
    internal static double get_max_wind_spilled(global::PRM.SiteStatistics* s) { return MaxOf(&s->wind_spilled.acc.full); }
    /// <summary>
    /// Spilled wind per outage hour. For example, 12 over 48 hours gives 0.25.
    /// </summary>
    internal static double get_mean_wind_spilled_rate(global::PRM.SiteStatistics* s) { return Rate((&s->wind_spilled.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// Stored field, like its solar and hydro counterparts.
    /// </summary>
    internal static double get_max_pow_spilled_base_wind(global::PRM.SiteStatistics* s) { return s->max_pow_spilled_base_wind; }
    /// <summary>
    /// Hydro follows the solar and wind pattern, with generation and spill in separate
    /// accumulators.
    /// </summary>
    internal static double get_mean_hydro_gen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->hydro_gen.acc.full); }
    internal static double get_sd_hydro_gen(global::PRM.SiteStatistics* s) { return SdOf(&s->hydro_gen.acc.full); }
    internal static double get_total_hydro_gen(global::PRM.SiteStatistics* s) { return (&s->hydro_gen.acc.full)->sum; }
    internal static double get_min_hydro_gen(global::PRM.SiteStatistics* s) { return MinOf(&s->hydro_gen.acc.full); }
    internal static double get_max_hydro_gen(global::PRM.SiteStatistics* s) { return MaxOf(&s->hydro_gen.acc.full); }
    /// <summary>
    /// Divides by outage durations. When that sum is 0 the result is 0, not infinity or NaN,
    /// because Rate checks hours &gt; 0 first.
    /// </summary>
    internal static double get_mean_hydro_gen_rate(global::PRM.SiteStatistics* s) { return Rate((&s->hydro_gen.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    internal static double get_mean_hydro_spilled(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->hydro_spilled.acc.full); }
    internal static double get_sd_hydro_spilled(global::PRM.SiteStatistics* s) { return SdOf(&s->hydro_spilled.acc.full); }
    internal static double get_total_hydro_spilled(global::PRM.SiteStatistics* s) { return (&s->hydro_spilled.acc.full)->sum; }
    internal static double get_min_hydro_spilled(global::PRM.SiteStatistics* s) { return MinOf(&s->hydro_spilled.acc.full); }
    internal static double get_max_hydro_spilled(global::PRM.SiteStatistics* s) { return MaxOf(&s->hydro_spilled.acc.full); }
    internal static double get_mean_hydro_spilled_rate(global::PRM.SiteStatistics* s) { return Rate((&s->hydro_spilled.acc.full)->sum, s->outages.gen.durations.acc.sum); }
    /// <summary>
    /// The hydro spill power maximum, read as stored.
    /// </summary>
    internal static double get_max_pow_spilled_base_hydro(global::PRM.SiteStatistics* s) { return s->max_pow_spilled_base_hydro; }
    /// <summary>
    /// The overall figure for pen has its own accumulator and is not built from the wind and solar
    /// ones.
    /// </summary>
    internal static double get_mean_pen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->pen.acc.full); }
    internal static double get_sd_pen(global::PRM.SiteStatistics* s) { return SdOf(&s->pen.acc.full); }
    /// <summary>
    /// Reads the wind_pen accumulator, which is separate from both the overall pen and solar_pen
    /// accumulators.
    /// </summary>
    internal static double get_mean_wind_pen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->wind_pen.acc.full); }
    internal static double get_sd_wind_pen(global::PRM.SiteStatistics* s) { return SdOf(&s->wind_pen.acc.full); }
    internal static double get_mean_solar_pen(global::PRM.SiteStatistics* s) { return FullMeanOf(&s->solar_pen.acc.full); }
    internal static double get_sd_solar_pen(global::PRM.SiteStatistics* s) { return SdOf(&s->solar_pen.acc.full); }
    /// <summary>
    /// The targets are plain fields, returned unchanged. Comparing them with get_mean_wind_pen or
    /// get_mean_solar_pen is left to the caller.
    /// </summary>
    internal static double get_tgt_wind_pen(global::PRM.SiteStatistics* s) { return s->tgt_wind_pen; }
    internal static double get_tgt_solar_pen(global::PRM.SiteStatistics* s) { return s->tgt_solar_pen; }
    /// <summary>
    /// Returns the address of the table inside the statistics struct, so the pointer is valid only
    /// while that struct lives, and writes through it change the struct itself.
    /// </summary>
    internal static global::PRM.HandleTable* get_pen_hist(global::PRM.SiteStatistics* s) { return &s->pen_hist; }

    // ---------- parts with a capacity ----------
    internal static double get_mean_overload(global::PRM.CapacityLimitedStatistics* s) { return FullMeanOf(&s->overload.acc.full); }
    /// <summary>
    /// Overload mean, sd, total, min and max all read overload.acc.full. The quartiles below
    /// instead pass the whole overload statistic to QuantileOf.
    /// </summary>
    internal static double get_sd_overload(global::PRM.CapacityLimitedStatistics* s) { return SdOf(&s->overload.acc.full); }
    internal static double get_total_overload(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload.acc.full)->sum; }
    internal static double get_min_overload(global::PRM.CapacityLimitedStatistics* s) { return MinOf(&s->overload.acc.full); }
    internal static double get_max_overload(global::PRM.CapacityLimitedStatistics* s) { return MaxOf(&s->overload.acc.full); }
    /// <summary>
    /// QuantileOf receives the full overload statistic rather than its accumulator, with 0.25 for
    /// the first quartile.
    /// </summary>
    internal static double get_q1_overload(global::PRM.CapacityLimitedStatistics* s) { return QuantileOf(&s->overload, 0.25); }
    /// <summary>
    /// A quantile of 0.5 is the median of the overload values.
    /// </summary>
    internal static double get_q2_overload(global::PRM.CapacityLimitedStatistics* s) { return QuantileOf(&s->overload, 0.5); }
    /// <summary>
    /// Third quartile at 0.75. Together with q1, q3 - q1 gives the interquartile range, which the
    /// caller has to compute.
    /// </summary>
    internal static double get_q3_overload(global::PRM.CapacityLimitedStatistics* s) { return QuantileOf(&s->overload, 0.75); }
    /// <summary>
    /// Overload periods are a separate accumulator from overload amounts, so a mean period is
    /// unaffected by how large each overload was.
    /// </summary>
    internal static double get_mean_overload_period(global::PRM.CapacityLimitedStatistics* s) { return FullMeanOf(&s->overload_period.acc.full); }
    internal static double get_sd_overload_period(global::PRM.CapacityLimitedStatistics* s) { return SdOf(&s->overload_period.acc.full); }
    /// <summary>
    /// The time between overloads comes from inter_overload, which is separate again from
    /// overload_period.
    /// </summary>
    internal static double get_mean_inter_overload_duration(global::PRM.CapacityLimitedStatistics* s) { return FullMeanOf(&s->inter_overload.acc.full); }
    internal static double get_sd_inter_overload_duration(global::PRM.CapacityLimitedStatistics* s) { return SdOf(&s->inter_overload.acc.full); }
    /// <summary>
    /// Address of the histogram within the statistics struct, not a copy, under the same lifetime
    /// rule as get_pen_hist.
    /// </summary>
    internal static global::PRM.EntryTable* get_overload_hist(global::PRM.CapacityLimitedStatistics* s) { return &s->overload_hist; }

    // ---------- operable parts ----------
    internal static ulong get_num_operating(global::PRM.OperableStatistics* s) { return s->operating.acc.full.count; }
    /// <summary>
    /// The not-operating counterpart of get_num_operating, also a count of recorded samples.
    /// </summary>
    internal static ulong get_num_not_operating(global::PRM.OperableStatistics* s) { return s->not_operating.acc.full.count; }
    internal static double get_mean_operating_duration(global::PRM.OperableStatistics* s) { return FullMeanOf(&s->operating.acc.full); }
    internal static double get_sd_operating_duration(global::PRM.OperableStatistics* s) { return SdOf(&s->operating.acc.full); }
    /// <summary>
    /// The summed operating hours. get_mean_fuel_use_rate divides by the same kind of sum, taken
    /// through the generator's nested operable statistics.
    /// </summary>
    internal static double get_total_operating_duration(global::PRM.OperableStatistics* s) { return (&s->operating.acc.full)->sum; }
    internal static double get_min_operating_duration(global::PRM.OperableStatistics* s) { return MinOf(&s->operating.acc.full); }
    internal static double get_max_operating_duration(global::PRM.OperableStatistics* s) { return MaxOf(&s->operating.acc.full); }
    internal static double get_mean_non_operating_duration(global::PRM.OperableStatistics* s) { return FullMeanOf(&s->not_operating.acc.full); }
    internal static double get_sd_non_operating_duration(global::PRM.OperableStatistics* s) { return SdOf(&s->not_operating.acc.full); }
    internal static double get_total_non_operating_duration(global::PRM.OperableStatistics* s) { return (&s->not_operating.acc.full)->sum; }
    internal static double get_min_non_operating_duration(global::PRM.OperableStatistics* s) { return MinOf(&s->not_operating.acc.full); }
    internal static double get_max_non_operating_duration(global::PRM.OperableStatistics* s) { return MaxOf(&s->not_operating.acc.full); }

    // ---------- fuel-burning generators ----------
    internal static double get_mean_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return FullMeanOf(&s->used_fuel.acc.full); }
    internal static double get_sd_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return SdOf(&s->used_fuel.acc.full); }
    internal static double get_total_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return (&s->used_fuel.acc.full)->sum; }
    internal static double get_min_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return MinOf(&s->used_fuel.acc.full); }
    internal static double get_max_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return MaxOf(&s->used_fuel.acc.full); }
    /// <summary>
    /// Fuel is divided by hours spent operating, so idle time does not dilute the rate. For
    /// example, 120 units over 40 operating hours gives 3; with no operating hours the result is 0.
    /// </summary>
    internal static double get_mean_fuel_use_rate(global::PRM.FuelBasedGeneratorStatistics* s) { return Rate((&s->used_fuel.acc.full)->sum, s->generator.operable.operating.acc.full.sum); }
    /// <summary>
    /// The sum is held as a double and cast, so any fractional part is dropped, for example 7.9
    /// becomes 7.
    /// </summary>
    internal static ulong get_total_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)s->start_attempts.acc.sum; }
    /// <summary>
    /// start_attempts has no full level, so the helper receives its accumulator directly. The same
    /// holds for starts below.
    /// </summary>
    internal static double get_mean_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return FullMeanOf(&s->start_attempts.acc); }
    internal static double get_sd_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return SdOf(&s->start_attempts.acc); }
    /// <summary>
    /// Failed attempts are divided by the total of attempts alone. For example, 3 failures over 12
    /// attempts gives 0.25, and no attempts gives 0.
    /// </summary>
    internal static double get_fail_attempt_prop(global::PRM.FuelBasedGeneratorStatistics* s) { return Proportion(s->failed_attempts, s->start_attempts.acc.sum); }
    /// <summary>
    /// Cast from the double sum in the same way as get_total_start_attempts.
    /// </summary>
    internal static ulong get_total_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)s->starts.acc.sum; }
    internal static double get_mean_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return FullMeanOf(&s->starts.acc); }
    internal static double get_sd_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return SdOf(&s->starts.acc); }
    /// <summary>
    /// The whole here is successful starts plus failed starts, unlike the attempt proportion. For
    /// example, 8 starts and 2 failures give 2 / 10 = 0.2, and with both at 0 the result is 0.
    /// </summary>
    internal static double get_fail_start_prop(global::PRM.FuelBasedGeneratorStatistics* s) { return Proportion(s->failed_starts, s->starts.acc.sum + s->failed_starts); }

    // ---------- renewable generators ----------
    internal static double get_mean_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return FullMeanOf(&s->part_b.spilled.acc.full); }
    internal static double get_sd_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return SdOf(&s->part_b.spilled.acc.full); }
    internal static double get_total_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return (&s->part_b.spilled.acc.full)->sum; }
    internal static double get_min_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return MinOf(&s->part_b.spilled.acc.full); }
    internal static double get_max_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return MaxOf(&s->part_b.spilled.acc.full); }
    /// <summary>
    /// Spilled energy over available energy. For example, 30 spilled of 200 available gives 0.15,
    /// and with nothing available the result is 0 rather than a division by zero.
    /// </summary>
    internal static double get_prop_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return Proportion(s->part_b.spilled.acc.full.sum, s->part_c.available.acc.full.sum); }

    // ---------- power flow through a part ----------
    internal static double get_mean_power_off(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->power_off.acc.full); }
    internal static double get_sd_power_off(global::PRM.PowerflowStatistics* s) { return SdOf(&s->power_off.acc.full); }
    internal static double get_mean_inflow(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->inflow.acc); }
    internal static double get_mean_outflow(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->outflow.acc); }
    /// <summary>
    /// Excess inflow and outflow are separate accumulators from plain inflow and outflow. No
    /// accessor here subtracts one from the other.
    /// </summary>
    internal static double get_mean_excess_inflow(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->excess_inflow.acc); }
    internal static double get_mean_excess_outflow(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->excess_outflow.acc); }
    internal static double get_mean_losses(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->losses.acc); }
    internal static double get_mean_excess_losses(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->excess_losses.acc); }
    /// <summary>
    /// The voltage difference across the part, through the same helper as the flows.
    /// </summary>
    internal static double get_mean_deltav(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->deltav.acc); }
    internal static double get_mean_excess_deltav(global::PRM.PowerflowStatistics* s) { return FullMeanOf(&s->excess_deltav.acc); }
    /// <summary>
    /// Flow totals read acc.sum directly. Inflow and excess inflow have no total accessor in this
    /// class.
    /// </summary>
    internal static double get_total_outflow(global::PRM.PowerflowStatistics* s) { return s->outflow.acc.sum; }
    internal static double get_total_excess_outflow(global::PRM.PowerflowStatistics* s) { return s->excess_outflow.acc.sum; }
    internal static double get_total_losses(global::PRM.PowerflowStatistics* s) { return s->losses.acc.sum; }
    internal static double get_total_excess_losses(global::PRM.PowerflowStatistics* s) { return s->excess_losses.acc.sum; }
    /// <summary>
    /// Spread of deltav, from the accumulator that get_mean_deltav also uses.
    /// </summary>
    internal static double get_sd_deltav(global::PRM.PowerflowStatistics* s) { return SdOf(&s->deltav.acc); }
    internal static double get_sd_excess_deltav(global::PRM.PowerflowStatistics* s) { return SdOf(&s->excess_deltav.acc); }

    // ---------- voltages at a node ----------
    internal static double get_mean_voltage(global::PRM.VoltageNodeStatistics* s) { return FullMeanOf(&s->voltage.acc.full); }
    internal static double get_sd_voltage(global::PRM.VoltageNodeStatistics* s) { return SdOf(&s->voltage.acc.full); }
    internal static double get_min_voltage(global::PRM.VoltageNodeStatistics* s) { return MinOf(&s->voltage.acc.full); }
    internal static double get_max_voltage(global::PRM.VoltageNodeStatistics* s) { return MaxOf(&s->voltage.acc.full); }
    internal static double get_mean_voltage_dev(global::PRM.VoltageNodeStatistics* s) { return FullMeanOf(&s->voltage_dev.acc.full); }
    internal static double get_sd_voltage_dev(global::PRM.VoltageNodeStatistics* s) { return SdOf(&s->voltage_dev.acc.full); }
    /// <summary>
    /// The min and max here are taken over voltage_dev, not voltage, despite the shorter names.
    /// </summary>
    internal static double get_min_dev(global::PRM.VoltageNodeStatistics* s) { return MinOf(&s->voltage_dev.acc.full); }
    internal static double get_max_dev(global::PRM.VoltageNodeStatistics* s) { return MaxOf(&s->voltage_dev.acc.full); }

    // ---------- diesel tanks ----------
    internal static double get_mean_diesel_used(global::PRM.DieselTankStatistics* s) { return FullMeanOf(&s->used.acc.full); }
    internal static double get_sd_diesel_used(global::PRM.DieselTankStatistics* s) { return SdOf(&s->used.acc.full); }
    internal static double get_total_diesel_used(global::PRM.DieselTankStatistics* s) { return (&s->used.acc.full)->sum; }
    internal static double get_min_usage(global::PRM.DieselTankStatistics* s) { return MinOf(&s->used.acc.full); }
    internal static double get_max_usage(global::PRM.DieselTankStatistics* s) { return MaxOf(&s->used.acc.full); }
    /// <summary>
    /// Unlike the site rates, this divides by the tank's own hours field. For example, 300 used
    /// over 100 hours gives 3.
    /// </summary>
    internal static double get_mean_usage_rate(global::PRM.DieselTankStatistics* s) { return Rate((&s->used.acc.full)->sum, s->hours); }
    /// <summary>
    /// Gives the address of the fuel-level histogram held in the struct. The caller reads it in
    /// place.
    /// </summary>
    internal static global::PRM.DieselTankStatistics.Histogram* get_fuel_level(global::PRM.DieselTankStatistics* s) { return &s->fuel_level; }

    // ---------- refueling ----------
    internal static double get_mean_delivery(global::PRM.RefuelerStatistics* s) { return FullMeanOf(&s->delivery.acc.full); }
    internal static double get_sd_delivery(global::PRM.RefuelerStatistics* s) { return SdOf(&s->delivery.acc.full); }
    internal static double get_total_delivered(global::PRM.RefuelerStatistics* s) { return (&s->delivery.acc.full)->sum; }
    internal static double get_min_delivery(global::PRM.RefuelerStatistics* s) { return MinOf(&s->delivery.acc.full); }
    internal static double get_max_delivery(global::PRM.RefuelerStatistics* s) { return MaxOf(&s->delivery.acc.full); }
    /// <summary>
    /// Delivered fuel per hour, using the refueler's hours. For example, 600 over 200 hours gives
    /// 3, and 0 hours gives 0.
    /// </summary>
    internal static double get_mean_delivery_rate(global::PRM.RefuelerStatistics* s) { return Rate((&s->delivery.acc.full)->sum, s->hours); }
    /// <summary>
    /// Reads outage_delivery, the amounts delivered during outages, rather than delivery.
    /// </summary>
    internal static double get_outage_mean_delivery(global::PRM.RefuelerStatistics* s) { return FullMeanOf(&s->outage_delivery.acc.full); }
    internal static double get_outage_sd_delivery(global::PRM.RefuelerStatistics* s) { return SdOf(&s->outage_delivery.acc.full); }
    internal static double get_outage_total_delivered(global::PRM.RefuelerStatistics* s) { return (&s->outage_delivery.acc.full)->sum; }
    internal static double get_outage_min_delivery(global::PRM.RefuelerStatistics* s) { return MinOf(&s->outage_delivery.acc.full); }
    internal static double get_outage_max_delivery(global::PRM.RefuelerStatistics* s) { return MaxOf(&s->outage_delivery.acc.full); }
    /// <summary>
    /// The outage total is divided by the same hours as the overall delivery rate, not by outage
    /// time. The result is therefore always no greater than get_mean_delivery_rate when outage
    /// deliveries are a subset of all deliveries.
    /// </summary>
    internal static double get_outage_mean_delivery_rate(global::PRM.RefuelerStatistics* s) { return Rate((&s->outage_delivery.acc.full)->sum, s->hours); }
    /// <summary>
    /// outage_deliveries counts delivery events, so its sum is cast to ulong, which drops any
    /// fraction.
    /// </summary>
    internal static ulong get_outage_total_deliveries(global::PRM.RefuelerStatistics* s) { return (ulong)s->outage_deliveries.acc.full.sum; }
    /// <summary>
    /// A per-sample mean of the number of deliveries, taken from outage_deliveries' full
    /// accumulator.
    /// </summary>
    internal static double get_outage_mean_deliveries(global::PRM.RefuelerStatistics* s) { return FullMeanOf(&s->outage_deliveries.acc.full); }
    internal static double get_outage_sd_deliveries(global::PRM.RefuelerStatistics* s) { return SdOf(&s->outage_deliveries.acc.full); }
    internal static double get_outage_min_deliveries(global::PRM.RefuelerStatistics* s) { return MinOf(&s->outage_deliveries.acc.full); }
    internal static double get_outage_max_deliveries(global::PRM.RefuelerStatistics* s) { return MaxOf(&s->outage_deliveries.acc.full); }
    /// <summary>
    /// Outages where demand went unmet over all outages. For example, 2 of 8 gives 0.25, and no
    /// outages gives 0.
    /// </summary>
    internal static double get_outage_fail_to_meet_demand_prop(global::PRM.RefuelerStatistics* s) { return Proportion(s->outages_failing_demand, s->outages); }

    // ---------- thermal loads ----------
    internal static global::PRM.ThermalLoadHolder* get_tload_stats(NativeLayouts.NativeThermalLoadStruct* s) { return ThermalHolderOf(s); }
    /// <summary>
    /// Returns the holder's stats pointer as stored, with no null check on the holder.
    /// </summary>
    internal static global::PRM.ThermalLoadStatistics* get_thermal_load_statistics(global::PRM.ThermalLoadHolder* s) { return s->stats; }
    /// <summary>
    /// served has no full level. Its sum, minNonZero and max are read from acc itself.
    /// </summary>
    internal static double get_total_load_served(global::PRM.ThermalLoadStatistics* s) { return s->served.acc.sum; }
    /// <summary>
    /// A stored minNonZero field, so zero-valued samples are not what it reports, unlike
    /// get_min_total_load_served, which goes through MinOf.
    /// </summary>
    internal static double get_min_non_zero_total_load_served(global::PRM.ThermalLoadStatistics* s) { return s->served.acc.minNonZero; }
    internal static double get_max_total_load_served(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->served.acc); }
    /// <summary>
    /// Served load over total demand. For example, 900 of 1000 gives 0.9, and a demand of 0 gives
    /// 0.
    /// </summary>
    internal static double get_prop_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->served.acc.sum, s->total_demand); }
    internal static double get_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return s->not_served.acc.sum; }
    internal static double get_min_non_zero_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return s->not_served.acc.minNonZero; }
    internal static double get_max_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->not_served.acc); }
    /// <summary>
    /// Shares total_demand as the whole with get_prop_served. Whether the two add up to 1 depends
    /// on what the engine recorded, not on this code.
    /// </summary>
    internal static double get_prop_not_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->not_served.acc.sum, s->total_demand); }
    /// <summary>
    /// A stored period count, separate from the counts held in the accumulators.
    /// </summary>
    internal static ulong get_sim_periods(global::PRM.ThermalLoadStatistics* s) { return s->sim_periods; }
    internal static ulong get_post_startup_periods(global::PRM.ThermalLoadStatistics* s) { return s->post_startup_periods; }
    internal static double get_post_startup_total_load_served(global::PRM.ThermalLoadStatistics* s) { return s->post_startup_served.acc.sum; }
    /// <summary>
    /// The whole is post-startup served plus not served, not total_demand. For example, 450 and 50
    /// give 450 / 500 = 0.9.
    /// </summary>
    internal static double get_post_startup_prop_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->post_startup_served.acc.sum, s->post_startup_served.acc.sum + s->post_startup_not_served.acc.sum); }
    internal static double get_post_startup_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return s->post_startup_not_served.acc.sum; }
    /// <summary>
    /// Same whole as the served proportion, so with 450 and 50 this gives 0.1, and the pair sums to
    /// 1 unless both are 0, when both return 0.
    /// </summary>
    internal static double get_post_startup_prop_not_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->post_startup_not_served.acc.sum, s->post_startup_served.acc.sum + s->post_startup_not_served.acc.sum); }
    internal static double get_outages_only_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return s->outages_only_not_served.acc.sum; }
    /// <summary>
    /// Outage-only unserved load is measured against the whole run's total_demand. For example, 40
    /// over 1000 gives 0.04.
    /// </summary>
    internal static double get_outages_only_prop_not_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->outages_only_not_served.acc.sum, s->total_demand); }
    /// <summary>
    /// Thermal spill keeps a full level, unlike served and not_served.
    /// </summary>
    internal static double get_mean_spilled(global::PRM.ThermalLoadStatistics* s) { return FullMeanOf(&s->spilled.acc.full); }
    internal static double get_sd_spilled(global::PRM.ThermalLoadStatistics* s) { return SdOf(&s->spilled.acc.full); }
    internal static double get_total_spilled(global::PRM.ThermalLoadStatistics* s) { return (&s->spilled.acc.full)->sum; }
    internal static double get_min_spilled(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->spilled.acc.full); }
    internal static double get_max_spilled(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->spilled.acc.full); }
    /// <summary>
    /// Spilled over served plus spilled. For example, 100 served and 25 spilled give 25 / 125 =
    /// 0.2, and 0 for both gives 0.
    /// </summary>
    internal static double get_prop_spilled(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->spilled.acc.full.sum, s->served.acc.sum + s->spilled.acc.full.sum); }
    /// <summary>
    /// The heat rate has its own full accumulator, independent of the served totals.
    /// </summary>
    internal static double get_mean_heat_rate(global::PRM.ThermalLoadStatistics* s) { return FullMeanOf(&s->heat_rate.acc.full); }
    internal static double get_sd_heat_rate(global::PRM.ThermalLoadStatistics* s) { return SdOf(&s->heat_rate.acc.full); }
    /// <summary>
    /// Reads served.acc.sum, the same value get_total_load_served returns.
    /// </summary>
    internal static double get_total_heat_served(global::PRM.ThermalLoadStatistics* s) { return s->served.acc.sum; }
    /// <summary>
    /// Computes exactly what get_prop_served computes, served sum over total_demand.
    /// </summary>
    internal static double get_prop_heat_served(global::PRM.ThermalLoadStatistics* s) { return Proportion(s->served.acc.sum, s->total_demand); }

    // ---------- counts, variances and weighted moments ----------
    internal static ulong get_num_overload(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload.acc.full)->count; }
    /// <summary>
    /// Sum of weights, weighted sum and weighted mean are stored fields of the accumulator. The
    /// weighted mean is read as kept, not recomputed from the other two.
    /// </summary>
    internal static double get_sow_overload(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload.acc.full)->sumOfWeights; }
    internal static double get_wsum_overload(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload.acc.full)->weightedSum; }
    internal static double get_wmean_overload(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload.acc.full)->weightedMean; }
    /// <summary>
    /// The weighted variance comes through a helper from the same full accumulator.
    /// </summary>
    internal static double get_wvar_overload(global::PRM.CapacityLimitedStatistics* s) { return WeightedVarianceOf(&s->overload.acc.full); }
    /// <summary>
    /// The min, max, total, count and variance of overload_period complete the mean and sd
    /// accessors further up.
    /// </summary>
    internal static double get_min_overload_period(global::PRM.CapacityLimitedStatistics* s) { return MinOf(&s->overload_period.acc.full); }
    internal static double get_max_overload_period(global::PRM.CapacityLimitedStatistics* s) { return MaxOf(&s->overload_period.acc.full); }
    internal static double get_total_overload_period(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload_period.acc.full)->sum; }
    internal static ulong get_num_overload_period(global::PRM.CapacityLimitedStatistics* s) { return (&s->overload_period.acc.full)->count; }
    /// <summary>
    /// An unweighted variance of overload periods. get_sd_overload_period reads the same
    /// accumulator through SdOf.
    /// </summary>
    internal static double get_var_overload_period(global::PRM.CapacityLimitedStatistics* s) { return VarianceOf(&s->overload_period.acc.full); }
    /// <summary>
    /// Outflow statistics read the accumulator directly, as the earlier flow accessors do.
    /// </summary>
    internal static double get_min_outflow(global::PRM.PowerflowStatistics* s) { return MinOf(&s->outflow.acc); }
    internal static double get_max_outflow(global::PRM.PowerflowStatistics* s) { return MaxOf(&s->outflow.acc); }
    internal static ulong get_num_outflow(global::PRM.PowerflowStatistics* s) { return (&s->outflow.acc)->count; }
    internal static double get_sow_outflow(global::PRM.PowerflowStatistics* s) { return (&s->outflow.acc)->sumOfWeights; }
    internal static double get_wsum_outflow(global::PRM.PowerflowStatistics* s) { return (&s->outflow.acc)->weightedSum; }
    /// <summary>
    /// A stored weighted mean of outflow, which can differ from get_mean_outflow when samples carry
    /// unequal weights.
    /// </summary>
    internal static double get_wmean_outflow(global::PRM.PowerflowStatistics* s) { return (&s->outflow.acc)->weightedMean; }
    internal static double get_wvar_outflow(global::PRM.PowerflowStatistics* s) { return WeightedVarianceOf(&s->outflow.acc); }
    /// <summary>
    /// Losses expose the same min, max, count and weighted set as outflow.
    /// </summary>
    internal static double get_min_losses(global::PRM.PowerflowStatistics* s) { return MinOf(&s->losses.acc); }
    internal static double get_max_losses(global::PRM.PowerflowStatistics* s) { return MaxOf(&s->losses.acc); }
    internal static ulong get_num_losses(global::PRM.PowerflowStatistics* s) { return (&s->losses.acc)->count; }
    internal static double get_sow_losses(global::PRM.PowerflowStatistics* s) { return (&s->losses.acc)->sumOfWeights; }
    internal static double get_wsum_losses(global::PRM.PowerflowStatistics* s) { return (&s->losses.acc)->weightedSum; }
    internal static double get_wmean_losses(global::PRM.PowerflowStatistics* s) { return (&s->losses.acc)->weightedMean; }
    internal static double get_wvar_losses(global::PRM.PowerflowStatistics* s) { return WeightedVarianceOf(&s->losses.acc); }
    /// <summary>
    /// Summed voltage readings, mainly useful with get_num_voltage. Averages come from
    /// get_mean_voltage.
    /// </summary>
    internal static double get_total_voltage(global::PRM.VoltageNodeStatistics* s) { return (&s->voltage.acc.full)->sum; }
    internal static ulong get_num_voltage(global::PRM.VoltageNodeStatistics* s) { return (&s->voltage.acc.full)->count; }
    internal static double get_sow_voltage(global::PRM.VoltageNodeStatistics* s) { return (&s->voltage.acc.full)->sumOfWeights; }
    internal static double get_wsum_voltage(global::PRM.VoltageNodeStatistics* s) { return (&s->voltage.acc.full)->weightedSum; }
    /// <summary>
    /// The stored weighted mean of voltage, separate from the unweighted mean.
    /// </summary>
    internal static double get_wmean_voltage(global::PRM.VoltageNodeStatistics* s) { return (&s->voltage.acc.full)->weightedMean; }
    internal static double get_wvar_voltage(global::PRM.VoltageNodeStatistics* s) { return WeightedVarianceOf(&s->voltage.acc.full); }
    internal static ulong get_num_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return (&s->used_fuel.acc.full)->count; }
    /// <summary>
    /// Variance of the per-sample fuel use, through the same accumulator as get_sd_used_fuel.
    /// </summary>
    internal static double get_var_used_fuel(global::PRM.FuelBasedGeneratorStatistics* s) { return VarianceOf(&s->used_fuel.acc.full); }
    /// <summary>
    /// start_attempts keeps no full level. MinOf's double result is cast to ulong, dropping any
    /// fraction.
    /// </summary>
    internal static ulong get_min_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)MinOf(&s->start_attempts.acc); }
    internal static ulong get_max_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)MaxOf(&s->start_attempts.acc); }
    /// <summary>
    /// The number of samples recorded, not the number of attempts. The attempts total comes from
    /// get_total_start_attempts.
    /// </summary>
    internal static ulong get_num_start_attempts(global::PRM.FuelBasedGeneratorStatistics* s) { return s->start_attempts.acc.count; }
    internal static ulong get_min_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)MinOf(&s->starts.acc); }
    internal static ulong get_max_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return (ulong)MaxOf(&s->starts.acc); }
    /// <summary>
    /// A count of samples, as with get_num_start_attempts.
    /// </summary>
    internal static ulong get_num_starts(global::PRM.FuelBasedGeneratorStatistics* s) { return s->starts.acc.count; }
    /// <summary>
    /// MinOf over served can give 0, while get_min_non_zero_total_load_served reads the stored
    /// non-zero minimum.
    /// </summary>
    internal static double get_min_total_load_served(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->served.acc); }
    internal static ulong get_num_total_load_served(global::PRM.ThermalLoadStatistics* s) { return (&s->served.acc)->count; }
    internal static double get_min_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->not_served.acc); }
    internal static ulong get_num_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return (&s->not_served.acc)->count; }
    /// <summary>
    /// The post-startup accumulators get min, max and count accessors here. Their totals and
    /// proportions are above.
    /// </summary>
    internal static double get_min_post_startup_total_load_served(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->post_startup_served.acc); }
    internal static double get_max_post_startup_total_load_served(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->post_startup_served.acc); }
    internal static ulong get_num_post_startup_total_load_served(global::PRM.ThermalLoadStatistics* s) { return (&s->post_startup_served.acc)->count; }
    internal static double get_min_post_startup_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->post_startup_not_served.acc); }
    internal static double get_max_post_startup_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->post_startup_not_served.acc); }
    internal static ulong get_num_post_startup_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return (&s->post_startup_not_served.acc)->count; }
    /// <summary>
    /// Statistics of unserved load restricted to outages, from its own accumulator.
    /// </summary>
    internal static double get_min_outages_only_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->outages_only_not_served.acc); }
    internal static double get_max_outages_only_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->outages_only_not_served.acc); }
    internal static ulong get_num_outages_only_total_load_not_served(global::PRM.ThermalLoadStatistics* s) { return (&s->outages_only_not_served.acc)->count; }
    /// <summary>
    /// Spill sample count and variance, from the same full accumulator as get_mean_spilled.
    /// </summary>
    internal static ulong get_num_spilled(global::PRM.ThermalLoadStatistics* s) { return (&s->spilled.acc.full)->count; }
    internal static double get_var_spilled(global::PRM.ThermalLoadStatistics* s) { return VarianceOf(&s->spilled.acc.full); }
    /// <summary>
    /// Heat-rate min, max, total and count add to the mean and sd above. The total is a plain sum
    /// of the recorded heat rates.
    /// </summary>
    internal static double get_min_heat_rate(global::PRM.ThermalLoadStatistics* s) { return MinOf(&s->heat_rate.acc.full); }
    internal static double get_max_heat_rate(global::PRM.ThermalLoadStatistics* s) { return MaxOf(&s->heat_rate.acc.full); }
    internal static double get_total_heat_rate(global::PRM.ThermalLoadStatistics* s) { return (&s->heat_rate.acc.full)->sum; }
    internal static ulong get_num_heat_rate(global::PRM.ThermalLoadStatistics* s) { return (&s->heat_rate.acc.full)->count; }
    /// <summary>
    /// Refueler counts and variances, each matching one of the three delivery accumulators used
    /// above.
    /// </summary>
    internal static ulong get_num_delivery(global::PRM.RefuelerStatistics* s) { return (&s->delivery.acc.full)->count; }
    internal static double get_var_delivery(global::PRM.RefuelerStatistics* s) { return VarianceOf(&s->delivery.acc.full); }
    internal static ulong get_num_outage_delivery(global::PRM.RefuelerStatistics* s) { return (&s->outage_delivery.acc.full)->count; }
    internal static double get_var_outage_delivery(global::PRM.RefuelerStatistics* s) { return VarianceOf(&s->outage_delivery.acc.full); }
    /// <summary>
    /// A count of samples of the per-sample delivery numbers, not a count of deliveries.
    /// </summary>
    internal static ulong get_num_outage_deliveries(global::PRM.RefuelerStatistics* s) { return (&s->outage_deliveries.acc.full)->count; }
    internal static double get_var_outage_deliveries(global::PRM.RefuelerStatistics* s) { return VarianceOf(&s->outage_deliveries.acc.full); }
    /// <summary>
    /// Renewable spill count and variance come from part_b, like the other spill statistics.
    /// </summary>
    internal static ulong get_num_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return (&s->part_b.spilled.acc.full)->count; }
    internal static double get_var_energy_spilled(global::PRM.RenewableGeneratorStatistics* s) { return VarianceOf(&s->part_b.spilled.acc.full); }
    /// <summary>
    /// Site counts and variances follow the same pairing for each quantity: count from the full
    /// accumulator, then variance through VarianceOf.
    /// </summary>
    internal static ulong get_num_diesel_fuel_used(global::PRM.SiteStatistics* s) { return (&s->diesel_fuel_used.acc.full)->count; }
    internal static double get_var_diesel_fuel_used(global::PRM.SiteStatistics* s) { return VarianceOf(&s->diesel_fuel_used.acc.full); }
    internal static ulong get_num_ng_fuel_used(global::PRM.SiteStatistics* s) { return (&s->ng_fuel_used.acc.full)->count; }
    internal static double get_var_ng_fuel_used(global::PRM.SiteStatistics* s) { return VarianceOf(&s->ng_fuel_used.acc.full); }
    internal static ulong get_num_diesel_energy_generated(global::PRM.SiteStatistics* s) { return (&s->diesel_energy_generated.acc.full)->count; }
    internal static double get_var_diesel_energy_generated(global::PRM.SiteStatistics* s) { return VarianceOf(&s->diesel_energy_generated.acc.full); }
    internal static ulong get_num_ng_energy_generated(global::PRM.SiteStatistics* s) { return (&s->ng_energy_generated.acc.full)->count; }
    internal static double get_var_ng_energy_generated(global::PRM.SiteStatistics* s) { return VarianceOf(&s->ng_energy_generated.acc.full); }
    /// <summary>
    /// Spill counts for solar, wind and hydro, each from its own accumulator.
    /// </summary>
    internal static ulong get_num_solar_spilled(global::PRM.SiteStatistics* s) { return (&s->solar_spilled.acc.full)->count; }
    internal static double get_var_solar_spilled(global::PRM.SiteStatistics* s) { return VarianceOf(&s->solar_spilled.acc.full); }
    internal static ulong get_num_wind_spilled(global::PRM.SiteStatistics* s) { return (&s->wind_spilled.acc.full)->count; }
    internal static double get_var_wind_spilled(global::PRM.SiteStatistics* s) { return VarianceOf(&s->wind_spilled.acc.full); }
    internal static ulong get_num_hydro_spilled(global::PRM.SiteStatistics* s) { return (&s->hydro_spilled.acc.full)->count; }
    internal static double get_var_hydro_spilled(global::PRM.SiteStatistics* s) { return VarianceOf(&s->hydro_spilled.acc.full); }
    /// <summary>
    /// Generation counts and variances for solar, wind and hydro complete the site set.
    /// </summary>
    internal static ulong get_num_solar_gen(global::PRM.SiteStatistics* s) { return (&s->solar_gen.acc.full)->count; }
    internal static double get_var_solar_gen(global::PRM.SiteStatistics* s) { return VarianceOf(&s->solar_gen.acc.full); }
    internal static ulong get_num_wind_gen(global::PRM.SiteStatistics* s) { return (&s->wind_gen.acc.full)->count; }
    internal static double get_var_wind_gen(global::PRM.SiteStatistics* s) { return VarianceOf(&s->wind_gen.acc.full); }
    internal static ulong get_num_hydro_gen(global::PRM.SiteStatistics* s) { return (&s->hydro_gen.acc.full)->count; }
    internal static double get_var_hydro_gen(global::PRM.SiteStatistics* s) { return VarianceOf(&s->hydro_gen.acc.full); }
    /// <summary>
    /// pen has the full range of accessors, unweighted and weighted, all from pen.acc.full.
    /// </summary>
    internal static double get_min_pen(global::PRM.SiteStatistics* s) { return MinOf(&s->pen.acc.full); }
    internal static double get_max_pen(global::PRM.SiteStatistics* s) { return MaxOf(&s->pen.acc.full); }
    internal static double get_total_pen(global::PRM.SiteStatistics* s) { return (&s->pen.acc.full)->sum; }
    internal static ulong get_num_pen(global::PRM.SiteStatistics* s) { return (&s->pen.acc.full)->count; }
    internal static double get_sow_pen(global::PRM.SiteStatistics* s) { return (&s->pen.acc.full)->sumOfWeights; }
    internal static double get_wsum_pen(global::PRM.SiteStatistics* s) { return (&s->pen.acc.full)->weightedSum; }
    /// <summary>
    /// A stored weighted mean, with no recomputation.
    /// </summary>
    internal static double get_wmean_pen(global::PRM.SiteStatistics* s) { return (&s->pen.acc.full)->weightedMean; }
    internal static double get_wvar_pen(global::PRM.SiteStatistics* s) { return WeightedVarianceOf(&s->pen.acc.full); }
    /// <summary>
    /// Variances of operating and non-operating durations, from the accumulators that the counts
    /// and means use.
    /// </summary>
    internal static double get_var_operating_duration(global::PRM.OperableStatistics* s) { return VarianceOf(&s->operating.acc.full); }
    internal static double get_var_non_operating_duration(global::PRM.OperableStatistics* s) { return VarianceOf(&s->not_operating.acc.full); }
    /// <summary>
    /// Tank usage sample count and variance, from used.acc.full like the other tank accessors.
    /// </summary>
    internal static ulong get_num_diesel_used(global::PRM.DieselTankStatistics* s) { return (&s->used.acc.full)->count; }
    internal static double get_var_diesel_used(global::PRM.DieselTankStatistics* s) { return VarianceOf(&s->used.acc.full); }
}
