// A system of units: the unit it uses for each predefined dimension, and for the custom
// dimensions added to it (Pipe Diameter, Demand, ...).
using System;
using System.Collections.Generic;
using Common.Units.Managed.units;

namespace Common.Units.Managed
{
  /// <summary>
  /// Keeps two ordered lists of dimension–unit pairs: the eighteen predefined pairs fixed by the
  /// constructor, and the custom pairs that AddCustomDimension can add later. UnitOf searches both
  /// lists.
  /// </summary>
  [Serializable]
  public class System
  {
    private readonly string _name;
    private readonly string _abbreviation;
    /// <summary>
    /// Filled only by the constructor, in parameter order. Because UnitOf takes the first match,
    /// this order decides which entry wins when two predefined dimensions match the same request.
    /// </summary>
    private readonly List<KeyValuePair<Dimension, Unit>> _base = new List<KeyValuePair<Dimension, Unit>>();
    /// <summary>
    /// Kept in insertion order. UnitOf searches it before _base for exact matches, but after _base
    /// for matches by base dimensions.
    /// </summary>
    private readonly List<KeyValuePair<Dimension, Unit>> _custom = new List<KeyValuePair<Dimension, Unit>>();

    public System(string name, string abbreviation, Unit length, Unit mass, Unit time, Unit acceleration, Unit area,
                  Unit current, Unit density, Unit energy, Unit force, Unit frequency, Unit illuminance,
                  Unit luminousIntensity, Unit momentum, Unit power, Unit pressure, Unit velocity, Unit volume,
                  Unit temperature)
    {
      _name = name;
      _abbreviation = abbreviation;
      Length = Put(DimensionManager.Length, length);
      Mass = Put(DimensionManager.Mass, mass);
      Time = Put(DimensionManager.Time, time);
      Acceleration = Put(DimensionManager.Acceleration, acceleration);
      Area = Put(DimensionManager.Area, area);
      Current = Put(DimensionManager.Current, current);
      Density = Put(DimensionManager.Density, density);
      Energy = Put(DimensionManager.Energy, energy);
      Force = Put(DimensionManager.Force, force);
      Frequency = Put(DimensionManager.Frequency, frequency);
      Illuminance = Put(DimensionManager.Illuminance, illuminance);
      LuminousIntensity = Put(DimensionManager.LuminousIntensity, luminousIntensity);
      Momentum = Put(DimensionManager.Momentum, momentum);
      Power = Put(DimensionManager.Power, power);
      Pressure = Put(DimensionManager.Pressure, pressure);
      Velocity = Put(DimensionManager.Velocity, velocity);
      Volume = Put(DimensionManager.Volume, volume);
      Temperature = Put(DimensionManager.Temperature, temperature);
    }

    /// <summary>
    /// Appends without any duplicate check. Returning the unit lets each constructor line record
    /// the pair and set the matching property in one step.
    /// </summary>
    private Unit Put(Dimension dim, Unit unit)
    {
      _base.Add(new KeyValuePair<Dimension, Unit>(dim, unit));
      return unit;
    }

    public string Name { get { return _name; } }
    public string Abbreviation { get { return _abbreviation; } }

    public Unit Length { get; }
    public Unit Mass { get; }
    public Unit Time { get; }
    public Unit Acceleration { get; }
    public Unit Area { get; }
    public Unit Current { get; }
    public Unit Density { get; }
    public Unit Energy { get; }
    public Unit Force { get; }
    public Unit Frequency { get; }
    public Unit Illuminance { get; }
    public Unit LuminousIntensity { get; }
    public Unit Momentum { get; }
    public Unit Power { get; }
    public Unit Pressure { get; }
    public Unit Velocity { get; }
    public Unit Volume { get; }
    public Unit Temperature { get; }

