// The managed half of the Unit wrapper: constructors, powers, products and text, over the
// native-style functions of Module1.
using System;
using System.Globalization;
using System.IO;

namespace Common.Units.Managed
{
  public partial class Unit
  {
    /// <summary>A unit measuring a dimension, e.g. ("hour", "hr", Time); its plural adds "s".</summary>
    public unsafe Unit(string name, string abbreviation, Dimension dimension)
      : this(name, abbreviation, null, dimension) {}

    public unsafe Unit(string name, string abbreviation, string pluralName, Dimension dimension)
      : this(Module1.UnitNew(name, abbreviation, pluralName, dimension.manifest()))
    {
      GC.KeepAlive(dimension);
    }

    /// <summary>
    /// A unit measuring the dimension of another, e.g. ("kilowatt-hour", "kWh", kW * hr); no factor
    /// ties the two, so a ConversionManager gets any that is needed.
    /// </summary>
    public unsafe Unit(string name, string abbreviation, Unit like)
      : this(name, abbreviation, null, like) {}

    public unsafe Unit(string name, string abbreviation, string pluralName, Unit like)
      : this(Module1.UnitLike(name, abbreviation, pluralName, like._guts))
    {
      GC.KeepAlive(like);
    }

    public unsafe Unit Pow(int num, uint den = 1)
    {
      Unit result = new Unit(Module1.UnitPow(Module1.NativeUnitOf(_guts), num, den));
      GC.KeepAlive(this);
      return result;
    }

    public Unit Sqrt()
    {
      return Pow(1, 2);
    }

    /// <summary>The product, unreduced: m * m is m·m until Flatten().Reduce() makes it m^2.</summary>
    public static unsafe Unit operator *(Unit a, Unit b)
    {
      Unit result = new Unit(Module1.UnitProduct(a._guts, b._guts, false));
      GC.KeepAlive(a);
      GC.KeepAlive(b);
      return result;
    }

    public static unsafe Unit operator /(Unit a, Unit b)
    {
      Unit result = new Unit(Module1.UnitProduct(a._guts, b._guts, true));
      GC.KeepAlive(a);
      GC.KeepAlive(b);
      return result;
    }

    /// <summary>Writes the unit's abbreviated text ("ft^3/s"), with HTML superscripts when inHTML is set.</summary>
    public unsafe TextWriter StreamOut(TextWriter writer, bool inHTML)
    {
      std.wstring* text = Module1.UnitText(Module1.NativeUnitOf(_guts), inHTML);
      writer.Write(Module1.NewString(Module1.TextChars(text), Module1.TextLength(text)));
      GC.KeepAlive(this);
      return writer;
    }

    public string ToUnitString(bool inHTML)
    {
      using (StringWriter writer = new StringWriter(CultureInfo.InvariantCulture))
      {
        return StreamOut(writer, inHTML).ToString();
      }
    }

    public override unsafe int GetHashCode()
    {
      int result = Module1.UnitHash(_guts);
      GC.KeepAlive(this);
      return result;
    }

    internal unsafe units.Node Node
    {
      get
      {
        units.Node result = Module1.UnitNode(_guts);
        GC.KeepAlive(this);
        return result;
      }
    }

    internal static unsafe Unit FromNode(units.Node node)
    {
      return new Unit(Module1.ReturnUnit(node));
    }
  }
}
