// The managed half of the Dimension wrapper: constructors, powers, products and text, over the
// native-style functions of Module1.
using System;
using System.IO;

namespace Common.Units.Managed
{
  public partial class Dimension
  {
    /// <summary>A new base dimension, e.g. "Currency".</summary>
    public unsafe Dimension(string name) : this(Module1.DimensionNew(name, null)) {}

    /// <summary>A named dimension defined by another, e.g. "Pipe Diameter" as a Length.</summary>
    public unsafe Dimension(string name, Dimension definition) : this(Module1.DimensionNew(name, definition._guts))
    {
      GC.KeepAlive(definition);
    }

    public unsafe Dimension Pow(int num, uint den = 1)
    {
      Dimension result = new Dimension(Module1.DimensionPow(Module1.NativeDimensionOf(_guts), num, den));
      GC.KeepAlive(this);
      return result;
    }

    public Dimension Sqrt()
    {
      return Pow(1, 2);
    }

    public static unsafe Dimension operator *(Dimension a, Dimension b)
    {
      Dimension result = new Dimension(Module1.DimensionProduct(a._guts, b._guts, false));
      GC.KeepAlive(a);
      GC.KeepAlive(b);
      return result;
    }

    public static unsafe Dimension operator /(Dimension a, Dimension b)
    {
      Dimension result = new Dimension(Module1.DimensionProduct(a._guts, b._guts, true));
      GC.KeepAlive(a);
      GC.KeepAlive(b);
      return result;
    }

    /// <summary>Writes the dimension's text, with HTML superscripts for powers when inHTML is set.</summary>
    public unsafe TextWriter StreamOut(TextWriter writer, bool inHTML)
    {
      std.wstring* text = Module1.DimensionText(Module1.NativeDimensionOf(_guts), inHTML);
      writer.Write(Module1.NewString(Module1.TextChars(text), Module1.TextLength(text)));
      GC.KeepAlive(this);
      return writer;
    }

    public override unsafe int GetHashCode()
    {
      int result = Module1.DimensionHash(_guts);
      GC.KeepAlive(this);
      return result;
    }

    internal unsafe units.Node Node
    {
      get
      {
        units.Node result = Module1.DimensionNode(_guts);
        GC.KeepAlive(this);
        return result;
      }
    }

    internal static unsafe Dimension FromNode(units.Node node)
    {
      return new Dimension(Module1.ReturnDimension(node));
    }
  }
}