    /// <summary>Sets the unit this system uses for a dimension of the caller's; a later call replaces an earlier one.</summary>
    public void AddCustomDimension(Dimension dimension, Unit unit)
    {
      // Keys must not be null, because the RemoveAll predicate calls p.Key.Equals and UnitOf reads
      // p.Key.Node for every entry.
      if (ReferenceEquals(dimension, null)) throw new ArgumentNullException("dimension");
      // Removing earlier matches before adding keeps one entry per dimension, so the first-match
      // loops in UnitOf see the newest unit.
      _custom.RemoveAll(p => p.Key.Equals(dimension));
      _custom.Add(new KeyValuePair<Dimension, Unit>(dimension, unit));
    }

    /// <summary>
    /// The unit this system uses for a dimension: a custom or predefined entry for that very
    /// dimension, else one measuring the same base dimensions (ft/s^2 for L/T^2), else one built
    /// from the units of its parts; Nothing when it has none.
    /// </summary>
    public Unit UnitOf(Dimension dimension)
    {
      if (ReferenceEquals(dimension, null)) throw new ArgumentNullException("dimension");
      // Matching is done on nodes. Algebra.Equal compares structure (names, definitions, compound
      // factors in any order), while Algebra.Same expands both sides into powers of atomic
      // dimensions first.
      Node dim = dimension.Node;
      foreach (var p in _custom) if (Algebra.Equal(p.Key.Node, dim)) return p.Value;
      foreach (var p in _base) if (Algebra.Equal(p.Key.Node, dim)) return p.Value;
      // Predefined entries come before custom ones here, the reverse of the exact search. So a
      // request that only expands to the same atoms as a custom dimension, such as another
      // dimension defined as Length, gets the predefined unit when one matches.
      foreach (var p in _base) if (Algebra.Same(p.Key.Node, dim)) return p.Value;
      foreach (var p in _custom) if (Algebra.Same(p.Key.Node, dim)) return p.Value;
      // This is the last resort: build the unit from the units of the dimension's parts. A null
      // result means some part has no unit in this system.
      Node unit = UnitNodeOf(dim);
      return unit == null ? null : Unit.FromNode(unit);
    }

    /// <summary>
    /// Dimensionless maps to unitless. A compound keeps each factor's exponent but swaps its base
    /// for that base's unit node, so Length·Time^-2 with foot and second becomes ft·s^-2.
    /// </summary>
    private Node UnitNodeOf(Node dim)
    {
      if (Algebra.IsOne(dim)) return Node.Unitless;
      if (dim.IsCompound)
      {
        var terms = new Term[dim.Terms.Length];
        for (int i = 0; i < terms.Length; i++)
        {
          // Any factor that cannot be resolved makes the whole compound unresolvable.
          Node part = FindNode(dim.Terms[i].Base);
          if (part == null) return null;
          terms[i] = new Term(part, dim.Terms[i].Exp);
        }
        // Flatten opens unit nodes that are themselves compounds, and Reduce combines like
        // factors. For example, Area·Length with an Area unit of ft^2 and foot gives [ft^2, ft^1]
        // and then ft^3.
        return Algebra.Reduce(Algebra.Flatten(new Node(true, terms)));
      }
      // An atomic dimension with no Definition, and no entry found by UnitOf, has no unit. One
      // with a Definition resolves as that definition, whether atomic or compound.
      return dim.Definition == null ? null : FindNode(dim.Definition);
    }

    /// <summary>
    /// FindNode and UnitNodeOf call each other and stop at atomic dimensions without a Definition.
    /// Unlike UnitOf, this search tries exact matches only and never uses Algebra.Same.
    /// </summary>
    private Node FindNode(Node dim)
    {
      foreach (var p in _custom) if (Algebra.Equal(p.Key.Node, dim)) return p.Value.Node;
      foreach (var p in _base) if (Algebra.Equal(p.Key.Node, dim)) return p.Value.Node;
      return UnitNodeOf(dim);
    }

    /// <summary>
    /// Gives the name only; the abbreviation is available through its own property.
    /// </summary>
    public override string ToString()
    {
      return _name;
    }
  }
}
