// The library's predefined units. Each call hands back the same instance, so two calls compare
// equal by reference as well as by value.
namespace Common.Units.Managed
{
  /// <summary>
  /// The fields are initialized in declaration order when the class is first used. The accessors
  /// only return those fields and build nothing.
  /// </summary>
  public static class UnitManager
  {
    /// <summary>
    /// Each unit states its plural. The default rule in Algebra.Pluralize would give "foots" for
    /// foot and "pound-masses" for pound-mass.
    /// </summary>
    private static readonly Unit s_meter = new Unit("meter", "m", "meters", DimensionManager.Length);
    private static readonly Unit s_foot = new Unit("foot", "ft", "feet", DimensionManager.Length);
    private static readonly Unit s_inch = new Unit("inch", "in", "inches", DimensionManager.Length);
    private static readonly Unit s_second = new Unit("second", "s", "seconds", DimensionManager.Time);
    private static readonly Unit s_kilogram = new Unit("kilogram", "kg", "kilograms", DimensionManager.Mass);
    private static readonly Unit s_poundMass = new Unit("pound-mass", "lbm", "pounds-mass", DimensionManager.Mass);
    private static readonly Unit s_ampere = new Unit("ampere", "A", "amperes", DimensionManager.Current);
    private static readonly Unit s_newton = new Unit("newton", "N", "newtons", DimensionManager.Force);
    private static readonly Unit s_joule = new Unit("joule", "J", "joules", DimensionManager.Energy);
    private static readonly Unit s_watt = new Unit("watt", "W", "watts", DimensionManager.Power);
    /// <summary>
    /// A separate Power unit. Nothing here ties it to watt by a factor.
    /// </summary>
    private static readonly Unit s_kilowatt = new Unit("kilowatt", "kW", "kilowatts", DimensionManager.Power);
    private static readonly Unit s_pascal = new Unit("pascal", "Pa", "pascals", DimensionManager.Pressure);
    /// <summary>
    /// DimensionManager.Voltage is not one of the eighteen dimensions a System stores. A System
    /// therefore gives a unit for it only through a custom entry or through the matching and
    /// building steps of UnitOf.
    /// </summary>
    private static readonly Unit s_volt = new Unit("volt", "V", "volts", DimensionManager.Voltage);

    /// <summary>
    /// Returns the stored field, so Meter() == Meter() holds by reference.
    /// </summary>
    public static Unit Meter() { return s_meter; }
    public static Unit Foot() { return s_foot; }
    public static Unit Inch() { return s_inch; }
    public static Unit Second() { return s_second; }
    public static Unit Kilogram() { return s_kilogram; }
    public static Unit PoundMass() { return s_poundMass; }
    public static Unit Ampere() { return s_ampere; }
    public static Unit Newton() { return s_newton; }
    public static Unit Joule() { return s_joule; }
    public static Unit Watt() { return s_watt; }
    public static Unit Kilowatt() { return s_kilowatt; }
    public static Unit Pascal() { return s_pascal; }
    public static Unit Volt() { return s_volt; }
  }
}
