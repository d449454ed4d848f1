// Managed stand-in for the native unit library's dimensions and units (which can't be had):
// the node model and its algebra (products, powers, flattening, reduction, equality, text).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Common.Units.Managed.units
{
  /// <summary>A rational exponent, kept in lowest terms with a positive denominator.</summary>
  internal struct Ratio : IEquatable<Ratio>
  {
    internal readonly int Num;
    internal readonly uint Den;

    internal Ratio(long num, long den)
    {
      if (den == 0) throw new DivideByZeroException("An exponent cannot have a zero denominator.");
      if (den < 0) { num = -num; den = -den; }
      long a = Math.Abs(num), b = den;
      while (b != 0) { long t = a % b; a = b; b = t; }
      if (a > 1) { num /= a; den /= a; }
      Num = checked((int)num);
      Den = checked((uint)den);
    }

    internal static readonly Ratio One = new Ratio(1, 1);
    internal static readonly Ratio MinusOne = new Ratio(-1, 1);

    internal bool IsZero { get { return Num == 0; } }
    internal bool IsOne { get { return Num == 1 && Den == 1; } }
    internal double ToDouble() { return (double)Num / Den; }
    internal Ratio Abs() { return new Ratio(Math.Abs((long)Num), Den); }

    public static Ratio operator +(Ratio a, Ratio b) { return new Ratio((long)a.Num * b.Den + (long)b.Num * a.Den, (long)a.Den * b.Den); }
    public static Ratio operator *(Ratio a, Ratio b) { return new Ratio((long)a.Num * b.Num, (long)a.Den * b.Den); }

    public bool Equals(Ratio other) { return Num == other.Num && Den == other.Den; }
    public override bool Equals(object obj) { return obj is Ratio && Equals((Ratio)obj); }
    public override int GetHashCode() { return Num * 397 ^ (int)Den; }

    public override string ToString()
    {
      return Den == 1 ? Num.ToString(CultureInfo.InvariantCulture)
                      : Num.ToString(CultureInfo.InvariantCulture) + "/" + Den.ToString(CultureInfo.InvariantCulture);
    }
  }

  /// <summary>One factor of a compound: a node raised to a power.</summary>
  internal struct Term
  {
    internal readonly Node Base;
    internal readonly Ratio Exp;
    internal Term(Node b, Ratio e) { Base = b; Exp = e; }
  }

  /// <summary>
  /// A dimension or a unit. Atomic nodes have a name (and for units an abbreviation, plural and
  /// the dimension they measure); a named dimension may be defined by another (Pipe Diameter as
  /// a Length, Volume as Length^3);
  /// a compound is an unnamed product of powers of other nodes. Nodes never change.
  /// </summary>
  internal sealed class Node
  {
    internal readonly bool IsUnit;
    internal readonly string Name, Abbreviation, Plural;
    internal readonly Node Dim;
    internal readonly Node Definition;
    internal readonly Term[] Terms;

    internal Node(bool isUnit, string name, string abbreviation, string plural, Node dim, Node definition)
    {
      IsUnit = isUnit;
      Name = name ?? "";
      Abbreviation = abbreviation ?? "";
      Plural = plural ?? Algebra.Pluralize(Name);
      Dim = dim;
      Definition = definition;
    }

    internal Node(bool isUnit, Term[] terms)
    {
      IsUnit = isUnit;
      Terms = terms;
    }

    internal bool IsCompound { get { return Terms != null; } }

    internal static readonly Node Dimensionless = new Node(false, "Dimensionless", "", "", null, null);
    internal static readonly Node Unitless = new Node(true, "unitless", "", "", Dimensionless, null);
  }

  internal enum TextStyle { Name, Plural, Abbreviation, Html }

  /// <summary>Compares nodes as Algebra.Equal does (structure, with compound factors in any order).</summary>
  internal sealed class NodeComparer : IEqualityComparer<Node>
  {
    internal static readonly NodeComparer Instance = new NodeComparer();
    public bool Equals(Node x, Node y) { return Algebra.Equal(x, y); }
    public int GetHashCode(Node n) { return Algebra.Hash(n); }
  }

  internal static class Algebra
  {
    internal static Node One(bool isUnit) { return isUnit ? Node.Unitless : Node.Dimensionless; }

    internal static bool IsOne(Node n) { return ReferenceEquals(n, Node.Unitless) || ReferenceEquals(n, Node.Dimensionless); }

    internal static string Pluralize(string name)
    {
      if (string.IsNullOrEmpty(name)) return name;
      if (name.EndsWith("s") || name.EndsWith("x") || name.EndsWith("ch") || name.EndsWith("sh")) return name + "es";
      return name + "s";
    }

    internal static Node Product(Node a, Ratio ea, Node b, Ratio eb)
    {
      return new Node(a.IsUnit, new[] { new Term(a, ea), new Term(b, eb) });
    }

    internal static Node Multiply(Node a, Node b) { return Product(a, Ratio.One, b, Ratio.One); }

    internal static Node Divide(Node a, Node b) { return Product(a, Ratio.One, b, Ratio.MinusOne); }

    internal static Node Pow(Node a, Ratio e)
    {
      if (e.IsOne) return a;
      if (e.IsZero) return One(a.IsUnit);
      return new Node(a.IsUnit, new[] { new Term(a, e) });
    }

    /// <summary>Opens nested compounds into one flat product; like factors are not combined.</summary>
    internal static Node Flatten(Node n)
    {
      if (!n.IsCompound) return n;
      var flat = new List<Term>();
      AddFlat(n, Ratio.One, flat);
      return Make(n.IsUnit, flat);
    }

    private static void AddFlat(Node n, Ratio mult, List<Term> into)
    {
      foreach (Term t in n.Terms)
      {
        if (t.Base.IsCompound) AddFlat(t.Base, mult * t.Exp, into);
        else into.Add(new Term(t.Base, mult * t.Exp));
      }
    }

    /// <summary>Combines equal factors of a compound, drops zero powers and the unitless factor.</summary>
    internal static Node Reduce(Node n)
    {
      if (!n.IsCompound) return n;
      var combined = new List<Term>();
      foreach (Term t in n.Terms) Accumulate(combined, t.Base, t.Exp);
      combined.RemoveAll(t => t.Exp.IsZero || IsOne(t.Base));
      return Make(n.IsUnit, combined);
    }

    private static void Accumulate(List<Term> into, Node b, Ratio e)
    {
      for (int i = 0; i < into.Count; i++)
      {
        if (Equal(into[i].Base, b)) { into[i] = new Term(b, into[i].Exp + e); return; }
      }
      into.Add(new Term(b, e));
    }

    private static Node Make(bool isUnit, List<Term> terms)
    {
      if (terms.Count == 0) return One(isUnit);
      if (terms.Count == 1 && terms[0].Exp.IsOne) return terms[0].Base;
      return new Node(isUnit, terms.ToArray());
    }

    /// <summary>The factors of a node after flattening and reduction (a non-compound is its own factor).</summary>
    internal static Term[] Factors(Node n)
    {
      Node r = Reduce(Flatten(n));
      return r.IsCompound ? r.Terms : new[] { new Term(r, Ratio.One) };
    }

    /// <summary>Structural equality: same names and definitions; compound factors in any order.</summary>
    internal static bool Equal(Node a, Node b)
    {
      if (ReferenceEquals(a, b)) return true;
      if (a == null || b == null || a.IsUnit != b.IsUnit || a.IsCompound != b.IsCompound) return false;
      if (!a.IsCompound)
      {
        return a.Name == b.Name && a.Abbreviation == b.Abbreviation && a.Plural == b.Plural &&
               Equal(a.Dim, b.Dim) && Equal(a.Definition, b.Definition);
      }
      if (a.Terms.Length != b.Terms.Length) return false;
      var used = new bool[b.Terms.Length];
      foreach (Term t in a.Terms)
      {
        int j = 0;
        for (; j < b.Terms.Length; j++)
        {
          if (!used[j] && t.Exp.Equals(b.Terms[j].Exp) && Equal(t.Base, b.Terms[j].Base)) break;
        }
        if (j == b.Terms.Length) return false;
        used[j] = true;
      }
      return true;
    }

    internal static int Hash(Node n)
    {
      if (n == null) return 0;
      if (!n.IsCompound) return n.Name.GetHashCode() ^ (n.IsUnit ? 1 : 2);
      int h = 17;
      foreach (Term t in n.Terms) h += Hash(t.Base) * 31 + t.Exp.GetHashCode();
      return h;
    }

    /// <summary>
    /// Expands a node into powers of atomic nodes, opening compounds and named definitions
    /// (Demand → Volume/Time → Length^3/Time), with equal atoms combined.
    /// </summary>
    internal static List<Term> Expand(Node n)
    {
      var acc = new List<Term>();
      Expand(n, Ratio.One, acc);
      acc.RemoveAll(t => t.Exp.IsZero);
      return acc;
    }

    private static void Expand(Node n, Ratio mult, List<Term> acc)
    {
      if (IsOne(n)) return;
      if (n.IsCompound)
      {
        foreach (Term t in n.Terms) Expand(t.Base, mult * t.Exp, acc);
      }
      else if (n.Definition != null) Expand(n.Definition, mult, acc);
      else Accumulate(acc, n, mult);
    }

    private static bool SameTerms(List<Term> a, List<Term> b)
    {
      if (a.Count != b.Count) return false;
      foreach (Term t in a)
      {
        if (!b.Exists(u => u.Exp.Equals(t.Exp) && Equal(u.Base, t.Base))) return false;
      }
      return true;
    }

    /// <summary>True when both expand to the same atoms: m·m is the same as m^2, Pipe Diameter as Length.</summary>
    internal static bool Same(Node a, Node b)
    {
      if (ReferenceEquals(a, b)) return true;
      if (a == null || b == null || a.IsUnit != b.IsUnit) return false;
      return SameTerms(Expand(a), Expand(b));
    }

    /// <summary>The dimension that a unit measures.</summary>
    internal static Node DimensionOf(Node u)
    {
      if (!u.IsUnit) return u;
      if (IsOne(u)) return Node.Dimensionless;
      if (u.IsCompound)
      {
        var terms = new Term[u.Terms.Length];
        for (int i = 0; i < terms.Length; i++) terms[i] = new Term(DimensionOf(u.Terms[i].Base), u.Terms[i].Exp);
        return new Node(false, terms);
      }
      return u.Dim ?? Node.Dimensionless;
    }

    /// <summary>True when two units (or dimensions) measure the same base dimensions.</summary>
    internal static bool SameDimension(Node a, Node b)
    {
      return Same(DimensionOf(a), DimensionOf(b));
    }

    internal static int CountAll(Node n)
    {
      if (!n.IsCompound) return 0;
      int c = 0;
      foreach (Term t in n.Terms) c += 1 + CountAll(t.Base);
      return c;
    }

    /// <summary>
    /// Text of a node: an atomic node's own name, plural or abbreviation; a compound is written from
    /// its flattened, reduced factors, e.g. "ft^3/s", "kW·h", "gallons/minute", with HTML
    /// superscripts for the Html style.
    /// </summary>
    internal static string Text(Node n, TextStyle style)
    {
      Node c = Reduce(Flatten(n));
      if (!c.IsCompound) return Leaf(c, style);

      bool names = style == TextStyle.Name || style == TextStyle.Plural;
      string sep = names && c.IsUnit ? "-" : "·";
      int lastTop = -1;
      for (int i = 0; i < c.Terms.Length; i++) if (c.Terms[i].Exp.Num > 0) lastTop = i;

      var top = new List<string>();
      var bottom = new List<string>();
      for (int i = 0; i < c.Terms.Length; i++)
      {
        Term t = c.Terms[i];
        TextStyle s = style == TextStyle.Plural && i != lastTop ? TextStyle.Name : style;
        string text = Leaf(t.Base, s);
        if (text.Length == 0) text = t.Base.Name;
        Ratio e = t.Exp.Abs();
        if (!e.IsOne) text += style == TextStyle.Html ? "<sup>" + e + "</sup>" : (e.Den == 1 ? "^" + e : "^(" + e + ")");
        (t.Exp.Num > 0 ? top : bottom).Add(text);
      }

      var sb = new StringBuilder(top.Count == 0 ? "1" : string.Join(sep, top));
      if (bottom.Count == 1) sb.Append('/').Append(bottom[0]);
      else if (bottom.Count > 1) sb.Append("/(").Append(string.Join(sep, bottom)).Append(')');
      return sb.ToString();
    }

    private static string Leaf(Node n, TextStyle style)
    {
      if (!n.IsUnit) return n.Name;
      switch (style)
      {
        case TextStyle.Name: return n.Name;
        case TextStyle.Plural: return n.Plural;
        default: return n.Abbreviation;
      }
    }
  }
}
