// Conversion factors between units, and the search that chains them: directly registered
// factors (either way round), then factor by factor for compound units (gal/min to m^3/s goes
// through gal to m^3 and min to s).
using System;
using System.Collections.Generic;
using Common.Units.Managed.units;

namespace Common.Units.Managed
{
  /// <summary>Converts a value by a factor found by ConversionManager.SearchForConversion.</summary>
  [Serializable]
  public class Conversion
  {
    private readonly double _factor;

    internal Conversion(double factor)
    {
      _factor = factor;
    }

    public double Convert(double value)
    {
      return value * _factor;
    }
  }

  [Serializable]
  public class ConversionManager
  {
    private const int MaxDepth = 8;

    private struct Edge
    {
      internal Node From, To;
      internal double Factor;
    }

    private readonly List<Edge> _edges = new List<Edge>();
    private readonly Dictionary<KeyValuePair<Node, Node>, double?> _found =
      new Dictionary<KeyValuePair<Node, Node>, double?>(new PairComparer());

    /// <summary>Registers that one unit of from is factor units of to (Liter, Gallon, 0.264172).</summary>
    public void AddConversion(Unit from, Unit to, double factor)
    {
      if (ReferenceEquals(from, null)) throw new ArgumentNullException("from");
      if (ReferenceEquals(to, null)) throw new ArgumentNullException("to");
      lock (_edges)
      {
        _edges.Add(new Edge { From = from.Node, To = to.Node, Factor = factor });
        _found.Clear();
      }
    }

    /// <summary>The conversion from one unit to another, or Nothing when no chain of factors joins them.</summary>
    public Conversion SearchForConversion(Unit from, Unit to)
    {
      if (ReferenceEquals(from, null)) throw new ArgumentNullException("from");
      if (ReferenceEquals(to, null)) throw new ArgumentNullException("to");
      var key = new KeyValuePair<Node, Node>(from.Node, to.Node);
      double? factor;
      lock (_edges)
      {
        if (!_found.TryGetValue(key, out factor))
        {
          factor = Find(key.Key, key.Value, MaxDepth);
          _found[key] = factor;
        }
      }
      return factor.HasValue ? new Conversion(factor.Value) : null;
    }

    private double? Find(Node a, Node b, int depth)
    {
      if (Algebra.Same(a, b)) return 1.0;
      double? f = Walk(a, b);
      if (f.HasValue || depth <= 0) return f;

      Term[] ta = Algebra.Factors(a), tb = Algebra.Factors(b);
      if (ta.Length == 1 && tb.Length == 1 && ta[0].Exp.Equals(tb[0].Exp) && !ta[0].Exp.IsOne)
      {
        f = Find(ta[0].Base, tb[0].Base, depth - 1);
        if (f.HasValue) return Math.Pow(f.Value, ta[0].Exp.ToDouble());
      }
      // The factors as written first ((m^3/s)/m^(1/2) pairs m^(1/2) with psi^(1/2)), then flattened.
      Term[] wa = Written(a), wb = Written(b);
      if ((wa.Length > 1 || wb.Length > 1) && (f = Match(wa, wb, 0, new bool[wb.Length], depth - 1)).HasValue) return f;
      return ta.Length > 1 || tb.Length > 1 ? Match(ta, tb, 0, new bool[tb.Length], depth - 1) : null;
    }

    private static Term[] Written(Node n)
    {
      Node r = Algebra.Reduce(n);
      return r.IsCompound ? r.Terms : new[] { new Term(r, Ratio.One) };
    }

    /// <summary>
    /// Pairs each factor of one unit with a factor of the other: equal powers of units that convert,
    /// or powers measuring the same dimension.
    /// </summary>
    private double? Match(Term[] ta, Term[] tb, int i, bool[] used, int depth)
    {
      if (i == ta.Length) return Array.IndexOf(used, false) < 0 ? 1.0 : (double?)null;
      Node x = Algebra.Pow(ta[i].Base, ta[i].Exp);
      for (int j = 0; j < tb.Length; j++)
      {
        if (used[j]) continue;
        Node y = Algebra.Pow(tb[j].Base, tb[j].Exp);
        double? f = null;
        if (ta[i].Exp.Equals(tb[j].Exp))
        {
          f = Find(ta[i].Base, tb[j].Base, depth);
          if (f.HasValue) f = Math.Pow(f.Value, ta[i].Exp.ToDouble());
        }
        else if (Algebra.SameDimension(x, y)) f = Find(x, y, depth);
        if (!f.HasValue) continue;
        used[j] = true;
        double? rest = Match(ta, tb, i + 1, used, depth);
        used[j] = false;
        if (rest.HasValue) return f * rest;
      }
      return null;
    }

    /// <summary>Follows registered factors, forwards or backwards, from a to b.</summary>
    private double? Walk(Node a, Node b)
    {
      var seen = new List<Node> { a };
      var queue = new Queue<KeyValuePair<Node, double>>();
      queue.Enqueue(new KeyValuePair<Node, double>(a, 1.0));
      while (queue.Count > 0)
      {
        var cur = queue.Dequeue();
        foreach (Edge e in _edges)
        {
          Node next;
          double g;
          if (Algebra.Same(e.From, cur.Key)) { next = e.To; g = cur.Value * e.Factor; }
          else if (Algebra.Same(e.To, cur.Key)) { next = e.From; g = cur.Value / e.Factor; }
          else continue;
          if (Algebra.Same(next, b)) return g;
          if (seen.Exists(n => Algebra.Same(n, next))) continue;
          seen.Add(next);
          queue.Enqueue(new KeyValuePair<Node, double>(next, g));
        }
      }
      return null;
    }

    [Serializable]
    private sealed class PairComparer : IEqualityComparer<KeyValuePair<Node, Node>>
    {
      public bool Equals(KeyValuePair<Node, Node> x, KeyValuePair<Node, Node> y)
      {
        return Algebra.Equal(x.Key, y.Key) && Algebra.Equal(x.Value, y.Value);
      }

      public int GetHashCode(KeyValuePair<Node, Node> p)
      {
        return Algebra.Hash(p.Key) * 31 + Algebra.Hash(p.Value);
      }
    }
  }
}
